' Adds one link between a security user and a two-way account name to SecurityUserTwoWayAccount.
' Callers set SecurityUserID and TwoWayAccountName and then call AddRecord, which opens a
' connection, runs the INSERT and closes the connection. On any error it disposes the command,
' closes the connection and rethrows. No method here reads or sets SecurityUserTwoWayAccountID.
Imports System
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb

Public Class SecurityUserTwoWayAccountDetail
    Private _nSecurityUserTwoWayAccountID As Long
    ''' <summary>
    ''' Held as a string. AddRecord passes it through StripHyphen with "N" and puts the result
    ''' straight into the statement as the first value.
    ''' </summary>
    Private _sSecurityUserID As String
    Private _sTwoWayAccountName As String

    Public Property SecurityUserTwoWayAccountID() As Long
        Get
            Return _nSecurityUserTwoWayAccountID
        End Get
        Set(ByVal Value As Long)
            _nSecurityUserTwoWayAccountID = Value
        End Set
    End Property

    Public Property SecurityUserID() As String
        Get
            Return _sSecurityUserID
        End Get
        Set(ByVal Value As String)
            _sSecurityUserID = Value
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
            sSQL = sSQL & "INSERT INTO SecurityUserTwoWayAccount( "
            sSQL = sSQL & "SecurityUserID, "
            sSQL = sSQL & "TwoWayAccountName) "
            sSQL = sSQL & "VALUES( "
            sSQL = sSQL & objFunc.StripHyphen(_sSecurityUserID, "N") & ", "
            sSQL = sSQL & "?) "
            ' The account name is the only bound parameter. Nothing is stored as an empty string.
            objCmd.Parameters.Add(New OleDbParameter("?", If(_sTwoWayAccountName, "")))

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
        Throw Err.GetException()

    End Sub

End Class
