Namespace Cylaza.Mediware.CAS.Domain
    Public Class HospitalBLL

        ''' <summary>The hospital rows, in code order.</summary>
        Public Function Retrieve(ByVal criteria As Criteria) As List(Of HospitalDto)
            Dim hospitals As New List(Of HospitalDto)
            For Each row As DataRow In DataAccess.GetDataTable("SELECT MHN_DECIMAL FROM HOSPITAL ORDER BY MH_CODE").Rows
                hospitals.Add(New HospitalDto With {.HospitalDecimal = CInt(row("MHN_DECIMAL"))})
            Next
            Return hospitals
        End Function

        Public Function GetTaxes(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
