' Renders the transaction history of one advance as an HTML fragment and writes it straight to the
' page response. GetTransHistoryOfAdvance asks OPAdvanceBLL for the advance's rows and builds a
' header holding [AdvNo] and [AdvDate] placeholders. It fills those placeholders from the first
' row, lists the remaining rows as bills, and closes with a totals footer. The first data row
' carries the advance amount and refund, and each later row carries one bill whose amount adds to
' the settled total. Nothing is written until the whole fragment has been built.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.IO
Imports System.Drawing
Imports Cylaza.Mediware.CAS.Domain
Imports System.Text
Imports Cylaza.Mediware.CAS.Core


Partial Public Class PFAjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' _Cancelled is trimmed and compared with "Y" only, so any other value, including lowercase
    ''' "y", leaves the cancelled badge out. _Arslno and _MhCode go unchanged to the data call.
    ''' </summary>
    Private Sub GetTransHistoryOfAdvance(ByVal _Arslno As String, ByVal _MhCode As String, ByVal _Cancelled As String)

        ' Created before the Try so the Catch block can still use it for logging.
        Dim objGenFun As New GenFunction
        Dim dTable As New DataTable
        Dim objAdvBLL As OPAdvanceBLL

        Dim sbAdvDetailHistory As New StringBuilder


        Try
            objAdvBLL = New OPAdvanceBLL
            dTable = objAdvBLL.GetBillDetailsOfAdvance(_Arslno, _MhCode)

            'Build Header of Adv
            sbAdvDetailHistory.AppendLine("<div id='divTopAdvHistory' class='LGBorder' style='width:100%;padding:3px;background: " _
                                         + "#f5f5f5;box-sizing:border-box;color: black;margin-top: " _
                                         + " 3px;'>")
            sbAdvDetailHistory.AppendLine("<table style='width: 100%;'><tbody><tr><td style='width:33%;'>Adv. # : <b>[AdvNo]</b></td>")
            ' When the advance is cancelled the header row has three cells (number, badge, date),
            ' otherwise two.
            If _Cancelled.Trim = "Y" Then
                sbAdvDetailHistory.AppendLine("<td style='width:33%;text-align:center;'><span style='color: red;background: " _
                                         + " white;padding: " _
                                         + " 3px;font-weight: " _
                                         + " bold;box-shadow: 0px 0px 0px 1px #d4d4d4;'>Cancelled</span></td>")
            End If
            sbAdvDetailHistory.AppendLine("<td style='width:33%;text-align:right;'>Adv. Date : <b>[AdvDate]</b></td>")
            sbAdvDetailHistory.AppendLine("</tr></tbody></table></div>")

            'Set Table and initialize
            sbAdvDetailHistory.AppendLine("<div id='divMiddleAdvHistory' style='width:100%;'> ")
            sbAdvDetailHistory.AppendLine("<table id='tblAdvDetails' class='CommonTable' style='padding:0px;width:100%;' cellpadding='0' cellspacing='0'>")

            'Appen Table Header
            sbAdvDetailHistory.AppendLine("<thead>")
            sbAdvDetailHistory.AppendLine("<tr>")
            sbAdvDetailHistory.AppendLine("<th>Sl#</th>")
            sbAdvDetailHistory.AppendLine("<th>Type</th>")
            sbAdvDetailHistory.AppendLine("<th>Bill #</th>")
            sbAdvDetailHistory.AppendLine("<th>Bill Date</th>")
            sbAdvDetailHistory.AppendLine("<th style='text-align:right;padding-right:10px;'>Amount</th>")
            sbAdvDetailHistory.AppendLine("</tr>")
            sbAdvDetailHistory.AppendLine("</thead>")
            sbAdvDetailHistory.AppendLine("<tbody>")

            ' All four totals start at zero, so an empty result still renders a footer of zeros.
            Dim decAdvAmt, decRefundAmt, decSettledAmt, decBalAmt As Decimal
            decAdvAmt = 0 : decRefundAmt = 0 : decSettledAmt = 0 : decBalAmt = 0

            ' AndAlso short-circuits, so Rows is never read when the data call returned Nothing.
            If Not IsNothing(dTable) AndAlso dTable.Rows.Count > 0 Then


                'Bill Table
                Dim intSl As Integer = 1
                For Each dtrow As DataRow In dTable.Rows
                    ' Only the first row fills the header placeholders and supplies the advance
                    ' and refund amounts. This runs before any bill row is appended, so the
                    ' Replace calls can only match header text.
                    If intSl = 1 Then
                        sbAdvDetailHistory = sbAdvDetailHistory.Replace("[AdvNo]", dtrow("AR_NO"))
                        sbAdvDetailHistory = sbAdvDetailHistory.Replace("[AdvDate]", dtrow("ARD_DATE"))
                        sbAdvDetailHistory = sbAdvDetailHistory.Replace("[AdvAmt]", FormatNumber(dtrow("ARN_AMOUNT"), decimalCount, , , TriState.False))
                        sbAdvDetailHistory = sbAdvDetailHistory.Replace("[RefAmt]", FormatNumber(dtrow("ARN_REFUND"), decimalCount, , , TriState.False))

                        decAdvAmt = dtrow("ARN_AMOUNT")
                        decRefundAmt = dtrow("ARN_REFUND")

                    End If


                    ' With exactly one row (the advance and no bills), the table shows "No Data
                    ' Found" while the header and footer still show the advance figures.
                    If dTable.Rows.Count > 1 Then
                        If intSl > 1 Then

                            sbAdvDetailHistory.AppendLine("<tr class='trAdvHistory'>")
                            ' Serial numbers skip the first row: the second data row is shown as 1
                            ' and the third as 2.
                            sbAdvDetailHistory.AppendLine("<td>" & intSl - 1 & "</td>")
                            sbAdvDetailHistory.AppendLine("<td>" & dtrow("BILLTYPE") & "</td>")
                            sbAdvDetailHistory.AppendLine("<td>" & dtrow("BILLNO") & "</td>")
                            ' The bill date is shown with a 12-hour clock and an AM/PM marker.
                            sbAdvDetailHistory.AppendLine("<td>" & objGenFun.GetDateString(dtrow("BILLDATE"), "dd/MM/yyyy hh:mm:ss tt") & "</td>")
                            ' The last FormatNumber argument, TriState.False, turns off digit
                            ' grouping, so 1234.5 with decimalCount 2 shows as 1234.50.
                            sbAdvDetailHistory.AppendLine("<td style='text-align:right;padding-right:10px;'>" & FormatNumber(dtrow("OAC_AMOUNT"), decimalCount, , , TriState.False) & "</td>")
                            sbAdvDetailHistory.AppendLine("</tr>")
                            ' Settled is the sum of the bill amounts.
                            decSettledAmt += CDec(dtrow("OAC_AMOUNT"))
                        End If
                    Else
                        sbAdvDetailHistory.AppendLine("<tr>")
                        sbAdvDetailHistory.AppendLine("<td colspan='5' style='text-align:center;'>No Data Found</td>")
                        sbAdvDetailHistory.AppendLine("</tr>")
                    End If

                    intSl = intSl + 1
                Next
            Else
                ' Clears the placeholders so the bracketed marker text does not appear in the
                ' header when no rows come back.
                sbAdvDetailHistory = sbAdvDetailHistory.Replace("[AdvNo]", "")
                sbAdvDetailHistory = sbAdvDetailHistory.Replace("[AdvDate]", "")
                sbAdvDetailHistory = sbAdvDetailHistory.Replace("[AdvAmt]", "")
                sbAdvDetailHistory = sbAdvDetailHistory.Replace("[RefAmt]", "")

                sbAdvDetailHistory.AppendLine("<tr>")
                sbAdvDetailHistory.AppendLine("<td colspan='5' style='text-align:center;'>No Data Found</td>")
                sbAdvDetailHistory.AppendLine("</tr>")
            End If
            sbAdvDetailHistory.AppendLine("</tbody>")
            sbAdvDetailHistory.AppendLine("</table>")

            sbAdvDetailHistory.AppendLine("</div> ")

            ' Worked example: advance 1000, refund 100, bills 300 + 200. Settled is 500, and
            ' balance is 1000 - (500 + 100) = 400.
            decBalAmt = decAdvAmt - (decSettledAmt + decRefundAmt)
            sbAdvDetailHistory.AppendLine("<div class='LGBorder' style='width:100%;background: whitesmoke;box-sizing:border-box;padding:3px;color:black;' id='divBottomAdvHistory'>")
            sbAdvDetailHistory.AppendLine("<table style='width:100%;'>")
            sbAdvDetailHistory.AppendLine("<tr>")
            sbAdvDetailHistory.AppendLine("<td>Advance Amount : </td>")
            ' These footer calls leave digit grouping at its default, so the same amount may show
            ' with separators here (for example 1,234.50) but without them in the bill rows.
            sbAdvDetailHistory.AppendLine("<td style='font-weight:bold;'>" & (FormatNumber(decAdvAmt, decimalCount)) & "</td>")

            sbAdvDetailHistory.AppendLine("<td>Refund Amount : </td>")
            sbAdvDetailHistory.AppendLine("<td style='font-weight:bold;'>" & (FormatNumber(decRefundAmt, decimalCount)) & "</td>")

            sbAdvDetailHistory.AppendLine("<td>Settled Amount : </td>")
            sbAdvDetailHistory.AppendLine("<td style='font-weight:bold;'>" & FormatNumber(decSettledAmt, decimalCount) & "</td>")

            sbAdvDetailHistory.AppendLine("<td>Balance Amount : </td>")
            sbAdvDetailHistory.AppendLine("<td style='font-weight:bold;'>" & FormatNumber(decBalAmt, decimalCount) & "</td>")
            sbAdvDetailHistory.AppendLine("</tr>")
            sbAdvDetailHistory.AppendLine("</table>")
            sbAdvDetailHistory.AppendLine("</div>")

            ' The whole fragment goes out in a single write after it has been fully built.
            Response.Write(sbAdvDetailHistory.ToString)
        Catch ex As Exception
            ' Any failure is logged with the method name, message and raw URL, and the partly
            ' built text is discarded. The caller then receives an empty string instead of a
            ' fragment.
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Response.Write("")
        End Try

    End Sub

End Class
