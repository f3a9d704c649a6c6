Namespace Cylaza.Mediware.CAS.Domain
    Public Class HouseKeepingBLL
        ''' <summary>The employees (EMPLOYMAST, named EMPMASTER in the page's condition) as EMPCODE and EMPNAME, in name order; the condition is appended as given (it starts with AND).</summary>
        Public Function GetEmployee(ByVal moduleCode As String, ByVal empCode As String, ByVal condition As String) As DataTable
            Dim sql As String = "SELECT EMPMASTER.EM_CODE AS EMPCODE, EMPMASTER.EMC_NAME AS EMPNAME FROM EMPLOYMAST EMPMASTER WHERE 1 = 1"
            Return DataAccess.GetDataTable(sql & condition & " ORDER BY EMPMASTER.EMC_NAME")
        End Function
    End Class
End Namespace
