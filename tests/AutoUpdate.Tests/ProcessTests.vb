Imports System.IO
Imports Xunit

' The jobs of the window that end the program, run as the built AutoUpdate.exe under Mono.
Public Class ProcessTests

    Private ReadOnly serverPort As Integer = FreePort()
    Private ReadOnly serverLog As New List(Of String)

    <Fact>
    Public Sub DownloadEndsTheRunningProgramThenStartsTheDownloadedOne()
        Dim serverFolder As String = MakeServerFolder()
        Dim downloaded As String = Path.Combine(BuildFolder, "KUASxSecretary.exe")
        File.Delete(downloaded)
        Dim runningCopy As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "KUASxSecretary")
        FileIO.FileSystem.CopyFile("/bin/sleep", runningCopy)
        Using running As Process = Process.Start(runningCopy, "60"), server As Process = StartServer(serverPort, serverFolder, serverLog)
            Dim autoUpdate As Process = StartMono("AutoUpdate.exe", "", serverPort)

            XDoTool("mousemove --window " & WaitForListing() & " 474 122 click 1")
            PressInBox("Return")

            Assert.True(running.WaitForExit(30000))
            Assert.Equal("KUASxSecretary 2.0.0.0 started", autoUpdate.StandardOutput.ReadToEnd().Trim())
            Assert.True(autoUpdate.WaitForExit(30000))
            Assert.Equal(File.ReadAllBytes(Path.Combine(serverFolder, "applications", "KUASxSecretary", "KUASxSecretary.exe")), File.ReadAllBytes(downloaded))
            server.Kill()
        End Using
    End Sub

    <Fact>
    Public Sub NewerAutoUpdateIsOfferedAndTheProgramEnds()
        Using server As Process = StartServer(serverPort, MakeServerFolder("""version"": ""1.0.0.0""", """version"": ""9.9.9.9"""), serverLog)
            Dim autoUpdate As Process = StartMono("AutoUpdate.exe", "", serverPort)

            PressInBox("n")

            Assert.True(autoUpdate.WaitForExit(30000))
            Assert.False(Requested(serverLog, "KUASxSecretary/KUASxSecretary.exe"))
            server.Kill()
        End Using
    End Sub

    <Fact>
    Public Sub WithoutServerTheCheckShowsTheNetworkErrorAndTheProgramEnds()
        Dim autoUpdate As Process = StartMono("AutoUpdate.exe", "", FreePort())

        PressInBox("Return")

        Assert.True(autoUpdate.WaitForExit(30000))
    End Sub

    <Fact>
    Public Sub ClosingTheWindowEndsTheProgram()
        Using server As Process = StartServer(serverPort, MakeServerFolder(), serverLog)
            Dim autoUpdate As Process = StartMono("AutoUpdate.exe", "", serverPort)

            XDoTool("windowactivate --sync " & WaitForListing() & " key alt+F4")

            Assert.True(autoUpdate.WaitForExit(30000))
            server.Kill()
        End Using
    End Sub

End Class
