Namespace Cylaza.Mediware.CAS.Domain
    Public Class InsuranceBLL
        Public Function GetCounters(ByVal mhCode As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
