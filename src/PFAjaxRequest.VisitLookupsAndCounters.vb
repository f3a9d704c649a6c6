Imports System.Globalization
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports Cylaza.Mediware.CAS
Imports Cylaza.Mediware.CAS.Core
Imports System.Text.RegularExpressions
Imports System.Text

Partial Public Class PFAjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Looks up one patient and writes an HTML card straight to the response: photo, number, name,
    ''' gender with birth date, age, mobile, then a small toolbar. The whole fragment is built in
    ''' the StringBuilder and written only at the end. So if the lookup or any column read throws,
    ''' the response stays empty and the error goes to the log file instead.
    ''' </summary>
    Private Sub EMR_LoadPatientInfo(ByVal sPatientNo As String)
        Dim objEmrBll As New Domain.PatientBLL
        Dim objSettbll As New Domain.SettingsBLL
        Dim HosSett As New HospitalSettingsDto
        Dim dt As New DataTable
        Dim sb As New StringBuilder
        Dim objCom As New GenFunction
        Dim sPatAge = ""
        Try
            HosSett = objSettbll.GetHospitalSettings
            ' Only row 0 is ever read; when no patient matches, the method returns before writing
            ' anything, so the caller receives an empty body.
            dt = objEmrBll.GetPatientById(sPatientNo, "", "", "", "")
            If dt.Rows.Count = 0 Then
                Exit Sub
            End If


            ' The age text joins only the non-zero parts with ", ": year 3, month 0, day 5 gives
            ' "3 Years, 5 Days", and all three at zero leave the age line empty.
            If dt.Rows(0).Item("PTN_YEARAGE") > 0 Then sPatAge = dt.Rows(0).Item("PTN_YEARAGE") & " Years"
            If dt.Rows(0).Item("PTN_MONTHAGE") > 0 Then
                If sPatAge <> "" Then sPatAge &= ", "
                sPatAge &= dt.Rows(0).Item("PTN_MONTHAGE") & " Months"
            End If
            If dt.Rows(0).Item("PTN_DAYAGE") > 0 Then
                If sPatAge <> "" Then sPatAge &= ", "
                sPatAge &= dt.Rows(0).Item("PTN_DAYAGE") & " Days"
            End If
            sb.AppendLine("<div id='divPatDG' style='width:100%;margin-bottom: 20px;'>")

            sb.AppendLine(" <img  id='PatimgPhoto' class='LGShadow LGBorder' ")
            ' The photo src is the hospital setting WebImagePath, then a PatientPhoto folder, then
            ' the stored file name; with no stored photo a fixed placeholder image is used.
            If Not IsDBNull(dt.Rows(0).Item("PatientPhoto")) Then
                sb.AppendLine("src='" & HosSett.WebImagePath & "\PatientPhoto\" & dt.Rows(0).Item("PatientPhoto") & "'")
            Else
                sb.AppendLine("src='../Img/nophoto.png'")
            End If

            sb.AppendLine("style='padding: 4px;border-color: rgb(168, 168, 168);margin-bottom: 5px;height:88px;float:left; margin-right:10px' align='middle'>")
            sb.AppendLine("<div id='lblPatId' style='color: rgb(255, 0, 41);'>" & HtmlText(dt.Rows(0).Item("PT_NO")) & "</div>")
            sb.AppendLine("  <div id='lblPatName' style='font-weight: bold;color: rgb(11, 172, 248);'>" & HtmlText(StrConv(dt.Rows(0).Item("PTC_TITLE").ToString.Replace(".", "") & ". " & dt.Rows(0).Item("PTC_PTNAME"), VbStrConv.ProperCase)) & " </div>")
            If Not IsDBNull(dt.Rows(0).Item("PTD_DOB")) Then
                sb.AppendLine(" <div id='lblPatDOB'>" & GetGender((dt.Rows(0).Item("PTC_SEX"))) & ", " & objCom.GetDateString(dt.Rows(0).Item("PTD_DOB"), "dd/MM/yyyy") & "</div>")
            Else
                sb.AppendLine(" <div id='lblPatDOB'>" & GetGender((dt.Rows(0).Item("PTC_SEX"))) & "</div>")
            End If
            sb.AppendLine(" <div id='lblPatAge'>" & sPatAge & "</div>")
            sb.AppendLine("<div id='lblPatContact' style=''>" & HtmlText(dt.Rows(0).Item("PTC_MOBILE")) & "</div>   ")
            sb.AppendLine(" </div>")
            ' The same DBNull test as the photo picks the toolbar style: without a stored photo
            ' the toolbar gets a 40px top margin.
            If Not IsDBNull(dt.Rows(0).Item("PatientPhoto")) Then
                sb.AppendLine("<div id='divPatientToolBar'>")
            Else
                sb.AppendLine("<div id='divPatientToolBar' style='margin-top:40px;vertical-align:bottom'>")
            End If
            sb.AppendLine(" <div style='float:right;'>")
            sb.AppendLine("  <img src='../img/Info.png' id='btnToolInfo' class='NewButton PToolClick' title='Patient Information' />")
            sb.AppendLine("  <img src='../img/PatientLog.png' id='btnToolPLog' class='NewButton PToolClick' title='Patient Log' />")
            ' The visit number and date come from the request's VisitSlno and VisitDate values,
            ' not from the patient row, and go through HtmlAttributeEncode before landing in the
            ' single-quoted value attributes.
            sb.AppendLine("<input type='hidden' id='hdnVisitNo' value='" & System.Web.HttpUtility.HtmlAttributeEncode(Request("VisitSlno")) & "'/>")
            sb.AppendLine("<input type='hidden' id='hdnVisitDate' value='" & System.Web.HttpUtility.HtmlAttributeEncode(Request("VisitDate")) & "'/>")
            sb.AppendLine(" </div>")
            sb.AppendLine("</div>")
            Response.Write(sb.ToString)
        Catch ex As Exception
            Dim objError As New GenFunction
            objError.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes the server's current date and time as two spans for the page to show.
    ''' InvariantCulture keeps day and month names and the AM/PM designator fixed whatever the
    ''' server culture. Because hh is a 12-hour clock, the tt part is what tells morning from
    ''' afternoon.
    ''' </summary>
    Private Sub EMR_GetDateTime()
        Dim jsonString As String = ""
        jsonString = "<span id='spnServerDate' class='ServerDate'>" & DateTime.Today.ToString("dd dddd, MMM yyyy", CultureInfo.InvariantCulture) & "</span>"
        jsonString &= "<span style='margin-left:15px;' id='spnServerTime' class='ServerTime'>" & DateTime.Now.ToString("hh:mm:ss tt ", CultureInfo.InvariantCulture) & "</span> "
        Response.Write(jsonString)

    End Sub

    ''' <summary>
    ''' Lists a doctor's sessions matching SearchVal as an HTML list; each item calls InsertSession
    ''' with the description and code. Unlike GetDoctor and GetConsultingRoom, a null or empty
    ''' result still writes a list, holding one red "No Data Found" item, so the client always
    ''' receives a list.
    ''' </summary>
    Private Sub GetSession(ByVal SearchVal As String, ByVal mhcode As String, ByVal docode As String)
        Dim objCom As New GenFunction
        Try
            Dim objBll As New Domain.RegistrationBLL
            Dim strTempDrg As New StringBuilder
            Dim dtDrg As DataTable = objBll.GetDoctorsession(SearchVal, mhcode, docode)

            If Not dtDrg Is Nothing AndAlso dtDrg.Rows.Count > 0 Then
                strTempDrg.AppendLine("<Ul>")

                For Each dRow As DataRow In dtDrg.Rows
                    ' Chr(34) wraps the onclick value in double quotes, which is why the
                    ' JavaScript arguments inside use single quotes; the visible text is the
                    ' description run through HighlightMatch with the search word.
                    strTempDrg.AppendLine("<li>" & "<a href='javascript:void(0)' onclick=" & Chr(34) & "javascript:InsertSession('" & JsArg(dRow("CSC_DESC")) & "','" & JsArg(dRow("CS_CODE")) & "');" & Chr(34) & ">" & HighlightMatch(dRow("CSC_DESC").ToString, SearchVal) & "</a></li>")

                Next
                strTempDrg.AppendLine("</Ul>")
            Else
                strTempDrg.AppendLine("<Ul>")
                strTempDrg.AppendLine("<li>" & "<a><span  id='spnError' style='color:red'>No Data Found</span></a></li>")

                strTempDrg.AppendLine("</Ul>")
            End If
            Response.Write(strTempDrg.ToString)
        Catch ex As Exception
            objCom.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub



    ''' <summary>
    ''' Lists doctors for consulting as clickable HTML items; with no rows it writes an empty body,
    ''' not an empty list. sFrom is passed to the BLL query and also picks the client function:
    ''' "KR2" calls InsertDoctor2, while "KR" or anything else calls InsertDoctor, and those two
    ''' branches build identical markup.
    ''' </summary>
    Private Sub GetDoctor(ByVal mhCode As String, Optional ByVal sWord As String = "", Optional ByVal dpcode As String = "", Optional ByVal sFrom As String = "")
        Dim objBll As New Domain.RegistrationBLL
        Dim dtDrg As New DataTable
        Dim strTempDrg As New StringBuilder


        Try
            dtDrg = objBll.GetDoctorsForConsulting(mhCode, sWord, dpcode, sFrom)
            If dtDrg.Rows.Count > 0 Then
                strTempDrg.AppendLine("<Ul>")

            End If

            For Each dRow As DataRow In dtDrg.Rows
                If sFrom.Trim = "KR" Then
                    ' The six arguments go in a fixed positional order: upper-cased doctor name,
                    ' doctor code, docregfee, dpc_desc, department code and DPC_PTNOSTARTCHAR.
                    ' Reordering them here means changing InsertDoctor and InsertDoctor2 to match.
                    strTempDrg.AppendLine("<li>" & "<a href='javascript:void(0)' onclick=" & Chr(34) & "javascript:InsertDoctor('" & JsArg(dRow("DOC_NAME").ToString.ToUpper) & "','" & JsArg(dRow("DO_CODE")) & "','" & JsArg(dRow("docregfee")) & "','" & JsArg(dRow("dpc_desc")) & "','" & JsArg(dRow("DP_CODE")) & "','" & JsArg(dRow("DPC_PTNOSTARTCHAR")) & "');" & Chr(34) & ">" & HighlightMatch(dRow("DOC_NAME").ToString, sWord) & "</a></li>")
                ElseIf sFrom.Trim = "KR2" Then
                    strTempDrg.AppendLine("<li>" & "<a href='javascript:void(0)' onclick=" & Chr(34) & "javascript:InsertDoctor2('" & JsArg(dRow("DOC_NAME").ToString.ToUpper) & "','" & JsArg(dRow("DO_CODE")) & "','" & JsArg(dRow("docregfee")) & "','" & JsArg(dRow("dpc_desc")) & "','" & JsArg(dRow("DP_CODE")) & "','" & JsArg(dRow("DPC_PTNOSTARTCHAR")) & "');" & Chr(34) & ">" & HighlightMatch(dRow("DOC_NAME").ToString, sWord) & "</a></li>")
                Else
                    strTempDrg.AppendLine("<li>" & "<a href='javascript:void(0)' onclick=" & Chr(34) & "javascript:InsertDoctor('" & JsArg(dRow("DOC_NAME").ToString.ToUpper) & "','" & JsArg(dRow("DO_CODE")) & "','" & JsArg(dRow("docregfee")) & "','" & JsArg(dRow("dpc_desc")) & "','" & JsArg(dRow("DP_CODE")) & "','" & JsArg(dRow("DPC_PTNOSTARTCHAR")) & "');" & Chr(34) & ">" & HighlightMatch(dRow("DOC_NAME").ToString, sWord) & "</a></li>")
                End If

            Next
            If dtDrg.Rows.Count > 0 Then
                strTempDrg.AppendLine("</Ul>")
            End If
            Response.Write(strTempDrg.ToString)
        Catch ex As Exception
            Dim objError As New GenFunction
            objError.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Lists consulting rooms for a doctor on a date as clickable items that call InsertRoom with
    ''' description and code; no rows gives an empty body.
    ''' </summary>
    Private Sub GetConsultingRoom(ByVal dodate As Date, ByVal mhCode As String, ByVal opdcCode As String, Optional ByVal sWord As String = "", Optional ByVal docode As String = "")
        Dim objBll As New Domain.RegistrationBLL
        Dim dtDrg As New DataTable
        Dim strTempDrg As New StringBuilder


        Try
            ' A Nothing search word becomes "" before it reaches the BLL query and HighlightMatch.
            If sWord = Nothing Then sWord = ""
            dtDrg = objBll.GetDoctorsConsultingRoom(dodate, mhCode, opdcCode, sWord, docode)
            If dtDrg.Rows.Count > 0 Then
                strTempDrg.AppendLine("<Ul>")
            End If
            For Each dRow As DataRow In dtDrg.Rows

                strTempDrg.AppendLine("<li>" & "<a href='javascript:void(0)' onclick=" & Chr(34) & "javascript:InsertRoom('" & JsArg(dRow("CRC_DESC")) & "','" & JsArg(dRow("crc_code")) & "');" & Chr(34) & ">" & HighlightMatch(dRow("CRC_DESC").ToString, sWord) & "</a></li>")
            Next
            If dtDrg.Rows.Count > 0 Then
                strTempDrg.AppendLine("</Ul>")
            End If
            Response.Write(strTempDrg.ToString)
        Catch ex As Exception
            Dim objError As New GenFunction
            objError.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Stores the hospital code, counter code and counter name in the session for later requests,
    ''' then returns the hospital code unchanged. Session.Add overwrites an existing value under the
    ''' same key, so calling it again switches hospital and counter.
    ''' </summary>
    Private Function OP_SetMHCodeSession(ByVal MHCode As String, CNRCode As String, counterName As String) As String
        Session.Add("HoCode", MHCode)
        Session.Add("OpCounter", CNRCode)
        Session.Add("CounterName", counterName)
        Return MHCode
    End Function
    ''' <summary>
    ''' Writes option elements for one hospital's counter drop-down. A placeholder with value 0
    ''' always comes first, so an empty counter table still yields a one-option list. There is no
    ''' Try here, so a failing lookup propagates to the caller.
    ''' </summary>
    Public Sub OP_SetBLBindCounter(ByVal MHCode As String)
        Dim objBAl As New Domain.OPAdvanceBLL
        Dim dtcounter As New DataTable

        Dim strbldstring As New StringBuilder
        dtcounter = objBAl.GetCounter(MHCode)
        strbldstring.AppendLine("<Option value=0>----Select------</Option>")

        If dtcounter.Rows.Count > 0 Then
            For Each drow As DataRow In dtcounter.Rows
                strbldstring.AppendLine("<Option value=" & drow("CN_CODE").ToString & ">" & drow("CNC_DESC").ToString & "</Option>")

            Next

        End If
        Response.Write(strbldstring.ToString)
    End Sub
    ''' <summary>
    ''' Builds the same option list as OP_SetBLBindCounter, reading the counters through
    ''' InsuranceBLL.GetCounters instead.
    ''' </summary>
    Public Sub CH_SetBLBindCounter(ByVal MHCode As String)
        Dim objBAl As New Domain.InsuranceBLL
        Dim dtcounter As New DataTable

        Dim strbldstring As New StringBuilder
        dtcounter = objBAl.GetCounters(MHCode)
        strbldstring.AppendLine("<Option value=0>----Select------</Option>")

        If dtcounter.Rows.Count > 0 Then
            For Each drow As DataRow In dtcounter.Rows
                strbldstring.AppendLine("<Option value=" & drow("CN_CODE").ToString & ">" & drow("CNC_DESC").ToString & "</Option>")

            Next

        End If
        Response.Write(strbldstring.ToString)
    End Sub
    ''' <summary>
    ''' Looks up the OPD tied to a counter and writes one table row with its description, plus two
    ''' hidden inputs, OPDcode and Blcode, that client script can read.
    ''' </summary>
    Public Sub OP_SetBLOPD(ByVal counter As String)
        Dim objBAl As New Domain.OPAdvanceBLL
        Dim dtopd As New DataTable
        Dim strBlString As New StringBuilder
        dtopd = objBAl.GetOPD(counter)
        If dtopd.Rows.Count > 0 Then
            strBlString.AppendLine(" <tr>")
            strBlString.AppendLine("<td width='20%'>OPD</td>")
            strBlString.AppendLine("<td>")
            ' Only the first row is used, even if the lookup returns more.
            strBlString.AppendLine(" <span id='DoctorContentPlaceHolder_lblopd' >" & dtopd.Rows(0)("OPDC_DESC").ToString & "</span>")
            strBlString.AppendLine("  <input id='OPDcode' type='hidden'  value=" & dtopd.Rows(0)("OPDC_CODE").ToString & " />")
            strBlString.AppendLine("  <input id='Blcode' type='hidden'  value=" & dtopd.Rows(0)("BL_CODE").ToString & " />")

            strBlString.AppendLine("</td>")
            strBlString.AppendLine(" </tr>")
            ' The session gets the counter, OPD code and BL code only when an OPD is found. With
            ' no row, nothing is written and the session keeps its earlier values.
            Session("OpCounter") = counter
            Session.Add("OPDCode", dtopd.Rows(0)("OPDC_CODE").ToString)
            Session.Add("BLCode", dtopd.Rows(0)("BL_CODE").ToString)
        End If

        Response.Write(strBlString)

    End Sub
    ''' <summary>
    ''' Writes the bills of one visit as a table: a header line with patient number and name, then
    ''' an inner table with one row per bill and a grand total. With no rows, nothing is written.
    ''' </summary>
    Public Sub OP_GetBillDetails(ByVal ptno As String, ByVal vscslno As String)
        Dim objBll As New Domain.OPVisitCloseBLL
        Dim dtBilldetails As New DataTable
        Dim strbuilder As New StringBuilder
        Dim iSlnum As Integer = 0
        Dim dTotal As Double = 0.0
        dtBilldetails = objBll.GetBillDetails(vscslno, ptno)
        If dtBilldetails.Rows.Count > 0 Then

            strbuilder.AppendLine("    <table id='tblvisitbill'>")
            strbuilder.AppendLine("     <tbody >")
            strbuilder.AppendLine(" <tr>")
            ' Patient number and name are read from the first bill row only.
            strbuilder.AppendLine("<td> Patient ID : " & HtmlText(dtBilldetails.Rows(0)("PT_NO")) & "</td>")
            strbuilder.AppendLine("<td> Patient Name : " & HtmlText(dtBilldetails.Rows(0)("pt_ptname")))
            strbuilder.AppendLine("</td>")
            strbuilder.AppendLine("<td></td>")
            strbuilder.AppendLine("<td></td>")
            strbuilder.AppendLine(" </tr>")

            strbuilder.AppendLine("<tr style='background-color :Black  ; height :.5px;'>")
            strbuilder.AppendLine("<td colspan ='4'>")
            strbuilder.AppendLine("</td>")
            strbuilder.AppendLine("</tr>")

            strbuilder.AppendLine(" <tr>")
            strbuilder.AppendLine("<td colspan ='4'>")
            strbuilder.AppendLine("    <table>")
            strbuilder.AppendLine("    <thead>")
            strbuilder.AppendLine("      <tr>")
            strbuilder.AppendLine("        <th> SL#</th>")
            strbuilder.AppendLine("        <th> Type</th>")
            strbuilder.AppendLine("        <th>Bill#</th>")
            strbuilder.AppendLine("        <th>Bill Date</th>")
            strbuilder.AppendLine("        <th>Counter</th>")
            strbuilder.AppendLine("        <th>Amount</th>")
            strbuilder.AppendLine("        <th>Insured</th>")
            strbuilder.AppendLine("        <th>User</th>")
            strbuilder.AppendLine("      </tr>")
            strbuilder.AppendLine("     </thead>")
            strbuilder.AppendLine("     <tbody >")
            strbuilder.AppendLine("<tr style='background-color :Black  ; height :.5px;'>")
            ' Separator rows span 8 columns in the inner table, matching its eight headers, and 4
            ' in the outer table, matching its four cells.
            strbuilder.AppendLine("<td colspan ='8'>")
            strbuilder.AppendLine("</td>")
            strbuilder.AppendLine("</tr>")
            For Each dRow As DataRow In dtBilldetails.Rows
                ' iSlnum numbers the rows from 1 in the order the BLL returns them.
                iSlnum = iSlnum + 1
                strbuilder.AppendLine("<tr>")
                strbuilder.AppendLine("<td>" & iSlnum & "</td>")
                strbuilder.AppendLine("<td style='width: 35%;'>" & dRow("type") & "</td>")
                strbuilder.AppendLine("<td style='width: 15%;'>" & dRow("RP_NO") & "</td>")
                strbuilder.AppendLine("<td style='width: 15%;'>" & Convert.ToDateTime(dRow("RPD_DATE")).Date & "</td>")
                strbuilder.AppendLine("<td style='width: 20%;'>" & dRow("COUNTER") & "</td>")
                strbuilder.AppendLine("<td style='width: 15%;'>" & FormatNumber(dRow("NETAMT"), decimalCount) & "</td>")
                strbuilder.AppendLine("<td>" & dRow("insured") & "</td>")
                strbuilder.AppendLine("<td>" & dRow("USC_NAME") & "</td>")
                ' dTotal adds NETAMT as a Double: bills of 150 and 250 give a Grand Total of 400,
                ' shown with decimalCount digits like the per-row amounts.
                dTotal = dTotal + Convert.ToDouble(dRow("NETAMT"))
                strbuilder.AppendLine("</tr>")

            Next

            strbuilder.AppendLine("<tr style='background-color :Black  ; height :.5px;'>")
            strbuilder.AppendLine("<td colspan ='8'>")
            strbuilder.AppendLine("</td>")
            strbuilder.AppendLine("</tr>")
            strbuilder.AppendLine("<tr>")
            strbuilder.AppendLine("<td colspan ='3'></td>")
            strbuilder.AppendLine("<td colspan ='2'> Grand Total :</td>")
            strbuilder.AppendLine("<td>" & FormatNumber(dTotal, decimalCount) & "</td>")
            strbuilder.AppendLine("<td colspan ='2'></td>")


            strbuilder.AppendLine("</tr>")
            strbuilder.AppendLine("        </tbody></table>")
            strbuilder.AppendLine("</td>")
            strbuilder.AppendLine(" </tr>")
            strbuilder.AppendLine("<tr style='background-color :Black  ; height :.5px;'>")
            strbuilder.AppendLine("<td colspan ='4'>")
            strbuilder.AppendLine("</td>")
            strbuilder.AppendLine("</tr>")
            strbuilder.AppendLine("        </tbody></table>")


        End If
        Response.Write(strbuilder)

    End Sub


End Class
