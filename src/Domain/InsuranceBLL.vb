Namespace Cylaza.Mediware.CAS.Domain
    Public Class InsuranceBLL
        ''' <summary>The hospital's counters.</summary>
        Public Function GetCounters(ByVal mhCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT CN_CODE, CNC_DESC FROM COUNTERMASTER WHERE MH_CODE = @mhCode ORDER BY CNC_DESC", "@mhCode", mhCode)
        End Function
    End Class
End Namespace
