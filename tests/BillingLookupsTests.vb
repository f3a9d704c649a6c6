''' <summary>
''' Checks the page's autocomplete lookup requests against seeded data through a signed-in Site.
''' Each test calls Site.Lookup or Site.Page with a request type and name/value pairs, then reduces
''' the HTML body with Site.Items to the listed entries joined with "|". In the expected lists "*"
''' stands where an entry holds the search word, as DR NUMBAT ALPHA checked against DR * ALPHA
''' shows. The tests cover empty results, the Callfrom and type switches, a cap on the doctor count,
''' quoting in the search word, and the order in which procedure rates are picked.
''' </summary>
Public Class BillingLookupsTests
    ''' <summary>
    ''' Each row gives the request type, a query whose {0} takes the search word, the expected
    ''' entries for "numbat", and "NoData" where a search with no match must still produce a list.
    ''' </summary>
    <Theory>
    <InlineData("OP_Doctor", "searchval={0}&type=", "DR * ALPHA|DR * BRAVO|DR * CHARLIE", "")>
    <InlineData("OP_DirectDoctor", "searchval={0}&type=", "DR * ALPHA|DR * BRAVO|DR * CHARLIE", "")>
    <InlineData("OP_crDoctor", "searchval={0}", "DR * ALPHA|DR * BRAVO|DR * CHARLIE", "")>
    <InlineData("OP_RPDoctor", "type=&MhCode=H5&searchval={0}", "DR * ALPHA|DR * BRAVO", "")>
    <InlineData("OP_callDoctor", "MhCode=H5&searchval={0}&id=txtDoc", "DR * ALPHA|DR * BRAVO", "")>
    <InlineData("OP_DoctorList", "MhCode=H5&searchval={0}", "DR * ALPHA|DR * BRAVO", "")>
    <InlineData("OP_Customer", "searchval={0}", "* AGENCY|* STORES|* TRADERS<span class='Blacklisted'>Blacklisted</span>", "")>
    <InlineData("OP_crCustomer", "searchval={0}", "* AGENCY|* STORES|* TRADERS", "")>
    <InlineData("OP_RPCustomer", "MhCode=H5&searchval={0}", "* STORES|* TRADERS", "")>
    <InlineData("OP_RPSalutation", "searchval={0}", "* MR|* MRS", "")>
    <InlineData("OP_RPPattype", "searchval={0}", "* GENERAL|* STAFF", "")>
    <InlineData("OP_RPDiscAuthority", "searchval={0}", "* DIRECTOR|* MANAGER", "")>
    <InlineData("OP_RPDiscCategory", "searchval={0}", "* SENIOR|* STAFF", "")>
    <InlineData("OP_ChartOutlet", "MhCode=H5&searchval={0}", "* LAB|* PHARMACY", "")>
    <InlineData("OP_GetUser", "sWord={0}&MhCode=H5", "* Anna|* Ben", "NoData")>
    <InlineData("GetTaxes", "sWord={0}&Ctrl=txtTax", "* GST|* VAT", "")>
    <InlineData("OP_RPProcedure", "insslno=&sccode=&MhCode=H5&ouCode=&searchval={0}&BillMode=&From=", "* DRESSING|* SCAN|* XRAY", "")>
    Public Sub ListsTheMatchesHighlightedAndItsEmptyForm(ByVal reqType As String, ByVal query As String, ByVal expected As String, ByVal empty As String)
        Dim site As Site = Site.SignedIn()
        Assert.Equal(expected, Site.Items(site.Lookup(reqType, query, "numbat"), "numbat"))
        ' "zzqq" matches no seeded entry, so this call shows each lookup's empty form. Most return
        ' an empty body; OP_GetUser returns a one-item list whose pattern allows extra spaces
        ' before id and requires a space after "No Data Found".
        Dim none As String = site.Lookup(reqType, query, "zzqq")
        If empty = "NoData" Then
            Assert.Matches("^<Ul>\s*<li><a><span +id='spnError' style='color:red'>No Data Found </span></a></li>\s*</Ul>\s*$", none)
        Else
            Assert.Equal("", none)
        End If
    End Sub

    <Fact>
    Public Sub ComplementTypesAreTheUsersOwnElseNoDataFound()
        Dim site As Site = Site.SignedIn()
        ' Complement types depend on the user code: I5US1 has two, while I5US2 has none and gets
        ' the No Data Found item instead of an empty body.
        Assert.Equal("NUMBAT STAFF FREE|NUMBAT VIP FREE", Site.Items(site.Page("RG-GetComplementType", "usCode", "I5US1"), "numbat"))
        Assert.Contains(">No Data Found</span>", site.Page("RG-GetComplementType", "usCode", "I5US2"))
    End Sub

    <Fact>
    Public Sub CallfromLeavesOutDoctorsBlockedForBillingAndTypeDoctorAddsAll()
        Dim site As Site = Site.SignedIn()
        ' Callfrom=OPC drops DR NUMBAT BRAVO, and type=doctor puts an "All" item first that calls
        ' InsertDoctor with code '0', with or without Callfrom.
        Assert.Equal("All|DR * ALPHA|DR * CHARLIE", Site.Items(site.Page("OP_Doctor", "searchval", "numbat", "type", "doctor", "Callfrom", "OPC"), "numbat"))
        Assert.Contains("InsertDoctor('All','0');", site.Page("OP_Doctor", "searchval", "numbat", "type", "doctor"))
        Assert.Equal("All|DR * ALPHA|DR * CHARLIE", Site.Items(site.Page("OP_DirectDoctor", "searchval", "numbat", "type", "doctor", "Callfrom", "OPC"), "numbat"))
        Assert.Equal("DR * ALPHA|DR * CHARLIE", Site.Items(site.Page("OP_crDoctor", "searchval", "numbat", "Callfrom", "OPC"), "numbat"))
        ' OP_RPDoctor filters for OPB, not OPC; type=repeater picks InsertDoctor, with the doctor's tax.
        Assert.Equal("DR * ALPHA|DR * BRAVO", Site.Items(site.Page("OP_RPDoctor", "type", "repeater", "MhCode", "H5", "searchval", "numbat", "Callfrom", "OPC"), "numbat"))
        ' Callfrom=OPB leaves only ALPHA; its six arguments run name, doctor code, tax code, tax
        ' name, then the two amounts.
        Dim opb As String = site.Page("OP_RPDoctor", "type", "repeater", "MhCode", "H5", "searchval", "numbat", "Callfrom", "OPB")
        Assert.Equal("DR * ALPHA", Site.Items(opb, "numbat"))
        Assert.Contains("InsertDoctor('DR NUMBAT ALPHA','I5DO1','I5TX1','NUMBAT GST','18.00','10.00');", opb)
        ' Any type other than repeater, here empty, calls InsertTextDoctor with the same six
        ' arguments.
        Assert.Contains("InsertTextDoctor('DR NUMBAT ALPHA','I5DO1','I5TX1','NUMBAT GST','18.00','10.00');", site.Page("OP_RPDoctor", "type", "", "MhCode", "H5", "searchval", "numbat"))
    End Sub

    <Fact>
    Public Sub CallDoctorEncodesTheNameAndReadsTheWordAsText()
        Dim body As String = Site.SignedIn().Page("OP_callDoctor", "MhCode", "H5", "searchval", "o'neil (a", "id", "txtDoc")
        Assert.Contains("InsertTextDoctor('DR O\u0027NEIL (A", body)
        Assert.Contains("DR <span style='color:red'>o&#39;neil (a</span>&amp;B)</a></li>", body)
    End Sub

    <Fact>
    Public Sub DirectDoctorListsAtMostFifty()
        Dim site As Site = Site.SignedIn()
        ' "i5cap" matches 55 seeded doctors: OP_DirectDoctor stops at 50, while OP_Doctor lists
        ' all 55.
        Assert.Equal(50, Site.Items(site.Page("OP_DirectDoctor", "searchval", "i5cap", "type", ""), "numbat").Split("|"c).Length)
        Assert.Equal(55, Site.Items(site.Page("OP_Doctor", "searchval", "i5cap", "type", ""), "numbat").Split("|"c).Length)
    End Sub

    <Fact>
    Public Sub ProcedureRateIsTheInsurersElseTheSchemesElseTheGeneral()
        Dim site As Site = Site.SignedIn()
        ' Rates fall back per procedure. With no scheme, XRAY is 500 and SCAN 1200. Scheme I5SC1
        ' gives 400 and 1100 and adds DRESSING at 100. Insurer I5IN1 on top sets XRAY to 350 but
        ' leaves SCAN at the scheme's 1100.
        Dim general As String = site.Page("OP_RPProcedure", "insslno", "", "sccode", "", "MhCode", "H5", "ouCode", "", "searchval", "numbat", "BillMode", "", "From", "")
        Assert.Contains("InsertTextProcedure('NUMBAT SCAN','I5PC2','1200.00');", general)
        Assert.Contains("InsertTextProcedure('NUMBAT XRAY','I5PC1','500.00');", general)
        Dim scheme As String = site.Page("OP_RPProcedure", "insslno", "", "sccode", "I5SC1", "MhCode", "H5", "ouCode", "", "searchval", "numbat", "BillMode", "", "From", "")
        Assert.Contains("InsertTextProcedure('NUMBAT SCAN','I5PC2','1100.00');", scheme)
        Assert.Contains("InsertTextProcedure('NUMBAT XRAY','I5PC1','400.00');", scheme)
        Assert.Contains("InsertTextProcedure('NUMBAT DRESSING','I5PC3','100.00');", scheme)
        Dim insurance As String = site.Page("OP_RPProcedure", "insslno", "I5IN1", "sccode", "I5SC1", "MhCode", "H5", "ouCode", "", "searchval", "numbat", "BillMode", "", "From", "")
        Assert.Contains("InsertTextProcedure('NUMBAT XRAY','I5PC1','350.00');", insurance)
        Assert.Contains("InsertTextProcedure('NUMBAT SCAN','I5PC2','1100.00');", insurance)
    End Sub

    <Fact>
    Public Sub ProcedureHonoursOutletFromAndBillMode()
        Dim site As Site = Site.SignedIn()
        ' Outlet I5OU2 drops DRESSING, and BillMode "repeater" switches the call from
        ' InsertTextProcedure to InsertProcedure.
        Dim lab As String = site.Page("OP_RPProcedure", "insslno", "", "sccode", "", "MhCode", "H5", "ouCode", "I5OU2", "searchval", "numbat", "BillMode", "repeater", "From", "")
        Assert.Equal("* SCAN|* XRAY", Site.Items(lab, "numbat"))
        Assert.Contains("InsertProcedure('NUMBAT SCAN','I5PC2','1200.00');", lab)
        ' From=OPB also drops DRESSING, and hospital 01 has its own list, here only ECHO.
        Assert.Equal("* SCAN|* XRAY", Site.Items(site.Page("OP_RPProcedure", "insslno", "", "sccode", "", "MhCode", "H5", "ouCode", "", "searchval", "numbat", "BillMode", "", "From", "OPB"), "numbat"))
        Assert.Equal("* ECHO", Site.Items(site.Page("OP_RPProcedure", "insslno", "", "sccode", "", "MhCode", "01", "ouCode", "", "searchval", "numbat", "BillMode", "", "From", ""), "numbat"))
    End Sub
End Class
