' Describes one grid column: its number, header text, column and header kind, cell width and
' style, text-box sizing and, for combo-box columns only, a list of value/display pairs. Callers
' add combo items with AddComboItem and read them back by calling EnumComboItem, which resets a
' shared cursor, then calling GetNextComboItem repeatedly. Because that cursor lives in the
' header, only one walk over the items can run at a time. GetHeaderHtml builds the header cell
' that the grid places in its header row.
Option Strict Off
Option Explicit On

Public Class CI3ColHeader

    Private Class _comboitem
        Public Value As String
        Public Display As String
    End Class

    Private m_nNo As Integer
    Private m_sHeader As String
    Private m_eColumnType As CI3Tree.enumColumnType
    Private m_eHeaderType As CI3Tree.enumHeaderType
    Private m_sWidth As String
    Private m_sCssStyle As String
    Private m_sTextBoxSize As String
    Private m_sTextBoxMaxLen As String
    Private m_nIndex As Integer
    ''' <summary>
    ''' Holds _comboitem entries in the order they were added, and is the only store of combo values
    ''' for the column.
    ''' </summary>
    Private m_comboitems As ArrayList

#Region "Properties"

    Public ReadOnly Property No() As Integer
        Get
            Return m_nNo
        End Get
    End Property

    Public Property HeaderText() As String
        Get
            Return m_sHeader
        End Get
        Set(ByVal Value As String)
            m_sHeader = Value
        End Set
    End Property

    Public ReadOnly Property ColumnType() As CI3Tree.enumColumnType
        Get
            Return m_eColumnType
        End Get
    End Property

    Public ReadOnly Property HeaderType() As CI3Tree.enumHeaderType
        Get
            Return m_eHeaderType
        End Get
    End Property

    Public Property TDWidth() As String
        Get
            Return m_sWidth
        End Get
        Set(ByVal Value As String)
            m_sWidth = Value
        End Set
    End Property

    Public Property TDCssStyle() As String
        Get
            Return m_sCssStyle
        End Get
        Set(ByVal Value As String)
            m_sCssStyle = Value
        End Set
    End Property

    Public Property TextBoxSize() As String
        Get
            Return m_sTextBoxSize
        End Get
        Set(ByVal Value As String)
            m_sTextBoxSize = Value
        End Set
    End Property

    Public Property TextBoxMaxLen() As String
        Get
            Return m_sTextBoxMaxLen
        End Get
        Set(ByVal Value As String)
            m_sTextBoxMaxLen = Value
        End Set
    End Property
#End Region

    Public Sub New(ByVal nNo As Integer, ByVal sHeader As String, ByVal eColumnType As CI3Tree.enumColumnType, _
                    ByVal eHeaderType As CI3Tree.enumHeaderType, ByVal sWidth As String, ByVal sStyle As String)
        MyBase.New()

        m_nNo = nNo
        m_sHeader = sHeader
        m_eColumnType = eColumnType
        m_eHeaderType = eHeaderType
        m_sWidth = sWidth
        m_sCssStyle = sStyle

        ' The combo list exists only for combo-box columns, which is why AddComboItem,
        ' EnumComboItem and ClearComboItems check the column type before touching it.
        If m_eColumnType = CI3Tree.enumColumnType.eColComboBox Then
            m_comboitems = New ArrayList
        End If

    End Sub

#Region "ComboBox Items"

    Public Sub AddComboItem(ByVal sValue As String, ByVal sDisplay As String)
        If m_eColumnType <> CI3Tree.enumColumnType.eColComboBox Then
            Exit Sub
        End If

        Dim item As New _comboitem

        item.Value = sValue
        item.Display = sDisplay

        m_comboitems.Add(item)
    End Sub

    ''' <summary>
    ''' Returns True only for a combo column with at least one item, and positions the cursor on the
    ''' first item so GetNextComboItem can be called.
    ''' </summary>
    Public Function EnumComboItem() As Boolean
        If m_eColumnType <> CI3Tree.enumColumnType.eColComboBox Then
            Return False
        End If

        If m_comboitems.Count = 0 Then
            Return False
        Else
            m_nIndex = 0
            Return True
        End If
    End Function

    ''' <summary>
    ''' Call only after EnumComboItem returned True. It hands back the item at the cursor and then
    ''' reports whether another one remains, so the caller must use the values even when the result
    ''' is False. With two items, the first call returns item 0 and True, and the second returns
    ''' item 1 and False.
    ''' </summary>
    Public Function GetNextComboItem(ByRef sValue As String, ByRef sDisplay As String) As Boolean
        Dim item As _comboitem

        item = CType(m_comboitems(m_nIndex), _comboitem)
        m_nIndex += 1
        sValue = item.Value
        sDisplay = item.Display

        If m_nIndex < m_comboitems.Count Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub ClearComboItems()
        If m_eColumnType <> CI3Tree.enumColumnType.eColComboBox Then
            Exit Sub
        End If

        m_comboitems.Clear()
    End Sub


#End Region

#Region "Private Code"

    Friend Function GetHeaderHtml() As String
        Dim sHTML As String

        ' Normal and sortable headers render the same centred cell holding the header text. For
        ' any other header type the result stays Nothing, which string concatenation treats as
        ' empty.
        If m_eHeaderType = CI3Tree.enumHeaderType.eHeaderNormal Then
            sHTML = CHtml.Cell(m_sCssStyle, m_sWidth, "", CHtml.HALIGN.HALIGN_CENTER, CHtml.VALIGN.VALIGN_MIDDLE, 0, 0) & _
                        m_sHeader & _
                    CHtml._Cell
        ElseIf m_eHeaderType = CI3Tree.enumHeaderType.eHeaderSort Then
            sHTML = CHtml.Cell(m_sCssStyle, m_sWidth, "", CHtml.HALIGN.HALIGN_CENTER, CHtml.VALIGN.VALIGN_MIDDLE, 0, 0) & _
                        m_sHeader & _
                    CHtml._Cell
        End If
        Return sHTML
    End Function

#End Region

End Class
