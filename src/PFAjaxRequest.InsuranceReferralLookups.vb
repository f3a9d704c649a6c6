Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports System.Data
Imports System.IO
Imports System.Text
Imports System.Net.Mail
Imports System.Web.HttpContext
Imports System.Text.RegularExpressions
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain.Emr
Imports Cylaza.Sysatro.CAS.Domain.Emr.Common
Imports CylazaFx40.Sysatro.CAS.Core.CommonFunctions
Imports CylazaFx40.Sysatro.CAS.Domain
Imports CylazaFx40.Sysatro.CAS.Domain.OT.ot_Common
Imports System.Dynamic
Partial Class PFAjaxRequest
    Inherits System.Web.UI.Page

#Region "Registration"
    ''' <summary>
    ''' Builds a clickable insurance list filtered by TPA code, search word and mhcode and writes it
    ''' straight to the response, so nothing is returned to the caller. An omitted mhcode is passed
    ''' on as an empty string.
    ''' </summary>
    Private Sub OP_InsuranceList(ByVal tpacode As String, ByVal sWord As String, Optional ByVal mhcode As String = "")

        Dim oGenFunc As New GenFunction
        Dim objRegister As New RegistrationBLL
        Dim objds As New DataTable
        Dim stinsHTML As New StringBuilder
        ' The HTML is written only once the whole list is built. An exception in the query or the
        ' loop therefore sends nothing to the client; it is only logged and not rethrown.
        Try
            objds = objRegister.GetTPAbasedInsurance(tpacode, sWord, mhcode)
            ' The wrapper tag is added only when rows exist, so an empty result writes an empty
            ' string rather than an empty list. The same count check is repeated after the loop to
            ' close the tag.
            If objds.Rows.Count > 0 Then
                stinsHTML.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In objds.Rows
                ' The onclick attribute is delimited by Chr(34) double quotes, and each of the
                ' seven values is passed through JsArg and wrapped in single quotes. A row with
                ' in_CODE "I01" starts as onclick="javascript:InsertInsurance('I01',...);". The
                ' arguments are positional, so reordering them changes what the client function
                ' receives. The link text is HighlightMatch applied to inC_DESC and the search
                ' word.
                stinsHTML.AppendLine("<li><a href='javascript:void(0)' onclick=" + Chr(34) & "javascript:InsertInsurance(" & "'" & JsArg(dr("in_CODE")) & "'" & "," & "'" & JsArg(dr("inC_DESC")) & "'" & "," & "'" & JsArg(dr("ONLVALIDTN")) & "'" & "," & "'" & JsArg(dr("INC_COPAYDED_SPLIT")) & "'" & "," & "'" & JsArg(dr("INC_MEMIDFORMAT")) & "'" & "," & "'" & JsArg(dr("CUC_NAME")) & "'" & "," & "'" & JsArg(dr("CU_CODE")) & "'" & ");" + Chr(34) & ">" & HighlightMatch(dr("inC_DESC").ToString(), sWord) & "</a></li>")
            Next
            If objds.Rows.Count > 0 Then
                stinsHTML.AppendLine("</Ul>")
            End If
            Response.Write(stinsHTML.ToString())
        Catch ex As Exception
            ' Logs the method name, the message and the raw URL; the client receives no error
            ' text.
            oGenFunc.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Lists TPAs matching sWord from GetTPA, rendering each row as a link that calls
    ''' InsertTPANametop with TPACode, TPAName, SCHEME and TPASchemeCode.
    ''' </summary>
    Private Sub EMR_TPANameListtop(ByVal sWord As String)
        Dim oGenFunc As New GenFunction
        Dim objSettingBLL As New SettingsBLL
        Dim objds As New DataTable
        Dim stTpaHTML As New StringBuilder
        Try
            objds = objSettingBLL.GetTPA(sWord)

            If objds.Rows.Count > 0 Then
                stTpaHTML.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In objds.Rows
                ' Only TPAName is shown and highlighted; SCHEME and TPASchemeCode travel only as
                ' click arguments.
                stTpaHTML.AppendLine("<li><a href='javascript:void(0)' onclick=" & Chr(34) & "javascript:InsertTPANametop(" & "'" & JsArg(dr("TPACode")) & "'" & "," & "'" & JsArg(dr("TPAName")) & "'" & "," & "'" & JsArg(dr("SCHEME")) & "'" & "," & "'" & JsArg(dr("TPASchemeCode")) & "'" & ");" & Chr(34) & ">" & HighlightMatch(dr("TPAName").ToString(), sWord) & "</a></li>")
            Next
            If objds.Rows.Count > 0 Then
                stTpaHTML.AppendLine("</Ul>")
            End If
            Response.Write(stTpaHTML.ToString())
        Catch ex As Exception
            oGenFunc.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Runs the same query as OP_InsuranceList but targets InsertInsurancetop with five arguments.
    ''' CUC_NAME and CU_CODE are not passed.
    ''' </summary>
    Private Sub OP_InsuranceListtop(ByVal tpacode As String, ByVal sWord As String, Optional ByVal mhcode As String = "")

        Dim oGenFunc As New GenFunction
        Dim objRegister As New RegistrationBLL
        Dim objds As New DataTable
        Dim stinsHTML As New StringBuilder
        Try
            objds = objRegister.GetTPAbasedInsurance(tpacode, sWord, mhcode)
            If objds.Rows.Count > 0 Then
                stinsHTML.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In objds.Rows
                stinsHTML.AppendLine("<li><a href='javascript:void(0)' onclick=" + Chr(34) & "javascript:InsertInsurancetop(" & "'" & JsArg(dr("in_CODE")) & "'" & "," & "'" & JsArg(dr("inC_DESC")) & "'" & "," & "'" & JsArg(dr("ONLVALIDTN")) & "'" & "," & "'" & JsArg(dr("INC_COPAYDED_SPLIT")) & "'" & "," & "'" & JsArg(dr("INC_MEMIDFORMAT")) & "'" & ");" + Chr(34) & ">" & HighlightMatch(dr("inC_DESC").ToString(), sWord) & "</a></li>")
            Next
            If objds.Rows.Count > 0 Then
                stinsHTML.AppendLine("</Ul>")
            End If
            Response.Write(stinsHTML.ToString())
        Catch ex As Exception
            oGenFunc.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub


    ''' <summary>
    ''' Unlike OP_InsuranceListtop, this calls GetInsurance with no TPA code, so rows are filtered
    ''' only by search word and mhcode. It still feeds the same InsertInsurancetop handler with the
    ''' same five columns.
    ''' </summary>
    Private Sub InsuranceListtop(ByVal sWord As String, Optional ByVal mhcode As String = "")
        Dim oGenFunc As New GenFunction
        Dim objRegister As New RegistrationBLL
        Dim objds As New DataTable
        Dim stinsHTML As New StringBuilder
        Try
            objds = objRegister.GetInsurance(sWord, mhcode)
            If objds.Rows.Count > 0 Then
                stinsHTML.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In objds.Rows
                stinsHTML.AppendLine("<li><a href='javascript:void(0)' onclick=" + Chr(34) & "javascript:InsertInsurancetop(" & "'" & JsArg(dr("in_CODE")) & "'" & "," & "'" & JsArg(dr("inC_DESC")) & "'" & "," & "'" & JsArg(dr("ONLVALIDTN")) & "'" & "," & "'" & JsArg(dr("INC_COPAYDED_SPLIT")) & "'" & "," & "'" & JsArg(dr("INC_MEMIDFORMAT")) & "'" & ");" + Chr(34) & ">" & HighlightMatch(dr("inC_DESC").ToString(), sWord) & "</a></li>")
            Next
            If objds.Rows.Count > 0 Then
                stinsHTML.AppendLine("</Ul>")
            End If
            Response.Write(stinsHTML.ToString())
        Catch ex As Exception
            oGenFunc.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    Private Sub PolicyNameListtop(ByVal sWord As String)

        Dim oGenFunc As New GenFunction
        Dim objRegister As New RegistrationBLL
        Dim objds As New DataTable
        Dim sthtml As New StringBuilder

        Try
            ' INSCODE, TPACODE and TPA come from the request itself rather than from parameters. A
            ' missing INSCODE reaches GetPolicy as Nothing.
            Dim inscode As String = Request("INSCODE")
            ' VB's = treats Nothing as an empty string, so a missing or an empty TPACODE both
            ' become "".
            Dim TPAcode As String = IIf(Request("TPACODE") = Nothing, "", Request("TPACODE"))
            ' The TPA flag defaults to "N" when it is absent or empty, and the fourth argument is
            ' always empty. For example, INSCODE=I01 with no TPA or TPACODE gives GetPolicy("I01",
            ' "", sWord, "", "N").
            objds = objRegister.GetPolicy(inscode, TPAcode, sWord, "", IIf(Request("TPA") = Nothing, "N", Request("TPA")))
            If objds.Rows.Count > 0 Then
                sthtml.AppendLine("<Ul>")
            End If

            For Each dr As DataRow In objds.Rows
                ' PO_COPAYFORALL rides along as the third click argument; only POC_NAME is
                ' displayed.
                sthtml.AppendLine("<li><a href='javascript:void(0)' onclick=" & Chr(34) & "javascript:InsertPolicyNametop(" & "'" & JsArg(dr("PO_CODE")) & "'" & "," & "'" & JsArg(dr("POC_NAME")) & "'" & "," & "'" & JsArg(dr("PO_COPAYFORALL")) & "'" & ");" & Chr(34) & ">" & HighlightMatch(dr("POC_NAME").ToString(), sWord) & "</a></li>")
            Next
            If objds.Rows.Count > 0 Then
                sthtml.AppendLine("</Ul>")
            End If
            Response.Write(sthtml.ToString())
        Catch ex As Exception
            oGenFunc.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the insurance lists, an empty result still writes a one-item list with a red No Data
    ''' Found message.
    ''' </summary>
    Private Sub OP_Refhospital(ByVal sWord As String)
        Dim oGenFunc As New GenFunction
        Dim objds As DataTable
        Dim sthtml As StringBuilder
        Try
            Dim objregister As New RegistrationBLL
            sthtml = New StringBuilder
            objds = objregister.Getrefhospital(sWord)
            ' AndAlso skips the Rows access when the table is Nothing, so a Nothing result and an
            ' empty result both fall to the message branch.
            If Not objds Is Nothing AndAlso objds.Rows.Count > 0 Then
                sthtml.AppendLine("<Ul>")
                For Each dr As DataRow In objds.Rows
                    ' The description comes first and the code second here, the reverse of the
                    ' code-first order used by the insurance and TPA links.
                    sthtml.AppendLine("<li><a href='javascript:void(0)' onclick=" + Chr(34) & "javascript:Insertrefhospital(" & "'" & JsArg(dr("RHC_DESC")) & "'" & "," & "'" & JsArg(dr("RH_CODE")) & "'" & ");" + Chr(34) & ">" & HighlightMatch(dr("RHC_DESC").ToString(), sWord) & "</a></li>")
                Next
                sthtml.AppendLine("</Ul>")
            Else
                sthtml.AppendLine("<Ul>")
                sthtml.AppendLine("<li><a><span id='spnError' style='color:red'>No Data Found</span></a></li>")
                sthtml.AppendLine("</Ul>")
            End If
            Response.Write(sthtml.ToString())
        Catch ex As Exception
            oGenFunc.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    Private Sub OP_Refdoctor(ByVal rhcode As String, ByVal sWord As String, ByVal DefaultDoctor As String)
        Dim oGenFunc As New GenFunction
        Dim objds As DataTable
        Dim sthtml As StringBuilder
        Try
            Dim objregister As New RegistrationBLL
            sthtml = New StringBuilder

            ' rhcode, sWord and DefaultDoctor go to GetrefDoctor unchanged.
            objds = objregister.GetrefDoctor(rhcode, sWord, DefaultDoctor)
            If Not objds Is Nothing AndAlso objds.Rows.Count > 0 Then
                sthtml.AppendLine("<Ul>")
                For Each dr As DataRow In objds.Rows
                    sthtml.AppendLine("<li><a href='javascript:void(0)' onclick=" + Chr(34) & "javascript:Insertrefdoctor(" & "'" & JsArg(dr("DOC_NAME")) & "'" & "," & "'" & JsArg(dr("DO_CODE")) & "'" & ");" + Chr(34) & ">" & HighlightMatch(dr("DOC_NAME").ToString(), sWord) & "</a></li>")
                Next
                sthtml.AppendLine("</Ul>")
            Else
                ' A missing ManualRefDr compares as empty, which is not "Y", so the message is
                ' shown. Only an explicit "Y" suppresses it, and the response is then an empty
                ' string.
                If Request("ManualRefDr") <> "Y" Then
                    sthtml.AppendLine("<Ul>")
                    sthtml.AppendLine("<li><a><span id='spnError' style='color:red'>No Data Found</span></a></li>")
                    sthtml.AppendLine("</Ul>")
                End If

            End If
            Response.Write(sthtml.ToString())
        Catch ex As Exception
            oGenFunc.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other lookups in this region, this one is Public. The caller's id is echoed into
    ''' every click handler as the third argument, so each pick carries it back.
    ''' </summary>
    Public Sub OP_callDoctor(ByVal mhcode As String, ByVal seachval As String, ByVal id As String)
        Dim oBillBll As New OPBillBLL()
        Dim objds As New DataTable()
        Dim sthtml As New StringBuilder
        Try
            ' Single quotes in both inputs are doubled and the search text is upper-cased before
            ' being placed in a contains-style like pattern. For example, mhcode "A'1" and
            ' seachval "o'ne" give "... DOCTOR_MULTI.MH_CODE= 'A''1') and DOCTOR.DOC_NAME like
            ' '%O''NE%'". The string opens with an and-clause rather than a full condition.
            Dim strFilter As String = "" & " " & " and  (" & "  DOCTOR_MULTI.MH_CODE= '" & Replace(mhcode, "'", "''") & "')" & "   and DOCTOR.DOC_NAME like '%" + seachval.ToUpper.Replace("'", "''") & "%'"
            objds = oBillBll.GetRPDoctor(strFilter)
            If objds.Rows.Count > 0 Then
                sthtml.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In objds.Rows
                ' HighlightMatch receives the original seachval, not the upper-cased form used in
                ' the filter.
                sthtml.AppendLine("<li><a href='javascript:void(0)' onclick=" + Chr(34) & "javascript:InsertTextDoctor(" & "'" + JsArg(dr("DOC_NAME")) & "'" & "," & "'" & JsArg(dr("DO_CODE")) & "'" & "," & "'" & JsArg(id) & "'" & ");" + Chr(34) & ">" & HighlightMatch(dr("DOC_NAME").ToString(), seachval) & "</a></li>")
            Next
            If objds.Rows.Count > 0 Then
                sthtml.AppendLine("</Ul>")
            End If

            Response.Write(sthtml.ToString)
        Catch ex As Exception
            ' Here GenFunction is created only on failure, whereas the other methods create it up
            ' front.
            Dim ogenFunc As New GenFunction

            ogenFunc.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub


#End Region

End Class
