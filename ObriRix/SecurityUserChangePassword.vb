' Reads a security user's ID, names and current password, then stores a new password for that
' user. The password column holds encrypted text. LoadData decrypts it with DecryptStringFromHex
' and UpdateRecord encrypts the new value with EncryptStringToHex, both with the same key string,
' so the two must stay in step. UpdateRecord needs SecurityUserID and SecurityUserNewWord set
' beforehand and writes only the password column. Each method opens and closes its own connection
' and rethrows errors after cleanup.
Imports System
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports EncryptDecrypt

Public Class SecurityUserChangePassword
    Private _nSecurityUserID As Integer
    Private _sSecurityUserName As String
    Private _sSecurityUserLongName As String
    ''' <summary>
    ''' Decrypted password as loaded by LoadData. UpdateRecord does not read it.
    ''' </summary>
    Private _sSecurityUserOldWord As String
    ''' <summary>
    ''' Plain text. UpdateRecord encrypts it and writes it over the stored value for
    ''' _nSecurityUserID.
    ''' </summary>
    Private _sSecurityUserNewWord As String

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

    Public Property SecurityUserOldWord() As String
        Get
            Return _sSecurityUserOldWord
        End Get
        Set(ByVal Value As String)
            _sSecurityUserOldWord = Value
        End Set
    End Property

    Public Property SecurityUserNewWord() As String
        Get
            Return _sSecurityUserNewWord
        End Get
        Set(ByVal Value As String)
            _sSecurityUserNewWord = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies the row whose SecurityUserID equals the argument into the fields. With no match the
    ''' loop runs zero times and every field keeps its previous value.
    ''' </summary>
    Public Sub LoadData(ByVal nSecurityUserID As Long)

        Dim objConn As New OleDbConnection
        Dim sSQL As String
        Dim dsData As DataSet
        Dim drwView As DataRow
        Dim objCmd As OleDbCommand
        Dim objAdpt As OleDbDataAdapter
        Dim sSecretKey As String = "YOUR_SECRET_KEY"

        Dim objFunc As New GaldaRioFunctions
        Dim objEncrypt As New EncryptDecrypt.cEncryptDecrypt

        On Error GoTo EndWithError

        objConn = objFunc.OpenOleDBConnection
        ' If no connection comes back, the method returns without an error and without changing
        ' any field.
        If Not objConn Is Nothing Then

            '
            ' Set up the SQL string
            '
            sSQL = ""
            sSQL = sSQL & "SELECT SecurityUserID, "
            sSQL = sSQL & "       SecurityUserName, "
            sSQL = sSQL & "       SecurityUserLongName, "
            sSQL = sSQL & "       SecurityUserWord "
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

            ' If more than one row matched, each pass overwrites the fields and the last row wins.
            For Each drwView In dsData.Tables(0).Rows
                _nSecurityUserID = drwView.Item("SecurityUserID")
                _sSecurityUserName = drwView.Item("SecurityUserName")
                _sSecurityUserLongName = drwView.Item("SecurityUserLongName")
                ' A null SecurityUserWord or a failed decryption goes to EndWithError, which
                ' raises the error again. The ID and both names are already set by then, but
                ' the old password keeps its previous value.
                _sSecurityUserOldWord = objEncrypt.DecryptStringFromHex(drwView.Item("SecurityUserWord"), sSecretKey)
            Next

        End If

        '
        ' Exit quietly
        '
        Exit Sub

' Errors in the loop arrive after objConn has been cleared, so CloseOleDBConnection can receive
' Nothing here.
EndWithError:
        objFunc.CloseOleDBConnection(objConn)
        objConn = Nothing
        Throw Err.GetException()

    End Sub

    ''' <summary>
    ''' Overwrites the stored password for _nSecurityUserID with the encrypted _sSecurityUserNewWord
    ''' and leaves other columns untouched. An ID with no row updates nothing and raises no error.
    ''' </summary>
    Public Sub UpdateRecord()

        Dim objConn As New OleDbConnection
        Dim sSQL As String
        Dim objCmd As New OleDbCommand
        Dim objFunc As New GaldaRioFunctions
        Dim sSecretKey As String = "YOUR_SECRET_KEY"
        Dim objEncrypt As New cEncryptDecrypt

        On Error GoTo EndWithError

        objConn = objFunc.OpenOleDBConnection
        If Not objConn Is Nothing Then

            '
            ' Set up the SQL string
            '
            sSQL = ""
            sSQL = sSQL & "UPDATE SecurityUser "
            ' The encrypted text goes inside single quotes in the statement. It must use
            ' LoadData's key or the next decryption fails.
            sSQL = sSQL & "   SET SecurityUserWord = '" & objEncrypt.EncryptStringToHex(_sSecurityUserNewWord, sSecretKey) & "' "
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
