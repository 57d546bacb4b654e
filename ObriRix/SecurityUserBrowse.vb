' Deletes one security user by key, and lists security users filtered by optional prefix matches
' on name, long name, email and cell number, plus an active flag. Both methods open and close a
' connection through the shared helper, closing it and rethrowing if the command fails. The
' listing appends each filter's '?' marker and its value together, so the parameter list matches
' the marker order in the SQL text.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Web.Mail

Public Class SecurityUserBrowse

    Public Sub DeleteRecord(ByVal nSecurityUserID As Long)
        Dim cn As New OleDbConnection
        Dim cmUpdate As New OleDbCommand
        Dim objFunc As New GaldaRioFunctions()
        Dim sSQLCommand As String = ""

        sSQLCommand += "DELETE FROM SecurityUser "
        ' The numeric key is appended as digits. A key with no matching row deletes nothing.
        sSQLCommand += " WHERE SecurityUserID = " & nSecurityUserID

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

    Public Function PopulateDataset(ByVal sSecurityUserName As String, ByVal sSecurityUserLongName As String, ByVal sSecurityUserEmailAddress As String, ByVal sSecurityUserCellNumber As String, ByVal sIsActive As String) As DataSet
        Dim cn As New OleDbConnection
        Dim ds As DataSet
        Dim cm As OleDbCommand
        Dim da As OleDbDataAdapter
        Dim objFunc As New GaldaRioFunctions()
        Dim sSQLCommand As String = ""
        Dim aParams As New ArrayList
        Dim i As Integer

        sSQLCommand += "SELECT SecurityUserID, "
        sSQLCommand += "       SecurityUserName, "
        sSQLCommand += "       SecurityUserLongName, "
        sSQLCommand += "       SecurityUserEmailAddress, "
        sSQLCommand += "       SecurityUserCellNumber, "
        ' Only a stored value of 0 shows as 'NO'; any other value shows as 'YES'.
        sSQLCommand += "       IIF(IsActive = 0, 'NO', 'YES') AS IsActiveInd "
        sSQLCommand += "  FROM SecurityUser "
        ' "1 = 1" lets every optional filter start with AND, whichever filters are present. With
        ' all filters empty, every user is returned.
        sSQLCommand += " WHERE 1 = 1 "
        If sSecurityUserName <> "" Then
            sSQLCommand += "   AND SecurityUserName LIKE ? "
            ' The appended % makes each text filter a prefix match. "Jo" matches "John" and
            ' "Joan".
            aParams.Add(sSecurityUserName & "%")
        End If
        If sSecurityUserLongName <> "" Then
            sSQLCommand += "   AND SecurityUserLongName LIKE ? "
            aParams.Add(sSecurityUserLongName & "%")
        End If
        If sSecurityUserEmailAddress <> "" Then
            sSQLCommand += "   AND SecurityUserEmailAddress LIKE ? "
            aParams.Add(sSecurityUserEmailAddress & "%")
        End If
        If sSecurityUserCellNumber <> "" Then
            sSQLCommand += "   AND SecurityUserCellNumber LIKE ? "
            aParams.Add(sSecurityUserCellNumber & "%")
        End If
        If sIsActive <> "" Then
            ' Comparison ignores letter case, so "yes" gives IsActive = 1 and "No" gives IsActive
            ' = 0. Any other non-empty text, such as "all", adds no active condition. The active
            ' condition is literal SQL, so it adds no parameter.
            If sIsActive.ToUpper = "YES" Then
                sSQLCommand += "   AND IsActive = 1 "
            End If
            If sIsActive.ToUpper = "NO" Then
                sSQLCommand += "   AND IsActive = 0 "
            End If
        End If
        sSQLCommand += " ORDER BY SecurityUserID "

        'Open the Database
        cn = objFunc.OpenOleDBConnection()

        'Establish a new Command Object and Add Parameters
        cm = New OleDbCommand(sSQLCommand, cn)
        For i = 0 To aParams.Count - 1
            ' Parameters bind by position. With name "Jo" and cell "555", p0 = "Jo%" and p1 =
            ' "555%", matching the two markers in order.
            cm.Parameters.Add(New OleDbParameter("p" & i, aParams(i)))
        Next

        'Build the SQL Data Adapter and Fill the Dataset
        da = New OleDbDataAdapter(cm)
        ds = New DataSet()
        Try
            da.Fill(ds)
        Catch
            ' The connection is closed before the exception propagates, so a failed fill does not
            ' leave it open.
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
        ' The DataSet is returned after the connection closes, because Fill has already copied all
        ' rows into memory.
        cn = Nothing

        'Return Dataset
        Return ds
    End Function

End Class
