''' <summary>
''' Calls the running page over HTTP as a browser does: one cookie jar a Site, so a sign-in holds for
''' its later calls. The site is the one the test command starts (SITE_URL, default port 8081).
''' </summary>
Public Class Site
    Public Shared ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8081")
    Private ReadOnly client As New System.Net.Http.HttpClient(New System.Net.Http.HttpClientHandler With {.CookieContainer = New System.Net.CookieContainer()})

    ''' <summary>A new browser session, signed in as the given user.</summary>
    Public Shared Function SignedIn(Optional ByVal userCode As String = "ADMIN") As Site
        Dim s As New Site
        Assert.Equal("Signed in.", s.Fetch("/SignIn.aspx?UserCode=" & userCode))
        Return s
    End Function

    ''' <summary>Calls the page with ReqType and the other name/value pairs as the query string.</summary>
    Public Function Page(ByVal reqType As String, ByVal ParamArray nameValues() As String) As String
        Dim query As String = "?ReqType=" & Uri.EscapeDataString(reqType)
        For i As Integer = 0 To nameValues.Length - 2 Step 2
            query &= "&" & nameValues(i) & "=" & Uri.EscapeDataString(nameValues(i + 1))
        Next
        Return Fetch("/OP/OPAjaxRequest.aspx" & query)
    End Function

    ''' <summary>Calls the page with ReqType and a query of name=value pairs, the search word in place of {0}.</summary>
    Public Function Lookup(ByVal reqType As String, ByVal query As String, ByVal word As String) As String
        Dim pairs As New List(Of String)
        For Each pair As String In String.Format(query, word).Split("&"c)
            pairs.AddRange(pair.Split(New Char() {"="c}, 2))
        Next
        Return Page(reqType, pairs.ToArray())
    End Function

    ''' <summary>The visible text of each list item, in order, joined by |, the highlighted word shown as *.</summary>
    Public Shared Function Items(ByVal body As String, ByVal word As String) As String
        Dim found As New List(Of String)
        For Each m As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(body, "<li><a href=[^>]*>(.*?)</a></li>")
            found.Add(m.Groups(1).Value.Replace("<span style='color:red'>" & word & "</span>", "*"))
        Next
        Return String.Join("|", found)
    End Function

    ''' <summary>Runs one SQL statement on the test database, whose port the test command exports as DB_PORT.</summary>
    Public Shared Sub Sql(ByVal statement As String)
        Dim info As New System.Diagnostics.ProcessStartInfo("mariadb", "--protocol=tcp -h 127.0.0.1 -u root cas -P " & Environment.GetEnvironmentVariable("DB_PORT") & " -e """ & statement & """") With {.UseShellExecute = False}
        Using p As System.Diagnostics.Process = System.Diagnostics.Process.Start(info)
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
        End Using
    End Sub

    Public Function Fetch(ByVal path As String) As String
        Return client.GetStringAsync(BaseUrl & path).Result
    End Function
End Class
