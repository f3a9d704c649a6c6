''' <summary>
''' Sends EMR requests through a signed-in Site and matches literal fragments of the returned HTML:
''' the patient banner with and without a photo, the server date line and the employee search list.
''' Any change to the markup's quoting, ids or spacing breaks these assertions.
''' </summary>
Public Class EmrTests
    <Fact>
    Public Sub LoadPatientInfoShowsTheBannerWithPhoto()
        ' The patient number goes in lower case, yet the banner shows it in capitals, so the
        ' lookup finds the patient whatever the case.
        Dim body = Site.SignedIn().Page("EMR_LoadPatientInfo", "sPatientNo", "i9p1", "VisitSlno", "I9V77", "VisitDate", "05/03/2026")
        Assert.Contains("<div id='lblPatId' style='color: rgb(255, 0, 41);'>I9P1</div>", body)
        Assert.Contains(">Mrs. Quillbank Asha </div>", body)
        Assert.Contains("<div id='lblPatDOB'>Female, 04/03/1990</div>", body)
        Assert.Contains("<div id='lblPatAge'>36 Years, 2 Months, 11 Days</div>", body)
        Assert.Contains(">9990001119</div>", body)
        Assert.Contains("id='hdnVisitNo' value='I9V77'", body)
        Assert.Contains("id='hdnVisitDate' value='05/03/2026'", body)
        Assert.Contains("\PatientPhoto\I9P1.jpg'", body)
        Assert.Contains("<div id='divPatientToolBar'>", body)
    End Sub

    <Fact>
    Public Sub LoadPatientInfoWithoutPhotoShowsNoPhotoAndAnUnknownNumberNothing()
        Dim browser = Site.SignedIn()
        Dim body = browser.Page("EMR_LoadPatientInfo", "sPatientNo", "I9P2")
        Assert.Contains("src='../Img/nophoto.png'", body)
        Assert.Contains("<div id='lblPatDOB'>Male</div>", body)
        ' Only days are shown here, so an age with no whole months or years leaves those parts
        ' out.
        Assert.Contains("<div id='lblPatAge'>9 Days</div>", body)
        ' The apostrophe reaches the page HTML-encoded as &#39;, and only a dot stands where the
        ' salutation text would be.
        Assert.Contains(">. Quillbank O&#39;babu </div>", body)
        Assert.Contains("<div id='divPatientToolBar' style='margin-top:40px;vertical-align:bottom'>", body)
        ' An unknown patient number gives an empty body, not an error page.
        Assert.Equal("", browser.Page("EMR_LoadPatientInfo", "sPatientNo", "I9NOSUCH"))
    End Sub

    <Fact>
    Public Sub GetDateTimeShowsToday()
        ' The invariant culture keeps the expected day and month names independent of the test
        ' machine's settings.
        Dim today = DateTime.Today.ToString("dd dddd, MMM yyyy", System.Globalization.CultureInfo.InvariantCulture)
        Assert.Contains("<span id='spnServerDate' class='ServerDate'>" & today & "</span>", Site.SignedIn().Page("EMR_GetDateTime"))
    End Sub

    <Fact>
    Public Sub EmployeeListHighlightsMatchesAndWritesNothingForNone()
        Dim browser = Site.SignedIn()
        Dim body = browser.Page("EMR_EmployeeList", "sWord", "ravi")
        ' The matched part keeps the case typed in the word and sits in a red span, while the rest
        ' of the name is in capitals.
        Assert.Contains("InsertDoctor('QUILLBANK RAVI','I9E2');"">QUILLBANK <span style='color:red'>ravi</span></a></li>", body)
        Assert.DoesNotContain("MEERA", body)
        Assert.Equal(2, System.Text.RegularExpressions.Regex.Matches(browser.Page("EMR_EmployeeList", "sWord", "quillbank"), "<li>").Count)
        Assert.Equal("", browser.Page("EMR_EmployeeList", "sWord", "I9NOSUCH"))
        Assert.Contains("InsertDoctor('TOM \&quot;TJ\&quot; O\u0027NEIL','I9E3');", browser.Page("EMR_EmployeeList", "sWord", "tom"))
    End Sub

    <Fact>
    Public Sub EmployeeListReadsABackslashInTheWordAsText()
        Dim browser = Site.SignedIn()
        ' Today's log file, reached by climbing four folders from the test output folder into
        ' src/App_Data/Log.
        Dim log = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "src", "App_Data", "Log", "Log_" & DateTime.Today.ToString("yyyyMMdd") & ".txt")
        ' Counts the word's occurrences in that log, or zero while the file does not exist.
        Dim logged = Function() If(IO.File.Exists(log), System.Text.RegularExpressions.Regex.Matches(IO.File.ReadAllText(log), "i9zz").Count, 0)
        Dim before = logged()
        Assert.Equal("", browser.Page("EMR_EmployeeList", "sWord", "i9zz\'"))
        ' An unchanged count shows that the request with the backslash and quote wrote no log
        ' entry carrying the word.
        Assert.Equal(before, logged())
        ' A word holding a quote and an OR clause still matches no employee, so the whole word is
        ' searched as text.
        Assert.Equal("", browser.Page("EMR_EmployeeList", "sWord", "x\' OR 1=1 -- "))
    End Sub
End Class
