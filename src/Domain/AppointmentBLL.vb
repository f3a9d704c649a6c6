Namespace Cylaza.Mediware.CAS.Domain
    Public Class AppointmentBLL
    End Class
End Namespace
