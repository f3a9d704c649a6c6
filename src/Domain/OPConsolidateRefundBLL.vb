Namespace Cylaza.Mediware.CAS.Domain
    Public Class OPConsolidateRefundBLL
        Public Function searchRefund(ByVal refundDate As Date, ByVal rfNo As String, ByVal ptNo As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
