' Streams a stored document to the browser after checking that the current user can reach it,
' choosing the query from the session's document type. Page_Load sends folder and password-list
' documents to ViewPasswordListDocument and all other documents to ViewPasswordDocument. Both
' methods read the document ID and the audit details from session values that must already be set.
' Each writes an audit entry, then sends the file inline or as a download, depending on the MIME
' type of its name.
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Web
Imports System.Web.Configuration
Imports System.Web.MimeMapping
Imports Passwordstate

Public Class passwords_documents_viewdocument
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Runs only on the first request, not on postbacks. A missing or unknown DocumentType falls
    ''' through to the password-record path.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            If Session("DocumentType") = "Folder" Or Session("DocumentType") = "PasswordList" Then
                ViewPasswordListDocument()
            Else
                ViewPasswordDocument()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The query returns no rows when the user lacks access, so the row count doubles as the
    ''' permission check.
    ''' </summary>
    Sub ViewPasswordListDocument()
        Dim _DataTable As DataTable

        Dim _DocumentID As String = CType(Session("DocumentID"), String)

        _DataTable = Document.QueryPasswordListDocument(_DocumentID)

        If _DataTable.Rows.Count = 0 Then
            ' User does not have access to this particular document, so redirect to the record not found page
            System.Web.HttpContext.Current.Session("FunctionCall") = "Page = " & Page.Request.Url.AbsolutePath & ", Method = " & MethodBase.GetCurrentMethod().Name
            ' Passing False does not end the response, so execution continues to the Dispose call
            ' below.
            Response.Redirect("/error/recordnotfound.aspx", False)
        Else

            Dim contentType As String

            For Each _Row As DataRow In _DataTable.Rows

                ' The two branches differ only in the word Folder or Password List in the audit
                ' text. Both pass 0 as the password ID because these documents belong to the list
                ' and not to a record.
                If Session("DocumentType") = "Folder" Then
                    Audit.AddAuditing("Document Viewed", System.Web.HttpContext.Current.Session("FirstName") & " " & System.Web.HttpContext.Current.Session("Surname") & " (" & System.Web.HttpContext.Current.Session("UserID") & ") viewed the document '" & _Row("DocumentName") & "' from the Folder '" & Session("PasswordList") & "'.", CType(Session("PasswordListID"), Integer), 0)
                Else
                    Audit.AddAuditing("Document Viewed", System.Web.HttpContext.Current.Session("FirstName") & " " & System.Web.HttpContext.Current.Session("Surname") & " (" & System.Web.HttpContext.Current.Session("UserID") & ") viewed the document '" & _Row("DocumentName") & "' from the Password List '" & Session("PasswordList") & "'.", CType(Session("PasswordListID"), Integer), 0)
                End If

                ' Open the Word, Excel or PDF document in the browser window
                Response.Clear
                ' Buffering with a cleared response lets the headers below be set before any body
                ' bytes go out.
                Response.Buffer = True
                Response.AppendHeader("X-Content-Type-Options", "nosniff")
                ' The sandbox policy makes the browser treat an inline document as coming from an
                ' opaque origin, and nosniff keeps it from second-guessing the declared type.
                Response.AppendHeader("Content-Security-Policy", "sandbox")

                ' The type is looked up from the file name's extension; for example, "report.pdf"
                ' maps to "application/pdf".
                contentType = GetMimeMapping(_Row("DocumentName").ToString())

                ' A non-empty type is shown in the browser window; otherwise the file is offered
                ' as an attachment with its stored name.
                If contentType <> "" Then
                    Response.ContentType = contentType
                    Response.AppendHeader("Content-Disposition", "inline; filename=""" + _Row("DocumentName") + """")
                Else
                    Response.AppendHeader("Content-Disposition", "attachment; filename=""" + _Row("DocumentName") + """")
                End If

                ' The content column is text, so it is turned into bytes with Encoding.Default
                ' before it is written.
                Response.BinaryWrite(System.Text.Encoding.Default.GetBytes(_Row("DocumentContent")))

                ' Response.End sends the buffered output and stops page processing at this point.
                Response.End

                Response.Flush()
            Next
        End If

        _DataTable.Dispose()
    End Sub

    ''' <summary>
    ''' Same flow as ViewPasswordListDocument, but the query and audit entry are tied to a single
    ''' password record.
    ''' </summary>
    Sub ViewPasswordDocument()
        Dim _DataTable As DataTable

        Dim _DocumentID As String = CType(Session("DocumentID"), String)

        _DataTable = Document.QueryPasswordDocument(_DocumentID)

        If _DataTable.Rows.Count = 0 Then
            ' User does not have access to this particular document, so redirect to the record not found page
            System.Web.HttpContext.Current.Session("FunctionCall") = "Page = " & Page.Request.Url.AbsolutePath & ", Method = " & MethodBase.GetCurrentMethod().Name
            Response.Redirect("/error/recordnotfound.aspx", False)
        Else

            Dim contentType As String

            For Each _Row As DataRow In _DataTable.Rows

                ' The audit entry records both the list ID and the password ID from session.
                Audit.AddAuditing("Document Viewed", System.Web.HttpContext.Current.Session("FirstName") & " " & System.Web.HttpContext.Current.Session("Surname") & " (" & System.Web.HttpContext.Current.Session("UserID") & ") viewed the document '" & _Row("DocumentName") & "' for the Password record '" & Session("Title") & "' (" & Session("PasswordList") & ").", CType(Session("PasswordListID"), Integer), CType(Session("PasswordID"), Integer))

                Response.Clear
                Response.Buffer = True
                Response.AppendHeader("X-Content-Type-Options", "nosniff")
                Response.AppendHeader("Content-Security-Policy", "sandbox")

                contentType = GetMimeMapping(_Row("DocumentName").ToString())

                If contentType <> "" Then
                    Response.ContentType = contentType
                    Response.AppendHeader("Content-Disposition", "inline; filename=""" + _Row("DocumentName") + """")
                Else
                    Response.AppendHeader("Content-Disposition", "attachment; filename=""" + _Row("DocumentName") + """")
                End If

                Response.BinaryWrite(System.Text.Encoding.Default.GetBytes(_Row("DocumentContent")))

                Response.End

                Response.Flush()

            Next
        End If

        ' This also runs after the redirect path, because that redirect does not stop execution.
        _DataTable.Dispose()
    End Sub
End Class
