' Builds one HTML fragment for a feedback dashboard and writes it to the response: a pending
' table, a completed table and a summary panel of counts. FB_GetFeedBacks turns the date strings
' into a range and calls GetFeedBackList several times with different status values and filters.
' It renders table rows from those results, then counts subsets of further result sets with
' DataTable.Select to fill the summary tiles. When Type is "I", the chkPending and chkCompleted
' flags make each table run a second pass over a result set fetched with the " A.DISC_DATE is
' null" clause, and they add extra counts to the tiles. HtmlText encodes every database value
' placed in markup.
Imports System.Web.Script.Serialization
Imports System.Reflection
Imports System.IO
Imports System.Web
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Net.Mail
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core



Partial Class PFAjaxRequest
    Inherits System.Web.UI.Page


#Region "Feedback Notification"

    ''' <summary>
    ''' Both dates are parsed as dd/MM/yyyy. chkPending and chkCompleted matter only when they equal
    ''' "Y"; any other text, including the empty default, means the box is off. Nothing is returned;
    ''' the markup goes straight to Response, so the caller must not write to the response in a way
    ''' that would clash with it.
    ''' </summary>
    Private Sub FB_GetFeedBacks(ByVal FromDate As String, Optional ByVal ToDate As String = "", Optional ByVal Type As String = "I", Optional ByVal Status As String = "All", Optional ByVal chkPending As String = "", Optional ByVal chkCompleted As String = "")
        Dim gf As New GenFunction
        Dim objPatientSBLL As New Cylaza.Mediware.CAS.Domain.PatientFeedBackBLL
        Dim sb As New StringBuilder
        Dim objSettings As Cylaza.Mediware.CAS.Domain.SettingsBLL
        Dim currentdate As Date
        Dim dtToDate As Date
        Dim dtOutPatientDetails As DataTable
        Dim dtCompleted As DataTable, dtPending As DataTable, dtOPListFilterPending As DataTable, dtOPListFilterCompleted As DataTable
        Dim cnt As Integer
        Dim dtpendingcount As Integer, dtcompletedcount As Integer
        Dim PtAge As String
        ' Collects the data-* attributes for one row's hidden PLink image. It is rebuilt and
        ' cleared for every row in both tables.
        Dim pfbAttr As String = ""
        cnt = 0

        objSettings = New Cylaza.Mediware.CAS.Domain.SettingsBLL
        ' Only WebImagePath is read from these settings, to prefix patient photo URLs. The
        ' instance is replaced by the GetHospitalSettings result before any row is rendered.
        Dim objCRD As New HospitalSettingsDto

        Try
            dtOutPatientDetails = New DataTable
            dtCompleted = New DataTable
            dtOPListFilterPending = New DataTable
            dtOPListFilterCompleted = New DataTable
            ' If FromDate is empty or fails to parse, the range starts today.
            If FromDate = "" Then
                currentdate = Date.Today
            Else
                If Not gf.ConvertToDate(FromDate, currentdate, "dd/MM/yyyy") Then
                    currentdate = Date.Today
                End If
            End If

            ' ToDate falls back to the resolved start date, not to today. So an empty ToDate with
            ' a valid FromDate gives a one-day range on that FromDate.
            If ToDate = "" Then
                dtToDate = currentdate
            Else
                If Not gf.ConvertToDate(ToDate, dtToDate, "dd/MM/yyyy") Then
                    dtToDate = currentdate
                End If
            End If

            ' The pending table's main set. Status is prefixed with "P", so the default "All" is
            ' sent as "PAll".
            dtOutPatientDetails = objPatientSBLL.GetFeedBackList(Session("UserCode"), currentdate, dtToDate, Type, "P" & Status, "", "", "")
            ' The same query with "NoFilter" and the " A.DISC_DATE is null" clause. It is read
            ' only by the pending table's second pass, and the variable is reassigned for the
            ' summary later.
            dtCompleted = objPatientSBLL.GetFeedBackList(Session("UserCode"), currentdate, dtToDate, Type, "P" & Status, "", "NoFilter", " A.DISC_DATE is null")
            objCRD = objSettings.GetHospitalSettings()

            ' This container wraps both tables and is closed only after the completed table.
            sb.AppendLine("<div id='DivDashBoardOP' class='LGShadow' >")

            ' Only "O" and "I" get a heading. Any other Type still renders the table without one.
            If Type = "O" Then

                sb.AppendLine("   <h1>Pending <span class='SelList'>Out Patient</span> Feedbacks ")
                sb.AppendLine("</h1>")

            ElseIf Type = "I" Then
                sb.AppendLine("   <h1>Pending <span class='SelList'>In Patient</span> Feedbacks ")
                ' The checkbox's checked state echoes chkPending, so the redrawn page keeps the
                ' user's choice for the pending table.
                sb.AppendLine("<span  style='background: #267397;float: right;margin-top: 5px;width: 180px;margin-right: 220px;text-transform: capitalize;' class='SubTitle'> <input type='checkbox' " & IIf(chkPending = "Y", "checked", "") & " id='chkDiscPending'  style='margin-bottom: 4px;margin-right: 2px;'><label id='spanchkDiscPending'> include Non-Discharged </label></span>")

                sb.AppendLine("</h1>")
            End If
            ' The header cells must line up with the cells each row emits: 18 columns for "O", and
            ' 19 for "I" because of the extra IP No column. The blank headers match the 5px spacer
            ' cells and the three trailing icon cells.
            sb.AppendLine("   " & vbTab & "<div id='DivOutPatListPending' style='Height:200px !important' >")
            sb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting'>")
            sb.AppendLine("    <thead>")
            sb.AppendLine("      <tr>")
            sb.AppendLine("        <th align='center'>Sl#</th>")
            sb.AppendLine("        <th>Patient ID</th>")
            sb.AppendLine("        <th>Patient Name</th>")
            sb.AppendLine("        <th>Age/Gender</th>")
            sb.AppendLine("        <th>Type </th>")
            sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
            If Type = "I" Then
                sb.AppendLine("        <th>IP No</th>")
            End If
            sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
            If Type = "I" Then
                ' This column shows consultOrDischDate for either type; only the header text
                ' changes.
                sb.AppendLine("        <th>Admitted Date</th>")

            Else
                If Type = "O" Then

                    sb.AppendLine("        <th>Consult Date</th>")

                End If

            End If
            sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
            If Type = "I" Then
                sb.AppendLine("        <th>Discharge Date</th>")
            Else
                sb.AppendLine("        <th>Mobile No</th>")
            End If
            sb.AppendLine("        <th>Form Name</th>")

            sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
            sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
            sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
            sb.AppendLine("        <th>Status</th>")
            sb.AppendLine("        <th>&nbsp;</th>")
            sb.AppendLine("        <th>Attach</th>")
            sb.AppendLine("        <th>&nbsp;</th>")
            sb.AppendLine("      </tr>")
            sb.AppendLine("     </thead>")
            sb.AppendLine("     <tbody >")
            ' A single row variable serves both table loops.
            Dim dtrow As DataRow

            cnt = 0
            dtPending = New DataTable
            ' Allows at most one extra pass, so the loop runs once or twice.
            Dim flgNonDiscRowsPendingExists As Integer = 0
            dtPending = dtOutPatientDetails
            ' The first pass renders dtOutPatientDetails. If the include box is on and Type is
            ' "I", the loop swaps in dtCompleted and runs again. cnt is not reset between passes,
            ' so numbering continues: 3 rows then 2 rows are numbered 1 to 5.
            Do

                ' Only rows whose rights column holds the text 'true' appear in the pending table.
                ' The Select filter compares text, so the column must store that exact string.
                Dim drOPListFilterPendingRow() As DataRow = dtPending.Select("[rights]='true'")

                For Each dtrow In drOPListFilterPendingRow
                    cnt = cnt + 1
                    sb.AppendLine("<tr>")
                    sb.AppendLine("<td>" & cnt & "</td>")
                    sb.AppendLine("<td>" & HtmlText(dtrow("fb_PtNo")) & "</td>")
                    sb.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")
                    ' A null photo shows the placeholder. Otherwise the file name is appended to
                    ' WebImagePath under /PatientPhoto/.
                    If IsDBNull(dtrow("PATIENTPHOTO")) Then
                        sb.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                    Else
                        sb.AppendLine("<img src='" & objCRD.WebImagePath & "/PatientPhoto/" & HtmlText(dtrow("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                    End If
                    ' Dots are stripped from the alias before ". " is added. So an alias of "Mr."
                    ' becomes "Mr" and renders as "Mr. " followed by the name, with no doubled
                    ' dot.
                    sb.AppendLine(HtmlText(dtrow("fb_AliasName").ToString.Replace(".", "")) & ". " & HtmlText(dtrow("fb_PtName")) & "")
                    ' For in-patients, a "D" badge marks rows that already have a discharge date.
                    If Type = "I" Then
                        If Not IsDBNull(dtrow("fb_DiscDate")) Then
                            sb.AppendLine("<span class='UserName span1' >D</span>")
                        End If
                    End If
                    sb.AppendLine("</td>")
                    ' Each age part is added only when it is non-null and greater than zero.
                    ' YearAge 0, MonthAge 4 and DayAge 12 give "4M 12D". All zeros leave an empty
                    ' age, so the cell shows just " / " and the gender. The age numbers are placed
                    ' without HtmlText.
                    PtAge = ""
                    If Not IsDBNull(dtrow("YearAge")) AndAlso dtrow("YearAge") > 0 Then
                        PtAge = "<span style='color:orangered;'>" & dtrow("YearAge") & "</span>" & "Y "
                    End If
                    If Not IsDBNull(dtrow("MonthAge")) AndAlso dtrow("MonthAge") > 0 Then
                        PtAge = PtAge & "<span style='color:orangered;'>" & dtrow("MonthAge") & "</span>" & "M "
                    End If
                    If Not IsDBNull(dtrow("DayAge")) AndAlso dtrow("DayAge") > 0 Then
                        PtAge = PtAge & "<span style='color:orangered;'>" & dtrow("DayAge") & "</span>" & "D"
                    End If

                    sb.AppendLine("<td>" & PtAge & " / " & GetGender(dtrow("Sex")) & "</td>")

                    sb.AppendLine("<td>" & HtmlText(dtrow("fb_Type")) & "</td>")
                    sb.AppendLine("<td style='width:5px'></td>")
                    If Type = "I" Then
                        sb.AppendLine("<td>" & HtmlText(dtrow("fb_IpNo")) & "</td>")
                    End If
                    sb.AppendLine("<td style='width:5px'></td>")
                    ' The same value is also copied into data-fbDate below.
                    sb.AppendLine("<td>" & HtmlText(dtrow("consultOrDischDate")) & "</td>")
                    sb.AppendLine("<td style='width:5px'></td>")
                    pfbAttr = ""
                    If Type = "I" Then
                        sb.AppendLine("<td>" & HtmlText(dtrow("fb_DiscDate")) & "</td>")
                    Else
                        sb.AppendLine("<td>" & HtmlText(dtrow("fb_PtMob")) & "</td>")
                    End If
                    ' vbProperCase capitalises each word and lowercases the rest, so "DISCHARGE
                    ' FORM" shows as "Discharge Form". Encoding happens after the case change.
                    sb.AppendLine("<td>" & HtmlText(StrConv(dtrow("FBC_FORMNAME").ToString(), vbProperCase)) & "</td>")
                    sb.AppendLine("<td style='width:5px'></td>")
                    sb.AppendLine("<td style='width:5px'></td>")
                    sb.AppendLine("<td style='width:5px'></td>")

                    ' Closed takes precedence over Cancelled. Any row that is neither is labelled
                    ' Pending, whatever its other status columns hold.
                    If (dtrow("fb_ClosedStatus") = "Y") Then
                        sb.AppendLine("<td><div class='Pre-Consult RowLegend'>Closed</div></td>")
                    ElseIf (dtrow("fb_CancStatus") = "Y") Then
                        sb.AppendLine("<td><div class='Consulted RowLegend'>Cancelled</div></td>")
                    Else
                        sb.AppendLine("<td><div class='Completed RowLegend'>Pending</div></td>")
                    End If
                    ' These attributes carry the row's keys on a hidden image. The pending table
                    ' also includes data-editDate, which the completed table omits.
                    pfbAttr = "data-ipno='" & HtmlText(dtrow.Item("fb_IpNo")) & "' "
                    pfbAttr = pfbAttr & "data-ptno='" & HtmlText(dtrow.Item("fb_PtNo")) & "' "
                    pfbAttr = pfbAttr & "data-formno='" & HtmlText(dtrow.Item("fb_formSlNo")) & "' "
                    pfbAttr = pfbAttr & "data-fbslno='" & HtmlText(dtrow.Item("fb_pfbSlNo")) & "' "
                    pfbAttr = pfbAttr & "data-fbDate='" & HtmlText(dtrow.Item("consultOrDischDate")) & "' "
                    pfbAttr = pfbAttr & "data-editDate='" & HtmlText(dtrow.Item("fb_editDate")) & "' "
                    sb.AppendLine("<td><img src='../Img/Clear.png' style='display:none' class='PLink' " + pfbAttr + " title='Cancel Patient Feedback'></td>")
                    ' Because VB's Or does not short-circuit, all three columns are read for every
                    ' row. An attach icon appears only when the row is neither closed nor
                    ' cancelled and the user has rights.
                    If dtrow("fb_ClosedStatus") = "Y" Or dtrow("fb_CancStatus") = "Y" Or dtrow("rights") = "false" Then
                        sb.AppendLine("<td></td>")
                    Else
                        ' The feedback serial number travels in the hidden input next to the icon.
                        sb.AppendLine("<td><img src='../Img/Clip.png' id='FBAttach' class='NewButton' title='Attach Patient Feedback'><input type ='hidden' id='hdnPfbSlNo' value='" & HtmlText(dtrow.Item("fb_pfbSlNo")) & "' /></td>")
                    End If


                    ' Closed rows and rows without rights get an empty action cell. A
                    ' fb_CancStatus of "N" gives the cancel icon; any other value, such as "Y",
                    ' gives the revert icon instead.
                    If dtrow("fb_ClosedStatus") = "Y" Or dtrow("rights") = "false" Then
                        sb.AppendLine("<td></td>")
                    ElseIf (dtrow("fb_CancStatus") = "N") Then
                        sb.AppendLine("<td><img src='../Img/Clear.png' id='close'  class='NewButton'  title='Cancel Patient Feedback'><input type ='hidden' id='hdnPfbSlNo' value='" & HtmlText(dtrow.Item("fb_pfbSlNo")) & "' /></td>")
                    Else
                        sb.AppendLine("<td><img src='../Img/Approved.png' id='Revert'  class='NewButton'  title='Revert Patient Feedback'><input type ='hidden' id='hdnPfbSlNo' value='" & HtmlText(dtrow.Item("fb_pfbSlNo")) & "' /></td>")
                    End If

                    pfbAttr = ""

                    sb.AppendLine("</tr>")
                Next
                ' The switch happens only once, because the flag is set before the loop repeats.
                ' Every other case leaves the loop.
                If flgNonDiscRowsPendingExists = 0 And chkPending = "Y" And Type = "I" Then
                    dtPending = dtCompleted
                    flgNonDiscRowsPendingExists = 1
                Else
                    Exit Do
                End If
            Loop
            ' cnt spans both passes, so the placeholder appears only when neither pass rendered a
            ' row. A colspan of 20 covers both the 18- and 19-column layouts.
            If cnt = 0 Then
                sb.AppendLine("<tr>")
                sb.AppendLine("<td colspan='20' style='text-align:center'>No Feedbacks !</td>")
                sb.AppendLine("</tr>")
            End If
            sb.AppendLine("        </tbody></table>")
            sb.AppendLine("    </div>")
            ' The completed table queries pass Status unprefixed, unlike the pending ones. The
            ' second call adds the DISC_DATE clause for the optional second pass.
            dtOPListFilterPending = objPatientSBLL.GetFeedBackList(Session("UserCode"), currentdate, dtToDate, Type, Status, "", "", "")
            dtOPListFilterCompleted = objPatientSBLL.GetFeedBackList(Session("UserCode"), currentdate, dtToDate, Type, Status, "", "NoFilter", " A.DISC_DATE is null")
            If Type = "O" Then

                sb.AppendLine("   <h1>Completed <span class='SelList'>Out Patient</span> Feedbacks ")
                sb.AppendLine("</h1>")

            ElseIf Type = "I" Then
                sb.AppendLine("   <h1>Completed <span class='SelList'>In Patient</span> Feedbacks ")
                ' Echoes chkCompleted in the same way the pending heading echoes chkPending.
                sb.AppendLine("<span  style='background: #267397;float: right;margin-top: 5px;width: 180px;margin-right: 220px;text-transform: capitalize;' class='SubTitle'> <input type='checkbox' " & IIf(chkCompleted = "Y", "checked", "") & " id='chkDiscCmpltd'  style='margin-bottom: 4px;margin-right: 2px;'><label id='spanchkDiscCmpltd'> include Non-Discharged </label></span>")

                sb.AppendLine("</h1>")
            End If
            sb.AppendLine("   " & vbTab & "<div id='DivOutPatListCompleted' style='Height:200px !important' >")
            sb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblFBCompleted'>")
            sb.AppendLine("    <thead>")
            sb.AppendLine("      <tr>")
            sb.AppendLine("        <th align='center'>Sl#</th>")
            sb.AppendLine("        <th>Patient ID</th>")
            sb.AppendLine("        <th>Patient Name</th>")
            sb.AppendLine("        <th>Age/Gender</th>")
            sb.AppendLine("        <th>Type</th>")
            sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
            If Type = "I" Then
                sb.AppendLine("        <th>IP No</th>")
            End If
            sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
            If Type = "I" Then
                sb.AppendLine("        <th>Admitted Date</th>")
            Else
                If Type = "O" Then

                    sb.AppendLine("        <th>Consult Date</th>")
                End If

            End If
            sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
            If Type = "I" Then
                sb.AppendLine("        <th>Discharge Date</th>")
            Else
                sb.AppendLine("        <th>Mobile No</th>")
            End If
            sb.AppendLine("        <th>Form Name</th>")
            sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
            sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
            sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
            sb.AppendLine("        <th>Status</th>")
            sb.AppendLine("        <th>&nbsp;</th>")
            sb.AppendLine("        <th>Attach</th>")
            sb.AppendLine("        <th>&nbsp;</th>")
            sb.AppendLine("      </tr>")
            sb.AppendLine("     </thead>")
            sb.AppendLine("     <tbody >")

            cnt = 0
            ' The flag must be reset here. Otherwise the first table's value of 1 would block the
            ' completed table's second pass.
            dtPending = dtOPListFilterPending
            flgNonDiscRowsPendingExists = 0
            Do
                For Each dtrow In dtPending.Rows
                    ' This table selects rows by fb_PendStatus "N" rather than by rights. Rows
                    ' whose rights value is "false" can therefore appear here, and the icon checks
                    ' below then leave their attach and action cells empty.
                    If dtrow("fb_PendStatus") = "N" Then
                        cnt = cnt + 1
                        sb.AppendLine("<tr>")
                        sb.AppendLine("<td>" & cnt & "</td>")
                        sb.AppendLine("<td>" & HtmlText(dtrow("fb_PtNo")) & "</td>")
                        sb.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")
                        If IsDBNull(dtrow("PATIENTPHOTO")) Then
                            sb.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                        Else
                            sb.AppendLine("<img src='" & objCRD.WebImagePath & "/PatientPhoto/" & HtmlText(dtrow("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                        End If
                        sb.AppendLine(HtmlText(dtrow("fb_AliasName").ToString.Replace(".", "")) & ". " & HtmlText(dtrow("fb_PtName")))
                        If Type = "I" Then
                            If Not IsDBNull(dtrow("fb_DiscDate")) Then
                                sb.AppendLine("<span class='UserName span1' >D</span>")
                            End If
                        End If
                        sb.AppendLine("</td>")
                        PtAge = ""
                        If Not IsDBNull(dtrow("YearAge")) AndAlso dtrow("YearAge") > 0 Then
                            PtAge = "<span style='color:orangered;'>" & dtrow("YearAge") & "</span>" & "Y "
                        End If
                        If Not IsDBNull(dtrow("MonthAge")) AndAlso dtrow("MonthAge") > 0 Then
                            PtAge = PtAge & "<span style='color:orangered;'>" & dtrow("MonthAge") & "</span>" & "M "
                        End If
                        If Not IsDBNull(dtrow("DayAge")) AndAlso dtrow("DayAge") > 0 Then
                            PtAge = PtAge & "<span style='color:orangered;'>" & dtrow("DayAge") & "</span>" & "D"
                        End If

                        sb.AppendLine("<td>" & PtAge & " / " & GetGender(dtrow.Item("Sex")) & "</td>")

                        sb.AppendLine("<td>" & HtmlText(dtrow("fb_Type")) & "</td>")

                        sb.AppendLine("<td style='width:5px'></td>")
                        If Type = "I" Then
                            sb.AppendLine("<td>" & HtmlText(dtrow("fb_IpNo")) & "</td>")
                        End If

                        sb.AppendLine("<td style='width:5px'></td>")
                        sb.AppendLine("<td>" & HtmlText(dtrow("consultOrDischDate")) & "</td>")
                        sb.AppendLine("<td style='width:5px'></td>")
                        pfbAttr = ""
                        If Type = "I" Then
                            sb.AppendLine("<td>" & HtmlText(dtrow("fb_DiscDate")) & "</td>")
                        Else
                            sb.AppendLine("<td>" & HtmlText(dtrow("fb_PtMob")) & "</td>")
                        End If
                        sb.AppendLine("<td>" & HtmlText(StrConv(dtrow("FBC_FORMNAME").ToString(), vbProperCase)) & "</td>")
                        sb.AppendLine("<td style='width:5px'></td>")
                        sb.AppendLine("<td style='width:5px'></td>")
                        sb.AppendLine("<td style='width:5px'></td>")
                        ' Status precedence is Closed, then Cancelled, then fb_ActionStatus "N" as
                        ' Unverified, and "Y" as Verified.
                        If (dtrow("fb_ClosedStatus") = "Y") Then
                            sb.AppendLine("<td><div class='Pre-Consult RowLegend'>Closed</div></td>")
                        ElseIf (dtrow("fb_CancStatus") = "Y") Then
                            sb.AppendLine("<td><div class='Consulted RowLegend'>Cancelled</div></td>")
                        ElseIf (dtrow("fb_ActionStatus") = "N") Then
                            sb.AppendLine("<td><div class='Reserved RowLegend'>Unverified</div></td>")
                        ElseIf (dtrow("fb_ActionStatus") = "Y") Then
                            sb.AppendLine("<td><div class='Arrived RowLegend'>Verified</div></td>")
                        End If
                        ' The same keys as in the pending table, without data-editDate.
                        pfbAttr = "data-ipno='" & HtmlText(dtrow.Item("fb_IpNo")) & "' "
                        pfbAttr = pfbAttr & "data-ptno='" & HtmlText(dtrow.Item("fb_PtNo")) & "' "
                        pfbAttr = pfbAttr & "data-formno='" & HtmlText(dtrow.Item("fb_formSlNo")) & "' "
                        pfbAttr = pfbAttr & "data-fbslno='" & HtmlText(dtrow.Item("fb_pfbSlNo")) & "' "
                        pfbAttr = pfbAttr & "data-fbDate='" & HtmlText(dtrow.Item("consultOrDischDate")) & "' "
                        sb.AppendLine("<td><img src='../Img/Clear.png' style='display:none' class='PLink' " + pfbAttr + " title='Cancel Patient Feedback'></td>")

                        If dtrow("fb_ClosedStatus") = "Y" Or dtrow("fb_CancStatus") = "Y" Or dtrow("rights") = "false" Then
                            sb.AppendLine("<td></td>")
                        Else
                            sb.AppendLine("<td><img src='../Img/Clip.png' id='FBAttach'  class='NewButton'   title='Attach Patient Feedback'><input type ='hidden' id='hdnPfbSlNo' value='" & HtmlText(dtrow.Item("fb_pfbSlNo")) & "' /></td>")
                        End If

                        If dtrow("fb_ClosedStatus") = "Y" Or dtrow("rights") = "false" Then
                            sb.AppendLine("<td></td>")
                        ElseIf (dtrow("fb_CancStatus") = "N") Then
                            sb.AppendLine("<td><img src='../Img/Clear.png' id='close'   class='NewButton'  title='Cancel Patient Feedback'><input type ='hidden' id='hdnPfbSlNo' value='" & HtmlText(dtrow.Item("fb_pfbSlNo")) & "' /></td>")
                        Else
                            sb.AppendLine("<td><img src='../Img/Approved.png' id='Revert'  class='NewButton'  title='Revert Patient Feedback'><input type ='hidden' id='hdnPfbSlNo' value='" & HtmlText(dtrow.Item("fb_pfbSlNo")) & "' /></td>")
                        End If
                        pfbAttr = ""

                        sb.AppendLine("</tr>")
                    End If
                Next
                If flgNonDiscRowsPendingExists = 0 And chkCompleted = "Y" And Type = "I" Then
                    dtPending = dtOPListFilterCompleted
                    flgNonDiscRowsPendingExists = 1
                Else
                    Exit Do
                End If
            Loop
            If cnt = 0 Then
                sb.AppendLine("<tr>")
                sb.AppendLine("<td colspan='20' style='text-align:center'>No Feedbacks !</td>")
                sb.AppendLine("</tr>")
            End If
            sb.AppendLine("        </tbody></table>")
            sb.AppendLine("    </div>")

            ' Closes the container opened before the pending table.
            sb.AppendLine(" </div>")

            ' Grandcount sums each tile's main count. intNondiscTotal sums each tile's extra
            ' count, which is non-zero only when an include box applies.
            Dim Grandcount As Integer = 0
            Dim intNondiscTotal As Integer = 0

            Dim dtpndngAll As DataTable = New DataTable
            dtpendingcount = 0
            ' The summary works from four fresh result sets. dtpndngAll uses an empty status;
            ' dtPending is reused for the "PAll" set; dtCompleted now holds the empty-status set
            ' with the DISC_DATE clause; dtOutPatientDetails holds "PAll" with that clause.
            dtpndngAll = objPatientSBLL.GetFeedBackList(Session("UserCode"), currentdate, dtToDate, Type, "", "", "", "")
            dtPending = objPatientSBLL.GetFeedBackList(Session("UserCode"), currentdate, dtToDate, Type, "PAll", "", "", "")
            dtCompleted = objPatientSBLL.GetFeedBackList(Session("UserCode"), currentdate, dtToDate, Type, "", "", "NoFilter", " A.DISC_DATE is null")
            dtOutPatientDetails = objPatientSBLL.GetFeedBackList(Session("UserCode"), currentdate, dtToDate, Type, "PAll", "", "NoFilter", " A.DISC_DATE is null")

            sb.AppendLine("         <div id='DivRightSummary' class='LGShadow' >                  ")
            sb.AppendLine(" " & vbTab & "<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
            sb.AppendLine("      <!-- Summary Values and Notes -->                               ")
            sb.AppendLine("     <div class='SummaryMain'>                                        ")

            ' The Pending tile counts rows that are neither cancelled nor closed and have rights.
            ' With chkPending "Y" and Type "I", the clause set adds its own count. For example, 7
            ' main plus 2 extra shows 9, with 7 going to Grandcount and 2 to intNondiscTotal.
            If chkPending = "Y" And Type = "I" Then
                dtpendingcount = dtOutPatientDetails.Select("[fb_CancStatus]='N' AND [fb_ClosedStatus]='N'  AND [rights]='true'").Count
                dtcompletedcount = dtPending.Select("[fb_CancStatus]='N' AND [fb_ClosedStatus]='N' AND [rights]='true'").Count
            Else
                dtcompletedcount = dtPending.Select("[fb_CancStatus]='N' AND [fb_ClosedStatus]='N'  AND [rights]='true'").Count

            End If

            Grandcount = Grandcount + dtcompletedcount

            sb.AppendLine("     " & vbTab & "<div  class='SummaryCount'>" & dtcompletedcount + dtpendingcount & "</div>")
            sb.AppendLine("         <div class='SummaryNote'>Pending Feedbacks</div>")

            sb.AppendLine("     </div>")

            intNondiscTotal = intNondiscTotal + dtpendingcount

            ' The extra count is reset before each tile, so an unchecked box adds zero rather than
            ' the previous tile's extra.
            dtpendingcount = 0
            ' The Verified tile counts fb_ActionStatus "Y" rows that are neither cancelled nor
            ' closed. It reads the empty-status sets and does not filter on rights.
            If chkCompleted = "Y" And Type = "I" Then

                dtpendingcount = dtCompleted.Select("[fb_ActionStatus]='Y' AND [fb_CancStatus]='N' AND [fb_ClosedStatus]='N'").Count
                dtcompletedcount = dtpndngAll.Select("[fb_ActionStatus]='Y' AND [fb_CancStatus]='N' AND [fb_ClosedStatus]='N'").Count
            Else
                dtcompletedcount = dtpndngAll.Select("[fb_ActionStatus]='Y' AND [fb_CancStatus]='N' AND [fb_ClosedStatus]='N'").Count

            End If
            Grandcount = Grandcount + dtcompletedcount
            sb.AppendLine("     <div class='SummaryMain'>                                        ")
            sb.AppendLine("     " & vbTab & "<div  class='SummaryCount'>" & dtcompletedcount + dtpendingcount & "</div>")
            sb.AppendLine("         <div class='SummaryNote'>Verified Feedbacks</div> ")
            sb.AppendLine("     </div>")
            intNondiscTotal = intNondiscTotal + dtpendingcount

            dtpendingcount = 0
            ' The Unverified tile also requires fb_PendStatus "N", driven by chkCompleted like the
            ' Verified tile.
            If chkCompleted = "Y" And Type = "I" Then
                dtpendingcount = dtCompleted.Select("[fb_ActionStatus]='N' AND [fb_PendStatus]='N' AND [fb_CancStatus]='N' AND [fb_ClosedStatus]='N'").Count
                dtcompletedcount = dtpndngAll.Select("[fb_ActionStatus]='N' AND [fb_PendStatus]='N' AND [fb_CancStatus]='N' AND [fb_ClosedStatus]='N'").Count
            Else
                dtcompletedcount = dtpndngAll.Select("[fb_ActionStatus]='N' AND [fb_PendStatus]='N' AND [fb_CancStatus]='N' AND [fb_ClosedStatus]='N'").Count
            End If

            Grandcount = Grandcount + dtcompletedcount

            sb.AppendLine("      <div class='SummaryMain'>                                       ")
            sb.AppendLine("     " & vbTab & "<div   class='SummaryCount'>" & dtcompletedcount + dtpendingcount & "</div> ")
            sb.AppendLine("         <div class='SummaryNote'>Unverified Feedbacks</div>")
            sb.AppendLine("     </div>  ")
            intNondiscTotal = intNondiscTotal + dtpendingcount

            dtpendingcount = 0


            ' The Cancelled extra depends on which boxes are on. With both on and Type "I", it
            ' sums the empty-status clause set (PendStatus "N") and the PAll clause set (rights
            ' true); with only one box on, only that box's set counts.
            If chkCompleted = "Y" And chkPending = "Y" And Type = "I" Then
                dtpendingcount = dtCompleted.Select("[fb_CancStatus]='Y' AND [fb_PendStatus]='N' AND [fb_ClosedStatus]='N'").Count + dtOutPatientDetails.Select("[fb_CancStatus]='Y'  AND [fb_ClosedStatus]='N'  AND [rights]='true'").Count
            ElseIf chkPending = "Y" Then
                dtpendingcount = dtOutPatientDetails.Select("[fb_CancStatus]='Y'  AND [fb_ClosedStatus]='N'  AND [rights]='true'").Count
            ElseIf chkCompleted = "Y" Then
                dtpendingcount = dtCompleted.Select("[fb_CancStatus]='Y' AND [fb_PendStatus]='N' AND [fb_ClosedStatus]='N'").Count
            End If


            ' The main cancelled count also combines two sets: empty-status rows with PendStatus
            ' "N", plus PAll rows with rights.
            dtcompletedcount = dtpndngAll.Select("[fb_CancStatus]='Y' AND [fb_PendStatus]='N' AND [fb_ClosedStatus]='N'").Count + dtPending.Select("[fb_CancStatus]='Y' AND [fb_ClosedStatus]='N'  AND [rights]='true'").Count

            Grandcount = Grandcount + dtcompletedcount

            sb.AppendLine("     <div class='SummaryMain'>                                        ")
            sb.AppendLine("     " & vbTab & "<div  class='SummaryCount'>" & dtcompletedcount + dtpendingcount & "</div>")
            sb.AppendLine("         <div class='SummaryNote'>Cancelled Feedbacks </div> ")
            sb.AppendLine("     </div> ")

            intNondiscTotal = intNondiscTotal + dtpendingcount

            dtpendingcount = 0

            ' The Closed tile mirrors the Cancelled tile's structure but ignores fb_CancStatus.
            ' Here every extra branch also requires Type "I".
            If chkCompleted = "Y" And chkPending = "Y" And Type = "I" Then
                dtpendingcount = dtCompleted.Select("[fb_ClosedStatus]='Y' AND [fb_PendStatus]='N'").Count + dtOutPatientDetails.Select("[fb_ClosedStatus]='Y'  AND [rights]='true'").Count
            ElseIf chkPending = "Y" And Type = "I" Then
                dtpendingcount = dtOutPatientDetails.Select("[fb_ClosedStatus]='Y'  AND [rights]='true'").Count
            ElseIf chkCompleted = "Y" And Type = "I" Then
                dtpendingcount = dtCompleted.Select("[fb_ClosedStatus]='Y' AND [fb_PendStatus]='N'").Count
            End If


            dtcompletedcount = dtpndngAll.Select("[fb_ClosedStatus]='Y' AND [fb_PendStatus]='N'").Count + dtPending.Select("[fb_ClosedStatus]='Y'  AND [rights]='true'").Count

            Grandcount = Grandcount + dtcompletedcount

            sb.AppendLine("     <div class='SummaryMain'>                                        ")
            sb.AppendLine("     " & vbTab & "<div  class='SummaryCount'>" & dtcompletedcount + dtpendingcount & "</div>")
            sb.AppendLine("         <div class='SummaryNote'>Closed Feedbacks</div>  ")
            sb.AppendLine("     </div> ")

            intNondiscTotal = intNondiscTotal + dtpendingcount
            ' Only in-patient views show the sum of all five tiles' extra counts as its own tile.
            If Type = "I" Then
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     " & vbTab & "<div  class='SummaryCount' style='background-color:#267397'>" & intNondiscTotal & "</div>")
                sb.AppendLine("         <div class='SummaryNote'>Non-discharged Feedbacks</div>  ")
                sb.AppendLine("     </div> ")
            End If


            ' The total equals the sum of the five displayed tiles, because each tile shows its
            ' main count plus its extra. Main counts of 9, 4, 3, 1 and 2 with extras totalling 5
            ' give 24.
            dtcompletedcount = Grandcount
            sb.AppendLine("     <div class='SummaryMain'>                                        ")
            sb.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & dtcompletedcount + intNondiscTotal & "</div>")
            sb.AppendLine("         <div class='SummaryNote'><b class='DocName'>Total Feedbacks</b></div> ")
            sb.AppendLine("     </div>")
            sb.AppendLine(" </div> ")

            ' All markup is written in one call, only after every query and count has succeeded. A
            ' failure anywhere before this point writes nothing from sb.
            Response.Write(sb.ToString())

        Catch ex As Exception

            ' The exception is logged with the method name, message and raw request URL, and not
            ' rethrown. The caller receives an empty response rather than an error.
            Dim gnF As New GenFunction
            gnF.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub

    ''' <summary>
    ''' Returns "" for Nothing or DBNull; other values go through CStr, so dates format by the
    ''' current culture before encoding. HtmlEncode escapes angle brackets, ampersands and both
    ''' quote characters, which matters because many values land inside single-quoted attributes.
    ''' </summary>
    Private Function HtmlText(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return HttpUtility.HtmlEncode(CStr(value))
    End Function

#End Region


End Class
