Namespace Cylaza.Mediware.CAS.Domain
    Public Class PatientBLL
        ''' <summary>The stored form of a typed patient number: patient numbers are kept trimmed and in capitals.</summary>
        Public Function PatientNumberConvert(ByVal ptNo As String) As String
            Return Convert.ToString(ptNo).Trim().ToUpperInvariant()
        End Function

        Public Function GetPatientById(ByVal ptNo As String, ByVal ipNo As String, ByVal opNo As String, ByVal mrdNo As String, ByVal mobile As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
