' Represents one grid data row as a tree node. It holds an ordered list of cell values, one per
' column, appended with AddItemValue. It draws nothing in the tree view. In grid rendering it
' emits one row made of each value's cell HTML, in insertion order.
Option Strict Off
Option Explicit On

Imports System.Web

Public Class CI3ItemGrid
    Inherits CI3Node

    Private m_values As ArrayList

    Public Sub New(ByRef tree As CI3Tree, ByRef nodParent As CI3Folder, _
                    ByVal sKey As String)
        MyBase.New(tree, nodParent, sKey, "")

        m_values = New ArrayList

    End Sub

    Public Sub AddItemValue(ByRef val As CI3ColValue)
        m_values.Add(val)
    End Sub

    Public Function GetItemValue(ByVal nCol As Integer) As CI3ColValue
        ' An out-of-range index returns Nothing instead of throwing; with three values, both -1
        ' and 3 give Nothing.
        If nCol < 0 Or nCol >= m_values.Count Then Return Nothing

        Return CType(m_values(nCol), CI3ColValue)
    End Function

    Public Overrides Function GetNodeType() As CI3Tree.enumNodeType
        Return CI3Tree.enumNodeType.eItemGrid
    End Function

#Region "Protected code"

    Friend Overrides Function GetTreeHtml(ByRef req As HttpRequest) As String
        Return ""
    End Function

    Friend Overrides Function GetGridHtml(ByRef req As HttpRequest) As String
        Dim sHTML As String
        Dim i As Integer
        Dim val As CI3ColValue

        sHTML = CHtml.Row

        For i = 0 To m_values.Count - 1
            val = CType(m_values(i), CI3ColValue)
            sHTML &= val.GetHtml
        Next i

        sHTML &= CHtml._Row

        Return sHTML
    End Function

#End Region

End Class
