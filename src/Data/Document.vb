Namespace Passwordstate

    ''' <summary>
    ''' Reads a stored document for the signed-in user (Session("UserID")). A row comes back only
    ''' when the user holds a permission on the document's password list.
    ''' </summary>
    Public Class Document

        ''' <summary>
        ''' A document attached to a folder or password list: it has no password record (PasswordID 0).
        ''' </summary>
        Public Shared Function QueryPasswordListDocument(ByVal DocumentID As String) As DataTable
            Return QueryDocument(DocumentID, "d.PasswordID = 0")
        End Function

        ''' <summary>
        ''' A document attached to a password record.
        ''' </summary>
        Public Shared Function QueryPasswordDocument(ByVal DocumentID As String) As DataTable
            Return QueryDocument(DocumentID, "d.PasswordID <> 0")
        End Function

        Private Shared Function QueryDocument(ByVal DocumentID As String, ByVal Kind As String) As DataTable
            Dim _DataTable As New DataTable

            Using _Connection As System.Data.Common.DbConnection = Database.OpenConnection()
                Using _Command As System.Data.Common.DbCommand = _Connection.CreateCommand()
                    _Command.CommandText = "SELECT d.DocumentName, d.DocumentContent FROM Documents d WHERE d.DocumentID = @DocumentID AND " & Kind & " AND EXISTS (SELECT 1 FROM Permissions p WHERE p.PasswordListID = d.PasswordListID AND p.UserID = @UserID)"
                    Database.AddParameter(_Command, "@DocumentID", DocumentID)
                    Database.AddParameter(_Command, "@UserID", System.Web.HttpContext.Current.Session("UserID"))
                    _DataTable.Load(_Command.ExecuteReader())
                End Using
            End Using

            Return _DataTable
        End Function
    End Class
End Namespace
