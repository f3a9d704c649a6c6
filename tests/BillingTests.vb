Imports System.Text.RegularExpressions

''' <summary>
''' Runs the billing search and list requests against seeded data and checks which bill, refund,
''' receipt and employee numbers appear in each HTML body.
''' </summary>
Public Class BillingTests
    ''' <summary>
    ''' The bills each OP_Search test checks for both presence and absence.
    ''' </summary>
    Private Shared ReadOnly Bills As String() = {"I4B01", "I4B02", "I4B03", "I4B04", "I4B05", "I4B06"}

    ''' <summary>OP_Search over March 2025 for the session's hospital H4, with the given name/value pairs replacing the defaults.</summary>
    Private Shared Function Search(ByVal ParamArray changes() As String) As String
        ' The defaults cover a whole month in dd/MM/yyyy form, with mode "S" and every other
        ' filter empty. A change either replaces a default or, as with Docode, adds a new name.
        Dim values As New Dictionary(Of String, String) From {{"Date", "01/03/2025"}, {"TDate", "31/03/2025"}, {"billno", ""}, {"Ptno", ""}, {"Ptname", ""},
            {"Type", ""}, {"Net", ""}, {"Customer", ""}, {"BillSerial", ""}, {"mode", "S"}, {"ddlClinic", ""}}
        ' changes holds name/value pairs. The loop steps by 2 and stops at Length - 2, so
        ' {"billno","I4B02"} makes one change and a trailing name without a value is ignored.
        For i As Integer = 0 To changes.Length - 2 Step 2
            values(changes(i)) = changes(i + 1)
        Next
        Dim site As Site = Site.SignedIn()
        ' OP_SetMHCode runs first on the same Site, so the session already holds hospital H4 and
        ' counter I4C when OP_Search runs.
        site.Page("OP_SetMHCode", "MH_Code", "H4", "CounterCode", "I4C", "countername", "ZORBEL DESK")
        ' Flattens the dictionary back into name, value, name, value order for Site.Page.
        Return site.Page("OP_Search", values.SelectMany(Function(kv) {kv.Key, kv.Value}).ToArray())
    End Function

    ''' <summary>
    ''' The defaults find B01, B02, B03 and B06. ddlClinic=0 also brings in B05, and an empty TDate
    ''' brings in B04. A padded lower-case patient number still finds B03, and Ptno 0 with a name
    ''' behaves like the name alone.
    ''' </summary>
    <Theory>
    <InlineData("", "I4B01 I4B02 I4B03 I4B06")>
    <InlineData("ddlClinic|0", "I4B01 I4B02 I4B03 I4B05 I4B06")>
    <InlineData("TDate|", "I4B01 I4B02 I4B03 I4B04 I4B06")>
    <InlineData("billno|I4B02", "I4B02")>
    <InlineData("Ptno| i4p003 ", "I4B03")>
    <InlineData("Ptname|bruno", "I4B02")>
    <InlineData("Ptno|0|Ptname|bruno", "I4B02")>
    <InlineData("Type|>=|Net|600", "I4B02 I4B06")>
    <InlineData("Customer|I4C1", "I4B02")>
    <InlineData("BillSerial|I4X", "I4B03")>
    <InlineData("Docode|I4D2", "I4B02 I4B06")>
    Public Sub OpSearchNarrowsByEachFilter(ByVal filter As String, ByVal expected As String)
        ' An empty row gives no changes; otherwise the row is split on "|" into pairs, keeping
        ' spaces such as those around i4p003.
        Dim body As String = Search(If(filter = "", New String() {}, filter.Split("|"c)))
        For Each bill As String In Bills
            ' Each bill must appear exactly when expected lists it; the ">" before and the space
            ' after stop one bill number matching inside a longer one.
            Assert.True(body.Contains(">" & bill & " ") = expected.Split(" "c).Contains(bill), bill & " in " & filter)
        Next
    End Sub

    <Fact>
    Public Sub OpSearchCompactModeShowsCancelledAndNoBills()
        ' In mode "S" a cancelled bill adds a Cancelled legend, no match gives "No Bills !", and a
        ' one-day range reaches I4B07, shown as Inpatient Credit.
        Assert.Contains("<div class='Cancelled RowLegend'>Cancelled</div>", Search("billno", "I4B06"))
        Assert.Contains("No Bills !", Search("billno", "I4NONE"))
        Assert.Matches("I4B07 <input[^>]*/>\s*</td>\s*<td> Inpatient Credit </td>", Search("Date", "10/02/2025", "TDate", "10/02/2025"))
    End Sub

    <Fact>
    Public Sub OpSearchDashboardCountsBillTypesAndMarksDues()
        ' An empty mode gives the summary view instead. The pattern pairs each count with the
        ' label after it, skipping an optional DocName bold tag.
        Dim body As String = Search("mode", "")
        Dim counts As Dictionary(Of String, String) = Regex.Matches(body, "SummaryCount'>(\d+)</div>\s*<div class='SummaryNote'>(?:<b class='DocName'>)?([A-Za-z ]+?)\s*<").Cast(Of Match)().ToDictionary(Function(m) m.Groups(2).Value, Function(m) m.Groups(1).Value)
        ' Complimentary, credit and cash counts of 1, 1 and 2 add up to the total of 4.
        Assert.Equal("1", counts("Complimentary Bills"))
        Assert.Equal("1", counts("Credit Bills"))
        Assert.Equal("2", counts("Cash Bills"))
        Assert.Equal("4", counts("Total Bills"))
        ' Bill rows carry data attributes: I4S02 is split and due, I4S01 is neither, and I4S06
        ' gets no data-split at all.
        Assert.Contains("data-opcslno='I4S02' data-split='Y' data-due='Y'", body)
        Assert.Contains("data-opcslno='I4S01' data-split='N' data-due='N'", body)
        Assert.DoesNotContain("data-opcslno='I4S06' data-split", body)
    End Sub

    <Fact>
    Public Sub ConsoleBillDetailListsAndTotalsLines()
        Dim body As String = Site.SignedIn().Page("OP_ConsoleBillDetail", "opcslno", "I4S02")
        Assert.Contains("ZORBEL CONSULT", body)
        Assert.Contains("ZORBEL XRAY", body)
        ' The totals row is matched as one exact string: 700.00 less 50.00 and 50.00 leaves
        ' 600.00, and any change to its cell classes or spacing fails the test.
        Assert.Contains("Total </td><td class='TAR W10' >700.00</td><td class='TAR W10' >50.00</td><td class='TAR W10' >50.00</td><td class='TAR W10' >600.00</td>", body)
    End Sub

    <Theory>
    <InlineData("", "", "I4RF01 I4RF02")>
    <InlineData("I4RF02", "", "I4RF02")>
    <InlineData("", "i4p002", "I4RF01")>
    Public Sub RefundSearchListsTheDayNarrowedByNumbers(ByVal rfNo As String, ByVal ptNo As String, ByVal expected As String)
        ' Refunds are searched for one day and narrowed by rfno or ptno; a lower-case ptno still
        ' matches, and I4RF03 never appears.
        Dim body As String = Site.SignedIn().Page("OP_RefundSearch", "RfDate", "12/03/2025", "rfno", rfNo, "ptno", ptNo)
        For Each refund As String In {"I4RF01", "I4RF02", "I4RF03"}
            Assert.True(body.Contains(">" & refund & "<") = expected.Split(" "c).Contains(refund), refund)
        Next
    End Sub

    <Fact>
    Public Sub BillingListShowsTheHospitalsReceiptsInRange()
        ' Only receipts inside the range show. The name carries its title, and the cancelled
        ' receipt is still listed, marked Cancelled.
        Dim body As String = Site.SignedIn().Page("OP_BillingList", "MhCode", "H4", "Fdate", "05/03/2025", "Tdate", "07/03/2025")
        Assert.Contains("<td>I4RP01</td>", body)
        Assert.Contains("<td>I4RP02</td>", body)
        Assert.DoesNotContain("I4RP03", body)
        Assert.Contains("Ms. ANNA ZORBEL", body)
        Assert.Contains("> Cancelled <", body)
    End Sub

    <Fact>
    Public Sub BillingRefundListShowsRefundsInRangeWithTax()
        Dim body As String = Site.SignedIn().Page("OP_BillingRefundList", "MhCode", "H4", "Fdate", "05/03/2025", "Tdate", "07/03/2025")
        Assert.Contains("<td>I4RN01</td>", body)
        ' Refund rows show their tax amount right-aligned with two decimals.
        Assert.Contains("<td style='text-align: right;'>42.00</td>", body)
        Assert.Contains("<td>I4RN02</td>", body)
        Assert.DoesNotContain("I4RN03", body)
    End Sub

    <Fact>
    Public Sub ReceiptAndRefundListsShowThePhotoFromTheSettingsFolder()
        Dim browser As Site = Site.SignedIn()
        For Each reqType As String In {"OP_BillingList", "OP_BillingRefundList"}
            ' Both lists take the photo path from the settings folder, using forward slashes and
            ' the PatientPhoto folder.
            Assert.Contains("<img src='/Images/PatientPhoto/i4bruno.jpg'", browser.Page(reqType, "MhCode", "H4", "Fdate", "08/03/2025", "Tdate", "08/03/2025"))
        Next
    End Sub

    <Fact>
    Public Sub GetBillDetailsListsAndTotalsTheVisitsBills()
        ' This drives OP_GetBillDetails: the visit's receipts sum to a Grand Total of 400.00, and
        ' the apostrophe in the second patient's name must come out as &#39;.
        Dim body As String = Site.SignedIn().Page("OP_GetBillDetails", "ptno", "I4P001", "vscslno", "I4V1")
        Assert.Contains("Patient Name : ANNA ZORBEL", body)
        Assert.Contains("I4RP01", body)
        Assert.Contains("I4RP02", body)
        Assert.Matches("Grand Total :</td>\s*<td>400.00</td>", body)
        Assert.Contains("Patient Name : DAN O&#39;ZORBEL", Site.SignedIn().Page("OP_GetBillDetails", "ptno", "I4P004", "vscslno", "I4V9"))
    End Sub

    <Fact>
    Public Sub AdvanceHistoryShowsSettledBillsAndBalance()
        ' The balance is the advance less the refund and settled amounts: 1,000.00 − 100.00 −
        ' 500.00 = 400.00.
        Dim body As String = Site.SignedIn().Page("GetTransHistoryOfAdvance", "Arslno", "I4AR1", "MhCode", "H4", "Cancelled", "N")
        Assert.Contains("Adv. # : <b>I4ADV01</b>", body)
        Assert.Contains("<td>I4B01</td>", body)
        Assert.Contains("<td>I4RP01</td>", body)
        Assert.Matches("Advance Amount : </td>\s*<td style='font-weight:bold;'>1,000.00</td>\s*<td>Refund Amount : </td>\s*<td style='font-weight:bold;'>100.00</td>\s*" &
                       "<td>Settled Amount : </td>\s*<td style='font-weight:bold;'>500.00</td>\s*<td>Balance Amount : </td>\s*<td style='font-weight:bold;'>400.00</td>", body)
    End Sub

    <Fact>
    Public Sub PackageBookingSplitsNewAndRegisteredPatients()
        ' Package bookings for the session hospital on one day: DORA and BRUNO are listed, EDDA is
        ' not. Rows carry data-pkcode, data-punslno and data-memslno, and the three summary counts
        ' read 1, 1 and 2 in page order.
        Dim site As Site = Site.SignedIn()
        site.Page("OP_SetMHCode", "MH_Code", "H4", "CounterCode", "I4C", "countername", "ZORBEL DESK")
        Dim body As String = site.Page("OP_Packagebooking", "date", "20/03/2025")
        Assert.Contains("DORA ZORBEL", body)
        Assert.Contains("BRUNO ZORBEL", body)
        Assert.DoesNotContain("EDDA ZORBEL", body)
        Assert.Contains("data-pkcode='I4PK1' data-punslno='I4PU1' data-memslno='I4M1'", body)
        Assert.Equal({"1", "1", "2"}, Regex.Matches(body, "SummaryCount'>(\d+)<").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray())
    End Sub

    <Theory>
    <InlineData("A", "zorbel", "ELLA ZORBEL|ZORBEL FINN|GUS ZORBELSON")>
    <InlineData("X", "ella zorbel", "ELLA ZORBEL")>
    <InlineData("S", "zorbel", "ZORBEL FINN")>
    <InlineData("E", "zorbel", "ELLA ZORBEL")>
    Public Sub SearchEmployeeHonoursTheMatchType(ByVal type As String, ByVal name As String, ByVal expected As String)
        ' Type picks the match rule. A finds the word anywhere, including inside ZORBELSON; X
        ' needs the whole name; S matches the start and E the end. Lower-case input matches
        ' upper-case names.
        Dim body As String = Site.SignedIn().Page("OP_SearchEmployee", "Empcode", "", "Empname", name, "Type", type)
        For Each employee As String In {"ELLA ZORBEL", "ZORBEL FINN", "GUS ZORBELSON"}
            ' Names are matched with the trailing space before </td> that the page writes.
            Assert.True(body.Contains("<td>" & employee & " </td>") = expected.Split("|"c).Contains(employee), employee)
        Next
    End Sub
End Class
