' Stand-in for the old IE web controls' TreeView and TreeNode, which cannot be had: only the members
' AfterLoginLeft calls. The page declares its TreeView with Visible="False", so nothing is drawn.
Public Class TreeView
    Inherits System.Web.UI.WebControls.WebControl

    Public ExpandLevel As Integer
    Public ReadOnly Nodes As New List(Of TreeNode)
End Class

Public Class TreeNode
    Public Text As String
    Public ID As String
    Public Expanded As Boolean
    Public ImageUrl As String
    Public SelectedImageUrl As String
    Public NavigateUrl As String
    Public Target As String
    Public ReadOnly Nodes As New List(Of TreeNode)
End Class
