Namespace Cylaza.Mediware.CAS.Domain
    Public Class PackagebookingBLL
        Public Function get_packbookdata(ByVal hoCode As String, ByVal bookingDate As Date) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
