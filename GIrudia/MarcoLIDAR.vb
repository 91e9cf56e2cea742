' Outlines a rectangle in the active drawing as temporary editor vectors in colour 50, drawn
' without highlighting. DrawVector produces temporary graphics rather than database entities, so
' the transaction and document lock wrap calls that add nothing to the drawing. Any error is shown
' in a message box.
Imports ZwSoft.ZwCAD.EditorInput
Imports ZwSoft.ZwCAD.Geometry
Imports ZwSoft.ZwCAD.DatabaseServices

Class MarcoLIDAR
    Friend Shared Sub DrawGuideLines(XMin As Double, YMin As Double, XMax As Double, YMax As Double)
        Dim doc As ZwSoft.ZwCAD.ApplicationServices.Document = ZwSoft.ZwCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim editor As Editor = doc.Editor
        Using trans As Transaction = doc.TransactionManager.StartTransaction
            Using ZwSoft.ZwCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.LockDocument

                Try
                    ' The four edges run from the lower-left corner up, across, down and back, all
                    ' at Z=0; e.g. (0,0,10,5) traces (0,0)→(0,5)→(10,5)→(10,0)→(0,0).
                    editor.DrawVector(New Point3d(XMin, YMin, 0), New Point3d(XMin, YMax, 0), 50, False)
                    editor.DrawVector(New Point3d(XMin, YMax, 0), New Point3d(XMax, YMax, 0), 50, False)
                    editor.DrawVector(New Point3d(XMax, YMax, 0), New Point3d(XMax, YMin, 0), 50, False)
                    editor.DrawVector(New Point3d(XMax, YMin, 0), New Point3d(XMin, YMin, 0), 50, False)
                    trans.Commit()


                Catch ex As Exception
                    MsgBox(ex.Message)


                Finally
                    trans.Dispose()
                End Try
            End Using
        End Using
    End Sub


End Class
