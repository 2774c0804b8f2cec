' Stand-in for the update server, which can't be had: serves the files of a folder over HTTP on this machine,
' answers 404 for a missing file and logs each request.
' Usage: UpdateServer.exe [port, 8080] [folder, the data folder beside this project]
Imports System.IO
Imports System.Net

Module Program

    Sub Main(args As String())
        Dim port As String = If(args.Length > 0, args(0), "8080")
        Dim folder As String = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "data"))

        Dim listener As New HttpListener()
        ' Only the wildcard host answers the proxy-form requests that reach it through http_proxy.
        listener.Prefixes.Add("http://+:" & port & "/")
        listener.Start()
        Console.WriteLine("Serving " & Path.GetFullPath(folder) & " on port " & port)

        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim file As String = Path.Combine(folder, Uri.UnescapeDataString(context.Request.Url.AbsolutePath).TrimStart("/"c))
            If System.IO.File.Exists(file) Then
                Dim content As Byte() = System.IO.File.ReadAllBytes(file)
                context.Response.ContentLength64 = content.Length
                context.Response.OutputStream.Write(content, 0, content.Length)
            Else
                context.Response.StatusCode = 404
            End If
            Console.WriteLine(context.Request.HttpMethod & " " & context.Request.RawUrl & " " & context.Response.StatusCode)
            context.Response.Close()
        Loop
    End Sub

End Module
