' Stand-in for the outside class CustExcelReader.ExcelReader, which read Excel sheets through Jet:
' only the members the site calls. The reading is handed to the NuGet package ExcelDataReader
' (.xls through its Excel reader, .csv through its CSV reader); every cell comes back as text.
Imports ExcelDataReader

Public Class ExcelReader
    Implements IDisposable

    Public ExcelFilename As String
    Public SheetName As String
    ' "A1:B20"; empty means the whole sheet.
    Public SheetRange As String
    ' False: the first row is data and the columns are named F1, F2, ...
    Public Headers As Boolean
    Public MixedData As Boolean
    Public KeepConnectionOpen As Boolean

    Public Function GetTable() As DataTable
        Dim iFirstColumn As Integer = 0, iLastColumn As Integer = Integer.MaxValue
        Dim iFirstRow As Integer = 1, iLastRow As Integer = Integer.MaxValue
        If SheetRange <> "" Then
            Dim oRange As Match = Regex.Match(SheetRange.ToUpper(), "^([A-Z]+)(\d+):([A-Z]+)(\d+)$")
            If Not oRange.Success Then Throw New ArgumentException("Invalid sheet range: " & SheetRange)
            iFirstColumn = ColumnIndex(oRange.Groups(1).Value)
            iFirstRow = CInt(oRange.Groups(2).Value)
            iLastColumn = ColumnIndex(oRange.Groups(3).Value)
            iLastRow = CInt(oRange.Groups(4).Value)
        End If

        Dim oTable As New DataTable(SheetName)
        Using oStream As IO.Stream = IO.File.OpenRead(ExcelFilename)
            Using oReader As IExcelDataReader = OpenReader(oStream)
                Do While oReader.Name <> SheetName AndAlso oReader.NextResult()
                Loop
                If oReader.Name <> SheetName Then
                    oReader.Reset()
                End If
                Dim iRow As Integer = 0
                Do While oReader.Read() AndAlso iRow < iLastRow
                    iRow += 1
                    If iRow < iFirstRow Then Continue Do
                    Dim iLast As Integer = Math.Min(oReader.FieldCount - 1, iLastColumn)
                    Dim aValues As New List(Of Object)
                    For iColumn As Integer = iFirstColumn To iLast
                        aValues.Add(If(oReader.GetValue(iColumn), "").ToString())
                    Next
                    If oTable.Columns.Count = 0 AndAlso Headers Then
                        For Each sName As String In aValues
                            oTable.Columns.Add(sName)
                        Next
                        Continue Do
                    End If
                    Do While oTable.Columns.Count < aValues.Count
                        oTable.Columns.Add("F" & (oTable.Columns.Count + 1))
                    Loop
                    oTable.Rows.Add(aValues.ToArray())
                Loop
            End Using
        End Using
        Return oTable
    End Function

    Private Function OpenReader(ByVal oStream As IO.Stream) As IExcelDataReader
        If IO.Path.GetExtension(ExcelFilename).ToUpper() = ".CSV" Then
            Return ExcelReaderFactory.CreateCsvReader(oStream)
        End If
        Return ExcelReaderFactory.CreateReader(oStream)
    End Function

    Private Shared Function ColumnIndex(ByVal sLetters As String) As Integer
        Dim iIndex As Integer = 0
        For Each cLetter As Char In sLetters
            iIndex = iIndex * 26 + (AscW(cLetter) - AscW("A"c) + 1)
        Next
        Return iIndex - 1
    End Function

    Public Sub Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
