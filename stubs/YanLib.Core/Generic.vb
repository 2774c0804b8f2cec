' Stand-in for YanLib.Core.Generic of the maker's own library, which can't be had.
Imports System.Reflection
Imports System.Runtime.CompilerServices

Public Class Generic

    ' The four-part version ("1.0.0.0") of the program that calls it.
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Public Shared Function GetAppVersion() As String
        Return Assembly.GetCallingAssembly().GetName().Version.ToString()
    End Function

End Class
