Namespace Cylaza.Mediware.CAS.Domain
    Public Class OPAdvanceBLL
        Public Function GetCounter(ByVal mhCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetOPD(ByVal counterCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetBillDetailsOfAdvance(ByVal arSlno As String, ByVal mhCode As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
