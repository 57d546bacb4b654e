''' <summary>
''' Describes a grid template identified by a type id: an ordered list of column headers, plus
''' optional caption and footer text with their CSS classes. GetHeaderHtml emits a caption row when
''' the caption is non-empty, then one row holding each column's header cell in the order AddColumn
''' received them. The caption cell spans all current columns; for example, three columns give a
''' span of 3. GetFooterHtml likewise emits a spanning footer row only when footer text is set, and
''' otherwise returns Nothing. AddColumn returns Nothing.
''' </summary>
Public Class CI3Grid

    Private m_sGridTypeId As String
    Private m_sCaption As String
    Private m_sCssCaptionStyle As String
    Private m_sFooterText As String
    Private m_sCssFooterStyle As String
    Private m_aColumns As ArrayList

#Region " Properties "

    Public ReadOnly Property GridTypeId() As String
        Get
            Return m_sGridTypeId
        End Get
    End Property

    Public ReadOnly Property Cols() As ArrayList
        Get
            Return m_aColumns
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

    Public Property CssCaptionStyle() As String
        Get
            Return m_sCssCaptionStyle
        End Get
        Set(ByVal Value As String)
            m_sCssCaptionStyle = Value
        End Set
    End Property

    Public Property FooterText() As String
        Get
            Return m_sFooterText
        End Get

        Set(ByVal Value As String)
            m_sFooterText = Value
        End Set
    End Property

    Public Property CssFooterStyle() As String
        Get
            Return m_sCssFooterStyle
        End Get
        Set(ByVal Value As String)
            m_sCssFooterStyle = Value
        End Set
    End Property

#End Region

    Public Sub New(ByVal sGridTypeId As String)
        MyBase.New()

        m_sGridTypeId = sGridTypeId
        m_aColumns = New ArrayList

    End Sub

    Public Function AddColumn(ByRef col As CI3ColHeader) As Object
        m_aColumns.Add(col)
        Return Nothing
    End Function

#Region " Private Code "

    Friend Sub ClearColumns()
        m_aColumns.Clear()
    End Sub

    Friend Function GetHeaderHtml() As String
        Dim sHTML As String
        Dim i As Integer
        Dim col As CI3ColHeader

        'Paint caption at beginning
        If Not m_sCaption = "" Then
            sHTML = CHtml.Row
            sHTML &= CHtml.Cell(m_sCssCaptionStyle, "100%", "", CHtml.HALIGN.HALIGN_CENTER, _
                                CHtml.VALIGN.VALIGN_MIDDLE, 0, m_aColumns.Count)
            sHTML &= m_sCaption
            sHTML &= CHtml._Cell
            sHTML &= CHtml._Row
        End If

        sHTML &= CHtml.Row

        'Paint header
        For i = 0 To m_aColumns.Count - 1
            col = CType(m_aColumns(i), CI3ColHeader)
            sHTML &= col.GetHeaderHtml
        Next i

        sHTML &= CHtml._Row

        Return sHTML

    End Function

    Public Function GetFooterHtml() As String
        Dim sHTML As String

        If Not m_sFooterText = "" Then
            sHTML = CHtml.Row

            'Print footer text
            sHTML &= CHtml.Cell(m_sCssFooterStyle, "100%", "", CHtml.HALIGN.HALIGN_CENTER, CHtml.VALIGN.VALIGN_MIDDLE, _
                                                0, m_aColumns.Count)
            sHTML &= m_sFooterText
            sHTML &= CHtml._Cell

            sHTML &= CHtml._Row
        End If

        Return sHTML

    End Function

#End Region

End Class
