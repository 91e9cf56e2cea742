Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports System.Threading.Tasks
Imports Newtonsoft.Json.Linq
Imports OxyPlot

''' <summary>
''' Client of the terrain-profile service. GetPerfil sends the polyline as
''' GET serviceUrl?srs=EPSG:25830&amp;points=x1,y1;x2,y2;... and reads the JSON answer
''' {"info":{...},"elevationProfile":[{"distance":..,"height":..},...]}.
''' </summary>
Public Class Perfiles
    Private ReadOnly serviceUrl As String

    ''' <summary>
    ''' The profile form, built and filled on the caller's thread, once the answer is read.
    ''' </summary>
    Public Event ProfileFinished(frm As frmPerfil)

    ''' <summary>
    ''' Throws UriFormatException when serviceUrl is not an absolute URL.
    ''' </summary>
    Public Sub New(serviceUrl As String)
        Me.serviceUrl = New Uri(serviceUrl).AbsoluteUri
    End Sub

    ''' <summary>
    ''' Returns at once; the service is called on a worker thread. Points in another CRS are sent
    ''' in EPSG:25830. args, when not empty, is added to the query as it is.
    ''' </summary>
    Public Sub GetPerfil(lang As Internationalization.Language, points As List(Of CSTransform.CSPoint), args As String)
        Dim context = If(SynchronizationContext.Current, New SynchronizationContext)
        Dim coords = String.Join(";", points.Select(Function(p) If(p.SRID = 25830, p, p.TransformToCS("EPSG:25830"))).
                                 Select(Function(p) String.Format(CultureInfo.InvariantCulture, "{0},{1}", p.X, p.Y)))
        Dim url = serviceUrl & If(serviceUrl.Contains("?"), "&", "?") & "srs=EPSG:25830&points=" & coords &
                  If(args = "", "", "&" & args)

        Task.Run(Sub()
                     Try
                         Dim answer As JObject
                         Using wc As New WebClient With {.Encoding = Encoding.UTF8}
                             answer = JObject.Parse(wc.DownloadString(url))
                         End Using
                         Dim info = answer("info").ToObject(Of Info)()
                         If info.statuscode <> 200 Then
                             Throw New InvalidDataException(If(info.messages?.warning, lang.getText4Key("TerrainProfile.ERROR.LoadError")))
                         End If
                         Dim profile = answer("elevationProfile").ToObject(Of List(Of ElevationProfile))()
                         Dim data = profile.Select(Function(sample) New DataPoint(sample.distance, sample.height)).ToList()

                         Dim frm As frmPerfil = Nothing
                         context.Send(Sub(state)
                                          frm = New frmPerfil
                                          frm.SetPerfil(data, lang)
                                      End Sub, Nothing)
                         RaiseEvent ProfileFinished(frm)
                     Catch ex As Exception
                         context.Post(Sub(state) MsgBox(ex.Message, MsgBoxStyle.Exclamation), Nothing)
                     End Try
                 End Sub)
    End Sub
End Class
