Namespace Cylaza.Mediware.CAS.Domain
    Public Class OPVisitCloseBLL
        Public Function GetBillDetails(ByVal vscSlno As String, ByVal ptNo As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
