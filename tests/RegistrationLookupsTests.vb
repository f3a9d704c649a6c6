''' <summary>
''' Checks the registration screen's lookups for doctors, sessions, rooms, departments, insurance,
''' schemes, organisations, policies, TPAs and referrals. A theory row gives the request type, a
''' query template with {0} for the search word, the expected items written with * where the word
''' stands and | between items, and whether no match gives an empty body or a single No Data Found
''' list. Separate facts check how the From, dpcode, ctrlId and weekday inputs change the items and
''' the script function they call.
''' </summary>
Public Class RegistrationLookupsTests
    <Theory>
    <InlineData("RG-GetDoctor", "mhCode=H6&searchval={0}&dpcode=&From=", "DR * ADAMS|DR * BAKER", "")>
    <InlineData("DL-GetSession", "searchval={0}&mhCode=H6&docode=I6DO1", "* EVENING|* MORNING", "NoData")>
    <InlineData("RG-GetConRoom", "dodate=05/03/2026&MhCode=H6&opdccode=I6OP1&searchval={0}&docode=I6DO1", "* ROOM ONE|* ROOM TWO", "")>
    <InlineData("OP-GetDepartment", "mhCode=H6&searchval={0}", "* CARDIOLOGY|* NEUROLOGY|* PAEDIATRICS", "")>
    <InlineData("TV_ConsultDepartment", "mhCode=H6&searchval={0}&From=", "* CARDIOLOGY|* PAEDIATRICS", "")>
    <InlineData("GetInsurance", "sWord={0}&mhcode=H6", "* CARE INSURANCE|* MUTUAL INSURANCE", "")>
    <InlineData("GetInsurancetop", "sWord={0}&mhcode=", "* CARE INSURANCE|* MUTUAL INSURANCE|* SHIELD INSURANCE", "")>
    <InlineData("OP_GetInsurance", "tpacode=I6TP1&sWord={0}&mhcode=", "* MUTUAL INSURANCE|* SHIELD INSURANCE", "")>
    <InlineData("OP_GetInsurancetop", "tpacode=I6TP1&sWord={0}&mhcode=H6", "* MUTUAL INSURANCE", "")>
    <InlineData("GetScheme", "sWord={0}", "* GOLD SCHEME|* SILVER SCHEME", "")>
    <InlineData("EMR_GetinOrganisation", "sWord={0}", "* MINING LTD|* RAILWAYS", "")>
    <InlineData("GetPolicyName", "sWord={0}&INSCODE=I6IN1", "* BASIC POLICY|* FAMILY POLICY", "")>
    <InlineData("GetPolicyNametop", "sWord={0}&INSCODE=I6IN1&TPACODE=I6TP1&TPA=Y", "* FAMILY POLICY", "")>
    <InlineData("EMR_GetTPANametop", "sWord={0}", "* HEALTH TPA|* MEDI TPA", "")>
    <InlineData("OP_GetTPAName", "sWord={0}", "* HEALTH TPA|* MEDI TPA", "")>
    <InlineData("OP_refhospital", "sWord={0}", "* CITY CLINIC|* RURAL CLINIC", "NoData")>
    <InlineData("OP_refdoctor", "rhcode=I6RH1&sWord={0}&DefaultDoctor=", "DR * FOX|DR * GRAY", "NoData")>
    Public Sub ListsTheMatchesHighlightedAndItsEmptyForm(ByVal reqType As String, ByVal query As String, ByVal expected As String, ByVal empty As String)
        ' "quoll" is both the word sent and the word Site.Items is given, so it can match the
        ' items against the starred form.
        Assert.Equal(expected, Site.Items(Site.SignedIn().Lookup(reqType, query, "quoll"), "quoll"))
        ' "zzqq" matches no row in any of these lookups.
        Dim none As String = Site.SignedIn().Lookup(reqType, query, "zzqq")
        If empty = "NoData" Then
            ' The empty form is one error item inside Ul tags; the pattern allows any whitespace
            ' between tags and one or more spaces before id.
            Assert.Matches("^<Ul>\s*<li><a><span +id='spnError' style='color:red'>No Data Found</span></a></li>\s*</Ul>\s*$", none)
        Else
            Assert.Equal("", none)
        End If
        ' O'NEIL (A&B): the script gets the name encoded, and the bracket in the word is text.
        Dim quoted As String = Site.SignedIn().Lookup(reqType, query, "o'neil (a")
        Assert.Contains("O\u0027NEIL (A", quoted)
        ' The ampersand after the name is not left raw anywhere in the body.
        Assert.DoesNotContain("NEIL (A&B", quoted)
        ' In the visible text the highlight keeps the typed case with the apostrophe as &#39;, and
        ' the unmatched "&B)" follows as "&amp;B)".
        Assert.Contains("<span style='color:red'>o&#39;neil (a</span>&amp;B)", quoted)
    End Sub

    <Fact>
    Public Sub GetDoctorHonoursDepartmentAndFromPicksTheInsertFunction()
        Dim site As Site = Site.SignedIn()
        ' dpcode narrows the doctors to that department, and From KR makes the items call
        ' InsertDoctor with six arguments.
        Dim byDept As String = site.Page("RG-GetDoctor", "mhCode", "H6", "searchval", "quoll", "dpcode", "I6DP1", "From", "KR")
        Assert.Equal("DR * ADAMS", Site.Items(byDept, "quoll"))
        Assert.Contains("InsertDoctor('DR QUOLL ADAMS','I6DO1','150.00','QUOLL CARDIOLOGY','I6DP1','C');", byDept)
        ' From KR2 makes the same lookup call InsertDoctor2 instead.
        Assert.Contains("InsertDoctor2('DR QUOLL BAKER','I6DO2','200.00','QUOLL PAEDIATRICS','I6DP5','P');", site.Page("RG-GetDoctor", "mhCode", "H6", "searchval", "quoll", "dpcode", "", "From", "KR2"))
    End Sub

    <Fact>
    Public Sub ConsultDepartmentFromPicksTheInsertFunction()
        Dim site As Site = Site.SignedIn()
        ' KR selects InsertDepartment and KR2 selects InsertDepartment2, each with the same three
        ' arguments.
        Assert.Contains("InsertDepartment('QUOLL CARDIOLOGY','I6DP1','C');", site.Page("TV_ConsultDepartment", "mhCode", "H6", "searchval", "quoll", "From", "KR"))
        Assert.Contains("InsertDepartment2('QUOLL CARDIOLOGY','I6DP1','C');", site.Page("TV_ConsultDepartment", "mhCode", "H6", "searchval", "quoll", "From", "KR2"))
    End Sub

    <Fact>
    Public Sub GetDepartmentPassesTheControlId()
        ' The ctrlId value is passed as an extra fourth argument.
        Assert.Contains("InsertDepartment('QUOLL NEUROLOGY','I6DP2','N','txtDept');", Site.SignedIn().Page("OP-GetDepartment", "mhCode", "H6", "searchval", "quoll", "ctrlId", "txtDept"))
    End Sub

    <Fact>
    Public Sub ConsultingRoomsAreTheDoctorsOnThatWeekday()
        Dim site As Site = Site.SignedIn()
        ' Rooms follow the weekday of dodate: the second doctor gets room two on the first day,
        ' while the first doctor has no room on the next day, so that body is empty.
        Assert.Equal("* ROOM TWO", Site.Items(site.Page("RG-GetConRoom", "dodate", "05/03/2026", "MhCode", "H6", "opdccode", "I6OP1", "searchval", "quoll", "docode", "I6DO2"), "quoll"))
        Assert.Equal("", site.Page("RG-GetConRoom", "dodate", "06/03/2026", "MhCode", "H6", "opdccode", "I6OP1", "searchval", "quoll", "docode", "I6DO1"))
    End Sub

    <Fact>
    Public Sub RefDoctorWithManualEntryWritesNothingForNoMatch()
        ' ManualRefDr=Y replaces the No Data Found list with an empty body.
        Assert.Equal("", Site.SignedIn().Page("OP_refdoctor", "rhcode", "I6RH1", "sWord", "zzqq", "DefaultDoctor", "", "ManualRefDr", "Y"))
    End Sub
End Class
