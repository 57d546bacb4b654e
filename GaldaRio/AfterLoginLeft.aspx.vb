Imports Microsoft.Web.UI.WebControls
Imports System.Web

''' <summary>
''' Left frame shown after login: it greets the user by long name and fills two menus, the trvRoot
''' tree built once on the first request and the trvRoot1 tree whose folders and items are supplied
''' on demand by its two event handlers.
''' </summary>
Public Class AfterLoginLeft
    Inherits System.Web.UI.Page

    Protected WithEvents trvRoot As Microsoft.Web.UI.WebControls.TreeView
    Protected WithEvents lblLogonMessage As System.Web.UI.WebControls.Label
    Protected WithEvents lblUserName As System.Web.UI.WebControls.Label
    Protected WithEvents trvRoot1 As GarteRel.SELREVOTree

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Holds the node matched by the latest GetTreeViewNode search; AddNode reads it right after
    ''' that search to find the parent.
    ''' </summary>
    Private nNodeFound As New TreeNode
    Private moAfterLoginLeft As New ObriRix.AfterLoginLeft

    ''' <summary>
    ''' A user with no session name is sent to the login reload page; everything else runs only on
    ''' the first request, since the tree and labels keep their state across postbacks.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("UserName") = "" Then
            Response.Redirect("ReloadLoginForms.aspx?Message=NotLoggedIn")
        Else
            If Not IsPostBack Then
                ClearNodes()
                PrepareTreeView()
                ' Passing False makes both labels visible, because ShowHideControls sets Visible
                ' to the negation of its argument.
                ShowHideControls(False)
                Me.lblLogonMessage.Text = "Welcome"
                With moAfterLoginLeft
                    .UserName = Session("UserName")
                    .Password = Session("Password")
                    .SecurityUserName = Session("SecurityUserName")
                    ' The session's user name, password and security name must be set before this
                    ' call, which fills UserLongName for the label below.
                    .GetUserIDAndLongName()
                    Me.lblUserName.Text = .UserLongName
                End With

                Me.trvRoot.ExpandLevel = 0
                Me.trvRoot1.SELREVOTreeStyle = GarteRel.CI3Tree.enumTreeStyle.eTreeNormal
                Me.trvRoot1.SELREVOTreeSelectStyle = GarteRel.CI3Tree.enumTreeSelectStyle.eTreeSelectExpand
            End If


        End If
    End Sub
    ''' <summary>
    ''' Adds one node under the node whose ID is sParentName; the special parent name "trvRoot" puts
    ''' it at the top level instead.
    ''' </summary>
    Private Sub AddNode(ByVal sText As String, ByVal sNewNodeName As String, ByVal sParentName As String, ByVal sNavigateURL As String, ByVal sTarget As String)
        'Create a Node Instance
        Dim nNewNode As New TreeNode
        'Give text to a new Node
        nNewNode.Text = sText
        ' The ID is the key GetTreeViewNode matches, so later nodes can name this one as their
        ' parent.
        nNewNode.ID = sNewNodeName
        nNewNode.Expanded = False
        nNewNode.ImageUrl = "images/folder.gif"
        nNewNode.SelectedImageUrl = "images/folderopen.gif"
        nNewNode.NavigateUrl = sNavigateURL
        nNewNode.Target = sTarget

        If sParentName = "trvRoot" Then
            trvRoot.Nodes.Add(nNewNode)
        Else
            'Look for the parent to add the new treenode 
            'Search through the nodes
            GetTreeViewNode(sParentName)
            ' The parent must already be in the tree, so callers add a parent before its children.
            If Not nNodeFound Is Nothing Then
                nNodeFound.Nodes.Add(nNewNode)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Depth-first search over the whole tree by node ID, leaving the result in nNodeFound instead
    ''' of returning it.
    ''' </summary>
    Private Sub GetTreeViewNode(ByVal sParentName As String)
        Dim nNode As New TreeNode
        ' Exit For leaves only the loop at its own level; after a recursive call returns, the
        ' outer loop keeps scanning, so with duplicate IDs a later match can replace an earlier
        ' one.
        For Each nNode In trvRoot.Nodes
            If nNode.ID.ToString = sParentName Then
                nNodeFound = nNode
                Exit For
            Else
                'Try to look for its child nodes
                GetTreeViewNode(sParentName, nNode)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Recursive step of the search, walking every child of nNode and its descendants in order.
    ''' </summary>
    Private Sub GetTreeViewNode(ByVal sParentName As String, ByVal nNode As TreeNode)
        Dim nChildNode As New TreeNode
        For Each nChildNode In nNode.Nodes
            If nChildNode.ID.ToString = sParentName Then
                nNodeFound = nChildNode
                Exit For
            Else
                GetTreeViewNode(sParentName, nChildNode)
            End If
        Next
    End Sub

    ''' <summary>
    ''' True hides the welcome message and user name, False shows them.
    ''' </summary>
    Private Sub ShowHideControls(ByVal bValue As Boolean)
        Me.lblLogonMessage.Visible = Not bValue
        Me.lblUserName.Visible = Not bValue
    End Sub

    Sub ClearNodes()
        'Clear Old Nodes
        trvRoot.Nodes.Clear()
    End Sub

    ''' <summary>
    ''' Order matters: trvMenu is added first so that trvSubmitFile can find it as its parent;
    ''' Logout sits at the top level next to Menu.
    ''' </summary>
    Sub PrepareTreeView()
        'Invoking the Add Node Event
        AddNode("Menu", "trvMenu", "trvRoot", "", "")
        ' "ContentFrame" opens the page in the content frame rather than in this left frame.
        AddNode("Submit File", "trvSubmitFile", "trvMenu", "SubmitFile.aspx", "ContentFrame")
        AddNode("Logout", "trvLogout", "trvRoot", "ReloadLoginForms.aspx?Message=Logout", "")
    End Sub

    ''' <summary>
    ''' Supplies the subfolders of a trvRoot1 folder through parallel lists, one entry in aKey and
    ''' one in aCaption per folder; the class lists are left empty.
    ''' </summary>
    Private Sub trvRoot1_OnShowTreeFolders(ByVal sParentKey As String, ByRef aKey As System.Collections.ArrayList, ByRef aCaption As System.Collections.ArrayList, ByRef aTDClass As System.Collections.ArrayList, ByRef aAClass As System.Collections.ArrayList, ByRef aASelectedClass As System.Collections.ArrayList) Handles trvRoot1.OnShowTreeFolders

        ' The MENU folder gets three subfolders, whose keys come back as sParentKey in
        ' OnShowTreeItems.
        If sParentKey = "MENU" Then
            aKey.Add("Setup")
            aCaption.Add("Setup")
            aKey.Add("SMS")
            aCaption.Add("SMS")
            aKey.Add("Reports")
            aCaption.Add("Reports")
        Else
            ' Keys starting with T or M, like any other unmatched key, get no subfolders.
            If sParentKey.Chars(0) = "T" Then
                Return

            ElseIf sParentKey.Chars(0) = "M" Then

            End If
        End If



    End Sub

    ''' <summary>
    ''' Supplies the leaf items of a trvRoot1 folder; each item adds one entry to each of aKey,
    ''' aCaption, aImage, aLink and aTarget, keeping the five lists aligned by index.
    ''' </summary>
    Private Sub trvRoot1_OnShowTreeItems(ByVal sParentKey As String, ByRef aKey As System.Collections.ArrayList, ByRef aCaption As System.Collections.ArrayList, ByRef aImage As System.Collections.ArrayList, ByRef aLink As System.Collections.ArrayList, ByRef aTarget As System.Collections.ArrayList, ByRef aTDClass As System.Collections.ArrayList, ByRef aAClass As System.Collections.ArrayList, ByRef aASelectedClass As System.Collections.ArrayList) Handles trvRoot1.OnShowTreeItems
        ' MENU gets Feedback and Logout; Logout has an empty target, so it opens in this frame.
        If sParentKey = "MENU" Then
            aKey.Add("Feedback")
            aCaption.Add("Feedback")
            aImage.Add("images/i3htree_item.gif")
            aLink.Add("Feedback.aspx?EmailResult=0")
            aTarget.Add("ContentFrame")
            aKey.Add("Logout")
            aCaption.Add("Logout")
            aImage.Add("images/i3htree_item.gif")
            aLink.Add("ReloadLoginForms.aspx?Message=Logout")
            aTarget.Add("")
        ElseIf sParentKey = "Setup" Then
            ' The comparison ignores case and surrounding spaces, so " adminuser " matches; an
            ' admin sees seven Setup items, any other user two.
            If Session("SecurityUserName").ToUpper().Trim() = "ADMINUSER" Then
                aKey.Add("Account")
                aCaption.Add("Accounts")
                aImage.Add("images/i3htree_item.gif")
                aLink.Add("AccountBrowse.aspx")
                aTarget.Add("ContentFrame")
                aKey.Add("TwoWayAccount")
                aCaption.Add("Two-Way Accounts")
                aImage.Add("images/i3htree_item.gif")
                aLink.Add("TwoWayAccountBrowse.aspx")
                aTarget.Add("ContentFrame")
                aKey.Add("SecurityUser")
                aCaption.Add("Users")
                aImage.Add("images/i3htree_item.gif")
                aLink.Add("SecurityUserBrowse.aspx")
                aTarget.Add("ContentFrame")
                aKey.Add("UserAccounts")
                aCaption.Add("User Accounts")
                aImage.Add("images/i3htree_item.gif")
                aLink.Add("SecurityUserAccountBrowse.aspx")
                aTarget.Add("ContentFrame")
                aKey.Add("TwoWayUserAccounts")
                aCaption.Add("Two-Way User Accounts")
                aImage.Add("images/i3htree_item.gif")
                aLink.Add("SecurityUserTwoWayAccountBrowse.aspx")
                aTarget.Add("ContentFrame")
            End If
            ' These two items are added for every user, after any admin-only ones.
            aKey.Add("ChangeUserPassword")
            aCaption.Add("Change Password")
            aImage.Add("images/i3htree_item.gif")
            aLink.Add("SecurityUserChangePassword.aspx?SecurityUserID=0")
            aTarget.Add("ContentFrame")
            aKey.Add("TwoWayAccountSetup")
            aCaption.Add("Two-Way Account Setup")
            aImage.Add("images/i3htree_item.gif")
            aLink.Add("TwoWayAccountDetails.aspx")
            aTarget.Add("ContentFrame")

        ElseIf sParentKey = "SMS" Then
            aKey.Add("SingleSMS")
            aCaption.Add("Single SMS")
            aImage.Add("images/i3htree_item.gif")
            aLink.Add("SendSingleSMS.aspx")
            aTarget.Add("ContentFrame")
            aKey.Add("BulkSMS")
            aCaption.Add("Bulk SMS")
            aImage.Add("images/i3htree_item.gif")
            aLink.Add("SendBulkSMS.aspx")
            aTarget.Add("ContentFrame")
            ' Third Party SMS appears only for the admin user, so an admin sees three SMS items
            ' and others two.
            If Session("SecurityUserName").ToUpper().Trim() = "ADMINUSER" Then
                aKey.Add("ThirdPartySMS")
                aCaption.Add("Third Party SMS")
                aImage.Add("images/i3htree_item.gif")
                aLink.Add("ThirdPartySMS.aspx")
                aTarget.Add("ContentFrame")
            End If

        ElseIf sParentKey = "Reports" Then
            ' The Reports folder lists the same two report pages for every user.
            aKey.Add("SMSList")
            aCaption.Add("SMS List")
            aImage.Add("images/i3htree_item.gif")
            aLink.Add("GetSMSListDetail.aspx")
            aTarget.Add("ContentFrame")
            aKey.Add("SMSReplyList")
            aCaption.Add("SMS Reply List")
            aImage.Add("images/i3htree_item.gif")
            aLink.Add("GetSMSReplyListDetail.aspx")
            aTarget.Add("ContentFrame")

        Else
            ' Any other key adds no items, so that folder shows only what OnShowTreeFolders gave
            ' it.
            If sParentKey.Chars(0) = "T" Then
                Return

            ElseIf sParentKey.Chars(0) = "M" Then

            End If
        End If


    End Sub


End Class
