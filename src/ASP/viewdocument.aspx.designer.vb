Option Strict On
Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Namespace ASP
Public Class passwords_documents_viewdocument_aspx
    Inherits Global.passwords_documents_viewdocument
    Implements System.Web.SessionState.IRequiresSessionState

    Private Shared __initialized As Boolean

    Private Shared __fileDependencies As Object

    <DebuggerNonUserCode()>
    Public Sub New()
        Me.AppRelativeVirtualPath = "~/passwords/documents/viewdocument.aspx"
        If Not __initialized Then
            Dim dependencies(1) As String
            dependencies(0) = "~/passwords/documents/viewdocument.aspx"
            dependencies(1) = "~/passwords/documents/viewdocument.aspx.vb"
            __fileDependencies = GetWrappedFileDependencies(dependencies)
            __initialized = True
        End If
    End Sub

    Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
        Get
            Return False
        End Get
    End Property

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control3() As HtmlTitle
        Dim title As New HtmlTitle()
        Return title
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control2() As HtmlHead
        Dim head As New HtmlHead("head")
        Dim title As HtmlTitle = __BuildControl__control3()
        Dim parser As IParserAccessor = head
        parser.AddParsedSubObject(title)
        Return head
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlform1() As HtmlForm
        Dim form As New HtmlForm()
        form1 = form
        form.ID = "form1"
        Dim parser As IParserAccessor = form
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <div>" & vbCrLf & "    " & vbCrLf & "    </div>" & vbCrLf & "    "))
        Return form
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControlTree(ByVal __ctrl As passwords_documents_viewdocument_aspx)
        __ctrl.ViewStateEncryptionMode = ViewStateEncryptionMode.Always
        InitializeCulture()
        Dim head As HtmlHead
        Dim form As HtmlForm
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
        head = __BuildControl__control2()
        parser.AddParsedSubObject(head)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
        form = __BuildControlform1()
        parser.AddParsedSubObject(form)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
    End Sub

    <DebuggerNonUserCode()>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        __BuildControlTree(Me)
        AddWrappedFileDependencies(__fileDependencies)
        Request.ValidateInput()
    End Sub

    <DebuggerNonUserCode()>
    Public Overrides Function GetTypeHashCode() As Integer
        Return -1616687229
    End Function

    <DebuggerNonUserCode()>
    Public Overrides Sub ProcessRequest(ByVal context As Global.System.Web.HttpContext)
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace
