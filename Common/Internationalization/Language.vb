Imports System.IO

Namespace Internationalization

    ''' <summary>
    ''' The texts of one language, read from lang/&lt;code&gt;.xml beside this assembly:
    ''' &lt;language code="en" name="English"&gt;&lt;text key="..."&gt;...&lt;/text&gt;...&lt;/language&gt;
    ''' </summary>
    Public Class Language

        Private Shared pAvailables As DataSet
        Private ReadOnly pCode As String
        Private ReadOnly texts As New Dictionary(Of String, String)

        Private Shared Function LangFolder() As String
            Return ConfigLoader.Config.getMyPath() & "lang"
        End Function

        ''' <summary>
        ''' Table 0 holds one row (LangCode, LangName) per language file, in file-name order.
        ''' </summary>
        Public Shared ReadOnly Property getAvailables As DataSet
            Get
                If pAvailables Is Nothing Then
                    Dim ds As New DataSet
                    Dim t As DataTable = ds.Tables.Add("Languages")
                    t.Columns.Add("LangCode")
                    t.Columns.Add("LangName")
                    Dim files As String() = Directory.GetFiles(LangFolder(), "*.xml")
                    Array.Sort(files, StringComparer.Ordinal)
                    For Each f In files
                        Dim root As XElement = XDocument.Load(f).Root
                        t.Rows.Add(root.@code, root.@name)
                    Next
                    pAvailables = ds
                End If
                Return pAvailables
            End Get
        End Property

        Public Sub New(code As String)
            pCode = code
            For Each el In XDocument.Load(Path.Combine(LangFolder(), code & ".xml")).Root.<text>
                texts(el.@key) = el.Value
            Next
        End Sub

        Public ReadOnly Property LanguageCode As String
            Get
                Return pCode
            End Get
        End Property

        ''' <summary>
        ''' The text for key; a key with no text (e.g. "SRS." of an unlisted code) comes back as it is.
        ''' </summary>
        Public Function getText4Key(key As String) As String
            Dim t As String = Nothing
            If key IsNot Nothing AndAlso texts.TryGetValue(key, t) Then Return t
            Return key
        End Function

        ''' <summary>
        ''' Sets the Text of every control below target whose Tag is a non-empty String key.
        ''' Image-only buttons (background image, no text) get the text as a tooltip instead, when tips is given.
        ''' </summary>
        Public Sub setTexts(target As Control, tips As ToolTip)
            For Each c As Control In target.Controls
                Dim key As String = TryCast(c.Tag, String)
                If Not String.IsNullOrEmpty(key) Then
                    If c.Text = "" AndAlso c.BackgroundImage IsNot Nothing Then
                        If tips IsNot Nothing Then tips.SetToolTip(c, getText4Key(key))
                    Else
                        c.Text = getText4Key(key)
                    End If
                End If
                setTexts(c, tips)
            Next
        End Sub

    End Class

End Namespace
