' Implements a LIDAR height lookup panel for the CAD host: the user types or picks a point,
' chooses a coordinate system, LIDAR model, survey year and altimetric datum, and getCota asks
' ObtenerCota for the height and draws a one-unit guide cell with MarcoLIDAR. Load fills the
' selectors from the configuration. The change handlers keep the model and SRS fields in step with
' the controls. Any change to the coordinates or SRS clears tbCota. Model, datum and year changes
' rerun getCota only while a height is still shown, so only a current result is refreshed.
Option Strict On
Option Explicit On

Imports System.Globalization
Imports CSTransform
Imports LIDAR
Imports ZwDatabaseMgd
Imports ZwSoft.ZwCAD.DatabaseServices
Imports ZwSoft.ZwCAD.EditorInput
Imports ZwSoft.ZwCAD.Geometry
Imports G_Irudia.GenericFunctions


''' <summary>
''' Raises SearchCancelled after btCancel has ended any pending drawing prompt and cleared the
''' height.
''' </summary>
Public Class LIDARControl
    'Event to notify when this control is used to cancel the search
    Public Event SearchCancelled()

    ''' <summary>
    ''' Three rows, one per cbSRS item, in the same order: column 0 holds the code, which may list
    ''' several codes joined by "~", and column 1 holds its localized label.
    ''' </summary>
    Dim SRSs(2, 1) As String
    Dim ModeloLIDAR As ObtenerCota.ModeloLidar = ObtenerCota.ModeloLidar.Suelo
    Dim TipoSRS As ObtenerCota.TipoSRS
    ''' <summary>
    ''' True only while btGetFromDrawing waits for a drawing point, so btCancel knows whether an
    ''' Escape must be sent to end that prompt.
    ''' </summary>
    Dim getting As Boolean

    Private Sub LIDARControl_Load(sender As Object, e As EventArgs) Handles Me.Load
        If ConfigLoader.Config.IsConfigLoaded Then
            ' Items are added only on the first load, so reloading the control does not duplicate
            ' the SRS entries.
            If Me.cbSRS.Items.Count = 0 Then
                Me.SRSs(0, 0) = "25830" : Me.SRSs(0, 1) = ConfigLoader.Config.Lang.getText4Key("SRS." & Me.SRSs(0, 0))
                Me.SRSs(1, 0) = "23030" : Me.SRSs(1, 1) = ConfigLoader.Config.Lang.getText4Key("SRS." & Me.SRSs(1, 0))
                Me.SRSs(2, 0) = "4326" : Me.SRSs(2, 1) = ConfigLoader.Config.Lang.getText4Key("SRS." & Me.SRSs(2, 0))

                Me.cbSRS.Items.Add(Me.SRSs(0, 1))
                Me.cbSRS.Items.Add(Me.SRSs(1, 1))
                Me.cbSRS.Items.Add(Me.SRSs(2, 1))

            End If

            'Select SRS
            Me.cbSRS.SelectedIndex = 0
            ' Preselects the entry whose code ends the active map's SRS text, falling back to
            ' index 0; Exit For leaves only the inner loop, so a later matching row overrides an
            ' earlier one.
            For i As Integer = 0 To Me.cbSRS.Items.Count - 1
                Dim srsCodes As String() = Me.SRSs(i, 0).Split("~"c)
                For j As Integer = 0 To srsCodes.GetUpperBound(0)
                    If ConfigLoader.Config.ActMap.SRS.EndsWith(srsCodes(j)) Then
                        Me.cbSRS.SelectedIndex = i
                        Exit For
                    End If
                Next
            Next

            'Select year
            For Each annoLIDAR As String In ObtenerCota.AnnosLidar
                Me.dupYear.Items.Add(annoLIDAR)
            Next

            'Select altimetric datum
            Me.cbTipoCota.DataSource = ObtenerCota.MarcoAltimetrico
            Me.cbTipoCota.DisplayMember = "texto"
            Me.cbTipoCota.ValueMember = "tipo"

            ' Reverses the order AnnosLidar gave, so index 0 selects the year that was listed
            ' last.
            ArrayList.Adapter(Me.dupYear.Items).Reverse()
            Me.dupYear.SelectedIndex = 0

        End If
    End Sub

    Private Sub ModeloLidar_Change(sender As Object, e As EventArgs) Handles rbVuelo.CheckedChanged, rbSuelo.CheckedChanged
        Dim rb As RadioButton = DirectCast(sender, RadioButton)

        If rb.Checked Then
            If Me.rbVuelo.Checked Then
                ModeloLIDAR = ObtenerCota.ModeloLidar.Vuelo
            Else
                ModeloLIDAR = ObtenerCota.ModeloLidar.Suelo
            End If

            ' A height is shown only if nothing was edited since the last lookup, so this
            ' refreshes a current result rather than querying half-entered input.
            If Me.tbX.Text <> "" And Me.tbY.Text <> "" And Me.tbCota.Text <> "" Then
                Me.getCota()
            End If

        End If
    End Sub

    Private Sub MarcoAltimetrico_Change(sender As Object, e As EventArgs) Handles cbTipoCota.SelectedIndexChanged
        Dim cb As ComboBox = DirectCast(sender, ComboBox)

        If cb.SelectedIndex >= 0 Then
            If Me.tbX.Text <> "" And Me.tbY.Text <> "" And Me.tbCota.Text <> "" Then
                Me.getCota()
            End If
        End If
    End Sub

    Private Sub dupYear_SelectedItemChanged(sender As Object, e As EventArgs) Handles dupYear.SelectedItemChanged
        If Me.tbX.Text <> "" And Me.tbY.Text <> "" And Me.tbCota.Text <> "" Then
            Me.getCota()
        End If
    End Sub

    Private Sub cbSRS_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbSRS.SelectedIndexChanged
        ' Maps the selected row's code to TipoSRS; the label swap below shows longitude/latitude
        ' for 4326 and X/Y for the others.
        Select Case Me.SRSs(Me.cbSRS.SelectedIndex, 0)
            Case "23030" : TipoSRS = ObtenerCota.TipoSRS.EPSG23030
            Case "25830" : TipoSRS = ObtenerCota.TipoSRS.EPSG25830
            Case "4326" : TipoSRS = ObtenerCota.TipoSRS.EPSG4326
            Case "900913" : TipoSRS = ObtenerCota.TipoSRS.EPSG900913
        End Select
        If TipoSRS = ObtenerCota.TipoSRS.EPSG4326 Then
            Me.lbX.Text = ConfigLoader.Config.Lang.getText4Key("SearchCoordinates.Longitude")
            Me.lbY.Text = ConfigLoader.Config.Lang.getText4Key("SearchCoordinates.Latitude")
        Else
            Me.lbX.Text = ConfigLoader.Config.Lang.getText4Key("SearchCoordinates.X")
            Me.lbY.Text = ConfigLoader.Config.Lang.getText4Key("SearchCoordinates.Y")
        End If
        ' Clears the height because the same numbers now mean a different coordinate system.
        Me.tbCota.Text = ""
    End Sub

    Private Sub tb_TextChanged(sender As Object, e As EventArgs) Handles tbY.TextChanged, tbX.TextChanged
        Me.tbCota.Text = ""
    End Sub

    Private Sub btCancel_Click(sender As Object, e As EventArgs) Handles btCancel.Click
        ' Sends Escape to the active document to end the point prompt started in btGetFromDrawing.
        If getting Then : ZwSoft.ZwCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.SendStringToExecute(vbEsc, False, True, True) : End If 'we must exit command when this control is used to cancel the search
        Me.tbCota.Text = ""
        RaiseEvent SearchCancelled()
    End Sub

    Private Sub btOK_Click(sender As Object, e As EventArgs) Handles btOK.Click
        Me.getCota()
    End Sub

    Private Sub btGetFromDrawing_Click(sender As Object, e As EventArgs) Handles btGetFromDrawing.Click
        getting = True 'to exit modal command
        AppActivate(ZwSoft.ZwCAD.ApplicationServices.Application.MainWindow.Text) 'to avoid losing focus

        'Activate appropriate SRS
        Dim activeSRS As String
        ' WMTS maps take the SRS from the tile schema: the text after its last colon gets "EPSG:"
        ' prepended so both branches yield "EPSG:<code>".
        If ConfigLoader.Config.ActMap.GetType Is GetType(OGCMaps.WMTS) Then
            activeSRS = DirectCast(ConfigLoader.Config.ActMap, OGCMaps.WMTS).tileSource.Schema.Srs
            activeSRS = "EPSG:" & activeSRS.Substring(activeSRS.LastIndexOf(":") + 1)
        Else
            activeSRS = ConfigLoader.Config.ActMap.SRS
        End If
        ' SRSs.Length is 6, so 6 / 2 - 1 = 2 and rows 0 to 2 are checked against the code after
        ' the colon, e.g. "25830" from "EPSG:25830".
        For i As Integer = 0 To CInt((Me.SRSs.Length / 2) - 1)
            If Me.SRSs(i, 0) = activeSRS.Split(":"c)(1) Then
                cbSRS.SelectedIndex = i
                Exit For
            End If
        Next

        'Get coordinates from the user
        Dim cspt As CSTransform.CSPoint = Global.G_Irudia.GetPoint.getPoint(ConfigLoader.Config.Lang.getText4Key("LIDAR.SelectPoint"))

        'Transform to current TM
        If TipoSRS.ToString.IndexOf(CStr(cspt.SRID)) < 0 Then
            ' Reprojects only when the point's SRID is not part of the TipoSRS name; e.g.
            ' "EPSG25830" contains 25830, so such a point is kept as is. Indexes 0, 1 and 2 follow
            ' the SRSs row order.
            If Me.cbSRS.SelectedIndex = 0 Then : cspt = cspt.TransformToCS("EPSG:25830")
            Else
                If Me.cbSRS.SelectedIndex = 1 Then : cspt = cspt.TransformToCS("EPSG:23030")
                Else
                    If Me.cbSRS.SelectedIndex = 2 Then : cspt = cspt.TransformToCS("EPSG:4326")
                    End If
                End If
            End If
        End If

        'Set coordinates in the textboxes
        If cspt.Y <> 0 Then
            If TipoSRS = ObtenerCota.TipoSRS.EPSG4326 Then
                Me.tbX.Text = CStr(cspt.X)
                Me.tbY.Text = CStr(cspt.Y)
            Else
                ' Projected coordinates are snapped to the centre of their one-unit cell:
                ' 512345.87 becomes 512345 + 0.5 = 512345.5.
                Me.tbX.Text = CStr(Math.Floor(cspt.X) + 0.5)
                Me.tbY.Text = CStr(Math.Floor(cspt.Y) + 0.5)
            End If
        End If
        ' Cleared before the lookup, so btCancel no longer sends Escape once the prompt has
        ' returned.
        getting = False

        'Get height directly, unless the point prompt was cancelled
        If cspt.Y <> 0 Then Me.getCota()

    End Sub

    Private Function getCota() As Boolean
        ' Returns False, after showing a message, on empty or unparseable coordinates or on a
        ' LidarException; True otherwise.
        getCota = True
        If String.IsNullOrEmpty(Me.tbX.Text) Or String.IsNullOrEmpty(Me.tbY.Text) Then
            MsgBox(ConfigLoader.Config.Lang.getText4Key("LIDAR.ERROR.EmptyNumbers"), MsgBoxStyle.Exclamation, ConfigLoader.Config.AppName)
            getCota = False
        Else
            ' PunComa signals text it cannot read as a number by returning negative infinity.
            If PunComa(Me.tbX.Text) = Double.NegativeInfinity Or PunComa(Me.tbY.Text) = Double.NegativeInfinity Then
                MsgBox(ConfigLoader.Config.Lang.getText4Key("LIDAR.ERROR.NoNumbers"), MsgBoxStyle.Exclamation, ConfigLoader.Config.AppName)
                getCota = False
            Else
                Try
                    'Get height
                    Me.tbCota.Text = ObtenerCota.getCota(PunComa(Me.tbX.Text), PunComa(Me.tbY.Text), CStr(cbTipoCota.SelectedValue), Me.TipoSRS, Me.ModeloLIDAR, CStr(dupYear.SelectedItem)).ToString(".00", CultureInfo.InvariantCulture)
                    'Draw marking lines
                    If TipoSRS = ObtenerCota.TipoSRS.EPSG4326 Then
                        ' Geographic input is moved to EPSG:25830, truncated to the enclosing
                        ' one-unit cell, and both cell corners are converted back to EPSG:4326 so
                        ' the guide lines match the LIDAR grid. Inside this branch SRSLidar is
                        ' always "EPSG:4326".
                        Dim SRSLidar As String = ""
                        Select Case TipoSRS
                            Case ObtenerCota.TipoSRS.EPSG23030 : SRSLidar &= "EPSG:23030"
                            Case ObtenerCota.TipoSRS.EPSG25830 : SRSLidar &= "EPSG:25830"
                            Case ObtenerCota.TipoSRS.EPSG4326 : SRSLidar &= "EPSG:4326"
                            Case ObtenerCota.TipoSRS.EPSG900913 : SRSLidar &= "EPSG:900913"
                            Case Else : Throw New LidarException(ConfigLoader.Config.Lang.getText4Key("LIDAR.BadSRS"), Nothing)
                        End Select
                        Dim cspLidar As CSPoint = New CSPoint(PunComa(Me.tbX.Text), PunComa(Me.tbY.Text), SRSLidar).TransformToCS("EPSG:25830")
                        Dim cslp1 As CSPoint = New CSPoint(Fix(cspLidar.X), Fix(cspLidar.Y), "EPSG:25830").TransformToCS("EPSG:4326")
                        Dim cslp2 As CSPoint = New CSPoint(Fix(cspLidar.X) + 1, Fix(cspLidar.Y) + 1, "EPSG:25830").TransformToCS("EPSG:4326")
                        MarcoLIDAR.DrawGuideLines(cslp1.X, cslp1.Y, cslp2.X, cslp2.Y)
                    Else
                        ' Projected input draws the cell directly: X 512345.5 gives corners 512345
                        ' and 512346.
                        MarcoLIDAR.DrawGuideLines(Fix(PunComa(Me.tbX.Text)), Fix(PunComa(Me.tbY.Text)), Fix(PunComa(Me.tbX.Text)) + 1, Fix(PunComa(Me.tbY.Text)) + 1)
                    End If
                    'Return value
                    getCota = True
                Catch ex As LidarException
                    ' Only LidarException is handled here, clearing the stale height; other
                    ' exceptions propagate to the caller.
                    Me.tbCota.Text = ""
                    MessageBox.Show(ex.Message, ConfigLoader.Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    getCota = False
                End Try
            End If
        End If
    End Function

End Class
