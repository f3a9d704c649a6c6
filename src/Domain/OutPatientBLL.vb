Namespace Cylaza.Mediware.CAS.Domain
    Public Class OutPatientBLL
    End Class
End Namespace
