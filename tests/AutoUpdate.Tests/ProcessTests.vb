Imports System.IO
Imports Xunit

' The jobs of the window that end the program, run as the built AutoUpdate.exe under Mono.
Public Class ProcessTests
    Inherits StandInServerTest

    <Fact>
    Public Sub DownloadEndsTheRunningProgramThenStartsTheDownloadedOne()
        Dim serverFolder As String = MakeServerFolder()
        StartServer(serverFolder)
        ' The old download is deleted so the final byte comparison proves that this run wrote the
        ' file.
        Dim downloaded As String = Path.Combine(BuildFolder, "KUASxSecretary.exe")
        File.Delete(downloaded)
        ' A copy of /bin/sleep named KUASxSecretary, run for 60 seconds, stands in as the running
        ' program under that name.
        Dim runningCopy As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "KUASxSecretary")
        FileIO.FileSystem.CopyFile("/bin/sleep", runningCopy)
        Dim running As Process = Track(Process.Start(runningCopy, "60"))
        Dim autoUpdate As Process = StartMono("AutoUpdate.exe", "", ServerPort)

        ' Clicks at a fixed point of the window once it has grown to the listing.
        XDoTool("mousemove --window " & WaitForListing() & " 474 122 click 1")
        PressInBox("Return")

        ' The sleeping copy must have been ended within 30 seconds, well before its own 60.
        Assert.True(running.WaitForExit(30000))
        Assert.Equal("KUASxSecretary 2.0.0.0 started", autoUpdate.StandardOutput.ReadToEnd().Trim())
        Assert.True(autoUpdate.WaitForExit(30000))
        Assert.Equal(File.ReadAllBytes(Path.Combine(serverFolder, "applications", "KUASxSecretary", "KUASxSecretary.exe")), File.ReadAllBytes(downloaded))
    End Sub

    <Fact>
    Public Sub FailedDownloadShowsTheNetworkErrorAndCanBeTriedAgain()
        Dim serverFolder As String = MakeServerFolder()
        StartServer(serverFolder)
        Dim served As String = Path.Combine(serverFolder, "applications", "KUASxSecretary", "KUASxSecretary.exe")
        Dim autoUpdate As Process = StartMono("AutoUpdate.exe", "", ServerPort)
        Dim window As String = WaitForListing()
        ' The file is moved only after the listing, so the window still lists it but the server
        ' answers its download with 404.
        File.Move(served, served & ".away")

        XDoTool("mousemove --window " & window & " 474 122 click 1")
        PressInBox("Return")
        PressInBox("Return")
        ' The file is put back so the second try can succeed, showing the window still takes a
        ' download after the failure.
        File.Move(served & ".away", served)
        XDoTool("mousemove --window " & window & " 474 122 click 1")
        PressInBox("Return")

        Assert.Equal("KUASxSecretary 2.0.0.0 started", autoUpdate.StandardOutput.ReadToEnd().Trim())
    End Sub

    <Fact>
    Public Sub NewerAutoUpdateIsOfferedAndTheProgramEnds()
        StartServer(MakeServerFolder("""version"": ""1.0.0.0""", """version"": ""9.9.9.9"""))
        Dim autoUpdate As Process = StartMono("AutoUpdate.exe", "", ServerPort)

        PressInBox("n")

        Assert.True(autoUpdate.WaitForExit(30000))
        ' The server log shows no request for the program's file, so the program ended without
        ' downloading.
        Assert.False(Requested("KUASxSecretary/KUASxSecretary.exe"))
    End Sub

    <Fact>
    Public Sub WithoutServerTheCheckShowsTheNetworkErrorAndTheProgramEnds()
        ' FreePort's listener is already stopped, so nothing answers on that proxy port and the
        ' check fails.
        Dim autoUpdate As Process = StartMono("AutoUpdate.exe", "", FreePort())

        PressInBox("Return")

        Assert.True(autoUpdate.WaitForExit(30000))
    End Sub

    <Fact>
    Public Sub ClosingTheWindowEndsTheProgram()
        StartServer(MakeServerFolder())
        Dim autoUpdate As Process = StartMono("AutoUpdate.exe", "", ServerPort)

        XDoTool("windowactivate --sync " & WaitForListing() & " key alt+F4")

        Assert.True(autoUpdate.WaitForExit(30000))
    End Sub

End Class
