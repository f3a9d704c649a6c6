Imports Cylaza.Mediware.CAS.UI.FXCommon
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.UI.FXUtilities
Imports Cylaza.Mediware.Cas.UI.AjaxHelper

Partial Public Class PFAjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    Private objGenFun As New GenFunction

    ''' <summary>
    ''' Serves every AJAX call this page receives. After the session check and a hospital lookup,
    ''' the ReqType parameter picks exactly one handler, and that handler writes its own reply to
    ''' the response. The body the client gets is therefore whatever the chosen handler writes:
    ''' plain text for an expired session, or nothing when no case matches or when an exception is
    ''' caught here.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'here we are receiving you request what you want to do
        Try

            ' Len of a missing session value is 0, so an absent UserCode counts as expired. The
            ' reply is plain text, not a fragment, so callers must check for it.
            If Len(Session("UserCode")) <= 0 Then
                Me.Response.Write("Session Expired.")
                ' Exit Sub returns before any database work, so an expired session causes no
                ' hospital lookup and runs no handler.
                Exit Sub
            End If

            Dim objHospDto As New HospitalDto
            Dim objHoscBll As New HospitalBLL
            ' The criteria object is passed to Retrieve without any of its fields being set here.
            Dim HospCriteria As New Criteria
            ' Only the first hospital row is used. An empty result makes the index throw; the
            ' outer Catch logs it, and nothing is written back.
            objHospDto = objHoscBll.Retrieve(HospCriteria)(0)
            ' This is set before dispatch so every handler sees the hospital's decimal setting.
            Me.decimalCount = objHospDto.HospitalDecimal

            ' HttpRequest's default indexer searches the query string, form, cookies and server
            ' variables in turn, so ReqType and every handler parameter may arrive by GET or POST.
            ' A missing ReqType is Nothing, which matches no case below.
            Dim Request_Value As String = Request("ReqType")

            ' An unmatched ReqType falls through with no output, so the client gets an empty body.
            Select Case Request_Value
                ' Handlers receive the raw request strings. A parameter the client leaves out
                ' reaches its handler as Nothing, unless the call wraps it in If(IsNothing(...))
                ' to supply a default, as OP_Search and the FB_ cases do.
                Case "GetOPList"
                    OP_GetOp_App_List(Request("docode"), Request("Screen"), Request("Date"), Request("TDate"), Request("Ptno"), Request("Ptname"))
                ' Case labels are matched as whole strings, so a client must send the exact prefix
                ' and separator, hyphen or underscore, used here.
                Case "DL-GetSession"
                    GetSession(Request("searchval"), Request("mhCode"), Request("docode"))
                Case "RG-GetDoctor"
                    GetDoctor(Request("mhCode"), Request("searchval"), Request("dpcode"), Request("From"))
                Case "RG-GetConRoom"
                    ' Request keys are looked up without regard to case, so MhCode here and mhCode
                    ' elsewhere read the same parameter.
                    GetConsultingRoom(Request("dodate"), Request("MhCode"), Request("opdccode"), Request("searchval"), Request("docode"))
                Case "OP_SetMHCode"
                    OP_SetMHCodeSession(Request("MH_Code"), Request("CounterCode"), Request("countername"))
                Case "OP_SetBLCounter"
                    OP_SetBLBindCounter(Request("MHCODE"))
                Case "CH_SetBLCounter"
                    CH_SetBLBindCounter(Request("MHCODE"))
                Case "OP_SetBLOPD"
                    OP_SetBLOPD(Request("countercode"))
                Case "RG-GetComplementType"
                    ' RG_GetComplementType fills strOut, but this branch does nothing further with
                    ' it.
                    Dim strOut As String = ""
                    RG_GetComplementType(Request("usCode"), strOut)
                Case "OP_GetBillDetails"
                    OP_GetBillDetails(Request("ptno"), Request("vscslno"))
                Case "OP_ChartOutlet"
                    OP_ChartOutlet(Request("MhCode"), Request("searchval"))
                Case "OP_DoctorList"
                    OP_DoctorList(Request("MhCode"), Request("searchval"))
                Case "OP_Doctor"
                    OP_Doctor(Request("searchval"), Request("type"))
                Case "OP_DirectDoctor"
                    OP_DirectDoctor(Request("searchval"), Request("type"))
                Case "OP_Customer"
                    OP_Customer(Request("searchval"))
                Case "OP_crDoctor"
                    OP_crDoctor(Request("searchval"))
                Case "OP_crCustomer"
                    OP_crCustomer(Request("searchval"))
                Case "OP_RPDoctor"
                    OP_RPDoctor(Request("type"), Request("MhCode"), Request("searchval"))
                Case "OP_RPCustomer"
                    OP_RPCustomer(Request("MhCode"), Request("searchval"))
                Case "OP_RPSalutation"
                    OP_RPSalutation(Request("searchval"))
                Case "OP_RPPattype"
                    OP_RPPattype(Request("searchval"))
                Case "OP_RPDiscAuthority"
                    OP_RPDiscountAuthority(Request("searchval"))
                Case "OP_RPDiscCategory"
                    OP_RPDiscountCategory(Request("searchval"))
                Case "OP_RPProcedure"
                    ' This handler takes seven request values. The From key is also read by
                    ' RG-GetDoctor and TV_ConsultDepartment.
                    OP_RPProcedure(Request("insslno"), Request("sccode"), Request("MhCode"), Request("ouCode"), Request("searchval"), Request("BillMode"), Request("From"))
                Case "OP_Search"
                    ' A missing mode is passed as an empty string rather than Nothing.
                    OP_Search(Request("Date"), Request("TDate"), Request("billno"), Request("Ptno"), Request("Ptname"), Request("Type"), Request("Net"), Request("Customer"), Request("BillSerial"), If(IsNothing(Request("mode")) = True, "", Request("mode")), Request("ddlClinic"))
                Case "OP_ConsoleBillDetail"
                    OP_ConsoleBillDetail(Request("opcslno"))
                Case "OP_RefundSearch"
                    OP_RefundSearch(Request("RfDate"), Request("rfno"), Request("ptno"))
                Case "GetPolicyName"
                    PolicyNameList(Request("sWord"))
                Case "OP_VisitList"
                    OP_VisitList(Request("MHCODE"), Request("OPDCODE"), Request("VSCSTATUS"), Request("DATE"))
                Case "OP_NationalityList"
                    OP_NationalityList(Request("sWord"))
                Case "EMR_GetinOrganisation"
                    EMR_inOrganisationList(Request("sWord"))
                Case "OP_GetInsurance"
                    OP_InsuranceList(Request("tpacode"), Request("sWord"), Request("mhcode"))
                Case "GetScheme"
                    SchemeList(Request("sWord"))
                Case "GetInsurance"
                    ' GetInsurance and OP_GetInsurance both read sWord and mhcode; only the OP_
                    ' form also passes tpacode.
                    InsuranceList(Request("sWord"), Request("mhcode"))
                Case "OP_Packagebooking"
                    Packagebooking(Request("date"))
                Case "OP-GetDepartment"
                    GetDepartment(Request("mhCode"), Request("searchval"))
                Case "EMR_GetTPANametop"
                    EMR_TPANameListtop(Request("sWord"))
                ' The top variants here take the same request values as OP_InsuranceList,
                ' InsuranceList and PolicyNameList above.
                Case "OP_GetInsurancetop"
                    OP_InsuranceListtop(Request("tpacode"), Request("sWord"), Request("mhcode"))
                Case "GetInsurancetop"
                    InsuranceListtop(Request("sWord"), Request("mhcode"))
                Case "GetPolicyNametop"
                    PolicyNameListtop(Request("sWord"))
                Case "OP_refhospital"
                    OP_Refhospital(Request("sWord"))
                Case "OP_refdoctor"
                    ' DefaultDoctor is passed on as sent; no default is supplied when it is
                    ' absent.
                    OP_Refdoctor(Request("rhcode"), Request("sWord"), Request("DefaultDoctor"))
                Case "OP_callDoctor"
                    OP_callDoctor(Request("MhCode"), Request("searchval"), Request("id"))
                Case "OP_BillingList"
                    OP_BillingList(Request("MhCode"), Request("Fdate"), Request("Tdate"))
                Case "OP_BillingRefundList"
                    OP_BillingRefundList(Request("MhCode"), Request("Fdate"), Request("Tdate"))
                Case "OP_GetTPAName"
                    OP_GetTPAName(Request("sWord"))
                Case "GetTaluk"
                    GetTaluk(Request("sWord"))
                Case "GetPrTaluk"
                    GetPrTaluk(Request("sWord"))
                Case "OP_GetPrDistrict"
                    OP_GetPrDistrict(Request("sWord"))
                Case "OP_GetPrCity"
                    OP_GetPrCity(Request("sWord"))
                Case "OP_GetPrState"
                    OP_GetPrState(Request("sWord"))

                Case "GetPatient-Appoint-Notes"
                    GetPatientAppointNotes(Request("PtNo"))
                Case "OP_GetUser"
                    OP_GetUser(Request("sWord"), Request("MhCode"))
                Case "EMR_LoadPatientInfo"
                    EMR_LoadPatientInfo(Request("sPatientNo"))
                Case "EMR_GetDateTime"
                    ' EMR_GetDateTime is the one handler called without any request value.
                    EMR_GetDateTime()
                Case "EMR_EmployeeList"
                    EMR_EmployeeList(Request("sWord"))
                Case "GetMlctype"
                    GetMlctype(Request("sWord"))
                Case "GetRelations"
                    ' Several lookups also pass Ctrl, a client value handed on unchanged with the
                    ' search word.
                    GetRelations(Request("sWord"), Request("SaCode"), Request("Ctrl"))
                Case "Reg_GetRegionDetails"
                    Reg_GetRegionDetails(Request("sWord"), Request("Ctrl"))
                Case "GetTVRegionDetails"
                    GetTVRegionDetails(Request("sWord"), Request("Ctrl"))
                Case "GetTVDistrict"
                    GetTVDistrict(Request("sWord"), Request("Ctrl"))
                Case "GetDistrict"
                    GetDistrict(Request("sWord"))
                Case "GetOccupation"
                    GetOccupation(Request("sWord"), Request("Ctrl"))
                Case "GetBloodGroup"
                    GetBloodGroup(Request("sWord"), Request("Ctrl"))
                Case "GetAgent"
                    GetAgent(Request("sWord"))
                Case "OP_SearchEmployee"
                    SearchEmployee(Request("Empcode"), Request("Empname"), Request("Type"))
                Case "GetTaxes"
                    GetTaxes(Request("sWord"), Request("Ctrl"))
                Case "GetTransHistoryOfAdvance"
                    ' Cancelled is forwarded as the raw string the client posts; it is not
                    ' converted to a Boolean here.
                    GetTransHistoryOfAdvance(Request("Arslno"), Request("MhCode"), Request("Cancelled"))

                Case "TV_ConsultDepartment"
                    GetConsultDepartment(Request("mhCode"), Request("searchval"), Request("From"))
                Case "FB_GetPatientsForFbGeneration"
                    FB_GetPatientsForFbGeneration(Request("FromDate"), Request("Type"))
                Case "FB_GetPatientsList"
                    FB_GetPatientsList(Request("FromDate"), Request("Type"), Request("OPD"), Request("Dept"))
                Case "FB_GetFeedBacks"
                    ' With only FromDate sent, this call becomes FB_GetFeedBacks(FromDate, "",
                    ' "I", "All", "", ""). FromDate itself has no default and arrives as Nothing
                    ' if absent.
                    FB_GetFeedBacks(Request("FromDate"), If(IsNothing(Request("ToDate")) = True, "", Request("ToDate")), If(IsNothing(Request("Type")) = True, "I", Request("Type")), If(IsNothing(Request("Status")) = True, "All", Request("Status")), If(IsNothing(Request("chkPending")) = True, "", Request("chkPending")), If(IsNothing(Request("chkCompleted")) = True, "", Request("chkCompleted")))
                Case "FB_GetPendingFeedBacksForCancel"
                    ' The same defaulting applies here: Type falls back to "I", and ToDate,
                    ' PatientId, Flag and Mode fall back to empty strings.
                    FB_GetPendingFeedBacksForCancel(Request("FromDate"), If(IsNothing(Request("ToDate")) = True, "", Request("ToDate")), If(IsNothing(Request("Type")) = True, "I", Request("Type")), If(IsNothing(Request("PatientId")) = True, "", Request("PatientId")), If(IsNothing(Request("Flag")) = True, "", Request("Flag")), If(IsNothing(Request("Mode")) = True, "", Request("Mode")))
                Case "FB_GetActionPendingList"
                    ' Type again defaults to "I"; ToDate, Group and chkActionPending default to
                    ' empty strings.
                    FB_GetActionPendingList(Request("FromDate"), If(IsNothing(Request("ToDate")) = True, "", Request("ToDate")), If(IsNothing(Request("Type")) = True, "I", Request("Type")), If(IsNothing(Request("Group")) = True, "", Request("Group")), If(IsNothing(Request("chkActionPending")) = True, "", Request("chkActionPending")))
                Case "FB_GetOptionList"
                    FB_GetOptionList(Request("sWord"))

            End Select

        Catch ex As Exception
            ' On any failure only a log entry is made; no response text is written for the
            ' request.
            Dim objGenFunc As New GenFunction

            ' GetCurrentMethod().Name reports Page_Load, and RawUrl includes the query string, so
            ' a log entry shows which ReqType failed when the request was sent by GET.
            objGenFunc.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & _
                              ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub
    ''' <summary>
    ''' Builds the package booking table for one date and a summary of new, registered and total
    ''' bookings.
    ''' </summary>
    Private Sub Packagebooking(ByVal pdate As String)
        Dim objGenFunc As New GenFunction
        Dim objpCtl As New PackagebookingBLL
        Dim dtpacdata As DataTable
        Dim strSB As New Text.StringBuilder
        ' daDate starts at the default Date value and is the variable ConvertToDate is given to
        ' fill from the posted text.
        Dim daDate As Date
        ' The posted date is expected as dd/MM/yyyy.
        objGenFunc.ConvertToDate(pdate, daDate, "dd/MM/yyyy")
        ' This call and the date conversion sit outside the local Try. A missing hoCode session
        ' value fails here and is handled by the Page_Load Catch instead.
        dtpacdata = objpCtl.get_packbookdata(Session("hoCode").ToString, daDate)
        Try
            ' The table block and the summary block sit side by side in one string, so the client
            ' receives both in a single response body.
            strSB.AppendLine(" <div id='DivDashBoardApp' class='LGShadow'>")

            strSB.AppendLine("    <h1>Package Booking List</h1>")
            strSB.AppendLine("        <div id='DivPackageList'>")
            ' The table carries the id tblPackagebooking and the CommonTable class, which give the
            ' client a fixed handle on the rendered list.
            strSB.AppendLine("<table width='100%' border='0' cellspacing='0' cellpadding='15px' class='CommonTable' id='tblPackagebooking'>  ")
            strSB.AppendLine("    <thead>")
            strSB.AppendLine("      <tr> ")
            ' The header has nine columns, the last one unlabelled for the register button, and
            ' every body row writes nine cells to match.
            strSB.AppendLine("        <th align='center' style='padding-left:5px'>Sl#</th>  ")
            strSB.AppendLine("        <th style='padding-left:5px'>Patient ID</th>  ")
            strSB.AppendLine("        <th style='padding-left:5px'>Patient Name</th>  ")
            strSB.AppendLine("        <th style='padding-left:5px'>Portal User</th>     ")
            strSB.AppendLine("        <th style='padding-left:5px'>Portal Package</th>     ")
            strSB.AppendLine("        <th style='padding-left:5px'>Package Name</th>        ")
            strSB.AppendLine("        <th style='text-align:right; padding-right:5px'>Amount</th> ")
            strSB.AppendLine("    <th style='padding-left:5px'>Booking Date</th>")
            strSB.AppendLine("        <th>&nbsp;</th>    ")
            strSB.AppendLine("      </tr>                ")
            strSB.AppendLine("     </thead>              ")
            strSB.AppendLine("     <tbody>")
            ' intsno numbers the rows, and intNewapt and intOldapt count them by patient type for
            ' the summary.
            Dim intsno As Integer = 0
            Dim intNewapt As Integer = 0
            Dim intOldapt As Integer = 0
            ' Rows are numbered from 1 in the order the data arrives.
            For Each dw As DataRow In dtpacdata.Rows
                intsno = intsno + 1
                ' Convert.ToDateTime fails on a null booking date. The local Catch then logs the
                ' error, and because the builder has not been written yet, the caller gets no
                ' table at all.
                strSB.AppendLine("<tr style='cursor:default'>")
                strSB.AppendLine("<td  style='padding-left:5px'>" & intsno & "</td>")
                ' Convert.ToString turns a DBNull column into an empty string, and HtmlEncode
                ' escapes characters such as < and & so that stored text cannot break the markup.
                strSB.AppendLine("<td style='padding-left:5px; font-weight:bold'>" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dw("ptno"))) & "</td>")
                strSB.AppendLine("<td style='padding-left:5px; font-weight:bold'>" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dw("PTNAME"))) & "</td>")
                strSB.AppendLine("<td style='padding-left:5px'>" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dw("P_USER"))) & "</td>")
                strSB.AppendLine("<td style='padding-left:5px'>" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dw("PORTALPACKAGE"))) & "</td>")
                strSB.AppendLine("<td style='padding-left:5px'>" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dw("PKC_DESC"))) & "</td>")
                ' The amount is appended in its default string form, with no rounding or fixed
                ' decimal count applied in this method.
                strSB.AppendLine("<td style='text-align:right; padding-right:5px'>" & dw("PKN_AMOUNT") & "</td>")
                ' The invariant culture keeps the slashes in the date no matter what the server's
                ' culture settings are.
                strSB.AppendLine("<td style='padding-left:5px'>" & Convert.ToDateTime(dw("PBD_BOOKINGDATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "</td>")
                ' Only "Y" counts as a new patient; any other value is counted as registered.
                If dw("PTC_NEWPATIENT") = "Y" Then
                    ' The data attributes carry the booking details the register click needs. Only
                    ' new-patient rows get this button.
                    strSB.AppendLine("<td><img src='../img/Arrived.png' id='btnPackageArrived' data-pdate='" & dw("PBD_BOOKINGDATE") & "' data-pkcode='" & dw("PK_CODE") & "' data-punslno='" & dw("PUN_SLNO") & "' data-memslno='" & dw("PPN_MEMBERSLNO") & "'   class='NewButton' style='display:inline;margin-top: 1px;' title='Click to Register' /></td>")
                    ' intNewapt feeds the first summary count and intOldapt the second.
                    intNewapt = intNewapt + 1
                Else
                    strSB.AppendLine("<td>&nbsp;</td>")
                    intOldapt = intOldapt + 1
                End If

                strSB.AppendLine("</tr>")
            Next
            strSB.AppendLine("        </tbody></table>")
            strSB.AppendLine("    </div>")
            strSB.AppendLine(" </div>")
            ' Every row adds to exactly one counter, so the total equals the row count. For
            ' example, 3 new and 5 registered give 8.
            Dim int_total As Integer = intNewapt + intOldapt

            ' The summary panel is built after the loop, once both counters hold their final
            ' values.
            strSB.AppendLine("         <div id='DivRightSummary' class='LGShadow'>                  ")
            strSB.AppendLine(" " & vbTab & "<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
            strSB.AppendLine("      <!-- Summary Values and Notes -->                               ")
            strSB.AppendLine("     <div class='SummaryMain'>                                        ")
            ' Each summary figure is an integer written straight into its own SummaryCount div.
            ' With no bookings for the date, all three show 0 and the table body is empty.
            strSB.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & intNewapt & "</div>")
            strSB.AppendLine("         <div class='SummaryNote'>Booking by New Patients </div>          ")
            strSB.AppendLine("     </div>")
            strSB.AppendLine("     <div class='SummaryMain'>                                        ")
            strSB.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & intOldapt & "</div>")
            strSB.AppendLine("         <div class='SummaryNote'>Booking by Registered Patients </div>        ")
            strSB.AppendLine("     </div>")
            strSB.AppendLine("     <div class='SummaryMain'>                                        ")
            ' The total is shown in bold through the DocName class, which sets it apart from the
            ' two partial counts.
            strSB.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & int_total & "</div>")
            strSB.AppendLine("         <div class='SummaryNote'><b class='DocName'>Total Bookings </b></div>  ")
            strSB.AppendLine("     </div>")
            strSB.AppendLine(" </div> ")


            ' The fragment is written only once it is fully built, so a failure midway leaves
            ' nothing half-rendered from this method.
            Me.Response.Write(strSB.ToString)
        Catch ex As Exception
            ' This handler logs under its own method name, Packagebooking, so its entries are told
            ' apart from those of Page_Load.
            objGenFunc.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & _
                  ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes a clickable list of users matching sword for the given hospital code. If there are no
    ''' rows, a single "No Data Found" item is written instead.
    ''' </summary>
    Private Sub OP_GetUser(ByVal sword As String, ByVal MhCode As String)

        Dim objVisitBll As New VisitBLL
        Dim dtgetUser As New DataTable
        Dim strSB As New Text.StringBuilder

        Try
            ' The third argument to GetUser is always an empty string in this call; sword and
            ' MhCode are passed as the client sent them.
            dtgetUser = objVisitBll.GetUser(sword, MhCode, "")
            ' Rows.Count decides between the match list and the single message item; only one of
            ' the two branches writes.
            If dtgetUser.Rows.Count > 0 Then
                strSB.AppendLine("<Ul>")
                ' Each item's click calls InsertUName with the proper-cased name and the user
                ' code, each passed through JsArg. The visible text is that name run through
                ' HighlightMatch with sword.
                For Each dw As DataRow In dtgetUser.Rows
                    ' StrConv proper-cases the name, so "JOHN SMITH" shows as "John Smith".
                    strSB.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertUName('" & JsArg(StrConv(dw("USC_NAME"), vbProperCase, 0)) & "','" & JsArg(dw("US_CODE")) & "');"">" & HighlightMatch(StrConv(dw("USC_NAME"), vbProperCase, 0), sword) & "</a></li>")
                Next
                strSB.AppendLine("</Ul>")
            Else
                ' An empty result still returns a list, so the client gets a one-item list with
                ' the message instead of an empty body.
                strSB.AppendLine("<Ul>")
                strSB.AppendLine("<li><a><span  id='spnError' style='color:red'>No Data Found </span></a></li>")
                strSB.AppendLine("</Ul>")
            End If
            ' The list is written once, after the loop, so a failure on any row leaves the
            ' response empty.
            Response.Write(strSB.ToString)
        Catch ex As Exception
            ' The error is logged under OP_GetUser's name together with the request's raw URL.
            Dim objGenFunc As New GenFunction
            objGenFunc.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub


End Class
