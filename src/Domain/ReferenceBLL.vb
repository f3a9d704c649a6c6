Namespace Cylaza.Mediware.CAS.Domain
    Public Class ReferenceBLL
    End Class
End Namespace
