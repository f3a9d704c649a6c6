Imports System.Text.RegularExpressions

Public Class FrontDeskTests
    ''' <summary>A session at hospital H3, counter I3C1.</summary>
    Private Shared Function AtH3() As Site
        ' Signs in as the default user, then sets the hospital and counter; the same Site is
        ' returned so later requests run under that choice.
        Dim s As Site = Site.SignedIn()
        s.Page("OP_SetMHCode", "MH_Code", "H3", "CounterCode", "I3C1", "countername", "Zephyr Counter One")
        Return s
    End Function

    Private Shared Function Count(ByVal body As String, ByVal note As String) As Integer
        ' The note is inserted into the pattern as regex text; if no box matches, the empty
        ' capture makes CInt throw, failing the test.
        Return CInt(Regex.Match(body, "SummaryCount'>(\d+)</div>\s*<div class='SummaryNote'>(<b class='DocName'>)?" & note).Groups(1).Value)
    End Function

    <Theory>
    <InlineData("OP_SetBLCounter")>
    <InlineData("CH_SetBLCounter")>
    Public Sub CounterListsAreTheHospitalsCounters(ByVal reqType As String)
        Dim body As String = Site.SignedIn().Page(reqType, "MHCODE", "H3")
        ' The list opens with a placeholder option of value 0 ahead of the hospital's counters.
        Assert.StartsWith("<Option value=0>----Select------</Option>", body)
        Assert.Contains("<Option value=I3C1>Zephyr Counter One</Option>", body)
        Assert.Contains("<Option value=I3C2>Zephyr Counter Two</Option>", body)
    End Sub

    <Fact>
    Public Sub SetBLOPDShowsTheCountersOpdAndBillSeries()
        ' The counter code alone yields its OPD's name plus hidden fields for the OPD code and the
        ' bill series.
        Dim body As String = Site.SignedIn().Page("OP_SetBLOPD", "countercode", "I3C1")
        Assert.Contains(">Zephyr OPD</span>", body)
        Assert.Contains("id='OPDcode' type='hidden'  value=I3OPD", body)
        Assert.Contains("id='Blcode' type='hidden'  value=I3BL", body)
    End Sub

    <Fact>
    Public Sub OpScreenSplitsWaitingAndConsultedWithTokensAndCounts()
        Dim body As String = AtH3().Page("GetOPList", "docode", "I3D1", "Screen", "Op")
        ' Text before the consulted heading is the waiting list, and text after it is the
        ' consulted list.
        Dim parts() As String = body.Split({"Consulted Outpatients<img"}, StringSplitOptions.None)
        Dim waiting As String = parts(0), consulted As String = parts(1)
        ' Token mode (the settings row): a Token column, no Appointment Time, rows in token order.
        Assert.Contains("<th style='text-align:center;'>Token</th>", waiting)
        ' The whole body is checked, so neither list shows an appointment-time column in token
        ' mode.
        Assert.DoesNotContain("Appointment Time", body)
        ' The lower token comes first even though the name sorts later.
        Assert.True(waiting.IndexOf("Zephyr Beta") < waiting.IndexOf("Zephyr Alpha"))
        Assert.Contains("Zephyr Delta", waiting)
        ' A reopened visit stays in the waiting list, marked (R).
        Assert.Contains("class='VisitReopen'>(R)</div>", waiting)
        Assert.DoesNotContain("Zephyr Gamma", waiting)
        Assert.Contains("Zephyr Gamma", consulted)
        Assert.Contains("Zephyr Epsilon", consulted)
        Assert.DoesNotContain("Zephyr Alpha", consulted)
        ' V (I3V7) shows as Consulted, and is counted so.
        Assert.Equal(2, Count(body, "Pending Outpatients"))
        Assert.Equal(4, Count(body, "Consulted Outpatients"))
        Assert.Equal(1, Count(body, "Being Seen"))
        Assert.Equal(2, Count(body, "Completed Outpatients"))
        Assert.Equal(1, Count(body, "New Patients"))
        ' The total of 7 is asserted separately from the other boxes.
        Assert.Equal(7, Count(body, "Total Outpatients"))
    End Sub

    <Fact>
    Public Sub AppScreenListsUncancelledBookingsWithTheUsersRights()
        ' The appointment screen heads its token column "Token No", not "Token".
        Dim body As String = AtH3().Page("GetOPList", "docode", "I3D1", "Screen", "App")
        Assert.Contains("<th style='text-align:center;'>Token No</th>", body)
        Assert.Contains("ZEPHYR NEWCOMER", body)
        ' The cancelled booking is left out of the list but still counted in its own box below.
        Assert.DoesNotContain("ZEPHYR CANCELLED", body)
        ' Not yet arrived today: Mark Arrival, as a registration for the new patient.
        Assert.Contains("data-apbkslno='3002' data-ptno='' data-type='R'", body)
        ' A registered patient's booking carries the patient number and type V, and its confirm
        ' icon is tied to the booking serial.
        Assert.Contains("data-apbkslno='3001' data-ptno='I3P1' data-type='V'", body)
        Assert.Contains("data-infdisslno='3001'><img src='../Img/ConfirmGreen.png'", body)
        ' Arrived: the user lacks ALLOW_CANCEL_VISIT, so no Cancel button.
        Assert.DoesNotContain("btnCancel", body)
        Assert.Contains("Manage Appointments", body)
        ' The total of 4 is one more than the day's 3, matching the single cancelled booking.
        Assert.Equal(3, Count(body, "Appointments for the day"))
        Assert.Equal(1, Count(body, "Cancelled Appointments"))
        Assert.Equal(4, Count(body, "Visited Patients"))
        Assert.Equal(1, Count(body, "New Patients"))
        Assert.Equal(4, Count(body, "Total Appointments"))
    End Sub

    <Fact>
    Public Sub AppScreenOffersCancelForAPastBookingOfARegisteredPatient()
        ' Signs in as a user who may cancel visits and sets the hospital and counter here, since
        ' AtH3 signs in the default user.
        Dim s As Site = Site.SignedIn("I3CANCEL")
        s.Page("OP_SetMHCode", "MH_Code", "H3", "CounterCode", "I3C1", "countername", "Zephyr Counter One")
        ' Passing an earlier Date lists a past booking, and its Cancel Visit button carries that
        ' booking's serial.
        Assert.Contains("id='btnCancel'  value='Cancel Visit' data-apbkslno='3005'", s.Page("GetOPList", "docode", "I3D1", "Screen", "App", "Date", "31/01/2026"))
    End Sub

    <Fact>
    Public Sub CrScreenShowsFreeAndEngagedRoomsOfTheOpd()
        Dim s As Site = AtH3()
        ' The CR request takes no doctor code; the rooms come from the OPD that this call selects
        ' through the counter.
        s.Page("OP_SetBLOPD", "countercode", "I3C1")
        Dim body As String = s.Page("GetOPList", "Screen", "CR")
        Assert.Matches("class='Free'>\s*<div class='RNCSS'>ZR1</div>", body)
        ' An engaged room names its doctor, and the patient in it follows with the salutation text
        ' as stored.
        Assert.Matches("class='Engaged'>\s*<div class='RNCSS'>ZR2</div>\s*<span class='SpDr'>Dr. ZEPHYR HEALER</span>", body)
        Assert.Contains(">Mister.ZEPHYR BETA</span>", body)
        ' The hidden field holds the visit in the engaged room.
        Assert.Contains("id='vschidden' type='hidden' runat='server' value='I3V2'", body)
        Assert.Equal(1, Count(body, "Engaged Rooms"))
        Assert.Equal(1, Count(body, "Free Rooms"))
        ' One engaged and one free room make the total of 2.
        Assert.Equal(2, Count(body, "Total"))
    End Sub

    <Theory>
    <InlineData("Dashboard")>
    <InlineData("Zephyr")>
    Public Sub OtherScreensAreEmpty(ByVal screen As String)
        ' Any screen name other than Op, App or CR writes an empty body.
        Assert.Equal("", AtH3().Page("GetOPList", "docode", "I3D1", "Screen", screen))
    End Sub

    <Fact>
    Public Sub VisitListShowsArrivedAndConsultedWithAddress()
        ' The date goes as dd/MM/yyyy; the split puts arrived patients before the consulted div
        ' and consulted ones after it.
        Dim body As String = Site.SignedIn().Page("OP_VisitList", "DATE", Date.Today.ToString("dd/MM/yyyy"))
        Dim parts() As String = body.Split({"<div id='consultedDiv'"}, StringSplitOptions.None)
        Assert.Contains("Mr. ZEPHYR ALPHA</td>", parts(0))
        ' The address parts are joined by a comma with no space.
        Assert.Contains("1 Zephyr Lane,Windham</td>", parts(0))
        ' The title attribute carries the name with its apostrophe HTML-encoded.
        Assert.Contains("title='Mr. ZEPHYR O&#39;ZETA'>", parts(0))
        Assert.DoesNotContain("ZEPHYR GAMMA", parts(0))
        Assert.Contains("3 Zephyr Lane,Eastby</td>", parts(1))
        ' This patient appears in neither part of today's list.
        Assert.DoesNotContain("ZEPHYR BETA", body)
    End Sub

    <Theory>
    <InlineData("3001", "Patient ID: I3P1", "Zephyr note: bring old reports &amp; BP &lt; 140")>
    <InlineData("3002", "Patient ID: New Patient", "<span ></span>")>
    Public Sub AppointmentNotesShowTheBookingsRemarks(ByVal slno As String, ByVal patient As String, ByVal notes As String)
        ' The booking serial goes in as PtNo; remarks come back HTML-encoded, and a booking with
        ' no patient number reads "New Patient" with an empty notes span.
        Dim body As String = Site.SignedIn().Page("GetPatient-Appoint-Notes", "PtNo", slno)
        Assert.Contains(patient, body)
        Assert.Contains(notes, body)
    End Sub
End Class

' Changes the one settings row, so it runs alone, after the tests that read it.
<CollectionDefinition("HospitalSettings", DisableParallelization:=True)>
Public Class HospitalSettingsCollection
End Class

<Collection("HospitalSettings")>
Public Class AppointmentModeTests
    <Fact>
    Public Sub TimeSlotModeShowsAppointmentTimeInPlaceOfToken()
        ' Switches the settings row to slot mode; Finally puts back 'T', the token mode the
        ' GetOPList tests assert, even when an assertion fails.
        Site.Sql("UPDATE HOSPITALSETTINGS SET HSC_APPOINTMENTMODE = 'S'")
        Try
            Dim s As Site = Site.SignedIn()
            s.Page("OP_SetMHCode", "MH_Code", "H3", "CounterCode", "I3C1", "countername", "Zephyr Counter One")
            Dim body As String = s.Page("GetOPList", "docode", "I3D1", "Screen", "Op")
            Assert.Contains("<th>Appointment Time</th>", body)
            Assert.DoesNotContain("<th style='text-align:center;'>Token</th>", body)
            Assert.Contains("Zephyr Alpha", body)
        Finally
            Site.Sql("UPDATE HOSPITALSETTINGS SET HSC_APPOINTMENTMODE = 'T'")
        End Try
    End Sub
End Class
