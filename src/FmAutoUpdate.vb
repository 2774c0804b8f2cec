Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Text
Imports System.Windows.Forms
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.IO
Imports System.Net
Imports System.Diagnostics
Imports System.Threading

Imports YanLib.Core


''' <summary>
''' Runs a Windows Forms updater that reads a remote JSON app-information document, makes sure its
''' own version is current, then lists the program it updates, downloads it and launches it. Shown
''' starts a worker thread: with INCLUDE_DLL True it goes straight to CheckAutoUpdateVersion,
''' otherwise CheckDllAndDownload first makes sure Newtonsoft.Json.dll is present.
''' CheckAutoUpdateVersion either sends the user to a newer updater build and ends the process, or
''' calls RefreshData, which fills updateItemPreDic and switches the form to its download panel. The
''' download button drains updateItemPreDic one file at a time through UpdateWebClient's completion
''' handler. Each finished file moves into updateItemDoneDic so the overall progress bar can be
''' computed. Closing the form aborts the worker threads and kills the process.
''' </summary>
Public Class FmAutoUpdate

#Region " Main Form "

    Private Sub FmAutoUpdate_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        ' With this off, RefreshData and the download handlers can write label and progress-bar
        ' values from non-UI threads without calling Invoke; only SetFormPanel marshals
        ' explicitly.
        CheckForIllegalCrossThreadCalls = False

        FunctionToolStripMenuItem.Text = "功能"
        FunctionToolStripMenuItem.Image = My.Resources.Settings
        RefreshToolStripMenuItem.Text = "重新整理"
        RefreshToolStripMenuItem.Image = My.Resources.Refresh
        ViewUpdateInfoToolStripMenuItem.Text = "更新資訊"
        ViewUpdateInfoToolStripMenuItem.Image = My.Resources.UpdateInfo

        btnDownload.BackgroundImageLayout = ImageLayout.Zoom
        btnDownload.BackgroundImage = My.Resources.Download

        TimerNowTime.Interval = 500
        TimerNowTime.Enabled = True

        ' The 0 to 100 range matches DownloadProgressChangedEventArgs.ProgressPercentage, which is
        ' assigned to this bar without scaling.
        pbNowFileByte.Maximum = 100
        pbNowFileByte.Minimum = 0
        lbPBNowFileByte.AutoSize = False
        ' The fixed size and right alignment keep the percentage text from shifting as it grows
        ' from one to three digits.
        lbPBNowFileByte.Size = New Size(43, 17)
        lbPBNowFileByte.TextAlign = ContentAlignment.MiddleRight

        lbPBTotalCount.AutoSize = False
        lbPBTotalCount.Size = New Size(43, 17)
        lbPBTotalCount.TextAlign = ContentAlignment.MiddleRight

        NowTimeToolStripStatusLabel.Spring = True
        NowTimeToolStripStatusLabel.Text = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")

        PoweredbyToolStripStatusLabel.IsLink = True
        PoweredbyToolStripStatusLabel.Text = "Powered by Nori"

        Me.Text = "AutoUpdate_v" + YanLib.Core.Generic.GetAppVersion()
        Me.Icon = My.Resources.Icon_AutoUpdate

        ' State 0 shows the checking panel with a marquee bar until RefreshData switches to state
        ' 1.
        SetFormPanel(0)

    End Sub

    Private Sub FmAutoUpdate_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown

        ' The field defaults to True, so the dll check is skipped unless it is changed; either way
        ' the blocking HTTP calls run off the UI thread.
        Select Case INCLUDE_DLL
            Case True
                threadCheckVersion = New Thread(AddressOf CheckAutoUpdateVersion)
                threadCheckVersion.Start()

            Case Else
                threadCheckDll = New Thread(AddressOf CheckDllAndDownload)
                threadCheckDll.Start()

        End Select

    End Sub

    Private Sub FmAutoUpdate_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Me.ABORT_ALL_THREAD()

        ' Killing the process ends any pending WebClient download as well, so closing during a
        ' download leaves that file incomplete.
        Process.GetCurrentProcess.Kill()

    End Sub

    Private Sub RefreshToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles RefreshToolStripMenuItem.Click

        ' A field that was never assigned is Nothing and throws NullReferenceException, which is
        ' swallowed; the new thread then reruns the version check, and RefreshData rebuilds the
        ' pending list from scratch.
        Try
            threadCheckVersion.Abort()
        Catch ex As NullReferenceException

        Catch ex As ThreadAbortException

        End Try

        threadCheckVersion = New Thread(AddressOf CheckAutoUpdateVersion)
        threadCheckVersion.Start()

    End Sub

    Private Sub ViewUpdateInfoToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles ViewUpdateInfoToolStripMenuItem.Click

        Try
            threadGetUpdateInfo.Abort()
        Catch ex As NullReferenceException

        Catch ex As ThreadAbortException

        End Try

        threadGetUpdateInfo = New Thread(AddressOf GetUpdateInfo)
        threadGetUpdateInfo.Start()

    End Sub

    Private Sub btnDownload_Click(sender As Object, e As System.EventArgs) Handles btnDownload.Click

        MsgBox("檔案下載中請勿關閉本視窗。", vbQuestion + vbCritical + vbMsgBoxSetForeground, "AutoUpdate")

        _isDownloadNow = True

        btnDownload.Visible = False
        RefreshToolStripMenuItem.Enabled = False

        ' Running copies of the target program are ended so the downloaded executable can be
        ' written over its file in the startup folder.
        For Each myProcess As Process In Process.GetProcesses()
            Try
                If myProcess.ProcessName = "KUASxSecretary" Then
                    myProcess.Kill()
                End If

            Catch ex As ArgumentOutOfRangeException


            End Try
        Next

        ' Index 2 of each entry holds the byte size as a string. For example, a single entry of
        ' "1048576" gives a bar maximum of 1048576; a total above 2,147,483,647 makes CInt throw
        ' OverflowException.
        Dim totalDownloadByte As Long = 0

        For Each item As KeyValuePair(Of String, List(Of String)) In updateItemPreDic
            totalDownloadByte += Long.Parse(item.Value(2))
        Next

        ' The finished-file sizes are cleared so the overall progress sum starts again from zero
        ' for this run.
        updateItemDoneDic.Clear()

        pbTotalDownloadCount.Maximum = CInt(totalDownloadByte)
        pbTotalDownloadCount.Minimum = 0

        ' Only the first pending file is started here. UpdateWebClient_DownloadFileCompleted
        ' starts each following one, using index 1 as the URL and the key as the file name in the
        ' startup folder.
        UpdateWebClient.DownloadFileAsync(New Uri(updateItemPreDic.First().Value(1)), Application.StartupPath + "\" + updateItemPreDic.First().Key)

    End Sub

    ' Event Handles For Threads
    Private threadCheckDll As Thread
    ''' <summary>
    ''' These threads are kept in fields so Refresh, update-info and form closing can abort them;
    ''' each stays Nothing until it is first started.
    ''' </summary>
    Private threadCheckVersion As Thread
    Private threadGetUpdateInfo As Thread

    ' Event Handles trigger Invoke initial form label or textBox
    Private Delegate Sub SetFormPanelCallback(ByVal STATUS As Integer)
    ''' <summary>
    ''' A call from a worker thread re-invokes itself on the UI thread through the delegate. State 0
    ''' is the 123-pixel-high checking view with the menu hidden; state 1 is the 303-pixel-high
    ''' download view with the menu shown. Any other value changes nothing.
    ''' </summary>
    Private Sub SetFormPanel(ByVal STATUS As Integer)

        If Me.InvokeRequired = True Then

            Dim d As New SetFormPanelCallback(AddressOf SetFormPanel)

            Me.Invoke(d, New Object() {STATUS})

        Else

            Select Case STATUS

                Case 0
                    Me.PanelDownload.Visible = False
                    Me.PanelCheck.Visible = True
                    Me.MenuStrip1.Visible = False

                    lbCheckStat.Text = "正在檢測檔案、連接伺服器與取得更新資訊，請稍候 .."
                    pbCheck.Style = ProgressBarStyle.Marquee
                    pbCheck.MarqueeAnimationSpeed = 10

                    FormSettings.SetAttributes(Me, ContentAlignment.MiddleCenter, Windows.Forms.FormBorderStyle.Fixed3D, Nothing, False, False, New Size(537, 123), Nothing)

                Case 1
                    Me.PanelDownload.Visible = True
                    Me.PanelCheck.Visible = False
                    Me.MenuStrip1.Visible = True

                    FormSettings.SetAttributes(Me, ContentAlignment.MiddleCenter, Windows.Forms.FormBorderStyle.Fixed3D, Nothing, False, False, New Size(537, 303), Nothing)

            End Select

        End If

    End Sub

    ''' <summary>
    ''' Base address for required downloads; CheckDllAndDownload appends the dll's relative path to
    ''' it.
    ''' </summary>
    Private BasicFolderDropboxPath As String = "http://updates.example/applications/KUASxSecretary"
    ' Apps information file
    Private url_KUASxSecretary_AppInformation As String = "http://updates.example/applications/appsinfo.json"

    ''' <summary>
    ''' True makes FmAutoUpdate_Shown skip CheckDllAndDownload.
    ''' </summary>
    Private INCLUDE_DLL As Boolean = True

#End Region

#Region " CheckDllAndDownload "

    ''' <summary>
    ''' If the dll is missing and the user answers Yes, the download runs asynchronously, and
    ''' ClientDownloadDll_DownloadFileCompleted continues with the version check. Errors during the
    ''' transfer arrive in that handler, not in this Catch. If the dll is present, the version check
    ''' starts on its own thread.
    ''' </summary>
    Private Sub CheckDllAndDownload()

        Try
            If Not My.Computer.FileSystem.FileExists(Application.StartupPath + "\" + "Newtonsoft.Json.dll") Then
                Select Case MsgBox("因為遺失 Newtonsoft.Json.dll 導致無法啟動程式，是否要現在進行下載動作？" + vbCrLf + vbCrLf + _
                                   "按下是 (Yes) 開始進行下載作業，否 (No) 結束程式。", vbYesNo + vbCritical + vbMsgBoxSetForeground, "AutoUpdate")

                    Case vbYes
                        ClientDownloadDll.DownloadFileAsync(New Uri(BasicFolderDropboxPath + "/DownloadFile/Required/Newtonsoft.Json.dll"), Application.StartupPath + "\" + "Newtonsoft.Json.dll")

                    Case Else
                        Environment.Exit(Environment.ExitCode)
                        Application.Exit()

                End Select

            Else

                ' Check AutoUpdate Version whether change.
                threadCheckVersion = New Thread(AddressOf CheckAutoUpdateVersion)
                threadCheckVersion.Start()

            End If

        Catch ex As WebException

            MsgBox("無法連線至檔案下載伺服器，請確認網路連線狀況後再次嘗試。", vbMsgBoxSetForeground + vbCritical, "AutoUpdate")

        End Try

    End Sub

    ' Event Handles for Download Newtonsoft.Json.dll
    Private WithEvents ClientDownloadDll As New WebClient
    ''' <summary>
    ''' On error the process is killed before the next line is reached. On success the version check
    ''' runs inside this event handler rather than on threadCheckVersion.
    ''' </summary>
    Private Sub ClientDownloadDll_DownloadFileCompleted(sender As Object, e As AsyncCompletedEventArgs) Handles ClientDownloadDll.DownloadFileCompleted
        ' Download Newtonsoft.Json.dll completed, check the AutoUpdate version whether update.
        If e.Error IsNot Nothing Then
            MsgBox("無法連線至檔案下載伺服器，請確認網路連線狀況後再次嘗試。", vbMsgBoxSetForeground + vbCritical, "AutoUpdate")
            Process.GetCurrentProcess.Kill()
        End If
        CheckAutoUpdateVersion()

    End Sub

    ''' <summary>
    ''' Compares the current version against the updater entry of the remote document. A newer
    ''' remote version ends the process whether or not the user opens the page; otherwise
    ''' RefreshData continues. Only WebException is caught, so malformed JSON, a missing key or an
    ''' unparsable version string surfaces as an unhandled exception.
    ''' </summary>
    Private Sub CheckAutoUpdateVersion()

        Try
            SetFormPanel(0)

            Dim appInfoHttpResponse As HttpWebResponse = HttpWebResponseUtility.CreateGetHttpWebResponse(url_KUASxSecretary_AppInformation, Nothing, Nothing, Nothing)
            Dim appInfoStreamReader As StreamReader = New StreamReader(appInfoHttpResponse.GetResponseStream, Encoding.GetEncoding("UTF-8"))
            Dim appInfoReadToEnd As String = appInfoStreamReader.ReadToEnd()
            appInfoStreamReader.Close()

            Dim appInfoToken As JToken = JsonConvert.DeserializeObject(appInfoReadToEnd).Item("KUASxSecretary")("AutoUpdate")
            Dim appNewVersion As New Version(appInfoToken("version").ToString())
            Dim appNowVersion As New Version(YanLib.Core.Generic.GetAppVersion())

            If appNowVersion < appNewVersion Then

                Select Case MsgBox("目前有更新版本的 AutoUpdate.exe (" + appInfoToken("version").ToString() + ")，" + _
                                   "是否前往下載頁面？" + vbCrLf + vbCrLf + _
                                   "按下是 (Yes) 前往下載網頁，否 (No) 結束程式。", vbYesNo + vbCritical + vbQuestion + vbMsgBoxSetForeground, "AutoUpdate")

                    Case vbYes
                        Process.Start(appInfoToken("url").ToString())

                End Select
                ' 執行關閉 Process
                Process.GetCurrentProcess.Kill()

            Else
                ' 重新整理，判斷是否更新程式
                RefreshData()

            End If

        Catch ex As WebException

            MsgBox("無法連線至檔案下載伺服器，請確認網路連線狀況後再次嘗試。", vbMsgBoxSetForeground + vbCritical, "AutoUpdate")
            ' 執行關閉 Process
            Process.GetCurrentProcess.Kill()

        End Try

    End Sub

    ' Dictionary to stoage Pre-Item that be update
    Private updateItemPreDic As New Dictionary(Of String, List(Of String))

    ''' <summary>
    ''' Rebuilds the pending list as one entry keyed by the executable's file name. Its list holds
    ''' the version at index 0, the URL at index 1 and the byte size at index 2, the layout every
    ''' other method relies on. The entry is added whatever version is installed locally.
    ''' </summary>
    Private Sub RefreshData()

        Try
            Try
                Dim appInfoHttpResponse As HttpWebResponse = HttpWebResponseUtility.CreateGetHttpWebResponse(url_KUASxSecretary_AppInformation, Nothing, Nothing, Nothing)
                Dim appInfoStreamReader As StreamReader = New StreamReader(appInfoHttpResponse.GetResponseStream, System.Text.Encoding.UTF8)
                Dim appInfoReadToEnd As String = appInfoStreamReader.ReadToEnd()
                appInfoStreamReader.Close()

                Dim appInfoObject As JObject = JsonConvert.DeserializeObject(appInfoReadToEnd)
                Dim appInfoToken As JToken = appInfoObject("KUASxSecretary")("KUASxSecretary")

                updateItemDoneDic.Clear()
                updateItemPreDic.Clear()

                Dim totalDownloadByte As Long = 0

                ' The program URL is requested only to read its ContentLength as the file size;
                ' the body is never read before the response is closed.
                Dim fileHttpResponse As HttpWebResponse = HttpWebResponseUtility.CreateGetHttpWebResponse(appInfoToken("url").ToString(), Nothing, Nothing, Nothing)
                ' ContentLength is a Long and is converted to String implicitly so it fits the
                ' List(Of String).
                updateItemPreDic.Add("KUASxSecretary.exe", New List(Of String) From {appInfoToken("version").ToString(), _
                                                                                 appInfoToken("url").ToString(), _
                                                                                 fileHttpResponse.ContentLength})
                fileHttpResponse.Close()

                totalDownloadByte += Long.Parse(updateItemPreDic.First().Value(2))

                ' These labels are set from the worker thread, which works only because
                ' cross-thread checking was turned off in FmAutoUpdate_Load.
                lbTotalCount.Text = "總更新檔案數：" & updateItemPreDic.Count
                lbTotalByte.Text = "總更新位元組：" & totalDownloadByte & " Bytes"
                lbFileName.Text = "更新檔案名稱：" + updateItemPreDic.First().Key
                lbFileVersion.Text = "更新檔案版本：" + updateItemPreDic.First().Value(0)
                lbFileByte.Text = "更新檔案大小：" + updateItemPreDic.First().Value(2) + " Bytes"

            Catch ex As WebException

                MsgBox("無法連線至檔案下載伺服器，請確認網路連線狀況後再次嘗試。", vbMsgBoxSetForeground + vbCritical, "AutoUpdate")
                ' 執行關閉 Process
                Process.GetCurrentProcess.Kill()

            End Try
        Finally
            ' Runs even after a successful refresh from the menu, so the form always ends in the
            ' download layout; on WebException the process has already been killed.
            SetFormPanel(1)
        End Try

    End Sub

#End Region

#Region " UpdateWebClient "

    ''' <summary>
    ''' One client is reused for every file in turn, because each download starts only after the
    ''' previous one completes.
    ''' </summary>
    Private WithEvents UpdateWebClient As New WebClient

    Private Sub UpdateWebClient_DownloadProgressChanged(sender As System.Object, e As System.Net.DownloadProgressChangedEventArgs) Handles UpdateWebClient.DownloadProgressChanged

        lbFileName.Text = "更新檔案名稱：" + updateItemPreDic.First().Key
        lbFileVersion.Text = "更新檔案版本：" + updateItemPreDic.First().Value(0)
        lbFileByte.Text = "更新檔案大小：" & e.BytesReceived & "/" & e.TotalBytesToReceive & " (Bytes)"

        pbNowFileByte.Value = e.ProgressPercentage
        lbPBNowFileByte.Text = e.ProgressPercentage & "%"

        Dim downloadByte As Long = 0

        ' Overall progress is the sum of finished file sizes plus the current file's received
        ' bytes. For example, with files of 400 and 600 bytes and 150 bytes of the second
        ' received, 400 + 150 = 550 of 1000 shows " 55%".
        For Each t As KeyValuePair(Of String, Long) In updateItemDoneDic
            downloadByte += t.Value
        Next

        pbTotalDownloadCount.Value = CInt(downloadByte + e.BytesReceived)

        ' The division is floating-point, and Ceiling rounds up, so 0.4 percent already shows "
        ' 1%"; PadLeft keeps the text three characters wide before the sign.
        lbPBTotalCount.Text = (Math.Ceiling((pbTotalDownloadCount.Value / pbTotalDownloadCount.Maximum) * 100)).ToString().PadLeft(3, " "c) + "%"

    End Sub

    ''' <summary>
    ''' Maps each finished file name to its byte size for the progress sum; it is emptied at the
    ''' start of every refresh and every download run.
    ''' </summary>
    Private updateItemDoneDic As New Dictionary(Of String, Long)

    Private Sub UpdateWebClient_DownloadFileCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs) Handles UpdateWebClient.DownloadFileCompleted

        ' On error the failed file stays first in updateItemPreDic, so pressing the re-shown
        ' button downloads it again.
        If e.Error IsNot Nothing Then
            MsgBox("無法連線至檔案下載伺服器，請確認網路連線狀況後再次嘗試。", vbMsgBoxSetForeground + vbCritical, "AutoUpdate")
            _isDownloadNow = False
            btnDownload.Visible = True
            RefreshToolStripMenuItem.Enabled = True
            Return
        End If

        lbPBTotalCount.Text = (Math.Ceiling((pbTotalDownloadCount.Value / pbTotalDownloadCount.Maximum) * 100)).ToString().PadLeft(3, " "c) + "%"

        ' Moving the finished entry out of the pending list makes the next First() call return the
        ' following file, and its size joins the overall sum.
        updateItemDoneDic.Add(updateItemPreDic.First().Key, Long.Parse(updateItemPreDic.First().Value(2)))
        updateItemPreDic.Remove(updateItemPreDic.First().Key)

        If updateItemPreDic.Count <> 0 Then
            UpdateWebClient.DownloadFileAsync(New Uri(updateItemPreDic.First().Value(1)), Application.StartupPath + "\" + updateItemPreDic.First().Key)
        Else
            ' The last progress event can report less than 100 percent, so both bars are forced
            ' full here.
            pbNowFileByte.Value = pbNowFileByte.Maximum
            lbPBNowFileByte.Text = "100%"

            pbTotalDownloadCount.Value = pbTotalDownloadCount.Maximum
            lbPBTotalCount.Text = "100%"

            Try

                Try
                    ' After a successful launch the updater kills itself, so the Finally block
                    ' matters only when Start throws Win32Exception.
                    Process.Start(Application.StartupPath + "\" + "KUASxSecretary.exe")
                    Process.GetCurrentProcess.Kill()

                Catch ex As Win32Exception

                    MsgBox("檔案無法開啟！請確認下載無誤後再次嘗試。", vbMsgBoxSetForeground + vbCritical, "AutoUpdate")

                End Try

            Finally

                _isDownloadNow = False
                btnDownload.Visible = True
                RefreshToolStripMenuItem.Enabled = True

            End Try

        End If

    End Sub

#End Region

#Region " GetUpdateInfo "

    ''' <summary>
    ''' Runs on threadGetUpdateInfo, so the message box blocks only that thread. Each element of the
    ''' program entry's updateInfo array is numbered from 1 and joined with CRLF. For example,
    ''' ["A","B"] becomes "1. A", a line break, then "2. B". The Trim removes CR and LF characters
    ''' from both ends, so the trailing break disappears; an empty array shows an empty message.
    ''' </summary>
    Private Sub GetUpdateInfo()

        Try
            Dim appInfoHttpResponse As HttpWebResponse = HttpWebResponseUtility.CreateGetHttpWebResponse(url_KUASxSecretary_AppInformation, Nothing, Nothing, Nothing)
            Dim appInfoStreamReader As StreamReader = New StreamReader(appInfoHttpResponse.GetResponseStream, System.Text.Encoding.UTF8)
            Dim appInfoReadToEnd As String = appInfoStreamReader.ReadToEnd()
            appInfoStreamReader.Close()
            Dim output As String = String.Empty

            Dim i As Integer = 0

            For Each item As Newtonsoft.Json.Linq.JToken In JsonConvert.DeserializeObject(appInfoReadToEnd).Item("KUASxSecretary")("KUASxSecretary")("updateInfo")
                i += 1
                output += i.ToString() + ". " + item.ToString() + vbCrLf
            Next

            output = output.Trim(vbCrLf.ToCharArray())

            MsgBox(output, vbMsgBoxSetForeground + MsgBoxStyle.Information, "AutoUpdate")

        Catch ex As WebException

            MsgBox("無法連線至檔案下載伺服器，請確認網路連線狀況後再次嘗試。", MsgBoxStyle.Critical + MsgBoxStyle.MsgBoxSetForeground, "AutoUpdate")

        End Try

    End Sub

#End Region

    ''' <summary>
    ''' The 500 ms interval makes the seconds in the status bar change no more than half a second
    ''' late.
    ''' </summary>
    Private Sub TimerNowTime_Tick(sender As System.Object, e As System.EventArgs) Handles TimerNowTime.Tick

        NowTimeToolStripStatusLabel.Text = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")

    End Sub

    Private _isDownloadNow As Boolean = False

    ''' <summary>
    ''' Each abort has its own Try, so a field that is still Nothing, such as threadCheckDll when
    ''' INCLUDE_DLL is True, does not stop the remaining threads from being aborted.
    ''' </summary>
    Private Sub ABORT_ALL_THREAD()

        Try
            threadCheckDll.Abort()
        Catch ex As NullReferenceException

        Catch ex As ThreadAbortException

        End Try

        Try
            threadCheckVersion.Abort()
        Catch ex As NullReferenceException

        Catch ex As ThreadAbortException

        End Try

        Try
            threadGetUpdateInfo.Abort()
        Catch ex As NullReferenceException

        Catch ex As ThreadAbortException

        End Try

    End Sub

End Class
