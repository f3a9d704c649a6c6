Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>A hospital row (HOSPITAL).</summary>
    Public Class HospitalDto
        Public Property HospitalDecimal As Integer
    End Class
End Namespace
