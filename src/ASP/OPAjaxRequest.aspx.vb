' Sets up the page at "~/OP/OPAjaxRequest.aspx", which adds no controls of its own and hands each
' request to PFAjaxRequest. The constructor builds the list of the page's two files once and keeps
' it in shared fields, and FrameworkInitialize attaches that list to every instance.
Namespace ASP
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class op_opajaxrequest_aspx
        Inherits PFAjaxRequest

        Private Shared __initialized As Boolean
        Private Shared __fileDependencies As Object

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/OP/OPAjaxRequest.aspx"
            If Not __initialized Then
                Dim dependencies(1) As String
                dependencies(0) = "~/OP/OPAjaxRequest.aspx"
                dependencies(1) = "~/OP/OPAjaxRequest.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' ScriptTimeout is counted in seconds, so 30000000 allows about 347 days (30000000 /
            ' 86400).
            Server.ScriptTimeout = 30000000
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                ' False stops handlers such as Page_Load from being wired up by name.
                Return False
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As op_opajaxrequest_aspx)
            InitializeCulture()
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            Me.__BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
            ' Request values are checked for dangerous input when they are first read.
            Me.Request.ValidateInput()
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return 5381
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
