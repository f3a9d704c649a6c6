Namespace Cylaza.Mediware.CAS.Domain
    Public Class PatientBLL
        Public Function PatientNumberConvert(ByVal ptNo As String) As String
            Throw New NotImplementedException()
        End Function

        Public Function GetPatientById(ByVal ptNo As String, ByVal ipNo As String, ByVal opNo As String, ByVal mrdNo As String, ByVal mobile As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
