Namespace Cylaza.Mediware.CAS.Domain
    Public Class BillDtlBLL
    End Class
End Namespace
