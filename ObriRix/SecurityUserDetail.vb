' Holds one security user's record and reads, inserts or updates it in SecurityUser over OleDb.
' LoadData fills the fields from the row with a given ID. AddRecord inserts the fields as a new
' row with the password encrypted. UpdateRecord writes long name, contact details and the active
' flag back for _nSecurityUserID. After LoadData, SecurityUserWord holds the stored encrypted
' text, while AddRecord expects plain text in it.
Imports System
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports EncryptDecrypt

Public Class SecurityUserDetail
    Private _nSecurityUserID As Integer
    Private _sSecurityUserName As String
    Private _sSecurityUserLongName As String
    Private _sSecurityUserWord As String
    Private _sSecurityUserEmailAddress As String
    Private _sSecurityUserCellNumber As String
    Private _bIsActive As Boolean

    Public Property SecurityUserID() As Integer
        Get
            Return _nSecurityUserID
        End Get
        Set(ByVal Value As Integer)
            _nSecurityUserID = Value
        End Set
    End Property

    Public Property SecurityUserName() As String
        Get
            Return _sSecurityUserName
        End Get
        Set(ByVal Value As String)
            _sSecurityUserName = Value
        End Set
    End Property

    Public Property SecurityUserLongName() As String
        Get
            Return _sSecurityUserLongName
        End Get
        Set(ByVal Value As String)
            _sSecurityUserLongName = Value
        End Set
    End Property

    Public Property SecurityUserWord() As String
        Get
            Return _sSecurityUserWord
        End Get
        Set(ByVal Value As String)
            _sSecurityUserWord = Value
        End Set
    End Property

    Public Property SecurityUserEmailAddress() As String
        Get
            Return _sSecurityUserEmailAddress
        End Get
        Set(ByVal Value As String)
            _sSecurityUserEmailAddress = Value
        End Set
    End Property

    Public Property IsActive() As Boolean
        Get
            Return _bIsActive
        End Get
        Set(ByVal Value As Boolean)
            _bIsActive = Value
        End Set
    End Property

    Public Property SecurityUserCellNumber() As String
        Get
            Return _sSecurityUserCellNumber
        End Get
        Set(ByVal Value As String)
            _sSecurityUserCellNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies the matching row into the fields. Any error, including a DBNull column that cannot be
    ''' assigned to a string, jumps to EndWithError, which closes the connection and returns
    ''' normally. In that case the fields before the failing column are set and the rest keep their
    ''' old values.
    ''' </summary>
    Public Sub LoadData(ByVal nSecurityUserID As Long)

        Dim objConn As New OleDbConnection
        Dim sSQL As String
        Dim dsData As DataSet
        Dim drwView As DataRow
        Dim objCmd As OleDbCommand
        Dim objAdpt As OleDbDataAdapter

        Dim objFunc As New GaldaRioFunctions

        On Error GoTo EndWithError

        objConn = objFunc.OpenOleDBConnection
        If Not objConn Is Nothing Then

            '
            ' Set up the SQL string
            '
            sSQL = ""
            sSQL = sSQL & "SELECT SecurityUserID, "
            sSQL = sSQL & "       SecurityUserName, "
            sSQL = sSQL & "       SecurityUserLongName, "
            sSQL = sSQL & "       SecurityUserWord, "
            sSQL = sSQL & "       SecurityUserEmailAddress, "
            sSQL = sSQL & "       SecurityUserCellNumber, "
            sSQL = sSQL & "       IsActive "
            sSQL = sSQL & "  FROM SecurityUser "
            sSQL = sSQL & " WHERE SecurityUserID = " & nSecurityUserID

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

            ' With no matching row the fields keep their previous values. With several rows the
            ' last one wins.
            For Each drwView In dsData.Tables(0).Rows
                _nSecurityUserID = drwView.Item("SecurityUserID")
                _sSecurityUserName = drwView.Item("SecurityUserName")
                _sSecurityUserLongName = drwView.Item("SecurityUserLongName")
                ' Copied as stored, without decryption.
                _sSecurityUserWord = drwView.Item("SecurityUserWord")
                _sSecurityUserEmailAddress = drwView.Item("SecurityUserEmailAddress")
                _sSecurityUserCellNumber = drwView.Item("SecurityUserCellNumber")
                ' The column value is converted on assignment. A stored 0 or False gives False,
                ' which matches the 1/0 that AddRecord and UpdateRecord write.
                _bIsActive = drwView.Item("IsActive")
            Next

        End If

        '
        ' Exit quietly
        '
        Exit Sub

' Errors stop here without being rethrown, so the caller cannot tell a failed read from a missing
' row.
EndWithError:
        objFunc.CloseOleDBConnection(objConn)
        objConn = Nothing
        Exit Sub

    End Sub

    ''' <summary>
    ''' Inserts a new row from the fields. The ID column is left out of the column list, and
    ''' _nSecurityUserID is not updated afterwards.
    ''' </summary>
    Public Sub AddRecord()

        Dim objConn As New OleDbConnection
        Dim sSQL As String
        Dim sSecretKey As String = "YOUR_SECRET_KEY"
        Dim objCmd As New OleDbCommand
        Dim objFunc As New GaldaRioFunctions
        Dim objEncrypt As New cEncryptDecrypt

        On Error GoTo EndWithError

        objConn = objFunc.OpenOleDBConnection
        If Not objConn Is Nothing Then

            '
            ' Set up the SQL string
            '
            sSQL = ""
            sSQL = sSQL & "INSERT INTO SecurityUser( "
            sSQL = sSQL & "SecurityUserName, "
            sSQL = sSQL & "SecurityUserLongName, "
            sSQL = sSQL & "SecurityUserWord, "
            sSQL = sSQL & "SecurityUserEmailAddress, "
            sSQL = sSQL & "SecurityUserCellNumber, "
            sSQL = sSQL & "IsActive) "
            sSQL = sSQL & "VALUES( "
            sSQL = sSQL & "?, "
            ' OleDb binds parameters by position, so these Add calls must follow the same order as
            ' the ? markers and the column list. Nothing fields are sent as empty strings.
            objCmd.Parameters.Add(New OleDbParameter("?", If(_sSecurityUserName, "")))
            sSQL = sSQL & "?, "
            objCmd.Parameters.Add(New OleDbParameter("?", If(_sSecurityUserLongName, "")))
            sSQL = sSQL & "?, "
            ' Encrypted with the same key string SecurityUserChangePassword uses, so that class
            ' can decrypt the stored value. The empty-string fallback applies to the encrypted
            ' result, not to _sSecurityUserWord.
            objCmd.Parameters.Add(New OleDbParameter("?", If(objEncrypt.EncryptStringToHex(_sSecurityUserWord, sSecretKey), "")))
            sSQL = sSQL & "?, "
            objCmd.Parameters.Add(New OleDbParameter("?", If(_sSecurityUserEmailAddress, "")))
            sSQL = sSQL & "?, "
            objCmd.Parameters.Add(New OleDbParameter("?", If(_sSecurityUserCellNumber, "")))
            ' The active flag is literal text, not a parameter. True gives 1 and False gives 0,
            ' closing the VALUES list after the five bound values.
            sSQL = sSQL & IIf(_bIsActive, 1, 0) & ") "

            '
            ' Add the record
            '
            objCmd.Connection = objConn     '-- Use this line for MS Access db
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

    ''' <summary>
    ''' Writes long name, email, cell number and active flag for _nSecurityUserID. User name and
    ''' password are not touched. An ID with no row updates nothing and raises no error.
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
            sSQL = sSQL & "UPDATE SecurityUser "
            sSQL = sSQL & "   SET SecurityUserLongName = ?, "
            objCmd.Parameters.Add(New OleDbParameter("?", If(_sSecurityUserLongName, "")))
            sSQL = sSQL & "       SecurityUserEmailAddress = ?, "
            objCmd.Parameters.Add(New OleDbParameter("?", If(_sSecurityUserEmailAddress, "")))
            sSQL = sSQL & "       SecurityUserCellNumber = ?, "
            objCmd.Parameters.Add(New OleDbParameter("?", If(_sSecurityUserCellNumber, "")))
            ' IsActive and the ID are literal text, so only three values are bound. For example,
            ' ID 7 with IsActive True ends the statement with IsActive = 1 WHERE SecurityUserID =
            ' 7.
            sSQL = sSQL & "       IsActive = " & IIf(_bIsActive, 1, 0)
            sSQL = sSQL & " WHERE SecurityUserID = " & _nSecurityUserID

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
