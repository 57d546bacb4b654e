Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Web.Mail

''' <summary>
''' One account linked to a security user; AddRecord inserts it.
''' </summary>
Public Class SecurityUserAccountDetail

    Private _nSecurityUserAccountID As Long
    Private _sSecurityUserID As String
    Private _sAccountName As String

    Property SecurityUserAccountID() As Long
        Get
            Return _nSecurityUserAccountID
        End Get
        Set(ByVal Value As Long)
            _nSecurityUserAccountID = Value
        End Set
    End Property

    Property SecurityUserID() As String
        Get
            Return _sSecurityUserID
        End Get
        Set(ByVal Value As String)
            _sSecurityUserID = Value
        End Set
    End Property

    Property AccountName() As String
        Get
            Return _sAccountName
        End Get
        Set(ByVal Value As String)
            _sAccountName = Value
        End Set
    End Property

    Public Sub AddRecord()
        Dim cn As New OleDbConnection
        Dim cmUpdate As New OleDbCommand
        Dim objFunc As New GaldaRioFunctions()

        ' Any error jumps to PROC_ERR, which closes the command and connection and raises the error
        ' again, so the caller is told the insert failed.
        On Error GoTo PROC_ERR

        Dim sSQLCommand As String

        'Open the Connection
        cn = objFunc.OpenOleDBConnection()

        ' When no connection comes back, the insert is skipped but the cleanup below still runs.
        If Not cn Is Nothing Then


            'Build the Insert Command
            sSQLCommand = ""
            sSQLCommand += "INSERT INTO SecurityUserAccount( "
            sSQLCommand += "SecurityUserID, "
            sSQLCommand += "AccountName) "
            sSQLCommand += "VALUES( "
            sSQLCommand += "?, "
            sSQLCommand += "?) "

            'Define the Command Object
            cmUpdate.Connection = cn
            cmUpdate.CommandText = sSQLCommand
            cmUpdate.CommandType = CommandType.Text
            ' Parameters must follow the order of the ? markers. The ID goes through the same
            ' StripHyphen call the account browse query uses, so stored and searched IDs match.
            cmUpdate.Parameters.Add(New OleDbParameter("SecurityUserID", objFunc.StripHyphen(_sSecurityUserID, "N")))
            ' Appending "" turns a Nothing name into an empty string.
            cmUpdate.Parameters.Add(New OleDbParameter("AccountName", _sAccountName & ""))

            'Execute the Insert Command
            cmUpdate.ExecuteNonQuery()

        End If

        'Dispose the Command Object
        cmUpdate.Dispose()
        cmUpdate = Nothing

        'Close the Connection
        objFunc.CloseOleDBConnection(cn)
        cn = Nothing

        Exit Sub

PROC_ERR:
        'Dispose the Command Object
        cmUpdate.Dispose()
        cmUpdate = Nothing

        'Close the Connection
        objFunc.CloseOleDBConnection(cn)
        cn = Nothing
        Throw Err.GetException()

    End Sub
End Class
