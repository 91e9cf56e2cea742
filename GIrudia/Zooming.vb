' Sets the current view of the active drawing to a given window, or recentres it at the current
' zoom. In a layout whose paper space is active, it first switches into the current viewport so
' the view change applies there.
Imports ZwSoft.ZwCAD.DatabaseServices

Public Class Zooming

    ''' <summary>
    ''' CenterPoint is the midpoint of the two corners, and Height and Width are the side lengths.
    ''' Example: (0, 0) to (200, 100) gives centre (100, 50), width 200 and height 100.
    ''' </summary>
    Public Shared Sub ZoomWindow(ByVal XMin As Double, ByVal YMin As Double, ByVal XMax As Double, ByVal YMax As Double)
        Dim pt1 As New ZwSoft.ZwCAD.Geometry.Point2d(XMin, YMin)
        Dim pt2 As New ZwSoft.ZwCAD.Geometry.Point2d(XMax, YMax)
        Dim acView As New ViewTableRecord
        acView.CenterPoint = pt1 + (pt2 - pt1) / 2
        acView.Height = pt2.Y - pt1.Y
        acView.Width = pt2.X - pt1.X
        If Not String.Equals(LayoutManager.Current.CurrentLayout, "model", StringComparison.InvariantCultureIgnoreCase) Then
            If ZwSoft.ZwCAD.ApplicationServices.Application.GetSystemVariable("CVPORT") = 1 Then
                ZwSoft.ZwCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.SwitchToModelSpace()
            End If
        End If
        ZwSoft.ZwCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.SetCurrentView(acView)
    End Sub

    Public Shared Sub Center(ByVal X As Double, ByVal Y As Double)
        Dim viewctr As ZwSoft.ZwCAD.Geometry.Point3d = ZwSoft.ZwCAD.ApplicationServices.Application.GetSystemVariable("VIEWCTR") 'Centre actual de la vista
        Dim screenSize As ZwSoft.ZwCAD.Geometry.Point2d = ZwSoft.ZwCAD.ApplicationServices.Application.GetSystemVariable("SCREENSIZE") ' Screen size in pixels
        Dim viewsize As Double = ZwSoft.ZwCAD.ApplicationServices.Application.GetSystemVariable("VIEWSIZE") 'Alçada de la finestra en metres

        'Calcular la amplada de la finestra en metres
        Dim w = viewsize * screenSize.X / screenSize.Y


        ' Keeps the current zoom: the window has the present width and height, moved so it is
        ' centred on X, Y.
        ZoomWindow(X - w / 2, Y - viewsize / 2, X + w / 2, Y + viewsize / 2)
    End Sub

End Class
