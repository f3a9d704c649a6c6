Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' Looks up users by name within one hospital.
    ''' </summary>
    Public Class VisitBLL
        ''' <summary>The hospital's users whose name holds the word.</summary>
        Public Function GetUser(ByVal sWord As String, ByVal mhCode As String, ByVal usCode As String) As DataTable
            ' Both the name and the word are upper-cased, so the match is a case-insensitive
            ' substring test, and results are sorted by name.
            Return DataAccess.GetDataTable("SELECT USC_NAME, US_CODE FROM USERS WHERE MH_CODE = @mhCode AND UPPER(USC_NAME) LIKE '%' || UPPER(@word) || '%' ORDER BY USC_NAME", "@mhCode", mhCode, "@word", sWord)
        End Function
    End Class
End Namespace
