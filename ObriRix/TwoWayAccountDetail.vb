' Holds one two-way account record and reads, inserts or updates it in TwoWayAccount over OleDb.
' LoadData copies the row with a given ID into the fields. AddRecord inserts the fields as a new
' row. UpdateRecord writes every field except the name back to the row whose ID is
' _nTwoWayAccountID. Each method opens and closes its own connection. LoadData swallows errors,
' while AddRecord and UpdateRecord rethrow them after cleanup, and text fields left as Nothing are
' written as empty strings.
Imports System
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb

Public Class TwoWayAccountDetail
    ''' <summary>
    ''' Key for UpdateRecord's WHERE clause. It is set by LoadData or the caller, never by
    ''' AddRecord.
    ''' </summary>
    Private _nTwoWayAccountID As Integer
    ''' <summary>
    ''' Written only by AddRecord. UpdateRecord leaves the stored name as it was, even if this field
    ''' has changed.
    ''' </summary>
    Private _sTwoWayAccountName As String
    Private _sInboundURL As String
    Private _sVodacomNumber As String
    Private _sMTNNumber As String
    Private _sCellCNumber As String
    ''' <summary>
    ''' This and OutboundEmail are read here but are not among the columns
    ''' TwoWayAccountBrowse.PopulateDataset selects.
    ''' </summary>
    Private _sOutboundURL As String
    Private _sOutboundEmail As String

    Public Property TwoWayAccountID() As Integer
        Get
            Return _nTwoWayAccountID
        End Get
        Set(ByVal Value As Integer)
            _nTwoWayAccountID = Value
        End Set
    End Property

    Public Property TwoWayAccountName() As String
        Get
            Return _sTwoWayAccountName
        End Get
        Set(ByVal Value As String)
            _sTwoWayAccountName = Value
        End Set
    End Property

    Public Property InboundURL() As String
        Get
            Return _sInboundURL
        End Get
        Set(ByVal Value As String)
            _sInboundURL = Value
        End Set
    End Property

    Public Property VodacomNumber() As String
        Get
            Return _sVodacomNumber
        End Get
        Set(ByVal Value As String)
            _sVodacomNumber = Value
        End Set
    End Property

    Public Property MTNNumber() As String
        Get
            Return _sMTNNumber
        End Get
        Set(ByVal Value As String)
            _sMTNNumber = Value
        End Set
    End Property

    Public Property CellCNumber() As String
        Get
            Return _sCellCNumber
        End Get
        Set(ByVal Value As String)
            _sCellCNumber = Value
        End Set
    End Property

    Public Property OutboundURL() As String
        Get
            Return _sOutboundURL
        End Get
        Set(ByVal Value As String)
            _sOutboundURL = Value
        End Set
    End Property

    Public Property OutboundEmail() As String
        Get
            Return _sOutboundEmail
        End Get
        Set(ByVal Value As String)
            _sOutboundEmail = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies the row with this ID into the fields. With no match the fields keep their previous
    ''' values.
    ''' </summary>
    Public Sub LoadData(ByVal nTwoWayAccountID As Long)

        Dim objConn As New OleDbConnection
        Dim sSQL As String
        Dim dsData As DataSet
        Dim drwView As DataRow
        Dim objCmd As OleDbCommand
        Dim objAdpt As OleDbDataAdapter

        Dim objFunc As New GaldaRioFunctions

        ' Any error, including a DBNull column that cannot be assigned to a string, goes to
        ' EndWithError. The fields before the failing column are then set and the rest are not.
        On Error GoTo EndWithError

        objConn = objFunc.OpenOleDBConnection
        If Not objConn Is Nothing Then

            '
            ' Set up the SQL string
            '
            sSQL = ""
            sSQL = sSQL & "SELECT TwoWayAccountID, "
            sSQL = sSQL & "       TwoWayAccountName, "
            sSQL = sSQL & "       InboundURL, "
            sSQL = sSQL & "       VodacomNumber, "
            sSQL = sSQL & "       MTNNumber, "
            sSQL = sSQL & "       CellCNumber, "
            sSQL = sSQL & "       OutboundURL, "
            sSQL = sSQL & "       OutboundEmail "
            sSQL = sSQL & "  FROM TwoWayAccount "
            ' The ID is appended as text, so 15 gives WHERE TwoWayAccountID = 15.
            sSQL = sSQL & " WHERE TwoWayAccountID = " & nTwoWayAccountID

            '
            ' Get the matching records from the table
            '
            objCmd = New OleDbCommand(sSQL, objConn) '-- Use this line for MS Access db
            objAdpt = New OleDbDataAdapter(objCmd)
            dsData = New DataSet()
            objAdpt.Fill(dsData)
            objAdpt.Dispose()
            objAdpt = Nothing
            objCmd.Dispose()
            objCmd = Nothing
            '
            ' Load the data for the client
            '
            objFunc.CloseOleDBConnection(objConn)
            objConn = Nothing

            ' If several rows matched, each pass overwrites the fields and the last row wins.
            For Each drwView In dsData.Tables(0).Rows
                _nTwoWayAccountID = drwView.Item("TwoWayAccountID")
                _sTwoWayAccountName = drwView.Item("TwoWayAccountName")
                _sInboundURL = drwView.Item("InboundURL")
                _sVodacomNumber = drwView.Item("VodacomNumber")
                _sMTNNumber = drwView.Item("MTNNumber")
                _sCellCNumber = drwView.Item("CellCNumber")
                _sOutboundURL = drwView.Item("OutboundURL")
                _sOutboundEmail = drwView.Item("OutboundEmail")
            Next

        End If

        '
        ' Exit quietly
        '
        Exit Sub

' Errors stop here without being rethrown, so a failed load and an empty result look the same to
' the caller.
EndWithError:
        objFunc.CloseOleDBConnection(objConn)
        objConn = Nothing
        Exit Sub

    End Sub

    ''' <summary>
    ''' Inserts a new row from every field except the ID. The ID is not in the column list and is
    ''' not read back, so an UpdateRecord right after this targets whatever ID the field already
    ''' held.
    ''' </summary>
    Public Sub AddRecord()

        Dim objConn As New OleDbConnection
        Dim sSQL As String
        Dim objCmd As New OleDbCommand
        Dim objFunc As New GaldaRioFunctions

        On Error GoTo EndWithError

        objConn = objFunc.OpenOleDBConnection
        If Not objConn Is Nothing Then

            '
            ' Set up the SQL string
            '
            sSQL = ""
            sSQL = sSQL & "INSERT INTO TwoWayAccount( "
            sSQL = sSQL & "TwoWayAccountName, "
            sSQL = sSQL & "InboundURL, "
            sSQL = sSQL & "VodacomNumber, "
            sSQL = sSQL & "MTNNumber, "
            sSQL = sSQL & "CellCNumber, "
            sSQL = sSQL & "OutboundURL, "
            sSQL = sSQL & "OutboundEmail) "
            sSQL = sSQL & "VALUES( "
            sSQL = sSQL & "?, "
            ' Seven ? markers and seven parameters are added in the column order above. Because
            ' OleDb binds by position, moving one without the other puts values in the wrong
            ' columns.
            objCmd.Parameters.Add(New OleDbParameter("?", If(_sTwoWayAccountName, "")))
            sSQL = sSQL & "?, "
            objCmd.Parameters.Add(New OleDbParameter("?", If(_sInboundURL, "")))
            sSQL = sSQL & "?, "
            objCmd.Parameters.Add(New OleDbParameter("?", If(_sVodacomNumber, "")))
            sSQL = sSQL & "?, "
            objCmd.Parameters.Add(New OleDbParameter("?", If(_sMTNNumber, "")))
            sSQL = sSQL & "?, "
            objCmd.Parameters.Add(New OleDbParameter("?", If(_sCellCNumber, "")))
            sSQL = sSQL & "?, "
            objCmd.Parameters.Add(New OleDbParameter("?", If(_sOutboundURL, "")))
            sSQL = sSQL & "?) "
            objCmd.Parameters.Add(New OleDbParameter("?", If(_sOutboundEmail, "")))

            '
            ' Add the record
            '
            objCmd.Connection = objConn '-- Use this line for MS Access db
            objCmd.CommandText = sSQL
            objCmd.CommandType = CommandType.Text
            objCmd.ExecuteNonQuery()
            objCmd.Dispose()
            objCmd = Nothing
            objFunc.CloseOleDBConnection(objConn)
            objConn = Nothing

        End If

        '
        ' Exit quietly
        '
        Exit Sub

EndWithError:
        objCmd.Dispose()
        objCmd = Nothing
        objFunc.CloseOleDBConnection(objConn)
        objConn = Nothing
        ' The original exception reaches the caller after the command and connection are cleaned
        ' up.
        Throw Err.GetException()

    End Sub

    ''' <summary>
    ''' Overwrites the inbound URL, the three number fields and both outbound fields of the row for
    ''' _nTwoWayAccountID. TwoWayAccountName is not written. An ID with no row updates nothing and
    ''' raises no error.
    ''' </summary>
    Public Sub UpdateRecord()

        Dim objConn As New OleDbConnection
        Dim sSQL As String
        Dim objCmd As New OleDbCommand
        Dim objFunc As New GaldaRioFunctions

        On Error GoTo EndWithError

        objConn = objFunc.OpenOleDBConnection
        If Not objConn Is Nothing Then

            '
            ' Set up the SQL string
            '
            sSQL = ""
            sSQL = sSQL & "UPDATE TwoWayAccount "
            sSQL = sSQL & "   SET InboundURL = ?, "
            objCmd.Parameters.Add(New OleDbParameter("?", If(_sInboundURL, "")))
            sSQL = sSQL & "       VodacomNumber = ?, "
            objCmd.Parameters.Add(New OleDbParameter("?", If(_sVodacomNumber, "")))
            sSQL = sSQL & "       MTNNumber = ?, "
            objCmd.Parameters.Add(New OleDbParameter("?", If(_sMTNNumber, "")))
            sSQL = sSQL & "       CellCNumber = ?, "
            objCmd.Parameters.Add(New OleDbParameter("?", If(_sCellCNumber, "")))
            sSQL = sSQL & "       OutboundURL = ?, "
            objCmd.Parameters.Add(New OleDbParameter("?", If(_sOutboundURL, "")))
            sSQL = sSQL & "       OutboundEmail = ? "
            objCmd.Parameters.Add(New OleDbParameter("?", If(_sOutboundEmail, "")))
            ' The ID is literal text after the six bound parameters, so 15 ends the statement with
            ' WHERE TwoWayAccountID = 15. A fresh object's ID of 0 matches only a row whose ID is
            ' 0.
            sSQL = sSQL & " WHERE TwoWayAccountID = " & _nTwoWayAccountID

            '
            ' Update the record
            '
            objCmd.Connection = objConn '-- Use this line for MS Access db
            objCmd.CommandText = sSQL
            objCmd.CommandType = CommandType.Text
            objCmd.ExecuteNonQuery()
            objCmd.Dispose()
            objCmd = Nothing
            objFunc.CloseOleDBConnection(objConn)
            objConn = Nothing

        End If

        '
        ' Exit quietly
        '
        Exit Sub

EndWithError:
        objCmd.Dispose()
        objCmd = Nothing
        objFunc.CloseOleDBConnection(objConn)
        objConn = Nothing
        Throw Err.GetException()

    End Sub

End Class
