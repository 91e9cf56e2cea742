''' <summary>
''' A coordinate entry control that collects an X/Y pair and a spatial reference code and reports
''' them through events. The constructor fills the reference list from SRSs and preselects the entry
''' that matches the active map's SRS. Key handlers limit typing to numeric characters. OK raises
''' SearchMade with the code from the SRSs row at the selected combo index, and Cancel raises
''' SearchCancelled. Picking another entry relabels the two axes.
''' </summary>
Public Class GoToCoords
    Public Event SearchMade(ByVal X As Double, ByVal Y As Double, ByVal SRS As String)
    Public Event SearchCancelled()
    ''' <summary>
    ''' Row i holds a code in column 0 and its localized label in column 1; row order must match
    ''' cbSRS item order, because the selected index is used to look up the code.
    ''' </summary>
    Private SRSs(2, 1) As String
    Private changing As Boolean = False
    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        'Estas Sentencias se introducen despues del Sub InitializeComponent ---------
        If ConfigLoader.Config.IsConfigLoaded Then
            If cbSRS.Items.Count = 0 Then
                SRSs(0, 0) = "25830"
                SRSs(0, 1) = ConfigLoader.Config.Lang.getText4Key("SRS." + SRSs(0, 0))
                SRSs(1, 0) = "23030"
                SRSs(1, 1) = ConfigLoader.Config.Lang.getText4Key("SRS." + SRSs(1, 0))
                SRSs(2, 0) = "4326"
                SRSs(2, 1) = ConfigLoader.Config.Lang.getText4Key("SRS." + SRSs(2, 0))
                cbSRS.Items.Add(SRSs(0, 1))
                cbSRS.Items.Add(SRSs(1, 1))
                cbSRS.Items.Add(SRSs(2, 1))
            End If
            cbSRS.SelectedIndex = 0

            ' A code may list alternatives separated by "~". Exit For leaves only the inner loop,
            ' so the last matching row wins; for example, an active SRS ending in "4326" selects
            ' index 2.
            For i As Integer = 0 To cbSRS.Items.Count - 1
                Dim srsCodes() As String = SRSs(i, 0).Split("~"c)
                For j As Integer = 0 To srsCodes.GetUpperBound(0)
                    If ConfigLoader.Config.ActMap.SRS.EndsWith(srsCodes(j)) Then
                        cbSRS.SelectedIndex = i
                        Exit For
                    End If
                Next
            Next
        End If

        '------------------------------------------------------------------------------
    End Sub

    Private Sub tb_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tbX.KeyPress, tbY.KeyPress
        e.KeyChar = limitTextInput(sender, e.KeyChar)
    End Sub
    ''' <summary>
    ''' Returns the character to keep, or vbNullChar to discard the keystroke. A minus is accepted
    ''' only at position 0 when none is present. A comma becomes a period, and only one period is
    ''' allowed.
    ''' </summary>
    Private Function limitTextInput(Source As Object, KeyChar As Char) As Char
        '0-9, '.' '-' can be used in the coordinates
        If "0123456789".Contains(CStr(KeyChar)) Or KeyChar = Chr(Keys.Back) Then
            limitTextInput = KeyChar
        ElseIf KeyChar = "-"c Then
            If CType(Source, TextBox).SelectionStart = 0 And Not Source.text.ToString.Contains("-") Then
                limitTextInput = KeyChar
            Else
                limitTextInput = vbNullChar
            End If
        ElseIf KeyChar = "."c Or KeyChar = ","c Then
            If Not Source.text.ToString.Contains(".") Then
                limitTextInput = "."c
            Else
                limitTextInput = vbNullChar
            End If
        Else
            limitTextInput = vbNullChar
        End If
    End Function

    Private Sub btOK_Click(sender As Object, e As EventArgs) Handles btOK.Click
        RaiseEvent SearchMade(PunComa(tbX.Text), PunComa(tbY.Text), SRSs(cbSRS.SelectedIndex, 0))
    End Sub

    Private Sub btCancel_Click(sender As Object, e As EventArgs) Handles btCancel.Click
        RaiseEvent SearchCancelled()
    End Sub

    Private Sub cbSRS_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbSRS.SelectedIndexChanged
        ' The first two rows get X/Y labels; any other row gets longitude/latitude labels.
        If cbSRS.Text = SRSs(0, 1) Or cbSRS.Text = SRSs(1, 1) Then
            lbX.Text = ConfigLoader.Config.Lang.getText4Key("SearchCoordinates.X")
            lbY.Text = ConfigLoader.Config.Lang.getText4Key("SearchCoordinates.Y")
        Else
            lbX.Text = ConfigLoader.Config.Lang.getText4Key("SearchCoordinates.Longitude")
            lbY.Text = ConfigLoader.Config.Lang.getText4Key("SearchCoordinates.Latitude")
        End If
    End Sub
End Class
