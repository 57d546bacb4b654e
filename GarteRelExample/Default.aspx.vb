''' <summary>
''' One short example of SELREVOTree's explorer style (folders beside a grid of the selected folder's
''' rows: a text box, a check box, a combo box and a link) and its check-box tree. Submit posts
''' both trees, and the page prints the changes and selections they report.
''' </summary>
Public Class ExamplePage
    Inherits System.Web.UI.Page

    Protected WithEvents trvExplorer As SELREVOTree
    Protected WithEvents trvCheck As SELREVOTree
    Protected WithEvents lnkSubmit As HyperLink
    Protected WithEvents lblChanges As Label

    ' The rows of each team folder: name, active, region, page.
    Private Shared ReadOnly _oPeople As New Dictionary(Of String, Object()) From {
        {"anna", {"Anna", True, "north", "http://example.org/anna"}},
        {"ben", {"Ben", False, "south", "http://example.org/ben"}},
        {"cara", {"Cara", True, "south", "http://example.org/cara"}}}

    ''' <summary>
    ''' Runs on every load, postbacks included, so the grid type is defined before either tree
    ''' handles the post.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        lnkSubmit.NavigateUrl = trvExplorer.GetSubmitUrl()
        Dim oTree As CI3Tree = trvExplorer.GetTreeObject()
        ' The check adds the "person" grid type only when the tree has none yet, so a later load
        ' cannot add it twice.
        If oTree.FindGridType("person") Is Nothing Then
            oTree.AddGridType(New CI3Grid("person"))
            ' The column numbers 0 to 3 match the positions of the fields in each entry of
            ' _oPeople, which the value handlers below read.
            oTree.AddColumn("person", New CI3ColHeader(0, "Name", CI3Tree.enumColumnType.eColTextBox, CI3Tree.enumHeaderType.eHeaderNormal, "", ""))
            oTree.AddColumn("person", New CI3ColHeader(1, "Active", CI3Tree.enumColumnType.eColCheckBox, CI3Tree.enumHeaderType.eHeaderNormal, "", ""))
            Dim oRegion As New CI3ColHeader(2, "Region", CI3Tree.enumColumnType.eColComboBox, CI3Tree.enumHeaderType.eHeaderNormal, "", "")
            ' The combo keys match the region values stored in the rows, so each row opens with
            ' its own region chosen.
            oRegion.AddComboItem("north", "North")
            oRegion.AddComboItem("south", "South")
            oTree.AddColumn("person", oRegion)
            oTree.AddColumn("person", New CI3ColHeader(3, "Page", CI3Tree.enumColumnType.eColLink, CI3Tree.enumHeaderType.eHeaderNormal, "", ""))
        End If
        ' The submit link posts to the explorer; the check-box tree reads the same post.
        If IsPostBack AndAlso Request.Form("__EVENTTARGET") = trvExplorer.UniqueID Then
            ' ASP.NET raises the postback event only for the control named in __EVENTTARGET. The
            ' check-box tree is therefore raised by hand so that it reads its own fields from the
            ' same post.
            CType(trvCheck, IPostBackEventHandler).RaisePostBackEvent("")
        End If
    End Sub

    Private Sub Report(ByVal sLine As String)
        ' The lines build up in the label over one request. Each line is encoded and then ends
        ' with a line break.
        lblChanges.Text &= HttpUtility.HtmlEncode(sLine) & "<br>"
    End Sub

    Private Sub trvExplorer_OnShowTreeFolders(ByVal sParentKey As String, ByRef aKey As ArrayList, ByRef aCaption As ArrayList, ByRef aTDClass As ArrayList, ByRef aAClass As ArrayList, ByRef aASelectedClass As ArrayList) Handles trvExplorer.OnShowTreeFolders
        ' Folders are returned only under the TEAMS key. Any other parent key gets none, so the
        ' two team folders have no subfolders.
        If sParentKey = "TEAMS" Then
            aKey.Add("sales") : aCaption.Add("Sales")
            aKey.Add("support") : aCaption.Add("Support")
        End If
    End Sub

    Private Sub trvExplorer_OnShowGridItems(ByVal sParentKey As String, ByRef sGridTypeId As String, ByRef sGridCaption As String, ByRef aKey As ArrayList) Handles trvExplorer.OnShowGridItems
        sGridTypeId = "person"
        sGridCaption = "People"
        ' These key lists must stay in the same order as the ones in Person, because the grid
        ' events pass a row number, not a key.
        If sParentKey = "sales" Then aKey.AddRange({"anna", "ben"})
        If sParentKey = "support" Then aKey.Add("cara")
    End Sub

    ' The grid events give a row number; this finds that row's person.
    Private Function Person(ByVal sParentKey As String, ByVal nRow As Integer) As Object()
        ' Any folder other than "sales" uses the one-key support list. For example, "sales" with
        ' row 1 gives the second sales key, and "support" with row 0 gives its only key. A row
        ' past the end of its list raises an error.
        Return _oPeople(If(sParentKey = "sales", {"anna", "ben"}, {"cara"})(nRow))
    End Function

    Private Sub trvExplorer_OnShowGridItemTextValue(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef objValue As Object, ByRef sDisplayValue As String, ByRef sTDStyle As String, ByRef sStyle As String) Handles trvExplorer.OnShowGridItemTextValue
        ' nCol is not read here, because the grid type has one column of each kind. The text
        ' column shows field 0.
        objValue = Person(sParentKey, nRow)(0)
    End Sub

    Private Sub trvExplorer_OnShowGridItemCheckValue(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef bValue As Boolean, ByRef sTDStyle As String, ByRef sStyle As String) Handles trvExplorer.OnShowGridItemCheckValue
        bValue = Person(sParentKey, nRow)(1)
    End Sub

    Private Sub trvExplorer_OnShowGridItemComboValue(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef sValue As String, ByRef sTDStyle As String, ByRef sStyle As String) Handles trvExplorer.OnShowGridItemComboValue
        ' Field 2 holds a combo key, which is a key and not a caption.
        sValue = Person(sParentKey, nRow)(2)
    End Sub

    Private Sub trvExplorer_OnShowGridItemLinkValue(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef sValue As String, ByRef sHRef As String, ByRef sTarget As String, ByRef sTDStyle As String, ByRef sStyle As String) Handles trvExplorer.OnShowGridItemLinkValue
        ' The link text is built from the name field, and the address comes from field 3.
        sValue = Person(sParentKey, nRow)(0) & "'s page"
        sHRef = Person(sParentKey, nRow)(3)
    End Sub

    Private Sub trvExplorer_OnGridItemsValueChange(ByRef aKey As ArrayList, ByRef aCol As ArrayList, ByRef aNewValue As ArrayList) Handles trvExplorer.OnGridItemsValueChange
        ' The three lists run in parallel, so index i in each one describes the same change.
        For i As Integer = 0 To aKey.Count - 1
            Report("Grid " & aKey(i) & " column " & aCol(i) & " = " & aNewValue(i))
        Next
    End Sub

    Private Sub trvExplorer_OnSelectChange(ByVal sKey As String) Handles trvExplorer.OnSelectChange
        Report("Selected " & sKey)
    End Sub

    Private Sub trvCheck_OnShowTreeItems(ByVal sParentKey As String, ByRef aKey As ArrayList, ByRef aCaption As ArrayList, ByRef aImage As ArrayList, ByRef aLink As ArrayList, ByRef aTarget As ArrayList, ByRef aTDClass As ArrayList, ByRef aAClass As ArrayList, ByRef aASelectedClass As ArrayList) Handles trvCheck.OnShowTreeItems
        ' Items are returned only under the OPTIONS key. Each item adds an entry to the key,
        ' caption, image, link and target lists together, so index i in each belongs to the same
        ' item. The class lists are left as they were passed in.
        If sParentKey = "OPTIONS" Then
            aKey.Add("mail") : aCaption.Add("Mail me") : aImage.Add("") : aLink.Add("") : aTarget.Add("")
            aKey.Add("call") : aCaption.Add("Call me") : aImage.Add("") : aLink.Add("") : aTarget.Add("")
        End If
    End Sub

    Private Sub trvCheck_OnTreeItemsCheckChange(ByRef aKey As ArrayList, ByRef aNewValue As ArrayList) Handles trvCheck.OnTreeItemsCheckChange
        ' Both lists run in parallel. Each entry is the key of a changed item and its new checked
        ' value.
        For i As Integer = 0 To aKey.Count - 1
            Report("Tree " & aKey(i) & " = " & aNewValue(i))
        Next
    End Sub

End Class
