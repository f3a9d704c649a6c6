Imports Cylaza.Mediware.CAS.Domain
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization
Imports System.Data
Imports System.Web.HttpContext
Imports System
Imports System.IO
Imports System.Web
Imports System.Runtime.Caching
Imports System.Text

Partial Public Class PFAjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Writes one consolidated bill (opcslno) as a table with one row per procedure and a closing
    ''' Total row. The header is always written, so with no rows the caller still gets an empty
    ''' table, with no Total row. The whole table goes out in one Response.Write at the end, so an
    ''' exception at any point sends nothing and is only logged.
    ''' </summary>
    Private Sub OP_ConsoleBillDetail(ByVal opcslno As String)
        Dim sb As New System.Text.StringBuilder
        Dim BillListdt As New DataTable
        Dim opBill As New OPBillBLL
        Dim grossamt As Double = 0.0
        Dim disamt As Double = 0.0
        Dim refamt As Double = 0.0
        Dim netamt As Double = 0.0
        Try
            sb.AppendLine("<table border='0' cellspacing='0' cellpadding='4' class='CommonTable dataTable' style = 'margin-top: 1%; width:100%;'><thead> ")
            sb.AppendLine("<tr role='row'> <th class='TAL W2'  style ='width :8%;text-align:  left;'>Sl#</th><th class='TAL'  style ='width :8%;text-align:  left;'>Procedure</th><th class='TAR W10'  style ='width :8%;'>Gross Amt</th><th class='TAR W10'  style ='width :8%;'>Discount</th>")
            sb.AppendLine("<th class='TAR W10'  style ='width :8%;'>Refund</th><th class='TAR W10'  style ='width :8%;'> Net Amt</th></tr></thead><tbody>")
            BillListdt = opBill.GetConsoleBillDetail(opcslno)
            If (BillListdt.Rows.Count > 0) Then
                For i = 0 To BillListdt.Rows.Count - 1
                    ' The serial number is the row index plus one, so it starts at 1. The pre-wrap
                    ' style keeps the line breaks and runs of spaces in the procedure description.
                    sb.AppendLine("<tr><td class='TAL W2'>" & (i + 1).ToString() & "</td><td class='TAL' style='white-space: pre-wrap;'>" & BillListdt.Rows(i)("PCC_DESC").ToString() & "</td>")
                    ' An empty cell, which is how DBNull reads after ToString, counts as 0 before
                    ' it is formatted to decimalCount places. For example, an OPDN_DISCOUNT of
                    ' DBNull becomes "" and then 0, which shows as "0.00" when decimalCount is 2.
                    ' IIf evaluates both branches, but both are plain values here, so nothing
                    ' extra runs.
                    sb.AppendLine("<td class='TAR W10'>" & FormatNumber(IIf(BillListdt.Rows(i)("gross").ToString() <> "", BillListdt.Rows(i)("gross").ToString(), 0), decimalCount) & "</td><td class='TAR W10' >" & FormatNumber(IIf(BillListdt.Rows(i)("OPDN_DISCOUNT").ToString() <> "", BillListdt.Rows(i)("OPDN_DISCOUNT").ToString(), 0), decimalCount) & "</td>")
                    sb.AppendLine("<td class='TAR W10'>" & FormatNumber(IIf(BillListdt.Rows(i)("OPDN_REFUND").ToString() <> "", BillListdt.Rows(i)("OPDN_REFUND").ToString(), 0), decimalCount) & "</td>")
                    sb.AppendLine("<td class='TAR W10' >" & FormatNumber(IIf(BillListdt.Rows(i)("net").ToString() <> "", BillListdt.Rows(i)("net").ToString(), 0), decimalCount) & "</td></tr>")
                    grossamt += Convert.ToDouble(IIf(BillListdt.Rows(i)("gross").ToString() <> "", BillListdt.Rows(i)("gross").ToString(), 0))
                    disamt += Convert.ToDouble(IIf(BillListdt.Rows(i)("OPDN_DISCOUNT").ToString() <> "", BillListdt.Rows(i)("OPDN_DISCOUNT").ToString(), 0))
                    refamt += Convert.ToDouble(IIf(BillListdt.Rows(i)("OPDN_REFUND").ToString() <> "", BillListdt.Rows(i)("OPDN_REFUND").ToString(), 0))
                    netamt += Convert.ToDouble(IIf(BillListdt.Rows(i)("net").ToString() <> "", BillListdt.Rows(i)("net").ToString(), 0))
                Next
                ' The first cell spans the Sl# and Procedure columns (colspan 2), so the four sums
                ' line up under Gross, Discount, Refund and Net.
                sb.AppendLine("<tr><td  class='TAL W2' colspan='2' style ='padding-left :8%;font-size:13px;font-weight:bold;'>Total </td><td class='TAR W10' >" & FormatNumber(grossamt, decimalCount) & "</td><td class='TAR W10' >" & FormatNumber(disamt, decimalCount) & "</td><td class='TAR W10' >" & FormatNumber(refamt, decimalCount) & "</td><td class='TAR W10' >" & FormatNumber(netamt, decimalCount) & "</td></tr>")
            End If
            sb.AppendLine("</tbody></table>")
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the policy pick-list for sWord. The insurance code, the TPA code and the TPA flag
    ''' come from the request, not from parameters, so the caller must send them in the query or
    ''' form. With no rows the body is empty.
    ''' </summary>
    Private Sub PolicyNameList(ByVal sWord As String)
        Dim objGen As New GenFunction
        Dim objpo As New RegistrationBLL
        Dim dtinvitem As New DataTable
        Dim strList As New System.Text.StringBuilder
        Try
            Dim inscode As String
            Dim tpacode As String
            inscode = Request("INSCODE")
            ' In VB, comparing a String to Nothing is also true for "", so both a missing TPACODE
            ' and an empty one become "". In the same way, a missing or empty TPA becomes "N" on
            ' the next line.
            tpacode = IIf(Request("TPACODE") = Nothing, "", Request("TPACODE"))
            dtinvitem = objpo.GetPolicy(inscode, tpacode, sWord, "", IIf(Request("TPA") = Nothing, "N", Request("TPA")))
            If dtinvitem.Rows.Count > 0 Then
                strList.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dtinvitem.Rows
                ' Chr(34) supplies the double quotes around the onclick attribute. Each item hands
                ' the code, the name and the copay flag to InsertPolicyName, in that order.
                strList.AppendLine("<li><a href='javascript:void(0)' onclick=" & Chr(34) & "javascript:InsertPolicyName('" & JsArg(dr("PO_CODE")) & "','" & JsArg(dr("POC_NAME")) & "','" & JsArg(dr("PO_COPAYFORALL")) & "');" & Chr(34) & ">" & HighlightMatch(dr("POC_NAME").ToString(), sWord) & "</a></li>")
            Next
            If dtinvitem.Rows.Count > 0 Then
                strList.AppendLine("</Ul>")
            End If
            Response.Write(strList.ToString())
        Catch ex As Exception
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes two tables of one day's visits: arrived visits (status P) in a visible div and
    ''' consulted visits (status C) in a hidden div. The markup is built as text and sent in a
    ''' single write at the end, so a failure in either loop sends neither table.
    ''' </summary>
    Private Sub OP_VisitList(ByVal mhcode As String, ByVal opdcode As String, ByVal vscstatus As String, ByVal appdate As Date)
        Dim objGen As New GenFunction
        Dim objconsult As New OpConsultBLL
        Dim dtdocclinic As New DataTable
        Dim dtpat As New DataTable
        Dim strList As New System.Text.StringBuilder
        Try
            ' The same appdate is passed as both the start and the end, which limits the list to
            ' that single day. The session's UserCode is passed through with it.
            dtdocclinic = objconsult.GetOutPatientListconsulting("0", appdate, appdate, Session("UserCode"))
            strList.AppendLine("<div id='arrivedDiv'>")
            strList.AppendLine(" <asp:UpdatePanel ID='UpdatePanel1' runat='server'><ContentTemplate><div class='spacerdiv'></div>")
            strList.AppendLine("<asp:Repeater ID='rptconsultroom' runat='server'><HeaderTemplate>")
            strList.AppendLine("<table id='consulttbl' class='CommonTable dataTable' cellpadding='0' cellspacing='0' style='width:100%'><thead><tr><th >Patient Name</th><th >Age</th><th >Gender</th><th >Address</th><th >Doctor</th><th></th></tr></thead><tbody></HeaderTemplate><ItemTemplate>")
            For Each c As DataRow In dtdocclinic.Rows
                ' Only P rows go into this table and only C rows into the second one. A visit with
                ' any other status appears in neither.
                If c("VSC_STATUS") = "P" Then
                    Dim gender As String = ""
                    ' The codes M, F, T and O map to words. Any other code, or an empty one,
                    ' leaves the Gender cell blank.
                    If c("PTC_SEX") = "M" Then
                        gender = "Male"
                    ElseIf c("PTC_SEX") = "F" Then
                        gender = "Female"
                    ElseIf c("PTC_SEX") = "T" Then
                        gender = "Transgender"
                    ElseIf c("PTC_SEX") = "O" Then
                        gender = "Other"
                    End If
                    ' Pat_details runs once per listed visit. The address comes from its first
                    ' row, so a patient with no details row makes Rows(0) throw, and the whole
                    ' response is lost and only logged.
                    dtpat = objconsult.Pat_details(c("PT_NO"))
                    strList.AppendLine("<tr>")
                    strList.AppendLine("<td style='overflow:  hidden;  text-overflow: ellipsis;max-width: 80px;white-space: nowrap;' title='" & HtmlText(c("SAC_ALIAS") & " " & c("PATIENTNAME")) & "'>")
                    strList.AppendLine(HtmlText(c("SAC_ALIAS") & " " & c("PATIENTNAME")) + "</td>")
                    strList.AppendLine("<td >" + c("PTN_YEARAGE").ToString() + "</td>")
                    strList.AppendLine("<td >" + gender + "</td>")
                    strList.AppendLine("<td style='overflow:  hidden;  text-overflow: ellipsis;max-width: 80px;white-space: nowrap;'>" + dtpat.Rows(0)("PTC_LOADD1").ToString() + IIf(dtpat.Rows(0)("PTC_LOADD2").ToString() <> "", ",", "") + dtpat.Rows(0)("PTC_LOADD2").ToString() + IIf(dtpat.Rows(0)("PTC_LOADD3").ToString() <> "", ",", "") + dtpat.Rows(0)("PTC_LOADD3").ToString() + "</td>")
                    strList.AppendLine("<td style='overflow:  hidden;  text-overflow: ellipsis;max-width: 80px;white-space: nowrap;'>" + "Dr." + c("DOC_NAME").ToString() + "</td>")
                    strList.AppendLine("<td><input id='patconsbtn' type='button' value='Select' class='NewButton' style='float:  left; margin:1px;'/>")
                    ' The hidden inputs carry the visit serial, the doctor code and the patient
                    ' number for the row's Select button. The same ids are written on every row.
                    strList.AppendLine("<input type='hidden' runat='server' value='" + HtmlText(c("VSC_SLNO")) + "' id='VSC_SLNOhidden'/>")
                    strList.AppendLine("<input type='hidden' runat='server' value='" + c("DO_CODE") + "' id='DO_CODEhidden'/>")
                    strList.AppendLine("<input type='hidden' runat='server' value='" + c("PT_NO") + "' id='PT_NOhidden'/></td>")
                    strList.AppendLine("</tr>")
                End If
            Next
            strList.AppendLine("</ItemTemplate><FooterTemplate></tbody></table></FooterTemplate></asp:Repeater></ContentTemplate></asp:UpdatePanel></div>")
            ' The consulted list starts hidden (display:none). It uses the same columns and row
            ' layout as the arrived list.
            strList.AppendLine("<div id='consultedDiv' style='display:none'>")
            strList.AppendLine(" <asp:UpdatePanel ID='UpdatePanel2' runat='server'><ContentTemplate><div class='spacerdiv'></div>")
            strList.AppendLine("<asp:Repeater ID='rptconsultroom2' runat='server'><HeaderTemplate>")
            strList.AppendLine("<table id='consulttbl2' class='CommonTable dataTable' cellpadding='0' cellspacing='0' style='width:100%'><thead><tr><th >Patient Name</th><th >Age</th><th >Gender</th><th >Address</th><th>Doctor</th><th></th></tr></thead><tbody></HeaderTemplate><ItemTemplate>")
            For Each c As DataRow In dtdocclinic.Rows
                Dim gender As String = ""
                If c("VSC_STATUS") = "C" Then
                    ' Here Pat_details is called before gender is worked out. The address then
                    ' depends on the same first-row rule as in the arrived loop.
                    dtpat = objconsult.Pat_details(c("PT_NO"))
                    If c("PTC_SEX") = "M" Then
                        gender = "Male"
                    ElseIf c("PTC_SEX") = "F" Then
                        gender = "Female"
                    ElseIf c("PTC_SEX") = "T" Then
                        gender = "Transgender"
                    ElseIf c("PTC_SEX") = "O" Then
                        gender = "Other"
                    End If
                    strList.AppendLine("<tr>")
                    strList.AppendLine("<td style='overflow:  hidden;  text-overflow: ellipsis;max-width: 80px;white-space: nowrap;' title='" & HtmlText(c("SAC_ALIAS") & " " & c("PATIENTNAME")) & "'>")
                    strList.AppendLine(HtmlText(c("SAC_ALIAS") & " " & c("PATIENTNAME")) + "</td>")
                    strList.AppendLine("<td >" + c("PTN_YEARAGE").ToString() + "</td>")
                    strList.AppendLine("<td >" + gender + "</td>")
                    strList.AppendLine("<td style='overflow:  hidden;  text-overflow: ellipsis;max-width: 80px;white-space: nowrap;'>" + dtpat.Rows(0)("PTC_LOADD1").ToString() + IIf(dtpat.Rows(0)("PTC_LOADD2").ToString() <> "", ",", "") + dtpat.Rows(0)("PTC_LOADD2").ToString() + IIf(dtpat.Rows(0)("PTC_LOADD3").ToString() <> "", ",", "") + dtpat.Rows(0)("PTC_LOADD3").ToString() + "</td>")
                    strList.AppendLine("<td style='overflow:  hidden;  text-overflow: ellipsis;max-width: 80px;white-space: nowrap;'>" + "Dr." + c("DOC_NAME").ToString() + "</td>")
                    strList.AppendLine("<td><input  id='consultedbtn2' type='button' value='Select' class='NewButton' style='float:  left; margin:1px; '/>")
                    strList.AppendLine("<input type='hidden' runat='server' value='" + HtmlText(c("VSC_SLNO")) + "' id='VSC_SLNOhidden'/>")
                    strList.AppendLine("<input type='hidden' runat='server' value='" + c("DO_CODE") + "' id='DO_CODEhidden'/>")
                    strList.AppendLine("<input type='hidden' runat='server' value='" + c("PT_NO") + "' id='PT_NOhidden'/></td>")
                    strList.AppendLine("</tr>")
                End If
            Next
            strList.AppendLine("</ItemTemplate><FooterTemplate></tbody></table></FooterTemplate></asp:Repeater></ContentTemplate></asp:UpdatePanel></div>")
            Response.Write(strList.ToString())
        Catch ex As Exception
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the nationality pick-list for sWord. Each item passes the code and then the name to
    ''' InsertFNationality. With no rows the body is empty.
    ''' </summary>
    Private Sub OP_NationalityList(ByVal sWord As String)
        Dim objGen As New GenFunction
        Dim objuidetls As New SettingsBLL
        Dim dt As New DataTable
        Dim sb As New System.Text.StringBuilder
        Try
            dt = objuidetls.GetNationality(sWord, "T", "")
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=" & Chr(34) & "javascript:InsertFNationality('" & JsArg(dr("NC_CODE")) & "','" & JsArg(dr("NCC_NATION")) & "');" & Chr(34) & ">" & HighlightMatch(dr("NCC_NATION").ToString(), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
End Class
