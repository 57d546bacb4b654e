' Hosts a tree-and-grid view as an ASP.NET server control whose state lives in a CI3Tree object
' kept in the user's Session. InitTree supplies that object on demand: it reuses the instance
' already held by the field, else the one in Session, else it builds and roots a new one from the
' configuration fields. Render hands all markup generation to the tree. Postbacks reach
' RaisePostBackEvent, which feeds the posted form and then the key and action to the tree. The
' tree raises its own events, which this control re-raises to the page, and it obtains its
' postback links from this control, so each link the tree emits returns to RaisePostBackEvent.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Collections
Imports System

''' <summary>
''' The toolbox markup places the control with the page's tag prefix and runat=server.
''' </summary>
<ToolboxData("<{0}:SELREVOTree runat=server></{0}:SELREVOTree>")> _
Public Class SELREVOTree
    Inherits System.Web.UI.WebControls.WebControl
    Implements IPostBackEventHandler

#Region " Variables "

    ''' <summary>
    ''' WithEvents means assigning this field attaches the Handles methods below to that tree
    ''' instance, and setting it to Nothing detaches them, so the field must be set before any tree
    ''' call whose events the page should receive.
    ''' </summary>
    Private WithEvents m_tree As CI3Tree
    ''' <summary>
    ''' Prefix of the Session key built in SessionItemName.
    ''' </summary>
    Private Const SES_TREE As String = "i3htreeobject_"
    Private Const I3HFORM As String = "i3hform_"

    'HTML Css classes definitions
    Private m_sCssTable As String = "i3htable"
    ''' <summary>
    ''' The CSS class names below reach the tree only through Init in InitTree, so they matter only
    ''' when a new tree is created.
    ''' </summary>
    Private m_sCssTreeTable As String = "i3htreetable"
    Private m_sCssGridTable As String = "i3hgridtable"
    Private m_sCssTDFolder As String = "selrevoTDfolder"
    Private m_sCssAFolder As String = "selrevoAfolder"
    Private m_sCssAFolderSelected As String = "selrevoAfoldersel"
    Private m_sCssTDItem As String = "selrevoTDitem"
    Private m_sCssAItem As String = "selrevoAitem"
    Private m_sCssAItemSelected As String = "selrevoAitemsel"

    'HTML Image definitions
    Private m_sRootOpenImage As String = "i3htree_open.gif" 'Image use for open the root
    Private m_sRootCloseImage As String = "i3htree_close.gif" 'Image use for close the root
    Private m_sFolderOpenImage As String = "i3htree_open.gif" 'Image use for open a folder
    Private m_sFolderCloseImage As String = "i3htree_close.gif" 'Image use for close a folder
    Private m_sFolderEmptyImage As String = "i3htree_empty.gif" 'Image use for foler empty
    Private m_sItemDefaultImage As String = "i3htree_item.gif" 'Default Image use for an item

    ''' <summary>
    ''' Key given to the root node in AddRoot when a tree is first created.
    ''' </summary>
    Private m_sRootKey As String = "ROOT"
    Private m_sRootCaption As String = "ROOT"
    ''' <summary>
    ''' Besides being passed to Init, this value decides in InitTree whether the root is displayed
    ''' and whether it starts open.
    ''' </summary>
    Private m_eRootStyle As CI3Tree.enumRootStyle = CI3Tree.enumRootStyle.eRootVisibleExpanded
    Private m_eLoadStyle As CI3Tree.enumLoadStyle = CI3Tree.enumLoadStyle.eLoadWhenExpand
    Private m_eTreeStyle As CI3Tree.enumTreeStyle = CI3Tree.enumTreeStyle.eTreeNormal
    Private m_eCacheStyle As CI3Tree.enumCacheStyle = CI3Tree.enumCacheStyle.eCacheEnabled
    Private m_eTreeOrderStyle As CI3Tree.enumTreeOrderStyle = CI3Tree.enumTreeOrderStyle.eTreeFoldersItems
    Private m_eTreeSelectStyle As CI3Tree.enumTreeSelectStyle = CI3Tree.enumTreeSelectStyle.eTreeSelectNormal
    Private m_eGridSaveStyle As CI3Tree.enumGridSaveStyle = CI3Tree.enumGridSaveStyle.eSaveOnSubmit

#End Region

#Region " Events "

    ''' <summary>
    ''' The events below mirror the tree's events one for one. Their ByRef parameters let page
    ''' handlers fill in lists or values that flow back to the tree through the forwarding handlers.
    ''' </summary>
    Public Event OnShowGridItems(ByVal sParentKey As String, ByRef sGridTypeId As String, ByRef sGridCaption As String, ByRef aKey As ArrayList)
    Public Event OnShowTreeItems(ByVal sParentKey As String, ByRef aKey As ArrayList, ByRef aCaption As ArrayList, ByRef aImage As ArrayList, ByRef aLink As ArrayList, ByRef aTarget As ArrayList, ByRef aTDClass As ArrayList, ByRef aAClass As ArrayList, ByRef aASelectedClass As ArrayList)
    Public Event OnShowGridItemValue(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef objValue As Object, ByRef sDisplayValue As String, ByRef sTDStyle As String, ByRef sStyle As String)
    Public Event OnShowTreeFolders(ByVal sParentKey As String, ByRef aKey As ArrayList, ByRef aCaption As ArrayList, ByRef aTDClass As ArrayList, ByRef aAClass As ArrayList, ByRef aASelectedClass As ArrayList)
    Public Event OnShowGridItemImageLinkValue(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef sHRef As String, ByRef sTarget As String, ByRef sSrc As String, ByRef sImgWidth As String, ByRef sImgHeight As String, ByRef sTDStyle As String, ByRef sStyle As String)
    Public Event OnShowGridItemCheckValue(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef bValue As Boolean, ByRef sTDStyle As String, ByRef sStyle As String)
    Public Event OnShowGridItemTextValue(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef objValue As Object, ByRef sDisplayValue As String, ByRef sTDStyle As String, ByRef sStyle As String)
    Public Event OnShowGridItemComboValue(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef sValue As String, ByRef sTDStyle As String, ByRef sStyle As String)
    Public Event OnShowGridItemImageValue(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef sSrc As String, ByRef sImgWidth As String, ByRef sImgHeight As String, ByRef sTDStyle As String, ByRef sStyle As String)
    Public Event OnShowGridItemLinkValue(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef sValue As String, ByRef sHRef As String, ByRef sTarget As String, ByRef sTDStyle As String, ByRef sStyle As String)
    Public Event OnShowGridItemCustom(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef val As CI3ColValue)
    ''' <summary>
    ''' Raised after a postback reports changed check states, with keys and new values in separate
    ''' lists.
    ''' </summary>
    Public Event OnTreeItemsCheckChange(ByRef aKey As ArrayList, ByRef aNewValue As ArrayList)
    Public Event OnGridItemsValueChange(ByRef aKey As ArrayList, ByRef aCol As ArrayList, ByRef aNewValue As ArrayList)
    ''' <summary>
    ''' Selection, collapse and expand keys arrive from the tree as Object and are exposed here as
    ''' String.
    ''' </summary>
    Public Event OnSelectChange(ByVal sKey As String)
    Public Event OnNodeCollapse(ByVal sKey As String)
    Public Event OnNodeExpand(ByVal sKey As String)

#End Region

#Region " Implementation of IPostBackEventHandler "

    ''' <summary>
    ''' Handles postbacks built by m_tree_OnPostBackHRef and GetSubmitUrl. The argument is
    ''' "key@action", for example "node1@sel", giving key "node1" and action "sel".
    ''' </summary>
    Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements System.Web.UI.IPostBackEventHandler.RaisePostBackEvent
        ' Only the first two tokens are read and any further ones are ignored. With no "@",
        ' sAction stays Nothing. An empty argument gives an empty key and a Nothing action.
        Dim i As Integer = 0
        Dim sKey As String
        Dim sAction As String
        Dim tokens() As String = eventArgument.Split(CI3Tree.SELREVO_SEP.ToCharArray())
        Dim token As String
        For Each token In tokens
            Select Case i
                Case 0
                    sKey = token
                Case 1
                    sAction = token
            End Select
            i = i + 1
        Next

        ' After a postback m_tree is Nothing, because OnUnload cleared it on the previous request,
        ' so the tree is fetched from Session and its events are rewired to this instance before
        ' it is asked to do anything.
        InitTree()
        ' The posted form is handed to the tree before the action is applied. Both calls can raise
        ' tree events, which reach page handlers only because InitTree has already set the
        ' WithEvents field.
        m_tree.HandleFormData(Page.Request)
        m_tree.HandleActions(sKey, sAction)
    End Sub

#End Region

#Region " Overrides "

    'Display control
    Protected Overrides Sub Render(ByVal output As System.Web.UI.HtmlTextWriter)
        ' The same lazy lookup runs here, so a render without a prior postback still finds or
        ' builds the Session tree.
        InitTree()
        ' The whole output comes from the tree. The base WebControl rendering is not called, so
        ' inherited style properties such as CssClass are not emitted by this control.
        output.Write(m_tree.GetHtml(Page.Request))
    End Sub

    ''' <summary>
    ''' Drops the per-request reference and raises Unload. The Session entry is untouched, so the
    ''' tree state survives to the next request.
    ''' </summary>
    Protected Overrides Sub OnUnload(ByVal e As System.EventArgs)
        ' Clearing the WithEvents field also detaches the Handles methods from the Session-held
        ' tree, so later requests don't raise events into this finished control instance.
        m_tree = Nothing
        MyBase.OnUnload(e)
    End Sub

#End Region

#Region " Properties "

    'HTML Css classes definitions
    Public Property SELREVOCssTableStyle() As String
        Get
            Return m_sCssTable
        End Get
        Set(ByVal Value As String)
            m_sCssTable = Value
        End Set
    End Property
    ''' <summary>
    ''' Like every configuration property of this control, this only feeds InitTree when it creates
    ''' a new tree. Once a tree exists in Session under this control's key, later changes are not
    ''' passed to it.
    ''' </summary>
    Public Property SELREVOCssTreeTableStyle() As String
        Get
            Return m_sCssTreeTable
        End Get
        Set(ByVal Value As String)
            m_sCssTreeTable = Value
        End Set
    End Property

    Public Property SELREVOCssGridTableStyle() As String
        Get
            Return m_sCssGridTable
        End Get
        Set(ByVal Value As String)
            m_sCssGridTable = Value
        End Set
    End Property

    Public Property SELREVOCssTDFolderStyle() As String
        Get
            Return m_sCssTDFolder
        End Get
        Set(ByVal Value As String)
            m_sCssTDFolder = Value
        End Set
    End Property

    Public Property SELREVOCssAFolderStyle() As String
        Get
            Return m_sCssAFolder
        End Get
        Set(ByVal Value As String)
            m_sCssAFolder = Value
        End Set
    End Property

    Public Property SELREVOCssAFolderSelectedStyle() As String
        Get
            Return m_sCssAFolderSelected
        End Get
        Set(ByVal Value As String)
            m_sCssAFolderSelected = Value
        End Set
    End Property

    Public Property SELREVOCssTDItemStyle() As String
        Get
            Return m_sCssTDItem
        End Get
        Set(ByVal Value As String)
            m_sCssTDItem = Value
        End Set
    End Property

    Public Property SELREVOCssAItemStyle() As String
        Get
            Return m_sCssAItem
        End Get
        Set(ByVal Value As String)
            m_sCssAItem = Value
        End Set
    End Property

    Public Property SELREVOCssAItemSelectedStyle() As String
        Get
            Return m_sCssAItemSelected
        End Get
        Set(ByVal Value As String)
            m_sCssAItemSelected = Value
        End Set
    End Property

    'HTML Image definitions
    Public Property SELREVORootOpenImage() As String 'Image use for open the root
        Get
            Return m_sRootOpenImage
        End Get
        Set(ByVal Value As String)
            m_sRootOpenImage = Value
        End Set
    End Property

    Public Property SELREVORootCloseImage() As String 'Image use for close the root
        Get
            Return m_sRootCloseImage
        End Get
        Set(ByVal Value As String)
            m_sRootCloseImage = Value
        End Set
    End Property

    Public Property SELREVOFolderOpenImage() As String 'Image use for open a folder
        Get
            Return m_sFolderOpenImage
        End Get
        Set(ByVal Value As String)
            m_sFolderOpenImage = Value
        End Set
    End Property

    Public Property SELREVOFolderCloseImage() As String 'Image use for close a folder
        Get
            Return m_sFolderCloseImage
        End Get
        Set(ByVal Value As String)
            m_sFolderCloseImage = Value
        End Set
    End Property

    Public Property SELREVOFolderEmptyImage() As String 'Image use for foler empty
        Get
            Return m_sFolderEmptyImage
        End Get
        Set(ByVal Value As String)
            m_sFolderEmptyImage = Value
        End Set
    End Property

    Public Property SELREVOItemDefaultImage() As String 'Default Image use for an item
        Get
            Return m_sItemDefaultImage
        End Get
        Set(ByVal Value As String)
            m_sItemDefaultImage = Value
        End Set
    End Property

    ''' <summary>
    ''' Used as the root node's key in AddRoot, and therefore also the key that tree events report
    ''' for the root.
    ''' </summary>
    Public Property SELREVORootKey() As String
        Get
            Return m_sRootKey
        End Get
        Set(ByVal Value As String)
            m_sRootKey = Value
        End Set
    End Property

    ''' <summary>
    ''' Caption passed to AddRoot for the root node.
    ''' </summary>
    Public Property SELREVORootCaption() As String
        Get
            Return m_sRootCaption
        End Get
        Set(ByVal Value As String)
            m_sRootCaption = Value
        End Set
    End Property

    ''' <summary>
    ''' Besides being passed to Init, it chooses the display and open flags for the root in
    ''' InitTree. For example, eRootVisibleCollapsed gives a shown but closed root.
    ''' </summary>
    Public Property SELREVORootStyle() As CI3Tree.enumRootStyle
        Get
            Return m_eRootStyle
        End Get
        Set(ByVal Value As CI3Tree.enumRootStyle)
            m_eRootStyle = Value
        End Set
    End Property

    Public Property SELREVOTreeStyle() As CI3Tree.enumTreeStyle
        Get
            Return m_eTreeStyle
        End Get
        Set(ByVal Value As CI3Tree.enumTreeStyle)
            m_eTreeStyle = Value
        End Set
    End Property

    Public Property SELREVOLoadStyle() As CI3Tree.enumLoadStyle
        Get
            Return m_eLoadStyle
        End Get
        Set(ByVal Value As CI3Tree.enumLoadStyle)
            m_eLoadStyle = Value
        End Set
    End Property

    Public Property SELREVOTreeOrderStyle() As CI3Tree.enumTreeOrderStyle
        Get
            Return m_eTreeOrderStyle
        End Get
        Set(ByVal Value As CI3Tree.enumTreeOrderStyle)
            m_eTreeOrderStyle = Value
        End Set
    End Property

    Public Property SELREVOTreeSelectStyle() As CI3Tree.enumTreeSelectStyle
        Get
            Return m_eTreeSelectStyle
        End Get
        Set(ByVal Value As CI3Tree.enumTreeSelectStyle)
            m_eTreeSelectStyle = Value
        End Set
    End Property

    ''' <summary>
    ''' Passed only to Init, so how caching behaves is decided inside the tree.
    ''' </summary>
    Public Property SELREVOCacheStyle() As CI3Tree.enumCacheStyle
        Get
            Return m_eCacheStyle
        End Get
        Set(ByVal Value As CI3Tree.enumCacheStyle)
            m_eCacheStyle = Value
        End Set
    End Property

    Public Property SELREVOGridSaveStyle() As CI3Tree.enumGridSaveStyle
        Get
            Return m_eGridSaveStyle
        End Get
        Set(ByVal Value As CI3Tree.enumGridSaveStyle)
            m_eGridSaveStyle = Value
        End Set
    End Property

#End Region

#Region " Public functions "

    ''' <summary>
    ''' Builds a client-side link that posts back to this control with an empty argument. The
    ''' resulting postback carries no node action, but it still makes RaisePostBackEvent hand the
    ''' posted form to the tree.
    ''' </summary>
    Public Function GetSubmitUrl() As String
        Return "javascript:" & Page.GetPostBackEventReference(Me, "")
    End Function

    ''' <summary>
    ''' Gives page code direct access to the Session-held tree, creating and rooting it on the first
    ''' call. It returns Nothing when the control has no Page.
    ''' </summary>
    Public Function GetTreeObject() As CI3Tree
        InitTree()
        Return m_tree
    End Function

#End Region

#Region " Private functions "

    ''' <summary>
    ''' The lookup runs in three steps: the field, then Session, then a new tree. Only the last step
    ''' uses the configuration fields, which is why property changes don't reach an existing tree.
    ''' </summary>
    Private Sub InitTree()
        ' Without a Page there is no Session to consult, so the method returns and leaves m_tree
        ' as it was.
        If Page Is Nothing Then Exit Sub
        If Not m_tree Is Nothing Then Exit Sub
        ' Assigning the Session entry to the WithEvents field is what hooks this control's
        ' handlers to a tree created on an earlier request.
        m_tree = CType(Page.Session(SessionItemName()), CI3Tree)
        If Not m_tree Is Nothing Then Exit Sub

        ' The new tree is configured with all style, CSS and image settings before it is stored
        ' and given a root.
        m_tree = New CI3Tree
        m_tree.Init(Page, m_eRootStyle, m_eLoadStyle, m_eCacheStyle, m_eTreeStyle, m_eTreeOrderStyle, m_eTreeSelectStyle, m_eGridSaveStyle, m_sCssTable, m_sCssTreeTable, m_sCssGridTable, m_sCssTDFolder, m_sCssAFolder, m_sCssAFolderSelected, m_sCssTDItem, m_sCssAItem, m_sCssAItemSelected, m_sRootOpenImage, m_sRootCloseImage, m_sFolderOpenImage, m_sFolderCloseImage, m_sFolderEmptyImage, m_sItemDefaultImage)

        ' The tree is stored in Session before AddRoot runs. AddRoot then acts on the same object
        ' that was just stored.
        Page.Session(SessionItemName()) = m_tree
        Dim bDisplayRoot As Boolean
        Dim bOpen As Boolean
        ' The two not-visible styles hide the root but keep it open so its children can show.
        ' eRootVisibleCollapsed shows a closed root. The two visible-expanded styles show an open
        ' root. Any other value leaves both flags False.
        Select Case m_eRootStyle
            Case CI3Tree.enumRootStyle.eRootNotVisible, CI3Tree.enumRootStyle.eRootNotVisibleAllExpanded
                bDisplayRoot = False
                bOpen = True
            Case CI3Tree.enumRootStyle.eRootVisibleCollapsed
                bDisplayRoot = True
                bOpen = False
            Case CI3Tree.enumRootStyle.eRootVisibleExpanded, CI3Tree.enumRootStyle.eRootVisibleAllExpanded
                bDisplayRoot = True
                bOpen = True
        End Select
        m_tree.AddRoot(m_sRootKey, m_sRootCaption, bDisplayRoot, bOpen)
    End Sub

    ''' <summary>
    ''' The key combines the prefix, the control ID and the page's string form. For example, ID
    ''' "tree1" gives "i3htreeobject_tree1" followed by the page's ToString text. Two controls with
    ''' the same ID on the same page class therefore share one tree, while the same ID on a
    ''' different page gets its own.
    ''' </summary>
    Private Function SessionItemName() As String
        Return (SES_TREE + ID + Convert.ToString(Page))
    End Function

    ''' <summary>
    ''' Each handler below passes one tree event unchanged to the matching public event. ByRef
    ''' arguments are passed straight through RaiseEvent, so values a page handler assigns end up
    ''' back with the tree.
    ''' </summary>
    Private Sub m_tree_OnShowTreeFolders(ByVal sParentKey As String, ByRef aKey As System.Collections.ArrayList, ByRef aCaption As System.Collections.ArrayList, ByRef aTDClass As System.Collections.ArrayList, ByRef aAClass As System.Collections.ArrayList, ByRef aASelectedClass As System.Collections.ArrayList) Handles m_tree._OnShowTreeFolders
        RaiseEvent OnShowTreeFolders(sParentKey, aKey, aCaption, aTDClass, aAClass, aASelectedClass)

    End Sub

    Private Sub m_tree_OnShowTreeItems(ByVal sParentKey As String, ByRef aKey As System.Collections.ArrayList, ByRef aCaption As System.Collections.ArrayList, ByRef aImage As System.Collections.ArrayList, ByRef aLink As System.Collections.ArrayList, ByRef aTarget As System.Collections.ArrayList, ByRef aTDClass As System.Collections.ArrayList, ByRef aAClass As System.Collections.ArrayList, ByRef aASelectedClass As System.Collections.ArrayList) Handles m_tree._OnShowTreeItems
        RaiseEvent OnShowTreeItems(sParentKey, aKey, aCaption, aImage, aLink, aTarget, aTDClass, aAClass, aASelectedClass)
    End Sub

    Private Sub m_tree_OnShowGridItems(ByVal sParentKey As String, ByRef sGridTypeId As String, ByRef sGridCaption As String, ByRef aKey As System.Collections.ArrayList) Handles m_tree._OnShowGridItems
        RaiseEvent OnShowGridItems(sParentKey, sGridTypeId, sGridCaption, aKey)
    End Sub

    Private Sub m_tree_OnShowGridItemValue(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef objValue As Object, ByRef sDisplayValue As String, ByRef sTDStyle As String, ByRef sStyle As String) Handles m_tree._OnShowGridItemValue
        RaiseEvent OnShowGridItemValue(sParentKey, nRow, nCol, objValue, sDisplayValue, sTDStyle, sStyle)
    End Sub

    Private Sub m_tree_OnShowGridItemCheckValue(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef bValue As Boolean, ByRef sTDStyle As String, ByRef sStyle As String) Handles m_tree._OnShowGridItemCheckValue
        RaiseEvent OnShowGridItemCheckValue(sParentKey, nRow, nCol, bValue, sTDStyle, sStyle)
    End Sub

    Private Sub m_tree_OnShowGridItemComboValue(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef sValue As String, ByRef sTDStyle As String, ByRef sStyle As String) Handles m_tree._OnShowGridItemComboValue
        RaiseEvent OnShowGridItemComboValue(sParentKey, nRow, nCol, sValue, sTDStyle, sStyle)
    End Sub

    Private Sub m_tree_OnShowGridItemImageLinkValue(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef sHRef As String, ByRef sTarget As String, ByRef sSrc As String, ByRef sImgWidth As String, ByRef sImgHeight As String, ByRef sTDStyle As String, ByRef sStyle As String) Handles m_tree._OnShowGridItemImageLinkValue
        RaiseEvent OnShowGridItemImageLinkValue(sParentKey, nRow, nCol, sHRef, sTarget, sSrc, sImgWidth, sImgHeight, sTDStyle, sStyle)
    End Sub

    Private Sub m_tree_OnShowGridItemImageValue(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef sSrc As String, ByRef sImgWidth As String, ByRef sImgHeight As String, ByRef sTDStyle As String, ByRef sStyle As String) Handles m_tree._OnShowGridItemImageValue
        RaiseEvent OnShowGridItemImageValue(sParentKey, nRow, nCol, sSrc, sImgWidth, sImgHeight, sTDStyle, sStyle)
    End Sub

    Private Sub m_tree_OnShowGridItemLinkValue(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef sValue As String, ByRef sHRef As String, ByRef sTarget As String, ByRef sTDStyle As String, ByRef sStyle As String) Handles m_tree._OnShowGridItemLinkValue
        RaiseEvent OnShowGridItemLinkValue(sParentKey, nRow, nCol, sValue, sHRef, sTarget, sTDStyle, sStyle)
    End Sub

    Private Sub m_tree_OnShowGridItemTextValue(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef objValue As Object, ByRef sDisplayValue As String, ByRef sTDStyle As String, ByRef sStyle As String) Handles m_tree._OnShowGridItemTextValue
        RaiseEvent OnShowGridItemTextValue(sParentKey, nRow, nCol, objValue, sDisplayValue, sTDStyle, sStyle)
    End Sub

    ''' <summary>
    ''' Forwards the lists of changed keys and new check values so page code can persist them.
    ''' </summary>
    Private Sub m_tree__OnTreeItemsCheckChange(ByRef aKey As System.Collections.ArrayList, ByRef aNewValue As System.Collections.ArrayList) Handles m_tree._OnTreeItemsCheckChange
        RaiseEvent OnTreeItemsCheckChange(aKey, aNewValue)
    End Sub

    ''' <summary>
    ''' The three lists carry row key, column and new value for each changed grid cell.
    ''' </summary>
    Private Sub m_tree__OnGridItemsValueChange(ByRef aKey As System.Collections.ArrayList, ByRef aCol As System.Collections.ArrayList, ByRef aNewValue As System.Collections.ArrayList) Handles m_tree._OnGridItemsValueChange
        RaiseEvent OnGridItemsValueChange(aKey, aCol, aNewValue)
    End Sub

    ''' <summary>
    ''' Lets page code supply a whole CI3ColValue for a cell instead of one of the typed value
    ''' events.
    ''' </summary>
    Private Sub m_tree__OnShowGridItemCustom(ByVal sParentKey As String, ByVal nRow As Integer, ByVal nCol As Integer, ByRef val As CI3ColValue) Handles m_tree._OnShowGridItemCustom
        RaiseEvent OnShowGridItemCustom(sParentKey, nRow, nCol, val)
    End Sub

    ''' <summary>
    ''' The key arrives as Object, and CStr turns it into the String the public event declares.
    ''' </summary>
    Private Sub m_tree_OnSelectChange(ByRef sKey As Object) Handles m_tree._OnSelectChange
        RaiseEvent OnSelectChange(CStr(sKey))
    End Sub

    ''' <summary>
    ''' Same conversion as for selection, here for a node being closed.
    ''' </summary>
    Private Sub m_tree_OnNodeCollapse(ByRef sKey As Object) Handles m_tree._OnNodeCollapse
        RaiseEvent OnNodeCollapse(CStr(sKey))
    End Sub

    ''' <summary>
    ''' Same conversion, for a node being opened.
    ''' </summary>
    Private Sub m_tree_OnNodeExpand(ByRef sKey As Object) Handles m_tree._OnNodeExpand
        RaiseEvent OnNodeExpand(CStr(sKey))
    End Sub

    ''' <summary>
    ''' The tree asks for each link it renders. GetPostBackEventReference with Me targets this
    ''' control, so the argument comes back unchanged to RaisePostBackEvent, where it is split into
    ''' key and action.
    ''' </summary>
    Private Sub m_tree_OnPostBackHRef(ByVal sArgument As String, ByRef sHRef As String) Handles m_tree._OnPostBackHRef
        sHRef = Page.GetPostBackEventReference(Me, sArgument)
    End Sub

#End Region

End Class
