' Builds an HTML fragment for the outpatient dashboard and writes it to this page's response,
' choosing the panel by the Screen argument. "Op" gives the waiting and consulted visit tables,
' "App" gives the appointment list, "CR" gives consulting-room tiles, and "Dashboard" or any other
' value gives no panel or summary, so an empty string is written. The one method parses the date
' range, loads appointments and visits through OPBillBLL, and reads hospital settings that decide
' between token and time-slot columns. It then appends markup row by row into one StringBuilder,
' followed by a summary panel of counts drawn from the same tables. Session values HoCode,
' UserCode, UserName and OPDcode are read along the way, and any exception is logged with the
' request URL instead of being rendered.
Imports System.Text
Imports System.Web
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain

Partial Public Class PFAjaxRequest
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Dates arrive as dd/MM/yyyy strings. Ptno and Ptname narrow only the appointment query, while
    ''' the visit query receives just DoCode and the date range.
    ''' </summary>
    Private Sub OP_GetOp_App_List(ByVal DoCode As String, ByVal Screen As String, ByVal FromDate As String, Optional ByVal ToDate As String = "", Optional ByVal Ptno As String = "", Optional ByVal Ptname As String = "")
        Try
            Dim _FromDate As Date
            Dim _ToDate As Date
            Dim objMenu As New MenuBLL
            ' The App branch reads the rights table to decide which action buttons to emit.
            Dim dt_Rights As DataTable = objMenu.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), "OP", "S", "")

            Dim _GenFun As New GenFunction
            ' An empty FromDate, or one that ConvertToDate rejects such as "abc", becomes today.
            If FromDate = "" Then
                _FromDate = Date.Today
            Else
                If Not _GenFun.ConvertToDate(FromDate, _FromDate, "dd/MM/yyyy") Then
                    _FromDate = Date.Today
                End If
            End If
            ' ToDate defaults to the resolved FromDate rather than to today, so passing only
            ' FromDate covers that single day, and passing neither gives a range from today to
            ' today.
            If ToDate = "" Then
                _ToDate = _FromDate
            Else
                If Not _GenFun.ConvertToDate(ToDate, _ToDate, "dd/MM/yyyy") Then
                    _ToDate = _FromDate
                End If
            End If

            Dim _patfu As New OPBillBLL
            Dim _dtapp As New DataTable
            Dim _dtOP As New DataTable
            Dim _objsettings As New SettingsBLL
            Dim _objopconsult As New OpConsultBLL
            Dim _dt_Rms As New DataTable
            Dim _dt_session As New DataTable
            ' All markup for the chosen panel and its summary accumulates in this one builder and
            ' is written only at the end.
            Dim _objstr As New StringBuilder
            Dim _hspset As New HospitalSettingsDto

            ' _tmpClass and _row_cnt are shared by both Op tables and are reset between them,
            ' while the App branch relies on the initial zero.
            Dim _tmpClass As String = ""
            Dim _row_cnt As Integer = 0


            ' Both tables are fetched before Screen is examined, so every screen runs both
            ' queries, and the App and Op summaries below reuse these results instead of querying
            ' again.
            _dtapp = _patfu.GetAppointmentDetails(Session("HoCode"), DoCode, _FromDate, _ToDate, Ptno, Ptname)
            _dtOP = _patfu.GetOutPatientList(DoCode, _FromDate, _ToDate, "")

            ' AppointmentMode from these settings is tested repeatedly below: Token adds a token
            ' column and token ordering, and TimeSlot adds an appointment-time column.
            ' WebImagePath prefixes patient photo file names.
            _hspset = _objsettings.GetHospitalSettings()

            Select Case Screen
                Case "Dashboard"

                Case "Op"

                    ' This value switches the Type column's source for both Op tables: "N" reads
                    ' VSC_FIRST, and any other value reads VSC_ENT.
                    Dim strWtngModeArrived As String = _patfu.GetClinicWiseNewOld(Session("HoCode"))

                    ' The waiting table header must stay in step with the cells appended per row
                    ' in the loop below, including the mode-dependent Token or Appointment Time
                    ' column, otherwise the columns shift.
                    _objstr.AppendLine("<div id='DivDashBoardOP' class='LGShadow' >")
                    _objstr.AppendLine("   <h1>Waiting Outpatients <img id='btnMaxMinOpPendingList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 4px;margin-right: 3px;' title='Maximize'> </h1>")
                    _objstr.AppendLine("   " & vbTab & "<div id='DivOutPatListPending'>")
                    _objstr.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='0' class='CommonTable' id='tblOpWaiting'>")
                    _objstr.AppendLine("    <thead>")
                    _objstr.AppendLine("      <tr>")
                    _objstr.AppendLine("        <th align='center'>Sl#</th>")
                    _objstr.AppendLine("        <th>Patient ID</th>")
                    _objstr.AppendLine("        <th>Patient Name</th>")
                    _objstr.AppendLine("        <th>Age/Gender</th>")
                    _objstr.AppendLine("        <th>Type</th>")
                    _objstr.AppendLine("        <th>Nationality</th>")
                    _objstr.AppendLine("    <th>Doctor</th>")

                    If _hspset.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                        _objstr.AppendLine("        <th style='text-align:center;'>Token</th>")
                    End If
                    If _hspset.AppointmentMode = HospitalSettingsDto.AppointmentModes.TimeSlot Then
                        _objstr.AppendLine("        <th>Appointment Time</th>")
                    End If

                    _objstr.AppendLine("        <th>Arrival Time</th>")
                    _objstr.AppendLine("        <th>Info</th>")
                    _objstr.AppendLine("        <th>Status</th>")
                    _objstr.AppendLine("        <th width='5%'>&nbsp;</th>")
                    _objstr.AppendLine("        <th>Contacts</th>")
                    _objstr.AppendLine("        <th>&nbsp;</th>")
                    _objstr.AppendLine("        <th>&nbsp;</th>")
                    _objstr.AppendLine("      </tr>")
                    _objstr.AppendLine("     </thead>")
                    _objstr.AppendLine("     <tbody>")
                    _row_cnt = 0
                    ' Token mode orders both visit tables by token number and every other mode by
                    ' visit serial number. The second loop reuses the same strSort.
                    Dim strSort As String = ""
                    If _hspset.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                        strSort = "vsn_token ASC"
                    Else
                        strSort = "VSN_SERIALNO ASC"
                    End If
                    ' The waiting list takes statuses A, P, B, S, Q and R, plus O only when
                    ' vsc_reopenstatus is "R". A completed visit reopened this way therefore
                    ' appears here with the "(R)" badge instead of in the consulted table.
                    For Each objrow As DataRow In _dtOP.Select("VSC_STATUS in ('A','P','B','S','Q','R') or (VSC_STATUS='O' and vsc_reopenstatus='R')", strSort)
                        _row_cnt = _row_cnt + 1
                        _objstr.AppendLine("<tr style='cursor:default' data-VsStatus='" & objrow("VSC_STATUS") & "'>")
                        _objstr.AppendLine("<td>" & _row_cnt & "</td>")
                        ' The hidden inputs carry the row's VSC_SLNOUNIQ and do_code beside the
                        ' visible patient number, and the row itself carries the raw status letter
                        ' as data-VsStatus.
                        _objstr.AppendLine("<td style='white-space: nowrap;'>" & objrow("PT_NO") & "<input type='hidden' runat-'server' id='hidwvscslno' value='" & objrow("VSC_SLNOUNIQ") & "' /><input type='hidden' runat-'server' id='hidwdocode' value='" & objrow("do_code") & "' /></td>")
                        _objstr.AppendLine("<td style='white-space: nowrap;width:20%;' class='PInfoTd' valign='middle'>")
                        ' A null PATIENTPHOTO shows the placeholder image. Otherwise the stored
                        ' file name is joined to WebImagePath under /PatientPhoto/.
                        If IsDBNull(objrow("PATIENTPHOTO")) Then
                            _objstr.AppendLine("<img src='../img/nophoto.png' style='width:20px;' data-ptno='" & objrow("PT_NO") & "' id='imgPatient'/>")
                        Else
                            _objstr.AppendLine("<img src='" & _hspset.WebImagePath & "/PatientPhoto/" & HtmlText(objrow("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' data-ptno='" & objrow("PT_NO") & "' id='imgPatient'/>")
                        End If
                        ' The name cell is the salutation alias with its dots removed, then ". ",
                        ' then the name in proper case. For example, alias "Mr." with name "ABC
                        ' DEF" yields "Mr. Abc Def".
                        _objstr.AppendLine("<span style='font-weight:bold;' class='spnPatientName'>" & HtmlText(objrow("sac_alias").ToString.Replace(".", "")) & ". " & HtmlText(StrConv(objrow("PATIENTNAME"), VbStrConv.ProperCase)) & "</span></td>")
                        Dim strAge As String = ""
                        ' The year part is shown when zero or more, while month and day parts are
                        ' shown only when above zero. For example, YEARAGE 0, MONTHAGE 3 and
                        ' DAYAGE 12 give "0Y 3M 12D" here, whereas the consulted table, which
                        ' needs years above zero, shows "3M 12D".
                        If Not IsDBNull(objrow("PTN_YEARAGE")) AndAlso objrow("PTN_YEARAGE") >= 0 Then
                            strAge = "<span style='color:orangered;'>" & objrow("PTN_YEARAGE") & "</span>" & "Y "
                        End If
                        If Not IsDBNull(objrow("MONTHAGE")) AndAlso objrow("MONTHAGE") > 0 Then
                            strAge = strAge & "<span style='color:orangered;'>" & objrow("MONTHAGE") & "</span>" & "M "
                        End If
                        If Not IsDBNull(objrow("DAYAGE")) AndAlso objrow("DAYAGE") > 0 Then
                            strAge = strAge & "<span style='color:orangered;'>" & objrow("DAYAGE") & "</span>" & "D"
                        End If
                        _objstr.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;max-width: 80px;white-space:  nowrap;'>" & strAge & " / " & HtmlText(objrow("PTC_SEX")) & "</td>")
                        ' In "N" mode, VSC_FIRST values N and F both read as New and anything else
                        ' reads as Old. In any other mode, VSC_ENT "N" is New and anything else is
                        ' Old. A null source column leaves the cell empty.
                        If strWtngModeArrived = "N" Then
                            If Not IsDBNull(objrow("VSC_FIRST")) Then
                                _objstr.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;max-width: 20px;white-space:  nowrap;'>" & IIf(objrow("VSC_FIRST") = "N", "New", IIf(objrow("VSC_FIRST") = "F", "New", "Old")) & "</td>")
                            Else
                                _objstr.AppendLine("<td></td>")
                            End If

                        Else
                            If Not IsDBNull(objrow("VSC_ENT")) Then
                                _objstr.AppendLine("<td style='overflow:  hidden;font-weight:bold;text-overflow: ellipsis;max-width: 20px;white-space:  nowrap;'>" & IIf(objrow("VSC_ENT") = "N", "New", "Old") & "</td>")
                            Else
                                _objstr.AppendLine("<td></td>")
                            End If
                        End If
                        _objstr.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;max-width: 75px;white-space:  nowrap;'>" & HtmlText(objrow("Nationality")) & "</td>")
                        _objstr.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;max-width: 75px;white-space:  nowrap;'> " & HtmlText(objrow("DOC_NAME")) & "</td>")
                        ' These two checks mirror the header: Token mode adds a token cell,
                        ' TimeSlot mode an appointment-time cell, and any other mode neither, so
                        ' the row keeps the header's cell count.
                        If _hspset.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                            _objstr.AppendLine("<td style='text-align:center;'>" & objrow("vsn_token") & "</td>")
                        End If
                        If _hspset.AppointmentMode = HospitalSettingsDto.AppointmentModes.TimeSlot Then
                            If Not IsDBNull(objrow("VSD_APPDATETIME")) Then
                                _objstr.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;max-width: 60px;white-space:  nowrap;'>" & _GenFun.GetLocalTime(objrow("VSD_APPDATETIME"), "hh:mm:ss tt") & "</td>")
                            Else
                                _objstr.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;max-width: 60px;white-space:  nowrap;'></td>")
                            End If
                        End If
                        ' Arrival time is VSD_DATE passed through GetLocalTime as a 12-hour time
                        ' with seconds. A null arrival still emits an empty cell so that the
                        ' columns stay aligned.
                        If Not IsDBNull(objrow("VSD_DATE")) Then
                            _objstr.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;max-width: 60px;white-space:  nowrap;'>" & _GenFun.GetLocalTime(objrow("VSD_DATE"), "hh:mm:ss tt") & "</td>")
                        Else

                            _objstr.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;max-width: 60px;white-space:  nowrap;'></td>")
                        End If

                        Dim strInfo As String = ""
                        ' The single-line Else makes Insured and Scheme exclusive, so a row with
                        ' both INS_SLNO and SchemeCode shows only the umbrella. Every later icon
                        ' is appended, so one row can carry several.
                        If Not IsDBNull(objrow("INS_SLNO")) Then strInfo = "<img src='../Img/umbrella.png' title='Insured'/>" Else _
                           If Not IsDBNull(objrow("SchemeCode")) Then strInfo = "<img src='../Img/scheme.png' title='Scheme'>"

                        ' ToString turns a null flag into an empty string. Either EMERGENCY or
                        ' EMERGENCY_VISIT equal to "Y" adds the icon, and nulls add nothing.
                        If objrow("EMERGENCY").ToString() = "Y" Or objrow("EMERGENCY_VISIT").ToString() = "Y" Then
                            strInfo = strInfo + "<img src='../Img/Emergency.png' title='Emergency'>"
                        End If

                        ' A null or zero Bk_Slno adds no appointment icon; any other booking
                        ' serial adds it.
                        If Not IsDBNull(objrow("Bk_Slno")) AndAlso objrow("Bk_Slno") <> 0 Then
                            strInfo = strInfo & "<img src='../Img/Appointment.png' title='Appointment' style='width:16px;height:16px;margin-left:1px' />"
                        End If
                        '********************************VIP 
                        If Not IsDBNull(objrow("pttype")) Then
                            ' Only "VI" and "VV" add an icon; any other pttype value adds none.
                            If objrow("pttype") = "VI" Then
                                strInfo = strInfo & "<img src='../Img/vip.png' title='VIP patient'/>"
                            ElseIf objrow("pttype") = "VV" Then
                                strInfo = strInfo & "<img src='../Img/vvip.png' title='VVIP patient'/>"
                            End If
                        End If
                        '*******************************************Follow up status
                        If Not IsDBNull(objrow("Vsc_Followup")) AndAlso objrow("Vsc_Followup") = "Y" Then
                            strInfo = strInfo & "<img src='../img/followup.png' title='Followup'/>"
                        End If
                        '****************************Infectious diseases
                        ' "VL" adds the Vulnerable icon and "CN" adds the Contagious icon. Any
                        ' other value adds nothing. The patient number goes into data-infdisptno
                        ' for client-side lookup and is empty when PT_NO is null.
                        If Not IsDBNull(objrow("InfectStatus")) Then
                            Dim infectPtno As String = ""
                            If Not IsDBNull(objrow("pt_no")) Then
                                infectPtno = objrow("pt_no")
                            End If
                            If objrow("InfectStatus") = "VL" Then
                                strInfo = strInfo & "<img id='imgalert' class='Vulnerable InfectionFlag' data-infdisptno='" & infectPtno & "' src='../img/Diseases.png' alt='alert img' width='16px' >"
                            End If
                            If objrow("InfectStatus") = "CN" Then
                                strInfo = strInfo & "<img id='imgalert ' class='Vulnerable Contagious InfectionFlag' data-infdisptno='" & infectPtno & "' src='../img/Diseases.png' alt='alert img' width='16px'>"
                            End If
                        End If
                        _objstr.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;max-width: 75px;white-space:  nowrap;'>" & strInfo & "</td>")
                        ' Status letters map to legends: P Arrived, R Reopened, Q Completed with
                        ' "(C)", A Pre-Consulted, B Pre-Consulting, O Completed with "(R)", and S
                        ' BeingSeen. The filter above admits only these letters, so the Else cell
                        ' is not reached by this list.
                        Select Case objrow("VSC_STATUS")
                            Case "P"
                                _objstr.AppendLine("<td><div class='Arrived RowLegend'>Arrived</div></td>")
                            Case "R"
                                _objstr.AppendLine("<td><div class='Reopen RowLegend'>Reopened</div></td>")
                            Case "Q"
                                _objstr.AppendLine("<td style='width:85px;'><div class='Completed RowLegend'>Completed</div><div class='VisitReopen' style='width: 86px;'>(C)</div></td>")
                            Case "A"
                                _objstr.AppendLine("<td><div class='Pre-Consult RowLegend'>Pre-Consulted</div></td>")
                            Case "B"
                                _objstr.AppendLine("<td><div class='RowLegend' style='background-color:rgb(139, 215, 139);'>Pre-Consulting</div></td>")
                            Case "O"
                                _objstr.AppendLine("<td><div class='Completed RowLegend'>Completed</div><div style='width: 86px;' class='VisitReopen'>(R)</div></td>")
                            Case "S"
                                _objstr.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;white-space:  nowrap;'><div class='BeingSeen RowLegend'>BeingSeen</div> </td>")
                            Case Else
                                _objstr.AppendLine("<td></td>")
                        End Select
                        _objstr.AppendLine("<td style='width:1%;'></td>")
                        ' The mobile number is used both as the cell text and as its title, so a
                        ' value cut short by the ellipsis style can still be read on hover.
                        _objstr.AppendLine("<td  title='" & HtmlText(objrow("PTC_MOBILE")) & "'  style='overflow:  hidden; text-overflow: ellipsis;cursor:pointer;max-width: 30px;white-space:  nowrap;'>" & HtmlText(objrow("PTC_MOBILE")) & "</td>")
                        ' _tmpClass gathers the data-* attributes for the hidden PLink icon: visit
                        ' number, patient number and doctor code, plus visit date and status only
                        ' when they are not null. It is cleared after use so that no attribute
                        ' carries into the next row.
                        _tmpClass = "data-visitno='" & objrow("vsc_slno") & "' "
                        _tmpClass = _tmpClass & "data-ptno='" & objrow("PT_NO") & "' "
                        _tmpClass = _tmpClass & "data-docode='" & objrow("do_Code") & "' "
                        If Not IsDBNull(objrow("VSD_DATE")) Then
                            _tmpClass = _tmpClass & "data-visitdate='" & _GenFun.GetDateString(objrow("VSD_DATE"), "dd/MM/yyyy") & "' "
                        End If
                        If Not IsDBNull(objrow("VSC_STATUS")) Then
                            _tmpClass = _tmpClass & "data-visitstatus='" & objrow("VSC_STATUS") & "'"
                        End If
                        _objstr.AppendLine("<td><img src='../Img/ico-search2.png' class='PLink' " & _tmpClass & " title='View Patient Record' style='display:none'></td>")
                        _tmpClass = ""

                        _objstr.AppendLine("<td></td>")
                        _objstr.AppendLine("</tr>")
                    Next
                    ' _row_cnt serves both as the serial column and as the empty-list test. When
                    ' no row matched, a single message row is written instead.
                    If _row_cnt = 0 Then
                        _objstr.AppendLine("<tr>")
                        _objstr.AppendLine("<td colspan='15' style='text-align:center'>There is no patient waiting for the consultation !</td>")
                        _objstr.AppendLine("</tr>")
                    End If
                    _objstr.AppendLine("        </tbody></table>")
                    _objstr.AppendLine("    </div>")
                    ''*******************completed list
                    _objstr.AppendLine("   <h1>Consulted Outpatients<img id='btnMaxMinOpCompletedList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 4px;margin-right: 3px;' title='Maximize'></h1>")
                    _objstr.AppendLine("   " & vbTab & "<div id='DivOutPatListCompleted'>")
                    _objstr.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpCompleted'>")
                    _objstr.AppendLine("    <thead>")
                    _objstr.AppendLine("      <tr>")
                    _objstr.AppendLine("        <th align='center'>Sl#</th>")
                    _objstr.AppendLine("        <th>Patient ID</th>")
                    _objstr.AppendLine("        <th>Patient Name</th>")
                    _objstr.AppendLine("        <th>Age/Gender</th>")
                    _objstr.AppendLine("        <th>Type</th>")
                    _objstr.AppendLine("        <th>Nationality</th>")
                    _objstr.AppendLine("    <th>Doctor</th>")

                    If _hspset.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                        _objstr.AppendLine("        <th style='text-align:center;'>Token</th>")
                    End If
                    If _hspset.AppointmentMode = HospitalSettingsDto.AppointmentModes.TimeSlot Then
                        _objstr.AppendLine("        <th>Appointment Time</th>")
                    End If

                    _objstr.AppendLine("        <th>Arrival Time</th>")
                    _objstr.AppendLine("        <th>Consultation Time</th>")
                    _objstr.AppendLine("        <th>Info</th>")
                    _objstr.AppendLine("        <th>Status</th>")
                    _objstr.AppendLine("        <th width='5%'>&nbsp;</th>")
                    _objstr.AppendLine("        <th>Contacts</th>")
                    _objstr.AppendLine("        <th>&nbsp;</th>")
                    _objstr.AppendLine("      </tr>")
                    _objstr.AppendLine("     </thead>")
                    _objstr.AppendLine("     <tbody>")
                    ' The counter restarts so that serial numbers and the empty-list test apply to
                    ' this table alone.
                    _row_cnt = 0

                    ' The consulted list takes V, C and O visits except those whose
                    ' vsc_reopenstatus is "R", which the waiting list shows instead. The sort
                    ' order matches the waiting list.
                    For Each objrow As DataRow In _dtOP.Select("VSC_STATUS in ('V','C','O') and vsc_reopenstatus<>'R'", strSort)
                        _row_cnt = _row_cnt + 1
                        _objstr.AppendLine("<tr data-VsStatus='" & objrow("VSC_STATUS") & "'>")

                        _objstr.AppendLine("<td>" & _row_cnt & "</td>")
                        ' This table carries VSC_SLNO as well as VSC_SLNOUNIQ in hidden inputs,
                        ' using ids distinct from the waiting table's.
                        _objstr.AppendLine("<td>" & objrow("PT_NO") & "  <input type='hidden' runat-'server' id='hidvscslno' value='" & objrow("VSC_SLNO") & "' /><input type='hidden' runat-'server' id='hidovscslno' value='" & objrow("VSC_SLNOUNIQ") & "' /><input type='hidden' runat-'server' id='hidodocode' value='" & objrow("do_code") & "' /> </td>")
                        _objstr.AppendLine("<td style='font-weight:bold;;width:20%;' class='PInfoTd' valign='middle'>")
                        If IsDBNull(objrow("PATIENTPHOTO")) Then
                            _objstr.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                        Else
                            _objstr.AppendLine("<img src='" & _hspset.WebImagePath & "/PatientPhoto/" & HtmlText(objrow("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                        End If
                        _objstr.AppendLine("<span style='font-weight:bold;' class='spnPatientName'>" & HtmlText(objrow("sac_alias").ToString.Replace(".", "")) & ". " & HtmlText(StrConv(objrow("PATIENTNAME"), VbStrConv.ProperCase)) & "</span></td>")
                        Dim strAge As String = ""
                        If Not IsDBNull(objrow("PTN_YEARAGE")) AndAlso objrow("PTN_YEARAGE") > 0 Then
                            strAge = "<span style='color:orangered;'>" & objrow("PTN_YEARAGE") & "</span>" & "Y "
                        End If
                        If Not IsDBNull(objrow("MONTHAGE")) AndAlso objrow("MONTHAGE") > 0 Then
                            strAge = strAge & "<span style='color:orangered;'>" & objrow("MONTHAGE") & "</span>" & "M "
                        End If
                        If Not IsDBNull(objrow("DAYAGE")) AndAlso objrow("DAYAGE") > 0 Then
                            strAge = strAge & "<span style='color:orangered;'>" & objrow("DAYAGE") & "</span>" & "D"
                        End If

                        _objstr.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;max-width: 80px;white-space:  nowrap;'>" & strAge & " / " & HtmlText(objrow("PTC_SEX")) & "</td>")
                        If strWtngModeArrived = "N" Then
                            If Not IsDBNull(objrow("VSC_FIRST")) Then
                                _objstr.AppendLine("<td>" & IIf(objrow("VSC_FIRST") = "N", "New", IIf(objrow("VSC_FIRST") = "F", "New", "Old")) & "</td>")
                            Else
                                _objstr.AppendLine("<td></td>")
                            End If

                        Else
                            If Not IsDBNull(objrow("VSC_ENT")) Then
                                _objstr.AppendLine("<td>" & IIf(objrow("VSC_ENT") = "N", "New", "Old") & "</td>")
                            Else
                                _objstr.AppendLine("<td></td>")
                            End If
                        End If
                        _objstr.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;max-width: 75px;white-space:  nowrap;'>" & HtmlText(objrow("Nationality")) & "</td>")
                        _objstr.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;max-width: 75px;white-space:  nowrap;'>" & HtmlText(objrow("DOC_NAME")) & "</td>")
                        If _hspset.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                            _objstr.AppendLine("<td style='text-align:center;'>" & objrow("vsn_token") & "</td>")
                        End If
                        If _hspset.AppointmentMode = HospitalSettingsDto.AppointmentModes.TimeSlot Then
                            If Not IsDBNull(objrow("VSD_APPDATETIME")) Then
                                _objstr.AppendLine("<td>" & _GenFun.GetLocalTime(objrow("VSD_APPDATETIME"), "hh:mm:ss tt") & "</td>")
                            Else
                                _objstr.AppendLine("<td></td>")
                            End If
                        End If
                        If Not IsDBNull(objrow("VSD_DATE")) Then
                            _objstr.AppendLine("<td>" & _GenFun.GetLocalTime(objrow("VSD_DATE"), "hh:mm:ss tt") & "</td>")
                        Else
                            _objstr.AppendLine("<td></td>")
                        End If
                        ' Consultation Time comes from ConsultStartTime in the same 12-hour
                        ' format, and a null start gives a non-breaking-space cell.
                        If Not IsDBNull(objrow("ConsultStartTime")) Then
                            _objstr.AppendLine("<td>" & _GenFun.GetLocalTime(objrow("ConsultStartTime"), "hh:mm:ss tt") & "</td>")
                        Else
                            _objstr.AppendLine("<td>&nbsp;</td>")
                        End If
                        Dim strInfo As String = ""
                        If Not IsDBNull(objrow("INS_SLNO")) Then strInfo = "<img src='../Img/umbrella.png' title='Insured'/>" Else _
                             If Not IsDBNull(objrow("SchemeCode")) Then strInfo = "<img src='../Img/scheme.png' title='Scheme'>"

                        If objrow("EMERGENCY").ToString() = "Y" Or objrow("EMERGENCY_VISIT").ToString() = "Y" Then
                            strInfo = strInfo + "<img src='../Img/Emergency.png' title='Emergency'>"
                        End If
                        '********************************VIP 
                        If Not IsDBNull(objrow("pttype")) Then
                            If objrow("pttype") = "VI" Then
                                strInfo = strInfo & "<img src='../Img/vip.png' title='VIP patient'/>"
                            ElseIf objrow("pttype") = "VV" Then
                                strInfo = strInfo & "<img src='../Img/vvip.png' title='VVIP patient'/>"
                            End If
                        End If
                        ' Icons are appended in a different order than in the waiting list, so in
                        ' this table the appointment icon follows the VIP icons instead of
                        ' preceding them.
                        If Not IsDBNull(objrow("Bk_Slno")) AndAlso objrow("Bk_Slno") <> 0 Then
                            strInfo = strInfo & "<img src='../Img/Appointment.png' title='Appointment' style='width:16px;height:16px;;margin-left:1px' />"
                        End If
                        '*******************************************Follow up status
                        If Not IsDBNull(objrow("Vsc_Followup")) AndAlso objrow("Vsc_Followup") = "Y" Then
                            strInfo = strInfo & "<img src='../img/followup.png' title='Followup'/>"
                        End If
                        '****************************Infectious diseases

                        If Not IsDBNull(objrow("InfectStatus")) Then
                            Dim infectPtno As String = ""
                            If Not IsDBNull(objrow("pt_no")) Then
                                infectPtno = objrow("pt_no")
                            End If
                            If objrow("InfectStatus") = "VL" Then
                                strInfo = strInfo & "<img id='imgalert' class='Vulnerable InfectionFlag' data-infdisptno='" & infectPtno & "' src='../img/Diseases.png' alt='alert img' width='16px' >"
                            End If
                            If objrow("InfectStatus") = "CN" Then
                                strInfo = strInfo & "<img id='imgalert ' class='Vulnerable Contagious InfectionFlag' data-infdisptno='" & infectPtno & "' src='../img/Diseases.png' alt='alert img' width='16px'>"
                            End If
                        End If
                        _objstr.AppendLine("<td>" & strInfo & "</td>")

                        ' A "C" reopen status adds the "(C)" badge under either legend. C and V
                        ' both show Consulted, and O shows Completed.
                        Dim strReopenStatus As String = ""
                        If objrow("vsc_reopenstatus") = "C" Then
                            strReopenStatus = "<div class='VisitReopen' style='width: 86px;'>(C)</div>"
                        End If

                        Select Case objrow("VSC_STATUS")
                            Case = "C", "V"
                                _objstr.AppendLine("<td><div class='Consulted RowLegend'>Consulted</div>" & strReopenStatus & "</td>")
                            Case = "O"
                                _objstr.AppendLine("<td><div class='Completed RowLegend'>Completed</div>" & strReopenStatus & "</td>")
                            Case Else
                                _objstr.AppendLine("<td></td>")
                        End Select
                        _objstr.AppendLine("<td style='width:1%;'></td>")
                        _objstr.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;cursor:pointer;max-width: 30px;white-space:  nowrap;'>" & HtmlText(objrow("PTC_MOBILE")) & "</td>")
                        _tmpClass = "data-visitno='" & objrow("vsc_slno") & "' "
                        _tmpClass = _tmpClass & "data-ptno='" & objrow("PT_NO") & "' "
                        _tmpClass = _tmpClass & "data-docode='" & objrow("do_Code") & "' "
                        ' Unlike the waiting table, a null visit date still emits an empty
                        ' data-visitdate, so every PLink icon in this table has the attribute.
                        If Not IsDBNull(objrow("VSD_DATE")) Then
                            _tmpClass = _tmpClass & "data-visitdate='" & _GenFun.GetDateString(objrow("VSD_DATE"), "dd/MM/yyyy") & "' "
                        Else
                            _tmpClass = _tmpClass & "data-visitdate='' "
                        End If
                        If Not IsDBNull(objrow("VSC_STATUS")) Then
                            _tmpClass = _tmpClass & "data-visitstatus='" & objrow("VSC_STATUS") & "'"
                        End If
                        _objstr.AppendLine("<td><img src='../Img/ico-search2.png' class='PLink' " & _tmpClass & " title='View Patient Record' style='display:none'></td>")
                        _tmpClass = ""
                        _objstr.AppendLine("</tr>")
                    Next
                    If _row_cnt = 0 Then
                        _objstr.AppendLine("<tr>")
                        _objstr.AppendLine("<td colspan='15' style='text-align:center'>There is no patient consulted yet for the day !</td>")
                        _objstr.AppendLine("</tr>")
                    End If
                    _objstr.AppendLine("        </tbody></table>")
                    _objstr.AppendLine("    </div>")
                    _objstr.AppendLine(" </div>")
                Case "App"

                    ' The appointment panel lists bookings from _dtapp. Its second column is slot
                    ' time in TimeSlot mode and token number in every other mode, whereas the
                    ' visit tables add no column for other modes.
                    _objstr.AppendLine(" <div id='DivDashBoardApp' class='LGShadow'  >")
                    _objstr.AppendLine("    <h1>Appointment List</h1>")
                    _objstr.AppendLine("        <div id='DivAppList'>")
                    _objstr.AppendLine("<table id='tblAppnt' width='100%' border='0' cellspacing='0' cellpadding='0' style='line-height:16px !Important' class='CommonTable' id='tblAppointment'>  ")
                    _objstr.AppendLine("    <thead>")
                    _objstr.AppendLine("      <tr> ")
                    _objstr.AppendLine("        <th align='left'>Sl#</th>  ")
                    If _hspset.AppointmentMode = HospitalSettingsDto.AppointmentModes.TimeSlot Then
                        _objstr.AppendLine("        <th>Slot Time</th> ")
                    Else
                        _objstr.AppendLine("        <th style='text-align:center;'>Token No</th> ")
                    End If
                    _objstr.AppendLine("        <th>Patient ID</th>")
                    _objstr.AppendLine("        <th style='max-width:230px;'>Patient Name</th>  ")
                    _objstr.AppendLine("        <th>Age/Gender</th>     ")
                    _objstr.AppendLine("        <th>Type</th>        ")
                    _objstr.AppendLine("        <th>Nationality</th> ")
                    _objstr.AppendLine("    <th>Doctor</th>")
                    _objstr.AppendLine("        <th>Info</th>        ")
                    _objstr.AppendLine("        <th>Status</th>      ")
                    _objstr.AppendLine("        <th>Mobile</th>  ")
                    _objstr.AppendLine("        <th>Resi-Phone</th>  ")
                    _objstr.AppendLine("        <th>&nbsp;</th>    ")
                    _objstr.AppendLine("      </tr>                ")
                    _objstr.AppendLine("     </thead>              ")
                    _objstr.AppendLine("     <tbody>")
                    Dim strInfo As String = ""
                    Dim strStatus As String = ""
                    Dim visitDate As String = ""
                    Dim strSort As String = ""
                    ' Rows are ordered by slot start time in TimeSlot mode and by token otherwise.
                    ' Cancelled bookings are excluded from this list but still appear in some
                    ' summary counts.
                    If _hspset.AppointmentMode = HospitalSettingsDto.AppointmentModes.TimeSlot Then
                        strSort = "ApBk_AppFrom"
                    Else
                        strSort = "ApBk_AppToken"
                    End If
                    ' _row_cnt is still at its initial zero here, because only one Select Case
                    ' branch runs per call.
                    For Each objrow As DataRow In _dtapp.Select("ApBk_AppCancel='N'", strSort)

                        _row_cnt = _row_cnt + 1
                        _objstr.AppendLine("<tr style='cursor:default'>")
                        _objstr.AppendLine("<td>" & _row_cnt & "</td>")
                        If _hspset.AppointmentMode = HospitalSettingsDto.AppointmentModes.TimeSlot Then
                            If Not IsDBNull(objrow("ApBk_AppFrom")) Then
                                _objstr.AppendLine("<td>" & _GenFun.GetLocalTime(objrow("ApBk_AppFrom"), "hh:mm tt") & "</td>")
                            Else
                                _objstr.AppendLine("<td></td>")
                            End If
                        Else
                            _objstr.AppendLine("<td style='text-align:center;'>" & objrow("ApBk_AppToken") & "</td>")
                        End If
                        ' A null ApBk_PtNo shows "New" in the ID cell. The Type column below tests
                        ' the same field to choose between Revisit and New.
                        If IsDBNull(objrow("ApBk_PtNo")) Then
                            _objstr.AppendLine("<td>New</td>")
                        Else
                            _objstr.AppendLine("<td>" & objrow("ApBk_PtNo") & "</td>")
                        End If
                        _objstr.AppendLine("<td style='font-weight:bold; max-width: 230px;'  class='PInfoTd'>")
                        If IsDBNull(objrow("PATIENTPHOTO")) Then
                            _objstr.AppendLine("<img src='../img/nophoto.png' class='PLink' data-ptno='" & objrow("ApBk_PtNo") & "' style='width:20px;height:auto;' id='imgPatient'/>")
                        Else
                            _objstr.AppendLine("<img src='" & _hspset.WebImagePath & "/PatientPhoto/" & HtmlText(objrow("PATIENTPHOTO")) & "' class='PLink' data-ptno='" & objrow("ApBk_PtNo") & "' style='width:20px;height:auto;vertical-align: bottom;' id='imgPatient'/>")
                        End If
                        _objstr.AppendLine("<span class='spnPatientName'>" & HtmlText(objrow("ApBk_PtName")) & "</span></td>")
                        strInfo = ""
                        strStatus = ""
                        Dim strAge As String = ""
                        If Not IsDBNull(objrow("YEARAGE")) AndAlso objrow("YEARAGE") > 0 Then
                            strAge = "<span style='color:orangered;'>" & objrow("YEARAGE") & "</span>" & "Y "
                        End If
                        If Not IsDBNull(objrow("MONTHAGE")) AndAlso objrow("MONTHAGE") > 0 Then
                            strAge = strAge & "<span style='color:orangered;'>" & objrow("MONTHAGE") & "</span>" & "M "
                        End If
                        If Not IsDBNull(objrow("DAYAGE")) AndAlso objrow("DAYAGE") > 0 Then
                            strAge = strAge & "<span style='color:orangered;'>" & objrow("DAYAGE") & "</span>" & "D"
                        End If
                        ' The slash is added only when some age part exists and SEX is not null.
                        ' For example, YEARAGE 45 with SEX "M" gives "45Y /M", while a row with no
                        ' age parts gives just "M".
                        If strAge <> "" And Not IsDBNull(objrow("SEX")) Then strAge = strAge & "/"
                        _objstr.AppendLine("<td>" & strAge & HtmlText(objrow("SEX")) & "</td>")

                        ' The inner IIf turns a null ApBk_PtNo into an empty string so that the
                        ' comparison can run. A non-empty number reads Revisit, and an empty or
                        ' null one reads New.
                        _objstr.AppendLine("<td>" & IIf(IIf(IsDBNull(objrow("ApBK_PtNo")), "", objrow("ApBK_PtNo")) <> "", "Revisit", "New") & "</td>")

                        _objstr.AppendLine("<td>" & HtmlText(objrow("Nationality")) & "</td>")

                        _objstr.AppendLine("<td style='text-overflow: ellipsis;max-width: 150px;'  title='" & HtmlText(objrow("DOC_NAME")) & "'>" & HtmlText(objrow("DOC_NAME")) & "</td>")

                        ' APBK_APPCONFIRM "Y" adds the confirmed icon. A non-null remark adds the
                        ' notes icon and puts APBK_SLNO on the wrapper's data-infdisslno, which
                        ' stays empty when there is no remark.
                        If objrow("APBK_APPCONFIRM") = "Y" Then strInfo = "<img src='../Img/ConfirmGreen.png' title='Confirmed'>"
                        Dim strApbkslno As String = ""
                        If Not IsDBNull(objrow("ApBk_AppRemarks")) Then
                            strApbkslno = objrow("APBK_SLNO")
                            strInfo = strInfo & "<img id='imgNotes' src='../img/view.png' width='14px'>"
                        End If

                        _objstr.AppendLine("<td><div class='AppointNotes' data-infdisslno='" & strApbkslno & "'>" & strInfo & "</div></td>")
                        ' An arrival mark of "Y" shows Arrived, and any other value shows
                        ' Reserved.
                        If objrow("APBK_APPARRIVALMARK") = "Y" Then
                            strStatus = "<div style='min-width: 54px!important' class='Arrived RowLegend'>Arrived</div>"
                        Else
                            strStatus = "<div class='Reserved RowLegend'>Reserved</div>"
                        End If
                        _objstr.AppendLine("<td>" & strStatus & "</td>")
                        _objstr.AppendLine("<td>" & HtmlText(objrow("ApBk_PtMobile")) & "</td>")
                        If Not IsDBNull(objrow("ptc_lophone")) Then
                            _objstr.AppendLine("<td>" & HtmlText(objrow("ptc_lophone")) & "</td>")
                        Else
                            _objstr.AppendLine("<td></td>")
                        End If


                        ' The last cell holds at most one action. A booking dated today and not
                        ' yet arrived gets Mark Arrival; otherwise a booking with a patient number
                        ' may get Cancel Visit; a null booking date gets a blank cell. "Today" is
                        ' tested by comparing dd/MM/yyyy strings for equality.
                        If Not IsDBNull(objrow("APBK_APPDATE")) Then
                            If (objrow("APBK_APPARRIVALMARK") <> "Y" And _GenFun.GetDateString(objrow("APBK_APPDATE"), "dd/MM/yyyy") = _GenFun.GetDateString(Date.Today, "dd/MM/yyyy")) Then
                                visitDate = "data-apbkslno='" & objrow("APBK_SLNO") & "' "
                                ' A blank or null patient number marks the action with data-type
                                ' "R" and an empty data-ptno; otherwise it is "V" with the number.
                                ' Or evaluates both sides, and ToString on DBNull gives an empty
                                ' string, so the null case still evaluates without error.
                                If IsDBNull(objrow("ApBk_PtNo")) Or (objrow("ApBk_PtNo").ToString.Trim = "") Then
                                    visitDate = visitDate & "data-ptno='' "
                                    visitDate = visitDate & "data-type='R' "
                                Else
                                    visitDate = visitDate & "data-ptno='" & objrow("ApBk_PtNo") & "' "
                                    visitDate = visitDate & "data-type='V' "
                                End If
                                visitDate = visitDate & "data-docode='" & objrow("APBK_DOCTORCODE") & "' "
                                visitDate = visitDate & "data-appdate='" & _GenFun.GetDateString(objrow("APBK_APPDATE"), "dd/MM/yyyy") & "' "
                                visitDate = visitDate & "data-apptoken='" & objrow("APBK_APPTOKEN") & "' "
                                ' data-apptime carries the raw APBK_APPFROM value only in TimeSlot
                                ' mode and is empty otherwise. data-mhcode carries the booking's
                                ' hospital code.
                                If _hspset.AppointmentMode = HospitalSettingsDto.AppointmentModes.TimeSlot Then
                                    visitDate = visitDate & "data-apptime='" & objrow("APBK_APPFROM") & "' "
                                Else
                                    visitDate = visitDate & "data-apptime='' "
                                End If
                                visitDate = visitDate & "data-mhcode='" & objrow("APBK_APPHOSPITALCODE") & "' "

                                ''----------------------------------Mark Arrival button------------------------------------------
                                If dt_Rights.Select("CMENU_UNIQUEID='ALLOW_MARK_ARRIVAL'").Count > 0 Then
                                    _objstr.AppendLine("<td><img src='../img/Arrived.png' id='btnArrived'  value='Save Visit' " & visitDate & " class='NewButton' style='display:inline;margin-top: 1px; padding: 2px;' title='Mark Arrival' /></td>")
                                Else
                                    _objstr.AppendLine("<td>&nbsp;&nbsp;</td>")
                                End If

                            Else
                                ' This branch is reached for bookings already marked arrived or
                                ' not dated today. Those without a patient number get an empty
                                ' cell.
                                If IsDBNull(objrow("ApBk_PtNo")) Or (objrow("ApBk_PtNo").ToString.Trim = "") Then
                                    _objstr.AppendLine("<td></td>")
                                Else
                                    visitDate = "data-apbkslno='" & objrow("APBK_SLNO") & "' "
                                    ''-----------------------------Cancel visit  button ------------------------------
                                    If dt_Rights.Select("CMENU_UNIQUEID='ALLOW_CANCEL_VISIT'").Count > 0 And _GenFun.GetDateString(objrow("APBK_APPDATE"), "yyyy/MM/dd") <= _GenFun.GetDateString(Date.Today, "yyyy/MM/dd") Then
                                        _objstr.AppendLine("<td><img src='../img/visitcancel.png'  alt='' id='btnCancel'  value='Cancel Visit' " & visitDate & " class='NewButton' style='display:inline;margin-top: 1px;' title='Visit Cancel' /></td>")
                                    Else
                                        _objstr.AppendLine("<td>&nbsp;&nbsp;</td>")
                                    End If

                                End If
                            End If

                        Else
                            _objstr.AppendLine("<td>&nbsp;</td>")
                        End If

                        _objstr.AppendLine("</tr>")

                    Next
                    ' Only non-cancelled bookings are counted, so a day whose bookings are all
                    ' cancelled shows the "No Appointment" row.
                    If _row_cnt = 0 Then
                        _objstr.AppendLine("<tr style='cursor:default'>")
                        _objstr.AppendLine("<td colspan='13' style='text-align:center'>No Appointment for the day !</td>")
                        _objstr.AppendLine("</tr>")
                    End If
                    _objstr.AppendLine("        </tbody></table>")
                    _objstr.AppendLine("    </div>")

                    ' The Manage Appointments button appears only for users whose rights include
                    ' ALLOW_MANAGE_APPOINTMENT.
                    If dt_Rights.Select("CMENU_UNIQUEID='ALLOW_MANAGE_APPOINTMENT'").Count > 0 Then
                        _objstr.AppendLine("    <input type='button' id='btnNewApp' value='Manage Appointments' class='NewButton' style='margin-right:15%'/>")
                    End If

                    _objstr.AppendLine(" </div>")
                Case "CR"

                    ' Rooms are loaded for the hospital and the session's OPD code. Each room
                    ' becomes a tile classed Free when CRC_ENGAGED is "N" and Engaged for any
                    ' other value.
                    _dt_Rms = _objopconsult.OProoms(Session("HoCode"), Session("OPDcode"))
                    _objstr.AppendLine("<div id='DivDashBoardOP' class='LGShadow' >")
                    _objstr.AppendLine("   <h1>Consulting Rooms </h1>")
                    _objstr.AppendLine("   " & vbTab & "<div id='DivOutPatListPending'  >")

                    Dim intCntr As Integer = 0
                    ' An empty room table produces no tiles, and the summary below then shows
                    ' zeros.
                    For intCntr = 0 To _dt_Rms.Rows.Count - 1

                        If _dt_Rms.Rows(intCntr).Item("CRC_ENGAGED") = "N" Then
                            _objstr.AppendLine("<div id='DivRooms' class='Free'>")
                            _objstr.AppendLine("<div class='RNCSS'>" + HtmlText(_dt_Rms.Rows(intCntr).Item("CRC_ALIAS")) + "</div>")
                            _objstr.AppendLine("<input id='roomcodehidden' type='hidden' runat='server' value='" + HtmlText(_dt_Rms.Rows(intCntr).Item("CRC_CODE")) + "'/>")
                            _objstr.AppendLine("<input id='roomdeschidden' type='hidden' runat='server' value='" + HtmlText(_dt_Rms.Rows(intCntr).Item("CRC_DESC")) + "'/>")
                            _objstr.AppendLine("Free</div>")


                        Else
                            _objstr.AppendLine("<div id='DivRooms' class='Engaged'>")
                            _objstr.AppendLine("<div class='RNCSS'>" + HtmlText(_dt_Rms.Rows(intCntr).Item("CRC_ALIAS")) + "</div>")
                            ' An engaged tile looks up the room's current session by room code,
                            ' then the patient and doctor from the first row of each result. An
                            ' empty result raises an exception here, which the Catch logs, and
                            ' nothing is written.
                            _dt_session = _objopconsult.GetPatDocDetails(_dt_Rms.Rows(intCntr).Item("CRC_CODE"))

                            Dim _dtpat As New DataTable
                            Dim _dtdr As New DataTable
                            _dtpat = _objopconsult.Pat_details(_dt_session.Rows(0)("PT_NO").ToString())
                            _dtdr = _objopconsult.doc_details(_dt_session.Rows(0)("DO_CODE").ToString())

                            _objstr.AppendLine("<span class='SpDr'>Dr. " + HtmlText(_dtdr.Rows(0)("DOC_NAME").ToString()) + "</span><br/>")
                            ' The patient label is SAC_DESC, a dot, then PTC_PTNAME, used both as
                            ' the text and as the title.
                            _objstr.AppendLine("<span class='SpPatient' title='" + HtmlText(_dtpat.Rows(0)("SAC_DESC").ToString()) + "." + HtmlText(_dtpat.Rows(0)("PTC_PTNAME").ToString()) + "'>" + HtmlText(_dtpat.Rows(0)("SAC_DESC").ToString()) + "." + HtmlText(_dtpat.Rows(0)("PTC_PTNAME").ToString()) + "</span>")
                            _objstr.AppendLine("<input id='roomcodehidden' type='hidden' runat='server' value='" + HtmlText(_dt_Rms.Rows(intCntr).Item("CRC_CODE")) + "'/>")
                            ' Only engaged tiles carry vschidden and the release icon; free tiles
                            ' carry just the room code and description.
                            _objstr.AppendLine("<input id='vschidden' type='hidden' runat='server' value='" + HtmlText(_dt_session.Rows(0)("VSC_SLNO")) + "'/>")
                            _objstr.AppendLine("<input id='roomdeschidden' type='hidden' runat='server' value='" + HtmlText(_dt_Rms.Rows(intCntr).Item("CRC_DESC")) + "'/><br/>")
                            _objstr.AppendLine("<img id='releasebtn' title='Release Room' type='button' runat='server' src='../img/Refresh.png' />")

                            _objstr.AppendLine("</div>")

                        End If
                    Next

                    _objstr.AppendLine("    </div>")
                    _objstr.AppendLine(" </div>")

            End Select

            ' The summary panels run after the Select Case and reuse the tables already loaded. No
            ' summary is built for Dashboard or for an unknown Screen value.
            Dim Ttl_Patients = 0


            If Screen = "CR" Then
                ''------------------Summary ----------
                _objstr.AppendLine("         <div id='DivRightSummary' style='top:103px;' class='LGShadow'>                  ")
                _objstr.AppendLine(" " & vbTab & "<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
                _objstr.AppendLine("      <!-- Summary Values and Notes -->                               ")
                _objstr.AppendLine("     <div class='SummaryMain'>                                        ")

                ' Engaged counts only "Y", while the tiles treat anything other than "N" as
                ' engaged. The Engaged and Free figures therefore add up to the total only when
                ' every value is "Y" or "N".
                Ttl_Patients = _dt_Rms.Select("[CRC_ENGAGED]='Y'").Count()
                _objstr.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & Ttl_Patients & "</div>")
                _objstr.AppendLine("         <div class='SummaryNote'>Engaged Rooms</div>          ")
                _objstr.AppendLine("     </div>")
                Ttl_Patients = _dt_Rms.Select("[CRC_ENGAGED]='N'").Count()
                _objstr.AppendLine("     <div class='SummaryMain'>                                        ")
                _objstr.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & Ttl_Patients & "</div>")
                _objstr.AppendLine("         <div class='SummaryNote'>Free Rooms</div>        ")
                _objstr.AppendLine("     </div>")

                Ttl_Patients = _dt_Rms.Rows.Count
                _objstr.AppendLine("     <div class='SummaryMain'>                                        ")
                _objstr.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & Ttl_Patients & "</div>")
                _objstr.AppendLine("         <div class='SummaryNote'><b class='DocName'>Total </b></div>  ")
                _objstr.AppendLine("     </div>")
                _objstr.AppendLine(" </div> ")
            ElseIf Screen = "App" Then
                ''------------------Summary ----------
                _objstr.AppendLine("         <div id='DivRightSummary' class='LGShadow'>                  ")
                _objstr.AppendLine(" " & vbTab & "<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
                _objstr.AppendLine("      <!-- Summary Values and Notes -->                               ")
                _objstr.AppendLine("     <div class='SummaryMain'>                                        ")

                ' For example, 10 bookings with 2 cancelled and 3 confirmed among the rest give 8
                ' for the day, 3 confirmed, 2 cancelled and 10 total, because the total includes
                ' cancelled rows.
                Ttl_Patients = _dtapp.Select("[ApBk_AppCancel]='N'").Count()
                _objstr.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & Ttl_Patients & "</div>")
                _objstr.AppendLine("         <div class='SummaryNote'>Appointments for the day</div>          ")
                _objstr.AppendLine("     </div>")
                Ttl_Patients = _dtapp.Select("[ApBk_AppConfirm]='Y' and [ApBk_AppCancel]='N'").Count()
                _objstr.AppendLine("     <div class='SummaryMain'>                                        ")
                _objstr.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & Ttl_Patients & "</div>")
                _objstr.AppendLine("         <div class='SummaryNote'>Confirmed Appointments</div>        ")
                _objstr.AppendLine("     </div>")
                Ttl_Patients = _dtapp.Select("[ApBk_AppCancel]='Y'").Count()
                _objstr.AppendLine("      <div class='SummaryMain'>                                       ")
                _objstr.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & Ttl_Patients & "</div> ")
                _objstr.AppendLine("         <div class='SummaryNote'>Cancelled Appointments</div>        ")
                _objstr.AppendLine("     </div>  ")

                ' Visited Patients is counted from the visit table, not from the appointments,
                ' using statuses S, C and O.
                Ttl_Patients = _dtOP.Select("VSC_STATUS in ('S','C','O')").Count()
                _objstr.AppendLine("     <div class='SummaryMain'>                                        ")
                _objstr.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & Ttl_Patients & "</div>")
                _objstr.AppendLine("         <div class='SummaryNote'>Visited Patients</div>              ")
                _objstr.AppendLine("     </div>")
                Ttl_Patients = _dtapp.Select("[ApBk_AppStandBy]='Y'").Count()
                _objstr.AppendLine("     <div class='SummaryMain'>                                        ")
                _objstr.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & Ttl_Patients & "</div>")
                _objstr.AppendLine("         <div class='SummaryNote'>Stand By Appointments</div>           ")
                _objstr.AppendLine("     </div> ")
                ' New Patients counts bookings with a null APBK_PTNO, including cancelled ones.
                Ttl_Patients = _dtapp.Select("APBK_PTNO is null").Count()
                _objstr.AppendLine("     <div class='SummaryMain'>                                        ")
                _objstr.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & Ttl_Patients & "</div> ")
                _objstr.AppendLine("         <div class='SummaryNote'>New Patients</div>                  ")
                _objstr.AppendLine("     </div>")
                Ttl_Patients = _dtapp.Select().Count()
                _objstr.AppendLine("     <div class='SummaryMain'>                                        ")
                _objstr.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & Ttl_Patients & "</div>")
                _objstr.AppendLine("         <div class='SummaryNote'><b class='DocName'>Total Appointments</b></div>  ")
                _objstr.AppendLine("     </div>")
                _objstr.AppendLine(" </div> ")
            ElseIf Screen = "Op" Then
                ''------------------Summary ----------
                _objstr.AppendLine("         <div id='DivRightSummary' class='LGShadow'>                  ")
                _objstr.AppendLine(" " & vbTab & "<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
                _objstr.AppendLine("      <!-- Summary Values and Notes -->                               ")
                _objstr.AppendLine("     <div class='SummaryMain'>                                        ")
                ' Pending covers only A and P, although the waiting table also lists B, S, Q, R
                ' and reopened O. Completed counts O alone, and those rows are also included in
                ' the Consulted figure.
                Ttl_Patients = _dtOP.Select("VSC_STATUS in ('A','P')").Count()
                _objstr.AppendLine("     <div class='SummaryMain'>                                        ")
                _objstr.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & Ttl_Patients & "</div>")
                _objstr.AppendLine("         <div class='SummaryNote'>Pending Outpatients</div>           ")
                _objstr.AppendLine("     </div> ")
                Ttl_Patients = _dtOP.Select("VSC_STATUS in ('V','C','O')").Count()
                _objstr.AppendLine("     <div class='SummaryMain'>                                        ")
                _objstr.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & Ttl_Patients & "</div>")
                _objstr.AppendLine("         <div class='SummaryNote'>Consulted Outpatients</div>           ")
                _objstr.AppendLine("     </div> ")
                Ttl_Patients = _dtOP.Select("[VSC_STATUS]='S'").Count()
                _objstr.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & Ttl_Patients & "</div>")
                _objstr.AppendLine("         <div class='SummaryNote'>Being Seen</div>          ")
                _objstr.AppendLine("     </div>")
                Ttl_Patients = _dtOP.Select("[VSC_STATUS]='O'").Count()
                _objstr.AppendLine("     <div class='SummaryMain'>                                        ")
                _objstr.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & Ttl_Patients & "</div>")
                _objstr.AppendLine("         <div class='SummaryNote'>Completed Outpatients</div>        ")
                _objstr.AppendLine("     </div>")

                ' New Patients here counts visits whose VSC_FIRST is not "R", which is a different
                ' rule from the New and Old labels in the Type column.
                Ttl_Patients = _dtOP.Select("VSC_FIRST not in ('R')").Count()
                _objstr.AppendLine("     <div class='SummaryMain'>                                        ")
                _objstr.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & Ttl_Patients & "</div> ")
                _objstr.AppendLine("         <div class='SummaryNote'>New Patients</div>                  ")
                _objstr.AppendLine("     </div>")
                Ttl_Patients = _dtOP.Select().Count()
                _objstr.AppendLine("     <div class='SummaryMain'>                                        ")
                _objstr.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & Ttl_Patients & "</div>")
                _objstr.AppendLine("         <div class='SummaryNote'><b class='DocName'>Total Outpatients</b></div>  ")
                _objstr.AppendLine("     </div>")
                _objstr.AppendLine(" </div> ")
            End If
            ' The fragment is written in one call only after all markup is built, so an exception
            ' anywhere above leaves nothing from this method in the response.
            Response.Write(_objstr.ToString)
        Catch ex As Exception
            Dim _GenFun As New GenFunction
            ' The log entry names this method through reflection and includes the exception
            ' message and the raw request URL.
            _GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

End Class
