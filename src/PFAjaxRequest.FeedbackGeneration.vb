' Builds an HTML table of patients for feedback generation and writes it straight to the response
' of this page, which implements IRequiresSessionState so session state is available while it
' runs. FB_GetPatientsForFbGeneration picks a list by its Type argument: current in-patients
' ("I"), in-patients with a discharge request on the chosen date ("D"), or today's out-patient
' visits ("O"). Each branch fetches a DataTable through PatientFeedBackBLL and reads hospital
' settings for the photo path and appointment mode. It then appends header and row markup to one
' StringBuilder and sends it with a single Response.Write. An exception is logged instead of
' reaching the caller, and one raised before that final write leaves the response without a table.
Imports System.Web.UI
Imports Cylaza.Mediware.CAS.Security.Entities
Imports Cylaza.Mediware.CAS.Security.BLL
Imports Cylaza.Mediware.CAS.Security.DAL
Imports System.Data.OleDb
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Configuration
Imports System
Imports System.IO
Imports System.Drawing.Color
Imports System.Drawing
Imports System.Globalization
Imports Cylaza.Mediware.CAS
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.DATA
Imports System.Text
Imports System.Web.UI.WebControls.Expressions
Imports Cylaza.Mediware.CAS.CBBLL
Imports Cylaza.Mediware.CAS.Core.PatientVisitDtoAdditional

Partial Public Class PFAjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


    ''' <summary>
    ''' Renders the patient list for one feedback category into the HTTP response. FromDate is
    ''' expected as dd/MM/yyyy, and Type selects the list. A Type other than "I", "D" or "O" matches
    ''' no Case, so this method writes nothing. The three branches share the same row counter,
    ''' age-building steps and empty-list message pattern, and differ in query, columns and heading.
    ''' </summary>
    Private Sub FB_GetPatientsForFbGeneration(ByVal FromDate As String, ByVal Type As String)
        Dim genclass As New GenFunction
        Dim objPatientFeedbackBLL As New Domain.PatientFeedBackBLL



        ' Hospital settings supply WebImagePath, which is prefixed to photo file names, and
        ' AppointmentMode, which decides whether the out-patient table has a Token column.
        Dim objHosSetDto As HospitalSettingsDto


        Dim dtInPatients As New DataTable
        Dim dtAppList As New DataTable
        Dim strBuild As New StringBuilder
        Dim objSetBLL As Domain.SettingsBLL
        Dim fromdatereq As Date
        ' Running row number shown in the Sl# column. It is reset before each loop and also shows
        ' whether the query returned any rows, which decides if the "no patients" row is added.
        Dim count As Integer = 0
        Dim age As String
        Dim style As String = ""
        objSetBLL = New Domain.SettingsBLL
        objHosSetDto = New HospitalSettingsDto
        Try

            ' An empty FromDate means today. A non-empty string that ConvertToDate reports it
            ' cannot read with the dd/MM/yyyy mask, such as "abc", also falls back to today, so
            ' the SQL filters below get a real date either way.
            If FromDate = "" Then
                fromdatereq = Date.Today
            Else
                If Not genclass.ConvertToDate(FromDate, fromdatereq, "dd/MM/yyyy") Then
                    fromdatereq = Date.Today
                End If
            End If

            ' Loaded before the branch because all three tables use WebImagePath for patient
            ' photos.
            objHosSetDto = objSetBLL.GetHospitalSettings()


            Select Case Type


                Case "I"

                    ' The in-patient filter is appended to the BLL query as SQL text. It keeps
                    ' patients admitted on or before the requested day whose IPD_DISC and
                    ' IPC_STATUS are both null. Formatting with InvariantCulture keeps the "/"
                    ' separators literal, so the text matches Oracle's TO_DATE mask 'dd/MM/yyyy'
                    ' whatever the server culture is. FromDate itself is passed unparsed as the
                    ' first argument.
                    dtInPatients = objPatientFeedbackBLL.GetInPatientListFrontDesk(FromDate, "AND TRUNC(IPADMISS.IPD_DATE) <= TO_DATE ('" & fromdatereq.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "',  'dd/MM/yyyy') AND IPADMISS.IPD_DISC is null AND IPADMISS.IPC_STATUS is null")

                    ' The wrapper div ids and the table id tblOpWaiting are the same in all three
                    ' branches, so client script that reads this fragment finds the same ids
                    ' whatever Type was requested.
                    strBuild.AppendLine("<div id='DivDashBoardOP' class='LGShadow' style='height: 408px;width:100%;'>")
                    strBuild.AppendLine("   <h1>In Patients List</h1>")
                    strBuild.AppendLine("   	<div id='DivOutPatListPending' style='height:362px'>")
                    strBuild.AppendLine("    <table width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting' >")
                    strBuild.AppendLine("    <thead>")
                    strBuild.AppendLine("      <tr>")
                    strBuild.AppendLine("        <th></th>")
                    strBuild.AppendLine("        <th>&nbsp;</th>")
                    strBuild.AppendLine("        <th align='center'>Sl#</th>")
                    strBuild.AppendLine("        <th>&nbsp;</th>")
                    strBuild.AppendLine("        <th>Patient ID</th>")
                    strBuild.AppendLine("        <th>&nbsp;</th>")
                    strBuild.AppendLine("        <th>&nbsp;</th>")
                    strBuild.AppendLine("        <th>Patient Name</th>")
                    strBuild.AppendLine("        <th>Age/Gender</th>")
                    strBuild.AppendLine("        <th>IP No</th>")
                    strBuild.AppendLine("        <th>&nbsp;</th>")
                    strBuild.AppendLine("        <th>BedNo</th>")
                    strBuild.AppendLine("        <th>Room Type</th>")
                    strBuild.AppendLine("        <th>Admitted Date</th>")

                    ' There are sixteen header cells in all. The empty-list row below uses
                    ' colspan='16' to span exactly this width, so adding or removing a column
                    ' means changing the header, the row cells and that colspan together.
                    strBuild.AppendLine("        <th width='5%'>&nbsp;</th>")
                    strBuild.AppendLine("        <th>Feedback count</th>")

                    strBuild.AppendLine("      </tr>")
                    strBuild.AppendLine("     </thead>")
                    strBuild.AppendLine("     <tbody >")


                    count = 0
                    ' Select with no filter returns every row in the table's existing order. The
                    ' count gives a one-based serial, so the third row shows 3.
                    For Each drIP As DataRow In dtInPatients.Select
                        count = count + 1
                        strBuild.AppendLine("<tr>")
                        ' Each row starts with a selection checkbox. In this branch the cells with
                        ' ids pt_No, ip_No and admit_Date carry the pt_no, IP_NO and AdmitDate
                        ' values for the row; the "D" branch does not set these ids.
                        strBuild.AppendLine("<td>  <input id='chkTick' class='chk' style='border-left: 3px solid #F00; !important' type='checkbox' /></td>")
                        strBuild.AppendLine("<td></td>")
                        strBuild.AppendLine("<td>" & count & "</td>")
                        strBuild.AppendLine("<td></td>")
                        strBuild.AppendLine("<td id='pt_No'>" & HttpUtility.HtmlEncode(drIP("pt_no")) & "</td>")
                        strBuild.AppendLine("<td></td>")
                        strBuild.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle' width:10%>")
                        ' A null PatientPhoto shows the default no-photo image. Otherwise the
                        ' encoded file name is joined under WebImagePath plus "/PatientPhoto/".
                        If IsDBNull(drIP("PatientPhoto")) Then
                            strBuild.AppendLine("<td><img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                        Else
                            strBuild.AppendLine("<td><img src='" & objHosSetDto.WebImagePath & "/PatientPhoto/" & HttpUtility.HtmlEncode(drIP("PatientPhoto")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                        End If

                        ' The name closes the cell that was opened with the photo. Database values
                        ' go through HtmlEncode, while the fixed markup strings are written as
                        ' they are.
                        strBuild.AppendLine(HttpUtility.HtmlEncode(drIP("PatientName")) & "</td>")
                        ' Age text is rebuilt for each row from three columns, and each part is
                        ' added only when it is non-null and above zero. For example, years 0,
                        ' months 3 and days 12 give "3M 12D", and years 5 with zero months and
                        ' days give "5Y ". If all three are null or zero, the cell shows only " /
                        ' " followed by the gender.
                        age = ""
                        If Not IsDBNull(drIP("PTN_YEARAGE")) Then
                            If drIP("PTN_YEARAGE") > 0 Then
                                age = "<span style='color:orangered;'>" & drIP("PTN_YEARAGE") & "</span>" & "Y "
                            End If
                        End If

                        If Not IsDBNull(drIP("PTN_MONTHAGE")) Then
                            If drIP("PTN_MONTHAGE") > 0 Then
                                age = age & "<span style='color:orangered;'>" & drIP("PTN_MONTHAGE") & "</span>" & "M "
                            End If
                        End If
                        If Not IsDBNull(drIP("PTN_DAYAGE")) Then
                            If drIP("PTN_DAYAGE") > 0 Then
                                age = age & "<span style='color:orangered;'>" & drIP("PTN_DAYAGE") & "</span>" & "D"
                            End If
                        End If

                        ' GetGender receives the raw PTC_SEX value, and its text is appended after
                        ' the slash.
                        strBuild.AppendLine("<td>" & age & " / " & GetGender(drIP("PTC_SEX")) & "</td>")
                        strBuild.AppendLine("<td id='ip_No'>" & HttpUtility.HtmlEncode(drIP("IP_NO")) & "</td>")
                        strBuild.AppendLine("<td></td>")

                        strBuild.AppendLine("<td>" & HttpUtility.HtmlEncode(drIP("BedNo")) & "</td>")
                        strBuild.AppendLine("<td>" & HttpUtility.HtmlEncode(drIP("RoomType")) & "</td>")
                        strBuild.AppendLine("<td id='admit_Date'>" & HttpUtility.HtmlEncode(drIP("AdmitDate")) & "</td>")
                        style = ""
                        strBuild.AppendLine("<td></td>")
                        ' The feedback count comes from the query's "count" column and fills the
                        ' last of the sixteen cells.
                        strBuild.AppendLine("<td style='text-align: center;'>" & HttpUtility.HtmlEncode(drIP("count")) & "</td>")
                        style = style & "data-ptno='" & drIP("PTC_MOBILE") & "' "

                        style = ""
                        strBuild.AppendLine("</tr>")
                    Next

                    ' When the query returns no rows, a single full-width message row is added, so
                    ' the tbody always has at least one row in this branch.
                    If count = 0 Then
                        strBuild.AppendLine("<tr>")
                        strBuild.AppendLine("<td colspan='16' style='text-align:center'>No In Patients !</td>")
                        strBuild.AppendLine("</tr>")
                    End If

                    strBuild.AppendLine("        </tbody></table>")
                    strBuild.AppendLine("    </div>")
                    strBuild.AppendLine(" </div>")
                    ' The whole table is written in one call after it is built, so an exception
                    ' partway through the loop leaves nothing from this branch in the response.
                    Response.Write(strBuild.ToString())
                Case "D"
                    ' The discharge branch keeps in-patients whose IPC_DICREQSTATUS is 'Y' and
                    ' whose IP_NO has a DISREQUESTDETL row with REQ_DATE on the requested day.
                    ' TRUNC drops the time part, so a request at any time on that day matches.
                    ' Unlike the "I" branch, the admission-date check and the null
                    ' IPD_DISC/IPC_STATUS checks are not applied here.
                    dtInPatients = objPatientFeedbackBLL.GetInPatientListFrontDesk(FromDate, "AND  IPADMISS.IPC_DICREQSTATUS ='Y' AND IPADMISS.IP_NO in (SELECT IP_NO FROM DISREQUESTDETL WHERE TRUNC(DISREQUESTDETL.REQ_DATE) =TO_DATE ('" & fromdatereq.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "',  'dd/MM/yyyy')) ")

                    strBuild.AppendLine("<div id='DivDashBoardOP' class='LGShadow' style='height: 408px;width:100%;'>")
                    strBuild.AppendLine("   <h1>Discharge Requested In Patients List</h1>")
                    strBuild.AppendLine("   	<div id='DivOutPatListPending' style='height:362px'>")
                    strBuild.AppendLine("    <table width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting' >")
                    strBuild.AppendLine("    <thead>")
                    strBuild.AppendLine("      <tr>")
                    ' The header mirrors the "I" table column for column, with sixteen cells, but
                    ' shows "$" instead of a blank first heading.
                    strBuild.AppendLine("        <th>$</th>")
                    strBuild.AppendLine("        <th>&nbsp;</th>")
                    strBuild.AppendLine("        <th align='center'>Sl#</th>")
                    strBuild.AppendLine("        <th>&nbsp;</th>")
                    strBuild.AppendLine("        <th>Patient ID</th>")
                    strBuild.AppendLine("        <th>&nbsp;</th>")
                    strBuild.AppendLine("        <th>&nbsp;</th>")
                    strBuild.AppendLine("        <th>Patient Name</th>")
                    strBuild.AppendLine("        <th>Age/Gender</th>")
                    strBuild.AppendLine("        <th>IP No</th>")
                    strBuild.AppendLine("        <th>&nbsp;</th>")
                    strBuild.AppendLine("        <th>BedNo</th>")
                    strBuild.AppendLine("        <th>Room Type</th>")
                    strBuild.AppendLine("        <th>Admitted Date</th>")
                    strBuild.AppendLine("        <th width='5%'>&nbsp;</th>")
                    strBuild.AppendLine("        <th>Feedback Count</th>")
                    strBuild.AppendLine("      </tr>")
                    strBuild.AppendLine("     </thead>")
                    strBuild.AppendLine("     <tbody >")


                    count = 0
                    ' Rows are rendered the same way as in the "I" branch, with the same age rules
                    ' and photo fallback. They do not have the cell ids or the red left border on
                    ' the checkbox.
                    For Each drIP As DataRow In dtInPatients.Select
                        count = count + 1
                        strBuild.AppendLine("<tr>")
                        strBuild.AppendLine("<td>  <input id='chkTick' class='chk' type='checkbox' /></td>")
                        strBuild.AppendLine("<td></td>")
                        strBuild.AppendLine("<td>" & count & "</td>")
                        strBuild.AppendLine("<td></td>")
                        strBuild.AppendLine("<td>" & HttpUtility.HtmlEncode(drIP("pt_no")) & "</td>")
                        strBuild.AppendLine("<td></td>")
                        strBuild.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle' width:10%>")
                        If IsDBNull(drIP("PatientPhoto")) Then
                            strBuild.AppendLine("<td><img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                        Else
                            strBuild.AppendLine("<td><img src='" & objHosSetDto.WebImagePath & "/PatientPhoto/" & HttpUtility.HtmlEncode(drIP("PatientPhoto")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                        End If

                        strBuild.AppendLine(HttpUtility.HtmlEncode(drIP("PatientName")) & "</td>")
                        age = ""
                        If Not IsDBNull(drIP("PTN_YEARAGE")) Then
                            If drIP("PTN_YEARAGE") > 0 Then
                                age = "<span style='color:orangered;'>" & drIP("PTN_YEARAGE") & "</span>" & "Y "
                            End If
                        End If

                        If Not IsDBNull(drIP("PTN_MONTHAGE")) Then
                            If drIP("PTN_MONTHAGE") > 0 Then
                                age = age & "<span style='color:orangered;'>" & drIP("PTN_MONTHAGE") & "</span>" & "M "
                            End If
                        End If
                        If Not IsDBNull(drIP("PTN_DAYAGE")) Then
                            If drIP("PTN_DAYAGE") > 0 Then
                                age = age & "<span style='color:orangered;'>" & drIP("PTN_DAYAGE") & "</span>" & "D"
                            End If
                        End If

                        strBuild.AppendLine("<td>" & age & " / " & GetGender(drIP("PTC_SEX")) & "</td>")
                        strBuild.AppendLine("<td>" & HttpUtility.HtmlEncode(drIP("IP_NO")) & "</td>")
                        strBuild.AppendLine("<td></td>")

                        strBuild.AppendLine("<td>" & HttpUtility.HtmlEncode(drIP("BedNo")) & "</td>")
                        strBuild.AppendLine("<td>" & HttpUtility.HtmlEncode(drIP("RoomType")) & "</td>")
                        strBuild.AppendLine("<td>" & HttpUtility.HtmlEncode(drIP("AdmitDate")) & "</td>")
                        style = ""
                        strBuild.AppendLine("<td></td>")


                        strBuild.AppendLine("<td style='text-align: center;'>" & HttpUtility.HtmlEncode(drIP("count")) & "</td>")
                        style = style & "data-ptno='" & drIP("PTC_MOBILE") & "' "

                        style = ""
                        strBuild.AppendLine("</tr>")
                    Next

                    ' This is the same sixteen-column message row as in the in-patient list.
                    If count = 0 Then
                        strBuild.AppendLine("<tr>")
                        strBuild.AppendLine("<td colspan='16' style='text-align:center'>No In Patients !</td>")
                        strBuild.AppendLine("</tr>")
                    End If

                    strBuild.AppendLine("        </tbody></table>")
                    strBuild.AppendLine("    </div>")
                    strBuild.AppendLine(" </div>")
                    Response.Write(strBuild.ToString())
                Case "O"
                    ' The out-patient query ignores FromDate and fromdatereq and uses the
                    ' database's current date through trunc(sysdate). So this list always shows
                    ' today's visits, whichever date the caller sent. The second argument is
                    ' passed as an empty string.
                    dtAppList = objPatientFeedbackBLL.GetOutPatientList(" AND TRUNC(visitdetl.vsd_date) = trunc(sysdate)", "")
                    strBuild.AppendLine(" <div id='DivDashBoardApp' class='LGShadow' style='height: 408px;width:100%;'>")
                    strBuild.AppendLine("    <h1>Outpatients List</h1>")
                    strBuild.AppendLine("        <div id='DivAppList' style='height:362px'>")

                    strBuild.AppendLine("<table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting'>  ")
                    strBuild.AppendLine("    <thead>")
                    strBuild.AppendLine("      <tr>")
                    strBuild.AppendLine("        <th align='center'>$</th>  ")
                    strBuild.AppendLine("        <th align='center'>Sl#</th>")
                    strBuild.AppendLine("        <th>&nbsp;</th>    ")
                    strBuild.AppendLine("        <th>&nbsp;</th>    ")
                    strBuild.AppendLine("        <th>Patient ID</th>")
                    strBuild.AppendLine("        <th>Patient Name</th>")
                    strBuild.AppendLine("        <th>Age/Gender</th>")
                    strBuild.AppendLine("        <th>Type</th>")
                    strBuild.AppendLine("        <th>Nationality</th>")
                    ' The Token heading appears only in Clinic appointment mode. The matching cell
                    ' inside the loop uses the same test, so header and rows stay aligned: the
                    ' header has 13 cells without Token and 14 with it.
                    If objHosSetDto.AppointmentMode = HospitalSettingsDto.AppointmentModes.Clinic Then
                        strBuild.AppendLine("        <th>Token</th>")
                    End If
                    strBuild.AppendLine("        <th>Arrived Time</th>")
                    strBuild.AppendLine("        <th>Status</th>")
                    strBuild.AppendLine("        <th width='5%'>&nbsp;</th>")
                    strBuild.AppendLine("        <th>Feedback Count</th>")

                    strBuild.AppendLine("      </tr>")
                    strBuild.AppendLine("     </thead>")
                    strBuild.AppendLine("     <tbody>")

                    count = 0
                    ' DataTable.Select keeps only visits whose VSC_STATUS is V, A, P or C. Rows
                    ' with any other status are left out and do not take a serial number.
                    For Each drApp As DataRow In dtAppList.Select("VSC_STATUS in ('V','A','P','C')")
                        count = count + 1
                        strBuild.AppendLine("<tr>")
                        strBuild.AppendLine("<td>  <input id='chkTick' class='chk' type='checkbox' /></td>")
                        strBuild.AppendLine("<td>" & count & "</td>")
                        strBuild.AppendLine("<td>&nbsp;</td>")
                        strBuild.AppendLine("<td>&nbsp;</td>")
                        strBuild.AppendLine("<td>" & HttpUtility.HtmlEncode(drApp("PT_NO")) & "</td>")
                        strBuild.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")
                        If IsDBNull(drApp("PATIENTPHOTO")) Then
                            strBuild.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                        Else
                            strBuild.AppendLine("<img src='" & objHosSetDto.WebImagePath & "/PatientPhoto/" & HttpUtility.HtmlEncode(drApp("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                        End If
                        ' The dots in sac_alias are removed before ". " is added, so "Mr." and
                        ' "Mr" both print as "Mr. " before the encoded patient name.
                        strBuild.AppendLine(HttpUtility.HtmlEncode(drApp("sac_alias").ToString.Replace(".", "")) & ". " & HttpUtility.HtmlEncode(drApp("PATIENTNAME")) & "</td>")


                        age = ""
                        If Not IsDBNull(drApp("PTN_YEARAGE")) Then
                            If drApp("PTN_YEARAGE") > 0 Then
                                age = "<span style='color:orangered;'>" & drApp("PTN_YEARAGE") & "</span>" & "Y "
                            End If
                        End If

                        ' Month and day are read from MONTHAGE and DAYAGE here, not from the
                        ' PTN_-prefixed names used in the in-patient queries. The year still comes
                        ' from PTN_YEARAGE, and the same non-null, above-zero rules apply.
                        If Not IsDBNull(drApp("MONTHAGE")) Then
                            If drApp("MONTHAGE") > 0 Then
                                age = age & "<span style='color:orangered;'>" & drApp("MONTHAGE") & "</span>" & "M "
                            End If
                        End If
                        If Not IsDBNull(drApp("DAYAGE")) Then
                            If drApp("DAYAGE") > 0 Then
                                age = age & "<span style='color:orangered;'>" & drApp("DAYAGE") & "</span>" & "D"
                            End If
                        End If
                        strBuild.AppendLine("<td>" & age & " / " & GetGender(drApp("PTC_SEX")) & "</td>")

                        ' A VSC_FIRST of "R" shows as Old, and any other non-null value shows as
                        ' New. A null value leaves the cell blank, which keeps the row's cell
                        ' count equal to the header's.
                        If Not IsDBNull(drApp("VSC_FIRST")) Then
                            strBuild.AppendLine("<td>" & IIf(drApp("VSC_FIRST") = "R", "Old", "New") & "</td>")
                        Else
                            strBuild.AppendLine("<td></td>")
                        End If
                        strBuild.AppendLine("<td>" & HttpUtility.HtmlEncode(drApp("Nationality")) & "</td>")

                        If objHosSetDto.AppointmentMode = HospitalSettingsDto.AppointmentModes.Clinic Then
                            strBuild.AppendLine("<td>" & HttpUtility.HtmlEncode(drApp("vsn_token")) & "</td>")
                        End If

                        strBuild.AppendLine("<td>" & HttpUtility.HtmlEncode(drApp("VISIT")) & "</td>")
                        style = ""

                        ' V and P both show Arrived, A shows Pre-Consult, and C shows Consulted.
                        ' Each label's div pairs a status class with the shared RowLegend class.
                        Select Case drApp("VSC_STATUS")
                            Case "V", "P"
                                strBuild.AppendLine("<td><div class='Arrived RowLegend'>Arrived</div></td>")
                            Case "A"
                                strBuild.AppendLine("<td><div class='Pre-Consult RowLegend'>Pre-Consult</div></td>")
                            Case "C"
                                strBuild.AppendLine("<td><div class='Consulted RowLegend'>Consulted</div></td>")
                            Case Else
                                strBuild.AppendLine("<td></td>")
                        End Select
                        strBuild.AppendLine("<td></td>")
                        strBuild.AppendLine("<td style='text-align: center;'>" & HttpUtility.HtmlEncode(drApp("count")) & "</td>")

                        style = "data-visitno='" & drApp("vsc_slno") & "' "
                        style = style & "data-ptno='" & drApp("PT_NO") & "' "
                        If Not IsDBNull(drApp("VSD_DATE")) Then
                            style = style & "data-visitdate='" & drApp("VSD_DATE") & "' "
                        End If
                        If Not IsDBNull(drApp("VSC_STATUS")) Then
                            style = style & "data-visitstatus='" & drApp("VSC_STATUS") & "'"
                        End If
                        style = ""
                        strBuild.AppendLine("</tr>")
                    Next

                    ' colspan='14' equals the header width when the Token column is present; in
                    ' other modes the header has 13 cells.
                    If count = 0 Then
                        strBuild.AppendLine("<tr>")
                        strBuild.AppendLine("<td colspan='14' style='text-align:center'>There is no patient waiting for the consultation !</td>")
                        strBuild.AppendLine("</tr>")
                    End If

                    strBuild.AppendLine("        </tbody></table>")
                    strBuild.AppendLine("    </div>")
                    strBuild.AppendLine(" </div>")
                    Response.Write(strBuild.ToString)

            End Select


        Catch ex As Exception
            ' A new GenFunction logs the method name, the exception message and the raw request
            ' URL together with the exception. The exception stops here instead of reaching the
            ' caller. Because each branch calls Response.Write only at its end, a failure before
            ' that point sends no table markup.
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try

    End Sub

End Class
