Imports System.Data
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.Script.Serialization
Imports Cylaza.Mediware.CAS.Core
Imports System.Reflection
Imports System.Web
Imports System.Text.RegularExpressions

Partial Public Class PFAjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Writes the in-patient or out-patient list of feedbacks that still have action pending,
    ''' followed by a summary panel of status counts. It returns nothing and sends the whole HTML
    ''' fragment to the response in one write. Type "O" gives the out-patient layout and "I" the
    ''' in-patient one; any other value gets no heading and no date columns.
    ''' </summary>
    Private Sub FB_GetActionPendingList(ByVal FromDate As String, Optional ByVal ToDate As String = "", Optional ByVal Type As String = "I", Optional ByVal Group As String = "", Optional ByVal chkActionPending As String = "")

        Dim ReportGen As New GenFunction
        Dim Dt As Date
        Dim T As Date
        Dim pfBll As New PatientFeedBackBLL
        Dim dtF As New DataTable
        Dim dtApp As New DataTable
        Dim StrListCount As New System.Text.StringBuilder
        Dim GroupCount As Integer = 0
        Dim setBll As New SettingsBLL
        Dim hospset As New HospitalSettingsDto
        'Change on 26-Sep-2014 - 

        Dim IsSearch As Integer
        Dim rows() As DataRow
        Dim dtx As DataTable
        Try

            'Change on 26-Sep-2014 - 
            If FromDate = "" Then
                Dt = Date.Today
            ElseIf ReportGen.ConvertToDate(FromDate, Dt, "dd/MM/yyyy") = False Then
                Dt = Date.Today
            End If
            ' Dates must be dd/MM/yyyy. A blank or unparseable FromDate falls back to today, and a
            ' blank or unparseable ToDate falls back to the start date, so the range becomes that
            ' single day.
            If ToDate = "" Then
                T = Dt
            ElseIf ReportGen.ConvertToDate(ToDate, T, "dd/MM/yyyy") = False Then
                T = Dt
            End If

            ' Single quotes are doubled because both values are placed inside quoted literals in
            ' the SQL conditions below; a quote in the value would otherwise end the literal
            ' early.
            Dim sGroup As String = Replace(Group, "'", "''")
            Dim sUser As String = Replace(CStr(Session("UserCode")), "'", "''")

            ' "..Select.." means no group was chosen. In that case the GR_CODE test is dropped,
            ' and a feedback qualifies through any group that an employee linked to the session
            ' user has rights on.
            If Group <> "..Select.." Then
                ' The condition keeps a feedback only when it has at least one detail row with
                ' action status 'N' in a group that the user's linked employees hold rights on.
                dtApp = pfBll.GetFeedBackList(Session("UserCode"), Dt, T, Type, "ActionPending", "", "", "  (SELECT COUNT(*) FROM PFGROUPRIGHTS,PFBDETL WHERE PFGROUPRIGHTS.GR_CODE =PFBDETL.GR_CODE AND PFBDETL.PFB_ACTION_STATUS='N' AND PFBDETL.PFB_SLNO=A.PFB_SLNO AND  PFGROUPRIGHTS.GR_CODE = '" & sGroup & "' AND PFGROUPRIGHTS.EM_CODE IN (SELECT EM_CODE  FROM USEREMPLINK  WHERE US_CODE = '" & sUser & "'))> 0 ")
                ' The same condition plus A.DISC_DATE is null, so this table holds only feedbacks
                ' with no discharge date. It is read only in the second pass of the loop below.
                dtF = pfBll.GetFeedBackList(Session("UserCode"), Dt, T, Type, "ActionPending", "", "NoFilter", " (SELECT COUNT(*) FROM PFGROUPRIGHTS,PFBDETL WHERE PFGROUPRIGHTS.GR_CODE =PFBDETL.GR_CODE AND PFBDETL.PFB_ACTION_STATUS='N' AND PFBDETL.PFB_SLNO=A.PFB_SLNO AND  PFGROUPRIGHTS.GR_CODE = '" & sGroup & "' AND PFGROUPRIGHTS.EM_CODE IN (SELECT EM_CODE  FROM USEREMPLINK  WHERE US_CODE = '" & sUser & "'))> 0 AND A.DISC_DATE is null")
            Else
                dtApp = pfBll.GetFeedBackList(Session("UserCode"), Dt, T, Type, "ActionPending", "", "", "  (SELECT COUNT(*) FROM PFGROUPRIGHTS,PFBDETL WHERE PFGROUPRIGHTS.GR_CODE =PFBDETL.GR_CODE AND PFBDETL.PFB_ACTION_STATUS='N' AND PFBDETL.PFB_SLNO=A.PFB_SLNO AND   PFGROUPRIGHTS.EM_CODE IN (SELECT EM_CODE  FROM USEREMPLINK  WHERE US_CODE = '" & sUser & "'))> 0 ")
                dtF = pfBll.GetFeedBackList(Session("UserCode"), Dt, T, Type, "ActionPending", "", "NoFilter", " (SELECT COUNT(*) FROM PFGROUPRIGHTS,PFBDETL WHERE PFGROUPRIGHTS.GR_CODE =PFBDETL.GR_CODE AND PFBDETL.PFB_ACTION_STATUS='N' AND PFBDETL.PFB_SLNO=A.PFB_SLNO AND   PFGROUPRIGHTS.EM_CODE IN (SELECT EM_CODE  FROM USEREMPLINK  WHERE US_CODE = '" & sUser & "'))> 0 AND A.DISC_DATE is null")
            End If

            ' Loaded before the rows are built because WebImagePath is needed for every photo URL.
            hospset = setBll.GetHospitalSettings()

            StrListCount.AppendLine("<div id='DivDashBoardIP' class='LGShadow' >")

            If Type = "O" Then
                StrListCount.AppendLine("   <h1>Pending <span class='SelList'>Out Patient</span> Feedbacks </h1>")
            ElseIf Type = "I" Then
                StrListCount.AppendLine("   <h1>Pending <span class='SelList'>In Patient</span> Feedbacks ")
                ' The checkbox is pre-checked when chkActionPending is "Y", which is the same
                ' value that turns on the second pass over the non-discharged table.
                StrListCount.AppendLine("<span  style='background: #66A3AD;float: right;margin-top: 5px;width: 180px;margin-right: 220px;text-transform: capitalize;' class='SubTitle'> <input type='checkbox' " & IIf(chkActionPending = "Y", "checked", "") & " id='chkDiscActionPending'  style='margin-bottom: 4px;margin-right: 2px;'><label id='spanchkDiscActionPending'> include Non-Discharged </label></span>")
                StrListCount.AppendLine("</h1>")
            End If

            StrListCount.AppendLine("   	<div id='DivInPatListPending' style='width: 100%;'>")

            StrListCount.AppendLine("    <table width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblIpList' >")
            StrListCount.AppendLine("    <thead>")
            StrListCount.AppendLine("      <tr>")
            StrListCount.AppendLine("        <th align='center'>Sl#</th>")
            StrListCount.AppendLine("        <th>Patient ID</th>")
            StrListCount.AppendLine("        <th>Patient Name</th>")
            StrListCount.AppendLine("        <th>Age/Gender</th>")
            StrListCount.AppendLine("        <th>Type</th>")
            ' Header cells are added under the same Type tests as the body cells further down, so
            ' each row stays aligned with its header.
            If Type = "I" Then
                StrListCount.AppendLine("        <th>IP No</th>")
            End If
            StrListCount.AppendLine("        <th></th>")
            StrListCount.AppendLine("        <th>Feedback Date</th>")
            If Type = "O" Then
                StrListCount.AppendLine("        <th>Consulting Date</th>")
            ElseIf Type = "I" Then
                StrListCount.AppendLine("        <th>Admitted Date</th>")
                StrListCount.AppendLine("        <th>Discharge Date</th>")
            End If
            StrListCount.AppendLine("        <th>&nbsp;</th>")
            StrListCount.AppendLine("      </tr>")
            StrListCount.AppendLine("     </thead>")
            StrListCount.AppendLine("     <tbody >")

            'Change on 26-Sep-2014 - Begin
            GroupCount = 0
            dtx = New DataTable
            IsSearch = 0

            dtx = dtApp
            ' The loop runs once over dtApp. It runs a second time over dtF only when the
            ' in-patient list is asked to include non-discharged patients, and it never runs more
            ' than twice.
            Do
                ' Each pass lists only rows that are not pending and have action status 'Y'.
                rows = dtx.Select("[fb_PendStatus]='N' AND [fb_ActionStatus]='Y'")
                'Change on 26-Sep-2014 - End
                For Each dr As DataRow In rows

                    ' GroupCount is not reset between passes, so serial numbers carry on. For
                    ' example, 3 rows from the first pass and 2 from the second are numbered 1 to
                    ' 5.
                    GroupCount = GroupCount + 1
                    StrListCount.AppendLine("<tr>")
                    StrListCount.AppendLine("<td>" & GroupCount & "</td>")
                    StrListCount.AppendLine("<td>" & dr("fb_PtNo") & "</td>")

                    StrListCount.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='' valign='middle'>")

                    ' A null photo shows the placeholder image. Otherwise the URL is WebImagePath,
                    ' then "/PatientPhoto/", then the stored file name.
                    If IsDBNull(dr("PATIENTPHOTO")) Then
                        StrListCount.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                    Else
                        StrListCount.AppendLine("<img src='" & hospset.WebImagePath & "/PatientPhoto/" & dr("PATIENTPHOTO") & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                    End If
                    ' Dots are stripped from the alias before ". " is appended, so "Mr." and "Mr"
                    ' both come out as "Mr. ".
                    StrListCount.AppendLine(HtmlText(dr("fb_AliasName").ToString().Replace(".", "")) & ". " & HtmlText(dr("fb_PtName")) & "</td>")

                    'Change on 09/07-2014 - Begin
                    Dim sAge As String = ""
                    ' Only positive age parts are shown. For example, 2 years, 0 months and 15
                    ' days gives "2Y 15D", and when every part is null or zero only " / " and the
                    ' gender remain.
                    If Not (IsDBNull(dr("YearAge")) = True) Then
                        If dr("YearAge") > 0 Then
                            sAge = "<span style='color:orangered;'>" & dr("YearAge") & "</span>" + "Y "
                        End If
                    End If

                    If Not (IsDBNull(dr("MonthAge")) = True) Then
                        If dr("MonthAge") > 0 Then
                            sAge = sAge & "<span style='color:orangered;'>" & dr("MonthAge") & "</span>" + "M "
                        End If
                    End If

                    If Not (IsDBNull(dr("DayAge")) = True) Then
                        If dr("DayAge") > 0 Then
                            sAge = sAge & "<span style='color:orangered;'>" & dr("DayAge") & "</span>" + "D"
                        End If
                    End If
                    'Change on 09/07-2014 - End

                    StrListCount.AppendLine("<td>" & sAge & " / " & GetGender(dr("Sex")) & "</td>")
                    StrListCount.AppendLine("<td>" & dr("fb_Type") & "</td>")

                    If Type = "I" Then
                        StrListCount.AppendLine("<td>" & dr("fb_IpNo") & "</td>")
                    End If

                    'Change on 13-Feb-2014 - Begin
                    Dim sIpNo = ""
                    ' A null IP number still writes an empty data-ipno, so the attribute is always
                    ' present for the client script.
                    If IsDBNull(dr("fb_IpNo")) = False Then
                        sIpNo = sIpNo & "data-ipno='" & dr("fb_IpNo") & "' "
                    Else
                        sIpNo = sIpNo & "data-ipno='' "
                    End If
                    sIpNo = sIpNo & "data-ptno='" & dr("fb_PtNo") & "' "
                    sIpNo = sIpNo & "data-formno='" & dr("fb_formSlNo") & "' "
                    sIpNo = sIpNo & "data-fbslno='" & dr("fb_pfbSlNo") & "' "
                    sIpNo = sIpNo & "data-fbDate='" & dr("consultOrDischDate") & "' "

                    ' The image stays hidden, but its data attributes carry the row's IP number,
                    ' patient number, form number, feedback serial number and consult or discharge
                    ' date to the client script.
                    StrListCount.AppendLine("<td  ><img src='../Img/Clear.png' style='display:none' class='PLink' " & sIpNo & " title='Cancel Patient Feedback'></td>")
                    'Change on 13-Feb-2014 - End

                    StrListCount.AppendLine("<td>" & dr("fb_editDate") & "</td>")


                    If Type = "O" Then

                        StrListCount.AppendLine("<td>" & dr("consultOrDischDate") & "</td>")
                    ElseIf Type = "I" Then
                        StrListCount.AppendLine("<td>" & dr("fb_AdmnDate") & "</td>")
                        StrListCount.AppendLine("<td>" & dr("fb_DiscDate") & "</td>")

                    End If
                    'Change on 13-Feb-2014 - Begin
                    sIpNo = ""
                    'Change on 13-Feb-2014 - End
                    StrListCount.AppendLine("<td>   <input type ='hidden' id='hdnPfbSlNo' value=" & dr("fb_pfbSlNo") & " /></td>")
                    sIpNo = ""
                    StrListCount.AppendLine("</tr>")

                Next

                'Change on 26-Sep-2014 - Begin
                If IsSearch = 0 And chkActionPending = "Y" And Type = "I" Then
                    ' The switch to dtF happens at most once, because IsSearch becomes 1 and the
                    ' next pass reaches Exit Do.
                    dtx = dtF
                    IsSearch = 1
                Else
                    Exit Do
                End If

            Loop
            'Change on 26-Sep-2014 - End
            If GroupCount = 0 Then
                ' When neither pass wrote a row, a single message row is shown. For a Type other
                ' than "O" or "I" that row is empty.
                StrListCount.AppendLine("<tr>")
                If Type = "O" Then
                    StrListCount.AppendLine("<td colspan='12' style='text-align:center'>No Feedbacks !</td>")
                ElseIf Type = "I" Then
                    StrListCount.AppendLine("<td colspan='14' style='text-align:center'>No Feedbacks !</td>")
                End If
                StrListCount.AppendLine("</tr>")
            End If

            StrListCount.AppendLine("        </tbody></table>")
            StrListCount.AppendLine("    </div>")
            StrListCount.AppendLine(" </div>")

            Dim wTotal As Integer = 0
            Dim wCount As Integer = 0
            Dim dtS As New DataTable
            ' An empty filter fetches the feedback list for the same user and date range, which
            ' the Verified, Unverified, Cancelled and Closed counts read from.
            dtS = pfBll.GetFeedBackList(Session("UserCode"), Dt, T, Type, "", "", "", "")
            ' dtApp is reused here for the "PAll" list. This is only possible because the pending
            ' table above has already been written into the builder.
            dtApp = pfBll.GetFeedBackList(Session("UserCode"), Dt, T, Type, "PAll", "", "", "")

            StrListCount.AppendLine("         <div id='DivRightSummary' class='LGShadow' >                  ")
            StrListCount.AppendLine(" 	<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
            StrListCount.AppendLine("      <!-- Summary Values and Notes -->                               ")
            StrListCount.AppendLine("     <div class='SummaryMain'>                                        ")

            ' Pending counts the "PAll" rows that are neither cancelled nor closed.
            wCount = dtApp.Select("[fb_CancStatus]='N' AND [fb_ClosedStatus]='N'").Count
            wTotal = wTotal + wCount
            StrListCount.AppendLine("     	<div class='SummaryCount'>" & wCount & "</div>")
            StrListCount.AppendLine("         <div class='SummaryNote'>Pending Feedbacks</div>          ")
            StrListCount.AppendLine("     </div>")

            ' Verified counts rows with action status 'Y' that are neither cancelled nor closed.
            wCount = dtS.Select("[fb_ActionStatus]='Y' AND [fb_CancStatus]='N' AND [fb_ClosedStatus]='N'").Count
            wTotal = wTotal + wCount
            StrListCount.AppendLine("     <div class='SummaryMain'>                                        ")
            StrListCount.AppendLine("     	<div class='SummaryCount'>" & wCount & "</div>")
            StrListCount.AppendLine("         <div class='SummaryNote'>Verified Feedbacks</div>        ")
            StrListCount.AppendLine("     </div>")


            ' Unverified counts rows that are neither actioned, pending, cancelled nor closed.
            wCount = dtS.Select("[fb_ActionStatus]='N' AND [fb_PendStatus]='N' AND [fb_CancStatus]='N' AND [fb_ClosedStatus]='N'").Count
            wTotal = wTotal + wCount
            StrListCount.AppendLine("      <div class='SummaryMain'>                                       ")
            StrListCount.AppendLine("     	<div class='SummaryCount'>" & wCount & "</div> ")
            StrListCount.AppendLine("         <div class='SummaryNote'>Unverified Feedbacks</div>        ")
            StrListCount.AppendLine("     </div>  ")

            ' Cancelled adds two counts: non-pending, non-closed cancelled rows from dtS, and
            ' non-closed cancelled rows from the "PAll" table.
            wCount = dtS.Select("[fb_CancStatus]='Y' AND [fb_PendStatus]='N' AND [fb_ClosedStatus]='N'").Count + dtApp.Select("[fb_CancStatus]='Y' AND [fb_ClosedStatus]='N'").Count
            wTotal = wTotal + wCount
            StrListCount.AppendLine("     <div class='SummaryMain'>                                        ")
            StrListCount.AppendLine("     	<div class='SummaryCount'>" & wCount & "</div>")
            StrListCount.AppendLine("         <div class='SummaryNote'>Cancelled Feedbacks</div>           ")
            StrListCount.AppendLine("     </div> ")

            ' Closed likewise adds non-pending closed rows from dtS to every closed row of the
            ' "PAll" table.
            wCount = dtS.Select("[fb_ClosedStatus]='Y' AND [fb_PendStatus]='N'").Count + dtApp.Select("[fb_ClosedStatus]='Y'").Count
            wTotal = wTotal + wCount
            StrListCount.AppendLine("     <div class='SummaryMain'>                                        ")
            StrListCount.AppendLine("     	<div class='SummaryCount'>" & wCount & "</div>")
            StrListCount.AppendLine("         <div class='SummaryNote'>Closed Feedbacks</div>           ")
            StrListCount.AppendLine("     </div> ")

            ' The total is the sum of the five figures above. For example, 4 pending, 3 verified,
            ' 2 unverified, 1 cancelled and 5 closed gives 15.
            wCount = wTotal
            StrListCount.AppendLine("     <div class='SummaryMain'>                                        ")
            StrListCount.AppendLine("     	<div class='SummaryCount'>" & wCount & "</div>")
            StrListCount.AppendLine("         <div class='SummaryNote'><b class='DocName'>Total Feedbacks</b></div>  ")
            StrListCount.AppendLine("     </div>")
            StrListCount.AppendLine(" </div> ")

            ' The whole fragment is written only once it is complete, so an exception anywhere
            ' earlier sends none of it.
            Response.Write(StrListCount.ToString())
        Catch ex As Exception
            Dim genFun As New GenFunction
            ' Errors are logged with the method name, message and raw URL, and are not rethrown,
            ' so the caller gets an empty response.
            genFun.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes an HTML list of employees whose names contain the typed text. Each entry calls
    ''' InsertDoctor on the client with that employee's name and code.
    ''' </summary>
    Private Sub EMR_EmployeeList(ByVal sWord As String)

        Dim bllHouse As New HouseKeepingBLL
        Dim dt As New DataTable
        Dim strList As New System.Text.StringBuilder

        Try
            Dim sSearchStr As String = ""
            ' The search text is upper-cased, its quotes are doubled and it is wrapped in % signs,
            ' so it matches anywhere in EMC_NAME. The match is case-insensitive only if the stored
            ' names are upper case.
            sSearchStr = "  AND EMPMASTER.EMC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%'"


            ' The condition is passed as extra SQL text appended to the employee query for the
            ' "PF" context.
            dt = bllHouse.GetEmployee("PF", "", sSearchStr)


            ' The list tags are written only when there are rows, so no match gives an empty
            ' response rather than an empty list.
            If dt.Rows.Count > 0 Then
                strList.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                ' The name and code go through JsArg before being placed inside the quoted onclick
                ' arguments. The visible text marks the match against the search word as typed,
                ' not the upper-cased one.
                strList.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & JsArg(dr("EMPNAME")) & "','" & JsArg(dr("EMPCODE")) & "');"">" & HighlightMatch(dr("EMPNAME").ToString, sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                strList.AppendLine("</Ul>")
            End If


            ' As in the other handlers, the response is written in one piece after the loop.
            Response.Write(strList.ToString)
        Catch ex As Exception
            Dim genFun As New GenFunction
            genFun.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub
    ''' <summary>
    ''' Writes an HTML list of feedback options whose text contains the typed word. Each entry calls
    ''' SelectOption on the client with the option text and its serial number.
    ''' </summary>
    Private Sub FB_GetOptionList(ByVal sWord As String)

        Dim pfBll As New PatientFeedBackBLL
        Dim dt As New DataTable
        Dim strList As New System.Text.StringBuilder

        Try
            Dim sSearchStr As String = ""
            ' Builds a PFC_OPTION LIKE condition with the upper-cased, quote-doubled word between
            ' % signs, so the word can match anywhere in the option text.
            sSearchStr = " PFC_OPTION like '%" & sWord.ToUpper.Replace("'", "''") & "%'"


            dt = pfBll.GetOptions(sSearchStr)


            ' The list tags are written only when rows came back, so no match writes an empty
            ' string.
            If dt.Rows.Count > 0 And Not (IsNothing(dt)) Then
                strList.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                ' The option text and PFOP_SLNO go through JsArg before being placed in the
                ' onclick call, and the shown text marks the match against the word as typed.
                strList.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:SelectOption('" & JsArg(dr("PFC_OPTION")) & "','" & JsArg(dr("PFOP_SLNO")) & "');"">" & HighlightMatch(dr("PFC_OPTION").ToString, sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                strList.AppendLine("</Ul>")
            End If


            ' The result is written only after it is fully built. An exception therefore writes
            ' nothing and is only logged.
            Response.Write(strList.ToString)
        Catch ex As Exception
            Dim genFun As New GenFunction
            genFun.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub


End Class
