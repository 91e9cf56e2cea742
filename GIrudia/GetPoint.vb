' Asks the user to pick a point in the active drawing and returns its X and Y, tagged with the
' coordinate system of the active map. If a paper layout is showing with no viewport entered, it
' switches to model space first. After the prompt, an Escape is queued. A cancelled prompt or an
' error leaves X and Y at 0, and that point is still returned.
Imports ZwSoft.ZwCAD.ApplicationServices
Imports ZwSoft.ZwCAD.DatabaseServices
Imports ZwSoft.ZwCAD.EditorInput

Module GetPoint
    Public Function getPoint(Prompt As String) As CSTransform.CSPoint
        Dim X, Y As Double
        Dim CRSString As String

        Try

            'Desactiva el espacio papel 
            If Not String.Equals(LayoutManager.Current.CurrentLayout, "model", StringComparison.InvariantCultureIgnoreCase) Then
                If Application.GetSystemVariable("CVPORT") = 1 Then
                    Application.DocumentManager.MdiActiveDocument.Editor.SwitchToModelSpace
                End If
            End If

            'Capturamos punto pulsado
            Dim opt As New PromptPointOptions(Prompt)
            Dim res As PromptPointResult = Application.DocumentManager.MdiActiveDocument.Editor.GetPoint(opt)
            'Si el punto seleccionado es válido se obtiene su valor en XYZ, si no obtenemos un valor vacío
            If res.Status = PromptStatus.OK Then
                ' Z is dropped; only a prompt status of OK sets the coordinates.
                X = res.Value.X
                Y = res.Value.Y
            End If
            Application.DocumentManager.MdiActiveDocument.SendStringToExecute(vbEsc, False, True, False)

        Catch ex As Exception
        End Try

        If TypeOf ConfigLoader.Config.ActMap Is OGCMaps.WMTS Then
            CRSString = CType(ConfigLoader.Config.ActMap, OGCMaps.WMTS).tileSource.Schema.Srs
            ' For WMTS the text after the last colon becomes the code, e.g.
            ' "urn:ogc:def:crs:EPSG::25830" gives "EPSG:25830"; with no colon, LastIndexOf gives
            ' -1 and the whole string is kept.
            CRSString = "EPSG:" & CRSString.Substring(CRSString.LastIndexOf(":") + 1)
        Else
            CRSString = ConfigLoader.Config.ActMap.SRS
        End If

        Return New CSTransform.CSPoint(X, Y, CRSString)
    End Function
End Module
