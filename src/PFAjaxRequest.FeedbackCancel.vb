' Builds an HTML table of pending patient feedbacks for one date range and feedback type, so rows
' can be ticked for closing, and writes it straight to the response.
' FB_GetPendingFeedBacksForCancel normalises the date and patient filters, fetches rows through
' PatientFeedBackBLL, reads hospital settings for the photo path, then emits the header, one row
' per record, and a placeholder row when nothing came back. Columns differ by type: in-patient
' ("I") tables carry IP number, admission and discharge dates, and out-patient ("O") tables carry
' a consulting date. RunScript registers a client script block on the page under a time-based key.
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.UI
Imports System.IO

Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Text

Partial Public Class PFAjaxRequest
    Inherits System.Web.UI.Page





#Region "Functions"
    ''' <summary>
    ''' Type defaults to "I". Only "I" and "O" get a heading, type-specific columns and a
    ''' placeholder row.
    ''' </summary>
    Private Sub FB_GetPendingFeedBacksForCancel(ByVal FromDate As String, Optional ByVal ToDate As String = "", Optional ByVal Type As String = "I", Optional ByVal PatientId As String = "", Optional Flag As String = "", Optional ByVal Mode As String = "")
        Dim MyFb As New PatientFeedBackBLL
        Dim AppTable As New DataTable
        Dim sbContent As New StringBuilder
        Dim StartDate As DateTime, EndDate As DateTime, Fn As New GenFunction, patBll As New PatientBLL, SettMngr As New SettingsBLL, HospSett As New HospitalSettingsDto
        Dim Row As Integer = 0
        Try
            ' A blank or unparseable FromDate falls back to today, so the range is never
            ' open-ended.
            If (FromDate = "") Then StartDate = DateTime.Today Else If (Not Fn.ConvertToDate(FromDate, StartDate, "dd/MM/yyyy")) Then StartDate = DateTime.Today

            ' A blank or unparseable ToDate collapses the range to StartDate's single day. For
            ' example, FromDate "01/02/2020" with ToDate "" gives a one-day range.
            If (ToDate = "") Then EndDate = StartDate Else If (Not Fn.ConvertToDate(ToDate, EndDate, "dd/MM/yyyy")) Then EndDate = StartDate
            ' The patient filter is converted only when one was supplied. An empty PatientId goes
            ' to the query unchanged.
            If (PatientId <> "") Then
                PatientId = patBll.PatientNumberConvert(PatientId)
            End If

            ' The status filter is the fixed literal "PendingAll". Rows are limited to the session
            ' user's code.
            AppTable = MyFb.GetFeedBackList(Session("UserCode"), StartDate, EndDate, Type, "PendingAll", PatientId, Flag)
            ' Hospital settings are read once, before the row loop, because every photo URL uses
            ' WebImagePath.
            HospSett = SettMngr.GetHospitalSettings()
            sbContent.AppendLine("<div id='DivDashBoardOP' class='LGShadow' style='width:100%;'>")
            If (Type = "O") Then
                sbContent.AppendLine("   <h1>Pending <span class='SelList'>Out Patient</span> Feedbacks </h1>")
            ElseIf (Type = "I") Then
                sbContent.AppendLine("   <h1>Pending <span class='SelList'>In Patient</span> Feedbacks </h1>")
            End If

            sbContent.AppendLine("   	<div id='DivOutPatListPending' style='height:390px'>")
            sbContent.AppendLine("    <table width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting' >")
            sbContent.AppendLine("    <thead>")
            sbContent.AppendLine("      <tr>")
            sbContent.AppendLine("        <th align='center'>Sl#</th>")
            sbContent.AppendLine("        <th>Patient ID</th>")
            sbContent.AppendLine("        <th>Patient Name</th>")
            sbContent.AppendLine("        <th>Age/Gender</th>")
            sbContent.AppendLine("        <th>Type</th>")
            ' Every conditional header here has a matching conditional cell in the row loop, so
            ' columns stay aligned.
            If (Type = "I") Then sbContent.AppendLine("        <th>IP No</th>")
            sbContent.AppendLine("        <th></th>")
            sbContent.AppendLine("        <th>Feedback Date</th>")
            If (Type = "O") Then
                sbContent.AppendLine("        <th>Consulting Date</th>")
            ElseIf (Type = "I") Then
                sbContent.AppendLine("        <th>Admitted Date</th>")
                sbContent.AppendLine("        <th>Discharge Date</th>")
            End If
            sbContent.AppendLine("        <th>Status</th>")
            sbContent.AppendLine("        <th width='5%'>&nbsp;</th>")
            sbContent.AppendLine("        <th>Close</th>")
            sbContent.AppendLine("        <th>&nbsp;</th>")
            sbContent.AppendLine("      </tr>")
            sbContent.AppendLine("     </thead>")
            sbContent.AppendLine("     <tbody >")

            ' Row drives both the Sl# column and the empty-result check after the loop.
            Row = 0
            For Each dr As DataRow In AppTable.Rows()
                Row = Row + 1
                sbContent.AppendLine("<tr>")
                sbContent.AppendLine("<td>" & Row & "</td>")
                sbContent.AppendLine("<td>" & HtmlText(dr("fb_PtNo")) & "</td>")
                '----------------------------------------------------------PHOTO-----------------------------------------------
                sbContent.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")
                ' A DBNull photo falls back to the bundled placeholder image. Otherwise the URL is
                ' WebImagePath plus "/PatientPhoto/" plus the stored file name.
                If IsDBNull(dr!PATIENTPHOTO) Then
                    sbContent.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                Else
                    sbContent.AppendLine("<img src='" & HospSett.WebImagePath & "/PatientPhoto/" & HtmlText(dr!PATIENTPHOTO) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                End If
                '------------------------------------------------------------------------------------------------------------------------
                sbContent.AppendLine(HtmlText(dr!fb_AliasName.ToString().Replace(".", "")) & ". " & HtmlText(dr!fb_PtName) & "</td>")
                ' Each age part is added only when it is present and positive. YearAge 3, MonthAge
                ' 0, DayAge 5 gives "3Y 5D", and all zeros give an empty age before the gender.
                Dim PatAge As String = ""
                If (Not IsDBNull(dr!YearAge) AndAlso dr!YearAge > 0) Then PatAge = "<span style='color:orangered;'>" & dr!YearAge & "</span>" & "Y "
                If (Not IsDBNull(dr!MonthAge) AndAlso dr!MonthAge > 0) Then PatAge += "<span style='color:orangered;'>" & dr!MonthAge & "</span>" & "M "
                If (Not IsDBNull(dr!DayAge) AndAlso dr!DayAge > 0) Then PatAge += "<span style='color:orangered;'>" & dr!DayAge & "</span>" & "D"
                sbContent.AppendLine("<td>" & PatAge & " / " & GetGender(dr("Sex")) & "</td>")
                sbContent.AppendLine("<td>" & HtmlText(dr("fb_Type")) & "</td>")
                If (Type = "I") Then sbContent.AppendLine("<td>" & HtmlText(dr("fb_IpNo")) & "</td>")
                sbContent.AppendLine("<td></td>")
                sbContent.AppendLine("<td>" & HtmlText(dr("fb_editDate")) & "</td>")

                If (Type = "O") Then
                    sbContent.AppendLine("<td>" & HtmlText(dr("consultOrDischDate")) & "</td>")
                ElseIf (Type = "I") Then
                    sbContent.AppendLine("<td>" & HtmlText(dr("fb_AdmnDate")) & "</td>")
                    sbContent.AppendLine("<td>" & HtmlText(dr("fb_DiscDate")) & "</td>")
                End If
                ' The checks run in a fixed order, so the first match wins. A row with
                ' fb_PendStatus "Y" shows Pending even if fb_CancStatus is also "Y". If none
                ' match, the row gets no status cell.
                If dr!fb_PendStatus = "Y" Then
                    sbContent.AppendLine("<td><div class='Completed RowLegend'>Pending</div></td>")
                ElseIf dr!fb_ActionStatus = "N" Then
                    sbContent.AppendLine("<td><div class='Reserved RowLegend'>Unverified</div></td>")
                ElseIf dr!fb_ActionStatus = "Y" Then
                    sbContent.AppendLine("<td><div class='Arrived RowLegend'>Verified</div></td>")
                ElseIf dr!fb_CancStatus = "Y" Then
                    sbContent.AppendLine("<td><div class='Consulted RowLegend'>Cancelled</div></td>")
                End If
                sbContent.AppendLine("<td></td>")
                sbContent.AppendLine("<td>  <input id='chkTick' class='chk' type='checkbox' style='border-left: 3px solid #F00; !important' /></td>")
                ' The hidden field places the row's fb_pfbSlNo beside its checkbox in the same
                ' row.
                sbContent.AppendLine("<td>   <input type ='hidden' id='hdnPfbSlNo' value='" & HtmlText(dr("fb_pfbSlNo")) & "' /></td>")


                sbContent.AppendLine("</tr>")
            Next
            ' The colspan matches the header count: 12 columns for "O" and 14 for "I", which adds
            ' IP No and two date columns in place of the consulting date. Any other type gets an
            ' empty row.
            If (Row = 0) Then
                sbContent.AppendLine("<tr>")
                If (Type = "O") Then sbContent.AppendLine("<td colspan='12' style='text-align:center'>No Feedbacks !</td>") Else If (Type = "I") Then sbContent.AppendLine("<td colspan='14' style='text-align:center'>No Feedbacks !</td>")
                sbContent.AppendLine("</tr>")
            End If
            sbContent.AppendLine("        </tbody></table>")
            sbContent.AppendLine("    </div>")
            sbContent.AppendLine(" </div>")
            ' Output is written only after the whole table is built. An exception anywhere above
            ' means nothing from this method reaches the response.
            Response.Write(sbContent.ToString)
        Catch ex As Exception
            Dim genFun As New GenFunction
            ' Failures are logged with the method name, message and request URL, then swallowed,
            ' so the caller receives an empty body.
            genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " + ex.Message & " Exception Path : " + Current.Request.RawUrl, ex)
        End Try
    End Sub
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        ' With addScriptTag, the script is wrapped in a jQuery document-ready handler so it runs
        ' after the DOM loads.
        If addScriptTag Then
            Script = "$(document).ready(function() {   " + Script + "});"
        End If
        ' The key combines the current second with Rnd(1500), which returns the next random value,
        ' so two registrations within the same second get distinct keys rather than one replacing
        ' the other.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType, DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
    End Sub


#End Region

End Class
