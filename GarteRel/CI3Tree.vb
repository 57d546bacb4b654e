' Holds a keyed tree of folders, tree items and grid rows and renders it as HTML, either as a
' plain tree or, in explorer style, as the tree beside the selected folder's grid. Nodes come from
' the Add methods or from CreateChildren, which raises the _OnShowTree* and _OnShowGrid* events so
' a host fills ArrayLists that become nodes. Every node is stored in m_mapNodes under its key.
' Init must run once before nodes are built, because it fixes the styles, CSS classes and images
' that new nodes copy. On postback, HandleActions dispatches a key and action built by
' MakePostBackHRef, and HandleFormData applies posted control values and reports the changes in
' batches through events.
Option Explicit On 
Imports System
Imports System.Web
Public Class CI3Tree

#Region "Public Constants"
    ''' <summary>
    ''' Joins a node key and an action in postback arguments, and splits posted form field names
    ''' into their parts.
    ''' </summary>
    Public Const SELREVO_SEP = "@"
    ''' <summary>
    ''' Prefix of posted field names that HandleFormData treats as grid cell controls.
    ''' </summary>
    Public Const SELREVO_CTRL_PREFIX = "__SELREVO__"
    ''' <summary>
    ''' Prefix of posted field names that HandleFormData treats as tree item check boxes.
    ''' </summary>
    Public Const SELREVO_CTRL_PREFIXCHECK = "__I3HCHECK__"
    ''' <summary>
    ''' Control type part of a posted field name. HandleFormData treats option buttons exactly like
    ''' check boxes.
    ''' </summary>
    Public Const SELREVO_CTRL_TEXTBOX = "txtbox"
    Public Const SELREVO_CTRL_CHECKBOX = "chkbox"
    Public Const SELREVO_CTRL_COMBOBOX = "cmbbox"
    Public Const SELREVO_CTRL_OPTIONBTN = "optbtn"

    ''' <summary>
    ''' Action codes appended to a key by MakePostBackHRef. HandleActions dispatches only the select
    ''' and collapse/expand codes, so the change code does nothing there.
    ''' </summary>
    Public Const SELREVO_ACTION_SELECT = "sel"
    Public Const SELREVO_ACTION_COLLAPSEEXPAND = "cae"
    Public Const SELREVO_ACTION_CHANGE = "chn"
#End Region

#Region "Public Enums"

    ''' <summary>
    ''' Only stored by Init and exposed through CacheStyle; nothing here branches on it.
    ''' </summary>
    Public Enum enumCacheStyle
        eNoCache = 0
        eCacheEnabled = 1
    End Enum

    ''' <summary>
    ''' Picks which _OnShowGridItem* event CreateItems_Grid raises for a cell. eColButton and
    ''' eColOption have no case there, so such cells keep the values their CI3ColValue starts with.
    ''' </summary>
    Public Enum enumColumnType
        eColNormal = 0 'display value
        eColLink = 1   'display value as link
        eColImage = 2  'display image
        eColImageLink = 3  'display image as link
        eColCheckBox = 4  'checkbox
        eColTextBox = 5  'textbox
        eColComboBox = 6 'combobox
        eColButton = 7  'button - 7.4 
        eColOption = 8  'optionbtn  - 7.4
        eColCustom = 9  'calls developer-implemented function
    End Enum

    ''' <summary>
    ''' eTreeExplorer makes child items grid rows and makes GetHtml draw two panes. The other values
    ''' build tree items and a tree-only page.
    ''' </summary>
    Public Enum enumTreeStyle
        eTreeNormal = 0  'no checkbox
        eTreeCheckBox = 1 'treeview with checkbox - 7.4
        eTreeExplorer = 2
    End Enum
    ''' <summary>
    ''' With eTreeSelectExpand, selecting a collapsed folder also expands it, and collapsing or
    ''' expanding a folder also selects it.
    ''' </summary>
    Public Enum enumTreeSelectStyle
        eTreeSelectNormal = 0
        eTreeSelectExpand = 1
    End Enum
    ''' <summary>
    ''' Sets whether CreateChildren asks the host for folders before items or after them.
    ''' </summary>
    Public Enum enumTreeOrderStyle
        eTreeFoldersItems = 0
        eTreeItemsFolders = 1
    End Enum
    ''' <summary>
    ''' Only the two AllExpanded values are read here: they make the root's direct child folders
    ''' start expanded in CreateFolders.
    ''' </summary>
    Public Enum enumRootStyle
        eRootVisibleExpanded = 0
        eRootVisibleAllExpanded = 1
        eRootVisibleCollapsed = 2
        eRootNotVisible = 3
        eRootNotVisibleAllExpanded = 4
    End Enum
    ''' <summary>
    ''' eLoadAll makes CreateFolders recurse into every new folder at once. eLoadWhenExpand leaves a
    ''' folder's children to a later CreateChildren call.
    ''' </summary>
    Public Enum enumLoadStyle
        eLoadAll = 0
        eLoadWhenExpand = 1
    End Enum

    ''' <summary>
    ''' eSaveOnChange is passed as a flag to each CI3ColValue built by CreateItems_Grid.
    ''' </summary>
    Public Enum enumGridSaveStyle
        eSaveOnSubmit = 0
        eSaveOnChange = 1
    End Enum
    Public Enum enumHeaderType
        eNoHeader = 0
        eHeaderNormal = 1
        eHeaderSort = 2
    End Enum
    ''' <summary>
    ''' GetNodeType returns one of these, and the casts in this class follow it: eFolder to
    ''' CI3Folder, eItemTree to CI3ItemTree, eItemGrid to CI3ItemGrid.
    ''' </summary>
    Public Enum enumNodeType
        eFolder = 0
        eItemTree = 1
        eItemGrid = 2
    End Enum
#End Region

    ''' <summary>
    ''' Set only by AddRoot, which clears the whole tree first when a root already exists.
    ''' </summary>
    Private m_fldRoot As CI3Folder = Nothing 'root folder
    ''' <summary>
    ''' Becomes the root after AddRoot and Nothing after ClearTreeNodes. The key and caption getters
    ''' then return "".
    ''' </summary>
    Private m_fldSelected As CI3Folder = Nothing 'selected folder
    ''' <summary>
    ''' Every node of every kind, keyed by node key, so keys are unique across folders, items and
    ''' grid rows. Hashtable.Item returns Nothing for a missing key, which is why lookups here test
    ''' for Nothing instead of catching errors.
    ''' </summary>
    Private m_mapNodes As Hashtable = New Hashtable  'nodes collection
    ''' <summary>
    ''' CI3Grid definitions keyed by GridTypeId. AddGridType keeps the first one registered for an
    ''' id.
    ''' </summary>
    Private m_mapGridTypes As Hashtable = New Hashtable  'grid types collection
    ''' <summary>
    ''' Stored by Init only.
    ''' </summary>
    Private m_PageContainer As System.Web.UI.Page

#Region "Private variables & properties"
    ''' <summary>
    ''' Makes Init take effect only on its first call.
    ''' </summary>
    Private m_bInit As Boolean = False
    ''' <summary>
    ''' The CSS classes and images below are set only by Init. New nodes get them at construction,
    ''' and the Create methods fall back to them when the host leaves a style list empty.
    ''' </summary>
    Private m_sCssTable As String
    Private m_sCssTreeTable As String
    Private m_sCssGridTable As String
    Private m_sCssTDFolder As String
    Private m_sCssAFolder As String
    Private m_sCssAFolderSelected As String
    Private m_sCssTDItem As String
    Private m_sCssAItem As String
    Private m_sCssAItemSelected As String
    Private m_sRootOpenImage As String
    Private m_sRootCloseImage As String
    Private m_sFolderOpenImage As String
    Private m_sFolderCloseImage As String
    Private m_sFolderEmptyImage As String
    Private m_sItemDefaultImage As String
    Private m_eRootStyle As enumRootStyle
    Private m_eLoadStyle As enumLoadStyle
    Private m_eTreeStyle As enumTreeStyle
    Private m_eTreeOrderStyle As enumTreeOrderStyle
    Private m_eTreeSelectStyle As enumTreeSelectStyle
    Private m_eCacheStyle As enumCacheStyle
    Private m_eGridSaveStyle As enumGridSaveStyle
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Read-only access for other classes in the assembly to the styles Init stored.
    ''' </summary>
    Friend ReadOnly Property LoadStyle() As enumLoadStyle
        Get
            Return m_eLoadStyle
        End Get
    End Property
    Friend ReadOnly Property CacheStyle() As enumCacheStyle
        Get
            Return m_eCacheStyle
        End Get
    End Property
    Friend ReadOnly Property TreeStyle() As enumTreeStyle
        Get
            Return m_eTreeStyle
        End Get
    End Property
    Friend ReadOnly Property TreeOrderStyle() As enumTreeOrderStyle
        Get
            Return m_eTreeOrderStyle
        End Get
    End Property
    Friend ReadOnly Property TreeSelectStyle() As enumTreeSelectStyle
        Get
            Return m_eTreeSelectStyle
        End Get
    End Property
#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Returns "" when no folder is selected, for example after ClearTreeNodes.
    ''' </summary>
    Public Function GetSelectedNodeKey() As String
        If (m_fldSelected Is Nothing) Then
            Return ""
        Else
            Return m_fldSelected.Key
        End If
    End Function
    Public Function GetSelectedNodeCaption() As String
        If (m_fldSelected Is Nothing) Then
            Return ""
        Else
            Return m_fldSelected.Caption
        End If
    End Function

    ''' <summary>
    ''' Selects the node with this key and makes it visible: starting at the node itself and walking
    ''' up through Parent, it expands each collapsed folder and raises _OnNodeExpand for it. An
    ''' unknown key changes nothing. Example: selecting folder c under collapsed b under an expanded
    ''' root expands c (if collapsed), then b, and raises two events.
    ''' </summary>
    Public Sub SelectNode(ByVal sKey As String)
        Dim nodT As CI3Node
        Dim fldT As CI3Folder
        nodT = CType(m_mapNodes.Item(sKey), CI3Node)
        If (nodT Is Nothing) Then Exit Sub
        ' Clears the old node's selected flag first, so only one node carries it.
        If Not (m_fldSelected Is Nothing) Then m_fldSelected.SelectNode(False)
        nodT.SelectNode(True)
        m_fldSelected = CType(nodT, CI3Folder)
        ' The walk ends at the root, whose Parent is Nothing because AddRoot creates it without a
        ' parent.
        While Not (nodT Is Nothing)
            If (nodT.GetNodeType = enumNodeType.eFolder) Then
                fldT = CType(nodT, CI3Folder)
                If fldT.Expanded = False Then
                    fldT.ExpandNode()
                    RaiseEvent _OnNodeExpand(fldT.Key)
                End If
            End If
            nodT = nodT.Parent
        End While
    End Sub
    ''' <summary>
    ''' sKey is untyped and used directly as the Hashtable key. An unknown key yields "".
    ''' </summary>
    Public Function GetNodeCaption(ByVal sKey) As String
        Dim nod As CI3Node
        nod = CType(m_mapNodes.Item(sKey), CI3Node)
        If (nod Is Nothing) Then Return ""
        Return nod.Caption
    End Function
    Public Sub SetNodeCaption(ByVal sKey, ByVal sCaption)
        Dim nod As CI3Node
        nod = CType(m_mapNodes.Item(sKey), CI3Node)
        ' An unknown key or a Nothing or empty caption leaves everything unchanged, so this cannot
        ' blank a caption.
        If (nod Is Nothing Or sCaption Is Nothing) Or sCaption = "" Then Exit Sub
        nod.Caption = CType(sCaption, String)
    End Sub
    ''' <summary>
    ''' Folders and unknown keys report False.
    ''' </summary>
    Public Function IsItemChecked(ByVal sKey As String) As Boolean
        Dim nod As CI3Node
        Dim itm As CI3ItemTree
        nod = CType(m_mapNodes.Item(sKey), CI3Node)
        If (nod Is Nothing) Then Return False
        If (nod.GetNodeType = enumNodeType.eFolder) Then Return False
        itm = CType(nod, CI3ItemTree)
        Return itm.IsChecked
    End Function
    ''' <summary>
    ''' Sets the item's check state directly. Folders and unknown keys are ignored, and no change
    ''' event is raised.
    ''' </summary>
    Public Sub CheckItem(ByVal sKey As String, ByVal bChecked As Boolean)
        Dim nod As CI3Node
        Dim itm As CI3ItemTree
        nod = CType(m_mapNodes.Item(sKey), CI3Node)
        If (nod Is Nothing) Then Exit Sub
        If (nod.GetNodeType = enumNodeType.eFolder) Then Exit Sub
        itm = CType(nod, CI3ItemTree)
        itm.CheckNode(bChecked)
    End Sub
    ''' <summary>
    ''' Replaces the caller's list with a new one holding the keys of all checked tree items. The
    ''' order follows Hashtable enumeration, not tree order.
    ''' </summary>
    Public Sub GetCheckedItemList(ByRef aKeys As ArrayList)
        Dim i3itmEnum As IEnumerator
        Dim itm As CI3Node
        Dim i3t As CI3ItemTree
        aKeys = New ArrayList
        i3itmEnum = m_mapNodes.GetEnumerator
        While (i3itmEnum.MoveNext)
            itm = CType(i3itmEnum.Current().Value, CI3Node)
            If itm.GetNodeType = enumNodeType.eItemTree Then
                i3t = CType(itm, CI3ItemTree)
                If i3t.IsChecked Then
                    aKeys.Add(i3t.Key)
                End If
            End If
        End While
    End Sub
    ''' <summary>
    ''' Unchecks every tree item without raising _OnTreeItemsCheckChange.
    ''' </summary>
    Public Sub ClearCheckedItemList()
        Dim i3itmEnum As IEnumerator
        Dim itm As CI3Node
        Dim i3t As CI3ItemTree
        i3itmEnum = m_mapNodes.GetEnumerator
        While (i3itmEnum.MoveNext)
            itm = CType(i3itmEnum.Current().Value, CI3Node)
            If itm.GetNodeType = enumNodeType.eItemTree Then
                i3t = CType(itm, CI3ItemTree)
                i3t.CheckNode(False)
            End If
        End While
    End Sub
    ''' <summary>
    ''' Forgets all nodes and the selection. Registered grid types remain.
    ''' </summary>
    Public Sub ClearTreeNodes()
        m_mapNodes.Clear()
        m_fldRoot = Nothing
        m_fldSelected = Nothing
    End Sub
    ''' <summary>
    ''' Builds a parentless root with the root images and makes it the selected node. Any earlier
    ''' tree is cleared first, so the Add into m_mapNodes cannot meet a duplicate key.
    ''' </summary>
    Public Sub AddRoot(ByVal sKey As String, ByVal sCaption As String, ByVal bIsVisible As Boolean, ByVal bIsExpanded As Boolean)
        If Not (m_fldRoot Is Nothing) Then ClearTreeNodes()
        m_fldRoot = New CI3Folder(Me, Nothing, sKey, sCaption, m_sRootOpenImage, m_sRootCloseImage, m_sFolderEmptyImage, m_sCssTDFolder, m_sCssAFolder, m_sCssAFolderSelected, bIsVisible, bIsExpanded)
        m_fldSelected = m_fldRoot
        m_mapNodes.Add(m_fldRoot.Key, m_fldRoot) 'store root node in nodes list.
    End Sub
    ''' <summary>
    ''' Same as the other overload, but for a folder the caller built.
    ''' </summary>
    Public Sub AddRoot(ByRef root As CI3Folder) 'public interface
        If Not (m_fldRoot Is Nothing) Then ClearTreeNodes()
        m_fldRoot = root
        m_fldSelected = m_fldRoot
        m_mapNodes.Add(m_fldRoot.Key, m_fldRoot)
    End Sub
    ''' <summary>
    ''' Returns False when the parent is unknown, or when sKey exists and bFailIfExists is True.
    ''' When bFailIfExists is False, an existing node is moved under the parent and renamed instead.
    ''' A key held by a node of another kind always returns False.
    ''' </summary>
    Public Function AddFolder(ByVal sParentKey As String, ByVal sKey As String, ByVal sCaption As String, Optional ByVal bFailIfExists As Boolean = True) As Boolean
        Dim nodParent As CI3Node
        Dim fld As CI3Folder
        ' FindNode is used instead of the Hashtable directly so that a Nothing key gives Nothing
        ' instead of an exception.
        nodParent = FindNode(sParentKey)
        If (nodParent Is Nothing) Then Return False
        fld = TryCast(FindNode(sKey), CI3Folder)
        ' TryCast gives Nothing both for a missing key and for a node of another kind. The second
        ' FindNode separates the two cases. Example: key x held by a tree item makes fld Nothing
        ' while FindNode(x) is not Nothing, so the call returns False.
        If (fld Is Nothing) And Not (FindNode(sKey) Is Nothing) Then Return False
        If (fld Is Nothing) Then
            ' A new folder is visible, collapsed and uses the normal folder images and default
            ' folder classes.
            fld = New CI3Folder(Me, nodParent, sKey, sCaption, m_sFolderOpenImage, m_sFolderCloseImage, m_sFolderEmptyImage, m_sCssTDFolder, m_sCssAFolder, m_sCssAFolderSelected, True, False)
            fld.ChangeParent(nodParent)
            m_mapNodes.Add(fld.Key, fld)
        Else
            If (bFailIfExists) Then Return False
            fld.ChangeParent(nodParent)
            fld.Caption = sCaption
        End If
        Return True
    End Function
    ''' <summary>
    ''' Follows the same rules as AddFolder for unknown parents, existing keys and keys of another
    ''' kind.
    ''' </summary>
    Public Function AddTreeItem(ByVal sParentKey As String, ByVal sKey As String, ByVal sCaption As String, ByVal sImage As String, ByVal sHRef As String, ByVal sTarget As String, Optional ByVal bFailIfExists As Boolean = True) As Boolean
        Dim nodParent As CI3Node
        Dim itm As CI3ItemTree
        Dim sImg As String
        nodParent = FindNode(sParentKey)
        If (nodParent Is Nothing) Then Return False
        itm = TryCast(FindNode(sKey), CI3ItemTree)
        If (itm Is Nothing) And Not (FindNode(sKey) Is Nothing) Then Return False
        sImg = sImage
        ' An empty image falls back to the default item image, both for new items and for updated
        ' ones.
        If (sImg = "") Then sImg = m_sItemDefaultImage
        If (itm Is Nothing) Then
            itm = New CI3ItemTree(Me, nodParent, sKey, sCaption, sImg, sHRef, sTarget, m_sCssTDItem, m_sCssAItem, m_sCssAItemSelected)
            itm.ChangeParent(nodParent)
            m_mapNodes.Add(itm.Key, itm)
        Else
            If (bFailIfExists) Then Return False
            itm.ChangeParent(nodParent)
            ' Updating overwrites caption, image, link and target together, so passing "" for
            ' sHRef clears an existing link.
            itm.Caption = sCaption : itm.Image = sImg : itm.HRef = sHRef : itm.Target = sTarget
        End If
        Return True
    End Function
    Public Function DeleteNode(ByVal sKey As String) As Boolean
        ' An unknown or Nothing key reaches the other overload as Nothing and yields False.
        Return DeleteNode(FindNode(sKey))
    End Function
    Public Function DeleteNode(ByRef nodToDelete As CI3Node) As Boolean
        If (nodToDelete Is Nothing) Then Return False
        ' Only a node whose key is still registered is removed and disposed. Only the node's own
        ' key leaves m_mapNodes here, and m_fldSelected and m_fldRoot are not touched.
        If Not (m_mapNodes.ContainsKey(nodToDelete.Key)) Then Return False
        m_mapNodes.Remove(nodToDelete.Key)
        nodToDelete.Dispose()
        Return True
    End Function
    Public Function FindNode(ByVal sKey As String) As CI3Node
        ' Hashtable.ContainsKey throws on a Nothing key, so that case is answered first.
        If (sKey Is Nothing) Then Return Nothing
        If Not (m_mapNodes.ContainsKey(sKey)) Then Return Nothing
        Return CType(m_mapNodes.Item(sKey), CI3Node)
    End Function
    Public Function AddGridType(ByRef grid As CI3Grid) As Boolean
        ' Returns False when the id is already registered, leaving the first grid in place.
        If Not (FindGridType(grid.GridTypeId) Is Nothing) Then Return False
        m_mapGridTypes.Add(grid.GridTypeId, grid)
        Return True
    End Function
    Public Function FindGridType(ByVal sGridTypeId As String) As CI3Grid
        If (sGridTypeId Is Nothing) Then Return Nothing
        If Not (m_mapGridTypes.ContainsKey(sGridTypeId)) Then Return Nothing
        Return CType(m_mapGridTypes.Item(sGridTypeId), CI3Grid)
    End Function
    ''' <summary>
    ''' Folders keep their GridTypeId strings, so GetHtml finds no grid for them until the type is
    ''' registered again.
    ''' </summary>
    Public Sub ClearGridTypes()
        m_mapGridTypes.Clear()
    End Sub
    ''' <summary>
    ''' Returns False when the grid type is unknown. Rows already built have one value per column
    ''' that existed when they were created.
    ''' </summary>
    Public Function AddColumn(ByVal sGridTypeId As String, ByRef col As CI3ColHeader) As Boolean
        Dim grid As CI3Grid
        grid = FindGridType(sGridTypeId)
        If (grid Is Nothing) Then Return False
        grid.AddColumn(col)
        Return True
    End Function
#End Region

#Region "Constructors & event declarations"
    ''' <summary>
    ''' The instance is not ready to build nodes until Init has stored styles and images.
    ''' </summary>
    Friend Sub New()
        'nothing here until init
    End Sub
    ''' <summary>
    ''' The handler turns an argument such as key@action into a link, written back through sHRef.
    ''' </summary>
    Friend Delegate Sub _OnPostBackHRefEventHandler(ByVal sArgument As String, ByRef sHRef As String)
    Friend Event _OnPostBackHRef As _OnPostBackHRefEventHandler
    ''' <summary>
    ''' Only the first call stores anything. Nodes created before it receive Nothing for every class
    ''' and image.
    ''' </summary>
    Friend Sub Init(ByRef PageContainer As System.Web.UI.Page, ByVal eRootStyle As enumRootStyle, ByVal eLoadStyle As enumLoadStyle, ByVal eCacheStyle As enumCacheStyle, ByVal eTreeStyle As enumTreeStyle, ByVal eTreeOrderStyle As enumTreeOrderStyle, ByVal eTreeSelectStyle As enumTreeSelectStyle, ByVal eGridSaveStyle As enumGridSaveStyle, _
            ByVal sCssTable As String, ByVal sCssTreeTable As String, ByVal sCssGridTable As String, ByVal sCssTDFolder As String, ByVal sCssAFolder As String, ByVal sCssAFolderSelected As String, ByVal sCssTDItem As String, ByVal sCssAItem As String, ByVal sCssAItemSelected As String, _
            ByVal sRootOpenImage As String, ByVal sRootCloseImage As String, ByVal sFolderOpenImage As String, ByVal sFolderCloseImage As String, ByVal sFolderEmptyImage As String, ByVal sItemDefaultImage As String)
        If (m_bInit) Then Exit Sub
        m_bInit = True
        m_PageContainer = PageContainer
        m_eRootStyle = eRootStyle
        m_eLoadStyle = eLoadStyle
        m_eCacheStyle = eCacheStyle
        m_eTreeStyle = eTreeStyle
        m_eTreeOrderStyle = eTreeOrderStyle
        m_eTreeSelectStyle = eTreeSelectStyle
        m_eGridSaveStyle = eGridSaveStyle

        m_sCssTable = sCssTable
        m_sCssTreeTable = sCssTreeTable
        m_sCssGridTable = sCssGridTable
        m_sCssTDFolder = sCssTDFolder
        m_sCssAFolder = sCssAFolder
        m_sCssAFolderSelected = sCssAFolderSelected
        m_sCssTDItem = sCssTDItem
        m_sCssAItem = sCssAItem
        m_sCssAItemSelected = sCssAItemSelected
        m_sRootOpenImage = sRootOpenImage
        m_sRootCloseImage = sRootCloseImage
        m_sFolderOpenImage = sFolderOpenImage
        m_sFolderCloseImage = sFolderCloseImage
        m_sFolderEmptyImage = sFolderEmptyImage
        m_sItemDefaultImage = sItemDefaultImage
    End Sub
#End Region

#Region "Public/Friend Event Delegates"
    ''' <summary>
    ''' Handlers fill the ByRef lists as parallel arrays aligned with aKey. A style list may be left
    ''' empty to use the defaults, but once filled it needs at least as many entries as aKey.
    ''' </summary>
    Friend Delegate Sub _OnShowTreeFoldersEventHandler(ByVal sParentKey As String, ByRef aKey As ArrayList, ByRef aCaption As ArrayList, ByRef aTDClass As ArrayList, ByRef aAClass As ArrayList, ByRef aASelectedClass As ArrayList)
    Friend Event _OnShowTreeFolders As _OnShowTreeFoldersEventHandler
    Friend Delegate Sub _OnShowTreeItemsEventHandler(ByVal sParentKey As String, ByRef aKey As ArrayList, ByRef aCaption As ArrayList, ByRef aImage As ArrayList, ByRef aLink As ArrayList, ByRef aTarget As ArrayList, ByRef aTDClass As ArrayList, ByRef aAClass As ArrayList, ByRef aASelectedClass As ArrayList)
    Friend Event _OnShowTreeItems As _OnShowTreeItemsEventHandler
    ''' <summary>
    ''' The handler names the grid type, an optional caption and the row keys for the folder
    ''' sParentKey.
    ''' </summary>
    Friend Delegate Sub _OnShowGridItemsEventHandler(ByVal sParentKey As String, ByRef sGridTypeId As String, ByRef sGridCaption As String, ByRef aKey As ArrayList)
    Friend Event _OnShowGridItems As _OnShowGridItemsEventHandler
    ''' <summary>
    ''' The per-cell events below are raised once for each row and column, with nRow and nCol as
    ''' zero-based positions.
    ''' </summary>
    Friend Delegate Sub _OnShowGridItemValueEventHandler( _
        ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef objValue As Object, ByRef sDisplayValue As String, ByRef sTDStyle As String, ByRef sStyle As String)
    Friend Event _OnShowGridItemValue As _OnShowGridItemValueEventHandler
    Friend Delegate Sub _OnShowGridItemImageValueEventHandler(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef sSrc As String, ByRef sImgWidth As String, ByRef sImgHeight As String, ByRef sTDStyle As String, ByRef sStyle As String)
    Friend Event _OnShowGridItemImageValue As _OnShowGridItemImageValueEventHandler
    Friend Delegate Sub _OnShowGridItemImageLinkValueEventHandler(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef sHRef As String, ByRef sTarget As String, ByRef sSrc As String, ByRef sImgWidth As String, ByRef sImgHeight As String, ByRef sTDStyle As String, ByRef sStyle As String)
    Friend Event _OnShowGridItemImageLinkValue As _OnShowGridItemImageLinkValueEventHandler
    Friend Delegate Sub _OnShowGridItemLinkValueEventHandler(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef sValue As String, ByRef sHRef As String, ByRef sTarget As String, ByRef sTDStyle As String, ByRef sStyle As String)
    Friend Event _OnShowGridItemLinkValue As _OnShowGridItemLinkValueEventHandler
    Friend Delegate Sub _OnShowGridItemTextValueEventHandler(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef objValue As Object, ByRef sDisplayValue As String, ByRef sTDStyle As String, ByRef sStyle As String)
    Friend Event _OnShowGridItemTextValue As _OnShowGridItemTextValueEventHandler
    Friend Delegate Sub _OnShowGridItemCheckValueEventHandler(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef bValue As Boolean, ByRef sTDStyle As String, ByRef sStyle As String)
    Friend Event _OnShowGridItemCheckValue As _OnShowGridItemCheckValueEventHandler
    Friend Delegate Sub _OnShowGridItemComboValueEventHandler(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef sValue As String, ByRef sTDStyle As String, ByRef sStyle As String)
    Friend Event _OnShowGridItemComboValue As _OnShowGridItemComboValueEventHandler
    ''' <summary>
    ''' The handler fills the CI3ColValue itself instead of returning values.
    ''' </summary>
    Friend Delegate Sub _OnShowGridItemCustomEventHandler(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef val As CI3ColValue)
    Friend Event _OnShowGridItemCustom As _OnShowGridItemCustomEventHandler
    ''' <summary>
    ''' Raised once at the end of HandleFormData with two lists aligned by index.
    ''' </summary>
    Friend Delegate Sub _OnTreeItemsCheckChangeEventHandler(ByRef aKey As ArrayList, ByRef aNewValue As ArrayList)
    Friend Event _OnTreeItemsCheckChange As _OnTreeItemsCheckChangeEventHandler
    ''' <summary>
    ''' The key is passed as a boxed Object. A handler that reassigns it changes only the caller's
    ''' local copy, not the node.
    ''' </summary>
    Friend Delegate Sub _OnSelectChangeEventHandler(ByRef sKey As Object)
    Friend Event _OnSelectChange As _OnSelectChangeEventHandler
    Friend Delegate Sub _OnNodeExpandEventHandler(ByRef sKey As Object)
    Friend Event _OnNodeExpand As _OnNodeExpandEventHandler
    Friend Delegate Sub _OnNodeCollapseEventHandler(ByRef sKey As Object)
    Friend Event _OnNodeCollapse As _OnNodeCollapseEventHandler
    Friend Delegate Sub _OnGridItemsValueChangeEventHandler(ByRef aKey As ArrayList, ByRef aCol As ArrayList, ByRef aNewValue As ArrayList)
    Friend Event _OnGridItemsValueChange As _OnGridItemsValueChangeEventHandler
#End Region

#Region "Friend functions & methods"
    ''' <summary>
    ''' Returns "" without a root. Otherwise it wraps the root's tree HTML in a full-width table. In
    ''' explorer style it places that tree in a 30% cell and the selected folder's grid in a 70%
    ''' cell.
    ''' </summary>
    Friend Function GetHtml(ByRef req As HttpRequest) As String
        Dim sTree, sGrid, sGridTable, sGridType As String
        Dim grid As CI3Grid
        If (m_fldRoot Is Nothing) Then Return ""

        'generate html based on settings & current navigation, request
        sTree = CHtml.Table(m_sCssTreeTable, "100%", "", CHtml.HALIGN.HALIGN_CENTER) & CHtml.Row() & CHtml.Cell("", "100%", "", CHtml.HALIGN.HALIGN_LEFT, CHtml.VALIGN.VALIGN_TOP) & _
            m_fldRoot.GetTreeHtml(req) & _
            CHtml._Cell() & CHtml._Row() & CHtml._Table()

        If (m_eTreeStyle = enumTreeStyle.eTreeExplorer) Then
            If Not (m_fldSelected Is Nothing) Then
                ' GridTypeId is set by CreateItems_Grid when the folder's rows were loaded. With
                ' no selection or no matching grid, sGridType stays Nothing, which & treats as "",
                ' so the grid table is empty.
                grid = Me.FindGridType(m_fldSelected.GridTypeId)
                If Not (grid Is Nothing) Then
                    sGridType = grid.GetHeaderHtml
                    sGridType = sGridType & m_fldSelected.GetGridHtml(req) & _
                                grid.GetFooterHtml
                End If
            End If
            sGridTable = CHtml.Table(m_sCssGridTable, "100%", "", CHtml.HALIGN.HALIGN_CENTER) & sGridType & CHtml._Table()

            'explorer style means show both folder & grid contents
            sGrid = CHtml.Table(m_sCssTable, "100%", "", CHtml.HALIGN.HALIGN_CENTER) & CHtml.Row() & _
                CHtml.Cell("", "30%", "", CHtml.HALIGN.HALIGN_LEFT, CHtml.VALIGN.VALIGN_TOP) & sTree & CHtml._Cell() & _
                CHtml.Cell("", "70%", "", CHtml.HALIGN.HALIGN_LEFT, CHtml.VALIGN.VALIGN_TOP) & sGridTable & CHtml._Cell() & _
                CHtml._Row() & CHtml._Table()
            Return sGrid
        End If
        Return sTree
    End Function
#End Region

#Region "Friend actions"
    ''' <summary>
    ''' Example: key f1 and action sel give the argument f1@sel. The link comes entirely from the
    ''' _OnPostBackHRef handler; with no handler, Nothing is returned.
    ''' </summary>
    Friend Function MakePostBackHRef(ByVal sAction As String, ByVal sKey As String) As String
        Dim sArg As String
        Dim sHRef As String
        sArg = sKey & SELREVO_SEP & sAction
        RaiseEvent _OnPostBackHRef(sArg, sHRef)
        Return sHRef
    End Function
    ''' <summary>
    ''' Adds a node's children through host events in the order set by TreeOrderStyle. CreateFolders
    ''' calls it again for each new folder under eLoadAll.
    ''' </summary>
    Friend Sub CreateChildren(ByRef nodParent As CI3Node)
        If (m_eTreeOrderStyle = enumTreeOrderStyle.eTreeFoldersItems) Then
            CreateFolders(nodParent)
            CreateItems(nodParent)
        Else
            CreateItems(nodParent)
            CreateFolders(nodParent)
        End If
    End Sub
    Friend Sub HandleActions(ByVal sKey As String, ByVal sAction As String)
        Dim nodT As CI3Node
        ' Hashtable.Item throws on a Nothing key, so that case returns early. Unknown keys and
        ' unknown actions are ignored.
        If (sKey Is Nothing) Then Exit Sub
        nodT = CType(m_mapNodes.Item(sKey), CI3Node)
        If (nodT Is Nothing) Then Exit Sub
        If (sAction = SELREVO_ACTION_SELECT) Then
            HandleSelect(nodT)
        ElseIf (sAction = SELREVO_ACTION_COLLAPSEEXPAND) Then
            HandleCollapseExpand(nodT)
        End If
    End Sub
    ''' <summary>
    ''' Reads every posted field once. Grid cell values are written to the nodes and reported only
    ''' when they changed. Every posted tree check field is applied and reported, changed or not.
    ''' Changes are collected into parallel lists, and each batch event is raised once after the
    ''' loop, only if it has entries.
    ''' </summary>
    Friend Sub HandleFormData(ByRef req As HttpRequest)
        Dim aItms() As String
        Dim s() As String = req.Form.AllKeys, sPrefix, sType, sKey As String, i As Integer, sItm, sVal, sIdx, sOld As String
        Dim aKeys, aCols, aNew, aCheckD, aCheckDNewVal As ArrayList
        Dim bOld As Boolean
        Dim nod As CI3Node, grd As CI3ItemGrid, val As CI3ColValue, nodT As CI3Node, itm As CI3ItemTree
        aKeys = New ArrayList : aCols = New ArrayList : aNew = New ArrayList
        aCheckD = New ArrayList : aCheckDNewVal = New ArrayList

        For Each sItm In s
            ' Field names have four "@"-separated parts: prefix, control type, node key and value
            ' index. For example, "__SELREVO__@txtbox@r7@2" means the value at index 2 of row
            ' "r7". A name with any other part count is ignored, and that includes one whose key
            ' itself holds "@".
            aItms = sItm.Split(CType(SELREVO_SEP, Char))
            ' UBound of 3 means exactly four parts.
            If UBound(aItms) = 3 Then
                sPrefix = aItms(0) : sType = aItms(1) : sKey = aItms(2) : sIdx = aItms(3)
                If sPrefix = SELREVO_CTRL_PREFIX Then
                    ' The index part must be an integer, since Convert.ToInt32 throws otherwise.
                    ' Keys not in m_mapNodes and nodes that are not grid rows are skipped.
                    i = Convert.ToInt32(sIdx) : sVal = req.Form(sItm)
                    nod = CType(m_mapNodes.Item(sKey), CI3Node)
                    If Not (nod Is Nothing) Then
                        If nod.GetNodeType = enumNodeType.eItemGrid Then
                            grd = CType(nod, CI3ItemGrid)
                            val = grd.GetItemValue(i)
                            If sType = SELREVO_CTRL_TEXTBOX Then
                                ' Text values are compared as strings, so a value that only looks
                                ' different in type still counts as unchanged when the strings
                                ' match.
                                sOld = CType(val.GetValue, String)
                                If sVal <> sOld Then
                                    val.SetValue(sVal)
                                    aKeys.Add(grd.Key) : aCols.Add(val.ColNo) : aNew.Add(val.GetValue)
                                End If
                            ElseIf sType = SELREVO_CTRL_CHECKBOX Or sType = SELREVO_CTRL_OPTIONBTN Then
                                ' Only the exact string TRUE counts as checked. Example: an old
                                ' value of True with a posted value of on is stored as False and
                                ' reported.
                                bOld = CBool(val.GetValue)
                                If sVal = "TRUE" Then
                                    If Not bOld Then
                                        val.SetValue(True)
                                        aKeys.Add(grd.Key) : aCols.Add(val.ColNo) : aNew.Add(True)
                                    End If
                                Else
                                    If bOld Then
                                        val.SetValue(False)
                                        aKeys.Add(grd.Key) : aCols.Add(val.ColNo) : aNew.Add(False)
                                    End If
                                End If
                            ElseIf sType = SELREVO_CTRL_COMBOBOX Then
                                sOld = CType(val.GetValue, String)
                                If sVal <> sOld Then
                                    val.SetValue(sVal)
                                    aKeys.Add(grd.Key) : aCols.Add(val.ColNo) : aNew.Add(val.GetValue)
                                End If
                            End If
                        End If
                    End If
                ElseIf sPrefix = SELREVO_CTRL_PREFIXCHECK Then 'treeview checkbox node - allows setting checkbox value without having grid column
                    ' TRUE checks the item and any other value unchecks it. Folders, grid rows and
                    ' unknown keys are skipped.
                    sVal = req.Form(sItm)
                    nodT = CType(m_mapNodes.Item(sKey), CI3Node)
                    If Not (nodT Is Nothing) Then
                        If nodT.GetNodeType = enumNodeType.eItemTree Then
                            itm = CType(nodT, CI3ItemTree)
                            If sVal = "TRUE" Then
                                itm.CheckNode(True)
                                aCheckD.Add(nodT.Key) : aCheckDNewVal.Add(True)
                            Else
                                itm.CheckNode(False)
                                aCheckD.Add(nodT.Key) : aCheckDNewVal.Add(False)
                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' Listeners get lists aligned by index: aKeys(i) is the row key, aCols(i) its ColNo and
        ' aNew(i) the new value.
        If aKeys.Count > 0 Then
            RaiseEvent _OnGridItemsValueChange(aKeys, aCols, aNew)
        End If
        If aCheckD.Count > 0 Then
            RaiseEvent _OnTreeItemsCheckChange(aCheckD, aCheckDNewVal)
        End If
    End Sub
#End Region

#Region "Private actions"
    ''' <summary>
    ''' Moves the selection to the node and raises _OnSelectChange. Under eTreeSelectExpand, a
    ''' collapsed folder is then expanded and _OnNodeExpand follows, so the select event always
    ''' comes first.
    ''' </summary>
    Private Sub HandleSelect(ByRef nod As CI3Node)
        Dim fldT As CI3Folder
        Dim objKey As Object
        If Not (m_fldSelected Is Nothing) Then m_fldSelected.SelectNode(False)
        m_fldSelected = CType(nod, CI3Folder)
        m_fldSelected.SelectNode(True)
        objKey = m_fldSelected.Key : RaiseEvent _OnSelectChange(objKey)
        If (nod.GetNodeType = enumNodeType.eFolder And m_eTreeSelectStyle = enumTreeSelectStyle.eTreeSelectExpand) Then
            fldT = CType(nod, CI3Folder)
            If fldT.Expanded = False Then
                fldT.ExpandNode()
                objKey = fldT.Key : RaiseEvent _OnNodeExpand(objKey)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Toggles the folder and raises _OnNodeCollapse or _OnNodeExpand. Under eTreeSelectExpand, it
    ''' then moves the selection there and raises _OnSelectChange after the toggle event.
    ''' </summary>
    Private Sub HandleCollapseExpand(ByRef nod As CI3Node)
        Dim fld As CI3Folder
        Dim objKey As Object
        fld = CType(nod, CI3Folder)
        If fld.Expanded = True Then
            fld.CollapseNode()
            objKey = fld.Key : RaiseEvent _OnNodeCollapse(objKey)
        Else
            fld.ExpandNode()
            objKey = fld.Key : RaiseEvent _OnNodeExpand(objKey)
        End If
        If m_eTreeSelectStyle = enumTreeSelectStyle.eTreeSelectExpand Then
            'change the selected node
            If Not (m_fldSelected Is Nothing) Then m_fldSelected.SelectNode(False)
            m_fldSelected = fld
            m_fldSelected.SelectNode(True)
            objKey = m_fldSelected.Key : RaiseEvent _OnSelectChange(objKey)
        End If
    End Sub
#End Region

#Region "Folder/Item creation logic and events"
    ''' <summary>
    ''' Explorer style turns child items into grid rows. Every other style turns them into tree
    ''' items.
    ''' </summary>
    Private Sub CreateItems(ByRef nodParent As CI3Node)
        If (m_eTreeStyle = enumTreeStyle.eTreeExplorer) Then
            CreateItems_Grid(nodParent)
        Else
            CreateItems_Tree(nodParent)
        End If
    End Sub
    ''' <summary>
    ''' Asks the host for a parent's items. aKey's count drives the loop, so aCaption and any filled
    ''' optional list need at least that many entries. Example: keys a and b with aImg left empty
    ''' give both items the default image and no link or target.
    ''' </summary>
    Private Sub CreateItems_Tree(ByRef nodParent As CI3Node)
        Dim sKey As String = nodParent.Key
        Dim i As Integer
        Dim itm As CI3ItemTree
        Dim aCaption, aImg, aLink, aTar, aTDClass, aAClass, aASelClass, aKey As ArrayList
        aKey = New ArrayList : aCaption = New ArrayList : aImg = New ArrayList : aLink = New ArrayList : aTar = New ArrayList : aTDClass = New ArrayList : aAClass = New ArrayList : aASelClass = New ArrayList
        RaiseEvent _OnShowTreeItems(sKey, aKey, aCaption, aImg, aLink, aTar, aTDClass, aAClass, aASelClass)
        For i = 0 To aKey.Count - 1
            Dim sTDClass, sAClass, sASelClass As String
            Dim sImg, sLink, sTarget As String
            If (aTDClass.Count = 0) Then
                sTDClass = m_sCssTDItem
            Else
                sTDClass = CStr(aTDClass.Item(i))
            End If
            If (aAClass.Count = 0) Then
                sAClass = m_sCssAItem
            Else
                sAClass = CStr(aAClass.Item(i))
            End If
            If (aASelClass.Count = 0) Then
                sASelClass = m_sCssAItemSelected
            Else
                sASelClass = CStr(aASelClass.Item(i))
            End If

            If (aImg.Count = 0) Then
                sImg = m_sItemDefaultImage
            Else
                ' An empty entry, or one that is Nothing and so compares equal to "", falls back
                ' to the default image.
                If (aImg.Item(i) = "") Then
                    sImg = m_sItemDefaultImage
                Else
                    sImg = CStr(aImg.Item(i))
                End If
            End If

            If (aLink.Count = 0) Then
                sLink = ""
            Else
                sLink = CStr(aLink.Item(i))
            End If
            If (aTar.Count = 0) Then
                sTarget = ""
            Else
                sTarget = CStr(aTar.Item(i))
            End If
            itm = New CI3ItemTree(Me, nodParent, _
                CStr(aKey.Item(i)), CStr(aCaption.Item(i)), sImg, sLink, sTarget, sTDClass, sAClass, sASelClass)
            ' On a duplicate key, the newly built item is disposed and the existing node stays
            ' registered unchanged.
            If (m_mapNodes.ContainsKey(itm.Key)) Then
                itm.Dispose()
            Else
                m_mapNodes.Add(itm.Key, itm)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Asks the host for a folder's grid type and row keys, then builds each row with one
    ''' CI3ColValue per column, filled by the event that matches the column type. If the type is not
    ''' registered, no rows are made and GridTypeId is left as it was. The output locals are
    ''' declared once for all cells, so a handler that leaves one unset passes on the value from the
    ''' previous cell.
    ''' </summary>
    Private Sub CreateItems_Grid(ByRef nodParent As CI3Folder)
        Dim sKey As String = nodParent.Key
        Dim sgType As String = Nothing, sgCaption As String = Nothing
        Dim grid As CI3Grid
        Dim nr, nc As Integer
        Dim aRows As ArrayList = New ArrayList
        Dim grw As CI3ItemGrid
        Dim bcheck As Boolean = Nothing
        Dim col As CI3ColHeader
        Dim objV As Object = Nothing
        Dim sDisplayValue As String = Nothing
        Dim sImg As String = Nothing, sLink As String = Nothing, sTarget As String = Nothing, imgW As String = Nothing, imgH As String = Nothing, sTDStyle As String = Nothing, sStyle As String = Nothing, sCboVal As String = Nothing
        Dim val As CI3ColValue
        RaiseEvent _OnShowGridItems(sKey, sgType, sgCaption, aRows)
        grid = Me.FindGridType(sgType)
        If (grid Is Nothing) Then Exit Sub
        ' Records the type so GetHtml can find the grid's header and footer for this folder.
        nodParent.GridTypeId = sgType
        ' A non-empty caption is written to the shared CI3Grid, so it changes the caption for
        ' every folder using that type.
        If Not (sgCaption Is Nothing) Then If (sgCaption <> "") Then grid.Caption = sgCaption
        For nr = 0 To aRows.Count - 1
            grw = New CI3ItemGrid(Me, nodParent, CStr(aRows(nr)))
            For nc = 0 To grid.Cols.Count - 1
                col = CType(grid.Cols(nc), CI3ColHeader)
                ' Each value knows its column, row and position nc, which HandleFormData later
                ' reaches through GetItemValue.
                val = New CI3ColValue(col, grw, nc, (m_eGridSaveStyle = enumGridSaveStyle.eSaveOnChange))
                Select Case col.ColumnType
                    Case enumColumnType.eColCheckBox
                        RaiseEvent _OnShowGridItemCheckValue(sKey, nr, nc, bcheck, sTDStyle, sStyle)
                        val.SetStyle(sTDStyle, sStyle) : val.SetValue(bcheck, "")
                    Case enumColumnType.eColComboBox
                        RaiseEvent _OnShowGridItemComboValue(sKey, nr, nc, sCboVal, sTDStyle, sStyle)
                        val.SetStyle(sTDStyle, sStyle) : val.SetValue(sCboVal, sCboVal)
                    Case enumColumnType.eColImage
                        RaiseEvent _OnShowGridItemImageValue(sKey, nr, nc, sImg, imgW, imgH, sTDStyle, sStyle)
                        val.SetStyle(sTDStyle, sStyle) : val.SetImage(sImg, imgW, imgH)
                    Case enumColumnType.eColImageLink
                        RaiseEvent _OnShowGridItemImageLinkValue(sKey, nr, nc, sLink, sTarget, sImg, imgW, imgH, sTDStyle, sStyle)
                        val.SetStyle(sTDStyle, sStyle) : val.SetLink(sLink, sTarget) : val.SetImage(sImg, imgW, imgH)
                    Case enumColumnType.eColLink
                        ' Link cells reuse sCboVal for their displayed text.
                        RaiseEvent _OnShowGridItemLinkValue(sKey, nr, nc, sCboVal, sLink, sTarget, sTDStyle, sStyle)
                        val.SetStyle(sTDStyle, sStyle) : val.SetValue(sCboVal, sCboVal) : val.SetLink(sLink, sTarget)
                    Case enumColumnType.eColNormal
                        RaiseEvent _OnShowGridItemValue(sKey, nr, nc, objV, sDisplayValue, sTDStyle, sStyle)
                        val.SetStyle(sTDStyle, sStyle) : val.SetValue(objV, sDisplayValue)
                    Case enumColumnType.eColTextBox
                        RaiseEvent _OnShowGridItemTextValue(sKey, nr, nc, objV, sDisplayValue, sTDStyle, sStyle)
                        val.SetStyle(sTDStyle, sStyle) : val.SetValue(objV, sDisplayValue)
                    Case enumColumnType.eColCustom
                        RaiseEvent _OnShowGridItemCustom(sKey, nr, nc, val)
                End Select
                grw.AddItemValue(val)
            Next
            ' Rows share m_mapNodes with folders and items, so a row key that matches any existing
            ' node is disposed and not registered.
            If m_mapNodes.ContainsKey(grw.Key) Then
                grw.Dispose()
            Else
                m_mapNodes.Add(grw.Key, grw)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Builds a parent's child folders from host lists, with style lists falling back to the folder
    ''' defaults when empty. Under eLoadAll, each newly added folder immediately gets its own
    ''' children through CreateChildren, so the whole tree loads depth-first. Example: with
    ''' eRootVisibleAllExpanded, the root's folders f1 and f2 start expanded, while their own
    ''' subfolders start collapsed.
    ''' </summary>
    Private Sub CreateFolders(ByRef nodParent As CI3Node)
        Dim sKey As String = nodParent.Key
        Dim i As Integer
        Dim aCaption, aKey, aTDClass, aAClass, aASelClass As ArrayList
        Dim fld As CI3Folder
        Dim bExp As Boolean
        aKey = New ArrayList : aCaption = New ArrayList : aTDClass = New ArrayList : aAClass = New ArrayList : aASelClass = New ArrayList
        RaiseEvent _OnShowTreeFolders(sKey, aKey, aCaption, aTDClass, aAClass, aASelClass)
        For i = 0 To aKey.Count - 1
            bExp = False
            ' Relies on m_fldRoot being set, since keys are compared to find the root's direct
            ' children.
            If (nodParent.Key = m_fldRoot.Key) Then
                If (m_eRootStyle = enumRootStyle.eRootNotVisibleAllExpanded Or m_eRootStyle = enumRootStyle.eRootVisibleAllExpanded) Then bExp = True
            End If
            Dim sTDClass, sAClass, sASelClass As String
            If (aTDClass.Count = 0) Then
                sTDClass = m_sCssTDFolder
            Else
                sTDClass = CStr(aTDClass.Item(i))
            End If
            If (aAClass.Count = 0) Then
                sAClass = m_sCssAFolder
            Else
                sAClass = CStr(aAClass.Item(i))
            End If
            If (aASelClass.Count = 0) Then
                sASelClass = m_sCssAFolderSelected
            Else
                sASelClass = CStr(aASelClass.Item(i))
            End If
            fld = New CI3Folder(Me, nodParent, _
                CStr(aKey.Item(i)), CStr(aCaption.Item(i)), m_sFolderOpenImage, m_sFolderCloseImage, m_sFolderEmptyImage, sTDClass, sAClass, sASelClass, True, bExp)
            If (m_mapNodes.ContainsKey(fld.Key)) Then
                fld.Dispose()
            Else
                m_mapNodes.Add(fld.Key, fld)
                ' Only newly registered folders recurse, so a duplicate key never triggers a
                ' second load of children.
                If m_eLoadStyle = enumLoadStyle.eLoadAll Then CreateChildren(fld)
            End If

        Next
    End Sub
#End Region
End Class 'class CI3Tree
