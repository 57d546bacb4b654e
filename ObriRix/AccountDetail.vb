' Holds one account's id and name and moves them between the object and the Account table.
' LoadData fills both fields from the row matching a given id. UpdateRecord writes the held name
' to the row with the held id, so it depends on LoadData or an AccountID assignment first.
' AddRecord inserts the held name as a new row. Each method opens and closes its own connection
' through GaldaRioFunctions, and each handles errors differently: LoadData ends quietly,
' UpdateRecord rethrows, AddRecord wraps.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports ErrorManager.ErrorManagement

Public Class AccountDetail

#Region " Variables "
    ''' <summary>
    ''' Stays 0 until LoadData finds a row or AccountID is assigned, and UpdateRecord targets
    ''' whatever value it holds.
    ''' </summary>
    Private _nAccountID As Int32
    Private _sAccountName As String
#End Region

#Region " Public Properties "

    Public Property AccountID() As Int32
        Get
            AccountID = Me._nAccountID
        End Get


        Set(ByVal Value As Int32)
            Me._nAccountID = Value
        End Set
    End Property

    Public Property AccountName() As String
        Get
            AccountName = Me._sAccountName
        End Get


        Set(ByVal Value As String)
            Me._sAccountName = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Any error ends at FinallyProc without being raised, so the caller cannot tell a failure from
    ''' success. An id that matches no row, or a connection that does not open, leaves both fields
    ''' unchanged.
    ''' </summary>
    Public Sub LoadData(ByVal nAccountID As Long)

        Dim oOleDbconnection As New OleDb.OleDbConnection
        Dim oGaldaRioFunctions As New GaldaRioFunctions

        On Error GoTo FinallyProc

        With oGaldaRioFunctions
            oOleDbconnection = .OpenOleDBConnection()
        End With

        If Not oOleDbconnection Is Nothing Then

            Dim sSQL As String
            sSQL = ""
            sSQL = sSQL & "SELECT AccountID, "
            sSQL = sSQL & "       AccountName "
            sSQL = sSQL & "  FROM Account "
            sSQL = sSQL & " WHERE AccountID = " & nAccountID

            Dim oOleDbCommand As New OleDb.OleDbCommand(sSQL, oOleDbconnection)

            Dim oOleDbDataAdapter As New OleDb.OleDbDataAdapter(oOleDbCommand)
            Dim oDataSet As New DataSet

            oOleDbDataAdapter.Fill(oDataSet)
            oOleDbDataAdapter.Dispose()
            oOleDbDataAdapter = Nothing

            oOleDbCommand.Dispose()
            oOleDbCommand = Nothing

            ' The connection is closed before the rows are read because the filled DataSet no
            ' longer needs it.
            oGaldaRioFunctions.CloseOleDBConnection(oOleDbconnection)
            oOleDbconnection = Nothing

            Dim oDataRow As DataRow
            ' Matching on AccountID normally yields at most one row; if several came back, the
            ' last one's values would stay.
            For Each oDataRow In oDataSet.Tables(0).Rows
                Me._nAccountID = CType(oDataRow("AccountID"), Integer)
                ' A null AccountName fails this conversion and jumps to FinallyProc after the id
                ' has already been assigned.
                Me._sAccountName = CType(oDataRow("AccountName"), String)
            Next
        End If

        ' Keeps the success path from falling into the FinallyProc cleanup.
        Exit Sub

FinallyProc:
        oGaldaRioFunctions.CloseOleDBConnection(oOleDbconnection)
        oOleDbconnection = Nothing

    End Sub

    ''' <summary>
    ''' Failures close the connection and are rethrown as "Error adding account" with the
    ''' original as the inner exception. If no connection opens, nothing is inserted and no error is
    ''' raised. The new AccountID is not read back, so AccountID keeps whatever value it held.
    ''' </summary>
    Public Sub AddRecord()

        Dim oOleDbconnection As New OleDb.OleDbConnection
        Dim oOleDbCommand As New OleDb.OleDbCommand
        Dim oGaldaRioFunctions As New GaldaRioFunctions

        Try

            With oGaldaRioFunctions
                oOleDbconnection = .OpenOleDBConnection()
            End With

            If Not oOleDbconnection Is Nothing Then

                Dim sSQL As String
                sSQL = ""
                sSQL = sSQL & "INSERT INTO Account( "
                sSQL = sSQL & "AccountName) "
                sSQL = sSQL & "VALUES( "
                sSQL = sSQL & "?) "

                oOleDbCommand.Connection = oOleDbconnection
                oOleDbCommand.CommandText = sSQL
                oOleDbCommand.CommandType = CommandType.Text
                ' Nothing is sent as "" so the placeholder always receives a string value.
                oOleDbCommand.Parameters.AddWithValue("@AccountName", If(Me._sAccountName, ""))
                oOleDbCommand.ExecuteNonQuery()
            End If

            oOleDbCommand.Dispose()
            oOleDbCommand = Nothing

            oGaldaRioFunctions.CloseOleDBConnection(oOleDbconnection)
            oOleDbconnection = Nothing

        Catch ex As Exception
            oGaldaRioFunctions.CloseOleDBConnection(oOleDbconnection)
            Throw New Exception("Error adding account", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Uses the AccountID currently held, so LoadData or an AccountID assignment must come first.
    ''' With the default 0, only a row whose id is 0 is changed. Errors end at FinallyProc, which
    ''' disposes the command, closes the connection and raises the error again.
    ''' </summary>
    Public Sub UpdateRecord()

        Dim oOleDbconnection As New OleDb.OleDbConnection
        Dim oOleDbCommand As New OleDb.OleDbCommand
        Dim oGaldaRioFunctions As New GaldaRioFunctions

        On Error GoTo FinallyProc

        With oGaldaRioFunctions
            oOleDbconnection = .OpenOleDBConnection()
        End With

        If Not oOleDbconnection Is Nothing Then

            Dim sSQL As String
            sSQL = ""
            sSQL = sSQL & "UPDATE Account "
            sSQL = sSQL & "   SET AccountName = ? "
            ' The id is concatenated into the SQL while the name is bound through the ?
            ' placeholder.
            sSQL = sSQL & " WHERE AccountID = " & Me._nAccountID

            oOleDbCommand.Connection = oOleDbconnection
            oOleDbCommand.CommandText = sSQL
            oOleDbCommand.CommandType = CommandType.Text
            oOleDbCommand.Parameters.AddWithValue("@AccountName", If(Me._sAccountName, ""))
            oOleDbCommand.ExecuteNonQuery()
        End If

        oOleDbCommand.Dispose()
        oOleDbCommand = Nothing

        oGaldaRioFunctions.CloseOleDBConnection(oOleDbconnection)
        oOleDbconnection = Nothing

        Exit Sub

FinallyProc:
        ' The normal path's dispose and close are skipped after an error, so both are repeated
        ' here before rethrowing.
        oOleDbCommand.Dispose()
        oOleDbCommand = Nothing

        oGaldaRioFunctions.CloseOleDBConnection(oOleDbconnection)
        oOleDbconnection = Nothing
        ' Err.GetException returns the exception that caused the jump, so the caller sees the
        ' original error.
        Throw Err.GetException()

    End Sub

End Class
