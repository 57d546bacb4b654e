Option Explicit On

Public Class ReloadLoginForms
    Inherits System.Web.UI.Page

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sTextHTML As String
        Dim sMessage As String

        sMessage = Request.QueryString("Message")

        If Not (sMessage = "NotLoggedIn") Then
            sTextHTML = ""
            sTextHTML = sTextHTML & "<script language='javascript'>" & vbCrLf
            sTextHTML = sTextHTML & "  parent.parent.frames.LeftFrame.location.href = 'BeforeLoginLeft.aspx'; " & vbCrLf
            sTextHTML = sTextHTML & "  parent.parent.frames.ContentFrame.location.href = 'Login.aspx?Message=" & EncodeMessage(sMessage) & "'; " & vbCrLf
            sTextHTML = sTextHTML & "</script>"
        Else
            sTextHTML = ""
            sTextHTML = sTextHTML & "<script language='javascript'>" & vbCrLf
            sTextHTML = sTextHTML & "  parent.parent.frames.LeftFrame.location.href = 'BeforeLoginLeft.aspx'; " & vbCrLf
            sTextHTML = sTextHTML & "  parent.parent.frames.ContentFrame.location.href = 'Login.aspx?Message=" & EncodeMessage(sMessage) & "'; " & vbCrLf
            sTextHTML = sTextHTML & "</script>"
        End If

        'Ends the current session
        Session.Abandon()

        'Clears the buffered response content
        Response.Clear()
        'Writes the script to redirect the Parent for main screen
        Response.Write(sTextHTML)

    End Sub

    Private Function EncodeMessage(ByVal sValue As String) As String
        If sValue Is Nothing Then
            Return ""
        End If
        Return System.Web.HttpUtility.UrlEncode(sValue).Replace("'", "%27")
    End Function

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

End Class
