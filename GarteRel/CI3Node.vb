' Serves as the base for every tree node. It holds the key, caption, selection flag, attached
' data, owning tree, parent and child list, and derives its depth from the parent. Creating a node
' with a parent adds it to that parent's child list. Dispose and ChangeParent remove it again,
' keeping the parent link and the list consistent. Base rendering walks the children: tree
' rendering visits all of them, while grid rendering visits only eItemGrid children.
Option Strict Off
Option Explicit On

Imports System.Web

Public Class CI3Node

    Protected m_sKey As String
    Protected m_nLevel As Integer
    Protected m_sCaption As String
    Protected m_bIsSelected As Boolean
    Protected m_objData As Object
    Protected m_tree As CI3Tree
    Protected m_nodParent As CI3Node
    ''' <summary>
    ''' Public so each new node can add itself to its parent's list, and so folder rendering can
    ''' count children.
    ''' </summary>
    Public m_nodChildren As ArrayList

    Public ReadOnly Property Key() As String
        Get
            Return m_sKey
        End Get
    End Property

    Public Property Caption() As String
        Get
            Return m_sCaption
        End Get
        Set(ByVal Value As String)
            m_sCaption = Value
        End Set
    End Property

    Public ReadOnly Property Level() As Integer
        Get
            Return m_nLevel
        End Get
    End Property

    Public ReadOnly Property Parent() As CI3Node
        Get
            Return m_nodParent
        End Get
    End Property

    Public ReadOnly Property Tree() As CI3Tree
        Get
            Return m_tree
        End Get
    End Property

    Public Sub New(ByRef tree As CI3Tree, ByRef nodParent As CI3Folder, _
                   ByVal sKey As String, ByVal sCaption As String)
        MyBase.New()

        m_tree = tree
        m_nodParent = nodParent
        m_sKey = sKey
        m_sCaption = sCaption
        m_bIsSelected = False
        m_nodChildren = New ArrayList

        ' A root is level 1 and each child is one deeper; for example, a child of a level-2 folder
        ' is level 3.
        If m_nodParent Is Nothing Then
            m_nLevel = 1
        Else
            m_nLevel = m_nodParent.Level + 1
            m_nodParent.m_nodChildren.Add(Me)
        End If
    End Sub

    ''' <summary>
    ''' Only detaches the node from its parent; its own children keep their references to it.
    ''' </summary>
    Public Sub Dispose()

        If Not (m_nodParent Is Nothing) Then
            m_nodParent.m_nodChildren.Remove(Me)
        End If

    End Sub

    ''' <summary>
    ''' The base version has no body and so returns the enum's default value; every subclass shown
    ''' overrides it.
    ''' </summary>
    Public Overridable Function GetNodeType() As CI3Tree.enumNodeType

    End Function

    Public Overridable Sub SelectNode(Optional ByVal bIsSelected As Boolean = True)
        m_bIsSelected = bIsSelected
    End Sub

    Public Function GetItemData() As Object
        Return m_objData
    End Function

    Public Sub SetItemData(ByVal objData As Object)
        m_objData = objData
    End Sub

    ''' <summary>
    ''' Detaches from the old parent first so the node is never listed twice. Passing Nothing makes
    ''' it a root at level 1. Only this node's level is recomputed; descendants keep their previous
    ''' levels.
    ''' </summary>
    Friend Sub ChangeParent(ByRef nodParent As Object)

        If Not (m_nodParent Is Nothing) Then
            m_nodParent.m_nodChildren.Remove(Me)
            m_nodParent = Nothing
        End If

        m_nodParent = CType(nodParent, CI3Node)

        If m_nodParent Is Nothing Then
            m_nLevel = 1
        Else
            m_nLevel = m_nodParent.Level + 1
            m_nodParent.m_nodChildren.Add(Me)
        End If

    End Sub

#Region "Protected code"

    ''' <summary>
    ''' Concatenates the tree HTML of all direct children in list order. With no children it returns
    ''' Nothing, which callers' concatenation treats as empty.
    ''' </summary>
    Friend Overridable Function GetTreeHtml(ByRef req As HttpRequest) As String

        Dim i As Integer
        Dim nodChild As CI3Node
        Dim sHtml As String

        For i = 0 To m_nodChildren.Count - 1
            nodChild = CType(m_nodChildren(i), CI3Node)
            sHtml &= nodChild.GetTreeHtml(req)
        Next i

        Return sHtml

    End Function

    Friend Overridable Function GetGridHtml(ByRef req As HttpRequest) As String

        Dim i As Integer
        Dim nodChild As CI3Node
        Dim sHtml As String

        For i = 0 To m_nodChildren.Count - 1
            nodChild = CType(m_nodChildren(i), CI3Node)
            ' Only grid rows are emitted here; folders and tree items among the children are
            ' skipped, so grid rendering does not descend below the direct children.
            If nodChild.GetNodeType = CI3Tree.enumNodeType.eItemGrid Then
                sHtml &= nodChild.GetGridHtml(req)
            End If
        Next i

        Return sHtml

    End Function

#End Region

End Class
