Namespace Cylaza.Mediware.CAS.Domain
    Public Class OPPettyCashBLL
        ''' <summary>The active doctors, one row a hospital they work in (DOCTOR_MULTI), meeting the page's condition (a whole condition, without a leading "and"), by name.</summary>
        Public Function GetDoctorList(ByVal condition As String) As DataTable
            Return DataAccess.GetDataTable("SELECT DOCTOR.DOC_NAME, DOCTOR.DO_CODE FROM DOCTOR JOIN DOCTOR_MULTI ON DOCTOR_MULTI.DO_CODE = DOCTOR.DO_CODE" & _
                " WHERE (" & condition & ") AND DOCTOR.DOC_STATUS = 'Y' ORDER BY DOCTOR.DOC_NAME")
        End Function
    End Class
End Namespace
