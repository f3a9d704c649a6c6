Namespace Cylaza.Mediware.CAS.Domain
    Public Class HospitalBLL

        ''' <summary>The hospital rows, in code order.</summary>
        Public Function Retrieve(ByVal criteria As Criteria) As List(Of HospitalDto)
            ' Builds one HospitalDto per HOSPITAL row, in MH_CODE order; a table with no rows
            ' gives an empty list.
            Dim hospitals As New List(Of HospitalDto)
            For Each row As DataRow In DataAccess.GetDataTable("SELECT MHN_DECIMAL FROM HOSPITAL ORDER BY MH_CODE").Rows
                ' Every row needs a non-null MHN_DECIMAL, because CInt of a DBNull throws.
                hospitals.Add(New HospitalDto With {.HospitalDecimal = CInt(row("MHN_DECIMAL"))})
            Next
            Return hospitals
        End Function

        ''' <summary>The taxes whose name holds the word, by name.</summary>
        Public Function GetTaxes(ByVal sWord As String) As DataTable
            ' UPPER on both sides with % on either end makes this a case-insensitive substring
            ' match, so "vat" finds "Output VAT". A % or _ inside the word also acts as a
            ' wildcard. The aliases give callers the mixed-case column names they read.
            Return DataAccess.GetDataTable("SELECT TX_CODE AS Tx_Code, TXC_DESC AS Txc_Desc, TXN_SALPER AS Txn_Salper FROM TAXMASTER" & _
                " WHERE UPPER(TXC_DESC) LIKE '%' || UPPER(@word) || '%' ORDER BY TXC_DESC", "@word", sWord)
        End Function
    End Class
End Namespace
