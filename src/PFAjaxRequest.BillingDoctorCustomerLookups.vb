' Looks up doctors or customers whose names contain the typed text and writes the matches back as
' an HTML list of clickable links. Each link passes the record's name and code to a client-side
' script function. Any failure is logged, and no list is written.
Imports Cylaza.Sysatro.CAS.BusinessEntity.Common
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Services

Partial Class PFAjaxRequest
    Inherits System.Web.UI.Page
    Public Sub OP_crDoctor(ByVal seachval As String)
        Dim objBll As New OPBillBLL
        Dim Rsdata As New DataTable
        Dim sb As New System.Text.StringBuilder()
        Try
            ' The text is upper-cased and each single quote is doubled before it goes into the
            ' LIKE pattern, so o'neil becomes '%O''NEIL%' and matches that text anywhere in the
            ' name.
            Dim whereCondition As String = "   and doctor.DOC_NAME like '%" & seachval.ToUpper().Replace("'", "''") & "%'"
            ' Only a Callfrom value of exactly "OPC" narrows the results to doctors whose
            ' DOC_BLOCKBILL is 'N'.
            If Not IsNothing(Request("Callfrom")) AndAlso Request("Callfrom") = "OPC" Then
                whereCondition = whereCondition & " AND DOCTOR.DOC_BLOCKBILL = 'N' "
            End If
            Rsdata = objBll.GetDoctor(whereCondition)
            ' The list tags are written only when rows exist, so an empty result gives an empty
            ' response.
            If Rsdata.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each Row As DataRow In Rsdata.Rows
                ' The visible link text is HighlightMatch output, while the onclick arguments come
                ' from JsArg.
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertcrDoctor('" & JsArg(Row("DOC_NAME")) & "','" & JsArg(Row("DO_CODE")) & "');"">" & HighlightMatch(Row("DOC_NAME").ToString(), seachval) & "</a></li>")
            Next
            If Rsdata.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            ' Response.Write is the try block's last step, so an exception earlier in the method
            ' leaves nothing written.
            Dim objgen As New GenFunction
            objgen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    Public Sub OP_crCustomer(ByVal seachval As String)
        Dim objBll As New OPBillBLL
        Dim Rsdata As New DataTable
        Dim sb As New System.Text.StringBuilder()
        Try
            ' This follows the doctor lookup's steps, but with no Callfrom filter.
            Rsdata = objBll.GetCustomer("  and CUSTOMER.CUC_NAME  like '%" & seachval.ToUpper().Replace("'", "''") & "%'")
            If Rsdata.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each Row As DataRow In Rsdata.Rows
                ' InsertcrCusomer is the client function name as called here.
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertcrCusomer('" & JsArg(Row("CUC_NAME")) & "','" & JsArg(Row("CU_CODE")) & "');"">" & HighlightMatch(Row("CUC_NAME").ToString(), seachval) & "</a></li>")
            Next
            If Rsdata.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim objgen As New GenFunction
            objgen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
End Class
