Namespace Passwordstate

    ''' <summary>
    ''' Writes entries to the Auditing table.
    ''' </summary>
    Public Class Audit

        ''' <summary>
        ''' AddAuditing runs on a connection of its own from Database.OpenConnection, so the row
        ''' does not depend on any connection the caller holds, and both Using blocks dispose the
        ''' command and connection even if ExecuteNonQuery throws.
        ''' </summary>
        Public Shared Sub AddAuditing(ByVal Activity As String, ByVal Description As String, ByVal PasswordListID As Integer, ByVal PasswordID As Integer)
            Using _Connection As System.Data.Common.DbConnection = Database.OpenConnection()
                Using _Command As System.Data.Common.DbCommand = _Connection.CreateCommand()
                    ' All four values are bound as named parameters rather than joined into the
                    ' SQL text.
                    _Command.CommandText = "INSERT INTO Auditing (Activity, Description, PasswordListID, PasswordID) VALUES (@Activity, @Description, @PasswordListID, @PasswordID)"
                    Database.AddParameter(_Command, "@Activity", Activity)
                    Database.AddParameter(_Command, "@Description", Description)
                    Database.AddParameter(_Command, "@PasswordListID", PasswordListID)
                    Database.AddParameter(_Command, "@PasswordID", PasswordID)
                    _Command.ExecuteNonQuery()
                End Using
            End Using
        End Sub
    End Class
End Namespace
