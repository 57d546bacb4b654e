' Stand-in for the Jet OLE DB provider and engine, which Mono does not have (its System.Data.OleDb
' throws NotImplementedException). A module in the global namespace, so the site's OleDbConnection
' and OleDb.OleDbConnection bind here. The data lives in SQLite (Mono.Data.Sqlite); the Jet SQL the
' site sends that SQLite lacks is rewritten here: DELETE * FROM, Now, double-quoted strings,
' + next to a string, and the functions STR and FORMAT. ? markers are bound by position.
Public Module OleDb

    ''' <summary>
    ''' Only Date is defined here, while System.Data.OleDb's OleDbType has many more members.
    ''' </summary>
    Public Enum OleDbType
        [Date] = 7
    End Enum

    Public Class OleDbConnection
        Implements IDisposable

        Friend Inner As SqliteConnection

        ' Jet's STR and FORMAT, for every connection opened after this.
        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(JetStr))
            SqliteFunction.RegisterFunction(GetType(JetFormat))
        End Sub

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Only Data Source is read here, and Provider and every other key are ignored, whereas
        ''' System.Data.OleDb passes them to the named provider.
        ''' </summary>
        Public Sub New(ByVal sConnectionString As String)
            Dim sPath As String = ""
            For Each sPart As String In sConnectionString.Split(";"c)
                Dim iEquals As Integer = sPart.IndexOf("="c)
                If iEquals > 0 AndAlso sPart.Substring(0, iEquals).Trim().ToLower() = "data source" Then
                    sPath = sPart.Substring(iEquals + 1).Trim()
                End If
            Next
            sPath = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sPath)
            Inner = New SqliteConnection("Data Source=" & sPath & ";FailIfMissing=True;Default Timeout=30")
        End Sub

        Public ReadOnly Property State() As ConnectionState
            Get
                If Inner Is Nothing Then Return ConnectionState.Closed
                Return Inner.State
            End Get
        End Property

        ''' <summary>
        ''' After the parameterless constructor, Inner is Nothing and this throws
        ''' NullReferenceException, where System.Data.OleDb throws InvalidOperationException for an
        ''' unset connection string.
        ''' </summary>
        Public Sub Open()
            Inner.Open()
        End Sub

        Public Sub Close()
            If Inner IsNot Nothing Then Inner.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Inner IsNot Nothing Then Inner.Dispose()
        End Sub
    End Class

    Public Class OleDbParameter
        Public ParameterName As String
        Public Value As Object

        Public Sub New(ByVal sName As String, ByVal oValue As Object)
            ParameterName = sName
            Value = oValue
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Friend Items As New List(Of OleDbParameter)

        Public Function Add(ByVal oParameter As OleDbParameter) As OleDbParameter
            Items.Add(oParameter)
            Return oParameter
        End Function

        Public Function Add(ByVal sName As String, ByVal oValue As Object) As OleDbParameter
            Return Add(New OleDbParameter(sName, oValue))
        End Function

        ''' <summary>
        ''' The type argument is ignored and the parameter gets no value, whereas System.Data.OleDb
        ''' sets the parameter's OleDbType from it.
        ''' </summary>
        Public Function Add(ByVal sName As String, ByVal eType As OleDbType) As OleDbParameter
            Return Add(New OleDbParameter(sName, Nothing))
        End Function

        Public Function AddWithValue(ByVal sName As String, ByVal oValue As Object) As OleDbParameter
            Return Add(New OleDbParameter(sName, oValue))
        End Function

        Public Sub Clear()
            Items.Clear()
        End Sub
    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Public Connection As OleDbConnection
        Public CommandText As String
        ''' <summary>
        ''' ToSqlite never reads CommandType, so StoredProcedure runs as plain text, unlike
        ''' System.Data.OleDb, which then calls the named procedure.
        ''' </summary>
        Public CommandType As CommandType = CommandType.Text
        Public ReadOnly Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal sSQL As String, ByVal oConnection As OleDbConnection)
            CommandText = sSQL
            Connection = oConnection
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Return ToSqlite().ExecuteNonQuery()
        End Function

        ' Rewrites the Jet SQL for SQLite and binds the values in the order they were added.
        Friend Function ToSqlite() As SqliteCommand
            Dim oCommand As SqliteCommand = Connection.Inner.CreateCommand()
            Dim aParts As List(Of String) = SplitLiterals(CommandText)
            Dim iMarker As Integer = 0
            For i As Integer = 0 To aParts.Count - 1 Step 2
                Dim sCode As String = aParts(i)
                sCode = Regex.Replace(sCode, "\bDELETE\s+\*\s+FROM\b", "DELETE FROM", RegexOptions.IgnoreCase)
                sCode = Regex.Replace(sCode, "\bNow\b(?!\s*\()", "datetime('now','localtime')", RegexOptions.IgnoreCase)
                If i > 0 Then sCode = Regex.Replace(sCode, "^\s*\+", " ||")
                If i < aParts.Count - 1 Then sCode = Regex.Replace(sCode, "\+\s*$", "|| ")
                sCode = Regex.Replace(sCode, "\?", Function(m)
                                                       iMarker += 1
                                                       Return "@p" & iMarker
                                                   End Function)
                aParts(i) = sCode
            Next
            oCommand.CommandText = String.Join("", aParts)
            For i As Integer = 0 To Parameters.Items.Count - 1
                Dim oValue As Object = Parameters.Items(i).Value
                If oValue Is Nothing Then oValue = DBNull.Value
                If TypeOf oValue Is DateTime Then oValue = CDate(oValue).ToString("yyyy-MM-dd HH:mm:ss")
                oCommand.Parameters.Add(New SqliteParameter("@p" & (i + 1), oValue))
            Next
            Return oCommand
        End Function

        ' Code and string literals by turns (even indexes code); a double-quoted literal becomes single-quoted.
        Private Shared Function SplitLiterals(ByVal sSQL As String) As List(Of String)
            Dim aParts As New List(Of String)
            For Each oMatch As Match In Regex.Matches(sSQL, "([^'""]*)('(?:[^']|'')*'|""(?:[^""]|"""")*"")?")
                If oMatch.Length = 0 Then Continue For
                aParts.Add(oMatch.Groups(1).Value)
                Dim sLiteral As String = oMatch.Groups(2).Value
                If sLiteral.StartsWith("""") Then
                    sLiteral = "'" & sLiteral.Substring(1, sLiteral.Length - 2).Replace("""""", """").Replace("'", "''") & "'"
                End If
                If sLiteral <> "" Then aParts.Add(sLiteral)
            Next
            If aParts.Count Mod 2 = 0 Then aParts.Add("")
            Return aParts
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable

        Private ReadOnly _oCommand As OleDbCommand

        Public Sub New(ByVal oCommand As OleDbCommand)
            _oCommand = oCommand
        End Sub

        Public Function Fill(ByVal oDataSet As DataSet) As Integer
            Using oAdapter As New SqliteDataAdapter(_oCommand.ToSqlite())
                Return oAdapter.Fill(oDataSet)
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ' Jet's STR: VB's Str, a leading space for a number that is not negative.
    <SqliteFunction(Name:="STR", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Private Class JetStr
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return Str(args(0))
        End Function
    End Class

    ' Jet's FORMAT: VB's Format; a date that arrives as text is read as a date first.
    <SqliteFunction(Name:="FORMAT", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Private Class JetFormat
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Dim oValue As Object = args(0)
            If TypeOf oValue Is String AndAlso IsDate(oValue) Then oValue = CDate(oValue)
            Return Format(oValue, CStr(args(1)))
        End Function
    End Class

End Module
