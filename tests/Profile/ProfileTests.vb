Imports System.Threading
Imports CSTransform
Imports OxyPlot
Imports OxyPlot.Series
Imports PerfilesTerreno

''' <summary>The terrain profile through Perfiles and frmPerfil, against the stand-in server's /profile.</summary>
Public Class ProfileTests
    Shared Sub New()
        PluginHost.StartServer()
    End Sub

    ''' <summary>Calls GetPerfil from a thread with a WinForms context, as the palette does, pumping messages until the form arrives.</summary>
    Private Shared Function GetProfile(points As List(Of CSPoint)) As frmPerfil
        Dim frm As frmPerfil = Nothing
        Dim previous = SynchronizationContext.Current
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
        Try
            Dim client As New Perfiles("http://127.0.0.1:8765/profile")
            AddHandler client.ProfileFinished, Sub(f) frm = f
            client.GetPerfil(New Internationalization.Language("en"), points, "")
            Dim limit = Now.AddSeconds(30)
            While frm Is Nothing AndAlso Now < limit
                Application.DoEvents()
                Thread.Sleep(10)
            End While
        Finally
            SynchronizationContext.SetSynchronizationContext(previous)
        End Try
        Assert.NotNull(frm)
        Return frm
    End Function

    Private Shared Function PlotOf(frm As frmPerfil) As OxyPlot.WindowsForms.PlotView
        Return frm.Controls.OfType(Of OxyPlot.WindowsForms.PlotView)().Single()
    End Function

    <Fact>
    Public Sub ProfileFollowsTheTerrain()
        ' One line in the service's EPSG:25830, one in EPSG:4326 that GetPerfil converts first.
        Dim lines = {New List(Of CSPoint) From {New CSPoint(440000, 4470000, "EPSG:25830"), New CSPoint(440300, 4470400, "EPSG:25830"), New CSPoint(441000, 4470400, "EPSG:25830")},
                     New List(Of CSPoint) From {New CSPoint(-3.7, 40.4, "EPSG:4326"), New CSPoint(-3.68, 40.41, "EPSG:4326")}}
        For Each line In lines
            Using frm = GetProfile(line)
                Assert.Equal("Terrain profile", frm.Text)
                Dim series = PlotOf(frm).Model.Series.OfType(Of AreaSeries)().Single()
                Assert.True(series.Points.Count > 100)
                ' Every vertex is sampled at its distance along the line, with the terrain's height there.
                Dim utm = line.Select(Function(p) If(p.SRID = 25830, p, p.TransformToCS("EPSG:25830"))).ToList()
                Dim along As Double = 0
                For i = 0 To utm.Count - 1
                    If i > 0 Then along += Math.Sqrt((utm(i).X - utm(i - 1).X) ^ 2 + (utm(i).Y - utm(i - 1).Y) ^ 2)
                    Dim d = along
                    Dim sample = series.Points.Single(Function(p) Math.Abs(p.X - d) < 0.001)
                    Assert.Equal(GIrudiaServices.Terrain.Ground(utm(i).X, utm(i).Y), sample.Y, 6)
                Next
                Assert.Equal(along, series.Points.Last().X, 3)
            End Using
        Next
    End Sub
End Class
