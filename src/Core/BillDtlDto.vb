Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>A bill line; OP_Search declares one and does not use it.</summary>
    Public Class BillDtlDto
    End Class
End Namespace
