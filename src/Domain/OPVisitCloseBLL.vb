Namespace Cylaza.Mediware.CAS.Domain
    Public Class OPVisitCloseBLL
        ''' <summary>The receipts of one visit of a patient, with the counter and the user.</summary>
        Public Function GetBillDetails(ByVal vscSlno As String, ByVal ptNo As String) As DataTable
            ' The CASE turns RPC_CACR codes into labels, and any other code gives a NULL type. The
            ' PATIENT inner join drops receipts without a patient row. The USERS left join keeps
            ' receipts with no user, with a NULL USC_NAME. Both the visit and the patient must
            ' match.
            Return DataAccess.GetDataTable("SELECT OPRECEIPT.PT_NO, PATIENT.PTC_PTNAME AS pt_ptname, " &
                "CASE OPRECEIPT.RPC_CACR WHEN 'C' THEN 'Cash' WHEN 'R' THEN 'Credit' WHEN 'O' THEN 'OP Credit' WHEN 'M' THEN 'Complimentary' END AS type, " &
                "OPRECEIPT.RP_NO, OPRECEIPT.RPD_DATE, OPRECEIPT.RPC_COUNTER AS COUNTER, OPRECEIPT.RPN_NETAMT AS NETAMT, OPRECEIPT.RPC_INSURED AS insured, USERS.USC_NAME " &
                "FROM OPRECEIPT JOIN PATIENT ON PATIENT.PT_NO = OPRECEIPT.PT_NO LEFT JOIN USERS ON USERS.US_CODE = OPRECEIPT.US_CODE " &
                "WHERE OPRECEIPT.VSC_SLNO = @vscSlno AND OPRECEIPT.PT_NO = @ptNo ORDER BY OPRECEIPT.RPD_DATE, OPRECEIPT.RP_NO", "@vscSlno", vscSlno, "@ptNo", ptNo)
        End Function
    End Class
End Namespace
