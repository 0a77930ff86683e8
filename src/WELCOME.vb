Imports System.Media
Imports System.Security.Permissions
Imports System.Drawing.Imaging
Imports System.Windows.Threading
Imports System.Drawing.Drawing2D
Imports Microsoft.VisualBasic.FileIO
Imports SharpHook.Native

Partial Public Class Welcome
    ''' <summary>
    ''' Clicking the close button closes this window; the sender and event arguments are not used.
    ''' </summary>
    Private Sub CMD_CLOSE_Click(sender As Object, e As RoutedEventArgs) Handles CMD_CLOSE.Click
        ' Close raises the window's Closing event, where a handler can still cancel it.
        Close()
    End Sub
End Class
