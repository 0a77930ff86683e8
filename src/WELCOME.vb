Imports System.Media
Imports System.Security.Permissions
Imports System.Drawing.Imaging
Imports System.Windows.Threading
Imports System.Drawing.Drawing2D
Imports Microsoft.VisualBasic.FileIO
Imports SharpHook.Native

Partial Public Class Welcome

End Class
