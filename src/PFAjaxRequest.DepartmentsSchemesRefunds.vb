Imports System.Web.Script.Serialization
Imports Cylaza.Mediware.Core.GenFunction
Imports Cylaza.Mediware.Core.CommonBLL

Partial Class PFAjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The number of decimal places that FormatNumber uses for amounts in the consolidated bill and
    ''' refund tables. As an Integer field it is 0 until it is assigned, and then amounts show with
    ''' no decimals. With 2, an amount of 1234.5 shows as "1,234.50" under a culture that groups
    ''' digits with commas.
    ''' </summary>
    Private decimalCount As Integer

    ''' <summary>
    ''' Builds the department pick-list of mhCode for sWord. ctrlId is read from the request and
    ''' added as a fourth InsertDepartment argument only when it is present.
    ''' </summary>
    Private Sub GetDepartment(ByVal mhCode As String, Optional ByVal sWord As String = "")

        Dim dtDoctors As New DataTable
        Dim sb As New Text.StringBuilder
        Dim sctrlId As String = ""
        Try
            Dim obj As New Cylaza.Mediware.CAS.Domain.RegistrationBLL
            dtDoctors = obj.GetDoctorDepartments(mhCode, sWord)

            If Not IsNothing(Request.Item("ctrlId")) Then
                sctrlId = Request.Item("ctrlId")
            End If

            If dtDoctors.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If

            For Each r As DataRow In dtDoctors.Rows
                If Not String.IsNullOrEmpty(sctrlId) Then
                    ' The description passed to the handler is upper-cased, while HighlightMatch
                    ' receives it in its stored case.
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDepartment('" & JsArg(r("DPC_DESC").ToString().ToUpper()) & "','" & JsArg(r("DP_CODE")) & "','" & JsArg(r("DPC_PTNOSTARTCHAR")) & "','" & JsArg(sctrlId) & "');"">" & HighlightMatch(r("DPC_DESC").ToString(), sWord) & "</a></li>")
                Else
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDepartment('" & JsArg(r("DPC_DESC").ToString().ToUpper()) & "','" & JsArg(r("DP_CODE")) & "','" & JsArg(r("DPC_PTNOSTARTCHAR")) & "');"">" & HighlightMatch(r("DPC_DESC").ToString(), sWord) & "</a></li>")
                End If

            Next

            If dtDoctors.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If

            Response.Write(sb.ToString)

        Catch ex As Exception
            Dim objErr As New GenFunction
            objErr.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Builds the consult-department pick-list. sFrom is trimmed first, so " KR2 " still counts as
    ''' KR2. Only KR2 changes the handler, to InsertDepartment2. KR, the default "" and any other
    ''' value all produce the same InsertDepartment item.
    ''' </summary>
    Private Sub GetConsultDepartment(ByVal mhCode As String, Optional ByVal sWord As String = "", Optional ByVal sFrom As String = "")

        Dim dtDoctors As New DataTable
        Dim sb As New Text.StringBuilder
        Try
            Dim obj As New Cylaza.Mediware.CAS.Domain.RegistrationBLL
            dtDoctors = obj.GetConsultDepartments(mhCode, sWord)

            If dtDoctors.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If

            For Each r As DataRow In dtDoctors.Rows
                If sFrom.Trim = "KR" Then
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDepartment('" & JsArg(r("DPC_DESC").ToString().ToUpper()) & "','" & JsArg(r("DP_CODE")) & "','" & JsArg(r("DPC_PTNOSTARTCHAR")) & "');"">" & HighlightMatch(r("DPC_DESC").ToString(), sWord) & "</a></li>")
                ElseIf sFrom.Trim = "KR2" Then
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDepartment2('" & JsArg(r("DPC_DESC").ToString().ToUpper()) & "','" & JsArg(r("DP_CODE")) & "','" & JsArg(r("DPC_PTNOSTARTCHAR")) & "');"">" & HighlightMatch(r("DPC_DESC").ToString(), sWord) & "</a></li>")
                Else
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDepartment('" & JsArg(r("DPC_DESC").ToString().ToUpper()) & "','" & JsArg(r("DP_CODE")) & "','" & JsArg(r("DPC_PTNOSTARTCHAR")) & "');"">" & HighlightMatch(r("DPC_DESC").ToString(), sWord) & "</a></li>")
                End If
            Next

            If dtDoctors.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If

            Response.Write(sb.ToString)


        Catch ex As Exception
            Dim objErr As New GenFunction
            objErr.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub
    ''' <summary>
    ''' Builds the insurance pick-list. mhcode defaults to "" and is passed to GetInsurance
    ''' unchanged. Each item hands seven columns to InsertInsurance, starting with the code and the
    ''' description, in the fixed order written here.
    ''' </summary>
    Private Sub InsuranceList(ByVal sWord As String, Optional ByVal mhcode As String = "")
        Dim objGF As New GenFunction
        Dim objBLL As New Cylaza.Mediware.CAS.Domain.RegistrationBLL
        Dim dtInsurance As New DataTable
        Dim sb As New Text.StringBuilder

        Try
            dtInsurance = objBLL.GetInsurance(sWord, mhcode)

            If dtInsurance.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If

            For Each r As DataRow In dtInsurance.Rows
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertInsurance('" & JsArg(r("in_CODE")) & "','" & JsArg(r("inC_DESC")) & "','" & JsArg(r("ONLVALIDTN")) & "','" & JsArg(r("INC_COPAYDED_SPLIT")) & "','" & JsArg(r("INC_MEMIDFORMAT")) & "','" & JsArg(r("CUC_NAME")) & "','" & JsArg(r("CU_CODE")) & "');"">" & HighlightMatch(r("inC_DESC").ToString(), sWord) & "</a></li>")
            Next

            If dtInsurance.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If

            Response.Write(sb.ToString)

        Catch ex As Exception
            objGF.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the scheme pick-list for sWord. Each item passes the scheme code before its
    ''' description, the reverse of the order OP_RPPattype uses for InsertPattype.
    ''' </summary>
    Private Sub SchemeList(ByVal sWord As String)

        Dim objGF As New GenFunction
        Dim objBLL As New Cylaza.Mediware.CAS.Domain.RegistrationBLL
        Dim dtScheme As New DataTable
        Dim sb As New Text.StringBuilder

        Try

            dtScheme = objBLL.GetAllScheme(sWord, 50)

            If dtScheme.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If

            For Each r As DataRow In dtScheme.Rows
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertScheme('" & JsArg(r("SC_CODE")) & "','" & JsArg(r("SCC_DESC")) & "');"">" & HighlightMatch(r("SCC_DESC").ToString(), sWord) & "</a></li>")
            Next

            If dtScheme.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If

            Response.Write(sb.ToString)

        Catch ex As Exception
            objGF.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub
    ''' <summary>
    ''' Builds the insurance-organisation pick-list. Each item passes the organisation code and then
    ''' its name, and the name is the text that is highlighted. With no rows the body is empty.
    ''' </summary>
    Private Sub EMR_inOrganisationList(ByVal sWord As String)
        Dim objGF As New GenFunction
        Dim objBLL As New Cylaza.Mediware.CAS.Domain.RegistrationBLL
        Dim dtinOrganisation As New DataTable
        Dim sb As New Text.StringBuilder

        Try

            dtinOrganisation = objBLL.GetInsuranceOrganisation(sWord)

            If dtinOrganisation.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If

            For Each r As DataRow In dtinOrganisation.Rows
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertinOrganisation('" & JsArg(r("ORGANISATIONCODE")) & "','" & JsArg(r("ORGANISATION")) & "');"">" & HighlightMatch(r("ORGANISATION").ToString(), sWord) & "</a></li>")
            Next

            If dtinOrganisation.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If

            Response.Write(sb.ToString)

        Catch ex As Exception
            objGF.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub
    ''' <summary>
    ''' Writes the table of refund bills found by refund date, refund number and patient number.
    ''' rfdate is given to ConvertToDate with the dd/MM/yyyy pattern, and refDate is then used as
    ''' the search date.
    ''' </summary>
    Private Sub OP_RefundSearch(ByVal rfdate As String, ByVal rfno As String, ByVal ptno As String)

        Dim objBll As New Cylaza.Mediware.CAS.Domain.OPConsolidateRefundBLL
        Dim dt As New DataTable
        Dim sb As New Text.StringBuilder
        Try

            Dim refDate As Date
            objGenFun.ConvertToDate(rfdate, refDate, "dd/MM/yyyy")
            dt = objBll.searchRefund(refDate, rfno, ptno)

            sb.AppendLine("<div id='divOPRefund' class='LGBorder' style='color:black;' >")
            sb.AppendLine("   <h1>Refund Bills</h1>")
            sb.AppendLine("   " & vbTab & "<div id='DivOutPatListPending' style='Height:100%' >")
            sb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable dataa'   id='tblSearchrefund' >")
            sb.AppendLine("    <thead>")
            sb.AppendLine("      <tr role='row' >")
            sb.AppendLine("       <th  class='TAL W2 hd'> Sl# </th>")
            sb.AppendLine("       <th  class='TAL hd'> Bill# </th>")
            sb.AppendLine("        <th  class='TAL hd'> Refund#</th>")
            sb.AppendLine("        <th  class='TAL hd'>  Refund Date</th>")
            sb.AppendLine("        <th  class='TAL hd'> Type</th>")
            sb.AppendLine("        <th  class='TAL hd'> Patient ID</th>")
            sb.AppendLine("        <th  class='TAL hd'> Patient Name</th>")
            sb.AppendLine("        <th  class='TAR W10 hd'  style='text-align: right;'> Amount</th>")
            sb.AppendLine("        <th  class='TAL hd'style='padding-left:10px'>Status</th>")
            sb.AppendLine("      </tr>")
            sb.AppendLine("     </thead>")
            sb.AppendLine("     <tbody >")
            ' i numbers the rows from 1. Once the loop ends it also tells whether any row was
            ' written.
            Dim i As Integer = 0

            For Each r1 As DataRow In dt.Rows
                i = i + 1

                sb.AppendLine("<tr>")
                sb.AppendLine("<td class='TAL W2'>" & i & "</td>")
                sb.AppendLine("<td  class='TAL'>" & r1("BillNo").ToString.Trim() & "</td>")
                ' The refund serial is kept in a data-rfslno attribute on a hidden input, next to
                ' the displayed refund number.
                sb.AppendLine("<td  class='TAL'>" & r1("RO_NO") & "<input id='hdnrfslno' type='hidden'  data-rfslno='" & r1("ROC_SLNO") & "' class ='noclass' /></td>")
                ' The invariant culture and a 12-hour pattern fix the format whatever the server
                ' culture is. For example, a time of 14:05:09 shows as 02:05:09 PM.
                sb.AppendLine("<td  class='TAL'>" & CDate(r1("ROD_DATE")).ToString("dd/MM/yyyy hh:mm:ss tt", Globalization.CultureInfo.InvariantCulture) & "</td>")

                ' Only "C" shows as Cash. Every other value of ROC_CACR, including empty, shows as
                ' Credit.
                If r1("ROC_CACR").ToString() = "C" Then
                    sb.AppendLine("<td  class='TAL'>Cash</td>")
                Else
                    sb.AppendLine("<td  class='TAL'>Credit</td>")
                End If
                sb.AppendLine("<td  class='TAL'>" & r1("PT_NO") & "</td>")
                sb.AppendLine("<td  class='TAL'>" & HtmlText(r1("SAC_ALIAS")) & " " & HtmlText(r1("PTC_PTNAME")) & "</td>")
                sb.AppendLine("<td class='TAR W10' >" & FormatNumber(r1("RON_NETAMT"), decimalCount) & "</td>")
                ' Only "C" shows as Cancelled. Any other value writes an empty status cell.
                If r1("ROC_CANCEL").ToString() = "C" Then
                    sb.AppendLine("<td class='TAL' style='color:red ;padding-left:10px'>Cancelled</td>")
                Else
                    sb.AppendLine("<td class='TAL' style='color:red;padding-left:10px'></td>")
                End If
                sb.AppendLine("</tr>")
            Next

            ' With no rows a single "No Bills !" row is written. Its colspan of 20 is larger than
            ' the nine columns, so it spans the whole table.
            If i = 0 Then
                sb.AppendLine("<tr>")
                sb.AppendLine("<td colspan='20' style='text-align:center'>No Bills !</td>")
                sb.AppendLine("</tr>")
            End If
            sb.AppendLine("        </tbody></table>")
            sb.AppendLine("    </div>")
            sb.AppendLine("    </div>")
            ' The table is sent only once it is complete, so a failure on any row, such as an
            ' ROD_DATE that CDate cannot convert, sends nothing.
            Response.Write(sb.ToString)
        Catch ex As Exception
            Dim objErr As New GenFunction
            objErr.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
End Class
