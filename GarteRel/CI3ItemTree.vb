' Represents a leaf tree node that shows an image and caption, optionally linked to a URL and
' frame target, and keeps a check state. Tree rendering depends on the tree's style. Explorer
' style draws nothing. Checkbox style puts a checkbox cell before the icon. Other styles draw only
' the icon and caption. Selection changes only the CSS class of the caption link. Grid rendering
' produces Nothing.
Option Strict Off
Option Explicit On

Imports System.Web

Public Class CI3ItemTree
    Inherits CI3Node

    Private m_sImage As String
    Private m_sTDClass As String
    Private m_sAClass As String
    Private m_sASelectedClass As String
    Private m_sHRef As String
    Private m_sTarget As String
    Private m_bChecked As Boolean

    Public Property Image() As String
        Get
            Return m_sImage
        End Get
        Set(ByVal Value As String)
            m_sImage = Value
        End Set
    End Property

    Public Property HRef() As String
        Get
            Return m_sHRef
        End Get
        Set(ByVal Value As String)
            m_sHRef = Value
        End Set
    End Property

    Public Property Target() As String
        Get
            Return m_sTarget
        End Get
        Set(ByVal Value As String)
            m_sTarget = Value
        End Set
    End Property

    Public Sub New(ByRef tree As CI3Tree, ByRef nodParent As CI3Folder, _
                  ByVal sKey As String, ByVal sCaption As String, _
                  ByVal sImage As String, ByVal sHRef As String, ByVal sTarget As String, _
                  ByVal sClass As String, ByVal sClassLink As String, ByVal sClassSelected As String)
        MyBase.New(tree, nodParent, sKey, sCaption)

        m_sTDClass = sClass
        m_sAClass = sClassLink
        m_sASelectedClass = sClassSelected
        m_sHRef = sHRef
        m_sTarget = sTarget
        m_sImage = sImage
        m_bChecked = False

    End Sub

    Public Function IsChecked() As Boolean
        Return m_bChecked
    End Function

    ''' <summary>
    ''' The overload without an argument toggles the check state; the one taking a Boolean sets it
    ''' outright.
    ''' </summary>
    Public Sub CheckNode()
        m_bChecked = Not m_bChecked
    End Sub

    Public Sub CheckNode(ByVal bChecked As Boolean)
        m_bChecked = bChecked
    End Sub

    Public Overrides Function GetNodeType() As CI3Tree.enumNodeType
        Return CI3Tree.enumNodeType.eItemTree
    End Function

#Region "Protected code"

    Friend Overrides Function GetTreeHtml(ByRef req As HttpRequest) As String

        Dim i As Integer
        Dim sLink, sTD1, sTD2, sEndAll, sSpaces, sClass As String

        ' In explorer style, plain items are not drawn at all; only folders appear.
        If m_tree.TreeStyle = CI3Tree.enumTreeStyle.eTreeExplorer Then
            Return ""
        Else

            ' Indentation matches folders: five spaces for each level beyond the first.
            For i = 1 To m_nLevel - 1
                sSpaces &= CHtml.Space & CHtml.Space & CHtml.Space & CHtml.Space & CHtml.Space
            Next i

            'Selected or not
            If m_bIsSelected = True Then
                sClass = m_sASelectedClass
            Else
                sClass = m_sAClass
            End If

            If m_tree.TreeStyle = CI3Tree.enumTreeStyle.eTreeCheckBox Then
                ' The checkbox id joins the check prefix, checkbox kind, node key and a fixed
                ' column part "0". It carries no onchange script, so checking it causes no
                ' postback by itself.
                sTD1 = CHtml.Cell("", "2%", "", CHtml.HALIGN.HALIGN_CENTER, CHtml.VALIGN.VALIGN_MIDDLE, 0, 0) & _
                            sSpaces & _
                            CHtml.CheckBox(CI3Tree.SELREVO_CTRL_PREFIXCHECK & CI3Tree.SELREVO_SEP & CI3Tree.SELREVO_CTRL_CHECKBOX & CI3Tree.SELREVO_SEP & m_sKey & CI3Tree.SELREVO_SEP & "0", _
                                m_bChecked, "", "") & _
                       CHtml._Cell & _
                       CHtml.Cell("", "2%", "", CHtml.HALIGN.HALIGN_CENTER, CHtml.VALIGN.VALIGN_MIDDLE, 0, 0) & _
                            CHtml.Link(m_sHRef, "", m_sTarget) & _
                            CHtml.Image(m_sImage, "", "", "", 0) & _
                            CHtml._Link & _
                       CHtml._Cell
            Else
                sTD1 = CHtml.Cell("", "2%", "", CHtml.HALIGN.HALIGN_CENTER, CHtml.VALIGN.VALIGN_MIDDLE, 0, 0) & _
                            sSpaces & _
                            CHtml.Link(m_sHRef, "", m_sTarget) & _
                            CHtml.Image(m_sImage, "", "", "", 0) & _
                            CHtml._Link & _
                       CHtml._Cell
            End If

            ' Without an href the caption is plain encoded text, so the selected and unselected
            ' link classes have no effect.
            If m_sHRef = "" Then
                sLink = HttpUtility.HtmlEncode(m_sCaption)
            Else
                sLink = CHtml.Link(m_sHRef, sClass, m_sTarget) & _
                            HttpUtility.HtmlEncode(m_sCaption) & _
                        CHtml._Link
            End If

            sTD2 = CHtml.Cell(m_sTDClass, "100%", "", CHtml.HALIGN.HALIGN_CENTER, CHtml.VALIGN.VALIGN_MIDDLE, 0, 0) & _
                        sLink & _
                   CHtml._Cell

            sEndAll = CHtml.Table("", "100%", "", CHtml.HALIGN.HALIGN_CENTER, 0, 0, 0) & _
                        CHtml.Row & _
                        sTD1 & _
                        sTD2 & _
                        CHtml._Row & _
                      CHtml._Table

            Return sEndAll

        End If

    End Function

    ''' <summary>
    ''' The empty body returns Nothing, which replaces the base behaviour of rendering grid
    ''' children.
    ''' </summary>
    Friend Overrides Function GetGridHtml(ByRef req As HttpRequest) As String

    End Function

#End Region

End Class
