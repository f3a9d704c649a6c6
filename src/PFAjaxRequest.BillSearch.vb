' Searches outpatient bills and renders them as an HTML fragment written straight to the response.
' OP_Search turns its filter arguments, plus the session and request values it reads, into a SQL
' WHERE fragment and hands that to OPBillBLL.GetOPBill. It then builds markup in a single
' StringBuilder. Mode "S" gives a compact grid. Any other mode gives a dashboard table with edit
' and print buttons for each bill, followed by a summary panel of counts. Hospital settings supply
' the decimal places for amounts and the path for patient photos. Output is flushed only once, at
' the end of each branch, so any failure before that writes nothing.
Imports System
Imports System.Web
Imports System.Web.Services
Imports Microsoft.VisualBasic
Imports System.Web.Services.Protocols
Imports System.Web.Script.Services
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports System.Text
Imports System.IO
Imports System.Reflection
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Globalization
Imports CylazaFx40
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.Core
Imports System.Web.Script.Serialization.JavaScriptSerializer
Partial Class PFAjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Filters that are empty or hold a placeholder ("0" for numbers, "--Select--" for dropdowns)
    ''' are left out of the WHERE clause. mode "S" picks the compact grid, and any other value picks
    ''' the dashboard. mhCode has three cases: a real code filters on that code, "0" drops the
    ''' mh_code condition altogether, and an empty value falls back to Session("HoCode"). The method
    ''' returns nothing. Its only output is what it writes to Response.
    ''' </summary>
    Private Sub OP_Search(ByVal FromDate As String, ByVal ToDate As String, ByVal billno As String, ByVal ptNo As String, ByVal ptName As String, ByVal type As String, ByVal net As String, ByVal customer As String, ByVal billserial As String, Optional ByVal mode As String = "", Optional mhCode As String = "")
        Dim gn As New GenFunction
        Dim dt As New DataTable
        Dim dtToDate As Date
        Dim dtFromDate As Date
        Dim html As StringBuilder = New StringBuilder()
        Dim j As Integer = 0
        Dim StrWhere As String = ""
        Dim oSettingsBLL As New SettingsBLL
        Dim oHospsetting As New HospitalSettingsDto
        Dim oOPBll As New OPBillBLL
        Dim oPatientBll As New PatientBLL
        Try

            Dim countdr As Integer
            dt = New DataTable
            Dim dr As DataRow

            Dim dtblDue As DataTable
            Dim strDue As String

            Dim i As Integer
            ' Both dates are read with the mask "dd/MM/yyyy". Text that cannot be parsed, such as
            ' "abc", falls back to today. An empty FromDate skips the assignment, so dtFromDate
            ' keeps the default Date value and the lower bound is formatted from that.
            If FromDate = "" Then
            Else
                If gn.ConvertToDate(FromDate, dtFromDate, "dd/MM/yyyy") = False Then
                    dtFromDate = Date.Today()
                End If
            End If
            ' If the end date fails to parse, it falls back to the parsed start date, so the
            ' BETWEEN below collapses to that one day.
            If ToDate = "" Then
            Else
                If gn.ConvertToDate(ToDate, dtToDate, "dd/MM/yyyy") = False Then
                    dtToDate = dtFromDate
                End If
            End If
            ' The mh_code condition ends in "and" because the date condition is always appended
            ' right after it. That ordering stops the WHERE fragment from ever ending on a
            ' dangling "and". Single quotes are doubled so a value like O'Neil stays inside its
            ' SQL literal.
            If mhCode <> "" And mhCode <> "0" Then
                StrWhere = StrWhere & "   OPBILLMAST.mh_code ='" & mhCode.Replace("'", "''") & "' and  "

            ElseIf mhCode = "0" Then

            Else
                StrWhere = StrWhere & "   OPBILLMAST.mh_code ='" & Session("HoCode") & "' and  "

            End If


            ' An empty ToDate gives an open-ended ">=" range. Otherwise BETWEEN runs to 23:59:59
            ' on the end day, so bills stamped later on that day still match. Both dates are
            ' formatted with InvariantCulture so the text always matches the 'dd/MM/yyyy' mask
            ' that TO_DATE is given, whatever the server culture.
            If ToDate = "" Then
                StrWhere = StrWhere & " OPBILLMAST.OPD_DATE >= TO_DATE ('" & dtFromDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "',  'dd/MM/yyyy')"
            Else
                StrWhere = StrWhere & " OPBILLMAST.OPD_DATE BETWEEN TO_DATE ('" & dtFromDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "',  'dd/MM/yyyy') " & _
                   " And TO_DATE ('" & dtToDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " 23:59:59',  'dd/MM/yyyy hh24:mi:ss') " & " "
            End If
            ' Every condition from here on starts with " and ", which relies on the date condition
            ' always coming before it.
            If billno.Trim.Length > 0 And billno <> "0" Then
                StrWhere = StrWhere & " and OPBILLMAST.OP_NO ='" & billno.Replace("'", "''") & "'  "
            End If
            ' The typed patient number is first normalised by PatientBLL.PatientNumberConvert. It
            ' is then matched with LIKE '%...%', so a fragment of the number finds every patient
            ' number that contains it.
            If ptNo.Trim.Length > 0 And ptNo <> "0" Then
                ptNo = oPatientBll.PatientNumberConvert(ptNo.Trim())
                StrWhere = StrWhere & " and OPBILLMAST.PT_NO Like ('%" & ptNo.Replace("'", "''") & "%')  "
            End If
            ' Upper is applied to the search text on the database side, so the typed name is
            ' compared in upper case against PTC_PTNAME as stored.
            If ptName.Trim.Length > 0 And ptName <> "0" Then
                StrWhere = StrWhere & " and PATIENT.PTC_PTNAME Like Upper('%" & ptName.Replace("'", "''") & "%')  "
            End If
            ' type carries the comparison operator and net the amount. The condition is added only
            ' when the operator is in the fixed list and the amount parses as an invariant-culture
            ' decimal. Anything else drops the filter silently. For example, ">=" with "1,500.50"
            ' parses under NumberStyles.Number to 1500.50 and appends " and OPBILLMAST.OPN_NETAMT
            ' >= 1500.50 ". Only the parsed number is written into the SQL, never the raw text.
            If type.Trim.Length > 0 And net <> "" Then
                Dim netValue As Decimal
                If New String() {"=", "<", ">", "<=", ">=", "<>", "!="}.Contains(type.Trim()) AndAlso Decimal.TryParse(net.Trim(), NumberStyles.Number, CultureInfo.InvariantCulture, netValue) Then
                    StrWhere = StrWhere & " and OPBILLMAST.OPN_NETAMT " & type.Trim() & " " & netValue.ToString(CultureInfo.InvariantCulture) & " "
                End If
            End If
            ' "--Select--" is the dropdown placeholder meaning no customer was chosen, so it adds
            ' no filter.
            If customer.Trim.Length > 0 And customer <> "--Select--" Then
                StrWhere = StrWhere & " and OPBILLMAST.Cu_Code = '" & customer.Replace("'", "''") & "' "
            End If
            If billserial.Trim.Length > 0 And billserial <> "--Select--" Then
                StrWhere = StrWhere & " and OPBILLMAST.Bl_Code = '" & billserial.Replace("'", "''") & "' "
            End If
            ' The doctor filter is read from the request collection rather than from a parameter.
            ' Request(key) looks through the query string, form, cookies and server variables. The
            ' IsNothing check covers requests that do not carry the key.
            If IsNothing(Request("Docode")) = False AndAlso Request("Docode").ToString.Trim.Length > 0 Then
                StrWhere = StrWhere & " and OPBILLMAST.Do_Code = '" & Request("Docode").Replace("'", "''") & "' "

            End If

            ' GetOPBill receives only the condition text. Every column read below (OPD_DATE,
            ' OP_VISTNO, OPC_SLNO, OPC_CACR, PT_NO, SAC_ALIAS, PTC_PTNAME, Doc_Name, the amounts,
            ' OPN_CANCEL, and in dashboard mode also PATIENTPHOTO, DO_CODE and Split) must be
            ' present in its result.
            dt = oOPBll.GetOPBill(StrWhere)




            ' The settings supply HospitalDecimal, the number of decimal places for every amount,
            ' and WebImagePath, the base URL for patient photos in dashboard mode.
            oHospsetting = oSettingsBLL.GetHospitalSettings()
            If mode = "S" Then

                ' The compact grid has twelve header columns. Each body row must emit exactly
                ' twelve cells, which is why the type and status branches write an empty cell
                ' rather than skipping one.
                html.AppendLine("<div id='divConsoleGrid' class='LGShadow' >")
                html.AppendLine("   " & vbTab & "<div id='divConsoleGridDetails' style='Height:100%' >")
                html.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable datatable' id='tblSearch' >")
                html.AppendLine("    <thead>")
                html.AppendLine("      <tr role='row' >")

                html.AppendLine("       <th  class='TAL W2 hd'>Sl# </th>")
                html.AppendLine("       <th  class='TAL hd'>Bill Date</th>")
                html.AppendLine("        <th  class='TAL hd'>Bill#</th>")
                html.AppendLine("        <th  class='TAL hd'>Type</th>")
                html.AppendLine("        <th  class='TAL hd'> Patient ID</th>")
                html.AppendLine("        <th  class='TAL hd'> Patient Name</th>")
                html.AppendLine("        <th  class='TAL hd'> Doctor</th>")
                html.AppendLine("        <th  class='TAR W10 hd' style='text-align: right;'> Patient Payable</th>")
                html.AppendLine("        <th  class='TAR W10 hd' style='text-align: right;'> Credit</th>")
                html.AppendLine("        <th  class='TAR W10 hd' style='text-align: right;'> Credit Received</th>")
                html.AppendLine("        <th  class='TAR W10 hd' style='text-align: right;'> Amount</th>")
                html.AppendLine("        <th  class='TAL hd'style='padding-left:10px'>Status</th>")
                html.AppendLine("      </tr>")
                html.AppendLine("     </thead>")
                html.AppendLine("     <tbody >")
                j = 0

                ' j counts rendered rows. It serves both as the serial-number column and as the
                ' test for an empty result below.
                For Each dr In dt.Rows

                    If True Then
                        j = j + 1

                        html.AppendLine("<tr>")
                        html.AppendLine("<td class='TAL W2'>" & j & "</td>")
                        ' The hidden inputs carry the visit number and the bill serial (OPC_SLNO)
                        ' in data attributes for client script to read from the row. Values are
                        ' passed through HtmlText before going into the markup.
                        html.AppendLine("<td>" & CDate(dr.Item("OPD_DATE")).ToString("dd/MM/yyyy") & " <input id='vscslno' type='hidden'  data-vscslno='" & HtmlText(dr.Item("OP_VISTNO")) & "' class ='noclass' /></td>")
                        html.AppendLine("<td>" & HtmlText(dr.Item("OP_NO")) & " <input id='opcslno' type='hidden'  data-opcslno='" & HtmlText(dr.Item("OPC_SLNO")) & "' class ='noclass' value='" & HtmlText(dr.Item("OPC_SLNO")) & "' />   </td>")
                        ' Codes not listed here, and nulls, write an empty cell, so the row keeps
                        ' the header's columns.
                        If IsDBNull(dr.Item("OPC_CACR")) = False Then
                            Select Case dr.Item("OPC_CACR").ToString()
                                Case "O"
                                    html.AppendLine("<td> OP Credit </td>")
                                Case "C"
                                    html.AppendLine("<td> Cash  </td>")
                                Case "R"
                                    html.AppendLine("<td> Credit </td>")
                                Case "M"
                                    html.AppendLine("<td> Complimentary </td>")
                                Case "I"
                                    html.AppendLine("<td> Inpatient Credit </td>")
                                Case Else
                                    html.AppendLine("<td></td>")
                            End Select
                        Else
                            html.AppendLine("<td></td>")
                        End If
                        html.AppendLine("<td>" & HtmlText(dr.Item("PT_NO")) & "</td>")
                        html.AppendLine("<td style='  text-overflow: ellipsis;max-width: 150px;'  class='TAL'>" & HtmlText(dr.Item("SAC_ALIAS").ToString().Replace(".", "")) & ". " & HtmlText(dr.Item("PTC_PTNAME")) & "</td>")
                        html.AppendLine("<td style='  text-overflow: ellipsis;max-width: 150px;' class='TAL'>Dr. " & HtmlText(dr.Item("Doc_Name")) & "</td>")



                        ' The FormatNumber arguments are the value, the digits after the decimal
                        ' point, leading digit, parentheses for negatives and digit grouping. The
                        ' last argument, TriState.False, turns grouping off. So with
                        ' HospitalDecimal 2, an amount of 1234.5 renders as "1234.50".
                        html.AppendLine("<td class='CBillTd' style='text-align:right;'>" & FormatNumber(dr.Item("PTPAYABLE"), oHospsetting.HospitalDecimal, TriState.UseDefault, TriState.UseDefault, TriState.False) & "</td>")
                        html.AppendLine("<td class='CBillTd' style='text-align:right;'>" & FormatNumber(dr.Item("OPN_CREDIT"), oHospsetting.HospitalDecimal, TriState.UseDefault, TriState.UseDefault, TriState.False) & "</td>")
                        html.AppendLine("<td class='CBillTd' style='text-align:right;'>" & FormatNumber(dr.Item("OPN_CRRECVD"), oHospsetting.HospitalDecimal, TriState.UseDefault, TriState.UseDefault, TriState.False) & "</td>")
                        html.AppendLine("<td class='CBillTd' style='text-align:right;'>" & FormatNumber(dr.Item("OPN_NETAMT"), oHospsetting.HospitalDecimal, TriState.UseDefault, TriState.UseDefault, TriState.False) & "</td>")
                        ' OPN_CANCEL "C" marks a cancelled bill. In the compact grid every other
                        ' bill shows a blank status cell.
                        If dr.Item("OPN_CANCEL").ToString = "C" Then
                            html.AppendLine("<td><div class='Cancelled RowLegend'>Cancelled</div></td>")
                        Else

                            html.AppendLine("<td></td>")
                        End If

                        html.AppendLine("</tr>")
                    End If

                Next

                ' When no rows were rendered, a single centred "No Bills !" row takes the place of
                ' the body, so the table is never left empty.
                If j = 0 Then
                    html.AppendLine("<tr>")
                    html.AppendLine("<td colspan='22' style='text-align:center'>No Bills !</td>")
                    html.AppendLine("</tr>")
                End If
                html.AppendLine("        </tbody></table>")
                html.AppendLine("    </div>")

                ' In compact mode only the grid is written. No summary panel is produced.
                Response.Write(html.ToString())

            Else

                ' The dashboard table places a narrow spacer column between each pair of data
                ' columns. Body rows follow the same pattern with empty width:5px cells, so
                ' headers and cells line up.
                html.AppendLine("<div id='DivDashBoardOP' class='LGShadow'  >")
                html.AppendLine("   <h1>BILL SEARCH</h1>")
                html.AppendLine("   " & vbTab & "<div id='DivOutPatListPending' style='Height:100%;    overflow: hidden;' >")
                html.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting1' >")
                html.AppendLine("    <thead>")
                html.AppendLine("      <tr>")
                html.AppendLine("        <th>&nbsp;&nbsp;</th>")
                html.AppendLine("        <th align='center'>Sl#</th>")

                html.AppendLine("        <th>&nbsp;&nbsp;</th>")
                html.AppendLine("        <th>Bill Date</th>")
                html.AppendLine("        <th>&nbsp;&nbsp;</th>")
                html.AppendLine("        <th>Bill#</th>")
                html.AppendLine("        <th>&nbsp;&nbsp;</th>")
                html.AppendLine("        <th>Bill Type </th>")
                html.AppendLine("        <th>&nbsp;&nbsp;</th>")
                html.AppendLine("        <th>Patient ID</th>")
                html.AppendLine("        <th>&nbsp;&nbsp;</th>")
                html.AppendLine("        <th>Patient Name</th>")
                html.AppendLine("        <th>&nbsp;&nbsp;</th>")
                html.AppendLine("        <th>Doctor</th>")
                html.AppendLine("        <th>&nbsp;&nbsp;</th>")
                html.AppendLine("        <th  style='text-align:right;'> Amount</th>")
                html.AppendLine("        <th style='width:5px'>&nbsp;&nbsp;</th>")
                html.AppendLine("        <th  style='width:5px;text-align:right;'></th>")
                html.AppendLine("        <th>&nbsp;&nbsp</th>")


                html.AppendLine("        <th>&nbsp;&nbsp</th>")
                html.AppendLine("        <th>&nbsp;&nbsp</th>")
                html.AppendLine("        <th>&nbsp;&nbsp</th>")
                html.AppendLine("      </tr>")
                html.AppendLine("     </thead>")
                html.AppendLine("     <tbody >")
                j = 0

                For Each dr In dt.Rows

                    If True Then
                        j = j + 1

                        html.AppendLine("<tr>")
                        html.AppendLine("<td style='width:5px' ></td>")
                        html.AppendLine("<td>" & j & "</td>")
                        html.AppendLine("<td style='width:5px'></td>")
                        html.AppendLine("<td>" & CDate(dr.Item("OPD_DATE")).ToString("dd/MM/yyyy") & " <input id='vscslno' type='hidden'  data-vscslno='" & HtmlText(dr.Item("OP_VISTNO")) & "' class ='noclass' /></td>")
                        html.AppendLine("<td style='width:5px'></td>")

                        html.AppendLine("<td>" & HtmlText(dr.Item("OP_NO")) & " <input id='opcslno' type='hidden'  data-opcslno='" & HtmlText(dr.Item("OPC_SLNO")) & "' class ='noclass' value='" & HtmlText(dr.Item("OPC_SLNO")) & "' />   </td>")
                        html.AppendLine("<td style='width:5px'></td>")
                        If IsDBNull(dr.Item("OPC_CACR")) = False Then
                            Select Case dr.Item("OPC_CACR").ToString()
                                Case "O"
                                    html.AppendLine("<td> OP Credit </td>")
                                Case "C"
                                    html.AppendLine("<td> Cash  </td>")
                                Case "R"
                                    html.AppendLine("<td> Credit </td>")
                                Case "M"
                                    html.AppendLine("<td> Complimentary </td>")
                                Case "I"
                                    html.AppendLine("<td> Inpatient Credit </td>")
                                Case Else
                                    html.AppendLine("<td></td>")
                            End Select
                        Else
                            html.AppendLine("<td></td>")
                        End If
                        html.AppendLine("<td style='width:5px'></td>")
                        html.AppendLine("<td>" & HtmlText(dr.Item("PT_NO")) & "</td>")
                        html.AppendLine("<td style='width:5px'></td>")
                        html.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")
                        ' With no photo on record, a placeholder image is shown, and it also
                        ' carries the doctor code. Otherwise the URL is WebImagePath +
                        ' "/PatientPhoto/" + the stored file name. Both images carry data-ptno and
                        ' the PLink class so client script can open the patient.
                        If IsDBNull(dr.Item("PATIENTPHOTO")) = True Then
                            html.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient' class='PLink' data-ptno='" & HtmlText(dr.Item("PT_NO")) & "' data-docode='" & HtmlText(dr.Item("DO_CODE")) & "'/>")
                        Else
                            html.AppendLine("<img src='" & oHospsetting.WebImagePath & "/PatientPhoto/" & HtmlText(dr.Item("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient' class='PLink' data-ptno='" & HtmlText(dr.Item("PT_NO")) & "'/>")
                        End If
                        ' Dots are stripped from the salutation and ". " is then appended. So
                        ' "Mr." and "Mr" both render as "Mr. " followed by the name, with no
                        ' doubled dot.
                        html.AppendLine("" & HtmlText(dr.Item("SAC_ALIAS").ToString().Replace(".", "")) & ". " & HtmlText(dr.Item("PTC_PTNAME")) & "</td>")
                        html.AppendLine("<td style='width:5px'></td>")
                        ' Unlike the compact grid, which always prefixes "Dr. ", a null doctor
                        ' name here gives a plain empty cell.
                        If IsDBNull(dr.Item("Doc_Name")) = False Then
                            html.AppendLine("<td>" & HtmlText(dr.Item("Doc_Name")) & "</td>")
                        Else
                            html.AppendLine("<td></td>")

                        End If

                        html.AppendLine("        <td>&nbsp;&nbsp;</td>")

                        html.AppendLine("<td class='CBillTd' style='text-align:right;'>" & FormatNumber(dr.Item("OPN_NETAMT"), oHospsetting.HospitalDecimal, TriState.UseDefault, TriState.UseDefault, TriState.False) & "</td>")
                        html.AppendLine("<td style='width:5px'></td>")

                        html.AppendLine("<td style='width:5px'></td>")
                        If dr.Item("OPN_CANCEL").ToString = "C" Then
                            html.AppendLine("<td><div class='Cancelled RowLegend'>Cancelled</div></td>")
                        Else

                            html.AppendLine("<td><div class='Consulted RowLegend'>Billed</div></td>")


                        End If
                        html.AppendLine("<td style='width:5px'></td>")

                        ' For each displayed bill, a separate lookup by OPC_SLNO asks whether
                        ' due-collection records exist. Any returned row sets the flag to "Y",
                        ' which then travels in the print button's data-due attribute. This adds
                        ' one extra query per displayed bill.
                        dtblDue = New DataTable
                        dtblDue = oOPBll.GetDueCollectionDetailsForPrint(dr.Item("OPC_SLNO"))

                        If dtblDue.Rows.Count > 0 Then
                            strDue = "Y"
                        Else
                            strDue = "N"
                        End If


                        ' Cancelled bills get no edit or print images. The two other branches
                        ' differ only in data-split, which copies the Split column as "Y" or "N"
                        ' for the client print handler. Both also pass the bill serial, the due
                        ' flag, the cancel flag and the patient-payable amount.
                        If dr.Item("OPN_CANCEL").ToString = "C" Then

                            html.AppendLine("<td  class ='btnclass'>")
                            html.AppendLine("<td  class ='btnclass'>")

                        ElseIf dr.Item("Split").ToString = "Y" Then
                            html.AppendLine("<td  class ='btnclass'>  <img id='btnEdit' src='../img/Edit.png' CssClass ='btnclass'  alt='' title ='Edit Bill' />")
                            html.AppendLine("<td  class ='btnclass'>  <img id='btnPrint' src='../img/print.png' CssClass ='btnclass'  alt='' title ='Print Bill' data-opcslno='" & HtmlText(dr.Item("OPC_SLNO")) & "' data-split='Y' data-due='" & strDue & "' data-opcancel='" & HtmlText(dr.Item("OPN_CANCEL")) & "' data-opppay='" & HtmlText(dr.Item("PTPAYABLE")) & "' />")

                        Else
                            html.AppendLine("<td  class ='btnclass'>  <img id='btnEdit' src='../img/Edit.png' CssClass ='btnclass'  alt='' title ='Edit Bill' />")
                            html.AppendLine("<td  class ='btnclass'>  <img id='btnPrint' src='../img/print.png' CssClass ='btnclass'  alt='' title ='Print Bill' data-opcslno='" & HtmlText(dr.Item("OPC_SLNO")) & "' data-split='N' data-due='" & strDue & "' data-opcancel='" & HtmlText(dr.Item("OPN_CANCEL")) & "' data-opppay='" & HtmlText(dr.Item("PTPAYABLE")) & "'/>")
                        End If


                        html.AppendLine("</tr>")
                    End If

                Next



                If j = 0 Then
                    html.AppendLine("<tr>")
                    html.AppendLine("<td colspan='22' style='text-align:center'>No Bills !</td>")
                    html.AppendLine("</tr>")
                End If
                html.AppendLine("        </tbody></table>")
                html.AppendLine("    </div>")

                StrWhere = ""
                i = 0
                ' The summary panel counts rows by OPC_CACR with DataTable.Select, and only "M",
                ' "R" and "C" get their own boxes. "O" and "I" bills appear only in the total,
                ' which is the full row count. For example, 3 cash, 1 credit and 2
                ' inpatient-credit bills show Complimentary 0, Credit 1, Cash 3 and Total Bills 6.
                html.AppendLine("         <div id='DivRightSummary' class='LGShadow'  style='height: 464px;'>                  ")
                html.AppendLine(" " & vbTab & "<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
                html.AppendLine("      <!-- Summary Values and Notes -->                               ")

                countdr = dt.Select("[OPC_CACR]='M'").Count
                html.AppendLine("     <div class='SummaryMain'>                                        ")
                html.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & countdr & "</div>")
                html.AppendLine("         <div class='SummaryNote'>Complimentary Bills</div>          ")
                html.AppendLine("     </div>")

                countdr = dt.Select("[OPC_CACR]='R'").Count
                html.AppendLine("     <div class='SummaryMain'>                                        ")
                html.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & countdr & "</div>")
                html.AppendLine("         <div class='SummaryNote'>Credit Bills</div>              ")
                html.AppendLine("     </div>")

                countdr = dt.Select("[OPC_CACR]='C'").Count
                i = i + countdr
                html.AppendLine("     <div class='SummaryMain'>                                        ")
                html.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & countdr & "</div>")
                html.AppendLine("         <div class='SummaryNote'>Cash Bills</div>           ")
                html.AppendLine("     </div> ")

                ' The total is taken from dt.Rows.Count, which equals the j counter because every
                ' row is rendered.
                countdr = dt.Rows.Count
                html.AppendLine("     <div class='SummaryMain'>                                        ")
                html.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & countdr & "</div>")
                html.AppendLine("         <div class='SummaryNote'><b class='DocName'>Total Bills</b></div>  ")
                html.AppendLine("     </div>")

                html.AppendLine(" </div> ")
                ' The table and the summary are written together in one Response.Write, so the
                ' client receives both parts or neither.
                Response.Write(html.ToString())
            End If
        Catch ex As Exception
            ' Failures are logged with the method name, the message and the raw request URL. The
            ' HTML built so far is discarded rather than written, so the client gets no markup
            ' from this call.
            Dim oGn As New GenFunction
            oGn.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex)
        End Try
    End Sub

End Class
