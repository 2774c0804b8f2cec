Imports System.IO
Imports Xunit

' The jobs of the window that leave the program running, in this process.
Public Class FormTests
    Inherits StandInServerTest

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own copy of the data
    ''' folder, and an edit to appsinfo.json in one test never reaches another.
    ''' </summary>
    Private ReadOnly serverFolder As String = MakeServerFolder()

    <Fact>
    Public Sub ListsTheUpdateFromTheServer()
        StartServer(serverFolder)
        Dim form As FmAutoUpdate = OpenForm()

        ' The expected size comes from the served file's length, so the label check follows
        ' whatever executable the data folder holds.
        Dim fileSize As Long = New FileInfo(Path.Combine(serverFolder, "applications", "KUASxSecretary", "KUASxSecretary.exe")).Length
        Assert.Equal("AutoUpdate_v" & GetType(FmAutoUpdate).Assembly.GetName().Version.ToString(), form.Text)
        Assert.Equal("總更新檔案數：1", form.lbTotalCount.Text)
        Assert.Equal("更新檔案名稱：KUASxSecretary.exe", form.lbFileName.Text)
        Assert.Equal("更新檔案版本：2.0.0.0", form.lbFileVersion.Text)
        Assert.Equal("更新檔案大小：" & fileSize & " Bytes", form.lbFileByte.Text)
    End Sub

    <Fact>
    Public Sub RefreshListsWhatTheServerNowLists()
        StartServer(serverFolder)
        Dim form As FmAutoUpdate = OpenForm()
        EditAppsInfo(serverFolder, "2.0.0.0", "2.1.0.0")

        ' The click goes through Invoke so it runs on the UiHost thread that owns the form.
        form.Invoke(New Action(AddressOf form.RefreshToolStripMenuItem.PerformClick))

        WaitFor(Function() form.lbFileVersion.Text = "更新檔案版本：2.1.0.0")
    End Sub

    <Fact>
    Public Sub UpdateInfoListsTheNotesAndWithoutServerShowsTheNetworkError()
        Dim server As Process = StartServer(serverFolder)
        Dim form As FmAutoUpdate = OpenForm()

        form.Invoke(New Action(AddressOf form.ViewUpdateInfoToolStripMenuItem.PerformClick))
        Assert.Equal("1. 新增課表匯出功能。" & vbCrLf & "2. 修正登入逾時的問題。", TakeBox().TrimEnd())

        ' Waiting for the exit makes sure the port is closed before the second click, so its
        ' request cannot still be served.
        server.Kill()
        server.WaitForExit()
        form.Invoke(New Action(AddressOf form.ViewUpdateInfoToolStripMenuItem.PerformClick))
        Assert.Equal("無法連線至檔案下載伺服器，請確認網路連線狀況後再次嘗試。", TakeBox())
        ' After this error the window stays open.
        Assert.True(form.Visible)
    End Sub

End Class
