''' <summary>
''' Goes through the site that ./start serves: the sign-in stand-in fills the session, then the
''' page answers. Each test adds its own rows to the site's database.
''' </summary>
Public Class ViewDocumentTests

    ''' <summary>
    ''' This must match the address where ./start serves the site.
    ''' </summary>
    Private Const Site As String = "http://127.0.0.1:8080"
    Private Const NotFound As String = "/error/recordnotfound.aspx"

    ''' <summary>
    ''' Walks four directories up from the test binary to the site's App_Data database, so rows
    ''' added here are the ones the running site reads.
    ''' </summary>
    Private Shared ReadOnly DatabasePath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "src", "App_Data", "passwords.db")

    ''' <summary>
    ''' Every statement, inserts included, is read through a reader into a DataTable, so a trailing
    ''' SELECT in the same text can hand back a value.
    ''' </summary>
    Private Function Execute(ByVal Sql As String, ParamArray Values() As Object) As DataTable
        Using _Connection As DbConnection = DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateConnection()
            _Connection.ConnectionString = "Data Source=" & DatabasePath
            _Connection.Open()
            Using _Command As DbCommand = _Connection.CreateCommand()
                _Command.CommandText = Sql
                ' Values are bound by position: Execute(sql, ListID, PasswordID, Name) binds
                ' @p0=ListID, @p1=PasswordID and @p2=Name.
                For i As Integer = 0 To Values.Length - 1
                    Dim _Parameter As DbParameter = _Command.CreateParameter()
                    _Parameter.ParameterName = "@p" & i
                    _Parameter.Value = Values(i)
                    _Command.Parameters.Add(_Parameter)
                Next
                Dim _DataTable As New DataTable
                _DataTable.Load(_Command.ExecuteReader())
                Return _DataTable
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Stores a document on a new list, which user 5 may see when Permitted; returns the query
    ''' fields DocumentID and PasswordListID, and the list's id in ListID.
    ''' </summary>
    Private Function AddDocument(ByVal PasswordID As Integer, ByVal Name As String, ByVal Permitted As Boolean, ByRef ListID As Integer) As String
        ' The new list id is one more than the largest in Documents, or 1 on an empty table, so
        ' each test works on a list no earlier document row uses.
        ListID = CInt(Execute("SELECT IFNULL(MAX(PasswordListID), 0) + 1 FROM Documents").Rows(0)(0))
        ' The content is "content of " plus the name, which the tests compare with the body;
        ' last_insert_rowid returns the new DocumentID.
        Dim _DocumentID As Object = Execute("INSERT INTO Documents (PasswordListID, PasswordID, DocumentName, DocumentContent) VALUES (@p0, @p1, @p2, 'content of ' || @p2); SELECT last_insert_rowid()", ListID, PasswordID, Name).Rows(0)(0)
        ' The grant is only for user 5, the UserID that View signs in as.
        If Permitted Then Execute("INSERT INTO Permissions (UserID, PasswordListID) VALUES (5, @p0)", ListID)
        ' Returns fragments with a leading "&" to append to a query; DocumentID 7 on list 3 gives
        ' "&DocumentID=7&PasswordListID=3".
        Return "&DocumentID=" & _DocumentID & "&PasswordListID=" & ListID
    End Function

    ''' <summary>
    ''' A Description of Nothing expects no audit rows for the list; otherwise exactly one "Document
    ''' Viewed" row is expected.
    ''' </summary>
    Private Sub AssertAudited(ByVal ListID As Integer, ByVal Description As String, ByVal PasswordID As Long)
        Dim _Audits As DataTable = Execute("SELECT Activity, Description, PasswordID FROM Auditing WHERE PasswordListID = @p0", ListID)
        Assert.Equal(If(Description Is Nothing, 0, 1), _Audits.Rows.Count)
        If Description Is Nothing Then Return
        ' PasswordID is Long so that each element matches the 64-bit integer the SQLite reader
        ' returns.
        Assert.Equal(New Object() {"Document Viewed", Description, PasswordID}, _Audits.Rows(0).ItemArray)
    End Sub

    ''' <summary>
    ''' Signs user 5 in with the given fields, then asks for the page, following no redirect.
    ''' </summary>
    Private Function View(ByVal Query As String) As HttpResponseMessage
        ' A new cookie container gives each view its own session, and with redirects off the
        ' responses can be inspected directly.
        Dim _Client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer(), .AllowAutoRedirect = False})
        ' These fixed fields surface in the audit text, as in "Ann Lee (5) … 'Ops'".
        Dim _SignIn As HttpResponseMessage = _Client.GetAsync(Site & "/signin.ashx?UserID=5&FirstName=Ann&Surname=Lee&PasswordList=Ops" & Query).Result
        ' Follows the sign-in redirect by hand on the same client, so the session cookie is sent
        ' with it.
        Return _Client.GetAsync(Site & _SignIn.Headers.Location.OriginalString).Result
    End Function

    ''' <summary>
    ''' A refusal is a 302 redirect to NotFound, not an error status.
    ''' </summary>
    Private Sub AssertRefused(ByVal Query As String)
        Dim _Response As HttpResponseMessage = View(Query)
        Assert.Equal(HttpStatusCode.Found, _Response.StatusCode)
        Assert.Equal(NotFound, _Response.Headers.Location.OriginalString)
    End Sub

    <Fact>
    Public Sub FolderDocumentIsSentWithHeadersAndAudited()
        Dim _ListID As Integer
        Dim _Response As HttpResponseMessage = View("&DocumentType=Folder" & AddDocument(0, "notes.txt", True, _ListID))

        Assert.Equal("content of notes.txt", _Response.Content.ReadAsStringAsync().Result)
        Assert.Equal({"nosniff"}, _Response.Headers.GetValues("X-Content-Type-Options"))
        Assert.Equal({"sandbox"}, _Response.Headers.GetValues("Content-Security-Policy"))
        Assert.Equal("text/plain", _Response.Content.Headers.ContentType.MediaType)
        Assert.Equal({"inline; filename=""notes.txt"""}, _Response.Content.Headers.GetValues("Content-Disposition"))
        ' The description reads "FirstName Surname (UserID)", then the DocumentType, then the list
        ' name; folder documents audit PasswordID 0.
        AssertAudited(_ListID, "Ann Lee (5) viewed the document 'notes.txt' from the Folder 'Ops'.", 0)
    End Sub

    <Fact>
    Public Sub PasswordListDocumentIsSentAndAudited()
        Dim _ListID As Integer
        Dim _Response As HttpResponseMessage = View("&DocumentType=PasswordList" & AddDocument(0, "list.pdf", True, _ListID))

        Assert.Equal("content of list.pdf", _Response.Content.ReadAsStringAsync().Result)
        ' The DocumentType PasswordList is written as "Password List" in the audit text.
        AssertAudited(_ListID, "Ann Lee (5) viewed the document 'list.pdf' from the Password List 'Ops'.", 0)
    End Sub

    <Fact>
    Public Sub PasswordRecordDocumentIsSentAndAudited()
        Dim _ListID As Integer
        Dim _Response As HttpResponseMessage = View("&DocumentType=Password&PasswordID=42&Title=Root" & AddDocument(42, "record.txt", True, _ListID))

        Assert.Equal("content of record.txt", _Response.Content.ReadAsStringAsync().Result)
        ' Record documents use a different wording, "for the Password record 'Title' (list)", and
        ' audit PasswordID 42.
        AssertAudited(_ListID, "Ann Lee (5) viewed the document 'record.txt' for the Password record 'Root' (Ops).", 42)
    End Sub

    <Fact>
    Public Sub DocumentWithoutPermissionOrIdIsRefusedAndNotAudited()
        Dim _ListID As Integer
        ' The document exists but user 5 has no permission row for its list.
        AssertRefused("&DocumentType=Folder" & AddDocument(0, "secret.txt", False, _ListID))
        ' No DocumentID is given at all.
        AssertRefused("&DocumentType=Folder&PasswordListID=" & _ListID)

        AssertAudited(_ListID, Nothing, 0)
        ' Checks that the refusal target page itself answers 200.
        Assert.Equal(HttpStatusCode.OK, New HttpClient().GetAsync(Site & NotFound).Result.StatusCode)
    End Sub

    <Fact>
    Public Sub DocumentAskedForAsTheOtherKindIsRefused()
        Dim _ListID, _RecordListID As Integer
        ' A list document (PasswordID 0) asked for as a Password record, and a record document
        ' asked for as a Folder, are both refused despite the permission.
        AssertRefused("&DocumentType=Password&PasswordID=42" & AddDocument(0, "list.txt", True, _ListID))
        AssertRefused("&DocumentType=Folder" & AddDocument(42, "record.txt", True, _RecordListID))

        AssertAudited(_ListID, Nothing, 0)
        AssertAudited(_RecordListID, Nothing, 0)
    End Sub
End Class
