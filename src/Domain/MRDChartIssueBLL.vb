Namespace Cylaza.Mediware.CAS.Domain
    Public Class MRDChartIssueBLL
        Public Function GetOutlet(ByVal condition As String, ByVal allOutlets As Boolean) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
