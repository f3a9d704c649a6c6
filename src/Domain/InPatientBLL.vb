Namespace Cylaza.Mediware.CAS.Domain
    Public Class InPatientBLL
    End Class
End Namespace
