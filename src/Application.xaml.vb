''' <summary>
''' The main window is opened by StartupUri in Application.xaml, not here.
''' </summary>
Public Class Application
End Class
