''' <summary>The registration screen's autocomplete lookups (issue 7), on the KESTREL rows of tests/RegionLookups.sql.</summary>
Public Class RegionLookupsTests
    Private Shared Function Items(ByVal body As String) As Integer
        ' Counts list items by the literal "<li>" tag, so an item written with other casing or
        ' attributes is not counted.
        Return System.Text.RegularExpressions.Regex.Matches(body, "<li>").Count
    End Function

    ''' <summary>
    ''' Each row gives the request type, word, control id, expected item count and one fragment of
    ''' the output. The highlight covers just the typed word in its typed case, so "kestrel c"
    ''' leaves "ITY" outside the span; city rows also pass the region, pin, taluk, district and
    ''' state codes and names to the script.
    ''' </summary>
    <Theory>
    <InlineData("GetTaluk", "kestrel", "", 2, "<span style='color:red'>kestrel</span> UPPER TALUK")>
    <InlineData("GetPrTaluk", "kestrel", "", 2, "<span style='color:red'>kestrel</span> LOWER TALUK")>
    <InlineData("GetDistrict", "kestrel", "", 2, "'I7N1','KESTREL LANDER');""><span style='color:red'>kestrel</span> HILL DISTRICT")>
    <InlineData("OP_GetPrDistrict", "kestrel", "", 2, "<span style='color:red'>kestrel</span> VALE DISTRICT")>
    <InlineData("GetTVDistrict", "kestrel", "txtDistrict", 2, "'txtDistrict');""><span style='color:red'>kestrel</span> HILL DISTRICT")>
    <InlineData("OP_GetPrCity", "kestrel c", "", 1, "'I7R2','KESTREL CITY','779002','I7T2','KESTREL LOWER TALUK','I7D2','KESTREL VALE DISTRICT','I7S2','KESTREL SOUTH STATE');""><span style='color:red'>kestrel c</span>ITY")>
    <InlineData("Reg_GetRegionDetails", "kestrel t", "txtRegion", 1, "<span style='color:red'>kestrel t</span>OWN")>
    <InlineData("GetTVRegionDetails", "kestrel c", "txtCity", 1, "<span style='color:red'>kestrel c</span>ITY")>
    <InlineData("OP_GetPrState", "kestrel", "", 2, "InsertPrState('KESTREL NORTH STATE','I7S1');""><span style='color:red'>kestrel</span> NORTH STATE")>
    <InlineData("OP_NationalityList", "kestrel", "", 2, "InsertFNationality('I7N2','KESTREL ISLANDER');""><span style='color:red'>kestrel</span> ISLANDER")>
    <InlineData("GetMlctype", "kestrel", "", 2, "<span style='color:red'>kestrel</span> ROAD ACCIDENT")>
    <InlineData("GetRelations", "kestrel", "txtRelation", 3, "<span style='color:red'>kestrel</span> DAUGHTER OF")>
    <InlineData("GetOccupation", "kestrel", "txtOccupation", 2, "<span style='color:red'>kestrel</span> FARMER")>
    <InlineData("GetBloodGroup", "kestrel", "txtBlood", 2, "InsertBloodGroup('KESTREL O-','I7B2','N','txtBlood');""><span style='color:red'>kestrel</span> O-")>
    <InlineData("GetAgent", "kestrel", "", 2, "<span style='color:red'>kestrel</span> TRAVELS")>
    Public Sub LookupListsTheMatchingRowsHighlighted(ByVal reqType As String, ByVal word As String, ByVal ctrl As String, ByVal count As Integer, ByVal shown As String)
        ' Ctrl goes with every request, even when empty; the rows that expect it see it echoed as
        ' the script's last argument.
        Dim body As String = Site.SignedIn().Page(reqType, "sWord", word, "Ctrl", ctrl)
        Assert.Equal(count, Items(body))
        Assert.Contains(shown, body)
    End Sub

    <Theory>
    <InlineData("GetTaluk", "")>
    <InlineData("GetPrTaluk", "No Data Found")>
    <InlineData("GetDistrict", "")>
    <InlineData("OP_GetPrDistrict", "")>
    <InlineData("GetTVDistrict", "")>
    <InlineData("OP_GetPrCity", "")>
    <InlineData("Reg_GetRegionDetails", "")>
    <InlineData("GetTVRegionDetails", "")>
    <InlineData("OP_GetPrState", "")>
    <InlineData("OP_NationalityList", "")>
    <InlineData("GetMlctype", "")>
    <InlineData("GetRelations", "No Data Found")>
    <InlineData("GetOccupation", "")>
    <InlineData("GetBloodGroup", "")>
    <InlineData("GetAgent", "")>
    Public Sub LookupWithNoMatchWritesItsEmptyForm(ByVal reqType As String, ByVal shown As String)
        ' The word matches no fixture row; most lookups then write nothing, while two write a
        ' single error item.
        Dim body As String = Site.SignedIn().Page(reqType, "sWord", "kestrelzq", "Ctrl", "txtRegion")
        If shown = "" Then
            Assert.Equal("", body)
        Else
            ' The error item carries no onclick, so it cannot be picked.
            Assert.DoesNotContain("onclick", body)
            Assert.Contains("<li><a><span id='spnError' style='color:red'>" & shown & "</span></a>", body)
        End If
    End Sub

    <Theory>
    <InlineData("GetDistrict")>
    <InlineData("OP_GetPrDistrict")>
    <InlineData("OP_GetPrCity")>
    <InlineData("Reg_GetRegionDetails")>
    <InlineData("OP_GetPrState")>
    <InlineData("OP_NationalityList")>
    <InlineData("GetMlctype")>
    <InlineData("GetRelations")>
    Public Sub LookupPassesNamesWithAnApostropheToTheScriptEncoded(ByVal reqType As String)
        Dim body As String = Site.SignedIn().Page(reqType, "sWord", "o'neil", "Ctrl", "txtRegion")
        Assert.Contains("O\u0027NEIL", body)
        Assert.DoesNotContain("O'NEIL", body)
    End Sub

    <Fact>
    Public Sub RegionSearchMatchesNamesForTxtRegionAndPinCodesForTxtPin()
        Dim site As Site = Site.SignedIn()
        ' With txtPin the word searches pin codes; the same digits with txtRegion find no names
        ' and give an empty body.
        Dim pins As String = site.Page("Reg_GetRegionDetails", "sWord", "7790", "Ctrl", "txtPin")
        Assert.Equal(2, Items(pins))
        ' The highlight covers the leading digits, and the script call ends with the state's code,
        ' name and 'P'.
        Assert.Contains("'I7S1','KESTREL NORTH STATE','P');""><span style='color:red'>7790</span>01</a>", pins)
        Assert.Contains("<span style='color:red'>7790</span>02</a>", pins)
        Assert.Equal("", site.Page("Reg_GetRegionDetails", "sWord", "7790", "Ctrl", "txtRegion"))
    End Sub

    <Fact>
    Public Sub RegionSearchListsFiftyRowsWhereItsCallerLimitsAndAllWhereNot()
        Dim site As Site = Site.SignedIn()
        ' The fixture holds 51 matching hamlets: this request stops at 50, while the next one
        ' lists all 51.
        Assert.Equal(50, Items(site.Page("Reg_GetRegionDetails", "sWord", "kestrel hamlet", "Ctrl", "txtRegion")))
        Assert.Equal(51, Items(site.Page("GetTVRegionDetails", "sWord", "kestrel hamlet", "Ctrl", "txtRegion")))
    End Sub

    <Fact>
    Public Sub RelationsFitTheSalutationsSex()
        ' SaCode keeps the relations that fit the salutation's sex, so 2 of the 3 unfiltered
        ' matches remain and DAUGHTER OF drops out.
        Dim body As String = Site.SignedIn().Page("GetRelations", "sWord", "kestrel", "SaCode", "I7MR", "Ctrl", "txtRelation")
        Assert.Equal(2, Items(body))
        Assert.Contains("<span style='color:red'>kestrel</span> SON OF", body)
        Assert.Contains("<span style='color:red'>kestrel</span> CARE OF", body)
        Assert.DoesNotContain("DAUGHTER", body)
    End Sub
End Class
