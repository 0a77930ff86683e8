' Closes the Welcome window five seconds after activation; the awaited delay keeps the window
' responsive while it waits.
Imports System.Windows
Imports System.Windows.Controls

Public Class Welcome

    '' delay closing
    Private Async Sub Welcome_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Await SOME_WAITING()
        Me.Close()
    End Sub


    '' wait before closing
    Public Async Function SOME_WAITING() As Task

        Await Task.Delay(5000)

    End Function

End Class
