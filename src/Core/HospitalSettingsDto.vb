Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>The hospital's settings row (HOSPITALSETTINGS).</summary>
    Public Class HospitalSettingsDto
        ''' <summary>How appointments are given: by token number, by time slot, or by clinic.</summary>
        Public Enum AppointmentModes
            Token
            TimeSlot
            Clinic
        End Enum

        Public Property AppointmentMode As AppointmentModes
        ''' <summary>Base URL of the web image folder; patient photos lie under its PatientPhoto folder.</summary>
        Public Property WebImagePath As String
        Public Property HospitalDecimal As Integer
    End Class
End Namespace
