Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Starts the stand-in update server and AutoUpdate for a test, and ends them after it.
Public MustInherit Class StandInServerTest
    Implements IDisposable

    Protected ReadOnly BuildFolder As String = AppDomain.CurrentDomain.BaseDirectory
    Protected ReadOnly ServerPort As Integer = FreePort()
    Protected ReadOnly ServerLog As New List(Of String)
    Private ReadOnly started As New List(Of Process)
    Private ReadOnly forms As New List(Of FmAutoUpdate)

    ' A copy of the stand-in server's data folder, its appsinfo.json with oldText replaced by newText.
    Protected Function MakeServerFolder(Optional oldText As String = "", Optional newText As String = "") As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        FileIO.FileSystem.CopyDirectory(Path.Combine(BuildFolder, "..", "..", "..", "..", "..", "stubs", "UpdateServer", "data"), folder)
        If oldText <> "" Then EditAppsInfo(folder, oldText, newText)
        Return folder
    End Function

    Protected Shared Sub EditAppsInfo(folder As String, oldText As String, newText As String)
        Dim appsInfo As String = Path.Combine(folder, "applications", "appsinfo.json")
        File.WriteAllText(appsInfo, File.ReadAllText(appsInfo).Replace(oldText, newText))
    End Sub

    Protected Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ' Runs the stand-in server on folder; its log lines gather in ServerLog.
    Protected Function StartServer(folder As String) As Process
        Dim server As Process = StartMono("UpdateServer.exe", ServerPort & " """ & folder & """", Nothing)
        AddHandler server.OutputDataReceived, Sub(sender, e) If e.Data IsNot Nothing Then SyncLock ServerLog : ServerLog.Add(e.Data) : End SyncLock
        server.BeginOutputReadLine()
        WaitFor(Function() ServerLog.Count > 0)
        Return server
    End Function

    Protected Function Requested(file As String) As Boolean
        SyncLock ServerLog
            Return ServerLog.Exists(Function(line) line.Contains("/applications/" & file & " "))
        End SyncLock
    End Function

    ' Runs a program of the build folder under Mono, as the README's start command does.
    Protected Function StartMono(program As String, arguments As String, proxyPort As Integer?) As Process
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(BuildFolder, program) & """ " & arguments)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        If proxyPort.HasValue Then info.EnvironmentVariables("http_proxy") = "http://127.0.0.1:" & proxyPort.Value
        Return Track(Process.Start(info))
    End Function

    Protected Function Track(started As Process) As Process
        Me.started.Add(started)
        Return started
    End Function

    ' Opens the window in this process, as the program's start does, with the proxy at the stand-in
    ' server, and waits for its listing.
    Protected Function OpenForm() As FmAutoUpdate
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & ServerPort)
        Dim form As FmAutoUpdate = CType(UiHost.Invoke(New Func(Of FmAutoUpdate)(Function()
                                                                                     Dim shown As New FmAutoUpdate()
                                                                                     shown.Show()
                                                                                     Return shown
                                                                                 End Function)), FmAutoUpdate)
        forms.Add(form)
        WaitFor(Function() form.PanelDownload.Visible)
        Return form
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each form As FmAutoUpdate In forms
            UiHost.Invoke(New Action(AddressOf form.Dispose))
        Next
        For Each process As Process In started
            If Not process.HasExited Then process.Kill()
        Next
    End Sub

    ' The UI thread of the windows that the tests open in this process.
    Private Shared ReadOnly UiHost As Control = StartUiThread()

    Private Shared Function StartUiThread() As Control
        Dim ready As New ManualResetEvent(False)
        Dim host As Control = Nothing
        Dim ui As New Thread(Sub()
                                 host = New Control()
                                 host.CreateControl()
                                 ready.Set()
                                 Application.Run()
                             End Sub)
        ui.IsBackground = True
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        ready.WaitOne()
        Return host
    End Function

    Protected Shared Sub WaitFor(condition As Func(Of Boolean))
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Do Until condition()
            Assert.True(watch.Elapsed.TotalSeconds < 30, "timed out")
            Thread.Sleep(200)
        Loop
    End Sub

    ' Waits for a message box of this process, closes it and returns its text.
    Protected Shared Function TakeBox() As String
        Dim box As Form = Nothing
        WaitFor(Function()
                    box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Text = "AutoUpdate" AndAlso f.Visible)
                    Return box IsNot Nothing
                End Function)
        TakeBox = CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
        box.Invoke(New Action(AddressOf box.Close))
    End Function

    Protected Shared Function XDoTool(arguments As String) As String
        Dim info As New ProcessStartInfo("xdotool", arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using tool As Process = Process.Start(info)
            XDoTool = tool.StandardOutput.ReadToEnd().Trim()
            tool.WaitForExit()
        End Using
    End Function

    ' The X window whose title matches the pattern, once it is shown.
    Protected Shared Function WaitForWindow(pattern As String) As String
        Dim window As String = ""
        WaitFor(Function()
                    window = XDoTool("search --onlyvisible --name """ & pattern & """")
                    Return window <> ""
                End Function)
        Return window.Split(ControlChars.Lf)(0)
    End Function

    ' The main window of another process, once it has grown from the check panel to the listing.
    Protected Shared Function WaitForListing() As String
        Dim window As String = WaitForWindow("^AutoUpdate_v")
        WaitFor(Function() Integer.Parse(XDoTool("getwindowgeometry --shell " & window).Split(ControlChars.Lf).First(Function(line) line.StartsWith("HEIGHT=")).Substring(7)) > 200)
        Return window
    End Function

    ' Answers the message box of another process with a key press; xdotool stays a second more, since
    ' the download's loop over the running processes fails on one that ends while it reads its name.
    Protected Shared Sub PressInBox(key As String)
        XDoTool("windowactivate --sync " & WaitForWindow("^AutoUpdate$") & " key " & key & " sleep 1")
    End Sub

End Class
