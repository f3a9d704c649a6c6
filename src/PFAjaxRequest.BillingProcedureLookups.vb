' Serves autocomplete lookups for outpatient billing. Each method asks OPBillBLL for rows matching
' the search text and writes matches straight to the response as an HTML unordered list. Each list
' item's onclick calls a client-side Insert function with the row's description and code, and for
' procedures also the rate. The visible text goes through HighlightMatch. Failures are logged
' through GenFunction and swallowed, so the client then gets an empty body.
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports Cylaza.Datalink
Imports System.Web.HttpContext
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports Cylaza.Sysatro.CAS.Core
Imports System.Text
Imports System.Web.UI.HtmlControls
Imports System.Web.Services
Imports System.Web.Script.Serialization
Imports System.Reflection

Partial Class PFAjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Looks up patient types whose description contains the search text, for the InsertPattype
    ''' client handler.
    ''' </summary>
    Public Sub OP_RPPattype(ByVal seachval As String)
        Dim obj As New OPBillBLL()
        Dim dt As New DataTable()
        Dim sb As New StringBuilder()
        Try
            Dim where As String
            ' The text is upper-cased, its single quotes are doubled, and it is wrapped in % for a
            ' substring LIKE: "o'n" becomes '%O''N%'. The leading "and" joins this onto a
            ' condition that GetRPPattype already holds.
            where = "   and PATTYPE.PTC_DESC like '%" + seachval.ToUpper().Replace("'", "''") + "%'"
            dt = obj.GetRPPattype(where)
            ' The ul tags are written only when rows exist, so no matches gives an empty response
            ' rather than an empty list.
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                ' JavaScriptStringEncode keeps quotes in the values from breaking the onclick
                ' literal. HighlightMatch gets the search text in its original case, not the
                ' upper-cased one used in the query.
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertPattype('" + System.Web.HttpUtility.JavaScriptStringEncode(dr("PTC_DESC").ToString()) + "','" & System.Web.HttpUtility.JavaScriptStringEncode(dr("PT_CODE").ToString()) & "');"">" & HighlightMatch(dr("PTC_DESC").ToString(), seachval) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            ' Output is written once, after the loop, so a failure on any row writes nothing.
            Response.Write(sb.ToString)
        Catch ex As Exception
            ' The log entry holds the method name, the message and the raw request URL.
            Dim objgen As New GenFunction()
            objgen.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Works like OP_RPPattype, but over discount authorities (DAC_DESC, DA_CODE) and calls
    ''' InsertDiscountAuthority.
    ''' </summary>
    Public Sub OP_RPDiscountAuthority(ByVal seachval As String)
        Dim obj As New OPBillBLL()
        Dim dt As New DataTable()
        Dim sb As New StringBuilder()
        Try
            Dim where As String
            ' Escaped and wrapped the same way as in OP_RPPattype, against
            ' DISCOUNTAUTHORITY.DAC_DESC.
            where = "   and DISCOUNTAUTHORITY.DAC_DESC like '%" + seachval.ToUpper().Replace("'", "''") + "%'"
            dt = obj.GetRPDiscountAuthority(where)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDiscountAuthority('" + System.Web.HttpUtility.JavaScriptStringEncode(dr("DAC_DESC").ToString()) + "','" & System.Web.HttpUtility.JavaScriptStringEncode(dr("DA_CODE").ToString()) & "');"">" & HighlightMatch(dr("DAC_DESC").ToString(), seachval) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            Dim objgen As New GenFunction()
            objgen.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Works like OP_RPPattype, but over discount categories (DCC_DESC, DC_CODE) and calls
    ''' InsertDiscountCategory.
    ''' </summary>
    Public Sub OP_RPDiscountCategory(ByVal seachval As String)
        Dim obj As New OPBillBLL()
        Dim dt As New DataTable()
        Dim sb As New StringBuilder()
        Try
            Dim where As String
            ' Escaped and wrapped the same way as in OP_RPPattype, against
            ' DISCOUNTCATEGORY.DCC_DESC.
            where = "   and DISCOUNTCATEGORY.DCC_DESC like '%" + seachval.ToUpper().Replace("'", "''") + "%'"
            dt = obj.GetRPDiscountCategory(where)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDiscountCategory('" + System.Web.HttpUtility.JavaScriptStringEncode(dr("DCC_DESC").ToString()) + "','" & System.Web.HttpUtility.JavaScriptStringEncode(dr("DC_CODE").ToString()) & "');"">" & HighlightMatch(dr("DCC_DESC").ToString(), seachval) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            Dim objgen As New GenFunction()
            objgen.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' The hospital's procedures, of the outlet when one is given, each with its code and the rate of the
    ''' bill's insurance (insslno) or scheme (sccode), else the general rate. As in OP_RPDoctor, the mode
    ''' "repeater" picks InsertProcedure and any other InsertTextProcedure, and From=OPB leaves out the
    ''' procedures blocked for billing in the hospital.
    ''' </summary>
    Public Sub OP_RPProcedure(ByVal insslno As String, ByVal sccode As String, ByVal mhcode As String, ByVal oucode As String, ByVal seachval As String, ByVal billmode As String, ByVal from As String)
        Dim obj As New OPBillBLL()
        Dim dt As New DataTable()
        Dim sb As New StringBuilder()
        Try
            ' Any billmode other than exactly "repeater", including Nothing, keeps the text-box
            ' handler.
            Dim insertFunction As String = "InsertTextProcedure"
            If billmode = "repeater" Then
                insertFunction = "InsertProcedure"
            End If
            ' The search text is passed upper-cased as a value, not as a built WHERE fragment. The
            ' last argument is the Boolean from = "OPB", so any other From value passes False.
            dt = obj.GetRPProcedure(mhcode, oucode, seachval.ToUpper(), sccode, insslno, from = "OPB")
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                ' JsArg encodes all three handler arguments, with the rate passed third. As in the
                ' other lookups, only the description is shown and highlighted.
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:" + insertFunction + "('" + JsArg(dr("PCC_DESC")) + "','" & JsArg(dr("PC_CODE")) & "','" & JsArg(dr("PCN_RATE")) & "');"">" & HighlightMatch(dr("PCC_DESC").ToString(), seachval) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            ' Written once, after all rows are built, so a failure anywhere leaves the response
            ' empty.
            Response.Write(sb.ToString)
        Catch ex As Exception
            Dim objgen As New GenFunction()
            objgen.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
End Class
