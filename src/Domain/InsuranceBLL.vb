Namespace Cylaza.Mediware.CAS.Domain
    Public Class InsuranceBLL
        ''' <summary>The hospital's counters.</summary>
        Public Function GetCounters(ByVal mhCode As String) As DataTable
            ' Hands the call to OPAdvanceBLL.GetCounter, so the rows are its CN_CODE and CNC_DESC,
            ' by description.
            Return New OPAdvanceBLL().GetCounter(mhCode)
        End Function
    End Class
End Namespace
