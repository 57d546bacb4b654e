''' <summary>
''' Builds HTML markup as plain strings. Each shared method returns one tag or one complete element
''' and keeps no state between calls. Callers concatenate the results in document order: an opener
''' such as Form, Table, Row, Cell, ComboBox or Link, then the content, then the matching
''' underscore-prefixed closer, whose nesting the caller must keep balanced. Element builders
''' assemble their attributes from the Attr helpers at the end of the class, and most of those
''' helpers return an empty string for an empty argument, so an omitted option leaves no attribute
''' behind. Arguments go into the markup exactly as passed.
''' </summary>
Friend Class CHtml

    ''' <summary>
    ''' Turned into the align attribute by AttrHAlign, one member per value: center, left or right.
    ''' </summary>
    Public Enum HALIGN
        HALIGN_CENTER
        HALIGN_LEFT
        HALIGN_RIGHT
    End Enum
    ''' <summary>
    ''' Turned into the valign attribute by AttrVAlign: middle, top or bottom.
    ''' </summary>
    Public Enum VALIGN
        VALIGN_MIDDLE
        VALIGN_TOP
        VALIGN_BOTTOM
    End Enum
    ''' <summary>
    ''' An empty sValue omits the value attribute entirely, so Hidden("id", "") produces an input
    ''' carrying only type and name.
    ''' </summary>
    Public Shared Function Hidden(ByVal sName As String, ByVal sValue As String) As String
        Return "<input type=""hidden"" " & AttrName(sName) & AttrValue(sValue) & " >" & vbCrLf
    End Function
#Region " Form "
    ''' <summary>
    ''' The form always uses post. Name and action are written even when empty, unlike the Attr
    ''' helpers, which drop empty values.
    ''' </summary>
    Public Shared Function Form(ByVal sName As String, ByVal sAction As String) As String
        Return "<form name=""" & sName & """ method=""post"" action=""" & sAction & """>" & vbCrLf
    End Function
    Public Shared Function _Form() As String
        Return "</form>" & vbCrLf
    End Function
#End Region
#Region " Table "
    ''' <summary>
    ''' A non-empty sClass overrides every layout argument, so only the class attribute is written.
    ''' With no class, padding, spacing and border are always written, even at zero, so Table()
    ''' gives width 100%, align center, cellpadding 0, cellspacing 0 and border 0.
    ''' </summary>
    Public Shared Function Table(Optional ByVal sClass As String = "", Optional ByVal sWidth As String = "100%", Optional ByVal sHeight As String = "", Optional ByVal HAlign As HALIGN = HALIGN.HALIGN_CENTER, Optional ByVal nPadding As Integer = 0, Optional ByVal nSpacing As Integer = 0, Optional ByVal nBorder As Integer = 0) As String
        If sClass = "" Then
            Return "<table" & AttrWidth(sWidth) & AttrHeight(sHeight) & AttrHAlign(HAlign) & AttrPadding(nPadding) & AttrSpacing(nSpacing) & AttrBorder(nBorder) & ">" & vbCrLf
        Else
            Return "<table" & AttrClass(sClass) & ">" & vbCrLf
        End If
    End Function
    Public Shared Function _Table() As String
        Return "</table>" & vbCrLf
    End Function
    ''' <summary>
    ''' Row and _Row take no attributes. Cells go between them through Cell and _Cell.
    ''' </summary>
    Public Shared Function Row() As String
        Return "<tr>" & vbCrLf
    End Function
    Public Shared Function _Row() As String
        Return "</tr>" & vbCrLf
    End Function
#End Region
#Region " Link "
    ''' <summary>
    ''' Leaves the anchor open for the link text or an Image, which must be followed by _Link. No
    ''' line break is appended, so the link can sit inline with surrounding text.
    ''' </summary>
    Public Shared Function Link(ByVal sHRef As String, Optional ByVal sClass As String = "", Optional ByVal sTarget As String = "") As String
        Return "<a " & AttrClass(sClass) & " href=""" & sHRef & """ " & AttrTarget(sTarget) & ">"
    End Function
    Public Shared Function _Link() As String
        Return "</a>"
    End Function
#End Region
#Region " Image "
    ''' <summary>
    ''' The border is always written and defaults to 0. Width and height appear only when non-empty.
    ''' </summary>
    Public Shared Function Image(ByVal sSrc As String, Optional ByVal sClass As String = "", Optional ByVal sWidth As String = "", Optional ByVal sHeight As String = "", Optional ByVal nBorder As Integer = 0) As String
        Return "<img src=""" & sSrc & """ " & AttrClass(sClass) & AttrWidth(sWidth) & AttrHeight(sHeight) & AttrBorder(nBorder) & ">"
    End Function
#End Region
#Region " CheckBox "
    ''' <summary>
    ''' The value is always TRUE. A browser submits a checkbox only when it is checked, so the
    ''' posted field is either TRUE or absent. sScript is inserted raw inside the tag, for example
    ''' as an event attribute.
    ''' </summary>
    Public Shared Function CheckBox(ByVal sName As String, ByVal bChecked As Boolean, Optional ByVal sClass As String = "", Optional ByVal sScript As String = "") As String
        If bChecked Then
            Return "<input " & AttrName(sName) & AttrClass(sClass) & " type=""checkbox"" value=""TRUE"" checked " & sScript & " >"
        Else
            Return "<input " & AttrName(sName) & AttrClass(sClass) & " type=""checkbox"" value=""TRUE"" " & sScript & " >"
        End If
    End Function
#End Region
#Region " OptionButton "
    ''' <summary>
    ''' Every radio gets the value TRUE. Radios that share sName form one group, and checking one of
    ''' them unchecks the others in the browser.
    ''' </summary>
    Public Shared Function OptionButton(ByVal sName As String, ByVal bChecked As Boolean, Optional ByVal sClass As String = "") As String
        If bChecked Then
            Return "<input " & AttrName(sName) & AttrClass(sClass) & " type=""radio"" value=""TRUE"" checked>" & vbCrLf
        Else
            Return "<input " & AttrName(sName) & AttrClass(sClass) & " type=""radio"" value=""TRUE"">" & vbCrLf
        End If
    End Function
#End Region
#Region " TextBox "
    ''' <summary>
    ''' Size and maximum length are passed as strings and are omitted when empty. sScript is
    ''' inserted raw, as in CheckBox.
    ''' </summary>
    Public Shared Function TextBox(ByVal sName As String, Optional ByVal sValue As String = "", Optional ByVal sClass As String = "", Optional ByVal sSize As String = "", Optional ByVal sMaxLen As String = "", Optional ByVal sScript As String = "") As String
        Return "<input type=""text"" " & AttrName(sName) & AttrValue(sValue) & AttrClass(sClass) & AttrSize(sSize) & AttrMaxLen(sMaxLen) & " " & sScript & " >" & vbCrLf
    End Function
#End Region
#Region " ComboBox "
    ''' <summary>
    ''' Opens the select element. Follow it with one ComboBoxItem per choice and then _ComboBox.
    ''' </summary>
    Public Shared Function ComboBox(ByVal sName As String, Optional ByVal sClass As String = "", Optional ByVal sScript As String = "") As String
        Return "<select" & AttrName(sName) & AttrClass(sClass) & " " & sScript & " >" & vbCrLf
    End Function
    ''' <summary>
    ''' Returns a complete option element. bIsSelected adds the selected flag, so that option is
    ''' shown first when the page loads.
    ''' </summary>
    Public Shared Function ComboBoxItem(ByVal sValue As String, ByVal sDisplay As String, Optional ByVal bIsSelected As Boolean = False)
        If bIsSelected Then
            Return "<option value=""" & sValue & """ selected>" & sDisplay & "</option>" & vbCrLf
        Else
            Return "<option value=""" & sValue & """>" & sDisplay & "</option>" & vbCrLf
        End If
    End Function
    Public Shared Function _ComboBox() As String
        Return "</select>" & vbCrLf
    End Function
#End Region
#Region " Cell "
    ''' <summary>
    ''' With a class, only the class, width and colspan are kept, and height, alignment and border
    ''' are dropped. The width still defaults to 100%, so pass "" to leave a class-styled cell
    ''' without a width attribute.
    ''' </summary>
    Public Shared Function Cell(Optional ByVal sClass As String = "", Optional ByVal sWidth As String = "100%", Optional ByVal sHeight As String = "", Optional ByVal HAlign As HALIGN = HALIGN.HALIGN_CENTER, Optional ByVal VAlign As VALIGN = VALIGN.VALIGN_MIDDLE, Optional ByVal nBorder As Integer = 0, Optional ByVal nSpan As Integer = 0) As String
        If sClass = "" Then
            Return "<td" & AttrWidth(sWidth) & AttrHeight(sHeight) & AttrHAlign(HAlign) & AttrVAlign(VAlign) & AttrBorder(nBorder) & AttrSpan(nSpan) & ">" & vbCrLf
        Else
            Return "<td" & AttrClass(sClass) & AttrWidth(sWidth) & AttrSpan(nSpan) & ">" & vbCrLf
        End If

    End Function
    Public Shared Function _Cell() As String
        Return "</td>" & vbCrLf
    End Function
#End Region
#Region " Space "
    ''' <summary>
    ''' Returns the non-breaking space entity, with no line break.
    ''' </summary>
    Public Shared Function Space() As String
        Return "&nbsp;"
    End Function
#End Region
    ''' <summary>
    ''' Returns a bare br tag without vbCrLf, so it stays inline in the generated source.
    ''' </summary>
    Public Shared Function LineBreak()
        Return "<br>"
    End Function
#Region " Attributes "
    '
    '   HTML Attributes
    '
    Public Shared Function AttrName(Optional ByVal sName As String = "") As String
        ' String attribute helpers follow the same rule. An empty input returns "", and anything
        ' else returns the attribute padded with a space on each side. The doubled spaces that
        ' result between attributes do not change how the page renders.
        If sName = "" Then
            Return ""
        Else
            Return " name=""" & sName & """ "
        End If
    End Function
    Public Shared Function AttrValue(Optional ByVal sValue As String = "") As String
        If sValue = "" Then
            Return ""
        Else
            Return " value=""" & sValue & """ "
        End If
    End Function
    Public Shared Function AttrClass(Optional ByVal sClass As String = "") As String
        If sClass = "" Then
            Return ""
        Else
            Return " class=""" & sClass & """ "
        End If
    End Function
    Public Shared Function AttrWidth(Optional ByVal sWidth As String = "") As String
        If sWidth = "" Then
            Return ""
        Else
            Return " width=""" & sWidth & """ "
        End If
    End Function
    Public Shared Function AttrHeight(Optional ByVal sHeight As String = "") As String
        If sHeight = "" Then
            Return ""
        Else
            Return " height=""" & sHeight & """ "
        End If
    End Function
    Public Shared Function AttrHAlign(Optional ByVal HAlign As HALIGN = HALIGN.HALIGN_CENTER) As String
        ' Each HALIGN member maps to its own align value. Table and Cell default to center.
        Select Case HAlign
            Case HALIGN.HALIGN_CENTER
                Return " align=""center"" "
            Case HALIGN.HALIGN_LEFT
                Return " align=""left"" "
            Case HALIGN.HALIGN_RIGHT
                Return " align=""right"" "
        End Select
    End Function
    Public Shared Function AttrVAlign(Optional ByVal VAlign As VALIGN = VALIGN.VALIGN_MIDDLE) As String
        ' Each VALIGN member maps to its own valign value. Only Cell uses this, and only when it
        ' has no class.
        Select Case VAlign
            Case VALIGN.VALIGN_MIDDLE
                Return " valign=""middle"" "
            Case VALIGN.VALIGN_TOP
                Return " valign=""top"" "
            Case VALIGN.VALIGN_BOTTOM
                Return " valign=""bottom"" "
        End Select
    End Function
    Public Shared Function AttrSpacing(Optional ByVal nSpacing As Integer = 0) As String
        ' Numeric helpers other than AttrSpan always emit the attribute, so zero is stated
        ' explicitly rather than left out.
        Return " cellspacing=""" & nSpacing.ToString & """ "
    End Function
    Public Shared Function AttrPadding(Optional ByVal nPadding As Integer = 0) As String
        Return " cellpadding=""" & nPadding.ToString & """ "
    End Function
    Public Shared Function AttrBorder(Optional ByVal nBorder As Integer = 0) As String
        Return " border=""" & nBorder.ToString & """ "
    End Function
    Public Shared Function AttrSpan(Optional ByVal nSpan As Integer = 0) As String
        ' A span of 0 omits colspan, which is the default in Cell. A value of 3 gives colspan="3",
        ' and any other non-zero value is written as given.
        If nSpan = 0 Then
            Return ""
        Else
            Return " colspan=""" & nSpan.ToString & """ "
        End If
    End Function
    Public Shared Function AttrTarget(Optional ByVal sTarget As String = "") As String
        ' An empty target omits the attribute, so the link opens in the current window.
        If sTarget = "" Then
            Return ""
        Else
            Return " target=""" & sTarget & """ "
        End If
    End Function
    Public Shared Function AttrSize(Optional ByVal sSize As String = "") As String
        If sSize = "" Then
            Return ""
        Else
            Return " size=""" & sSize & """ "
        End If
    End Function
    Public Shared Function AttrMaxLen(Optional ByVal sMaxLen As String = "") As String
        If sMaxLen = "" Then
            Return ""
        Else
            Return " maxlength=""" & sMaxLen & """ "
        End If
    End Function
#End Region

End Class
