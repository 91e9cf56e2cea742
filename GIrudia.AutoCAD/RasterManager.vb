' Removes or inspects this application's raster image definitions in the image dictionary of the
' active or given drawing, and builds new definitions for image files. New definitions get keys
' with the AppName & "_" prefix, which is what the erase step looks for. A shared Locked flag
' serialises the public methods: each one spins on DoEvents until the flag clears, sets it, and
' clears it again when done. Every database access runs inside a transaction, and the public
' methods also hold a document lock.
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

Public Class RasterManager

    ''' <summary>
    ''' Cooperative busy flag rather than a thread lock; waiting callers keep pumping Windows
    ''' messages while they wait.
    ''' </summary>
    Public Shared Locked As Boolean = False

    Public Shared Sub EraseRaster(Optional ByVal oDoc As Document = Nothing)
        While Locked : System.Windows.Forms.Application.DoEvents() : End While
        Locked = True
        ' Nothing means the active document.
        Dim oAcadDoc As Document = If(IsNothing(oDoc), Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument, oDoc)

        Try
            Using myLock As DocumentLock = oAcadDoc.LockDocument
                Dim db As Database = oAcadDoc.Database
                Dim tr As Transaction = db.TransactionManager.StartTransaction()
                Using tr
                    Dim bt As BlockTable = DirectCast(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                    Dim btr As BlockTableRecord = DirectCast(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)

                    Dim RasterDefDictId As ObjectId = RasterImageDef.GetImageDictionary(db)
                    If Not RasterDefDictId.IsNull Then
                        Dim rasterDefDict As DBDictionary = TryCast(tr.GetObject(RasterDefDictId, OpenMode.ForWrite), DBDictionary)
                        Dim elims As New List(Of Object)
                        Dim dbe As DictionaryEntry
                        For Each dbe In rasterDefDict
                            ' Prefixing ",," pushes any match to index 2 or more, so a result
                            ' above zero means the key contains AppName & "_" anywhere, and -1
                            ' means it is absent. Example: key "App_tile.png" with AppName "App"
                            ' gives index 2.
                            If (",," & dbe.Key).IndexOf(ConfigLoader.Config.AppName + "_") > 0 Then
                                ' The definition is erased and its id remembered, but the
                                ' dictionary entry is removed only after the loop, because
                                ' changing the dictionary while it is enumerated would break the
                                ' For Each.
                                TryCast(tr.GetObject(CType(dbe.Value, ObjectId), OpenMode.ForWrite), RasterImageDef).Erase()
                                elims.Add(dbe.Value)
                            End If
                        Next
                        While elims.Count > 0
                            rasterDefDict.Remove(elims(0))
                            elims.Remove(elims(0))
                        End While
                    End If
                    tr.Commit()
                End Using
                tr.Dispose()
            End Using
        Finally
            ' Cleared in Finally so an exception inside the transaction does not leave later calls
            ' spinning.
            Locked = False
        End Try
        ' Redraws so the erased images disappear at once.
        oAcadDoc.Editor.UpdateScreen()
    End Sub


    ''' <summary>
    ''' Returns True only when the image dictionary exists and has an entry whose key equals
    ''' RasterName exactly; any exception yields False.
    ''' </summary>
    Public Shared Function RasterExists(ByVal RasterName As String, Optional ByVal oDoc As Document = Nothing) As Boolean
        Dim exists As Boolean = False
        While Locked : System.Windows.Forms.Application.DoEvents() : End While
        Locked = True
        Try
            Dim oAcadDoc As Document = If(IsNothing(oDoc), Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument, oDoc)
            Dim myLock As DocumentLock = oAcadDoc.LockDocument
            Dim db As Database = oAcadDoc.Database
            Dim tr As Transaction = db.TransactionManager.StartTransaction()
            Using tr
                Dim bt As BlockTable = DirectCast(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim btr As BlockTableRecord = DirectCast(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)

                Dim RasterDefDictId As ObjectId = RasterImageDef.GetImageDictionary(db)
                If Not RasterDefDictId.IsNull AndAlso (TryCast(tr.GetObject(RasterDefDictId, OpenMode.ForRead), DBDictionary)).Contains(RasterName) Then
                    exists = True
                End If

                tr.Commit()
            End Using

            myLock.Dispose()
            tr.Dispose()
        Catch ex As Exception
        End Try
        Locked = False
        Return exists
    End Function

    ''' <summary>
    ''' Requires the file to exist and creates the image dictionary if the drawing has none. It then
    ''' loads the image, registers it under a prefixed key inside the caller's transaction, and
    ''' returns the new definition.
    ''' </summary>
    Private Shared Function AddImageDef(ByVal db As Database, ByVal trans As Transaction, ByVal imageFilespec As String)

        If Not File.Exists(imageFilespec) Then 'Comprovo que el fitxer existeix
            Throw New System.IO.FileNotFoundException(imageFilespec)
        End If

        Dim rasterDefDictId As ObjectId = RasterImageDef.GetImageDictionary(db)
        If rasterDefDictId.IsNull Then 'Comprovo que el diccionari no existeix
            rasterDefDictId = RasterImageDef.CreateImageDictionary(db)
        End If

        If rasterDefDictId.IsNull Then 'Comprovo que el diccionari s'ha creat
            Throw New System.InvalidOperationException("failed to get or create image dictionary")
        End If

        Dim rasterDefDict As DBDictionary
        rasterDefDict = TryCast(trans.GetObject(rasterDefDictId, OpenMode.ForRead), DBDictionary)

        If rasterDefDict Is Nothing Then
            Throw New System.InvalidOperationException("Failed to open image dictionary")
        End If

        Dim imageDef As New RasterImageDef()
        imageDef.SourceFileName = imageFilespec
        imageDef.ResolutionUnits = Unit.Meter

        imageDef.Load()

        ' SuggestName avoids clashing with existing keys; the prefixed file name is the fallback.
        ' The prefix is what EraseRaster later matches on.
        Dim rDictionaryKey As String = RasterImageDef.SuggestName(rasterDefDict, ConfigLoader.Config.AppName + "_" + Path.GetFileName(imageFilespec))

        If String.IsNullOrEmpty(rDictionaryKey) Then
            rDictionaryKey = ConfigLoader.Config.AppName + "_" + Path.GetFileNameWithoutExtension(imageFilespec)
        End If
        ' The dictionary was opened for read; it must be opened for write for SetAt and is
        ' returned to read afterwards.
        rasterDefDict.UpgradeOpen()

        Dim id As ObjectId = rasterDefDict.SetAt(rDictionaryKey, imageDef)
        rasterDefDict.DowngradeOpen()
        If id.IsNull Then 'Comprovo que he afegit el diccionari
            imageDef.Dispose()
            imageDef = Nothing
            Throw New System.InvalidOperationException("Failed to add image definition to image dictionary")
        End If
        ' Registers the new object with the caller's transaction, so it is committed or rolled
        ' back along with it.
        trans.AddNewlyCreatedDBObject(imageDef, True)
        Return imageDef
    End Function

End Class
