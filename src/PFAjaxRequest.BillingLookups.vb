' Answers type-ahead lookups for the billing screens by writing an HTML list straight into the
' response for the client to show under a search box. Each lookup escapes its inputs into a SQL
' condition fragment, passes it to a business-layer class, and writes one anchor per returned row.
' Each anchor's onclick calls a client-side Insert function with the row's text and code. JsArg
' encodes each of those values, and HighlightMatch builds the visible, HTML-encoded label.
' Exceptions are logged rather than rethrown, and Response.Write is the last step inside each Try,
' so a lookup that fails sends nothing.
Imports System
Imports System.IO
Imports System.Reflection
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlTypes
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports System.Text
Imports System.Web
Imports System.Web.Security
Imports System.Web.Mail
Imports System.Math
Imports System.IO.File
Imports System.IO.FileStream
Imports System.Guid
Imports System.Text.RegularExpressions
Imports System.Web.Services
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO.MemoryStream
Imports System.Web.HttpServerUtility
Imports Mediware.Portal.DataLayer
Imports System.Net.Mail
Imports System.Xml.Serialization
Imports Cylaza.Mediware.CAS.Domain

Partial Class PFAjaxRequest
    Inherits System.Web.UI.Page


#Region "Op Billing functions"


    ''' <summary>
    '''  Binds the outlet  as div
    ''' </summary>
    Public Sub OP_ChartOutlet(ByVal hocode As String, ByVal seachval As String)
        Dim oChartIssueBll As New MRDChartIssueBLL
        Dim dtOPBIll As New DataTable()
        Dim sbuser As New StringBuilder
        Try

            ' Doubling single quotes keeps each value inside its SQL literal, so an outlet code
            ' such as O'B becomes 'O''B'. The search value is upper-cased before the LIKE, so a
            ' search of abc becomes like '%ABC%'. A Nothing search value throws here and ends up
            ' in the log.
            Dim condtion As String = " OUTLET.OUC_MHCODE ='" & Strings.Replace(hocode, "'", "''") & "' and  OUTLET.OUC_DESC like '%" & seachval.ToUpper().Replace("'", "''") & "%'"
            dtOPBIll = oChartIssueBll.GetOutlet(condtion, False)
            ' The list tags are written only when rows came back, so an empty result sends an
            ' empty response and no "No Data Found" item.
            If dtOPBIll.Rows.Count > 0 Then
                sbuser.AppendLine("<Ul>")
            End If
            Dim drOPBill As DataRow

            For Each drOPBill In dtOPBIll.Rows
                ' Description and code go through JsArg because they sit inside a JavaScript
                ' string that is itself inside an HTML attribute. The visible label is encoded
                ' separately by HighlightMatch.
                sbuser.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertChartOutlet('" & JsArg(drOPBill.Item("OUC_DESC")) & "','" & JsArg(drOPBill.Item("OU_CODE")) & "');"">" & HighlightMatch(drOPBill.Item("OUC_DESC").ToString, seachval) & "</a></li>")

            Next
            If dtOPBIll.Rows.Count > 0 Then
                sbuser.AppendLine("</Ul>")
            End If
            ' The whole list is built first and written in one call, so a failure part-way through
            ' the rows sends nothing.
            Response.Write(sbuser.ToString())
        Catch ex As System.Exception
            Dim genFun As New GenFunction
            ' The log entry records the method name, the message and the raw request URL, so a
            ' failed lookup can be traced to the query string that caused it.
            genFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    ''' <summary>
    '''  Bind the Doctor list on OP Cash Collection  as div
    ''' </summary>
    Public Sub OP_DoctorList(ByVal hocode As String, ByVal seachval As String)
        Dim oPPettyCashBll As New OPPettyCashBLL
        Dim dtOPBIll As New DataTable()
        Dim sbuser As New StringBuilder
        Try

            ' Unlike the OPBillBLL lookups below, this fragment does not begin with "and", so each
            ' fragment must match what the method receiving it expects.
            Dim condtion As String = " (DOCTOR_MULTI.MH_CODE='" & Strings.Replace(hocode, "'", "''") & "')   and doctor.DOC_NAME like '%" & seachval.ToUpper().Replace("'", "''") & "%'"
            dtOPBIll = oPPettyCashBll.GetDoctorList(condtion)
            If dtOPBIll.Rows.Count > 0 Then
                sbuser.AppendLine("<Ul>")
            End If
            Dim drOPBill As DataRow

            For Each drOPBill In dtOPBIll.Rows
                sbuser.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & JsArg(drOPBill.Item("DOC_NAME")) & "','" & JsArg(drOPBill.Item("DO_CODE")) & "');"">" & HighlightMatch(drOPBill.Item("DOC_NAME").ToString, seachval) & "</a></li>")

            Next
            If dtOPBIll.Rows.Count > 0 Then
                sbuser.AppendLine("</Ul>")
            End If
            Response.Write(sbuser.ToString())
        Catch ex As System.Exception
            Dim genFun As New GenFunction
            genFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' SearchVal goes to GetComplementType as it is, without an escaped condition built here, and
    ''' is used again only to highlight the labels.
    ''' </summary>
    Private Sub RG_GetComplementType(ByVal usCode As String, Optional ByRef SearchVal As String = "")
        Dim genFun As New GenFunction
        Try
            Dim oRegistrationBLL As New Cylaza.Mediware.CAS.Domain.RegistrationBLL
            Dim dtResult As DataTable = Nothing
            Dim sbuser As New StringBuilder
            Dim drComplementType As DataRow
            dtResult = oRegistrationBLL.GetComplementType(usCode, SearchVal)
            ' A Nothing table counts as no data, the same as zero rows.
            If Not (dtResult Is Nothing) AndAlso dtResult.Rows.Count > 0 Then

                sbuser.AppendLine("<Ul>")
                For Each drComplementType In dtResult.Rows
                    sbuser.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertComplmentType('" & JsArg(drComplementType.Item("CMT_DESC")) & "','" & JsArg(drComplementType.Item("CMT_CODE")) & "');"">" & HighlightMatch(drComplementType.Item("CMT_DESC").ToString, SearchVal) & "</a></li>")
                Next
                sbuser.AppendLine("</Ul>")
            Else
                ' Unlike the other lookups, an empty result still sends a list, holding one red
                ' "No Data Found" item that has no onclick.
                sbuser.AppendLine("<Ul>")
                sbuser.AppendLine("<li><a><span  id='spnError' style='color:red'>No Data Found</span></a></li>")
                sbuser.AppendLine("</Ul>")
            End If

            Response.Write(sbuser.ToString())


        Catch ex As Exception
            genFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    Public Sub OP_Doctor(ByVal seachval As String, Optional ByVal type As String = "")
        Dim oOPBIllBll As New OPBillBLL
        Dim dtOPBIll As New DataTable()
        Dim sbuser As New StringBuilder
        Try

            ' No hospital code limits this search, so every matching doctor is listed.
            Dim condtion As String = "   and doctor.DOC_NAME like '%" & seachval.ToUpper().Replace("'", "''") & "%'"
            ' When the request's Callfrom item is "OPC", only doctors whose DOC_BLOCKBILL is 'N'
            ' are kept.
            If Not IsNothing(Request.Item("Callfrom")) AndAlso Request.Item("Callfrom") = "OPC" Then
                condtion += " AND DOCTOR.DOC_BLOCKBILL = 'N' "
            End If
            dtOPBIll = oOPBIllBll.GetDoctor(condtion)
            If dtOPBIll.Rows.Count > 0 Then
                sbuser.AppendLine("<Ul>")
            End If

            ' A type of "doctor" adds an "All" choice with code '0' before the real rows. Its
            ' label is highlighted too, so searching "al" marks the first two letters.
            If type = "doctor" Then
                sbuser.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('All','0');"">" & HighlightMatch("All", seachval) & "</a></li>")
            End If
            Dim drOPBill As DataRow

            For Each drOPBill In dtOPBIll.Rows
                sbuser.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & JsArg(drOPBill.Item("DOC_NAME")) & "','" & JsArg(drOPBill.Item("DO_CODE")) & "');"">" & HighlightMatch(drOPBill.Item("DOC_NAME").ToString, seachval) & "</a></li>")

            Next
            If dtOPBIll.Rows.Count > 0 Then
                sbuser.AppendLine("</Ul>")
            End If
            Response.Write(sbuser.ToString())
        Catch ex As System.Exception
            Dim genFun As New GenFunction
            genFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    Public Sub OP_DirectDoctor(ByVal seachval As String, Optional ByVal type As String = "")
        Dim oOPBIllBll As New OPBillBLL
        Dim dtOPBIll As New DataTable()
        Dim sbuser As New StringBuilder
        Try

            ' rownum<=50 caps the doctors returned at fifty, which keeps the list short for broad
            ' searches such as a single letter.
            Dim condtion As String = "   and doctor.DOC_NAME like '%" & seachval.ToUpper().Replace("'", "''") & "%' and rownum<=50 "
            If Not IsNothing(Request.Item("Callfrom")) AndAlso Request.Item("Callfrom") = "OPC" Then
                condtion += " AND DOCTOR.DOC_BLOCKBILL = 'N' "
            End If
            dtOPBIll = oOPBIllBll.GetDoctor(condtion)
            If dtOPBIll.Rows.Count > 0 Then
                sbuser.AppendLine("<Ul>")
            End If

            If type = "doctor" Then
                sbuser.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDirectDoctor('All','0');"">" & HighlightMatch("All", seachval) & "</a></li>")
            End If
            Dim drOPBill As DataRow

            For Each drOPBill In dtOPBIll.Rows
                ' Same row format as OP_Doctor, but it calls InsertDirectDoctor so the client can
                ' fill a different field.
                sbuser.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDirectDoctor('" & JsArg(drOPBill.Item("DOC_NAME")) & "','" & JsArg(drOPBill.Item("DO_CODE")) & "');"">" & HighlightMatch(drOPBill.Item("DOC_NAME").ToString, seachval) & "</a></li>")

            Next
            If dtOPBIll.Rows.Count > 0 Then
                sbuser.AppendLine("</Ul>")
            End If
            Response.Write(sbuser.ToString())
        Catch ex As System.Exception
            Dim genFun As New GenFunction
            genFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    Public Sub OP_RPDoctor(ByVal type As String, ByVal mhcode As String, ByVal seachval As String)
        Dim oOPBIllBll As New OPBillBLL

        Dim dtOPBIll As New DataTable()
        Dim sbuser As New StringBuilder
        Try

            ' Limits doctors to the given hospital code through DOCTOR_MULTI and matches the
            ' upper-cased name.
            Dim condtion As String = "  and  (  DOCTOR_MULTI.MH_CODE= '" & Strings.Replace(mhcode, "'", "''") & "')   and DOCTOR.DOC_NAME like '%" & seachval.ToUpper().Replace("'", "''") & "%'"
            ' This lookup applies the DOC_BLOCKBILL = 'N' filter when Callfrom is "OPB", not "OPC"
            ' as in OP_Doctor and OP_DirectDoctor.
            If Not IsNothing(Request.Item("Callfrom")) AndAlso Request.Item("Callfrom") = "OPB" Then
                condtion += " AND DOCTOR.DOC_BLOCKBILL = 'N' "
            End If
            dtOPBIll = oOPBIllBll.GetRPDoctor(condtion)
            If dtOPBIll.Rows.Count > 0 Then
                sbuser.AppendLine("<Ul>")
            End If
            Dim drOPBill As DataRow

            For Each drOPBill In dtOPBIll.Rows
                ' type "repeater" picks InsertDoctor and any other value picks InsertTextDoctor.
                ' Both receive the same six arguments in the same order: name, code, tax code, tax
                ' description, TXN_SALPER and DON_TAXSPLITPER.
                If type = "repeater" Then
                    sbuser.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & JsArg(drOPBill.Item("DOC_NAME")) & "','" & JsArg(drOPBill.Item("DO_CODE")) & "','" & JsArg(drOPBill.Item("DOC_TAXCODE")) & "','" & JsArg(drOPBill.Item("TXC_DESC")) & "','" & JsArg(drOPBill.Item("TXN_SALPER")) & "','" & JsArg(drOPBill.Item("DON_TAXSPLITPER")) & "');"">" & HighlightMatch(drOPBill.Item("DOC_NAME").ToString, seachval) & "</a></li>")
                Else
                    sbuser.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertTextDoctor('" & JsArg(drOPBill.Item("DOC_NAME")) & "','" & JsArg(drOPBill.Item("DO_CODE")) & "','" & JsArg(drOPBill.Item("DOC_TAXCODE")) & "','" & JsArg(drOPBill.Item("TXC_DESC")) & "','" & JsArg(drOPBill.Item("TXN_SALPER")) & "','" & JsArg(drOPBill.Item("DON_TAXSPLITPER")) & "');"">" & HighlightMatch(drOPBill.Item("DOC_NAME").ToString, seachval) & "</a></li>")

                End If

            Next
            If dtOPBIll.Rows.Count > 0 Then
                sbuser.AppendLine("</Ul>")
            End If
            Response.Write(sbuser.ToString())
        Catch ex As System.Exception
            Dim genFun As New GenFunction
            genFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    Public Sub OP_Customer(ByVal seachval As String)
        Dim oOPBIllBll As New OPBillBLL
        Dim dtOPBIll As New DataTable()
        Dim sbuser As New StringBuilder
        Try

            ' Customers are matched by name only, with no hospital code, unlike OP_RPCustomer.
            Dim condtion As String = "  and CUSTOMER.CUC_NAME  like '%" & seachval.ToUpper().Replace("'", "''") & "%'"

            dtOPBIll = oOPBIllBll.GetCustomer(condtion)
            If dtOPBIll.Rows.Count > 0 Then
                sbuser.AppendLine("<Ul>")
            End If
            Dim drOPBill As DataRow

            For Each drOPBill In dtOPBIll.Rows
                ' A CUC_BLACKLISTED value of "Y" adds a Blacklisted span inside the anchor after
                ' the name. The span is not passed to InsertCusomer, so choosing the customer is
                ' not blocked here.
                sbuser.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertCusomer('" & JsArg(drOPBill.Item("CUC_NAME")) & "','" & JsArg(drOPBill.Item("CU_CODE")) & "');"">" & HighlightMatch(drOPBill.Item("CUC_NAME").ToString, seachval) & IIf(drOPBill.Item("CUC_BLACKLISTED") = "Y", "<span class='Blacklisted'>Blacklisted</span>", "") & "</a></li>")

            Next
            If dtOPBIll.Rows.Count > 0 Then
                sbuser.AppendLine("</Ul>")
            End If
            Response.Write(sbuser.ToString())
        Catch ex As System.Exception
            Dim genFun As New GenFunction
            genFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    Public Sub OP_RPCustomer(ByVal mhcode As String, ByVal seachval As String)
        Dim oOPBIllBll As New OPBillBLL

        Dim dtOPBIll As New DataTable()
        Dim sbuser As New StringBuilder
        Try

            ' Limits customers to the given hospital code through CUSTOMER_MULTI. No blacklisted
            ' marker is shown in this list.
            Dim condtion As String = "  AND CUSTOMER_MULTI.MH_CODE = '" & Strings.Replace(mhcode, "'", "''") & "'   and CUSTOMER.CUC_NAME  like '%" & seachval.ToUpper().Replace("'", "''") & "%'"
            dtOPBIll = oOPBIllBll.GetRPCustomer(condtion)
            If dtOPBIll.Rows.Count > 0 Then
                sbuser.AppendLine("<Ul>")
            End If
            Dim drOPBill As DataRow

            For Each drOPBill In dtOPBIll.Rows
                sbuser.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertCusomer('" & JsArg(drOPBill.Item("CUC_NAME")) & "','" & JsArg(drOPBill.Item("CU_CODE")) & "');"">" & HighlightMatch(drOPBill.Item("CUC_NAME").ToString, seachval) & "</a></li>")

            Next
            If dtOPBIll.Rows.Count > 0 Then
                sbuser.AppendLine("</Ul>")
            End If
            Response.Write(sbuser.ToString())
        Catch ex As System.Exception
            Dim genFun As New GenFunction
            genFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    Public Sub OP_RPSalutation(ByVal seachval As String)
        Dim oOPBIllBll As New OPBillBLL
        Dim dtOPBIll As New DataTable()
        Dim sbuser As New StringBuilder
        Try

            ' Salutations are matched on SAC_ALIAS, and that alias is both the label and the first
            ' argument passed to InsertSalutation.
            Dim condtion As String = "   and SALUTATION.SAC_ALIAS like '%" & seachval.ToUpper().Replace("'", "''") & "%'"
            dtOPBIll = oOPBIllBll.GetRPSalutation(condtion, "")
            If dtOPBIll.Rows.Count > 0 Then
                sbuser.AppendLine("<Ul>")
            End If
            Dim drOPBill As DataRow

            For Each drOPBill In dtOPBIll.Rows
                sbuser.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertSalutation('" & JsArg(drOPBill.Item("SAC_ALIAS")) & "','" & JsArg(drOPBill.Item("SA_CODE")) & "');"">" & HighlightMatch(drOPBill.Item("SAC_ALIAS").ToString, seachval) & "</a></li>")

            Next
            If dtOPBIll.Rows.Count > 0 Then
                sbuser.AppendLine("</Ul>")
            End If
            Response.Write(sbuser.ToString())
        Catch ex As System.Exception
            Dim genFun As New GenFunction
            genFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub


    ''' <summary>
    ''' The value is first encoded for a single-quoted JavaScript string, so quotes and backslashes
    ''' cannot end the literal. It is then attribute-encoded, because the browser decodes entities
    ''' in the onclick text before running it. Convert.ToString turns DBNull or Nothing into an
    ''' empty string, so a missing column value becomes an empty argument rather than an error.
    ''' </summary>
    Private Shared Function JsArg(ByVal value As Object) As String
        Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Convert.ToString(value)))
    End Function

    ''' <summary>
    ''' Builds a display label that is safe to put between tags: every piece of text is
    ''' HTML-encoded, and each case-insensitive occurrence of the search value is wrapped in a red
    ''' span.
    ''' </summary>
    Private Shared Function HighlightMatch(ByVal text As String, ByVal searchVal As String) As String
        ' With no search value there is nothing to mark, so the whole text is just encoded.
        If String.IsNullOrEmpty(searchVal) Then Return HttpUtility.HtmlEncode(text)
        Dim sb As New StringBuilder
        Dim pos As Integer = 0
        ' Regex.Escape makes characters such as . or ( in the search match literally. Matches do
        ' not overlap, so searching "aa" in "aaa" yields one match at index 0.
        For Each m As Match In Regex.Matches(text, Regex.Escape(searchVal), RegexOptions.IgnoreCase)
            ' Copies the unmatched text between the previous match and this one. For "Ramesh"
            ' searched with "ram", the first gap runs from 0 to 0 and is empty.
            sb.Append(HttpUtility.HtmlEncode(text.Substring(pos, m.Index - pos)))
            ' The span holds the search value, not the matched slice, so the casing shown follows
            ' what was typed. "Ramesh" searched with "ram" shows "ram" in red followed by "esh".
            sb.Append("<span style='color:red'>").Append(HttpUtility.HtmlEncode(searchVal)).Append("</span>")
            ' Moves past the match so the next gap starts after it. In the example pos becomes 0 +
            ' 3 = 3.
            pos = m.Index + m.Length
        Next
        ' Appends whatever follows the last match, or the whole text when nothing matched, because
        ' pos is still 0.
        sb.Append(HttpUtility.HtmlEncode(text.Substring(pos)))
        Return sb.ToString()
    End Function

#End Region

End Class
