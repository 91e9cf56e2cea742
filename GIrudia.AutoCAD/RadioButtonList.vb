' Turns a list box into an owner-drawn list where each row shows a radio button glyph before its
' text, and the selected row is the checked one. The constructor forces OwnerDrawFixed and
' measures the glyph once. The overridden properties lock selection to a single item and tie row
' height to the font. OnDrawItem paints the background, glyph and text for each row.
Imports System.ComponentModel
Imports System.Windows.Forms.VisualStyles

Public Class RadioButtonList
    Inherits ListBox

    Private glyphSize As Size

    Public Sub New()
        Me.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        ' A graphics object for the whole screen lets the glyph be measured before the control has
        ' a handle.
        Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            glyphSize = RadioButtonRenderer.GetGlyphSize(g, RadioButtonState.CheckedNormal)
        End Using
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        ' With an empty list the control's Name is drawn instead, so the row never indexes Items.
        Dim itemText As String = If(Me.Items.Count > 0, Me.GetItemText(Me.Items(e.Index)), Me.Name)
        Dim bounds As Rectangle = e.Bounds
        Dim location As Point
        Dim flags As TextFormatFlags = TextFormatFlags.NoPrefix
        Dim selected As Boolean = (e.State And DrawItemState.Selected) = DrawItemState.Selected
        Dim state As RadioButtonState = If(selected, _
            If(Me.Enabled, RadioButtonState.CheckedNormal, RadioButtonState.CheckedDisabled), _
            If(Me.Enabled, RadioButtonState.UncheckedNormal, RadioButtonState.UncheckedDisabled))

        If Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes Then
            ' The glyph is centred in a square cell of row height, e.g. ItemHeight 15 and glyph
            ' width 13 give an offset of (15-13)/2 = 1; the text rectangle loses that cell on the
            ' glyph's side.
            location = New Point(CInt(bounds.Right - bounds.Height + (Me.ItemHeight - glyphSize.Width) / 2), CInt(bounds.Top + (Me.ItemHeight - glyphSize.Height) / 2))
            bounds = New Rectangle(bounds.Left, bounds.Top, bounds.Width - bounds.Height, bounds.Height)
            flags = flags Or TextFormatFlags.RightToLeft Or TextFormatFlags.Right
        Else
            location = New Point(CInt(bounds.Left + (Me.ItemHeight - glyphSize.Width) / 2), CInt(bounds.Top + (Me.ItemHeight - glyphSize.Height) / 2))
            bounds = New Rectangle(bounds.Left + bounds.Height, bounds.Top, bounds.Width - bounds.Height, bounds.Height)
        End If

        ' A selected row in a disabled control uses the inactive border colour instead of the
        ' highlight colour.
        Dim back As Color = If(selected, If(Me.Enabled, SystemColors.Highlight, SystemColors.InactiveBorder), Me.BackColor)
        Dim textColor As Color = If(selected, If(Me.Enabled, SystemColors.HighlightText, SystemColors.GrayText), Me.ForeColor)

        Using brush As New SolidBrush(back)
            e.Graphics.FillRectangle(brush, e.Bounds)
        End Using

        RadioButtonRenderer.DrawRadioButton(e.Graphics, location, state)
        TextRenderer.DrawText(e.Graphics, itemText, Me.Font, bounds, textColor, back, flags)
        e.DrawFocusRectangle()
        ' The base call raises DrawItem after the custom painting, so handlers can draw on top.
        MyBase.OnDrawItem(e)
    End Sub

    <Browsable(False)> _
    <EditorBrowsable(EditorBrowsableState.Never)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overrides Property SelectionMode() As System.Windows.Forms.SelectionMode
        Get
            ' Always one, and the setter ignores any value, so multi-select can never be enabled.
            Return System.Windows.Forms.SelectionMode.One
        End Get
        Set(ByVal value As System.Windows.Forms.SelectionMode)
        End Set
    End Property

    <Browsable(False)> _
    <EditorBrowsable(EditorBrowsableState.Never)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overrides Property ItemHeight() As Integer
        Get
            ' Two pixels taller than the font, which is also the cell size used to centre the
            ' glyph.
            Return Me.Font.Height + 2
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Never)> _
    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overrides Property DrawMode() As System.Windows.Forms.DrawMode
        Get
            Return MyBase.DrawMode
        End Get
        Set(ByVal value As System.Windows.Forms.DrawMode)
            ' Any assigned value is replaced, because OnDrawItem relies on owner drawing.
            MyBase.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        End Set
    End Property
End Class
