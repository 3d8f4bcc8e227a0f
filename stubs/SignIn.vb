''' <summary>
''' Stand-in for the pages of the larger program that sign a user in and choose a document: it
''' copies the query-string fields below into the session, as those pages would, and redirects
''' to the document viewer. It checks no password.
''' </summary>
Public Class SignIn
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

    Private Shared ReadOnly Fields() As String = {"UserID", "FirstName", "Surname", "DocumentType", "DocumentID", "PasswordListID", "PasswordList", "PasswordID", "Title"}

    Public ReadOnly Property IsReusable As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        For Each _Field As String In Fields
            context.Session(_Field) = context.Request.QueryString(_Field)
        Next
        context.Response.Redirect("/passwords/documents/viewdocument.aspx", False)
    End Sub
End Class
