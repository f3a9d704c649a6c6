Namespace Cylaza.Mediware.CAS.Domain
    Public Class OpConsultBLL
        Public Function OProoms(ByVal hoCode As String, ByVal opdCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPatDocDetails(ByVal roomCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function Pat_details(ByVal ptNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function doc_details(ByVal doCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetOutPatientListconsulting(ByVal doCode As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal userCode As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
