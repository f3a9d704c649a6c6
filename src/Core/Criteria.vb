Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>Selection criteria for a Retrieve; an empty one selects every row.</summary>
    Public Class Criteria
    End Class
End Namespace
