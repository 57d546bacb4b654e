' Lists and deletes the links between security users and two-way account names in
' SecurityUserTwoWayAccount. PopulateDataset joins to SecurityUser, so a link whose user row is
' absent is not returned. DeleteRecord removes links by ID. Each method opens its own connection
' and closes it whether the command succeeds or throws.
Imports System
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb

Public Class SecurityUserTwoWayAccountBrowse

    ''' <summary>
    ''' Removes the rows with this ID. An unknown ID deletes nothing and raises no error.
    ''' </summary>
    Public Sub DeleteRecord(ByVal nSecurityUserTwoWayAccountID As Long)

        Dim objConn As New OleDbConnection
        Dim objCmd As New OleDbCommand
        Dim objFunc As New GaldaRioFunctions
        Dim sSQL As String

        sSQL = ""
        sSQL = sSQL & "DELETE FROM SecurityUserTwoWayAccount "
        sSQL = sSQL & " WHERE SecurityUserTwoWayAccountID = " & nSecurityUserTwoWayAccountID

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

    Public Function PopulateDataset(ByVal sSecurityUserID As String, _
                                      ByVal sTwoWayAccountName As String) As DataSet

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
        sSQL = sSQL & "SELECT SUA.SecurityUserTwoWayAccountID, "
        sSQL = sSQL & "       SUA.SecurityUserID, "
        sSQL = sSQL & "       SUA.TwoWayAccountName "
        sSQL = sSQL & "  FROM SecurityUser SU, "
        sSQL = sSQL & "       SecurityUserTwoWayAccount SUA "
        sSQL = sSQL & " WHERE SUA.SecurityUserID = SU.SecurityUserID "
        '
        ' Specific User
        '
        If Not sSecurityUserID = "" Then
            sSQL = sSQL & "   AND SUA.SecurityUserID = " & objFunc.StripHyphen(sSecurityUserID, "N")
        Else
            ' With no user given the condition is false for every row, so the result is an empty
            ' table rather than every user's links.
            sSQL = sSQL & "   AND 1 = 0 "
        End If

        '
        ' Specific Account Name
        '
        If Not sTwoWayAccountName = "" Then
            sSQL = sSQL & "   AND SUA.TwoWayAccountName LIKE ? "
            ' Prefix match: 'abc' becomes 'abc%' and matches 'abcdef'. The parameter is added only
            ' together with its marker, which keeps the positions aligned.
            objCmd.Parameters.Add(New OleDbParameter("?", sTwoWayAccountName & "%"))
        End If

        sSQL = sSQL & " ORDER BY SUA.SecurityUserTwoWayAccountID, "
        sSQL = sSQL & "       SUA.SecurityUserID "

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
