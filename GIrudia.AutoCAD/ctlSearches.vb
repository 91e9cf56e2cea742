Imports DynamicSearches
Imports ConfigLoader
Imports Internationalization

''' <summary>
''' Builds one label and combo box per search level. Each combo box is filled from the selection in
''' the previous one.
''' </summary>
Public Class ctlSearches

    Private MySearch As Search

    Public Event SearchMade(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal SRS As String)
    Public Event SearchCancelled()

    ''' <summary>
    ''' Prepara el control para realizar la búsqueda
    ''' </summary>
    ''' <param name="SearchID">Identificador de la búsqueda a ejecutar</param>
    Public Sub Prepare(ByVal SearchID As Integer)
        For Each c As Control In Panel1.Controls.Cast(Of Control)().ToList() : c.Dispose() : Next
        Panel1.Controls.Clear()
        MySearch = Config.Searches(SearchID)   'Obtiene la búsqueda a realizar
        'Recupera el título de la búsqueda
        If MySearch.Traductions.ContainsKey(Config.ActLang) Then
            lbBusqueda.Text = MySearch.Traductions(Config.ActLang)
        Else
            lbBusqueda.Text = MySearch.Traductions(MySearch.Traductions(0))
        End If

        'Prepara el control
        Dim LeftPos As Integer = 3   'Posición a la izquierda de los controles
        Dim TopPos As Integer = 3     'Posición actual de introducción de controles
        Dim ComboSep As Integer = 3
        ' Combo boxes are named "cb1" to "cbN". The change handler reads the level from the text
        ' after "cb", so the names must keep this form.
        For ThisLevel As Integer = 1 To MySearch.NumLevels
            'Crea el label
            Dim NewLabel As New Label
            NewLabel.Name = "lb" & ThisLevel
            'Coge el texto asociado a la búsqueda
            If MySearch.Levels(ThisLevel).ContainsKey(Config.ActLang) Then
                NewLabel.Text = MySearch.Levels(ThisLevel)(Config.ActLang)
            Else
                NewLabel.Text = MySearch.Levels(ThisLevel)(MySearch.Levels(ThisLevel)(0))
            End If
            NewLabel.AutoSize = True
            NewLabel.Width = 140
            NewLabel.Left = LeftPos
            NewLabel.Top = TopPos
            Panel1.Controls.Add(NewLabel)
            NewLabel.SendToBack()
            ' The next row starts 3 pixels above the label's bottom. SendToBack and BringToFront
            ' keep the combo box on top where the two overlap.
            TopPos += NewLabel.Height - 3
            'Crea el combobox
            Dim cbox As New ComboBox
            cbox.Name = "cb" & ThisLevel
            cbox.Width = 294
            cbox.Left = LeftPos
            cbox.Top = TopPos
            ' Items are cbItm. Sorting and display use the translated name, while the relation ID
            ' stays in Value.
            cbox.Sorted = True
            cbox.AutoCompleteMode = AutoCompleteMode.SuggestAppend
            cbox.AutoCompleteSource = AutoCompleteSource.ListItems
            AddHandler cbox.SelectedIndexChanged, AddressOf ComboBox_SelectedIndexChanged
            Panel1.Controls.Add(cbox)
            cbox.BringToFront()
            TopPos += cbox.Height + ComboSep
        Next

        'Rellena el primer combobox
        For Each k_Rel As String In MySearch.Relations.Keys
            Dim aRelation As Relation = MySearch.Relations(k_Rel)
            Dim sName As String = ""
            If aRelation.Names.ContainsKey(Config.ActLang) Then
                sName = aRelation.Names(Config.ActLang)
            Else
                sName = aRelation.Names(aRelation.Names(0))
            End If
            CType(Panel1.Controls("cb1"), ComboBox).Items.Add(New cbItm(sName, aRelation.ID))
        Next
    End Sub

    ''' <summary>
    ''' Control de gestión del cambio de elemento seleccionado.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If DirectCast(sender, ComboBox).SelectedIndex < 0 Then Exit Sub
        'Calcula el nivel actual. 'Coge los controles siguientes
        Dim NivelActual As Integer = sender.name.ToString.Substring(2) 'Name es cbN siendo N el nivel actual
        ' The last level has no following combo box to fill.
        If NivelActual < MySearch.NumLevels Then
            'Limpia el combo siguiente
            For level As Integer = NivelActual + 1 To MySearch.NumLevels
                CType(Panel1.Controls("cb" & level), ComboBox).Items.Clear()
            Next
            'Rellena el combobox siguiente
            Dim RelationSel As Relation
            ' Below level 1, the tree is walked from the cb1 relation through each selected level.
            If NivelActual > 1 Then
                'Llama a una función recursiva que devuelve la Relación que hay que investigar a partir del 
                'nivel en el que que podemos saber la relación del elemento seleccionado.
                RelationSel = getSubItemByKey(2, NivelActual, MySearch.Relations(CType(CType(Panel1.Controls("cb1"), ComboBox).SelectedItem, cbItm).Value))
            Else
                RelationSel = MySearch.Relations(CType(CType(Panel1.Controls("cb1"), ComboBox).SelectedItem, cbItm).Value)
            End If
            For Each k_rel As String In RelationSel.Relateds.Keys
                Dim aRelation As Relation = RelationSel.Relateds(k_rel)
                Dim sName As String = ""
                If aRelation.Names.ContainsKey(Config.ActLang) Then
                    sName = aRelation.Names(Config.ActLang)
                Else
                    sName = aRelation.Names(aRelation.Names(0))
                End If
                CType(Panel1.Controls("cb" & NivelActual + 1), ComboBox).Items.Add(New cbItm(sName, aRelation.ID))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Descends one Relateds entry per level from CurLevel to MaxLevel. Example: MaxLevel 3 reads
    ''' cb2, then cb3, and returns the cb3 relation.
    ''' </summary>
    Private Function getSubItemByKey(ByVal CurLevel As Integer, ByVal MaxLevel As Integer, ByVal MainRelation As Relation) As Relation
        Dim item As String = CType(CType(Panel1.Controls("cb" & CurLevel), ComboBox).SelectedItem, cbItm).Value
        If CurLevel < MaxLevel Then
            Return getSubItemByKey(CurLevel + 1, MaxLevel, MainRelation.Relateds(item))
        Else
            Return MainRelation.Relateds(item)
        End If
    End Function

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        RaiseEvent SearchCancelled()
    End Sub

    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        'Realizamos los controles para evitar que no haya elementos seleccionados
        If CType(Panel1.Controls("cb" & MySearch.NumLevels), ComboBox).SelectedIndex >= 0 Then
            'Realiza la busqueda
            Dim CurrentRelation As Relation = MySearch.Relations(CType(CType(Panel1.Controls("cb1"), ComboBox).SelectedItem, cbItm).Value)
            If MySearch.NumLevels > 1 Then
                For level As Integer = 2 To MySearch.NumLevels
                    CurrentRelation = CurrentRelation.Relateds(CType(CType(Panel1.Controls("cb" & level), ComboBox).SelectedItem, cbItm).Value)
                Next
            End If
            ' Sends the bounding box and the EPSG code, as text, of the deepest selected relation.
            RaiseEvent SearchMade(CurrentRelation.BoundingBox.XMin, CurrentRelation.BoundingBox.YMin, CurrentRelation.BoundingBox.XMax, CurrentRelation.BoundingBox.YMax, CurrentRelation.EPSG)
        Else
            MsgBox(Config.Lang.getText4Key("Search.ERROR.EmptyItems"), MsgBoxStyle.Information, Config.AppName)
        End If
    End Sub

    Private Class cbItm
        Public Name As String
        Public Value As String

        Public Sub New(ByVal Name As String, ByVal Value As String)
            Me.Name = Name
            Me.Value = Value
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class
End Class
