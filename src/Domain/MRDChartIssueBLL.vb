Namespace Cylaza.Mediware.CAS.Domain
    Public Class MRDChartIssueBLL
        ''' <summary>The outlets meeting the page's condition (a whole condition, without a leading "and"), the active ones only unless allOutlets, by name.</summary>
        Public Function GetOutlet(ByVal condition As String, ByVal allOutlets As Boolean) As DataTable
            Dim sql As String = "SELECT OUTLET.OUC_DESC, OUTLET.OU_CODE FROM OUTLET WHERE (" & condition & ")"
            If Not allOutlets Then sql &= " AND OUTLET.OUC_ACTIVE = 'Y'"
            Return DataAccess.GetDataTable(sql & " ORDER BY OUTLET.OUC_DESC")
        End Function
    End Class
End Namespace
