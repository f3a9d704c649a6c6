Namespace Cylaza.Mediware.CAS.Domain
    Public Class VisitBLL
        ''' <summary>The hospital's users whose name holds the word, just the one user when usCode is given.</summary>
        Public Function GetUser(ByVal sWord As String, ByVal mhCode As String, ByVal usCode As String) As DataTable
            Dim sql As String = "SELECT USC_NAME, US_CODE FROM USERS WHERE MH_CODE = @mhCode AND UPPER(USC_NAME) LIKE '%' || UPPER(@word) || '%'"
            If Not String.IsNullOrEmpty(usCode) Then sql &= " AND US_CODE = @usCode"
            Return DataAccess.GetDataTable(sql & " ORDER BY USC_NAME", "@mhCode", mhCode, "@word", sWord, "@usCode", usCode)
        End Function
    End Class
End Namespace
