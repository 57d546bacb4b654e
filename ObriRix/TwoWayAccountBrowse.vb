' Searches and deletes rows of TwoWayAccount. PopulateDataset starts from WHERE 1 = 1 and adds one
' prefix-match condition, with its bound parameter, for each non-empty filter. Empty arguments
' therefore mean no filtering, and all rows come back ordered by TwoWayAccountID. DeleteRecord
' removes rows by ID. Both methods open their own connection and close it on success and on
' failure.
Imports System
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb

Public Class TwoWayAccountBrowse

    ''' <summary>
    ''' An ID with no matching row deletes nothing and raises no error. A database error closes the
    ''' connection and is rethrown.
    ''' </summary>
    Public Sub DeleteRecord(ByVal nTwoWayAccountID As Long)

        Dim objConn As New OleDbConnection
        Dim objCmd As New OleDbCommand
        Dim objFunc As New GaldaRioFunctions
        Dim sSQL As String

        sSQL = ""
        sSQL = sSQL & "DELETE FROM TwoWayAccount "
        sSQL = sSQL & " WHERE TwoWayAccountID = " & nTwoWayAccountID

        '
        ' Delete the required record
        '
        objConn = objFunc.OpenOleDBConnection
        objCmd.Connection = objConn
        objCmd.CommandText = sSQL
        objCmd.CommandType = CommandType.Text
        Try
            objCmd.ExecuteNonQuery()
        Catch
            objFunc.CloseOleDBConnection(objConn)
            Throw
        End Try
        objCmd.Dispose()
        objCmd = Nothing

        objFunc.CloseOleDBConnection(objConn)
        objConn = Nothing

    End Sub

    Public Function PopulateDataset(ByVal sTwoWayAccountName As String, _
                                    ByVal sInboundURL As String, _
                                    ByVal sVodacomNumber As String, _
                                    ByVal sMTNNumber As String, _
                                    ByVal sCellCNumber As String) As DataSet

        Dim objConn As New OleDbConnection
        Dim dsData As DataSet
        Dim objCmd As New OleDbCommand
        Dim objAdpt As OleDbDataAdapter
        Dim objFunc As New GaldaRioFunctions
        Dim sSQL As String

        '
        ' Set up the SQL string
        '
        sSQL = ""
        sSQL = sSQL & "SELECT TwoWayAccountID, "
        sSQL = sSQL & "       TwoWayAccountName, "
        sSQL = sSQL & "       InboundURL, "
        sSQL = sSQL & "       VodacomNumber, "
        sSQL = sSQL & "       MTNNumber, "
        sSQL = sSQL & "       CellCNumber "
        sSQL = sSQL & "  FROM TwoWayAccount "
        ' The always-true start lets every later filter begin with AND, whether or not an earlier
        ' filter was added.
        sSQL = sSQL & " WHERE 1 = 1 "

        '
        ' Specific Account Name
        '
        If Not sTwoWayAccountName = "" Then
            ' Each ? marker is added in the same branch as its parameter, because OleDb binds by
            ' position. For example, filters on the name and the second number give two markers
            ' and two parameters in that order.
            sSQL = sSQL & "   AND TwoWayAccountName LIKE ? "
            objCmd.Parameters.Add(New OleDbParameter("?", sTwoWayAccountName & "%"))
        End If

        '
        ' Specific Inbound URL
        '
        If Not sInboundURL = "" Then
            sSQL = sSQL & "   AND InboundURL LIKE ? "
            objCmd.Parameters.Add(New OleDbParameter("?", sInboundURL & "%"))
        End If

        '
        ' Specific Vodacom Number
        '
        If Not sVodacomNumber = "" Then
            sSQL = sSQL & "   AND VodacomNumber LIKE ? "
            ' Every filter here is a prefix match: '123' becomes '123%' and matches any stored
            ' value starting with 123.
            objCmd.Parameters.Add(New OleDbParameter("?", sVodacomNumber & "%"))
        End If

        '
        ' Specific MTN Number
        '
        If Not sMTNNumber = "" Then
            sSQL = sSQL & "   AND MTNNumber LIKE ? "
            objCmd.Parameters.Add(New OleDbParameter("?", sMTNNumber & "%"))
        End If

        '
        ' Specific Cell C Number
        '
        If Not sCellCNumber = "" Then
            sSQL = sSQL & "   AND CellCNumber LIKE ? "
            objCmd.Parameters.Add(New OleDbParameter("?", sCellCNumber & "%"))
        End If

        sSQL = sSQL & " ORDER BY TwoWayAccountID "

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
