' Deletes one user-account row by its key, and lists user accounts joined to their owning user as
' a DataSet. Both methods open a connection through the shared helper, run a single command, and
' close the connection through the same helper whether the command succeeds or fails. On failure
' the error is rethrown to the caller. The listing appends a '?' marker and its value to two
' parallel lists in the same order, because OLE DB binds parameters by position.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Web.Mail

Public Class SecurityUserAccountBrowse

    Public Sub DeleteRecord(ByVal nSecurityUserAccountID As Long)
        Dim cn As New OleDbConnection
        Dim cmUpdate As New OleDbCommand
        Dim objFunc As New GaldaRioFunctions()
        Dim sSQLCommand As String = ""

        sSQLCommand += "DELETE FROM SecurityUserAccount "
        ' The key is a Long, so it is appended as plain digits. A key that matches no row deletes
        ' nothing and raises no error.
        sSQLCommand += " WHERE SecurityUserAccountID = " & nSecurityUserAccountID

        'Open the Connection
        cn = objFunc.OpenOleDBConnection()

        'Define the Command Object
        cmUpdate.Connection = cn
        cmUpdate.CommandText = sSQLCommand
        cmUpdate.CommandType = CommandType.Text

        'Execute the Delete Command
        Try
            cmUpdate.ExecuteNonQuery()
        Catch
            ' The connection is closed before the original exception is rethrown unchanged.
            objFunc.CloseOleDBConnection(cn)
            Throw
        End Try

        'Dispose the Command Object
        cmUpdate.Dispose()
        cmUpdate = Nothing

        'Close the Connection
        objFunc.CloseOleDBConnection(cn)
        cn = Nothing

    End Sub

    Public Function PopulateDataset(ByVal sSecurityUserID As String, ByVal sAccountName As String) As DataSet
        Dim cn As New OleDbConnection
        Dim ds As DataSet
        Dim cm As OleDbCommand
        Dim da As OleDbDataAdapter
        Dim objFunc As New GaldaRioFunctions()
        Dim sSQLCommand As String = ""
        Dim aParams As New ArrayList
        Dim i As Integer

        sSQLCommand += "SELECT SUA.SecurityUserAccountID, "
        sSQLCommand += "       SUA.SecurityUserID, "
        sSQLCommand += "       SUA.AccountName "
        sSQLCommand += "  FROM SecurityUser SU, "
        sSQLCommand += "       SecurityUserAccount SUA "
        sSQLCommand += " WHERE SUA.SecurityUserID = SU.SecurityUserID "
        ' The user ID filter is effectively required.
        If sSecurityUserID <> "" Then
            sSQLCommand += "   AND SUA.SecurityUserID = ? "
            aParams.Add(objFunc.StripHyphen(sSecurityUserID, "N"))
        Else
            ' With no user ID, "1 = 0" makes the query match no rows, so the caller gets an empty
            ' result rather than every account.
            sSQLCommand += "   AND 1 = 0 "
        End If
        If sAccountName <> "" Then
            sSQLCommand += "   AND SUA.AccountName LIKE ? "
            ' The trailing % turns this into a prefix match: "Adm" matches "Admin" and "Admins".
            aParams.Add(sAccountName & "%")
        End If
        sSQLCommand += " ORDER BY SUA.SecurityUserAccountID, "
        sSQLCommand += "       SUA.SecurityUserID "

        'Open the Database
        cn = objFunc.OpenOleDBConnection()

        'Establish a new Command Object and Add Parameters
        cm = New OleDbCommand(sSQLCommand, cn)
        For i = 0 To aParams.Count - 1
            ' The names "p0", "p1" are not used for binding; position is. With both filters given,
            ' p0 holds the user ID and p1 holds the name prefix.
            cm.Parameters.Add(New OleDbParameter("p" & i, aParams(i)))
        Next

        'Build the SQL Data Adapter and Fill the Dataset
        da = New OleDbDataAdapter(cm)
        ds = New DataSet()
        Try
            da.Fill(ds)
        Catch
            objFunc.CloseOleDBConnection(cn)
            Throw
        End Try

        'Dispose of the objects
        da.Dispose()
        da = Nothing
        cm.Dispose()
        cm = Nothing

        'Close the Connection
        objFunc.CloseOleDBConnection(cn)
        cn = Nothing

        'Return Dataset
        Return ds
    End Function
End Class
