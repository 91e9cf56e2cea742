''' <summary>
''' Builds a cascade of combo boxes for one configured search and turns the final choice into a map
''' extent. Prepare creates a label and a combo for each level, named "lb" and "cb" plus the level
''' number, and fills only the first combo. Selecting an item in level n clears every lower combo
''' and fills level n+1 from the chosen relation's Relateds. OK walks the selections from cb1 down
''' to the last level and raises SearchMade with that relation's bounding box and EPSG; Cancel
''' raises SearchCancelled.
''' </summary>
Public Class ctlSearches

    ''' <summary>
    ''' Combo item whose displayed text is Name and whose Value is the relation ID used as a lookup
    ''' key.
    ''' </summary>
    Private Class cbItm
        Public Name As String
        Public Value As String
        Public Sub New(ByVal Name As String, ByVal Value As String)
            Me.Name = Name
            Me.Value = Value
        End Sub
        Public Overrides Function toString() As String
            Return Name
        End Function
    End Class

    Dim MySearch As DynamicSearches.Search


#Region "Eventos"
    Event SearchMade(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal SRS As String)
    Event SearchCancelled()
#End Region

    Sub Prepare(ByVal SearchID As Integer)
        ' The controls are copied with ToList first, because disposing a child removes it from
        ' Panel1.Controls during the loop.
        For Each c As Control In Panel1.Controls.Cast(Of Control)().ToList() : c.Dispose() : Next
        Panel1.Controls.Clear()
        MySearch = ConfigLoader.Config.Searches.Item(SearchID)
        If MySearch.Traductions.ContainsKey(ConfigLoader.Config.ActLang) Then
            lbBusqueda.Text = MySearch.Traductions(ConfigLoader.Config.ActLang)
        Else
            lbBusqueda.Text = MySearch.Traductions(MySearch.Traductions(0))
        End If

        ' Layout example: with a label height of 13 and a combo height of 21, the first combo sits
        ' at top 13 and the next label at 37.
        Dim LeftPos = 3
        Dim TopPos = 3
        Dim ComboSep = 3

        For i = 1 To MySearch.NumLevels
            Dim NewLabel As Label = New Label()
            ' The combo and label names must stay a prefix plus the level number: the handler
            ' parses the level from Substring(2), and the other methods look the combos up by
            ' name.
            NewLabel.Name = "lb" & i
            If MySearch.Levels(i).ContainsKey(ConfigLoader.Config.ActLang) Then
                NewLabel.Text = MySearch.Levels(i)(ConfigLoader.Config.ActLang)
            Else
                NewLabel.Text = MySearch.Levels(i)(MySearch.Levels(i)(0))
            End If
            NewLabel.AutoSize = True
            NewLabel.Width = 140
            NewLabel.Left = LeftPos
            NewLabel.Top = TopPos
            Panel1.Controls.Add(NewLabel)
            ' Each label overlaps its combo by 3 pixels, so the label goes to the back and the
            ' combo is drawn over it.
            NewLabel.SendToBack()
            TopPos = TopPos + (NewLabel.Height - 3)
            Dim NewComboBox As ComboBox = New ComboBox()
            NewComboBox.Name = "cb" & i
            NewComboBox.Width = 294
            NewComboBox.Left = LeftPos
            NewComboBox.Top = TopPos
            ' Sorting reorders the items by Name, so the code reads the selected cbItm.Value
            ' instead of relying on indexes.
            NewComboBox.Sorted = True
            NewComboBox.AutoCompleteMode = Windows.Forms.AutoCompleteMode.SuggestAppend
            NewComboBox.AutoCompleteSource = Windows.Forms.AutoCompleteSource.ListItems
            AddHandler NewComboBox.SelectedIndexChanged, AddressOf ComboBox_SelectedIndexChanged
            Panel1.Controls.Add(NewComboBox)
            NewComboBox.BringToFront()
            TopPos = TopPos + (NewComboBox.Height + ComboSep)
        Next

        ' Only level 1 is filled here; the lower combos stay empty until a selection cascades to
        ' them.
        For Each s In MySearch.Relations.Keys
            Dim r As DynamicSearches.Relation = MySearch.Relations(s)
            Dim aName As String = ""
            If r.Names.ContainsKey(ConfigLoader.Config.ActLang) Then
                aName = r.Names(ConfigLoader.Config.ActLang)
            Else
                aName = r.Names(r.Names(0))
            End If
            DirectCast(Panel1.Controls("cb1"), ComboBox).Items.Add(New cbItm(aName, r.ID))
        Next


    End Sub
    Private Sub ComboBox_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' Returns when nothing is selected, so the cascade never reads a missing SelectedItem.
        If DirectCast(sender, ComboBox).SelectedIndex < 0 Then Exit Sub
        ' "cb3" yields "3", which is converted implicitly to the integer 3.
        Dim NivelActual As Integer = sender.name.toString().Substring(2)
        ' The last level has no combo below it to fill.
        If NivelActual < MySearch.NumLevels Then
            ' Clears every lower level, not just the next one, so no stale choice from the
            ' previous path remains.
            For i = NivelActual + 1 To MySearch.NumLevels
                DirectCast(Panel1.Controls("cb" & i), ComboBox).Items.Clear()
            Next
            Dim RelationSel As DynamicSearches.Relation
            If NivelActual > 1 Then
                ' Walks from the cb1 relation through the selections in cb2 up to the combo of
                ' NivelActual. For NivelActual = 3, it looks up cb2's key, then cb3's key, and returns
                ' that relation.
                RelationSel = getSubItemByKey(2, NivelActual, MySearch.Relations(DirectCast(DirectCast(Panel1.Controls("cb1"), ComboBox).SelectedItem, cbItm).Value))
            Else
                ' At level 1 the selected relation comes straight from the search's top-level
                ' Relations.
                RelationSel = MySearch.Relations(DirectCast(DirectCast(Panel1.Controls("cb1"), ComboBox).SelectedItem, cbItm).Value)
            End If
            ' Fills the next level with the children of the selected relation.
            For Each s In RelationSel.Relateds.Keys
                Dim r As DynamicSearches.Relation = RelationSel.Relateds(s)
                Dim aName As String = ""
                If r.Names.ContainsKey(ConfigLoader.Config.ActLang) Then
                    aName = r.Names(ConfigLoader.Config.ActLang)
                Else
                    aName = r.Names(r.Names(0))
                End If
                ' & binds looser than +, so this names "cb" & (NivelActual + 1).
                DirectCast(Panel1.Controls("cb" & NivelActual + 1), ComboBox).Items.Add(New cbItm(aName, r.ID))
            Next
        End If
    End Sub
    ''' <summary>
    ''' Recurses one level per call, starting at CurLevel = 2, and descends through Relateds by the
    ''' ID selected in each combo until it reaches MaxLevel; this takes MaxLevel - 1 lookups.
    ''' </summary>
    Private Function getSubItemByKey(ByVal CurLevel As Integer, ByVal MaxLevel As Integer, ByVal MainRelation As DynamicSearches.Relation) As DynamicSearches.Relation
        Dim aID As String = DirectCast(DirectCast(Panel1.Controls("cb" & CurLevel), ComboBox).SelectedItem, cbItm).Value
        Dim RR As DynamicSearches.Relation
        If CurLevel < MaxLevel Then
            RR = getSubItemByKey(CurLevel + 1, MaxLevel, MainRelation.Relateds(aID))
        Else
            RR = MainRelation.Relateds(aID)
        End If
        Return RR
    End Function

    Private Sub btCancel_Click(sender As Object, e As EventArgs) Handles btCancel.Click
        RaiseEvent SearchCancelled()
    End Sub

    Private Sub btOK_Click(sender As Object, e As EventArgs) Handles btOK.Click
        ' Clearing cascades downward, so a selection in the last combo means every level above it
        ' is also selected and consistent with it.
        If DirectCast(Panel1.Controls("cb" & MySearch.NumLevels), ComboBox).SelectedIndex >= 0 Then
            Dim RelationSel As DynamicSearches.Relation
            RelationSel = MySearch.Relations(DirectCast(DirectCast(Panel1.Controls("cb1"), ComboBox).SelectedItem, cbItm).Value)
            If MySearch.NumLevels > 1 Then
                ' Uses the same walk as getSubItemByKey, done in a loop and continued down to the
                ' last level.
                For i = 2 To MySearch.NumLevels
                    RelationSel = RelationSel.Relateds(DirectCast(DirectCast(Panel1.Controls("cb" & i), ComboBox).SelectedItem, cbItm).Value)
                Next
            End If
            RaiseEvent SearchMade(RelationSel.BoundingBox.XMin, RelationSel.BoundingBox.YMin,
                                      RelationSel.BoundingBox.XMax, RelationSel.BoundingBox.YMax, RelationSel.EPSG)
        Else
            ' Shown when the last level has no selection; no event is raised.
            MsgBox(ConfigLoader.Config.Lang.getText4Key("Search.ERROR.EmptyItems"), MsgBoxStyle.Information, ConfigLoader.Config.AppName)
        End If
    End Sub

End Class
