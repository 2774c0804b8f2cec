Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Starts the stand-in update server and AutoUpdate, and answers their windows, for the tests.
Public Module Helpers

    Public ReadOnly BuildFolder As String = AppDomain.CurrentDomain.BaseDirectory

    ' A copy of the stand-in server's data folder, its appsinfo.json with oldText replaced by newText.
    Public Function MakeServerFolder(Optional oldText As String = "", Optional newText As String = "") As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        FileIO.FileSystem.CopyDirectory(Path.Combine(BuildFolder, "..", "..", "..", "..", "..", "stubs", "UpdateServer", "data"), folder)
        Dim appsInfo As String = Path.Combine(folder, "applications", "appsinfo.json")
        If oldText <> "" Then File.WriteAllText(appsInfo, File.ReadAllText(appsInfo).Replace(oldText, newText))
        Return folder
    End Function

    Public Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ' Runs the stand-in server on folder; its log lines gather in log.
    Public Function StartServer(port As Integer, folder As String, log As List(Of String)) As Process
        Dim server As Process = StartMono("UpdateServer.exe", port & " """ & folder & """", Nothing)
        AddHandler server.OutputDataReceived, Sub(sender, e) If e.Data IsNot Nothing Then SyncLock log : log.Add(e.Data) : End SyncLock
        server.BeginOutputReadLine()
        WaitFor(Function() log.Count > 0)
        Return server
    End Function

    Public Function Requested(log As List(Of String), file As String) As Boolean
        SyncLock log
            Return log.Exists(Function(line) line.Contains("/applications/" & file & " "))
        End SyncLock
    End Function

    ' Runs a program of the build folder under Mono, as the README's start command does.
    Public Function StartMono(program As String, arguments As String, proxyPort As Integer?) As Process
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(BuildFolder, program) & """ " & arguments)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        If proxyPort.HasValue Then info.EnvironmentVariables("http_proxy") = "http://127.0.0.1:" & proxyPort.Value
        Return Process.Start(info)
    End Function

    Public Sub WaitFor(condition As Func(Of Boolean))
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Do Until condition()
            Assert.True(watch.Elapsed.TotalSeconds < 30, "timed out")
            Thread.Sleep(200)
        Loop
    End Sub

    Public Function XDoTool(arguments As String) As String
        Dim info As New ProcessStartInfo("xdotool", arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using tool As Process = Process.Start(info)
            XDoTool = tool.StandardOutput.ReadToEnd().Trim()
            tool.WaitForExit()
        End Using
    End Function

    ' The X window whose title matches the pattern, once it is shown.
    Public Function WaitForWindow(pattern As String) As String
        Dim window As String = ""
        WaitFor(Function()
                    window = XDoTool("search --onlyvisible --name """ & pattern & """")
                    Return window <> ""
                End Function)
        Return window.Split(ControlChars.Lf)(0)
    End Function

    ' The main window of another process, once it has grown from the check panel to the listing.
    Public Function WaitForListing() As String
        Dim window As String = WaitForWindow("^AutoUpdate_v")
        WaitFor(Function() Integer.Parse(XDoTool("getwindowgeometry --shell " & window).Split(ControlChars.Lf).First(Function(line) line.StartsWith("HEIGHT=")).Substring(7)) > 200)
        Return window
    End Function

    ' Answers the message box of another process with a key press; xdotool stays a second more, since
    ' the download's loop over the running processes fails on one that ends while it reads its name.
    Public Sub PressInBox(key As String)
        XDoTool("windowactivate --sync " & WaitForWindow("^AutoUpdate$") & " key " & key & " sleep 1")
    End Sub

    ' The UI thread of the windows that the tests open in this process.
    Private ReadOnly UiHost As Control = StartUiThread()

    Private Function StartUiThread() As Control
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

    ' Opens the window in this process, as the program's start does, with the proxy at the stand-in server.
    Public Function OpenForm(proxyPort As Integer) As FmAutoUpdate
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & proxyPort)
        Return CType(UiHost.Invoke(New Func(Of FmAutoUpdate)(Function()
                                                                 Dim form As New FmAutoUpdate()
                                                                 form.Show()
                                                                 Return form
                                                             End Function)), FmAutoUpdate)
    End Function

    Public Sub CloseForm(form As FmAutoUpdate)
        UiHost.Invoke(New Action(AddressOf form.Dispose))
    End Sub

    ' Waits for a message box of this process, closes it and returns its text.
    Public Function TakeBox() As String
        Dim box As Form = Nothing
        WaitFor(Function()
                    box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Text = "AutoUpdate" AndAlso f.Visible)
                    Return box IsNot Nothing
                End Function)
        TakeBox = CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
        box.Invoke(New Action(AddressOf box.Close))
    End Function

End Module
