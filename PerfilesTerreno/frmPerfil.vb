Imports System.Collections.Generic
Imports System.IO
Imports System.Windows.Forms
Imports Internationalization

Imports OxyPlot
Imports OxyPlot.Axes
Imports OxyPlot.Series
Imports OxyPlot.WindowsForms

Public Class frmPerfil
    Private pLang As Language

    Public Sub New()
        InitializeComponent()
        ' Hover tracking shows the height readout as the mouse moves, without a click.
        Dim c = New PlotController
        c.BindMouseEnter(PlotCommands.HoverTrack)
        PlotView1.Controller = c
    End Sub

    ''' <summary>
    ''' One handler serves all three buttons. The button's Text both fills the dialog texts and
    ''' picks the exporter, so it must stay "PNG", "SVG" or "PDF".
    ''' </summary>
    Private Sub bt_Click(sender As Object, e As EventArgs) Handles btSavePDF.Click, btSaveSVG.Click, btSavePNG.Click

        Dim bt = CType(sender, Button)

        With SaveFileDialog1
            ' Expects SetPerfil to have run first, because pLang is only assigned there. The
            ' localized texts need placeholders: {0} here, {0} to {2} in the filter, {0} in the
            ' default name.
            .Title = String.Format(pLang.getText4Key("TerrainProfile.SaveAs"), bt.Text)
            .ValidateNames = True
            .ShowHelp = False
            .RestoreDirectory = False
            .OverwritePrompt = True
            .Filter = String.Format(pLang.getText4Key("TerrainProfile.SaveAsFilter"), bt.Text, bt.Text.ToLower, bt.Text.ToLower)
            .FileName = String.Format(pLang.getText4Key("TerrainProfile.DefaultFileName"), bt.Text.ToLower)
        End With

        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
            Using ostream As Stream = File.Create(SaveFileDialog1.FileName)

                Dim oExporter As IExporter = Nothing

                Select Case bt.Text
                    Case "PNG"
                        ' The export uses the plot's current on-screen pixel size, so resizing the
                        ' window changes the file size.
                        oExporter  = New OxyPlot.WindowsForms.PngExporter With {
                                    .Width = Me.PlotView1.Width,
                                    .Height = Me.PlotView1.Height
                        }

                    Case "SVG"
                        oExporter  = New OxyPlot.SvgExporter() With {
                                    .Width = Me.PlotView1.Width,
                                    .Height = Me.PlotView1.Height
                        }

                    Case "PDF"
                        oExporter  = New OxyPlot.PdfExporter() With {
                                    .Width = Me.PlotView1.Width,
                                    .Height = Me.PlotView1.Height
                        }

                    Case Else
                        Exit Sub
                End Select

                oExporter.Export(Me.PlotView1.Model, ostream)
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Any failure while building the model is rethrown as InvalidDataException with a localized
    ''' message. The title line above runs outside the Try, so a Nothing Lang fails there instead.
    ''' </summary>
    Friend Sub SetPerfil(points As List(Of DataPoint), Lang As Language)

        Me.pLang = Lang

        Me.Text = pLang.getText4Key("TerrainProfile.FormTitle")

        Try

            Dim pm = New PlotModel()
            ' Zero stroke draws a filled area with no outline, and the hover readout interpolates
            ' between points.
            Dim s1 As AreaSeries = New AreaSeries() With {
                                        .CanTrackerInterpolatePoints = True,
                                        .StrokeThickness = 0,
                                        .RenderInLegend = False,
                                        .TrackerFormatString = pLang.getText4Key("TerrainProfile.TipFormat")}

            ' Points are added in list order.
            For Each p In points
                s1.Points.Add(p)
            Next
            pm.Series.Add(s1)

            Dim xAxis = New LinearAxis() With {
                                  .Position = AxisPosition.Bottom,
                                  .MajorGridlineStyle = LineStyle.Dot}
            pm.Axes.Add(xAxis)

            Dim yAxis = New LinearAxis() With {
                                  .Position = AxisPosition.Left,
                                  .MajorGridlineStyle = LineStyle.Dot}
            pm.Axes.Add(yAxis)

            Me.PlotView1.Model = pm
        Catch ex As Exception
            Throw New InvalidDataException(pLang.getText4Key("TerrainProfile.ERROR.LoadError"), ex)
        End Try
    End Sub

    Private Sub GetRoundedLimits(ByRef min As Double, ByRef max As Double)

        Dim rounder As Double = 10
        If min < 10 Then
            rounder = 1
        ElseIf min < 25 Then
            rounder = 5
        Else
            rounder = 10
        End If

        Dim reminder As Double = min Mod rounder
        If (reminder <> 0) Then
            min = min - reminder + rounder
        End If

        reminder = max Mod rounder
        If (reminder <> 0) Then
            max = max - reminder + rounder
        End If
    End Sub

End Class
