' Stand-in for the redirect service that mouse-spotlight asks for its web page's URL and its version
' file's URL. Every answer is read from a folder: the file named by the id, or by the path.
Imports System.IO
Imports System.Net
Imports System.Text

Public Class RedirectServer
    Implements IDisposable

    Private ReadOnly LISTENER As New HttpListener()
    Private ReadOnly FOLDER As String

    ''' <summary>
    ''' Listens on PREFIX, for example "http://127.0.0.1:8080/", and answers from FOLDER.
    ''' </summary>
    Public Sub New(PREFIX As String, FOLDER As String)
        Me.FOLDER = FOLDER
        LISTENER.Prefixes.Add(PREFIX)
        LISTENER.Start()
        Task.Run(AddressOf SERVE)
    End Sub

    Private Async Function SERVE() As Task
        While LISTENER.IsListening
            Dim CONTEXT As HttpListenerContext
            Try
                CONTEXT = Await LISTENER.GetContextAsync()
            Catch ex As Exception When Not LISTENER.IsListening
                Return
            End Try
            ANSWER(CONTEXT)
        End While
    End Function

    ''' <summary>
    ''' GET redirect.php?id=ID gives the text of the file ID, GET NAME the text of the file NAME;
    ''' anything else, or a file the folder lacks, gives 404.
    ''' </summary>
    Private Sub ANSWER(CONTEXT As HttpListenerContext)
        Dim REQUEST As HttpListenerRequest = CONTEXT.Request
        Dim NAME As String = REQUEST.Url.AbsolutePath.TrimStart("/"c)
        If NAME = "redirect.php" Then
            NAME = REQUEST.QueryString("id")
        End If
        ' Only the name's last part counts, so nothing outside the folder is served.
        Dim FILE_PATH As String = If(NAME = "", "", Path.Combine(FOLDER, Path.GetFileName(NAME)))
        Using RESPONSE As HttpListenerResponse = CONTEXT.Response
            If REQUEST.HttpMethod = "GET" AndAlso File.Exists(FILE_PATH) Then
                Dim BODY As Byte() = Encoding.UTF8.GetBytes(File.ReadAllText(FILE_PATH))
                RESPONSE.ContentType = "text/plain; charset=utf-8"
                RESPONSE.OutputStream.Write(BODY, 0, BODY.Length)
            Else
                RESPONSE.StatusCode = 404
            End If
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LISTENER.Close()
    End Sub

End Class

Module Program

    ''' <summary>
    ''' Redirect PREFIX FOLDER: serves until the process is stopped.
    ''' </summary>
    Sub Main(ARGS As String())
        If ARGS.Length <> 2 Then
            Console.Error.WriteLine("usage: Redirect PREFIX FOLDER, for example http://127.0.0.1:8080/ sample")
            Environment.Exit(2)
        End If
        Using SERVER As New RedirectServer(ARGS(0), ARGS(1))
            Console.WriteLine("Redirect stand-in listening on " & ARGS(0) & ", answering from " & Path.GetFullPath(ARGS(1)))
            Threading.Thread.Sleep(Threading.Timeout.Infinite)
        End Using
    End Sub

End Module
