' Displays a terrain profile chart and saves it to a file. SetPerfil must run first: it keeps the
' language used by every later text lookup and builds an OxyPlot model with one filled area series
' and two auto-ranged linear axes. The three save buttons share one handler, where the button
' caption picks PNG, SVG or PDF export of the current model at the view's pixel size.
' GetRoundedLimits rounds a min and max pair up to a step chosen from min.
Imports System.Collections.Generic
Imports System.IO
Imports System.Windows.Forms
Imports Internationalization

Imports OxyPlot
Imports OxyPlot.Axes
Imports OxyPlot.Series
Imports OxyPlot.WindowsForms

Public Class frmPerfil
    ''' <summary>
    ''' Assigned in SetPerfil and read again by bt_Click, so SetPerfil must run before any save
    ''' button is used.
    ''' </summary>
    Private pLang As Language

    Public Sub New()
        InitializeComponent()
        ' Hover tracking shows the tracker while the pointer is over the plot, without needing a
        ' mouse press.
        Dim controller = New PlotController
        controller.BindMouseEnter(PlotCommands.HoverTrack)
        PlotView1.Controller = controller
    End Sub

    ''' <summary>
    ''' The caption fills the localized dialog texts and selects the exporter, so it must read
    ''' exactly PNG, SVG or PDF.
    ''' </summary>
    Private Sub bt_Click(sender As Object, e As EventArgs) Handles btSavePDF.Click, btSaveSVG.Click, btSavePNG.Click

        Dim bt = CType(sender, Button)

        With SaveFileDialog1
            .Title = String.Format(pLang.getText4Key("TerrainProfile.SaveAs"), bt.Text)
            .ValidateNames = True
            .ShowHelp = False
            .RestoreDirectory = False
            .OverwritePrompt = True
            ' The filter template gets the caption once as shown and twice lowercased, e.g. PNG,
            ' png, png.
            .Filter = String.Format(pLang.getText4Key("TerrainProfile.SaveAsFilter"), bt.Text, bt.Text.ToLower, bt.Text.ToLower)
            .FileName = String.Format(pLang.getText4Key("TerrainProfile.DefaultFileName"), bt.Text.ToLower)
        End With

        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
            ' The Using block closes the stream on every path out, including the Exit Sub below.
            Using output As Stream = File.Create(SaveFileDialog1.FileName)

                Dim exporter As IExporter = Nothing

                Select Case bt.Text
                    Case "PNG"
                        ' The export size matches the on-screen view, so the file has the same
                        ' layout as the display.
                        exporter = New OxyPlot.WindowsForms.PngExporter With {
                                    .Width = Me.PlotView1.Width,
                                    .Height = Me.PlotView1.Height
                        }

                    Case "SVG"
                        exporter = New OxyPlot.SvgExporter() With {
                                    .Width = Me.PlotView1.Width,
                                    .Height = Me.PlotView1.Height
                        }

                    Case "PDF"
                        exporter = New OxyPlot.PdfExporter() With {
                                    .Width = Me.PlotView1.Width,
                                    .Height = Me.PlotView1.Height
                        }

                    Case Else
                        Exit Sub
                End Select

                ' Exports the model attached to the view, which is the one SetPerfil built.
                exporter.Export(Me.PlotView1.Model, output)
            End Using
        End If

    End Sub

    ''' <summary>
    ''' The language is stored before the Try block, so the error text in the Catch block can also
    ''' be localized.
    ''' </summary>
    Friend Sub SetPerfil(points As List(Of DataPoint), Lang As Language)

        Me.pLang = Lang

        Me.Text = pLang.getText4Key("TerrainProfile.FormTitle")

        Try

            Dim model = New PlotModel()
            ' Zero stroke leaves only the fill. Interpolation lets the tracker report values
            ' between samples, formatted by the localized string.
            Dim series As AreaSeries = New AreaSeries() With {
                                        .CanTrackerInterpolatePoints = True,
                                        .StrokeThickness = 0,
                                        .RenderInLegend = False,
                                        .TrackerFormatString = pLang.getText4Key("TerrainProfile.TipFormat")}

            ' Points are plotted in the order given, without sorting.
            For Each p In points
                series.Points.Add(p)
            Next
            model.Series.Add(series)

            ' No minimum or maximum is set, so each axis is auto-ranged to the data.
            Dim xAxis = New LinearAxis() With {
                                  .Position = AxisPosition.Bottom,
                                  .MajorGridlineStyle = LineStyle.Dot}
            model.Axes.Add(xAxis)

            Dim yAxis = New LinearAxis() With {
                                  .Position = AxisPosition.Left,
                                  .MajorGridlineStyle = LineStyle.Dot}
            model.Axes.Add(yAxis)

            Me.PlotView1.Model = model
        Catch ex As Exception
            ' Any failure while building the model is wrapped, with the original kept as the
            ' InnerException.
            Throw New InvalidDataException(pLang.getText4Key("TerrainProfile.ERROR.LoadError"), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Both values round up, never down, using a step picked from min: 1 below 10, 5 below 25,
    ''' otherwise 10. Example: min 12 and max 143 give step 5, so the results are 15 and 145.
    ''' </summary>
    Private Sub GetRoundedLimits(ByRef min As Double, ByRef max As Double)

        Dim rounder As Double = 10
        If min < 10 Then
            rounder = 1
        ElseIf min < 25 Then
            rounder = 5
        Else
            rounder = 10
        End If

        Dim remainder As Double = min Mod rounder
        ' A value that is already a multiple of the step stays unchanged.
        If (remainder <> 0) Then
            min = min - remainder + rounder
        End If

        ' max uses the step chosen from min. Example: min 30 and max 1234 give step 10, so max
        ' becomes 1240.
        remainder = max Mod rounder
        If (remainder <> 0) Then
            max = max - remainder + rounder
        End If
    End Sub

End Class
