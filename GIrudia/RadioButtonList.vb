Imports System.ComponentModel

''' <summary>
''' Provides the capability to display a list of radio buttons in a Windows Forms application.
''' </summary>
Public Class RadioButtonList
    Inherits ListBox

    ''' <summary>
    ''' Caches the size of the radio buttons that are rendered.
    ''' </summary>
    Private glyphSize As Size

    ''' <summary>
    ''' Handles the creation of the control.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' OnDrawItem relies on owner drawing with one fixed row height.
        MyBase.DrawMode = DrawMode.OwnerDrawFixed
        Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            ' Measured once against the screen and cached, then used to centre the glyph in each
            ' row.
            Me.glyphSize = RadioButtonRenderer.GetGlyphSize(g, VisualStyles.RadioButtonState.CheckedNormal)
        End Using
    End Sub

    ''' <summary>
    ''' Overrides the base OnDrawItem event handler to render a radion button along with the matching item name.
    ''' </summary>
    ''' <param name="e">
    ''' A System.Windows.Forms.DrawItemEventArgs that contains the event data.
    ''' </param>
    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        ' With no items, the control's Name is drawn instead of an item text.
        Dim itemText As String = If((MyBase.Items.Count > 0), Me.GetItemText(MyBase.Items(e.Index)), MyBase.Name)
        Dim bounds As Rectangle = e.Bounds
        Dim location As Point
        Dim flags As TextFormatFlags = TextFormatFlags.NoPrefix
        Dim selected As Boolean = (e.State And DrawItemState.Selected) = DrawItemState.Selected
        Dim state As VisualStyles.RadioButtonState = If(selected, _
            If(MyBase.Enabled, VisualStyles.RadioButtonState.CheckedNormal, VisualStyles.RadioButtonState.CheckedDisabled), _
            If(MyBase.Enabled, VisualStyles.RadioButtonState.UncheckedNormal, VisualStyles.RadioButtonState.UncheckedDisabled))
        If (MyBase.RightToLeft = RightToLeft.Yes) Then
            ' The glyph is centred in a square of row height at the right edge, and the text area
            ' loses that square. With ItemHeight 15 and a glyph 13 wide, the offset is (15-13)/2 =
            ' 1. A .5 result is rounded when converted to Integer.
            location = New Point((bounds.Right - bounds.Height) + ((Me.ItemHeight - Me.glyphSize.Width) / 2), bounds.Top + ((Me.ItemHeight - Me.glyphSize.Height) / 2))
            bounds = New Rectangle(bounds.Left, bounds.Top, bounds.Width - bounds.Height, bounds.Height)
            flags = flags Or TextFormatFlags.Right Or TextFormatFlags.RightToLeft
        Else
            location = New Point(bounds.Left + ((Me.ItemHeight - Me.glyphSize.Width) / 2), bounds.Top + ((Me.ItemHeight - Me.glyphSize.Height) / 2))
            ' Left-to-right layout: the glyph square is at the left and the text starts one row
            ' height in.
            bounds = New Rectangle(bounds.Left + bounds.Height, bounds.Top, bounds.Width - bounds.Height, bounds.Height)
        End If
        Dim back As Color = If(selected, If(MyBase.Enabled, SystemColors.Highlight, SystemColors.InactiveBorder), MyBase.BackColor)
        Dim textColor As Color = If(selected, If(MyBase.Enabled, SystemColors.HighlightText, SystemColors.GrayText), MyBase.ForeColor)
        Using brush As SolidBrush = New SolidBrush(back)
            ' Fills the full row, glyph square included, so the selection colour spans the whole
            ' item.
            e.Graphics.FillRectangle(brush, e.Bounds)
        End Using
        RadioButtonRenderer.DrawRadioButton(e.Graphics, location, state)
        TextRenderer.DrawText(e.Graphics, itemText, MyBase.Font, bounds, textColor, back, flags)
        e.DrawFocusRectangle()

        ' The DrawItem event is raised after the custom drawing, so handlers draw on top of it.
        MyBase.OnDrawItem(e)
    End Sub

    ''' <summary>
    ''' Overrides the base SelectionMode property to always return SelectionMode.One.
    ''' </summary>
    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public Overrides Property SelectionMode As SelectionMode
        Get
            ' Only one radio button may be checked, so the setter ignores any other mode.
            Return System.Windows.Forms.SelectionMode.One
        End Get
        Set(ByVal value As SelectionMode)
            ' No-Op
        End Set
    End Property

    ''' <summary>
    ''' Overrides the base ItemHeight property to always use the font height.
    ''' </summary>
    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public Overrides Property ItemHeight As Integer
        Get
            ' The row height follows the font, so changing Font changes the row height. Assigned
            ' values are ignored.
            Return (MyBase.Font.Height + 2)
        End Get
        Set(ByVal value As Integer)
            ' No-Op
        End Set
    End Property

    ''' <summary>
    ''' Overrides the base DrawMode property to always use DrawMode.OwnerDrawFixed.
    ''' </summary>
    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public Overrides Property DrawMode As DrawMode
        Get
            Return MyBase.DrawMode
        End Get
        Set(ByVal value As DrawMode)
            ' Any assigned mode is replaced, since OnDrawItem assumes OwnerDrawFixed.
            MyBase.DrawMode = DrawMode.OwnerDrawFixed
        End Set
    End Property

End Class
