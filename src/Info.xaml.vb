Imports System.Windows
Imports System.Windows.Controls

'''<summary>
''' Interaction logic for Info.xaml
'''</summary>
Partial Public Class Info
    Private Sub Info_Activated(sender As Object, e As EventArgs) Handles Me.Activated

        ' version
        VERSION_INFO.Content = "V. " + PUBLIC_VERSION_EXE
        ' Reset on every activation, so a notice shown earlier stays hidden once the versions
        ' match.
        VERSION_NEW.Visibility = Visibility.Hidden

        ' Online version to exe version
        If PUBLIC_VERSION_ONLINE <> "" Then
            ' Any difference in the strings shows the notice; which version is newer is not
            ' compared.
            If PUBLIC_VERSION_EXE <> PUBLIC_VERSION_ONLINE Then
                VERSION_NEW.Content = "NEW VERSION " + PUBLIC_VERSION_ONLINE + " ONLINE"
                VERSION_NEW.Visibility = Visibility.Visible
            End If
        End If

    End Sub

    Private Sub APP_LOGO_TEXT_Click(sender As Object, e As RoutedEventArgs) Handles APP_LOGO.Click, VERSION_NEW.Click, COPYRIGHT_LINE.Click
        OPEN_WEBPAGE()
    End Sub

    Public Sub OPEN_WEBPAGE()
        If PUBLIC_WEBPAGE_URL <> "" Then
            Process.Start("explorer.exe", PUBLIC_WEBPAGE_URL)
        Else
            Process.Start("explorer.exe", PUBLIC_WEBPAGE_FALLBACK)
        End If
    End Sub

    Private Sub CMD_CLOSE_Click(sender As Object, e As RoutedEventArgs) Handles CMD_CLOSE.Click
        Close()
    End Sub

    Private Sub CMD_CLOSE_MouseMove(sender As Object, e As Input.MouseEventArgs) Handles CMD_CLOSE.MouseMove
        CMD_CLOSE.Opacity = 1
    End Sub

    ''' <summary>
    ''' Dims the close button again after MouseMove raised it.
    ''' </summary>
    Private Sub CMD_MouseLeave(sender As Object, e As Input.MouseEventArgs) Handles CMD_CLOSE.MouseLeave
        CMD_CLOSE.Opacity = 0.5
    End Sub


    Public Sub Info_MouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles Me.MouseDown
        ' DragMove throws unless the left button is pressed, so other buttons are ignored.
        If e.ChangedButton = Input.MouseButton.Left Then
            Me.DragMove()
        End If
    End Sub


End Class
