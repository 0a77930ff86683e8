' Gathers version information. ENVIRONMENT_CARE_INFOS clears both version strings, starts
' resolving the webpage and version URLs through the redirect service, and records the running
' assembly's version. It then waits three seconds and downloads the remote version text from the
' resolved URL. Results pass only through the public module fields. Because the entry point is an
' Async Sub, callers cannot await it and must read the fields later. Exceptions are swallowed,
' which leaves the fields empty.
Imports System.Net
Imports System.Net.Http
Imports System.Net.Cache

Imports System.Reflection

Imports System

Module Version

    '''''''''''''''
    ' PUBLIC VARS
    ''''''''''''''
    Public PUBLIC_VERSION_ONLINE As String
    Public PUBLIC_VERSION_EXE As String
    '''''''''''''''''

    Public PUBLIC_REDIRECT_URL As String = "https://www.redirect-host.example/redirect.php?id="
    Public PUBLIC_WEBPAGE_FALLBACK As String = "https://www.app-home.example"

    Public PUBLIC_WEBPAGE_URL As String
    Public PUBLIC_VERSION_ONLINE_URL As String

    '''' GET FILE stream
    Public Function GET_FILE_STREAM(INPUT_FILE As String) As String
        ' The no-cache policy forces a fresh download, so a changed remote version is seen at
        ' once; the call blocks until the whole body arrives.
        Using DOWNLOADER As New WebClient With {.CachePolicy = New Cache.RequestCachePolicy(Cache.RequestCacheLevel.NoCacheNoStore)}
            Return DOWNLOADER.DownloadString(INPUT_FILE)
        End Using
    End Function

    '''' get all infos
    Public Async Sub ENVIRONMENT_CARE_INFOS()

        Try

            PUBLIC_VERSION_ONLINE = ""
            PUBLIC_VERSION_EXE = ""

            ' Returns at its first Await; the URLs are awaited after the three-second delay below.
            Dim REDIRECTS As Task = GET_REDIRECTED_URLS()

            ' set exe localy
            PUBLIC_VERSION_EXE = Assembly.GetExecutingAssembly.GetName.Version.ToString

            ' wait a little
            Await Task.Delay(3000)
            ' Ensures PUBLIC_VERSION_ONLINE_URL has been assigned before it is used below.
            Await REDIRECTS

            'GET REMOTE VERSION
            PUBLIC_VERSION_ONLINE = GET_FILE_STREAM(PUBLIC_VERSION_ONLINE_URL)

        Catch ex As Exception
        End Try

    End Sub

    '' get more urls
    Private Async Function GET_REDIRECTED_URLS() As Task

        Try

            PUBLIC_WEBPAGE_URL = Await GET_REDIRECTED_URL(PUBLIC_REDIRECT_URL & "mouse-spotlight-url")
            ' Runs only after the first lookup completes; if that one throws, this field keeps its
            ' earlier value.
            PUBLIC_VERSION_ONLINE_URL = Await GET_REDIRECTED_URL(PUBLIC_REDIRECT_URL & "mouse-spotlight-version-1")

        Catch ex As Exception
        End Try

    End Function

    ' get redirection URL
    Public Async Function GET_REDIRECTED_URL(URL As String) As Task(Of String)

        Dim VALUE As String
        Dim FALLBACK_VALUE As String = ""

        Using MAIN_CLIENT = New HttpClient()

            Using RESPONSE As HttpResponseMessage = Await MAIN_CLIENT.GetAsync(URL)

                Using CONTENT_DATA As HttpContent = RESPONSE.Content

                    VALUE = Await CONTENT_DATA.ReadAsStringAsync()

                    ' A body of 10 characters or fewer is rejected; for example, a 5-character
                    ' reply yields the empty fallback.
                    If (VALUE IsNot Nothing And VALUE.Length > 10) Then
                        Return VALUE
                    Else
                        Return FALLBACK_VALUE
                    End If

                End Using

            End Using

        End Using

    End Function

End Module
