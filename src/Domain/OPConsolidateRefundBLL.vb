Namespace Cylaza.Mediware.CAS.Domain
    Public Class OPConsolidateRefundBLL
        ''' <summary>The refunds of a day, narrowed by refund number and patient number when they are given.</summary>
        Public Function searchRefund(ByVal refundDate As Date, ByVal rfNo As String, ByVal ptNo As String) As DataTable
            ' TRUNC drops the time of ROD_DATE, and refundDate.Date binds midnight, so a refund at
            ' any hour of that day matches.
            Dim sql As String = "SELECT OPBILLMAST.OP_NO AS BillNo, OPREFUND.RO_NO, OPREFUND.ROC_SLNO, OPREFUND.ROD_DATE, OPREFUND.ROC_CACR, OPBILLMAST.PT_NO, " &
                "SALUTATION.SAC_ALIAS, PATIENT.PTC_PTNAME, OPREFUND.RON_NETAMT, OPREFUND.ROC_CANCEL " &
                "FROM OPREFUND JOIN OPBILLMAST ON OPBILLMAST.OPC_SLNO = OPREFUND.OPC_SLNO JOIN PATIENT ON PATIENT.PT_NO = OPBILLMAST.PT_NO " &
                "LEFT JOIN SALUTATION ON SALUTATION.SA_CODE = PATIENT.SA_CODE " &
                "WHERE TRUNC(OPREFUND.ROD_DATE) = @refundDate"
            ' Convert.ToString turns Nothing into "", so a null or blank refund number adds no
            ' filter; the trimmed text is what gets bound.
            If Convert.ToString(rfNo).Trim() <> "" Then sql &= " AND OPREFUND.RO_NO = @rfNo"
            ' The patient filter is added only for a non-blank number. It binds
            ' PatientNumberConvert's trimmed, upper-case form, so " op12 " matches "OP12".
            If Convert.ToString(ptNo).Trim() <> "" Then sql &= " AND OPBILLMAST.PT_NO = @ptNo"
            Return DataAccess.GetDataTable(sql & " ORDER BY OPREFUND.ROD_DATE, OPREFUND.RO_NO", "@refundDate", refundDate.Date, "@rfNo", Convert.ToString(rfNo).Trim(), "@ptNo", New PatientBLL().PatientNumberConvert(ptNo))
        End Function
    End Class
End Namespace
