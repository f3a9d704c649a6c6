' Stand-in for the product's sign-in page, which is not among these files. It is not the real
' sign-in: it asks for no password. Given a UserCode found in USERS it puts UserCode and UserName
' into the session, as the real sign-in does; an unknown code leaves the session as it was.
' web.config maps /SignIn.aspx to it.
Public Class SignInStub
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        Dim users As DataTable = DataAccess.GetDataTable("SELECT US_CODE, USC_NAME FROM USERS WHERE US_CODE = @code", "@code", context.Request("UserCode"))
        context.Response.ContentType = "text/plain"
        If users.Rows.Count = 0 Then
            context.Response.Write("Unknown user.")
            Return
        End If
        context.Session("UserCode") = users.Rows(0)("US_CODE").ToString()
        context.Session("UserName") = users.Rows(0)("USC_NAME").ToString()
        context.Response.Write("Signed in.")
    End Sub
End Class
