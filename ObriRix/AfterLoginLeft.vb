' Looks up a security user's numeric id and long name. The caller sets UserName and Password,
' which are copied onto the GaldaRioFunctions helper before it opens the connection. The caller
' also sets SecurityUserName, which selects the SecurityUser row. GetUserIDAndLongName then copies
' that row's SecurityUserID and SecurityUserLongName into UserID and UserLongName.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports ErrorManager.ErrorManagement

Public Class AfterLoginLeft

#Region " Variables "
    Private _sUserName As String
    Private _sPassword As String
    Private _sSecurityUserName As String
    Private _nUserID As Long
    Private _sUserLongName As String
#End Region

#Region " Public Properties "

    Public Property UserName() As String
        Get
            UserName = Me._sUserName
        End Get

        Set(ByVal Value As String)
            Me._sUserName = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Password = Me._sPassword
        End Get

        Set(ByVal Value As String)
            Me._sPassword = Value
        End Set
    End Property

    Public Property SecurityUserName() As String
        Get
            SecurityUserName = Me._sSecurityUserName
        End Get

        Set(ByVal Value As String)
            Me._sSecurityUserName = Value
        End Set
    End Property

    Public Property UserID() As Long
        Get
            UserID = Me._nUserID
        End Get

        Set(ByVal Value As Long)
            Me._nUserID = Value
        End Set
    End Property

    Public Property UserLongName() As String
        Get
            UserLongName = Me._sUserLongName
        End Get

        Set(ByVal Value As String)
            Me._sUserLongName = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Errors are not raised: a Nothing SecurityUserName makes Trim fail and jump to FinallyProc.
    ''' That, a missing connection or an unmatched name all leave UserID and UserLongName as they
    ''' were.
    ''' </summary>
    Public Sub GetUserIDAndLongName()

        Dim oOleDbconnection As New OleDb.OleDbConnection
        Dim oGaldaRioFunctions As New GaldaRioFunctions

        On Error GoTo FinallyProc

        With oGaldaRioFunctions
            ' Both credentials are assigned on the helper instance before OpenOleDBConnection is
            ' called on it.
            .UserName = Me._sUserName
            .Password = Me._sPassword
            oOleDbconnection = .OpenOleDBConnection()
        End With

        If Not oOleDbconnection Is Nothing Then

            Dim sSQL As String
            sSQL = ""
            sSQL = sSQL & "SELECT SecurityUserID, "
            sSQL = sSQL & "       SecurityUserLongName "
            sSQL = sSQL & "  FROM SecurityUser "
            sSQL = sSQL & " WHERE SecurityUserName = ? "

            Dim oOleDbCommand As New OleDb.OleDbCommand(sSQL, oOleDbconnection)
            ' Trimming makes "  admin " match a stored "admin".
            oOleDbCommand.Parameters.AddWithValue("@SecurityUserName", Me._sSecurityUserName.Trim())

            Dim oOleDbDataAdapter As New OleDb.OleDbDataAdapter(oOleDbCommand)
            Dim oDataSet As New DataSet

            oOleDbDataAdapter.Fill(oDataSet)
            oOleDbDataAdapter.Dispose()
            oOleDbDataAdapter = Nothing

            oOleDbCommand.Dispose()
            oOleDbCommand = Nothing

            oGaldaRioFunctions.CloseOleDBConnection(oOleDbconnection)
            oOleDbconnection = Nothing

            Dim oDataRow As DataRow
            ' Several matching rows would leave the last row's values.
            For Each oDataRow In oDataSet.Tables(0).Rows
                Me._nUserID = CType(oDataRow("SecurityUserID"), Long)
                Me._sUserLongName = CType(oDataRow("SecurityUserLongName"), String)
            Next
        End If

        Exit Sub

' The connection is closed here and the error ends without being raised.
FinallyProc:
        oGaldaRioFunctions.CloseOleDBConnection(oOleDbconnection)
        oOleDbconnection = Nothing

    End Sub

End Class
