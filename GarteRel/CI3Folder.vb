' Renders a tree node that can hold children. A visible folder draws a one-row table with two
' links that post back to the tree with the node key: an expand/collapse icon and a selectable
' caption. When the folder is expanded, it asks the tree to build its children on first render, or
' on every render if the tree does not cache, then appends the base-class rendering of those
' children. A hidden folder draws no row of its own, and its level is lowered by one so its
' children indent one step less.
Option Strict Off
Option Explicit On

Imports System.Web

Public Class CI3Folder
    Inherits CI3Node

    Private m_sImage As String
    Private m_sTDClass As String
    Private m_sAClass As String
    Private m_sASelectedClass As String
    Private m_bIsVisible As Boolean
    Private m_bIsExpanded As Boolean
    Private m_bChildrenCached As Boolean
    Private m_sOpenImage As String
    Private m_sCloseImage As String
    Private m_sEmptyImage As String
    Private m_sGridTypeId As String

    Public Property Expanded() As Boolean
        Get
            Return m_bIsExpanded
        End Get
        Set(ByVal Value As Boolean)
            m_bIsExpanded = Value
        End Set
    End Property

    ' Defines the data template name to use to paint the current node.
    Public Property GridTypeId() As String
        Get
            Return m_sGridTypeId
        End Get
        Set(ByVal Value As String)
            m_sGridTypeId = Value
        End Set
    End Property

    ''' <summary>
    ''' Set to True once the tree has been asked to create the children. The empty-folder icon
    ''' appears only after that, so a folder never opened shows the closed icon even if it has no
    ''' children.
    ''' </summary>
    Friend Property ChildrenCached() As Boolean
        Get
            Return m_bChildrenCached
        End Get
        Set(ByVal Value As Boolean)
            m_bChildrenCached = Value
        End Set
    End Property


    Public Sub New(ByRef tree As CI3Tree, ByRef nodParent As CI3Folder, _
                  ByVal sKey As String, ByVal sCaption As String, _
                  ByVal sOpenImage As String, ByVal sCloseImage As String, ByVal sEmptyImage As String, _
                  ByVal sTDClass As String, ByVal sAClass As String, ByVal sASelectedClass As String, _
                  ByVal bIsVisible As Boolean, ByVal bIsExpanded As Boolean)
        MyBase.New(tree, nodParent, sKey, sCaption)

        m_sTDClass = sTDClass
        m_sAClass = sAClass
        m_sASelectedClass = sASelectedClass
        m_sOpenImage = sOpenImage
        m_sCloseImage = sCloseImage
        m_sEmptyImage = sEmptyImage
        m_bIsVisible = bIsVisible
        m_bIsExpanded = bIsExpanded
        m_bChildrenCached = False

        ' The base constructor has already set the level from the parent. A hidden root thus drops
        ' from 1 to 0, and children created later compute 0 + 1 = 1, drawing without indentation.
        If m_bIsVisible = False Then
            m_nLevel -= 1
        End If

    End Sub

    Public Sub CollapseNode()
        m_bIsExpanded = False
    End Sub

    Public Sub ExpandNode()
        m_bIsExpanded = True
    End Sub

    Public Overrides Function GetNodeType() As CI3Tree.enumNodeType
        Return CI3Tree.enumNodeType.eFolder
    End Function

#Region "private code"

    Friend Overrides Function GetTreeHtml(ByRef req As HttpRequest) As String

        Dim sImage, sLink, sTD1, sTD2, sEndAll, sSpaces, sClass As String
        Dim i As Integer

        If m_bIsVisible = True Then

            ' Indentation is five spaces for each level beyond the first; for example, level 3
            ' gives 10 spaces.
            For i = 1 To m_nLevel - 1
                sSpaces &= CHtml.Space & CHtml.Space & CHtml.Space & CHtml.Space & CHtml.Space
            Next i

            ' The empty icon wins over the open and closed icons, but only after the children have
            ' been built and none were found.
            If Me.m_bChildrenCached = True And m_nodChildren.Count = 0 Then
                sImage = CHtml.Image(m_sEmptyImage, "", "", "", 0)
            ElseIf m_bIsExpanded = False Then
                sImage = CHtml.Image(m_sCloseImage, "", "", "", 0)
            Else
                sImage = CHtml.Image(m_sOpenImage, "", "", "", 0)
            End If

            'Selected or not
            If m_bIsSelected = True Then
                sClass = m_sASelectedClass
            Else
                sClass = m_sAClass
            End If

            ' The narrow first cell holds the indentation and the icon. The icon link posts the
            ' collapse/expand action for this key.
            sTD1 = CHtml.Cell("", "2%", "", CHtml.HALIGN.HALIGN_CENTER, CHtml.VALIGN.VALIGN_MIDDLE, 0, 0) & _
                        sSpaces & _
                        CHtml.Link("javascript:" & Me.m_tree.MakePostBackHRef(CI3Tree.SELREVO_ACTION_COLLAPSEEXPAND, m_sKey), "", "") & _
                        sImage & _
                        CHtml._Link & _
                   CHtml._Cell

            ' The caption link posts the select action. Its class reflects the selection state,
            ' and the caption is HTML-encoded.
            sTD2 = CHtml.Cell(m_sTDClass, "100%", "", CHtml.HALIGN.HALIGN_CENTER, CHtml.VALIGN.VALIGN_MIDDLE, 0, 0) & _
                        CHtml.Link("javascript:" & Me.m_tree.MakePostBackHRef(CI3Tree.SELREVO_ACTION_SELECT, m_sKey), sClass, "") & _
                        HttpUtility.HtmlEncode(m_sCaption) & _
                        CHtml._Link & _
                   CHtml._Cell

            sEndAll = CHtml.Table("", "100%", "", CHtml.HALIGN.HALIGN_CENTER, 0, 0, 0) & _
                        CHtml.Row & _
                        sTD1 & _
                        sTD2 & _
                        CHtml._Row & _
                      CHtml._Table

        Else
            sEndAll = ""
        End If

        ' Children are rendered whenever the folder is expanded, even when the folder itself is
        ' hidden, so a hidden expanded root still shows its contents.
        If m_bIsExpanded = True Then
            ' The flag is set before CreateChildren is called. Under eNoCache the children are
            ' rebuilt on every render.
            If (m_bChildrenCached = False) Or (m_tree.CacheStyle = CI3Tree.enumCacheStyle.eNoCache) Then
                m_bChildrenCached = True
                m_tree.CreateChildren(Me)
            End If

            Return sEndAll & MyBase.GetTreeHtml(req)
        Else
            Return sEndAll
        End If

    End Function

    ''' <summary>
    ''' Delegates to the base class, which emits grid rows only for direct children of type
    ''' eItemGrid.
    ''' </summary>
    Friend Overrides Function GetGridHtml(ByRef req As HttpRequest) As String
        Return MyBase.GetGridHtml(req)
    End Function

#End Region

End Class
