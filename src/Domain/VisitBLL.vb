Namespace Cylaza.Mediware.CAS.Domain
    Public Class VisitBLL
        Public Function GetUser(ByVal sWord As String, ByVal mhCode As String, ByVal usCode As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
