' Reads and deletes rows of the Account table over OLE DB connections obtained from
' GaldaRioFunctions. Each method opens its own connection and runs one SQL statement. It then
' disposes its command objects and closes the connection through the same helper, so no state is
' kept between calls. PopulateDataset fills and returns a DataSet that stays readable after its
' connection is closed.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports ErrorManager.ErrorManagement

Public Class AccountBrowse

    ''' <summary>
    ''' Any failure closes the connection and propagates to the caller. An id with no
    ''' matching row deletes nothing and raises no error.
    ''' </summary>
    Public Sub DeleteRecord(ByVal nAccountID As Long)

        Dim oOleDbconnection As New OleDb.OleDbConnection
        Dim oOleDbCommand As New OleDb.OleDbCommand
        Dim oGaldaRioFunctions As New GaldaRioFunctions

        Dim sSQL As String
        sSQL = ""
        sSQL = sSQL & "DELETE FROM Account "
        ' The Long id is appended as text, so 42 produces "DELETE FROM Account  WHERE AccountID =
        ' 42".
        sSQL = sSQL & " WHERE AccountID = " & nAccountID

        With oGaldaRioFunctions
            oOleDbconnection = .OpenOleDBConnection()
        End With

        oOleDbCommand.Connection = oOleDbconnection
        oOleDbCommand.CommandText = sSQL
        oOleDbCommand.CommandType = CommandType.Text
        Try
            oOleDbCommand.ExecuteNonQuery()
        Catch
            ' The close after the Try block is skipped when an exception leaves here, so the
            ' connection is closed before rethrowing.
            oGaldaRioFunctions.CloseOleDBConnection(oOleDbconnection)
            Throw
        End Try

        oOleDbCommand.Dispose()
        oOleDbCommand = Nothing

        oGaldaRioFunctions.CloseOleDBConnection(oOleDbconnection)
        oOleDbconnection = Nothing

    End Sub

    Public Function PopulateDataset(ByVal sAccountName As String) As DataSet

        Dim oOleDbconnection As New OleDbConnection

        Dim sSQL As String
        sSQL = ""
        sSQL = sSQL & "SELECT AccountID, "
        sSQL = sSQL & "       AccountName "
        sSQL = sSQL & "  FROM Account "
        ' "1 = 1" lets the optional name filter start with AND whether it is added or not.
        sSQL = sSQL & " WHERE 1 = 1 "
        ' An empty name, or Nothing, which VB compares equal to "", skips the filter and returns
        ' every account ordered by AccountID.
        If sAccountName <> "" Then
            sSQL = sSQL & "   AND AccountName LIKE ? "
        End If
        sSQL = sSQL & " ORDER BY AccountID "

        Dim oGaldaRioFunctions As New GaldaRioFunctions

        With oGaldaRioFunctions
            oOleDbconnection = .OpenOleDBConnection()
        End With

        Dim oOleDbCommand As New OleDbCommand(sSQL, oOleDbconnection)
        If sAccountName <> "" Then
            ' The appended % turns LIKE into a prefix match, so "Ab" matches "Abbot" and "Abc
            ' Ltd". OLE DB binds ? placeholders by position, not by this name.
            oOleDbCommand.Parameters.AddWithValue("@AccountName", sAccountName & "%")
        End If

        Dim oOleDbDataAdapter As New OleDbDataAdapter(oOleDbCommand)
        Dim oDataSet As New DataSet

        Try
            oOleDbDataAdapter.Fill(oDataSet)
        Catch
            oGaldaRioFunctions.CloseOleDBConnection(oOleDbconnection)
            Throw
        End Try
        oOleDbDataAdapter.Dispose()
        oOleDbDataAdapter = Nothing

        oOleDbCommand.Dispose()
        oOleDbCommand = Nothing

        oGaldaRioFunctions.CloseOleDBConnection(oOleDbconnection)
        oOleDbconnection = Nothing

        PopulateDataset = oDataSet

    End Function

End Class
