Namespace Cylaza.Mediware.CAS.Domain
    Public Class OPPettyCashBLL
        Public Function GeDoctorList(ByVal condition As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
