Namespace Cylaza.Mediware.CAS.Domain
    Public Class PatientBLL
        ''' <summary>The stored form of a typed patient number: patient numbers are kept trimmed and in capitals.</summary>
        Public Function PatientNumberConvert(ByVal ptNo As String) As String
            Return Convert.ToString(ptNo).Trim().ToUpperInvariant()
        End Function

        ''' <summary>The patient of the number, with the salutation's alias as PTC_TITLE and the photo file name as PatientPhoto.</summary>
        Public Function GetPatientById(ByVal ptNo As String, ByVal ipNo As String, ByVal opNo As String, ByVal mrdNo As String, ByVal mobile As String) As DataTable
            Return DataAccess.GetDataTable("SELECT PATIENT.PT_NO, SALUTATION.SAC_ALIAS AS PTC_TITLE, PATIENT.PTC_PTNAME, PATIENT.PTC_SEX, PATIENT.PTD_DOB, PATIENT.PTC_MOBILE, " &
                "PATIENT.PTN_YEARAGE, PATIENT.PTN_MONTHAGE, PATIENT.PTN_DAYAGE, PATIENT.PTC_PATIENTIMAGENAME AS PatientPhoto " &
                "FROM PATIENT LEFT JOIN SALUTATION ON SALUTATION.SA_CODE = PATIENT.SA_CODE WHERE PATIENT.PT_NO = @ptNo", "@ptNo", PatientNumberConvert(ptNo))
        End Function
    End Class
End Namespace
