' Stand-in for YanLib.Core.FormSettings of the maker's own library, which can't be had.
Imports System.Drawing
Imports System.Windows.Forms

Public Class FormSettings

    ' Applies the attributes to the form; position is where on the screen it stands, size its outer size.
    ' The icon and the text are left as they are when Nothing.
    Public Shared Sub SetAttributes(form As Form, position As ContentAlignment, borderStyle As FormBorderStyle, icon As Icon,
                                    maximizeBox As Boolean, minimizeBox As Boolean, size As Size, text As String)
        form.FormBorderStyle = borderStyle
        If icon IsNot Nothing Then form.Icon = icon
        form.MaximizeBox = maximizeBox
        form.MinimizeBox = minimizeBox
        form.Size = size
        If text IsNot Nothing Then form.Text = text

        ' ContentAlignment counts 1, 2, 4 (top row), 16, 32, 64 (middle row), 256, 512, 1024 (bottom row).
        Dim screenArea As Rectangle = Screen.FromControl(form).WorkingArea
        Dim cell As Integer = CInt(Math.Log(position, 2))
        Dim row As Integer = cell \ 4
        Dim column As Integer = cell Mod 4
        form.StartPosition = FormStartPosition.Manual
        form.Location = New Point(screenArea.Left + (screenArea.Width - size.Width) * column \ 2,
                                  screenArea.Top + (screenArea.Height - size.Height) * row \ 2)
    End Sub

End Class
