Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Services

Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain

Partial Public Class PFAjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Turns a hospital code and a date range into an HTML bill table and writes it to the
    ''' response. Each row is read by column name, so the returned table must carry PT_NO, RPC_SLNO,
    ''' RP_NO, RPD_DATE, RPC_CACR, PTC_PATIENTIMAGENAME, SA_CODE, PTC_PTNAME, TotAmount, USC_NAME
    ''' and RPC_CANCEL. An empty result writes the header and an empty body, with no placeholder
    ''' row.
    ''' </summary>
    Private Sub OP_BillingList(ByVal mhcode As String, ByVal Fdate As String, ByVal Tdate As String)
        ' DBO parses both dates and also writes the log entry in the catch block, so it is created
        ' before the Try.
        Dim DBO As New GenFunction
        Dim DT As New DataTable
        Dim DR As DataRow

        Dim Sb As New System.Text.StringBuilder
        Dim TotCount As Integer
        Dim FDt, TDt As DateTime
        Dim OBbll As New OPBillBLL
        TotCount = 0
        ' Only WebImagePath is read from these settings below. Amounts are rounded with
        ' decimalCount, not with a value from this object.
        Dim ObjparameterDTO As New HospitalSettingsDto
        Try
            ' Settings are loaded before any HTML is built, so a failure here is logged and
            ' nothing at all is written.
            ObjparameterDTO = New SettingsBLL().GetHospitalSettings()

            Sb.AppendLine("<div id='DivDashBoardIP' class='LGShadow' style='width:99%;'>")

            ' Both dates must be in dd/MM/yyyy form, e.g. 05/03/2024 is 5 March.
            DBO.ConvertToDate(Fdate, FDt, "dd/MM/yyyy")
            DBO.ConvertToDate(Tdate, TDt, "dd/MM/yyyy")
            ' Only the hospital code and the two parsed dates reach the query. They go in as typed
            ' arguments, not as a WHERE fragment like the one OP_Search builds.
            DT = OBbll.Get_BillList(mhcode, FDt, TDt)

            Sb.AppendLine("   	<div id='DivInPatListPending' style='width: 99.5%;'>")
            Sb.AppendLine("    <table id='tblIpList' width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable'>")
            Sb.AppendLine("    <thead>")
            Sb.AppendLine("      <tr>")
            Sb.AppendLine("        <th>Sl#</th>")
            Sb.AppendLine("        <th>Bill#</th>")
            Sb.AppendLine("        <th>Bill Date</th>")
            Sb.AppendLine("        <th>Type</th>")
            Sb.AppendLine("        <th>Patient ID</th>")
            Sb.AppendLine("        <th>Patient Name </th>")
            Sb.AppendLine("        <th style='text-align: right;'>Amount</th>")
            Sb.AppendLine("        <th style='text-align: center;'>User</th>")
            Sb.AppendLine("        <th style='text-align: center;'>Status</th>")
            Sb.AppendLine("      </tr>")
            Sb.AppendLine("     </thead>")
            Sb.AppendLine("     <tbody>")
            ' TotCount is both the visible serial number and the row count. It reaches 1 on the
            ' first row, so three rows show 1, 2 and 3.
            TotCount = 0
            ' Rows are written in the order Get_BillList returns them, and nothing is sorted here.
            For Each DR In DT.Rows
                TotCount = TotCount + 1
                ' data-ptno carries the patient number on the row for script on the page.
                Sb.AppendLine("<tr data-ptno='" & HttpUtility.HtmlAttributeEncode(Convert.ToString(DR("PT_NO"))) & "'>")
                ' The hidden input keeps the bill's RPC_SLNO beside the serial number, so script
                ' on the page can tell which bill a row stands for. The value is attribute-encoded
                ' because it sits inside quotes.
                Sb.AppendLine("<td>" & TotCount & "  <input type='hidden' runat='server' id='rpthidrpcslno' value='" & HttpUtility.HtmlAttributeEncode(Convert.ToString(DR("RPC_SLNO"))) & "' /> </td>")
                Sb.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(DR("RP_NO"))) & "</td>")
                Sb.AppendLine("<td>" & HttpUtility.HtmlEncode(DR("RPD_DATE").ToString()) & "</td>")
                ' Unknown type codes fall through to an empty cell rather than failing.
                If DR("RPC_CACR") = "O" Then
                    ' The codes map to the same labels as OP_Search, except "I". OP_Search shows
                    ' "I" as Inpatient Credit, but it is not listed here and falls to the empty
                    ' cell.
                    Sb.AppendLine("<td> OP-Credit </td>")
                ElseIf DR("RPC_CACR") = "R" Then
                    Sb.AppendLine("<td> Credit </td>")
                ElseIf DR("RPC_CACR") = "C" Then
                    Sb.AppendLine("<td> Cash </td>")
                ElseIf DR("RPC_CACR") = "M" Then
                    Sb.AppendLine("<td> Complimentary </td>")
                Else
                    Sb.AppendLine("<td></td>")
                End If
                Sb.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(DR("PT_NO"))) & "</td>")
                Sb.AppendLine("<td style='font-weight:bold;vertical-align:middle; max-width:30px' class='PInfoTd' valign='middle'>")
                ' A DBNull image name shows the placeholder. A non-null empty name still takes the
                ' other branch and builds a src ending in "/PatientPhoto/".
                If IsDBNull(DR("PTC_PATIENTIMAGENAME")) Then
                    Sb.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                Else
                    ' WebImagePath, the folder and the file name are encoded together as one
                    ' attribute value, so quotes in the stored name are encoded inside the src
                    ' attribute.
                    Sb.AppendLine("<img src='" & HttpUtility.HtmlAttributeEncode(ObjparameterDTO.WebImagePath & "/PatientPhoto/" & Convert.ToString(DR("PTC_PATIENTIMAGENAME"))) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                End If

                ' Dots are stripped from SA_CODE before ". " is added, so "Mr." and "Mr" both show
                ' as "Mr. " before the name.
                Sb.AppendLine(HttpUtility.HtmlEncode(DR("SA_CODE").ToString().Replace(".", "")) & ". " & HttpUtility.HtmlEncode(Convert.ToString(DR("PTC_PTNAME"))) & "</td>")
                ' A null TotAmount makes CDec throw; the catch then logs it and the page gets no
                ' table for the whole range.
                Sb.AppendLine("<td style='text-align: right;'>" & FormatNumber(CDec(DR("TotAmount")), decimalCount) & "</td>")
                ' USC_NAME fills the User column and is HTML-encoded like the other text cells.
                Sb.AppendLine("<td align='center'>" & HttpUtility.HtmlEncode(Convert.ToString(DR("USC_NAME"))) & "</td>")
                ' The DBNull check must stay first; only "C" and "P" show a status, and any other
                ' value leaves the cell empty.
                If IsDBNull(DR("RPC_CANCEL")) Then
                    Sb.AppendLine("<td align='center' style='color:red'></td>")
                ElseIf DR("RPC_CANCEL") = "C" Then
                    Sb.AppendLine("<td align='center' style='color:red'> Cancelled </td>")
                ElseIf DR("RPC_CANCEL") = "P" Then
                    Sb.AppendLine("<td align='center' style='color:red'> Unsettled </td>")
                Else
                    Sb.AppendLine("<td align='center' style='color:red'></td>")
                End If

            Next
            Sb.AppendLine("        </tbody>")
            Sb.AppendLine("</table>")
            Sb.AppendLine("    </div>")
            Sb.AppendLine(" </div>")
            Sb.AppendLine("     </div>")
            Sb.AppendLine(" </div> ")
            ' The fragment goes to the response only after every row is built, so an exception
            ' partway through sends nothing and is only logged.
            Response.Write(Sb.ToString())

        Catch ex As Exception
            ' Errors are logged together with the raw request URL, and the caller receives
            ' whatever was written before the failure, which here is nothing.
            DBO.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds the same table for refunds through Get_BillRefundList, with the same date parsing and
    ''' layout. It differs by reading RF_NO, RFD_DATE, RFC_CACR, RFC_CANCEL and PTC_NAME, by showing
    ''' net plus tax as the amount, and by adding a "No Bills Found" row when nothing is returned.
    ''' </summary>
    Private Sub OP_BillingRefundList(ByVal mhcode As String, ByVal Fdate As String, ByVal Tdate As String)
        Dim DBO As New GenFunction
        Dim DT As New DataTable
        Dim DR As DataRow

        Dim Sb As New System.Text.StringBuilder
        Dim TotCount As Integer
        Dim FDt, TDt As DateTime
        Dim OBbll As New OPBillBLL
        TotCount = 0
        Dim ObjparameterDTO As New HospitalSettingsDto
        Try
            ObjparameterDTO = New SettingsBLL().GetHospitalSettings()

            Sb.AppendLine("<div id='DivDashBoardIP' class='LGShadow' style='width: 100% !important;box-sizing:border-box;padding:0px;margin:0px;margin-top:3px;'>")

            DBO.ConvertToDate(Fdate, FDt, "dd/MM/yyyy")
            DBO.ConvertToDate(Tdate, TDt, "dd/MM/yyyy")
            ' The inputs are the same as for the bill list, but the rows come from the refund
            ' query.
            DT = OBbll.Get_BillRefundList(mhcode, FDt, TDt)

            Sb.AppendLine("   	<div id='DivInPatListPending' style='width: 100%;box-sizing:border-box;'>")
            Sb.AppendLine("    <table id='tblIpList' width='100%'  border='0' cellspacing='0' cellpadding='0' class='CommonTable'>")
            Sb.AppendLine("    <thead>")
            Sb.AppendLine("      <tr>")
            Sb.AppendLine("        <th>Sl#</th>")
            Sb.AppendLine("        <th>Refund#</th>")
            Sb.AppendLine("        <th>Bill Date</th>")
            Sb.AppendLine("        <th>Type</th>")
            Sb.AppendLine("        <th>Patient ID</th>")
            Sb.AppendLine("        <th>Patient Name </th>")
            Sb.AppendLine("        <th style='text-align: right;'>Amount</th>")
            Sb.AppendLine("        <th style='text-align: center;'>User</th>")
            Sb.AppendLine("        <th style='text-align: center;'>Status</th>")
            Sb.AppendLine("      </tr>")
            Sb.AppendLine("     </thead>")
            Sb.AppendLine("     <tbody>")
            TotCount = 0
            For Each DR In DT.Rows
                TotCount = TotCount + 1
                Sb.AppendLine("<tr data-ptno='" & HttpUtility.HtmlAttributeEncode(Convert.ToString(DR("PT_NO"))) & "'>")
                ' Each row carries two hidden values, both attribute-encoded: RFC_SLNO for the
                ' refund and RPC_SLNO for the bill it belongs to.
                Sb.AppendLine("<td>" & TotCount & "  <input type='hidden' runat='server' id='rpthidrfcslno' value='" & HttpUtility.HtmlAttributeEncode(Convert.ToString(DR("RFC_SLNO"))) & "' /> <input type='hidden' runat='server' id='rpthidrpcslno' value='" & HttpUtility.HtmlAttributeEncode(Convert.ToString(DR("RPC_SLNO"))) & "' /> </td>")
                Sb.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(DR("RF_NO"))) & "</td>")
                ' The refund date is always shown as dd/MM/yyyy. The bill list instead shows
                ' RPD_DATE through ToString, which follows the server culture.
                Sb.AppendLine("<td>" & Convert.ToDateTime(DR("RFD_DATE")).Date.ToString("dd/MM/yyyy") & "</td>")
                ' The code-to-label mapping matches the bill list but reads RFC_CACR, so "I" again
                ' gives an empty cell.
                If DR("RFC_CACR") = "O" Then
                    Sb.AppendLine("<td> OP-Credit </td>")
                ElseIf DR("RFC_CACR") = "R" Then
                    Sb.AppendLine("<td> Credit </td>")
                ElseIf DR("RFC_CACR") = "C" Then
                    Sb.AppendLine("<td> Cash </td>")
                ElseIf DR("RFC_CACR") = "M" Then
                    Sb.AppendLine("<td> Complimentary </td>")
                Else
                    Sb.AppendLine("<td></td>")
                End If
                Sb.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(DR("PT_NO"))) & "</td>")
                Sb.AppendLine("<td style='font-weight:bold;vertical-align:middle; max-width:30px' class='PInfoTd' valign='middle'>")
                If IsDBNull(DR("PTC_PATIENTIMAGENAME")) Then
                    Sb.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                Else
                    Sb.AppendLine("<img src='" & HttpUtility.HtmlAttributeEncode(ObjparameterDTO.WebImagePath & "/PatientPhoto/" & Convert.ToString(DR("PTC_PATIENTIMAGENAME"))) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                End If

                ' The name comes from PTC_NAME here, while the bill list reads PTC_PTNAME. Each
                ' query must therefore return the column its own method expects.
                Sb.AppendLine(HttpUtility.HtmlEncode(DR("SA_CODE").ToString().Replace(".", "")) & ". " & HttpUtility.HtmlEncode(Convert.ToString(DR("PTC_NAME"))) & "</td>")
                ' The amount shown is the net amount plus tax, e.g. 100.00 net and 5.00 tax show
                ' as 105 at zero decimals. A null in either column makes CDec throw, and then only
                ' the log entry is written.
                Sb.AppendLine("<td style='text-align: right;'>" & FormatNumber(CDec(DR("RFN_NETAMT")) + CDec(DR("RFN_TOTTAX")), decimalCount) & "</td>")
                Sb.AppendLine("<td align='center'>" & HttpUtility.HtmlEncode(Convert.ToString(DR("USC_NAME"))) & "</td>")
                ' The status mapping matches the bill list but reads RFC_CANCEL. Null and unknown
                ' values both give the empty red cell.
                If IsDBNull(DR("RFC_CANCEL")) Then
                    Sb.AppendLine("<td align='center' style='color:red'></td>")
                ElseIf DR("RFC_CANCEL") = "C" Then
                    Sb.AppendLine("<td align='center' style='color:red'> Cancelled </td>")
                ElseIf DR("RFC_CANCEL") = "P" Then
                    Sb.AppendLine("<td align='center' style='color:red'> Unsettled </td>")
                Else
                    Sb.AppendLine("<td align='center' style='color:red'></td>")
                End If

            Next
            Sb.AppendLine("        </tbody>")
            ' The placeholder row spans all nine columns of the header.
            If TotCount = 0 Then
                Sb.AppendLine("<tr>")
                Sb.AppendLine("<td colspan='9' style='text-align:center'>No Bills Found</td>")
                Sb.AppendLine("</tr>")
            End If
            Sb.AppendLine("</table>")
            Sb.AppendLine("    </div>")
            Sb.AppendLine(" </div>")
            Sb.AppendLine("     </div>")
            Sb.AppendLine(" </div> ")
            Response.Write(Sb.ToString())

        Catch ex As Exception
            DBO.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Looks up TPA entries matching the typed word and writes them as a clickable list for an
    ''' autocomplete box. Each entry passes TPACode, TPAName, SCHEME and TPASchemeCode, in that
    ''' order, to InsertTPAName on the page, so the page function must take its arguments in the
    ''' same order.
    ''' </summary>
    Private Sub OP_GetTPAName(ByVal sWord As String)
        Dim DBO As New GenFunction
        Dim SB As Text.StringBuilder
        Dim REGbll As New RegistrationBLL
        Dim DT As New DataTable
        SB = New System.Text.StringBuilder()
        Dim DR As DataRow
        Try

            ' The typed word goes unchanged to GetTPANameOP, which decides how it is matched.
            DT = REGbll.GetTPANameOP(sWord)

            ' The list wrapper is written only when rows exist, so no match gives an empty
            ' response.
            If DT.Rows.Count > 0 Then SB.AppendLine("<Ul>")
            For Each DR In DT.Rows
                ' Every value in onclick passes through JsArg, and the visible name passes through
                ' HighlightMatch, so row data is always encoded before it reaches the page.
                SB.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertTPAName('" & JsArg(DR("TPACode")) & "','" & JsArg(DR("TPAName")) & "','" & JsArg(DR("SCHEME")) & "','" & JsArg(DR("TPASchemeCode")) & "');"">" & HighlightMatch(DR("TPAName").ToString(), sWord) & "</a></li>")
            Next
            If DT.Rows.Count > 0 Then SB.AppendLine("</Ul>")

            ' The reply is written once, at the end. An exception in the loop, such as a missing
            ' column, leaves only the log entry.
            Response.Write(SB.ToString)
        Catch ex As Exception
            DBO.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Looks up taluks for the typed word and writes them as a list. Each entry calls InsertTaluk
    ''' with six arguments in this order: taluk code and description, district code and description,
    ''' and state code and description.
    ''' </summary>
    Private Sub GetTaluk(ByVal sWord As String)
        Dim DBO As New GenFunction
        Dim SB As Text.StringBuilder
        Dim REGbll As New RegistrationBLL
        Dim DT As New DataTable
        SB = New System.Text.StringBuilder()
        Dim DR As DataRow
        Try

            ' Passes 50 as the second argument, where GetPrTaluk passes 0.
            DT = REGbll.GetTaluk(sWord, 50)

            ' There are three outcomes. Rows give a list. No rows with an empty word give a
            ' one-item "No Data Found" list, closed at once. No rows with a non-empty word, for
            ' example "xyz" with no match, write an empty response.
            If DT.Rows.Count > 0 Then
                SB.AppendLine("<Ul>")
            ElseIf DT.Rows.Count = 0 And sWord = "" Then
                SB.AppendLine("<Ul>")
                SB.AppendLine("<li><a><span id='spnError' style='color:red'>No Data Found</span></a></li>")
                SB.AppendLine("</Ul>")
            End If
            For Each DR In DT.Rows
                ' DataRow lookup by name ignores case when the name is unique, so TKC_DESC and
                ' Tkc_Desc read the same column.
                SB.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertTaluk('" & JsArg(DR("Tk_Code")) & "','" & JsArg(DR("Tkc_Desc")) & "','" & JsArg(DR("Dt_Code")) & "','" & JsArg(DR("Dt_Desc")) & "','" & JsArg(DR("St_Code")) & "','" & JsArg(DR("St_Desc")) & "');"">" & HighlightMatch(DR("TKC_DESC").ToString(), sWord) & "</a></li>")
            Next
            ' The closing tag is written only when rows exist, because the empty-word branch above
            ' writes its own.
            If DT.Rows.Count > 0 Then SB.AppendLine("</Ul>")

            Response.Write(SB.ToString)
        Catch ex As Exception
            DBO.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Runs the same lookup and builds the same list as GetTaluk, but the entries call
    ''' InsertPrTaluk, so the chosen taluk goes to a different handler on the page.
    ''' </summary>
    Private Sub GetPrTaluk(ByVal sWord As String)
        Dim DBO As New GenFunction
        Dim SB As Text.StringBuilder
        Dim REGbll As New RegistrationBLL
        Dim DT As New DataTable
        SB = New System.Text.StringBuilder()
        Dim DR As DataRow
        Try

            DT = REGbll.GetTaluk(sWord, 0)

            ' Unlike GetTaluk, an empty result always gives the "No Data Found" list, whatever was
            ' typed.
            If DT.Rows.Count > 0 Then
                SB.AppendLine("<Ul>")
                ' The loop runs only inside the rows branch, so each opening tag is matched by a
                ' closing one.
                For Each DR In DT.Rows
                    SB.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertPrTaluk('" & JsArg(DR("Tk_Code")) & "','" & JsArg(DR("Tkc_Desc")) & "','" & JsArg(DR("Dt_Code")) & "','" & JsArg(DR("Dt_Desc")) & "','" & JsArg(DR("St_Code")) & "','" & JsArg(DR("St_Desc")) & "');"">" & HighlightMatch(DR("TKC_DESC").ToString(), sWord) & "</a></li>")
                Next
                SB.AppendLine("</Ul>")
            Else
                SB.AppendLine("<Ul>")
                SB.AppendLine("<li><a><span id='spnError' style='color:red'>No Data Found</span></a></li>")
                SB.AppendLine("</Ul>")
            End If

            Response.Write(SB.ToString)
        Catch ex As Exception
            DBO.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try


    End Sub
End Class
