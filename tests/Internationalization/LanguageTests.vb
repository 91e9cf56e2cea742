Imports Internationalization

Public Class LanguageTests

    <Fact>
    Public Sub AvailablesListsEnglishAndSpanishInFileOrder()
        ' getAvailables gives a DataSet whose first table holds one row per language, with
        ' LangCode and LangName columns, in the order asserted here.
        Dim t = Language.getAvailables.Tables(0)
        Assert.Equal({"en", "es"}, t.Rows.Cast(Of Data.DataRow).Select(Function(r) CStr(r("LangCode"))).ToArray())
        Assert.Equal("Español", t.Rows(1)("LangName"))
    End Sub

    <Fact>
    Public Sub BothFilesHoldTheSameKeys()
        ' Keys are read straight from lang/<code>.xml beside the Language assembly and sorted
        ' ordinally, so the two files may list them in different orders, but a key missing from
        ' either file makes the arrays differ.
        Dim keys = Function(code As String) XDocument.Load(Path.Combine(Path.GetDirectoryName(New Uri(GetType(Language).Assembly.CodeBase).LocalPath), "lang", code & ".xml")).Root.Elements("text").Select(Function(e) e.Attribute("key").Value).OrderBy(Function(k) k, StringComparer.Ordinal).ToArray()
        Assert.Equal(keys("en"), keys("es"))
    End Sub

    <Theory>
    <InlineData("en", "Maps", "Current vertices: 3 of 10")>
    Public Sub TextsAndPatternsPerLanguage(code As String, maps As String, counter As String)
        Dim lang As New Language(code)
        Assert.Equal(code, lang.LanguageCode)
        Assert.Equal(maps, lang.getText4Key("main.maps"))
        ' The text for this key is a composite format pattern, filled here with 3 and 10.
        Assert.Equal(counter, String.Format(lang.getText4Key("TerrainProfile.CurrentVertexCount"), 3, 10))
    End Sub

    <Fact>
    Public Sub MissingKeyComesBackAsItIs()
        Dim lang As New Language("en")
        ' An unknown key is echoed back unchanged, and a Nothing key gives Nothing.
        Assert.Equal("SRS.12345", lang.getText4Key("SRS.12345"))
        Assert.Null(lang.getText4Key(Nothing))
    End Sub

    <Theory>
    <InlineData("en", "Year:", "Get height")>
    Public Sub SetTextsWalksNestedControls(code As String, year As String, tip As String)
        ' The tagged controls sit in a GroupBox inside the Panel, so setTexts must recurse through
        ' child collections to reach them; empty or non-string Tags are left alone.
        Dim form As New Panel, box As New GroupBox With {.Tag = "LIDAR.Caption"}
        Dim lbYear As New Label With {.Tag = "LIDAR.año", .Text = "x"}
        Dim noKey As New Label With {.Tag = "", .Text = "keep"}
        Dim objTag As New RadioButton With {.Tag = New Object, .Text = "keep"}
        Dim imageOnly As New Button With {.Tag = "LIDAR.GetInfo", .BackgroundImage = New Drawing.Bitmap(1, 1)}
        box.Controls.AddRange({lbYear, noKey, objTag, imageOnly})
        form.Controls.Add(box)
        Dim tips As New ToolTip

        Dim lang As New Language(code)
        lang.setTexts(form, tips)

        Assert.Equal("LIDAR", box.Text)
        Assert.Equal(year, lbYear.Text)
        Assert.Equal("keep", noKey.Text)
        Assert.Equal("keep", objTag.Text)
        ' A control with a background image gets no Text; its text goes to the ToolTip instead,
        ' and with Nothing for the ToolTip the Text still stays empty.
        Assert.Equal("", imageOnly.Text)
        Assert.Equal(tip, tips.GetToolTip(imageOnly))
        lang.setTexts(form, Nothing)
        Assert.Equal("", imageOnly.Text)
    End Sub

End Class
