Imports System.Drawing
Imports System.Xml.Linq
Imports OxyPlot.Series
Imports PerfilesTerreno
Imports ZwSoft.ZwCAD.ApplicationServices

''' <summary>Tools > Terrain profile: a polyline typed at the command line, the profile window and its exports.</summary>
Public Class ProfileControlTests
    ''' <summary>
    ''' The terrain profile control as the palette holds it; the button handlers are invoked on it.
    ''' </summary>
    Private Shared ReadOnly Property Ctl As G_Irudia.ctlTerrainProfile
        Get
            Return PluginHost.Main.CtlTerrainProfile1
        End Get
    End Property

    ''' <summary>Chooses Tools > Terrain profile with the command-line answers queued; returns when the line ends.</summary>
    Private Shared Sub Draw(ParamArray answers() As String)
        ' The answers are queued before the click, because the click runs the point prompt loop,
        ' which uses them in order.
        For Each a In answers
            Host.Answer(a)
        Next
        PluginHost.Click(PluginHost.Main, "mnuTerrainProfile_Click")
    End Sub

    ''' <summary>Runs a step once the line waits for its next point after the queued answers.</summary>
    Private Shared Sub Later(a As Action)
        ' BeginInvoke posts the action to the UI queue, so it runs only when the prompt loop pumps
        ' messages after the queued answers run out.
        PluginHost.Main.BeginInvoke(a)
    End Sub

    Private Shared Function ProfileForm() As frmPerfil
        ' The form can appear after the click returns, so the test waits for it; Single then
        ' requires exactly one.
        Assert.True(PluginHost.WaitFor(Function() Windows.Forms.Application.OpenForms.OfType(Of frmPerfil)().Any()))
        Return Windows.Forms.Application.OpenForms.OfType(Of frmPerfil)().Single()
    End Function

    Private Shared Function SeriesOf(frm As frmPerfil) As AreaSeries
        ' The profile is one area series: X is the distance along the line and Y the ground
        ' height.
        Return frm.Controls.OfType(Of OxyPlot.WindowsForms.PlotView)().Single().Model.Series.OfType(Of AreaSeries)().Single()
    End Function

    <Fact>
    Public Sub LineTypedWithRestartAndUndoGivesItsProfileAndExports()
        ' A random base name in the temp folder; each export adds its own extension, and every
        ' match is deleted at the end.
        Dim files = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        PluginHost.Run(Sub()
                           ' Two points, Restart, then C, D, Undo (drops D), E and Enter: the line is C-E.
                           Later(Sub()
                                     PluginHost.Click(Ctl, "btRestart_Click")
                                     For Each a In {"440000,4470000", "440300,4470400", "Undo", "441000,4470400", ""}
                                         Host.Answer(a)
                                     Next
                                 End Sub)
                           Draw("300000,4300000", "300500,4300500")
                           Using frm = ProfileForm()
                               Dim points = SeriesOf(frm).Points
                               ' X starts at 0 at C. With D undone, the line runs 1000 east and
                               ' 400 north, so its end lies at √1160000 ≈ 1077.033.
                               Assert.Equal(0, points.First().X)
                               Assert.Equal(GIrudiaServices.Terrain.Ground(440000, 4470000), points.First().Y, 6)
                               Assert.Equal(Math.Sqrt(1000 ^ 2 + 400 ^ 2), points.Last().X, 3)
                               Assert.Equal(GIrudiaServices.Terrain.Ground(441000, 4470400), points.Last().Y, 6)
                               ' After the profile opens, the palette shows the maps panel again.
                               Assert.True(PluginHost.Main.pnlMaps.Visible)

                               ' PNG, SVG and PDF write the file typed in the save dialog.
                               Dim view = frm.Controls.OfType(Of OxyPlot.WindowsForms.PlotView)().Single()
                               For Each kind In {"PNG", "SVG", "PDF"}
                                   ' PluginHost.FileName answers the save dialog that each export
                                   ' button opens.
                                   PluginHost.FileName = files & "." & kind.ToLower()
                                   frm.Controls.OfType(Of Button)().Single(Function(b) b.Text = kind).PerformClick()
                               Next
                               Using png As New Bitmap(files & ".png")
                                   ' The PNG export has the plot view's size in pixels.
                                   Assert.Equal(view.Size, png.Size)
                               End Using
                               Assert.Equal("svg", XDocument.Load(files & ".svg").Root.Name.LocalName)
                               Assert.StartsWith("%PDF", File.ReadAllText(files & ".pdf"))
                           End Using
                       End Sub)
        For Each f In Directory.GetFiles(Path.GetTempPath(), Path.GetFileName(files) & ".*")
            File.Delete(f)
        Next
    End Sub

    <Fact>
    Public Sub EndOrTooFewPointsGiveNoProfile()
        PluginHost.Run(Sub()
                           PluginHost.Boxes.Clear()
                           ' Finish during the prompt ends the line with no profile and no message
                           ' box.
                           Later(Sub() PluginHost.Click(Ctl, "btFinish_Click"))
                           Draw("440000,4470000", "440300,4470400")
                           Assert.True(PluginHost.Main.pnlMaps.Visible)
                           Assert.Empty(PluginHost.Boxes)

                           ' A single point followed by Enter is too few, and it gives the
                           ' NotEnoughPoints message.
                           Draw("440000,4470000", "")
                           Assert.Equal({ConfigLoader.Config.Lang.getText4Key("TerrainProfile.ERROR.NotEnoughPoints")}, PluginHost.Boxes)
                           ' Waits up to 2000 ms for a profile form and expects none to open.
                           Assert.False(PluginHost.WaitFor(Function() Windows.Forms.Application.OpenForms.OfType(Of frmPerfil)().Any(), 2000))
                           ' Right clicks reach the application again once a line ends (Mono keeps the filters in message_filters).
                           Dim filters = CType(GetType(Windows.Forms.Application).GetField("message_filters", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing), ArrayList)
                           Assert.DoesNotContain(filters.Cast(Of Object), Function(f) f.GetType().Name = "JigFilter")
                       End Sub)
    End Sub

    <Fact>
    Public Sub TheVertexLimitEndsTheLineWithItsLastPoint()
        PluginHost.Run(Sub()
                           ' Without the limit the line would wait for more: the Esc then cancels it.
                           Later(Sub() Application.DocumentManager.MdiActiveDocument.SendStringToExecute(Chr(27), False, True, True))
                           ' Exactly the limit of points, each 100 further east on one row. For a
                           ' limit of 10 the last point sits at X = 900, as the assertion's 100 ×
                           ' (limit − 1) gives.
                           Draw(Enumerable.Range(0, ConfigLoader.Config.TerrainProfileMaxVertex).Select(Function(i) (440000 + 100 * i) & ",4470000").ToArray())
                           Using frm = ProfileForm()
                               Assert.Equal(100 * (ConfigLoader.Config.TerrainProfileMaxVertex - 1), SeriesOf(frm).Points.Last().X, 3)
                           End Using
                       End Sub)
    End Sub
End Class
