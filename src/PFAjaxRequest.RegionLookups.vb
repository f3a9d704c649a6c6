#Region " Imports "
Imports System
Imports System.IO
Imports System.Web
Imports Microsoft.VisualBasic
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Security.Cryptography
Imports System.Text
Imports CylazaFx40.Sysatro.CAS.Domain
Imports CylazaFx40.Sysatro.CAS.Core
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.UI
Imports System.Data
Imports System.Text.RegularExpressions
#End Region

Partial Public Class PFAjaxRequest
    Inherits System.Web.UI.Page


#Region " OP Ajax Methods "
    ''' <summary>
    ''' Serves more picker fragments for district, city, state, MLC type, relations and region or
    ''' pin, plus an appointment-notes panel. Each lookup calls a RegistrationBLL or SettingsBLL
    ''' method with the typed word and renders the rows as &lt;li&gt; links. The links call a page
    ''' script function with the row's fields passed through JsArg, and the whole fragment is
    ''' written once with Response.Write. Most lookups write list tags only when rows exist, while
    ''' GetRelations shows a "No Data Found" item instead. Failures are logged through GenFunction,
    ''' except in the notes panel, which writes the exception message to the response.
    ''' </summary>
    Private Sub OP_GetPrDistrict(ByVal sWord As String)
        Dim objGen As New GenFunction
        Dim objReg As New Cylaza.Mediware.CAS.Domain.RegistrationBLL
        Dim dtDist As New DataTable
        Dim sbDist As StringBuilder = New StringBuilder

        Try

            dtDist = objReg.GetDistrict(sWord, 0)

            If dtDist.Rows.Count > 0 Then
                sbDist.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dtDist.Rows
                ' InsertPrDistEmirates gets the same six district, state and nation fields as
                ' InsertDistrict, but no control id.
                sbDist.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertPrDistEmirates('" & JsArg(dr("Dt_Code")) & "','" & JsArg(dr("Dt_Desc")) & "','" & JsArg(dr("St_Code")) & "','" & JsArg(dr("St_Desc")) & "','" & JsArg(dr("NC_CODE")) & "','" & JsArg(dr("NCC_NATION")) & "');"">" & HighlightMatch(dr("Dt_Desc").ToString(), sWord) & "</a></li>")
            Next
            If dtDist.Rows.Count > 0 Then
                sbDist.AppendLine("</Ul>")
            End If
            Response.Write(sbDist.ToString)

        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try

    End Sub
    Private Sub OP_GetPrCity(ByVal sWord As String)
        Dim objGen As New GenFunction
        Dim objReg As New Cylaza.Mediware.CAS.Domain.RegistrationBLL
        Dim dtCity As New DataTable
        Dim sbCity As StringBuilder = New StringBuilder

        Try

            ' Queried like GetTVRegionDetails, with an empty second argument and 0, but without a
            ' control id, so InsertPrCity receives only the nine region fields.
            dtCity = objReg.GetRegionDetails(sWord, "", 0)

            If dtCity.Rows.Count > 0 Then
                sbCity.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dtCity.Rows
                sbCity.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertPrCity('" & JsArg(dr("Rg_Code")) & "','" & JsArg(dr("Rgc_Desc")) & "','" & JsArg(dr("Rgc_Pin")) & "','" & JsArg(dr("Tk_Code")) & "','" & JsArg(dr("Tkc_Desc")) & "','" & JsArg(dr("Dt_Code")) & "','" & JsArg(dr("Dt_Desc")) & "','" & JsArg(dr("St_Code")) & "','" & JsArg(dr("St_Desc")) & "');"">" & HighlightMatch(dr("Rgc_Desc").ToString(), sWord) & "</a></li>")
            Next
            If dtCity.Rows.Count > 0 Then
                sbCity.AppendLine("</Ul>")
            End If
            Response.Write(sbCity.ToString)

        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try

    End Sub
    Private Sub OP_GetPrState(ByVal sWord As String)
        Dim objGen As New GenFunction
        Dim objSetBLL As New Cylaza.Mediware.CAS.Domain.SettingsBLL
        Dim dtState As New DataTable
        Dim sbState As StringBuilder = New StringBuilder

        Try

            ' The "T" and "" arguments are passed as fixed values; only the search word varies.
            dtState = objSetBLL.GetState(sWord, "T", "")

            If dtState.Rows.Count > 0 Then
                sbState.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dtState.Rows
                ' The state name comes before its code here, the reverse of the order used in the
                ' district calls.
                sbState.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertPrState('" & JsArg(dr("ST_DESC")) & "','" & JsArg(dr("ST_CODE")) & "');"">" & HighlightMatch(dr("ST_DESC").ToString(), sWord) & "</a></li>")
            Next
            If dtState.Rows.Count > 0 Then
                sbState.AppendLine("</Ul>")
            End If
            Response.Write(sbState.ToString)

        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try

    End Sub
    ''' <summary>
    ''' Renders a panel for one appointment row looked up by slno. Only the first returned row is
    ''' used, and a missing patient number is shown as "New Patient". If no row comes back, an empty
    ''' string is written.
    ''' </summary>
    Private Sub GetPatientAppointNotes(ByVal slno As String)
        Dim objOPBillBLL As New OPBillBLL
        Dim dtNotes As New DataTable
        Dim PatNo As String = ""

        Try
            dtNotes = objOPBillBLL.GetPatientAppointmentNotes(slno)

            If dtNotes.Rows.Count > 0 Then
                If IsDBNull(dtNotes.Rows(0)("PT_NO")) = False Then
                    ' PT_NO is placed into the heading as returned; only the remarks go through
                    ' HtmlText below.
                    PatNo = dtNotes.Rows(0)("PT_NO")
                Else
                    PatNo = "New Patient"
                End If
            End If

            Dim pageHTML As String = ""

            If dtNotes.Rows.Count > 0 Then
                pageHTML = "<div><h4 style='text-align: left;height: 5px;line-height: 5px;background-color: rgb(109, 105, 98);color: white;padding: 9px;margin-top: 0px;'> Patient ID: " & PatNo & "</h4>"
                pageHTML += "<div style='height:175px;overflow-y:auto;margin-top: -18px;'>"
                pageHTML += " <table style='width: 100%;padding: 0px;margin-top:0px' class='CommonTable'>"
                pageHTML += " <tr><th style='width:1px'>Notes:-</th></tr>"

                pageHTML += "<tr><td style='white-space:normal;'><span >" & HtmlText(dtNotes.Rows(0)("PTC_REMARKS")) & "</span></td></tr>"
                pageHTML += "</table></div>"
                pageHTML += "</div>"
            End If

            Response.Write(pageHTML.ToString)

        Catch ex As Exception
            ' Unlike the lookups, the exception message is written to the client instead of the
            ' log, so the caller gets this text in place of the panel.
            Response.Write("Ajax Request GetPatientAppointNotes " & ex.Message)
        End Try

    End Sub
    Private Sub GetMlctype(ByVal sWord As String)
        Dim objGen As New GenFunction
        Dim objReg As New Cylaza.Mediware.CAS.Domain.RegistrationBLL
        Dim dtMlc As New DataTable
        Dim sbMlc As StringBuilder = New StringBuilder

        Try

            dtMlc = objReg.GetMlcType(sWord)

            If dtMlc.Rows.Count > 0 Then
                sbMlc.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dtMlc.Rows
                sbMlc.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertMlcType('" & JsArg(dr("MLC_DESC")) & "','" & JsArg(dr("ML_CODE")) & "');"">" & HighlightMatch(dr("MLC_DESC").ToString(), sWord) & "</a></li>")
            Next
            If dtMlc.Rows.Count > 0 Then
                sbMlc.AppendLine("</Ul>")
            End If
            Response.Write(sbMlc.ToString)

        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try

    End Sub
    Private Sub GetRelations(ByVal sWord As String, ByVal SaCode As String, ByVal ctrl As String)
        Dim objGen As New GenFunction
        Dim objReg As New Cylaza.Mediware.CAS.Domain.RegistrationBLL
        Dim dtRel As New DataTable
        Dim sbRel As StringBuilder = New StringBuilder

        Try

            ' SaCode is passed with the search word to narrow the relations returned; the method
            ' itself does not read it.
            dtRel = objReg.GetRelations(sWord, SaCode)
            If dtRel.Rows.Count > 0 Then
                sbRel.AppendLine("<Ul>")
                For Each dr As DataRow In dtRel.Rows
                    sbRel.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertRelation('" & JsArg(dr("Rec_Desc")) & "','" & JsArg(dr("Re_Code")) & "','" & JsArg(ctrl) & "');"">" & HighlightMatch(dr("Rec_Desc").ToString(), sWord) & "</a></li>")
                Next
                sbRel.AppendLine("</Ul>")
            Else
                ' This fallback item has no href or onclick, so clicking it inserts nothing, and
                ' the spnError id lets page script or styles detect the empty result.
                sbRel.AppendLine("<Ul>")
                sbRel.AppendLine("<li><a><span id='spnError' style='color:red'>No Data Found</span></a></li>")
                sbRel.AppendLine("</Ul>")
            End If
            Response.Write(sbRel.ToString)

        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try

    End Sub
    Private Sub Reg_GetRegionDetails(ByVal sWord As String, ByVal sCtrl As String)
        Dim objGen As New GenFunction
        Dim objReg As New Cylaza.Mediware.CAS.Domain.RegistrationBLL
        Dim dtDist As New DataTable
        Dim sbDist As StringBuilder = New StringBuilder
        Dim colname As String

        Try
            ' The control id picks the search column: "R" for txtRegion searches by region name
            ' and "P" for txtPin by pin. Any other id leaves colname unset, and neither branch in
            ' the loop adds items, so only the list tags can be written.
            If sCtrl = "txtRegion" Then
                colname = "R"
            ElseIf sCtrl = "txtPin" Then
                colname = "P"
            End If

            ' Passes 50 as the third argument, where GetTVRegionDetails and OP_GetPrCity pass 0.
            dtDist = objReg.GetRegionDetails(sWord, colname, 50)

            If dtDist.Rows.Count > 0 Then
                sbDist.AppendLine("<Ul>")
            End If

            For Each dr As DataRow In dtDist.Rows
                If colname = "R" Then
                    ' The trailing 'R' tells InsertRegion that the name was searched, and the
                    ' label highlights the region description.
                    sbDist.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertRegion('" & JsArg(dr("Rg_Code")) & "','" & JsArg(dr("Rgc_Desc")) & "','" & JsArg(dr("Rgc_Pin")) & "','" & JsArg(dr("Tk_Code")) & "','" & JsArg(dr("Tkc_Desc")) & "','" & JsArg(dr("Dt_Code")) & "','" & JsArg(dr("Dt_Desc")) & "','" & JsArg(dr("St_Code")) & "','" & JsArg(dr("St_Desc")) & "','R');"">" & HighlightMatch(dr("Rgc_Desc").ToString(), sWord) & "</a></li>")
                ElseIf colname = "P" Then
                    ' In pin mode the label highlights Rgc_Pin instead of the description, and the
                    ' trailing 'P' marks which field was searched. The nine fields sent are the
                    ' same in both modes.
                    sbDist.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertRegion('" & JsArg(dr("Rg_Code")) & "','" & JsArg(dr("Rgc_Desc")) & "','" & JsArg(dr("Rgc_Pin")) & "','" & JsArg(dr("Tk_Code")) & "','" & JsArg(dr("Tkc_Desc")) & "','" & JsArg(dr("Dt_Code")) & "','" & JsArg(dr("Dt_Desc")) & "','" & JsArg(dr("St_Code")) & "','" & JsArg(dr("St_Desc")) & "','P');"">" & HighlightMatch(dr("Rgc_Pin").ToString(), sWord) & "</a></li>")
                End If
            Next
            If dtDist.Rows.Count > 0 Then
                sbDist.AppendLine("</Ul>")
            End If
            Response.Write(sbDist.ToString)

        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try

    End Sub
    Private Sub GetDistrict(ByVal sWord As String)
        Dim objGen As New GenFunction
        Dim objReg As New Cylaza.Mediware.CAS.Domain.RegistrationBLL
        Dim dtDist As New DataTable
        Dim sbDist As StringBuilder = New StringBuilder

        Try

            ' Same call as OP_GetPrDistrict but with 50 in place of 0. The InsertDistrict call
            ' below gets no control id, unlike GetTVDistrict.
            dtDist = objReg.GetDistrict(sWord, 50)

            If dtDist.Rows.Count > 0 Then
                sbDist.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dtDist.Rows
                sbDist.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDistrict('" & JsArg(dr("Dt_Code")) & "','" & JsArg(dr("Dt_Desc")) & "','" & JsArg(dr("St_Code")) & "','" & JsArg(dr("St_Desc")) & "','" & JsArg(dr("NC_CODE")) & "','" & JsArg(dr("NCC_NATION")) & "');"">" & HighlightMatch(dr("Dt_Desc").ToString(), sWord) & "</a></li>")
            Next
            If dtDist.Rows.Count > 0 Then
                sbDist.AppendLine("</Ul>")
            End If
            Response.Write(sbDist.ToString)

        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try

    End Sub

#End Region

End Class
