' Builds an HTML fragment for an AJAX request and writes it straight to the response. The fragment
' lists patients waiting for feedback entry and ends with a feedback summary panel.
' FB_GetPatientsList turns the request's date text into a day and loads hospital settings. It then
' gets inpatient, outpatient or discharge-requested rows from PatientFeedBackBLL by passing Oracle
' filter fragments tied to the session's UserCode. Each row becomes a table row, and two
' GetFeedBackList calls then supply the counts for the summary boxes.
Imports System.IO
Imports System
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.UI
Imports System.Text

Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Web.Script.Serialization
Imports Cylaza.Mediware.CAS.Core

Partial Class PFAjaxRequest
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Type picks the list: "I" for inpatients, "O" for outpatients, "D" for discharge-requested
    ''' inpatients. Any other value produces only the summary panel. FromDate is read as dd/MM/yyyy.
    ''' OPD and Dept are codes or the "..Select.." placeholder, and only "O" uses them. Nothing is
    ''' returned: the output goes to Response, and any exception is logged and swallowed.
    ''' </summary>
    Private Sub FB_GetPatientsList(ByVal FromDate As String, ByVal Type As String, ByVal OPD As String, ByVal Dept As String)
        Dim objGenFunction As New GenFunction
        Dim objHospitalSettingsDto As HospitalSettingsDto
        Dim objFeedBackBLL As New PatientFeedBackBLL



        ' dsInpatient serves both the "I" and "D" branches; only one Select branch runs per call.
        Dim dsInpatient As New DataTable
        Dim dsOutPatient As New DataTable
        ' Holds the whole fragment. It is written to the response only after the summary has been
        ' built.
        Dim strHTML As New StringBuilder
        Dim objSettingsBLL As SettingsBLL
        ' dtFrom drives every list query and both summary calls; dtTo is passed only to the two
        ' GetFeedBackList calls.
        Dim dtFrom As DateTime, dtTo As DateTime
        ' RowCnt is the Sl# shown in each row and also the test for adding the empty-list message
        ' row.
        Dim RowCnt As Integer
        Dim strAge As String
        Dim strPtLink As String = ""
        RowCnt = 0
        objSettingsBLL = New SettingsBLL
        objHospitalSettingsDto = New HospitalSettingsDto

        Try
            ' An empty FromDate, or one that ConvertToDate cannot read as dd/MM/yyyy, falls back
            ' to today, so the queries always get a valid day.
            If FromDate = "" Then
                dtFrom = DateTime.Today
            Else
                If Not objGenFunction.ConvertToDate(FromDate, dtFrom, "dd/MM/yyyy") Then
                    dtFrom = DateTime.Today
                End If
            End If
            ' dtTo is parsed from the same FromDate text with the same fallback, so dtFrom and
            ' dtTo are always the same day.
            If FromDate = "" Then
                dtTo = DateTime.Today
            Else
                If Not objGenFunction.ConvertToDate(FromDate, dtTo, "dd/MM/yyyy") Then
                    dtTo = DateTime.Today
                End If
            End If

            ' Loaded before the lists because rows build photo URLs from WebImagePath and the
            ' outpatient table uses AppointmentMode to decide whether it has a Token column.
            objHospitalSettingsDto = objSettingsBLL.GetHospitalSettings()
            Select Case Type
                ' Lists inpatients whose stay covers dtFrom, meaning the day falls between the
                ' admission day and the discharge time. TRUNC strips the time from the admission
                ' date, and NVL uses the current time while the patient is still admitted. Beds
                ' are limited to those in PFROOMRIGHTS for employees linked to the session's
                ' UserCode. InvariantCulture keeps '/' as the separator, so the text matches the
                ' 'dd/MM/yyyy' mask whatever the server culture.
                Case "I"
                    'GET Inpatient Feedback Pending list  

                    dsInpatient = objFeedBackBLL.GetInPatientListFrontDesk(dtFrom, "AND TO_DATE ('" & dtFrom.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "',  'dd/MM/yyyy') BETWEEN TRUNC(IPADMISS.IPD_DATE)   AND   NVL(IPADMISS.IPD_DISC,SYSDATE)   AND  BED.BD_CODE in(SELECT BD_CODE FROM PFROOMRIGHTS WHERE EM_CODE in (SELECT EM_CODE FROM USEREMPLINK WHERE US_CODE = '" & Session("UserCode") & "' ) )")



                    ' The header row has 17 cells, and the row loop below writes 17 cells per
                    ' patient. Adding or removing a header needs the matching cell change in the
                    ' loop.
                    strHTML.AppendLine("<div id='DivDashBoardIP' class='LGShadow' >")
                    If Type = "O" Then
                        strHTML.AppendLine("   <h1> <span class='SelList'>Out Patient</span>  </h1>")
                    ElseIf Type = "I" Then
                        strHTML.AppendLine("   <h1> <span class='SelList'>In Patient</span>  </h1>")
                    End If
                    strHTML.AppendLine("   	<div id='DivInPatListPending' style='width: 100%;'>")
                    strHTML.AppendLine("    <table width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblIpList' >")
                    strHTML.AppendLine("    <thead>")
                    strHTML.AppendLine("      <tr>")
                    strHTML.AppendLine("        <th>&nbsp;</th>")
                    strHTML.AppendLine("        <th align='center'>Sl#</th>")
                    strHTML.AppendLine("        <th>&nbsp;</th>")
                    strHTML.AppendLine("        <th>Patient ID</th>")
                    strHTML.AppendLine("        <th>&nbsp;</th>")
                    strHTML.AppendLine("        <th>&nbsp;</th>")
                    strHTML.AppendLine("        <th>Patient Name</th>")
                    strHTML.AppendLine("        <th>Age/Gender</th>")
                    strHTML.AppendLine("        <th>Doctor</th>")
                    strHTML.AppendLine("        <th>IP No</th>")
                    strHTML.AppendLine("        <th>&nbsp;</th>")
                    strHTML.AppendLine("        <th>BedNo</th>")
                    strHTML.AppendLine("        <th>Room Type</th>")
                    strHTML.AppendLine("        <th>Admitted Date</th>")
                    strHTML.AppendLine("        <th>Discharge Date</th>")
                    strHTML.AppendLine("        <th>Enter Feedback</th>")
                    strHTML.AppendLine("        <th>&nbsp;</th>")
                    strHTML.AppendLine("      </tr>")
                    strHTML.AppendLine("     </thead>")
                    strHTML.AppendLine("     <tbody >")
                    RowCnt = 0
                    ' Select() with no filter returns every row in table order, so the serial
                    ' numbers follow the order the BLL returns.
                    For Each dr As DataRow In dsInpatient.Select()
                        RowCnt = RowCnt + 1
                        strHTML.AppendLine("<tr>")
                        strHTML.AppendLine("<td>  <input id='chkTick' class='chk chkList'  !important;' type='checkbox' /></td>")
                        strHTML.AppendLine("<td>" & RowCnt & "</td>")
                        strHTML.AppendLine("<td></td>")
                        strHTML.AppendLine("<td id='pt_No'>" & HtmlText(dr("pt_no")) & "</td>")
                        strHTML.AppendLine("<td></td>")
                        strHTML.AppendLine("<td></td>")

                        ' A null PatientPhoto shows the placeholder image. Otherwise the URL is
                        ' WebImagePath plus "/PatientPhoto/" plus the stored file name. The cell
                        ' opened here is closed after the patient name below.
                        If IsDBNull(dr("PatientPhoto")) Then
                            strHTML.AppendLine("<td><img src='../img/nophoto.png' class='PInfoTd' style='width:20px;' id='imgPatient'/>")
                        Else
                            strHTML.AppendLine("<td><img src='" & objHospitalSettingsDto.WebImagePath & "/PatientPhoto/" & HtmlText(dr("PatientPhoto")) & "' class='PInfoTd' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                        End If
                        ' count is compared with the text "0". Any other value shows as a badge
                        ' after the name; for example, a count of 2 renders the name followed by a
                        ' UserName span holding 2.
                        If dr("count") = "0" Then
                            strHTML.AppendLine(HtmlText(dr("PatientName")) & "</td>")
                        Else
                            strHTML.AppendLine(HtmlText(dr("PatientName")) & "&nbsp;<span class='UserName' style='border-radius:10px 10px 10px 10px;vertical-align: super;padding-right: 10px;margin-left:10px'>" & HtmlText(dr("count")) & "</span></td>")
                        End If

                        ' Years, months and days are each added to the age text only when non-null
                        ' and above zero. For example, 34 years, 0 months and 5 days gives "34Y 5D".
                        ' If all three are empty or zero, the cell begins with " / ".
                        strAge = ""
                        If Not IsDBNull(dr("PTN_YEARAGE")) Then
                            If dr("PTN_YEARAGE") > 0 Then
                                strAge = "<span style='color:orangered;'>" & dr("PTN_YEARAGE") & "</span>" & "Y "
                            End If
                        End If

                        If Not IsDBNull(dr("PTN_MONTHAGE")) Then
                            If dr("PTN_MONTHAGE") > 0 Then
                                strAge = strAge & "<span style='color:orangered;'>" & dr("PTN_MONTHAGE") & "</span>" & "M "
                            End If
                        End If

                        If Not IsDBNull(dr("PTN_DAYAGE")) Then
                            If dr("PTN_DAYAGE") > 0 Then
                                strAge = strAge & "<span style='color:orangered;'>" & dr("PTN_DAYAGE") & "</span>" & "D"
                            End If
                        End If
                        ' Each age part is wrapped in an orangered span, and the text from
                        ' GetGender follows the " / " separator.
                        strHTML.AppendLine("<td>" & strAge & " / " & GetGender(dr("PTC_SEX")) & "</td>")

                        ' A null DoctorName leaves the cell empty instead of showing a bare "Dr. "
                        ' prefix.
                        If Not IsDBNull(dr("DoctorName")) Then
                            strHTML.AppendLine("<td >" & "Dr. " & HtmlText(dr("DoctorName")) & "</td>")
                        Else
                            strHTML.AppendLine("<td ></td>")
                        End If
                        strHTML.AppendLine("<td id='ip_No'>" & HtmlText(dr("IP_NO")) & "</td>")
                        strHTML.AppendLine("<td></td>")
                        strHTML.AppendLine("<td>" & HtmlText(dr("BedNo")) & "</td>")
                        strHTML.AppendLine("<td>" & HtmlText(dr("RoomType")) & "</td>")
                        ' AdmitDate and DiscDate are written as the query returns them; no date
                        ' formatting is applied here.
                        strHTML.AppendLine("<td id='admit_Date'>" & HtmlText(dr("AdmitDate")) & "</td>")
                        strHTML.AppendLine("<td title='Discharged Date'>" & HtmlText(dr("DiscDate")) & "</td>")

                        ' strPtLink gathers data- attributes for the hidden cancel image, so
                        ' client script can read the patient number, IP number and admission date.
                        ' Inpatient rows leave data-vscSlNo and data-doCode empty, while
                        ' outpatient rows fill them and leave data-ipno empty, so both kinds share
                        ' one attribute set.
                        strPtLink = ""
                        strPtLink += "data-ptno='" & HtmlText(dr("pt_no")) & "' "
                        strPtLink += "data-ipno='" & HtmlText(dr("IP_NO")) & "' "
                        strPtLink += "data-adDate='" & HtmlText(dr("AdmitDate")) & "' "
                        strPtLink += "data-vscSlNo='' "
                        strPtLink += "data-doCode='' "
                        ' The Feedback Entry button carries no data of its own. Its row holds the
                        ' patient ID, IP number and admission date in the cells with ids pt_No,
                        ' ip_No and admit_Date.
                        strHTML.AppendLine("<td ><input type='button' style='font-weight: normal;left: 0px; '  class='Attach NewButton'   id='Attach' value='Feedback Entry' /></td>")

                        ' The cancel image starts with display:none, and nothing in this method
                        ' makes it visible.
                        strHTML.AppendLine("<td  ><img src='../Img/Clear.png' style='display:none' class='PLink' " & strPtLink & " title='Cancel Patient Feedback'></td>")
                        strPtLink = ""
                        strHTML.AppendLine("</tr>")
                    Next

                    ' A centred message row is added only when the loop saw no rows, so the tbody
                    ' is never empty.
                    If RowCnt = 0 Then
                        strHTML.AppendLine("<tr>")
                        strHTML.AppendLine("<td colspan='19' style='text-align:center'>No In Patients !</td>")
                        strHTML.AppendLine("</tr>")
                    End If
                    strHTML.AppendLine("        </tbody></table>")
                    strHTML.AppendLine("    </div>")
                    strHTML.AppendLine(" </div>")
                ' Lists outpatients for dtFrom. OPD and Dept have their single quotes doubled
                ' before being placed inside SQL string literals, so a code containing ' stays
                ' inside one literal. The "..Select.." checks compare the raw values.
                Case "O"

                    'GET Outpatient Feedback Pending list
                    Dim strOPD As String = Replace(OPD, "'", "''")
                    Dim strDept As String = Replace(Dept, "'", "''")
                    ' The four branches depend on which of OPD and Dept hold a real choice. Every
                    ' branch keeps visits on dtFrom's day and patients whose OPDMASTER entry is in
                    ' an OPD type the user's linked employees hold in PFOPDTYPERIGHTS. A chosen
                    ' OPD adds an OPDC_CODE match, and a chosen Dept keeps doctors whose
                    ' speciality is in that department. For example, an OPD choice with Dept left
                    ' at "..Select.." takes the second branch.
                    If OPD <> "..Select.." And Dept <> "..Select.." Then
                        ' Oracle format masks ignore case, so 'dd/mm/yyyy' reads the text produced
                        ' by the .NET "dd/MM/yyyy" format, with mm as the month.
                        dsOutPatient = objFeedBackBLL.GetOutPatientList(dtFrom, " AND TRUNC(visitdetl.vsd_date) = to_date('" & dtFrom.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "','dd/mm/yyyy') AND PATIENT.PT_CODE in (SELECT PTC_CODE FROM OPDMASTER WHERE OPDC_CODE='" & strOPD & "' AND OPDC_CODE IN (SELECT OPDC_CODE FROM PFOPDTYPERIGHTS WHERE EM_CODE IN (SELECT EM_CODE FROM USEREMPLINK WHERE US_CODE = '" & Session("UserCode") & "'    )))   AND DOCTOR.SP_CODE in (SELECT SP_CODE from speciality where SPECIALITY.DP_CODE ='" & strDept & "')")
                    ElseIf OPD <> "..Select.." Then
                        dsOutPatient = objFeedBackBLL.GetOutPatientList(dtFrom, " AND TRUNC(visitdetl.vsd_date) = to_date('" & dtFrom.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "','dd/mm/yyyy') AND PATIENT.PT_CODE in (SELECT PTC_CODE FROM OPDMASTER WHERE OPDC_CODE='" & strOPD & "' AND OPDC_CODE IN (SELECT OPDC_CODE FROM PFOPDTYPERIGHTS WHERE EM_CODE IN (SELECT EM_CODE FROM USEREMPLINK WHERE US_CODE = '" & Session("UserCode") & "'    )))   ")
                    ElseIf Dept <> "..Select.." Then
                        dsOutPatient = objFeedBackBLL.GetOutPatientList(dtFrom, " AND TRUNC(visitdetl.vsd_date) = to_date('" & dtFrom.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "','dd/mm/yyyy') AND PATIENT.PT_CODE in (SELECT PTC_CODE FROM OPDMASTER WHERE  OPDC_CODE IN (SELECT OPDC_CODE FROM PFOPDTYPERIGHTS WHERE EM_CODE IN (SELECT EM_CODE FROM USEREMPLINK WHERE US_CODE = '" & Session("UserCode") & "'    )))   AND DOCTOR.SP_CODE in (SELECT SP_CODE from speciality where SPECIALITY.DP_CODE ='" & strDept & "')")
                    Else
                        dsOutPatient = objFeedBackBLL.GetOutPatientList(dtFrom, " AND TRUNC(visitdetl.vsd_date) = to_date('" & dtFrom.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "','dd/mm/yyyy') AND PATIENT.PT_CODE in (SELECT PTC_CODE FROM OPDMASTER WHERE OPDC_CODE IN (SELECT OPDC_CODE FROM PFOPDTYPERIGHTS WHERE EM_CODE IN (SELECT EM_CODE FROM USEREMPLINK WHERE US_CODE = '" & Session("UserCode") & "'    )))")
                    End If

                    ' The table has 13 header cells, or 14 with the Token column, and each row
                    ' below writes the same number of cells.
                    strHTML.AppendLine("<div id='DivDashBoardIP' class='LGShadow' >")
                    If Type = "O" Then
                        strHTML.AppendLine("   <h1> <span class='SelList'>Out Patient</span>  </h1>")
                    ElseIf Type = "I" Then
                        strHTML.AppendLine("   <h1> <span class='SelList'>In Patient</span>  </h1>")
                    End If
                    strHTML.AppendLine("   	<div id='DivInPatListPending' style='width: 100%;'>")
                    strHTML.AppendLine("    <table width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblIpList' >")
                    strHTML.AppendLine("    <thead>")
                    strHTML.AppendLine("      <tr>")
                    strHTML.AppendLine("        <th align='center'></th>  ")
                    strHTML.AppendLine("        <th align='center'>Sl#</th>")
                    strHTML.AppendLine("        <th>&nbsp;</th>    ")
                    strHTML.AppendLine("        <th>Patient ID</th>")
                    strHTML.AppendLine("        <th>Patient Name</th>")
                    strHTML.AppendLine("        <th>Age/Gender</th>")
                    strHTML.AppendLine("        <th>Doctor</th>")
                    strHTML.AppendLine("        <th>Department</th>")
                    strHTML.AppendLine("        <th>Type</th>")

                    ' The Token header and the token cell in the row loop test the same
                    ' AppointmentMode setting, which keeps header and data columns aligned. Change
                    ' both together.
                    If objHospitalSettingsDto.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                        strHTML.AppendLine("        <th>Token</th>")
                    End If


                    strHTML.AppendLine("        <th>Consulting date</th>")
                    strHTML.AppendLine("        <th>Status</th>")
                    strHTML.AppendLine("        <th>Enter Feedback</th>")
                    strHTML.AppendLine("        <th>&nbsp;</th>")
                    strHTML.AppendLine("      </tr>")
                    strHTML.AppendLine("     </thead>")
                    strHTML.AppendLine("     <tbody>")
                    RowCnt = 0
                    ' Only visits with VSC_STATUS V, A, P or C are listed. Other statuses are
                    ' dropped by this DataTable filter before numbering, so Sl# counts listed rows
                    ' only.
                    For Each dr As DataRow In dsOutPatient.Select("VSC_STATUS in ('V','A','P','C')")
                        RowCnt = RowCnt + 1
                        strHTML.AppendLine("<tr>")

                        strHTML.AppendLine("<td>  <input id='chkTick' class='chk chkList'  type='checkbox' /></td>")
                        strHTML.AppendLine("<td>" & RowCnt & "</td>")
                        strHTML.AppendLine("<td>&nbsp;</td>")
                        strHTML.AppendLine("<td>" & HtmlText(dr("PT_NO")) & "</td>")
                        strHTML.AppendLine("<td style='font-weight:bold;vertical-align:middle;'  valign='middle'>")
                        If IsDBNull(dr("PATIENTPHOTO")) Then
                            strHTML.AppendLine("<img src='../img/nophoto.png' style='width:20px;' class='PInfoTd' id='imgPatient'/>")
                        Else
                            strHTML.AppendLine("<img class='PInfoTd' src='" & objHospitalSettingsDto.WebImagePath & "/PatientPhoto/" & HtmlText(dr("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                        End If

                        ' All dots are removed from the salutation alias and one dot and a space
                        ' are appended, so "Mr." and "Mr" both render as "Mr. " before the name.
                        strHTML.AppendLine(HtmlText(dr("sac_alias").ToString.Replace(".", "")) & ". ")
                        If dr("count") = "0" Then
                            strHTML.AppendLine(HtmlText(dr("PatientName")) & "</td>")
                        Else
                            strHTML.AppendLine(HtmlText(dr("PatientName")) & "&nbsp;<span class='UserName' style='border-radius:10px 10px 10px 10px;vertical-align: super;padding-right: 10px;margin-left:10px'>" & HtmlText(dr("count")) & "</span></td>")
                        End If
                        strAge = ""

                        ' Outpatient age parts come from PTN_YEARAGE, MONTHAGE and DAYAGE, while
                        ' the inpatient branches read PTN_MONTHAGE and PTN_DAYAGE. The names here
                        ' must match the outpatient query's columns.
                        If Not IsDBNull(dr("PTN_YEARAGE")) Then
                            If dr("PTN_YEARAGE") > 0 Then
                                strAge = "<span style='color:orangered;'>" & dr("PTN_YEARAGE") & "</span>" & "Y "
                            End If
                        End If

                        If Not IsDBNull(dr("MONTHAGE")) Then
                            If dr("MONTHAGE") > 0 Then
                                strAge = strAge & "<span style='color:orangered;'>" & dr("MONTHAGE") & "</span>" & "M "
                            End If
                        End If

                        If Not IsDBNull(dr("DAYAGE")) Then
                            If dr("DAYAGE") > 0 Then
                                strAge = strAge & "<span style='color:orangered;'>" & dr("DAYAGE") & "</span>" & "D"
                            End If
                        End If
                        strHTML.AppendLine("<td>" & strAge & " / " & GetGender(dr("PTC_SEX")) & "</td>")

                        If Not IsDBNull(dr("DoctorName")) Then
                            strHTML.AppendLine("<td >" & "Dr. " & HtmlText(dr("DoctorName")) & "</td>")
                        Else
                            strHTML.AppendLine("<td ></td>")
                        End If
                        If Not IsDBNull(dr("Department")) Then
                            strHTML.AppendLine("<td>" & HtmlText(dr("Department")) & "</td>")
                        Else
                            strHTML.AppendLine("<td></td>")
                        End If
                        ' A VSC_FIRST of "R" shows Old, any other non-null value shows New, and
                        ' null gives an empty cell.
                        If Not IsDBNull(dr("VSC_FIRST")) Then
                            strHTML.AppendLine("<td>" & IIf(dr("VSC_FIRST") = "R", "Old", "New") & "</td>")
                        Else
                            strHTML.AppendLine("<td></td>")
                        End If
                        If objHospitalSettingsDto.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                            strHTML.AppendLine("<td>" & HtmlText(dr("vsn_token")) & "</td>")
                        End If

                        ' A null VSD_DATE gives a plain empty cell without the 'Cons' id.
                        If Not IsDBNull(dr("VSD_DATE")) Then
                            strHTML.AppendLine("<td id='Cons'>" & HtmlText(dr("VSD_DATE")) & "</td>")
                        Else
                            strHTML.AppendLine("<td></td>")
                        End If

                        ' V and P both show Arrived, A shows Pre-Consult and C shows Consulted.
                        ' The div's CSS class matches the label for styling.
                        Select Case dr("VSC_STATUS")
                            Case "V", "P"
                                strHTML.AppendLine("<td><div class='Arrived RowLegend'>Arrived</div></td>")
                            Case "A"
                                strHTML.AppendLine("<td><div class='Pre-Consult RowLegend'>Pre-Consult</div></td>")
                            Case "C"
                                strHTML.AppendLine("<td><div class='Consulted RowLegend'>Consulted</div></td>")
                            Case Else
                                strHTML.AppendLine("<td></td>")
                        End Select

                        ' As in the inpatient rows, the Feedback Entry button comes just before
                        ' the hidden cancel image, so both tables end with the same two columns.
                        strHTML.AppendLine("<td style='text-align:left'><input type='button' style='font-weight: normal;left: 0px; '  class='Attach NewButton'   id='Attach' value='Feedback Entry' /></td>")
                        ' Here data-adDate holds the visit date VSD_DATE, and data-vscSlNo and
                        ' data-doCode carry the visit serial and doctor code from the row.
                        strPtLink = ""
                        strPtLink += "data-ipno='' "
                        strPtLink += "data-ptno='" & HtmlText(dr("PT_NO")) & "' "
                        strPtLink += "data-adDate='" & HtmlText(dr("VSD_DATE")) & "' "
                        strPtLink += "data-vscSlNo='" & HtmlText(dr("vsc_slno")) & "' "
                        strPtLink += "data-doCode='" & HtmlText(dr("do_Code")) & "' "
                        strHTML.AppendLine("<td  ><img src='../Img/Clear.png' style='display:none' class='PLink' " & strPtLink & " title='Cancel Patient Feedback'></td>")

                        strHTML.AppendLine("</tr>")
                    Next
                    ' If no listed visit remained after the status filter, one message row
                    ' replaces the patient rows.
                    If RowCnt = 0 Then
                        strHTML.AppendLine("<tr>")
                        strHTML.AppendLine("<td colspan='14' style='text-align:center'>There is no patient waiting for the consultation !</td>")
                        strHTML.AppendLine("</tr>")
                    End If
                    strHTML.AppendLine("        </tbody></table>")
                    strHTML.AppendLine("    </div>")
                    strHTML.AppendLine(" </div>")

                ' Lists discharge-requested inpatients: admissions with IPC_DICREQSTATUS 'Y' that
                ' have a DISREQUESTDETL request dated on dtFrom's day. This filter has no
                ' PFROOMRIGHTS condition. The table has no Doctor, Discharge Date or feedback
                ' button columns.
                Case "D"
                    'Discharge Requested in patient 
                    dsInpatient = objFeedBackBLL.GetInPatientListFrontDesk(dtFrom, "AND  IPADMISS.IPC_DICREQSTATUS ='Y' AND IPADMISS.IP_NO in (SELECT IP_NO FROM DISREQUESTDETL WHERE TRUNC(DISREQUESTDETL.REQ_DATE) =TO_DATE ('" & dtFrom.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "',  'dd/MM/yyyy')) ")
                    strHTML.AppendLine("<div id='DivDashBoardOP' class='LGShadow' style='height: 408px;width:100%;'>")
                    strHTML.AppendLine("   <h1>Discharge Requested In Patients List</h1>")
                    strHTML.AppendLine("   	<div id='DivOutPatListPending' style='height:362px'>")
                    strHTML.AppendLine("    <table width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblPatientList' >")
                    strHTML.AppendLine("    <thead>")
                    strHTML.AppendLine("      <tr>")
                    strHTML.AppendLine("        <th>$</th>")
                    strHTML.AppendLine("        <th>&nbsp;</th>")
                    strHTML.AppendLine("        <th align='center'>Sl#</th>")
                    strHTML.AppendLine("        <th>&nbsp;</th>")
                    strHTML.AppendLine("        <th>Patient ID</th>")
                    strHTML.AppendLine("        <th>&nbsp;</th>")
                    strHTML.AppendLine("        <th>&nbsp;</th>")
                    strHTML.AppendLine("        <th>Patient Name</th>")
                    strHTML.AppendLine("        <th>Age/Gender</th>")
                    strHTML.AppendLine("        <th>IP No</th>")
                    strHTML.AppendLine("        <th>&nbsp;</th>")
                    strHTML.AppendLine("        <th>BedNo</th>")
                    strHTML.AppendLine("        <th>Room Type</th>")
                    strHTML.AppendLine("        <th>Admitted Date</th>")
                    strHTML.AppendLine("        <th width='5%'>&nbsp;</th>")
                    strHTML.AppendLine("      </tr>")
                    strHTML.AppendLine("     </thead>")
                    strHTML.AppendLine("     <tbody >")
                    RowCnt = 0
                    ' These rows carry no count badge and no data- attributes, so they give the
                    ' cancel-feedback script nothing to read.
                    For Each dr As DataRow In dsInpatient.Select()
                        RowCnt = RowCnt + 1
                        strHTML.AppendLine("<tr>")
                        strHTML.AppendLine("<td>  <input id='chkTick' class='chk' type='checkbox' /></td>")
                        strHTML.AppendLine("<td></td>")
                        strHTML.AppendLine("<td>" & RowCnt & "</td>")
                        strHTML.AppendLine("<td></td>")
                        strHTML.AppendLine("<td>" & HtmlText(dr("pt_no")) & "</td>")
                        strHTML.AppendLine("<td></td>")
                        strHTML.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle' width:10%>")

                        If IsDBNull(dr("PatientPhoto")) Then
                            strHTML.AppendLine("<td><img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                        Else
                            strHTML.AppendLine("<td><img src='" & objHospitalSettingsDto.WebImagePath & "/PatientPhoto/" & HtmlText(dr("PatientPhoto")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                        End If
                        strHTML.AppendLine(HtmlText(dr("PatientName")) & "</td>")

                        strAge = ""
                        If Not IsDBNull(dr("PTN_YEARAGE")) Then
                            If dr("PTN_YEARAGE") > 0 Then
                                strAge = "<span style='color:orangered;'>" & dr("PTN_YEARAGE") & "</span>" & "Y "
                            End If
                        End If

                        If Not IsDBNull(dr("PTN_MONTHAGE")) Then
                            If dr("PTN_MONTHAGE") > 0 Then
                                strAge = strAge & "<span style='color:orangered;'>" & dr("PTN_MONTHAGE") & "</span>" & "M "
                            End If
                        End If

                        If Not IsDBNull(dr("PTN_DAYAGE")) Then
                            If dr("PTN_DAYAGE") > 0 Then
                                strAge = strAge & "<span style='color:orangered;'>" & dr("PTN_DAYAGE") & "</span>" & "D"
                            End If
                        End If
                        strHTML.AppendLine("<td>" & strAge & " / " & GetGender(dr("PTC_SEX")) & "</td>")

                        strHTML.AppendLine("<td>" & HtmlText(dr("IP_NO")) & "</td>")
                        strHTML.AppendLine("<td></td>")
                        strHTML.AppendLine("<td>" & HtmlText(dr("BedNo")) & "</td>")
                        strHTML.AppendLine("<td>" & HtmlText(dr("RoomType")) & "</td>")
                        strHTML.AppendLine("<td>" & HtmlText(dr("AdmitDate")) & "</td>")
                        strHTML.AppendLine("<td></td>")
                        strHTML.AppendLine("</tr>")
                    Next
                    If RowCnt = 0 Then
                        strHTML.AppendLine("<tr>")
                        strHTML.AppendLine("<td colspan='16' style='text-align:center'>No In Patients !</td>")
                        strHTML.AppendLine("</tr>")
                    End If
                    strHTML.AppendLine("        </tbody></table>")
                    strHTML.AppendLine("    </div>")
                    strHTML.AppendLine(" </div>")
            End Select

            ' UnatFBCnt adds up each summary figure as it is computed, and FBCnt holds one box's
            ' figure at a time.
            Dim UnatFBCnt As Integer = 0, FBCnt As Integer
            Dim dtFeedBack As New DataTable
            Dim dtTotalFeedBack As New DataTable
            ' Both calls pass the same user, day range and Type. The first passes an empty fifth
            ' argument and the second "PAll", giving the two tables the counts below draw from.
            dtFeedBack = objFeedBackBLL.GetFeedBackList(Session("UserCode"), dtFrom, dtTo, Type,
                                                                 "", "", "", "")
            dtTotalFeedBack = objFeedBackBLL.GetFeedBackList(Session("UserCode"), dtFrom, dtTo, Type,
                                                                 "PAll", "", "", "")

            strHTML.AppendLine("         <div id='DivRightSummary' class='LGShadow' >                  ")
            strHTML.AppendLine(" 	<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
            strHTML.AppendLine("      <!-- Summary Values and Notes -->                               ")
            strHTML.AppendLine("     <div class='SummaryMain'>                                        ")

            ' Pending counts dtTotalFeedBack rows that are neither cancelled nor closed. Square
            ' brackets are DataTable filter syntax for column names, and the flags are compared as
            ' 'Y'/'N' text.
            FBCnt = dtTotalFeedBack.Select("[fb_CancStatus]='N' AND [fb_ClosedStatus]='N'").Count()
            UnatFBCnt = UnatFBCnt + FBCnt
            strHTML.AppendLine("     	<div class='SummaryCount'>" & FBCnt & "</div>")
            strHTML.AppendLine("         <div class='SummaryNote'>Pending Feedbacks</div>          ")
            strHTML.AppendLine("     </div>")

            ' Verified counts dtFeedBack rows with fb_ActionStatus 'Y' that are neither cancelled
            ' nor closed.
            FBCnt = dtFeedBack.Select("[fb_ActionStatus]='Y' AND [fb_CancStatus]='N' AND [fb_ClosedStatus]='N'").Count()
            UnatFBCnt = UnatFBCnt + FBCnt
            strHTML.AppendLine("     <div class='SummaryMain'>                                        ")
            strHTML.AppendLine("     	<div class='SummaryCount'>" & FBCnt & "</div>")
            strHTML.AppendLine("         <div class='SummaryNote'>Verified Feedbacks</div>        ")
            strHTML.AppendLine("     </div>")

            ' Unverified counts dtFeedBack rows with no action and no pending flag that are
            ' neither cancelled nor closed.
            FBCnt = dtFeedBack.Select("[fb_ActionStatus]='N' AND [fb_PendStatus]='N' AND [fb_CancStatus]='N' AND [fb_ClosedStatus]='N'").Count()
            UnatFBCnt = UnatFBCnt + FBCnt
            strHTML.AppendLine("      <div class='SummaryMain'>                                       ")
            strHTML.AppendLine("     	<div class='SummaryCount'>" & FBCnt & "</div> ")
            strHTML.AppendLine("         <div class='SummaryNote'>Unverified Feedbacks</div>        ")
            strHTML.AppendLine("     </div>  ")

            ' Cancelled adds rows from both tables. For example, one cancelled, unclosed
            ' dtFeedBack row with fb_PendStatus 'N' plus two cancelled, unclosed dtTotalFeedBack
            ' rows shows 3.
            FBCnt = dtFeedBack.Select("[fb_CancStatus]='Y' AND [fb_PendStatus]='N' AND [fb_ClosedStatus]='N'").Count + dtTotalFeedBack.Select("[fb_CancStatus]='Y' AND [fb_ClosedStatus]='N'").Count
            UnatFBCnt = UnatFBCnt + FBCnt
            strHTML.AppendLine("     <div class='SummaryMain'>                                        ")
            strHTML.AppendLine("     	<div class='SummaryCount'>" & FBCnt & "</div>")
            strHTML.AppendLine("         <div class='SummaryNote'>Cancelled Feedbacks</div>           ")
            strHTML.AppendLine("     </div> ")


            ' Closed also adds both tables: dtFeedBack rows closed with no pending flag, plus
            ' every closed dtTotalFeedBack row.
            FBCnt = dtFeedBack.Select("[fb_ClosedStatus]='Y' AND [fb_PendStatus]='N'").Count() + dtTotalFeedBack.Select("[fb_ClosedStatus]='Y'").Count()
            UnatFBCnt = UnatFBCnt + FBCnt

            strHTML.AppendLine("     <div class='SummaryMain'>                                        ")
            strHTML.AppendLine("     	<div class='SummaryCount'>" & FBCnt & "</div>")
            strHTML.AppendLine("         <div class='SummaryNote'>Closed Feedbacks</div>           ")
            strHTML.AppendLine("     </div> ")

            ' Total is the sum of the five figures, not a row count of either table. With Pending
            ' 3, Verified 2, Unverified 1, Cancelled 0 and Closed 4 it shows 10.
            FBCnt = UnatFBCnt

            strHTML.AppendLine("     <div class='SummaryMain'>                                        ")
            strHTML.AppendLine("     	<div class='SummaryCount'>" & FBCnt & "</div>")
            strHTML.AppendLine("         <div class='SummaryNote'><b class='DocName'>Total Feedbacks</b></div>  ")
            strHTML.AppendLine("     </div>")
            strHTML.AppendLine(" </div> ")
            ' The list and summary go out in one write at the end of the Try, so an exception
            ' anywhere above sends none of this fragment.
            Response.Write(strHTML.ToString())
        Catch ex As Exception
            ' The log entry records the method name, the exception message and the raw request
            ' URL. The exception is not rethrown, so the request still completes without this
            ' output.
            Dim objGenFn As New GenFunction
            objGenFn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
