#Region "Imports"

Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Data.SqlClient
Imports System.Text
Imports System.Web.Services
Imports Cylaza.Mediware.CAS.Core


#End Region

Partial Class PFAjaxRequest
    Inherits System.Web.UI.Page

#Region "Methods"


    ''' <summary>
    ''' Builds HTML fragments for the patient-detail pickers and an employee search grid, and writes
    ''' each one straight to the response. Each lookup asks a domain BLL for a DataTable filtered by
    ''' the typed word. It renders every row as an &lt;li&gt; link whose onclick calls a page script
    ''' Insert function with the row's fields passed through JsArg, and shows the label through
    ''' HighlightMatch. The ctrl argument, where present, is handed back as the last script
    ''' argument. Output is collected in a StringBuilder and written once at the end, so an
    ''' exception writes nothing and is only logged through GenFunction.
    ''' </summary>
    Private Sub GetTVRegionDetails(ByVal sWord As String, ByVal ctrl As String)
        Dim obj As New GenFunction

        Dim oRegistrationBLL As New Cylaza.Mediware.CAS.Domain.RegistrationBLL
        Dim dtDis As New Data.DataTable
        Dim sbDis As New System.Text.StringBuilder
        Try
            ' The empty second argument and the 0 third argument differ from Reg_GetRegionDetails,
            ' which passes a column selector and 50 for the same call.
            dtDis = oRegistrationBLL.GetRegionDetails(sWord, "", 0)
            ' The list tags are opened and closed only when rows exist, so a search with no
            ' matches writes an empty response rather than an empty list.
            If dtDis.Rows.Count > 0 Then
                sbDis.AppendLine("<Ul>")
            End If
            For Each drDis As DataRow In dtDis.Rows
                ' Nine row fields plus ctrl go to InsertRegion in a fixed order, and the client
                ' function reads them by position, so adding or reordering a column here needs the
                ' same change in the script. The visible label is the region description, not the
                ' pin.
                sbDis.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertRegion('" & JsArg(drDis("Rg_Code")) & "','" & JsArg(drDis("Rgc_Desc")) & "','" & JsArg(drDis("Rgc_Pin")) & "','" & JsArg(drDis("Tk_Code")) & "','" & JsArg(drDis("Tkc_Desc")) & "','" & JsArg(drDis("Dt_Code")) & "','" & JsArg(drDis("Dt_Desc")) & "','" & JsArg(drDis("St_Code")) & "','" & JsArg(drDis("St_Desc")) & "','" & JsArg(ctrl) & "');"">" & HighlightMatch(drDis("Rgc_Desc").ToString(), sWord) & "</a></li>")
            Next
            If dtDis.Rows.Count > 0 Then
                sbDis.AppendLine("</Ul>")
            End If
            ' This is the only write, so a failure in any row leaves the response empty.
            Response.Write(sbDis.ToString())
        Catch ex As Exception
            ' The log line records the method name, the exception message and the raw request URL;
            ' nothing is rethrown, so the client cannot tell a failure from a search with no
            ' matches.
            obj.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    Private Sub GetTVDistrict(ByVal sWord As String, ByVal ctrl As String)
        Dim obj As New GenFunction

        Dim oRegistrationBLL As New Cylaza.Mediware.CAS.Domain.RegistrationBLL
        Dim dtDis As New Data.DataTable
        Dim sbDis As New System.Text.StringBuilder
        Try

            ' Passes 0 as the second argument, as OP_GetPrDistrict does, while GetDistrict passes
            ' 50.
            dtDis = oRegistrationBLL.GetDistrict(sWord, 0)
            If dtDis.Rows.Count > 0 Then
                sbDis.AppendLine("<Ul>")
            End If
            For Each drDis As DataRow In dtDis.Rows
                ' The six fields cover district, state and nation code and name, which lets one
                ' pick fill all three levels; ctrl is added last, unlike the GetDistrict and
                ' OP_GetPrDistrict variants.
                sbDis.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDistrict('" & JsArg(drDis("Dt_Code")) & "','" & JsArg(drDis("Dt_Desc")) & "','" & JsArg(drDis("St_Code")) & "','" & JsArg(drDis("St_Desc")) & "','" & JsArg(drDis("NC_CODE")) & "','" & JsArg(drDis("NCC_NATION")) & "','" & JsArg(ctrl) & "');"">" & HighlightMatch(drDis("Dt_Desc").ToString(), sWord) & "</a></li>")
            Next
            If dtDis.Rows.Count > 0 Then
                sbDis.AppendLine("</Ul>")
            End If
            Response.Write(sbDis.ToString())
        Catch ex As Exception
            obj.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    Private Sub GetOccupation(ByVal sWord As String, ByVal ctrl As String)
        Dim obj As New GenFunction

        Dim oRegistrationBLL As New Cylaza.Mediware.CAS.Domain.RegistrationBLL
        Dim dtoc As New Data.DataTable
        Dim sboc As New System.Text.StringBuilder
        Try

            dtoc = oRegistrationBLL.GetOccupation(sWord)
            If dtoc.Rows.Count > 0 Then
                sboc.AppendLine("<Ul>")
            End If
            For Each droc As DataRow In dtoc.Rows
                ' The description comes before the code here, the reverse of the region and
                ' district calls, so InsertOccupation expects (description, code, ctrl).
                sboc.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertOccupation('" & JsArg(droc("Occ_Desc")) & "','" & JsArg(droc("Oc_Code")) & "','" & JsArg(ctrl) & "');"">" & HighlightMatch(droc("Occ_Desc").ToString(), sWord) & "</a></li>")
            Next
            If dtoc.Rows.Count > 0 Then
                sboc.AppendLine("</Ul>")
            End If
            Response.Write(sboc.ToString())
        Catch ex As Exception
            obj.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    Private Sub GetBloodGroup(ByVal sWord As String, ByVal ctrl As String)
        Dim obj As New GenFunction

        Dim oRegistrationBLL As New Cylaza.Mediware.CAS.Domain.RegistrationBLL
        Dim dtbg As New Data.DataTable
        Dim sbbg As New System.Text.StringBuilder
        Try

            dtbg = oRegistrationBLL.GetBloodGroup(sWord)
            If dtbg.Rows.Count > 0 Then
                sbbg.AppendLine("<Ul>")
            End If
            For Each drbg As DataRow In dtbg.Rows
                ' Passes the group name, its code and the Rh type, so the client gets the Rh value
                ' without a second request.
                sbbg.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertBloodGroup('" & JsArg(drbg("BGRPNAME")) & "','" & JsArg(drbg("BLOODGROUPCODE")) & "','" & JsArg(drbg("BGC_RHTYPE")) & "','" & JsArg(ctrl) & "');"">" & HighlightMatch(drbg("BGRPNAME").ToString(), sWord) & "</a></li>")
            Next
            If dtbg.Rows.Count > 0 Then
                sbbg.AppendLine("</Ul>")
            End If
            Response.Write(sbbg.ToString())
        Catch ex As Exception
            obj.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Takes no control id, so InsertAgent receives only the name and the code.
    ''' </summary>
    Private Sub GetAgent(ByVal sWord As String)
        Dim obj As New GenFunction
        Dim oRegistrationBLL As New Cylaza.Mediware.CAS.Domain.RegistrationBLL
        Dim dtoc As New Data.DataTable
        Dim sboc As New System.Text.StringBuilder
        Try

            dtoc = oRegistrationBLL.GetAgent(sWord)
            If dtoc.Rows.Count > 0 Then
                sboc.AppendLine("<Ul>")
            End If
            For Each droc As DataRow In dtoc.Rows
                sboc.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertAgent('" & JsArg(droc("Agc_Name")) & "','" & JsArg(droc("Ag_Code")) & "');"">" & HighlightMatch(droc("Agc_Name").ToString(), sWord) & "</a></li>")
            Next
            If dtoc.Rows.Count > 0 Then
                sboc.AppendLine("</Ul>")
            End If
            Response.Write(sboc.ToString())
        Catch ex As Exception
            obj.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Renders a full HTML table of employees matching an alias and/or name. The type code chooses
    ''' how each non-blank value is matched: "A" contains, "X" exact, "S" starts with, "E" ends
    ''' with. Values are upper-cased and single quotes are doubled before being placed in the filter
    ''' text passed to GetEmployeeWiseDetails.
    ''' </summary>
    Private Sub SearchEmployee(ByVal empCode As String, ByVal empName As String, ByVal type As String)
        Dim sbimp As New StringBuilder
        Dim ivIm As Integer = 0
        Dim sImport As String = ""
        Dim oBillBLL As New Cylaza.Mediware.CAS.Domain.OPBillBLL
        Try
            Dim dtsearch As New Data.DataTable

            ' Any other type code leaves sImport empty, and the empty filter is still passed on. A
            ' blank code or name adds no condition, so both blank also gives an empty filter.
            If type.Trim() = "A" Then
                If empCode.ToString().Trim().Length > 0 And empCode.ToString <> "" Then
                    ' Example: empCode "ab" gives " And Upper(Employmast.Emc_Alias) Like
                    ' ('%AB%')", and a name such as O'Neil becomes O''NEIL inside the literal.
                    sImport = sImport + " And Upper(Employmast.Emc_Alias) Like ('%" + empCode.ToUpper.Replace("'", "''") + "%')  "
                End If
                If empName.ToString.Trim.Length > 0 And empName.ToString <> "" Then
                    sImport = sImport + " And Upper(Employmast.Emc_Name) Like ('%" + empName.ToUpper.Replace("'", "''") + "%')  "
                End If
            ElseIf type.Trim() = "X" Then
                If empCode.ToString().Trim().Length > 0 And empCode.ToString <> "" Then
                    sImport = sImport + " And Upper(Employmast.Emc_Alias) = ('" + empCode.ToUpper.Replace("'", "''") + "')  "
                End If
                If empName.ToString.Trim.Length > 0 And empName.ToString <> "" Then
                    sImport = sImport + " And Upper(Employmast.Emc_Name) = ('" + empName.ToUpper.Replace("'", "''") + "')  "
                End If
            ElseIf type.Trim() = "S" Then
                If empCode.ToString().Trim().Length > 0 And empCode.ToString <> "" Then
                    ' Type "S" puts the wildcard only after the value, so "ab" becomes Like
                    ' ('AB%').
                    sImport = sImport + " And Upper(Employmast.Emc_Alias) Like ('" + empCode.ToUpper.Replace("'", "''") + "%')  "
                End If
                If empName.ToString.Trim.Length > 0 And empName.ToString <> "" Then
                    sImport = sImport + " And Upper(Employmast.Emc_Name) Like ('" + empName.ToUpper.Replace("'", "''") + "%')  "
                End If
            ElseIf type.Trim() = "E" Then
                If empCode.ToString().Trim().Length > 0 And empCode.ToString <> "" Then
                    ' Type "E" puts the wildcard only before the value, so "ab" becomes Like
                    ' ('%AB').
                    sImport = sImport + " And Upper(Employmast.Emc_Alias) Like ('%" + empCode.ToUpper.Replace("'", "''") + "')  "
                End If
                If empName.ToString.Trim.Length > 0 And empName.ToString <> "" Then
                    sImport = sImport + " And Upper(Employmast.Emc_Name) Like ('%" + empName.ToUpper.Replace("'", "''") + "')  "
                End If
            End If


            ' The filter starts with " And", so each condition is appended after the query's own
            ' conditions. With two conditions, both must hold.
            dtsearch = oBillBLL.GetEmployeeWiseDetails(sImport)
            sbimp.AppendLine("<div id='divEmployeeGrid' class='LGShadow' >")
            sbimp.AppendLine("<div id='divEmployeeGridDetails' style='Height:100%' >")
            sbimp.AppendLine("<table width='100%' border='0' cellspacing='0' cellpadding='0' class='CommonTable datatable' id='tblSearch' >")
            sbimp.AppendLine("<thead>")
            sbimp.AppendLine("<tr role='row' >")
            sbimp.AppendLine("<th class='TAL W2 hd'>Employee#</th>")
            sbimp.AppendLine("<th class='TAL hd'>Employee Name</th>")
            sbimp.AppendLine("<th class='TAL hd'>Date of Join</th>")
            sbimp.AppendLine("<th class='TAL hd'>Designation</th>")
            sbimp.AppendLine("<th class='TAL hd'>Department</th>")
            sbimp.AppendLine("<th class='TAL hd'>Company</th>")
            sbimp.AppendLine("</tr>")
            sbimp.AppendLine("</thead>")
            sbimp.AppendLine("<tbody >")
            ivIm = 0
            ' ivIm counts the rendered rows so the placeholder row below can be added when nothing
            ' matched.
            For Each iDr As Data.DataRow In dtsearch.Rows
                ivIm += 1
                sbimp.AppendLine("<tr>")
                sbimp.AppendLine("<td class='TAL W2'>" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(iDr("Emc_Alias"))) & "</td>")
                sbimp.AppendLine("<td>" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(iDr("Emc_Name"))) & " </td>")
                ' CDate needs a date value in Emd_Doj. If the conversion throws, the exception
                ' skips the write below, so no part of the table is sent.
                sbimp.AppendLine("<td>" & CDate(iDr("Emd_Doj")).ToString("dd/MM/yyyy") & "</td>")
                ' The age is carried in a hidden input's data-emnage attribute, encoded for
                ' attribute context. Every row reuses the id 'emnage', so client code should find
                ' these inputs through the row rather than by id.
                sbimp.AppendLine("<td>" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(iDr("Dsc_Desc"))) & "<input id='emnage' type='hidden'  data-emnage='" & System.Web.HttpUtility.HtmlAttributeEncode(Convert.ToString(iDr("Emn_Ageyrs"))) & "' class ='noclass' /></td>")
                sbimp.AppendLine("<td>" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(iDr("Dpc_Desc"))) & "</td>")
                sbimp.AppendLine("<td>" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(iDr("Coc_Name"))) & "</td>")
                sbimp.AppendLine("</tr>")
            Next
            ' The placeholder's colspan of 20 is wider than the six header columns, so the cell
            ' spans the whole row.
            If ivIm = 0 Then
                sbimp.AppendLine("<tr>")
                sbimp.AppendLine("<td colspan='20' style='text-align:center'>No employee !</td>")
                sbimp.AppendLine("</tr>")
            End If
            sbimp.AppendLine("        </tbody></table>")
            sbimp.AppendLine("    </div>")
            sbimp.AppendLine("</div>")
            ' The table is written only after the last row has been built, so the response holds
            ' either the full grid or nothing.
            Response.Write(sbimp.ToString())
        Catch ex As Exception
            Dim objLog As New GenFunction
            objLog.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Maps a one-letter gender code to its display word.
    ''' </summary>
    Private Function GetGender(ByVal GenderCode As String) As String
        Dim GenderDes As String
        Select Case GenderCode
            Case "M"
                GenderDes = "Male"
            Case "F"
                GenderDes = "Female"
            Case "T"
                GenderDes = "Transgender"
            Case "O"
                GenderDes = "Other"
            ' Any unmatched code falls through here, including lowercase letters, blanks and
            ' Nothing, which compares equal to no case, so the result is "Other".
            Case Else
                GenderDes = "Other"
        End Select

        Return GenderDes
    End Function

    ''' <summary>
    ''' Same list pattern as the other lookups, against HospitalBLL.GetTaxes. It differs in that an
    ''' empty result for an empty search word writes a "No data found." list.
    ''' </summary>
    Private Sub GetTaxes(ByVal sWord As String, ByVal ctrlId As String)
        Dim obj As New GenFunction
        Dim oHospitalBLL As New Cylaza.Mediware.CAS.Domain.HospitalBLL
        Dim dtTax As New Data.DataTable
        Dim sbTax As New Text.StringBuilder
        Try
            ' A missing word is turned into "" so the empty-search check below can be true and
            ' GetTaxes gets a string.
            If IsNothing(sWord) Then
                sWord = ""
            End If
            dtTax = oHospitalBLL.GetTaxes(sWord)
            If dtTax.Rows.Count > 0 Then
                sbTax.AppendLine("<Ul>")
            ElseIf dtTax.Rows.Count = 0 And sWord = "" Then
                sbTax.AppendLine("<Ul>")
                sbTax.AppendLine("<li>No data found.</li>")
                sbTax.AppendLine("</Ul>")
            End If
            For Each drTax As DataRow In dtTax.Rows
                ' The code, the description and Txn_Salper go to InsertTax before the control id.
                ' The label reads TXC_DESC, which DataRow column lookup matches to Txc_Desc
                ' regardless of case.
                sbTax.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertTax('" & JsArg(drTax("Tx_Code")) & "','" & JsArg(drTax("Txc_Desc")) & "','" & JsArg(drTax("Txn_Salper")) & "','" & JsArg(ctrlId) & "');"">" & HighlightMatch(drTax("TXC_DESC").ToString(), sWord) & "</a></li>")
            Next
            ' This closing tag is guarded by the same row count as the opening one. The "No data
            ' found." list therefore closes itself above.
            If dtTax.Rows.Count > 0 Then
                sbTax.AppendLine("</Ul>")
            End If
            Response.Write(sbTax.ToString())
        Catch ex As Exception
            obj.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

End Class
