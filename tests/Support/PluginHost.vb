Imports System.Reflection
Imports System.Threading
Imports ZwSoft.ZwCAD.ApplicationServices

' Config is one shared state read from one settings file, so no two tests may run at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One stand-in CAD with the plug-in loaded, for the whole test run, on a UI thread of its own, and the
''' stand-in map server beside it. Tests run their steps on that thread through Run.
''' </summary>
Public NotInheritable Class PluginHost
    Private Shared ui As Thread
    Private Shared context As SynchronizationContext
    ''' <summary>Texts of the message boxes closed so far; Answer is the button each one gets.</summary>
    Public Shared ReadOnly Boxes As New List(Of String)
    Public Shared Answer As DialogResult = DialogResult.Yes
    ''' <summary>When set, the next file dialog gets this file name typed and accepted.</summary>
    Public Shared FileName As String

    Private Shared Sub Ensure()
        SyncLock Boxes
            If ui IsNot Nothing Then Return
            StartServer()
            Dim ready As New ManualResetEvent(False)
            ui = New Thread(Sub()
                                Host.Start(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "G-Irudia.dll"), False)
                                context = SynchronizationContext.Current
                                Dim closer As New System.Windows.Forms.Timer With {.Interval = 100, .Enabled = True}
                                AddHandler closer.Tick, Sub() CloseBoxes()
                                ready.Set()
                                System.Windows.Forms.Application.Run()
                            End Sub) With {.IsBackground = True}
            ui.SetApartmentState(ApartmentState.STA)
            ui.Start()
            ready.WaitOne()
            ' The CAD closes before the test domain goes: its windows then leave in order, on their own thread.
            AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() context.Send(Sub()
                                                                                  Host.Close()
                                                                                  System.Windows.Forms.Application.ExitThread()
                                                                              End Sub, Nothing)
        End SyncLock
    End Sub

    ''' <summary>The stand-in map server on the settings file's port, unless one already answers there.</summary>
    Public Shared Sub StartServer()
        Try
            GIrudiaServices.Server.Start(8765)
        Catch ex As Exception When TypeOf ex Is Net.HttpListenerException OrElse TypeOf ex Is Net.Sockets.SocketException
        End Try
    End Sub

    ''' <summary>Runs a step on the CAD's UI thread; its exceptions reach the test.</summary>
    Public Shared Function Run(Of T)(f As Func(Of T)) As T
        Ensure()
        Dim result As T
        Dim failure As Exception = Nothing
        context.Send(Sub()
                         Try
                             result = f()
                         Catch ex As Exception
                             failure = ex
                         End Try
                     End Sub, Nothing)
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
        Return result
    End Function

    Public Shared Sub Run(a As Action)
        Run(Function()
                a()
                Return True
            End Function)
    End Sub

    ''' <summary>Keeps the UI running until the condition holds (on the UI thread, inside Run).</summary>
    Public Shared Function WaitFor(condition As Func(Of Boolean), Optional ms As Integer = 15000) As Boolean
        Dim until = Date.Now.AddMilliseconds(ms)
        Do Until condition()
            If Date.Now > until Then Return False
            System.Windows.Forms.Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Return True
    End Function

    ''' <summary>The palette's main control, as the G-Irudia command builds it.</summary>
    Public Shared ReadOnly Property Main As G_Irudia.GMain
        Get
            Return G_Irudia.G_Irudia.MyCommands.myMain
        End Get
    End Property

    ''' <summary>XMin, YMin, XMax, YMax of the CAD's view, from its system variables.</summary>
    Public Shared Function CurrentView() As Double()
        Dim c As ZwSoft.ZwCAD.Geometry.Point3d = Application.GetSystemVariable("VIEWCTR"), h As Double = Application.GetSystemVariable("VIEWSIZE")
        Dim s As ZwSoft.ZwCAD.Geometry.Point2d = Application.GetSystemVariable("SCREENSIZE"), w = h * s.X / s.Y
        Return {c.X - w / 2, c.Y - h / 2, c.X + w / 2, c.Y + h / 2}
    End Function

    ''' <summary>Calls a control's private event handler, as a click on it would.</summary>
    Public Shared Sub Click(owner As Object, handler As String)
        owner.GetType().GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(owner, {owner, EventArgs.Empty})
    End Sub

    ''' <summary>Message boxes would stop a test run: their text is kept and they get the Answer button.</summary>
    Private Shared Sub CloseBoxes()
        For Each f As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                Boxes.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)))
                f.DialogResult = Answer
                f.Owner = Nothing ' an owned box, never disposed, would hang the run's end in its finalizer
                f.Close()
            ElseIf FileName IsNot Nothing AndAlso f.GetType().Name = "DialogForm" AndAlso f.Visible Then
                ' Mono's file dialogs: the form's owner is the FileDialog, whose file name box and Save/Open button are used.
                Dim dialog = f.GetType().GetField("owner", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)
                CType(GetType(FileDialog).GetField("fileNameComboBox", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(dialog), ComboBox).Text = FileName
                FileName = Nothing
                GetType(FileDialog).GetMethod("OnClickOpenSaveButton", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(dialog, {Nothing, EventArgs.Empty})
            End If
        Next
    End Sub
End Class
