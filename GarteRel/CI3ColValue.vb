' Holds one grid cell's content for a row: an underlying value with its display text, plus cell
' and control styles, a link and an image, tied to its column header and owning row item. GetHtml
' picks the effective column type and emits the matching control or text inside a centred cell.
' The effective type is the cell's own custom type when the header is eColCustom, and the header's
' type otherwise. Editable controls receive ids from GetCtrlId. When save-on-change was requested
' at construction, they also get an onchange postback to the tree keyed by the row.
Option Strict Off
Option Explicit On

Imports System.Web

Public Class CI3ColValue

    Private m_itm As CI3ItemGrid
    Private m_col As CI3ColHeader
    Private m_CustomColumnType As CI3Tree.enumColumnType
    Private m_nColNo As Integer
    Private m_bSaveOnChange As Boolean
    Private m_sDisplayValue As String
    Private m_objValue As Object
    Private m_sHRef As String
    Private m_sTarget As String
    Private m_sImageSrc As String
    Private m_sImageWidth As String
    Private m_sImageHeight As String
    Private m_sTDStyle As String
    Private m_sStyle As String

#Region " Properties "

    ' Gets the ColHeader the current col belongs to
    Public ReadOnly Property ColHeader() As CI3ColHeader
        Get
            Return m_col
        End Get
    End Property

    ' Read or write the ColumnType from the current instance
    Public Property CustomColumnType() As CI3Tree.enumColumnType
        Get
            Return m_CustomColumnType
        End Get
        Set(ByVal Value As CI3Tree.enumColumnType)
            ' The value is kept only when the header is a custom column; for other columns the
            ' assignment is silently ignored and the getter keeps returning eColNormal.
            If m_col.ColumnType = CI3Tree.enumColumnType.eColCustom Then
                m_CustomColumnType = Value
            End If
        End Set
    End Property

    ' Gets the column number
    Public ReadOnly Property ColNo() As Integer
        Get
            Return m_nColNo
        End Get
    End Property

#End Region

    Public Sub New(ByRef col As CI3ColHeader, _
                   ByVal itm As CI3ItemGrid, _
                   ByVal nColNo As Integer, _
                   ByVal bSaveOnChange As Boolean)

        m_col = col
        m_itm = itm
        m_nColNo = nColNo
        ' A custom-column cell whose type is never set therefore renders as plain encoded text.
        m_CustomColumnType = CI3Tree.enumColumnType.eColNormal
        m_bSaveOnChange = bSaveOnChange

    End Sub

#Region "Value"

    ' Gets the display value
    Public Function GetDisplayValue() As String
        Return m_sDisplayValue
    End Function

    ' Return the underlying value associated to the Display value row
    Public Function GetValue() As Object
        Return m_objValue
    End Function

    ' Set underlying value, and the associated DisplayedValue
    Public Sub SetValue(ByRef objValue As Object, Optional ByVal sDisplayValue As String = Nothing)
        m_objValue = objValue
        ' When no display text is given, it is derived from the value. For example, 42 becomes
        ' "42", and a Nothing value becomes an empty string through Convert.ToString.
        If sDisplayValue Is Nothing Then
            m_sDisplayValue = Convert.ToString(objValue)
        Else
            m_sDisplayValue = sDisplayValue
        End If
    End Sub

#End Region

#Region "Style"

    Public Sub SetStyle(ByVal sTDStyle As String, ByVal sStyle As String)
        m_sTDStyle = sTDStyle
        m_sStyle = sStyle
    End Sub

#End Region

#Region "Link"

    Public Sub GetLink(ByRef sHRef As String, ByRef sTarget As String)
        sHRef = m_sHRef
        sTarget = m_sTarget
    End Sub

    Public Sub SetLink(ByVal sHRef As String, ByVal sTarget As String)
        m_sHRef = sHRef
        m_sTarget = sTarget
    End Sub

#End Region

#Region "Image"

    Public Sub GetImage(ByRef sSrc As String, ByRef sImgWidth As String, ByRef sImgHeight As String)
        sSrc = m_sImageSrc
        sImgWidth = m_sImageWidth
        sImgHeight = m_sImageHeight
    End Sub


    Public Sub SetImage(ByVal sSrc As String, ByVal sImgWidth As String, ByVal sImgHeight As String)
        m_sImageSrc = sSrc
        m_sImageWidth = sImgWidth
        m_sImageHeight = sImgHeight
    End Sub


#End Region

#Region "Private Code"

    Friend Function GetHtml() As String
        Dim col As CI3Tree.enumColumnType
        Dim sHTML, sDisplayValue, sValue As String
        Dim bMore As Boolean
        Dim bChecked As Boolean

        ' The cell opens with the per-cell TD style and no width; the column header's width is
        ' applied only in the header row.
        sHTML = CHtml.Cell(m_sTDStyle, "", "", CHtml.HALIGN.HALIGN_CENTER, CHtml.VALIGN.VALIGN_MIDDLE, 0, 0)

        If m_col.ColumnType = CI3Tree.enumColumnType.eColCustom Then
            col = m_CustomColumnType
        Else
            col = m_col.ColumnType
        End If

        Select Case col
            Case CI3Tree.enumColumnType.eColCheckBox

                sHTML &= CHtml.CheckBox(GetCtrlId, CType(m_objValue, Boolean), m_sStyle, GetOnChangeScript)

            Case CI3Tree.enumColumnType.eColComboBox

                sHTML &= CHtml.ComboBox(GetCtrlId, m_sStyle, GetOnChangeScript)

                ' EnumComboItem resets the header's cursor. The loop still emits the item returned
                ' by the call that reports False, so the last option is included. An option is
                ' marked selected when its value equals the cell's value. For example, with items
                ' ("1","Yes") and ("2","No") and value "2", only "No" is selected.
                bMore = m_col.EnumComboItem
                Do While bMore
                    bMore = m_col.GetNextComboItem(sValue, sDisplayValue)
                    bChecked = False
                    If sValue = m_objValue Then bChecked = True
                    sHTML += CHtml.ComboBoxItem(sValue, sDisplayValue, bChecked)
                Loop

                sHTML &= CHtml._ComboBox

            Case CI3Tree.enumColumnType.eColImage

                sHTML &= CHtml.Image(m_sImageSrc, m_sStyle, m_sImageWidth, m_sImageHeight, 0)

            Case CI3Tree.enumColumnType.eColImageLink

                sHTML &= CHtml.Link(m_sHRef, m_sStyle, m_sTarget) & _
                            CHtml.Image(m_sImageSrc, m_sStyle, m_sImageWidth, m_sImageHeight, 0) & _
                       CHtml._Link

            Case CI3Tree.enumColumnType.eColLink

                sHTML &= CHtml.Link(m_sHRef, m_sStyle, m_sTarget) & _
                            HttpUtility.HtmlEncode(m_sDisplayValue) & _
                       CHtml._Link

            Case CI3Tree.enumColumnType.eColNormal

                ' Display text is HTML-encoded for normal and link cells; image cells emit no text
                ' at all.
                sHTML &= HttpUtility.HtmlEncode(m_sDisplayValue)

            Case CI3Tree.enumColumnType.eColTextBox

                sHTML &= CHtml.TextBox(GetCtrlId, m_sDisplayValue, m_sStyle, _
                                    m_col.TextBoxSize, m_col.TextBoxMaxLen, GetOnChangeScript)

            Case CI3Tree.enumColumnType.eColOption

                ' Option buttons get no onchange script, so they never trigger the save-on-change
                ' postback.
                sHTML &= CHtml.OptionButton(GetCtrlId, CType(m_objValue, Boolean), m_sStyle)

        End Select

        sHTML &= CHtml._Cell

        Return sHTML

    End Function

    ''' <summary>
    ''' Builds the id from prefix, control kind, row key and column number, joined by the separator
    ''' constant. The kind comes from the header's declared type, not the cell's custom type, so it
    ''' is empty for any other type, including eColCustom.
    ''' </summary>
    Private Function GetCtrlId() As String
        Dim sCtrl As String
        sCtrl = ""

        Select Case m_col.ColumnType
            Case CI3Tree.enumColumnType.eColCheckBox
                sCtrl = CI3Tree.SELREVO_CTRL_CHECKBOX
            Case CI3Tree.enumColumnType.eColComboBox
                sCtrl = CI3Tree.SELREVO_CTRL_COMBOBOX
            Case CI3Tree.enumColumnType.eColTextBox
                sCtrl = CI3Tree.SELREVO_CTRL_TEXTBOX
            Case CI3Tree.enumColumnType.eColOption
                sCtrl = CI3Tree.SELREVO_CTRL_OPTIONBTN
        End Select

        Return CI3Tree.SELREVO_CTRL_PREFIX & CI3Tree.SELREVO_SEP & sCtrl & CI3Tree.SELREVO_SEP & m_itm.Key & CI3Tree.SELREVO_SEP & Convert.ToString(m_col.No)
    End Function

    Private Function GetOnChangeScript() As String

        ' Returns the complete onchange attribute that posts the change action with the row key,
        ' or an empty string so no attribute is written.
        If m_bSaveOnChange Then
            Return "onchange=""" & m_itm.Tree.MakePostBackHRef(CI3Tree.SELREVO_ACTION_CHANGE, m_itm.Key) & """"
        Else
            Return ""
        End If

    End Function

#End Region

End Class
