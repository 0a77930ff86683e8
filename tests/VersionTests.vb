Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Redirect
Imports Xunit

''' <summary>
''' The online version check of src/Version.vb against the redirect stand-in. One class, since the
''' module's fields are shared.
''' </summary>
Public Class VersionTests

    Private Shared Function FREE_PREFIX() As String
        Dim PROBE As New TcpListener(IPAddress.Loopback, 0)
        PROBE.Start()
        Dim PORT As Integer = CType(PROBE.LocalEndpoint, IPEndPoint).Port
        PROBE.Stop()
        Return "http://127.0.0.1:" & PORT & "/"
    End Function

    Private Shared Function SERVICE_FOLDER(ParamArray FILES As String()) As String
        Dim FOLDER As String = Directory.CreateTempSubdirectory("redirect").FullName
        For i As Integer = 0 To FILES.Length - 1 Step 2
            File.WriteAllText(Path.Combine(FOLDER, FILES(i)), FILES(i + 1))
        Next
        Return FOLDER
    End Function

    <Fact>
    Public Async Function ENVIRONMENT_CARE_INFOS_fills_the_urls_and_both_versions() As Task
        Dim PREFIX As String = FREE_PREFIX()
        Dim FOLDER As String = SERVICE_FOLDER("mouse-spotlight-url", "https://page.example/mouse",
                                              "mouse-spotlight-version-1", PREFIX & "version.txt",
                                              "version.txt", "7.8.9.10")
        Using SERVICE As New RedirectServer(PREFIX, FOLDER)
            PUBLIC_REDIRECT_URL = PREFIX & "redirect.php?id="
            ENVIRONMENT_CARE_INFOS()
            Dim WAITED As Stopwatch = Stopwatch.StartNew()
            While PUBLIC_VERSION_ONLINE = "" AndAlso WAITED.Elapsed < TimeSpan.FromSeconds(15)
                Await Task.Delay(100)
            End While
        End Using
        Assert.Equal("7.8.9.10", PUBLIC_VERSION_ONLINE)
        Assert.Equal("https://page.example/mouse", PUBLIC_WEBPAGE_URL)
        Assert.Equal(GetType(VersionTests).Assembly.GetName().Version.ToString(), PUBLIC_VERSION_EXE)
    End Function

    <Fact>
    Public Async Function GET_REDIRECTED_URL_gives_nothing_for_ten_characters_or_fewer() As Task
        Dim PREFIX As String = FREE_PREFIX()
        Using SERVICE As New RedirectServer(PREFIX, SERVICE_FOLDER("short", "0123456789"))
            Assert.Equal("", Await GET_REDIRECTED_URL(PREFIX & "redirect.php?id=short"))
        End Using
    End Function

    <Fact>
    Public Async Function An_unreachable_service_leaves_the_online_version_empty() As Task
        PUBLIC_REDIRECT_URL = FREE_PREFIX() & "redirect.php?id="
        PUBLIC_VERSION_ONLINE = "stale"
        ENVIRONMENT_CARE_INFOS()
        ' Past the check's three-second wait; refused loopback connections fail at once.
        Await Task.Delay(5000)
        Assert.Equal("", PUBLIC_VERSION_ONLINE)
        Assert.NotEqual("", PUBLIC_VERSION_EXE)
    End Function

End Class
