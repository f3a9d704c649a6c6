''' <summary>
''' The feedback screens on tests/Feedback.sql: I8P1 in-patient (not discharged), I8P2 discharge requested
''' and discharged on 10/01/2025 with feedbacks I8F1 pending, I8F2 verified, I8F3 unverified, I8F4 cancelled,
''' I8F5 closed; I8F6 pending on I8P1's stay; I8P3 out-patient visiting today and on 10/01/2025 (I8F7).
''' </summary>
Public Class FeedbackTests
    ''' <summary>
    ''' Sent as FromDate by the requests here; it is the day the fixture gives for the discharge and
    ''' for the out-patient's earlier visit.
    ''' </summary>
    Private Const Day As String = "10/01/2025"

    ''' <summary>The summary boxes as note text to count.</summary>
    Private Shared Function Summary(ByVal body As String) As Dictionary(Of String, Integer)
        ' Maps each summary box's note text to the number shown above it.
        Dim boxes As New Dictionary(Of String, Integer)
        ' Captures the digits in the element whose attribute ends in SummaryCount', then the note
        ' text of the following SummaryNote div, up to the next tag, skipping an optional bold
        ' DocName wrapper.
        For Each m As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(body, "SummaryCount'[^>]*>(\d+)</div>\s*<div class='SummaryNote'>(?:<b class='DocName'>)?([^<]+)")
            ' Keyed by the trimmed note, so a note that appears twice keeps the later count; a box
            ' missing from the page makes the later dictionary lookup throw, failing the test.
            boxes(m.Groups(2).Value.Trim()) = CInt(m.Groups(1).Value)
        Next
        Return boxes
    End Function

    ''' <summary>The table row carrying the feedback's serial number.</summary>
    Private Shared Function RowOf(ByVal table As String, ByVal pfbSlNo As String) As String
        ' Splitting on "<tr>" starts each piece at a row; Single throws when no row, or more than
        ' one, carries the serial, so a duplicated row also fails.
        Return table.Split(New String() {"<tr>"}, StringSplitOptions.None).Single(Function(r) r.Contains("data-fbslno='" & pfbSlNo & "'"))
    End Function

    <Theory>
    <InlineData("I", "I8P1", "I8P2")>
    <InlineData("D", "I8P2", "I8P1")>
    <InlineData("O", "I8P3", "I8P1")>
    Public Sub PatientsForFbGenerationListJustTheTypesPatients(ByVal type As String, ByVal listed As String, ByVal notListed As String)
        ' The type letters pick the fixture's in-patient (I), discharged patient (D) and
        ' out-patient (O).
        Dim body As String = Site.SignedIn("I8RIGHTS").Page("FB_GetPatientsForFbGeneration", "FromDate", Day, "Type", type)
        ' The id must end a table cell, so a longer id that only starts with it does not pass.
        Assert.Contains(">" & listed & "</td>", body)
        Assert.DoesNotContain(notListed, body)
    End Sub

    <Theory>
    <InlineData("I", "I8P1", "I8P3")>
    <InlineData("D", "I8P2", "I8P1")>
    <InlineData("O", "I8P3", "I8P1")>
    Public Sub PatientsListListsJustTheTypesPatients(ByVal type As String, ByVal listed As String, ByVal notListed As String)
        Dim body As String = Site.SignedIn("I8RIGHTS").Page("FB_GetPatientsList", "FromDate", Day, "Type", type, "OPD", "I8OPD", "Dept", "I8DP")
        Assert.Contains(">" & listed & "</td>", body)
        Assert.DoesNotContain(notListed, body)
    End Sub

    <Fact>
    Public Sub PatientsListSummaryCountsEachFeedbackInItsBox()
        ' With the "..Select.." placeholders sent for OPD and department, each of the five status
        ' boxes holds one feedback, and the total is 5.
        Dim boxes = Summary(Site.SignedIn("I8RIGHTS").Page("FB_GetPatientsList", "FromDate", Day, "Type", "I", "OPD", "..Select..", "Dept", "..Select.."))
        For Each note As String In {"Pending Feedbacks", "Verified Feedbacks", "Unverified Feedbacks", "Cancelled Feedbacks", "Closed Feedbacks"}
            Assert.Equal(1, boxes(note))
        Next
        Assert.Equal(5, boxes("Total Feedbacks"))
    End Sub

    <Fact>
    Public Sub FeedBacksLandInTheirTableWithActionsWhereRightsAllow()
        ' Part 0 is the pending table before the completed table's id; part 1 is the completed
        ' table and the summary after it.
        Dim parts() As String = Site.SignedIn("I8RIGHTS").Page("FB_GetFeedBacks", "FromDate", Day, "Type", "I").Split(New String() {"tblFBCompleted"}, StringSplitOptions.None)
        Assert.Contains("data-fbslno='I8F1'", parts(0))
        Assert.DoesNotContain("data-fbslno='I8F2'", parts(0))
        Assert.Contains(">Verified</div>", RowOf(parts(1), "I8F2"))
        ' The unverified feedback offers both attaching and closing.
        Assert.Contains("id='FBAttach'", RowOf(parts(1), "I8F3"))
        Assert.Contains("id='close'", RowOf(parts(1), "I8F3"))
        ' A cancelled feedback can be reverted but takes no attachment.
        Assert.Contains("id='Revert'", RowOf(parts(1), "I8F4"))
        Assert.DoesNotContain("id='FBAttach'", RowOf(parts(1), "I8F4"))
        ' A closed feedback's row carries no button at all.
        Assert.DoesNotContain("NewButton", RowOf(parts(1), "I8F5"))
        ' The text before DivRightSummary is the completed table alone, and the pending feedback
        ' must not appear in it.
        Assert.DoesNotContain("I8F1", parts(1).Split(New String() {"DivRightSummary"}, StringSplitOptions.None)(0))
        Dim boxes = Summary(parts(1))
        Assert.Equal(1, boxes("Cancelled Feedbacks"))
        Assert.Equal(1, boxes("Closed Feedbacks"))
        ' Without chkPending, the non-discharged box stays 0 and the total stays 5.
        Assert.Equal(0, boxes("Non-discharged Feedbacks"))
        Assert.Equal(5, boxes("Total Feedbacks"))
    End Sub

    <Fact>
    Public Sub FeedBacksWithoutRightsShowNoActions()
        ' This user lacks the rights: the pending table shows its empty message and the pending
        ' count is 0, while the unverified feedback still lists, with no buttons.
        Dim parts() As String = Site.SignedIn("I8NORIGHTS").Page("FB_GetFeedBacks", "FromDate", Day, "Type", "I").Split(New String() {"tblFBCompleted"}, StringSplitOptions.None)
        Assert.Contains("No Feedbacks !", parts(0))
        Assert.Contains("data-fbslno='I8F3'", parts(1))
        Assert.DoesNotContain("NewButton", parts(1))
        Assert.Equal(0, Summary(parts(1))("Pending Feedbacks"))
    End Sub

    <Fact>
    Public Sub FeedBacksIncludeNonDischargedAddsTheSecondPass()
        ' chkPending=Y adds the non-discharged patient's pending feedback after the discharged
        ' one, so pending becomes 2, non-discharged 1 and the total 6, one more than without it.
        Dim parts() As String = Site.SignedIn("I8RIGHTS").Page("FB_GetFeedBacks", "FromDate", Day, "Type", "I", "chkPending", "Y").Split(New String() {"tblFBCompleted"}, StringSplitOptions.None)
        Assert.True(parts(0).IndexOf("data-fbslno='I8F1'") < parts(0).IndexOf("data-fbslno='I8F6'"))
        Dim boxes = Summary(parts(1))
        Assert.Equal(2, boxes("Pending Feedbacks"))
        Assert.Equal(1, boxes("Non-discharged Feedbacks"))
        Assert.Equal(6, boxes("Total Feedbacks"))
    End Sub

    <Fact>
    Public Sub PendingFeedBacksForCancelListThePatientsUnclosedFeedbacks()
        ' The patient id, padded with spaces and in lower case, still finds the patient.
        Dim body As String = Site.SignedIn("I8RIGHTS").Page("FB_GetPendingFeedBacksForCancel", "FromDate", Day, "Type", "I", "PatientId", " i8p2 ")
        For Each pfb As String In {"I8F1", "I8F2", "I8F3", "I8F4"}
            Assert.Contains("value='" & pfb & "'", body)
        Next
        ' The closed feedback is the only one of the five left out.
        Assert.DoesNotContain("I8F5", body)
        Assert.Contains(">Pending</div>", body)
    End Sub

    <Fact>
    Public Sub ActionPendingListListsVerifiedFeedbacksAwaitingTheGroup()
        ' Only the verified feedback awaits the group; the unverified one is not listed.
        Dim body As String = Site.SignedIn("I8RIGHTS").Page("FB_GetActionPendingList", "FromDate", Day, "Type", "I", "Group", "I8G1")
        Assert.Contains("data-fbslno='I8F2'", body)
        Assert.DoesNotContain("data-fbslno='I8F3'", body)
        ' The apostrophe in the patient's name reaches the cell HTML-encoded.
        Assert.Contains("Mr. QUOKKA O&#39;DISCHARGED</td>", body)
    End Sub

    <Fact>
    Public Sub OptionListHighlightsTheMatch()
        Dim body As String = Site.SignedIn("I8RIGHTS").Page("FB_GetOptionList", "sWord", "kind")
        ' The match keeps the typed case inside a red span, and the option without the word is not
        ' listed.
        Assert.Contains("QUOKKA <span style='color:red'>kind</span> NURSES", body)
        Assert.DoesNotContain("CLEAN", body)
        ' Double quotes in the option text reach the script call as \&quot;.
        Assert.Contains("SelectOption('QUOKKA KIND, SAID \&quot;WELCOME\&quot;','I8O3');", body)
    End Sub
End Class
