Namespace Cylaza.Mediware.CAS.Domain
    Public Class OPAdvanceBLL
        Public Function GetCounter(ByVal mhCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT CN_CODE, CNC_DESC FROM COUNTERMASTER WHERE MH_CODE = @mhCode ORDER BY CNC_DESC", "@mhCode", mhCode)
        End Function

        Public Function GetOPD(ByVal counterCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT O.OPDC_DESC, C.OPDC_CODE, C.BL_CODE FROM COUNTERMASTER C JOIN OPDMASTER O ON O.OPDC_CODE = C.OPDC_CODE WHERE C.CN_CODE = @counterCode", "@counterCode", counterCode)
        End Function

        Public Function GetBillDetailsOfAdvance(ByVal arSlno As String, ByVal mhCode As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
