' Stand-in for YanLib.Core.HttpWebResponseUtility of the maker's own library, which can't be had.
Imports System.Net

Public Class HttpWebResponseUtility

    ' A GET of url; the timeout (ms), user agent and cookies apply when given.
    Public Shared Function CreateGetHttpWebResponse(url As String, timeout As Integer?, userAgent As String, cookies As CookieCollection) As HttpWebResponse
        Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
        request.Method = "GET"
        If timeout.HasValue Then request.Timeout = timeout.Value
        If Not String.IsNullOrEmpty(userAgent) Then request.UserAgent = userAgent
        If cookies IsNot Nothing Then
            request.CookieContainer = New CookieContainer()
            request.CookieContainer.Add(cookies)
        End If
        Return CType(request.GetResponse(), HttpWebResponse)
    End Function

End Class
