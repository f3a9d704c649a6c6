Namespace Cylaza.Mediware.CAS.Domain
    Public Class OPAdvanceBLL
        ''' <summary>The hospital's counters.</summary>
        Public Function GetCounter(ByVal mhCode As String) As DataTable
            ' Only counters of mhCode come back, ordered by description; an unknown hospital gives
            ' an empty table.
            Return DataAccess.GetDataTable("SELECT CN_CODE, CNC_DESC FROM COUNTERMASTER WHERE MH_CODE = @mhCode ORDER BY CNC_DESC", "@mhCode", mhCode)
        End Function

        ''' <summary>The OPD and bill type of the counter.</summary>
        Public Function GetOPD(ByVal counterCode As String) As DataTable
            ' The inner JOIN means a counter whose OPDC_CODE has no OPDMASTER row gives an empty
            ' table, the same as an unknown counter.
            Return DataAccess.GetDataTable("SELECT O.OPDC_DESC, C.OPDC_CODE, C.BL_CODE FROM COUNTERMASTER C JOIN OPDMASTER O ON O.OPDC_CODE = C.OPDC_CODE WHERE C.CN_CODE = @counterCode", "@counterCode", counterCode)
        End Function

        ''' <summary>First row the advance (AR_NO, ARD_DATE, ARN_AMOUNT, ARN_REFUND), then the bills settled from it (BILLTYPE, BILLNO, BILLDATE, OAC_AMOUNT).</summary>
        Public Function GetBillDetailsOfAdvance(ByVal arSlno As String, ByVal mhCode As String) As DataTable
            ' Both halves of the UNION ALL pad with NULLs to the same nine columns. SORTNO 0 marks
            ' the advance row and 1 marks each settlement, so ORDER BY SORTNO puts the advance
            ' first and its bills after it by BILLDATE. For example, an advance with two settled
            ' bills gives three rows. Both halves filter on mhCode, so an advance of another
            ' hospital returns no rows.
            Return DataAccess.GetDataTable("SELECT 0 AS SORTNO, AR_NO, ARD_DATE, ARN_AMOUNT, ARN_REFUND, NULL AS BILLTYPE, NULL AS BILLNO, NULL AS BILLDATE, NULL AS OAC_AMOUNT " &
                "FROM OPADVANCE WHERE AR_SLNO = @arSlno AND MH_CODE = @mhCode " &
                "UNION ALL SELECT 1, NULL, NULL, NULL, NULL, OPADVANCESETTLE.OAC_BILLTYPE, OPADVANCESETTLE.OAC_BILLNO, OPADVANCESETTLE.OAD_BILLDATE, OPADVANCESETTLE.OAC_AMOUNT " &
                "FROM OPADVANCESETTLE JOIN OPADVANCE ON OPADVANCE.AR_SLNO = OPADVANCESETTLE.AR_SLNO WHERE OPADVANCE.AR_SLNO = @arSlno AND OPADVANCE.MH_CODE = @mhCode " &
                "ORDER BY SORTNO, BILLDATE", "@arSlno", arSlno, "@mhCode", mhCode)
        End Function
    End Class
End Namespace
