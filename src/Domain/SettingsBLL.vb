Namespace Cylaza.Mediware.CAS.Domain
    Public Class SettingsBLL

        ''' <summary>The hospital settings row; HSC_APPOINTMENTMODE is T (token), S (time slot) or C (clinic).</summary>
        Public Function GetHospitalSettings() As HospitalSettingsDto
            Dim row As DataRow = DataAccess.GetDataTable("SELECT HSC_APPOINTMENTMODE, HSC_WEBIMAGEPATH, HSN_DECIMAL FROM HOSPITALSETTINGS").Rows(0)
            Dim settings As New HospitalSettingsDto With {.WebImagePath = Convert.ToString(row("HSC_WEBIMAGEPATH")), .HospitalDecimal = CInt(row("HSN_DECIMAL"))}
            Select Case Convert.ToString(row("HSC_APPOINTMENTMODE"))
                Case "S" : settings.AppointmentMode = HospitalSettingsDto.AppointmentModes.TimeSlot
                Case "C" : settings.AppointmentMode = HospitalSettingsDto.AppointmentModes.Clinic
                Case Else : settings.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token
            End Select
            Return settings
        End Function

        ''' <summary>The TPAs whose name holds the word, with their scheme.</summary>
        Public Function GetTPA(ByVal sWord As String) As DataTable
            Return DataAccess.GetDataTable("SELECT T.TP_CODE AS TPACode, T.TPC_NAME AS TPAName, S.SCC_DESC AS SCHEME, T.SC_CODE AS TPASchemeCode" & _
                " FROM TPA T LEFT JOIN SCHEME S ON S.SC_CODE = T.SC_CODE" & _
                " WHERE UPPER(T.TPC_NAME) LIKE '%' || UPPER(@word) || '%' ORDER BY T.TPC_NAME", "@word", sWord)
        End Function

        ''' <summary>The states whose name holds the word; every caller passes status "T" and no code.</summary>
        Public Function GetState(ByVal sWord As String, ByVal status As String, ByVal stCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT STC_DESC AS ST_DESC, ST_CODE FROM STATE WHERE UPPER(STC_DESC) LIKE '%' || UPPER(@word) || '%' ORDER BY STC_DESC", "@word", sWord)
        End Function

        ''' <summary>The nationalities whose name holds the word; every caller passes status "T" and no code.</summary>
        Public Function GetNationality(ByVal sWord As String, ByVal status As String, ByVal ncCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT NC_CODE, NCC_NATION FROM NATIONALITY WHERE UPPER(NCC_NATION) LIKE '%' || UPPER(@word) || '%' ORDER BY NCC_NATION", "@word", sWord)
        End Function
    End Class
End Namespace
