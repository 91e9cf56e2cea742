''' <summary>
''' Downloads URL into SaveFile asynchronously with WebClient and accepts the file only if it opens
''' as a Bitmap. A failed or non-image download is deleted and restarted from the completion
''' handler, with Retries shared across attempts, until MaxRetries attempts have failed. The result
''' is raised as FileGot or FileGotError through the SynchronizationContext given to the
''' constructor. URL and SaveFile must be set before DownloadPage is called.
''' </summary>
Public Class GetterClass

    Public Event FileGot(ByVal URL As String, ByVal SaveFile As String)
    Public Event FileGotError(ByVal ErrorCode As Integer, ByVal SaveFile As String)
    Public BackURL As String
    Public URL As String
    Public SaveFile As String

    Private context As Threading.SynchronizationContext

    ''' <summary>
    ''' The checks below increment first and then compare, so failures 1 and 2 retry and the third
    ''' gives up: three attempts in all.
    ''' </summary>
    Const MaxRetries As Byte = 3
    ''' <summary>
    ''' Counts the failed attempts so far and is reset on each final outcome, so the instance can be
    ''' reused.
    ''' </summary>
    Dim Retries As Byte = 0

    Public Sub New(contextThread As Threading.SynchronizationContext)
        context = contextThread
    End Sub

    Public Sub DownloadPage(ByVal proxy As Net.IWebProxy)
        Dim client As New System.Net.WebClient()
        If IsNothing(proxy) = False Then
            client.Proxy = proxy
        End If

        client.Headers.Add("user-agent", "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.2; .NET CLR 1.0.3705;)")
        AddHandler client.DownloadFileCompleted, AddressOf DownloadFileCompleted
        Dim userState As New UserState With {.getter = Me, .proxy = proxy}
        client.DownloadFileAsync(New Uri(URL), SaveFile, userState)
    End Sub

    Private Class UserState
        Public getter As GetterClass
        Public proxy As Net.IWebProxy
    End Class

    Private Sub DownloadFileCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs)
        Dim client As Net.WebClient = DirectCast(sender, Net.WebClient)
        ' Each attempt builds its own client, so the handler disposes it before doing anything
        ' else.
        client.Dispose()
        If IsNothing(e.Error) Then
            Dim bError As Boolean = True
            Try
                If IO.File.Exists(SaveFile) Then
                    Using image As New Bitmap(SaveFile)
                        bError = False

                    End Using
                End If
            Catch ex As Exception

                ' Keeps the first URL before any rewrite, and it is restored when the chain of
                ' attempts ends.
                If String.IsNullOrEmpty(BackURL) Then BackURL = URL
                ' When the non-image body mentions StyleNotDefined, the following retry requests
                ' the rewritten URL.
                If IO.File.ReadAllText(SaveFile).IndexOf("StyleNotDefined") >= 0 Then
                    URL = URL.Replace("STYLES", "xxSTYLESxx")
                End If
            End Try
            If bError Then
                Retries += 1
                If Retries < MaxRetries Then
                    If IO.File.Exists(SaveFile) Then IO.File.Delete(SaveFile)
                    DownloadPage(DirectCast(e.UserState, UserState).proxy)
                Else
                    If String.IsNullOrEmpty(BackURL) = False Then URL = BackURL
                    Retries = 0
                    ' On this branch e.Error is Nothing, so ProcExitERROR reports -99.
                    context.Send(AddressOf Me.ProcExitERROR, e.Error)
                End If
            Else
                If String.IsNullOrEmpty(BackURL) = False Then URL = BackURL
                Retries = 0
                context.Send(AddressOf Me.ProcExitOK, DirectCast(e.UserState, UserState).getter)
            End If
        Else
            Retries += 1
            If Retries < MaxRetries Then
                If IO.File.Exists(SaveFile) Then IO.File.Delete(SaveFile)
                DownloadPage(DirectCast(e.UserState, UserState).proxy)
            Else
                If String.IsNullOrEmpty(BackURL) = False Then URL = BackURL
                Retries = 0
                context.Send(AddressOf Me.ProcExitERROR, e.Error)
            End If
        End If
    End Sub

    Private Sub ProcExitOK(State As GetterClass)
        RaiseEvent FileGot(URL, SaveFile)
    End Sub

    Private Sub ProcExitERROR(State As System.Exception)
        'Operer los errores como 404, 500, ....
        Dim iErrorCode As Integer = -99
        Try
            ' A status code such as 404 comes only from a WebException that carries an HTTP
            ' response. Any other error throws here, leaves SaveFile in place and reports -99.
            iErrorCode = CType(CType(State, Net.WebException).Response, Net.HttpWebResponse).StatusCode
            If IO.File.Exists(SaveFile) Then IO.File.Delete(SaveFile)
        Catch ex As Exception
            iErrorCode = -99
        End Try
        RaiseEvent FileGotError(iErrorCode, SaveFile)
    End Sub

End Class
