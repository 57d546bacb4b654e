' Returns the SMS rows for one account that are still unsent, as a DataSet ordered by SeqNum. One
' OleDb command with a single positional parameter is filled through a data adapter, and the
' connection from GaldaRioFunctions is closed on both the success and the failure path.
Imports System
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb

Public Class SMSBrowse

    Public Function PopulateDataset(ByVal sAccountName As String) As DataSet

        Dim objConn As New OleDbConnection
        Dim dsData As DataSet
        Dim sSQL As String
        Dim objCmd As New OleDbCommand
        Dim objAdpt As OleDbDataAdapter
        Dim objFunc As New GaldaRioFunctions

        '
        ' Set up the SQL string
        '
        sSQL = ""
        sSQL = sSQL & "SELECT SeqNum, "
        sSQL = sSQL & "       AccountName, "
        sSQL = sSQL & "       Originator, "
        sSQL = sSQL & "       CellPhone, "
        sSQL = sSQL & "       Message, "
        ' Every row returned shows 'No' here, because the WHERE clause keeps only rows with
        ' SMSSentInd = 0.
        sSQL = sSQL & "       IIF(SMSSentInd = 0, 'No', 'Yes') AS SMSSent"
        sSQL = sSQL & "  FROM SMS "
        sSQL = sSQL & " WHERE LTRIM(RTRIM(AccountName)) = ? "
        ' Both sides are trimmed, so ' abc ' matches a stored 'abc  '. A Nothing argument throws
        ' on Trim before any connection is opened.
        objCmd.Parameters.Add(New OleDbParameter("?", sAccountName.Trim()))
        sSQL = sSQL & "   AND SMSSentInd = 0 "

        sSQL = sSQL & " ORDER BY SeqNum "
        '
        ' Get the matching records from the table
        '
        objConn = objFunc.OpenOleDBConnection
        objCmd.Connection = objConn
        objCmd.CommandText = sSQL
        objAdpt = New OleDbDataAdapter(objCmd)
        dsData = New DataSet()
        Try
            objAdpt.Fill(dsData)
        Catch
            objFunc.CloseOleDBConnection(objConn)
            Throw
        End Try

        objAdpt.Dispose()
        objAdpt = Nothing
        objCmd.Dispose()
        objCmd = Nothing
        objFunc.CloseOleDBConnection(objConn)
        objConn = Nothing

        Return dsData

    End Function

End Class
