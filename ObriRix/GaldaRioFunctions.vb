Imports System.Configuration
Imports System.Web
Imports System.Data.OleDb
Imports System.Web.Mail
Imports System.Net.Mail
Imports System.Net
Imports System.IO
Imports ErrorManager.ErrorHandler
Imports EncryptDecrypt


''' <summary>
''' Shared helper class for the pages. It holds the signed-in user's names and has methods for
''' several jobs: opening and closing the Jet database, checking a login, turning values into SQL
''' literals, loading DataSets for account and message lists, and calling the SMS gateway over HTTP.
''' Every database method opens its own connection through OpenOleDBConnection and closes it through
''' CloseOleDBConnection before it returns, so no connection outlives a call.
''' </summary>
Public Class GaldaRioFunctions
    Private _sUserName As String
    Private _sPassword As String
    ''' <summary>
    ''' Filter value for the account-list, logged-on-user and user-ID queries. Set it before calling
    ''' those methods; while it is unset they match no rows.
    ''' </summary>
    Private _sSecurityUserName As String

    Public Property UserName() As String
        Get
            UserName = _sUserName
        End Get

        Set(ByVal Value As String)
            _sUserName = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Password = _sPassword
        End Get

        Set(ByVal Value As String)
            _sPassword = Value
        End Set
    End Property

    Public Property SecurityUserName() As String
        Get
            SecurityUserName = _sSecurityUserName
        End Get

        Set(ByVal Value As String)
            _sSecurityUserName = Value
        End Set
    End Property

    ''' <summary>
    ''' The caller owns the open connection that comes back and must pass it to
    ''' CloseOleDBConnection. If the "Database" app setting is missing, Data Source is left empty
    ''' and Open fails. Any failure comes back as one exception with the message "Error opening
    ''' database", and the provider's error is kept as the inner exception.
    ''' </summary>
    Public Function OpenOleDBConnection() As OleDbConnection
        Dim sConnection As String

        Try
            sConnection = "Provider=Microsoft.Jet.OLEDB.4.0;"
            sConnection = sConnection & "Data Source = " & ConfigurationSettings.AppSettings("Database") & ";"
            sConnection = sConnection & "Jet OLEDB:Database Password=<DATABASE_PASSWORD>;"

            OpenOleDBConnection = New OleDbConnection(sConnection)
            OpenOleDBConnection.Open()
        Catch ex As Exception
            Throw New Exception("Error opening database", ex)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the stored word for an active user with this name, decrypts it and compares it with
    ''' the given password. Both sides are trimmed before the compare. Any runtime error jumps to
    ''' ErrHand, so a failed open, a failed query or a failed decrypt all return False and never
    ''' throw. This method builds its own connection string rather than calling OpenOleDBConnection,
    ''' so it never gets that method's wrapped exception.
    ''' </summary>
    Public Function ValidateOleDBConnection(ByVal sUserName As String, ByVal sPassword As String) As Boolean
        Dim sConnection As String
        Dim cn As OleDbConnection
        Dim comm As OleDbCommand
        Dim da As OleDbDataAdapter
        Dim ds As DataSet
        Dim dr As DataRow
        Dim sEncryptionPhrase As String
        Dim sURL As String
        Dim sSelectStatement As String
        Dim sEncryptedWord As String
        Dim objEncryptDecrypt As New cEncryptDecrypt

        On Error GoTo ErrHand
        ' Decryption needs the same phrase that was used to encrypt the SecurityUserWord values.
        ' Changing it here alone makes every login fail.
        sEncryptionPhrase = "YOUR_SECRET_KEY"
        sURL = HttpContext.Current.Request.MapPath("_database/")
        sConnection = "Provider=Microsoft.Jet.OLEDB.4.0;"
        sConnection = sConnection & "Data Source = " & ConfigurationSettings.AppSettings("Database") & ";"
        sConnection = sConnection & "Jet OLEDB:Database Password=<DATABASE_PASSWORD>;"

        cn = New OleDbConnection(sConnection)
        cn.Open()

        sSelectStatement = ""
        sSelectStatement += "SELECT SecurityUserWord "
        sSelectStatement += "  FROM SecurityUser "
        sSelectStatement += " WHERE SecurityUserName = ? "
        sSelectStatement += "   AND IsActive = 1 "

        comm = New OleDbCommand(sSelectStatement, cn)
        ' OleDb binds the ? placeholders by position and ignores the parameter name. The name is
        ' trimmed so stray spaces typed at login still match.
        comm.Parameters.AddWithValue("@SecurityUserName", sUserName.Trim)
        da = New OleDbDataAdapter(comm)
        ds = New DataSet
        da.Fill(ds)
        da.Dispose()
        da = Nothing
        ' The connection is closed before the rows are read because the filled DataSet no longer
        ' needs it.
        CloseOleDBConnection(cn)
        cn = Nothing

        sEncryptedWord = ""
        ' If several active rows share the user name, only the last row's decrypted word is kept
        ' for the compare.
        For Each dr In ds.Tables(0).Rows
            sEncryptedWord = dr(0)

            sEncryptedWord = objEncryptDecrypt.DecryptStringFromHex(sEncryptedWord, sEncryptionPhrase)
        Next

        ' With no matching row, Rows.Count is 0 and the result is False, even for an empty
        ' password. "And" does not short-circuit, so both sides are always evaluated.
        If ds.Tables(0).Rows.Count > 0 And sPassword.Trim = sEncryptedWord.Trim Then
            Return True
        Else
            Return False
        End If

' Reached only through On Error, because the normal path returns before this label. It releases
' whichever objects were created and then reports failure.
ErrHand:
        Dim bSuccessful As Boolean

        bSuccessful = False

        If Not da Is Nothing Then
            da.Dispose()
            da = Nothing
        End If
        If Not cn Is Nothing Then CloseOleDBConnection(cn)
        cn = Nothing

        Return bSuccessful

    End Function

    ''' <summary>
    ''' Turns Nothing or DBNull into "" and anything else into a trimmed string. If the string
    ''' conversion throws, the exception is swallowed and the function returns Nothing.
    ''' </summary>
    Public Function BlankIfNull(ByRef Value) As Object
        Try
            If Value Is Nothing OrElse IsDBNull(Value) Then
                Return ""
            Else
                Return Trim(CType(Value, String))
            End If
        Catch Ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Only Nothing becomes 0. A DBNull value goes to the string cast, which throws; the exception
    ''' is swallowed and the result is Nothing, not 0.
    ''' </summary>
    Public Function ZeroIfNull(ByRef Value) As Object
        Try
            If Value Is Nothing Then
                Return 0
            Else
                Return Trim(CType(Value, String))
            End If
        Catch Ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Goes through BlankIfNull, so Nothing, DBNull and all-space text all become Nothing. Other
    ''' values come back trimmed.
    ''' </summary>
    Public Function NullIfBlank(ByRef Value) As Object
        Try
            If Trim(CType(BlankIfNull(Value), String)) = "" Then
                Return Nothing
            Else
                Return Trim(Value)
            End If
        Catch Ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Same test as NullIfBlank, but blank, null and DBNull input all give the number 0.
    ''' </summary>
    Public Function ZeroIfBlank(ByRef Value) As Object
        Try
            If Trim(CType(BlankIfNull(Value), String)) = "" Then
                Return 0
            Else
                Return Trim(Value)
            End If
        Catch Ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Builds on NullIfBlank, so its result matches ZeroIfBlank for every input.
    ''' </summary>
    Public Function ZeroIfBlankOrNull(ByRef Value) As Object
        Try
            If NullIfBlank(Value) Is Nothing Then
                Return 0
            Else
                Return Trim(Value)
            End If
        Catch Ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' The Mid statement with length 1 overwrites one character in place, so each pass swaps the
    ''' leftmost OldChar for the first character of NewChar and the length never changes. The search
    ''' restarts from the beginning each time. The result is trimmed.
    ''' </summary>
    Public Function ReplaceChar2(ByVal DateStr As String, ByVal OldChar As String, ByVal NewChar As String) As String
        Dim i As Integer
        i = InStr(DateStr, OldChar)
        While i <> 0
            Mid(DateStr, i, 1) = NewChar
            i = InStr(DateStr, OldChar)
        End While
        Return DateStr.Trim
    End Function

    ''' <summary>
    ''' Compares one character at a time, so a multi-character OldChar never matches. NewChar may be
    ''' any length. Unlike ReplaceChar2, this one does not trim, and empty input gives "".
    ''' </summary>
    Public Function ReplaceChar3(ByVal sStr As String, ByVal OldChar As String, ByVal NewChar As String) As String
        Dim iLen, i As Integer
        Dim s As String

        iLen = Len(sStr)
        i = 1
        s = ""
        If iLen <> 0 Then
            Do While i <= iLen
                If Mid(sStr, i, 1) = OldChar Then
                    s = s & NewChar
                Else
                    s = s & Mid(sStr, i, 1)
                End If
                i = i + 1
            Loop
        End If
        Return s
    End Function

    ''' <summary>
    ''' Returns the text before " - " in strings such as the one GetLoggedOnUser builds. Jet's STR
    ''' puts a leading space before a positive number, so " 12 - Name" has its hyphen at position 5:
    ''' iPos is 3, Left gives " 12", and Trim gives "12". Type "N" turns that into the number 12
    ''' with Val. With no hyphen, or a hyphen in the first two characters, iPos is 0 or less and the
    ''' string "Null" is returned, which fits straight into SQL.
    ''' </summary>
    Public Function StripHyphen(ByVal sString As String, ByVal sType As String)
        Dim iPos As Integer
        iPos = InStr(sString, "-") - 2
        If iPos > 0 Then
            If sType = "N" Then
                Return Val(Left(sString, iPos).Trim)
            Else
                Return Left(sString, iPos).Trim
            End If
        Else
            Return "Null"
        End If
    End Function

    ''' <summary>
    ''' CDate reads the input by the current culture and throws if it can't parse it. The result is
    ''' an eight-digit year, month, day string with no separators, which sorts as text in date
    ''' order.
    ''' </summary>
    Public Function GetDate(ByVal sdtDate As String) As String
        Dim dtDate As Date
        Dim sNewDate As String

        dtDate = CDate(sdtDate)
        sNewDate = Format(dtDate, "yyyyMMdd")

        Return sNewDate
    End Function

    ''' <summary>
    ''' Uses slashes and year-first order so that Jet reads the text as the same date whatever the
    ''' server's culture.
    ''' </summary>
    Public Function GetAccessDate(ByVal sdtDate As String) As String
        Dim dtDate As Date
        Dim sNewDate As String

        dtDate = CDate(sdtDate)
        sNewDate = Format(dtDate, "yyyy/MM/dd")

        Return sNewDate
    End Function

    ''' <summary>
    ''' Keeps only year and month, for grouping or filtering by month.
    ''' </summary>
    Public Function GetYearMonth(ByVal sdtDate As String) As String
        Dim dtDate As Date
        Dim sNewDate As String

        dtDate = CDate(sdtDate)
        sNewDate = Format(dtDate, "yyyy/MM")

        Return sNewDate
    End Function

    'A cell number as the gateway takes it: 0821234567, 821234567 (as Excel keeps it) and
    '27821234567 all give 27821234567
    Public Function GetInternationalNumber(ByVal sCellNumber As String) As String
        ' Only the leading characters are checked. A trimmed number that already starts with 27 is
        ' returned unchanged, and any other number has 27 put in front of it.
        sCellNumber = sCellNumber.Trim
        If sCellNumber.StartsWith("0") Then
            Return "27" & sCellNumber.Substring(1)
        ElseIf sCellNumber.StartsWith("27") Then
            Return sCellNumber
        Else
            Return "27" & sCellNumber
        End If
    End Function

    ''' <summary>
    ''' Asks the Jet engine to format its own current time as day, month, year, hour and minute. The
    ''' result is "An error occurred" if no row comes back. If opening the connection fails, the
    ''' result is the wrapped message from OpenOleDBConnection, because errors are returned as text
    ''' and never thrown.
    ''' </summary>
    Public Function GetSystemDateTime() As String
        Dim cn As New OleDb.OleDbConnection
        Dim comm As OleDbCommand
        Dim da As OleDbDataAdapter
        Dim ds As DataSet
        Dim dr As DataRow
        Dim ex As Exception
        Dim sSQL As String
        Dim sSystemDateTime As String

        sSystemDateTime = "An error occurred"

        Try
            cn = OpenOleDBConnection()

            ' OpenOleDBConnection throws rather than returning Nothing, so this check only matters
            ' if that method changes.
            If Not cn Is Nothing Then
                sSQL = ""
                sSQL += "SELECT Format(Now, ""ddMMyyyy HHmm"") "

                comm = New OleDbCommand(sSQL, cn)
                da = New OleDbDataAdapter(comm)
                ds = New DataSet
                da.Fill(ds)
                da.Dispose()
                da = Nothing
                comm.Dispose()
                comm = Nothing
                CloseOleDBConnection(cn)
                cn = Nothing
                For Each dr In ds.Tables(0).Rows
                    sSystemDateTime = dr(0)
                Next
            End If
            GetSystemDateTime = sSystemDateTime

        Catch ex
            GetSystemDateTime = ex.Message
        End Try
    End Function

    'Business Functions

    Public Enum FieldTypes
        FTBit
        FTChar
        FTDate
        FTDateTime
        FTNumber
        FTTime
    End Enum

    ''' <summary>
    ''' Turns a value into a SQL literal to paste into query text. DBNull always becomes Null. Empty
    ''' text becomes Null for every type except bit.
    ''' </summary>
    Public Function ToSQL(ByVal vvValue As Object, ByVal vFieldType As FieldTypes) As String
        Dim sTempString As String
        Dim sTemp As String

        If IsDBNull(vvValue) Then
            ToSQL = "Null"
        Else
            Select Case vFieldType
                Case FieldTypes.FTBit
                    ' A string flag is judged by its first character: T, Y or 1 give 1. A leading
                    ' "-" gives 1 only for "-2..." and gives 0 for, say, "-1". Anything else gives
                    ' 0. Values that are not strings go through CBool, so any nonzero number gives
                    ' 1.
                    If VarType(vvValue) = vbString Then
                        sTempString = UCase(Left(vvValue, 1))
                        Select Case sTempString
                            Case "T", "Y", "1"
                                ToSQL = "1"
                            Case "-"
                                If UCase(Left(vvValue, 2)) = "-2" Then
                                    ToSQL = "1"
                                Else
                                    ToSQL = "0"
                                End If
                            Case Else
                                ToSQL = "0"
                        End Select
                    Else
                        If CBool(vvValue) = False Then
                            ToSQL = "0"
                        Else
                            ToSQL = "1"
                        End If
                    End If

                Case FieldTypes.FTChar
                    If vvValue = "" Then
                        ToSQL = "Null"
                    Else
                        sTemp = CType(vvValue, String)
                        ' Doubling each single quote keeps the value inside the literal. O'Neil
                        ' becomes 'O''Neil'.
                        sTemp = sTemp.Replace("'", "''")
                        ToSQL = "'" & sTemp & "'"
                    End If

                Case FieldTypes.FTNumber
                    If vvValue = "" Then
                        ToSQL = "Null"
                    Else
                        ' The E0 suffix makes the literal a floating-point number, so "12.5"
                        ' becomes 12.5E0. The digits come from the CDbl-to-string conversion,
                        ' which follows the current culture's number format.
                        ToSQL = CDbl(vvValue) & "E0"
                    End If
                Case FieldTypes.FTDate
                    If Trim(CType(vvValue, String)) = "" Then
                        ToSQL = "Null"
                    Else
                        ToSQL = "'" & Format(vvValue, "yyyyMMdd") & "'"
                    End If
                Case FieldTypes.FTTime
                    If Trim(vvValue) = "" Then
                        ToSQL = "Null"
                    Else
                        ' H:m:s drops leading zeros, so 9:05:03 becomes '9:5:3'.
                        ToSQL = "'" & Format(vvValue, "H:m:s") & "'"
                    End If
                Case FieldTypes.FTDateTime
                    If Trim(vvValue) = "" Then
                        ToSQL = "Null"
                    Else
                        ToSQL = "'" & Format(vvValue, "yyyyMMdd H:m:s") & "'"
                    End If
            End Select
        End If
    End Function

    ''' <summary>
    ''' Maps DBNull to Nothing and passes every other value through unchanged.
    ''' </summary>
    Public Function EmptyIfNull(ByVal vvValue)
        If IsDBNull(vvValue) Then
            Return Nothing
        Else
            Return vvValue
        End If
    End Function

    ''' <summary>
    ''' A connection that is already Closed is neither closed nor disposed again. The reference is
    ''' not cleared, so callers set it to Nothing themselves. Passing Nothing throws a
    ''' NullReferenceException.
    ''' </summary>
    Public Sub CloseOleDBConnection(ByRef oConnection As OleDbConnection)
        If Not (oConnection.State = System.Data.ConnectionState.Closed) Then
            oConnection.Close()
            oConnection.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Returns Code and Description columns for a user picker, ordered by ID. A non-empty search
    ''' adds "%" for a prefix match, so "Sm" finds every long name starting with Sm. An empty search
    ''' returns all users.
    ''' </summary>
    Public Function GetSecurityUserComboDS(ByVal sSearchDesc As String) As DataSet
        Dim cn As New OleDb.OleDbConnection
        Dim comm As OleDbCommand
        Dim da As OleDbDataAdapter
        Dim ds As DataSet
        Dim sSQL As String

        cn = OpenOleDBConnection()
        sSQL = ""
        sSQL += "SELECT SecurityUserID As Code, "
        sSQL += "       SecurityUserLongName As Description "
        sSQL += "  FROM SecurityUser "
        ' The WHERE clause and its parameter are added under the same test, so the number of ?
        ' placeholders always matches the number of parameters.
        If sSearchDesc <> "" Then
            sSQL += " WHERE SecurityUserLongName LIKE ? "
        End If
        sSQL += " ORDER BY SecurityUserID "
        comm = New OleDbCommand(sSQL, cn)
        If sSearchDesc <> "" Then
            comm.Parameters.AddWithValue("@SearchDesc", sSearchDesc & "%")
        End If
        da = New OleDbDataAdapter(comm)
        ds = New DataSet
        da.Fill(ds)
        da.Dispose()
        da = Nothing
        comm.Dispose()
        comm = Nothing
        CloseOleDBConnection(cn)
        cn = Nothing

        Return ds

    End Function

    ''' <summary>
    ''' Returns the accounts linked to the user named in SecurityUserName, ordered by link ID. The
    ''' result is an empty table if that property is unset or matches nobody.
    ''' </summary>
    Public Function GetAvailableAccountListDS() As DataSet
        Dim cn As New OleDbConnection
        Dim comm As OleDbCommand
        Dim da As OleDbDataAdapter
        Dim ds As DataSet
        Dim sSQL As String

        cn = OpenOleDBConnection()
        sSQL = ""
        sSQL += "SELECT SUA.AccountName AS Code "
        sSQL += "  FROM SecurityUserAccount SUA, "
        sSQL += "       SecurityUser SU "
        sSQL += " WHERE SUA.SecurityUserID = SU.SecurityUserID "
        sSQL += "   AND SU.SecurityUserName = ? "
        sSQL += " ORDER BY SUA.SecurityUserAccountID "
        comm = New OleDbCommand(sSQL, cn)
        comm.Parameters.AddWithValue("@SecurityUserName", _sSecurityUserName)
        da = New OleDbDataAdapter(comm)
        ds = New DataSet
        da.Fill(ds)
        da.Dispose()
        da = Nothing
        comm.Dispose()
        comm = Nothing
        CloseOleDBConnection(cn)
        cn = Nothing

        Return ds

    End Function

    ''' <summary>
    ''' Same query shape as GetAvailableAccountListDS, run against the two-way account link table.
    ''' </summary>
    Public Function GetAvailableTwoWayAccountListDS() As DataSet
        Dim cn As New OleDbConnection
        Dim comm As OleDbCommand
        Dim da As OleDbDataAdapter
        Dim ds As DataSet
        Dim sSQL As String

        cn = OpenOleDBConnection()
        sSQL = ""
        sSQL += "SELECT SUA.TwoWayAccountName AS Code "
        sSQL += "  FROM SecurityUserTwoWayAccount SUA, "
        sSQL += "       SecurityUser SU "
        sSQL += " WHERE SUA.SecurityUserID = SU.SecurityUserID "
        sSQL += "   AND SU.SecurityUserName = ? "
        sSQL += " ORDER BY SUA.SecurityUserTwoWayAccountID "
        comm = New OleDbCommand(sSQL, cn)
        comm.Parameters.AddWithValue("@SecurityUserName", _sSecurityUserName)
        da = New OleDbDataAdapter(comm)
        ds = New DataSet
        da.Fill(ds)
        da.Dispose()
        da = Nothing
        comm.Dispose()
        comm = Nothing
        CloseOleDBConnection(cn)
        cn = Nothing

        Return ds

    End Function

    ''' <summary>
    ''' Returns every account name whatever the current user, ordered by AccountID.
    ''' </summary>
    Public Function GetFullAccountListDS() As DataSet
        Dim cn As New OleDbConnection
        Dim comm As OleDbCommand
        Dim da As OleDbDataAdapter
        Dim ds As DataSet
        Dim sSQL As String

        cn = OpenOleDBConnection()
        sSQL = ""
        sSQL += "SELECT AccountName AS Code "
        sSQL += "  FROM Account "
        sSQL += " ORDER BY AccountID "
        comm = New OleDbCommand(sSQL, cn)
        da = New OleDbDataAdapter(comm)
        ds = New DataSet
        da.Fill(ds)
        da.Dispose()
        da = Nothing
        comm.Dispose()
        comm = Nothing
        CloseOleDBConnection(cn)
        cn = Nothing

        Return ds

    End Function

    ''' <summary>
    ''' Returns every two-way account name, ordered by TwoWayAccountID.
    ''' </summary>
    Public Function GetFullTwoWayAccountListDS() As DataSet
        Dim cn As New OleDbConnection
        Dim comm As OleDbCommand
        Dim da As OleDbDataAdapter
        Dim ds As DataSet
        Dim sSQL As String

        cn = OpenOleDBConnection()
        sSQL = ""
        sSQL += "SELECT TwoWayAccountName AS Code "
        sSQL += "  FROM TwoWayAccount "
        sSQL += " ORDER BY TwoWayAccountID "
        comm = New OleDbCommand(sSQL, cn)
        da = New OleDbDataAdapter(comm)
        ds = New DataSet
        da.Fill(ds)
        da.Dispose()
        da = Nothing
        comm.Dispose()
        comm = Nothing
        CloseOleDBConnection(cn)
        cn = Nothing

        Return ds

    End Function

    ''' <summary>
    ''' Builds "ID - LongName" in SQL; StripHyphen later splits that shape back apart. If more than
    ''' one row matches, the last one wins. With no match the result is "".
    ''' </summary>
    Public Function GetLoggedOnUser() As String
        Dim cn As New OleDbConnection
        Dim comm As OleDbCommand
        Dim da As OleDbDataAdapter
        Dim ds As DataSet
        Dim dr As DataRow
        Dim sSQL As String
        Dim sSecurityUserDetails As String

        cn = OpenOleDBConnection()
        sSQL = ""
        sSQL += "SELECT STR(SecurityUserID) + ' - ' + SecurityUserLongName AS SecurityUserDetails "
        sSQL += "  FROM SecurityUser "
        sSQL += " WHERE SecurityUserName = ? "
        comm = New OleDbCommand(sSQL, cn)
        comm.Parameters.AddWithValue("@SecurityUserName", _sSecurityUserName)
        da = New OleDbDataAdapter(comm)
        ds = New DataSet
        da.Fill(ds)
        da.Dispose()
        da = Nothing
        comm.Dispose()
        comm = Nothing
        CloseOleDBConnection(cn)
        cn = Nothing

        sSecurityUserDetails = ""
        For Each dr In ds.Tables(0).Rows
            sSecurityUserDetails = dr("SecurityUserDetails")
        Next

        Return sSecurityUserDetails

    End Function

    ''' <summary>
    ''' Returns 0 when SecurityUserName matches no user. If names repeat, the last row's ID is
    ''' returned.
    ''' </summary>
    Public Function GetSecurityUserID() As Long
        Dim cn As New OleDbConnection
        Dim comm As OleDbCommand
        Dim da As OleDbDataAdapter
        Dim ds As DataSet
        Dim dr As DataRow
        Dim sSQL As String
        Dim lSecurityUserID As Long

        cn = OpenOleDBConnection()
        sSQL = ""
        sSQL += "SELECT SecurityUserID "
        sSQL += "  FROM SecurityUser "
        sSQL += " WHERE SecurityUserName = ? "
        comm = New OleDbCommand(sSQL, cn)
        comm.Parameters.AddWithValue("@SecurityUserName", _sSecurityUserName)
        da = New OleDbDataAdapter(comm)
        ds = New DataSet
        da.Fill(ds)
        da.Dispose()
        da = Nothing
        comm.Dispose()
        comm = Nothing
        CloseOleDBConnection(cn)
        cn = Nothing

        lSecurityUserID = 0
        For Each dr In ds.Tables(0).Rows
            lSecurityUserID = dr("SecurityUserID")
        Next

        Return lSecurityUserID

    End Function

    ''' <summary>
    ''' Returns only messages not yet sent (SMSSentInd = 0), in SeqNum order. Both the stored
    ''' account name and the argument are trimmed, so padding on either side doesn't stop a match.
    ''' </summary>
    Public Function GetSMSListDS(ByVal sAccountName As String) As DataSet
        Dim cn As New OleDbConnection
        Dim comm As OleDbCommand
        Dim da As OleDbDataAdapter
        Dim ds As DataSet
        Dim sSQL As String

        cn = OpenOleDBConnection()
        sSQL = ""
        sSQL += "SELECT SeqNum, "
        sSQL += "       AccountName, "
        sSQL += "       Originator, "
        sSQL += "       CellPhone, "
        sSQL += "       Message, "
        sSQL += "       SMSSentInd "
        sSQL += "  FROM SMS "
        sSQL += " WHERE LTRIM(RTRIM(AccountName)) = ? "
        sSQL += "   AND SMSSentInd = 0 "
        sSQL += " ORDER BY SeqNum "
        comm = New OleDbCommand(sSQL, cn)
        comm.Parameters.AddWithValue("@AccountName", sAccountName.Trim)
        da = New OleDbDataAdapter(comm)
        ds = New DataSet
        da.Fill(ds)
        da.Dispose()
        da = Nothing
        comm.Dispose()
        comm = Nothing
        CloseOleDBConnection(cn)
        cn = Nothing

        Return ds

    End Function

    ''' <summary>
    ''' Sends one message through the gateway named in the "Gateway" app setting. It returns "OK"
    ''' when the reply contains SENT, and otherwise returns the raw reply or the exception message.
    ''' Callers should therefore treat anything other than "OK" as a failure.
    ''' </summary>
    Public Function SendSMS(ByVal sUserName As String, ByVal sOriginator As String, ByVal sMobile As String, ByVal sMessage As String) As String
        Dim request As HttpWebRequest
        Dim response As HttpWebResponse
        Dim sContents As String
        Dim sPassWord As String
        Dim sURL As String
        Dim reader As StreamReader
        Dim ex As Exception
        Dim sReturnValue As String

        sPassWord = "<GATEWAY_PASSWORD>"

        'Send out actual message

        sURL = ""
        sURL += ConfigurationSettings.AppSettings("Gateway")
        ' The user name and message are URL-encoded. The originator and mobile go in as given, so
        ' the mobile should already have the form GetInternationalNumber produces.
        sURL += "?username=" & HttpUtility.UrlEncode(sUserName.Trim) & "@pelrotia"
        sURL += "&password=" & sPassWord.Trim
        sURL += "&message=" & HttpUtility.UrlEncode(sMessage.Trim)
        sURL += "&originator=" & sOriginator.Trim
        sURL += "&mobile=" & sMobile
        Try
            request = WebRequest.Create(sURL)
            response = request.GetResponse()
            ' The reply is decoded with code page 1252 rather than the encoding the server
            ' declares.
            reader = New StreamReader(response.GetResponseStream(), System.Text.Encoding.GetEncoding(1252))
            sContents = reader.ReadToEnd()
            If InStr(sContents, "SENT") > 0 Then
                sReturnValue = "OK"
            Else
                sReturnValue = sContents
            End If
            response.Close()
            reader.Close()
            Return sReturnValue
        Catch ex
            ' The reader is not closed on this path. Only a response that was actually received
            ' gets closed.
            If Not response Is Nothing Then response.Close()
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Queries the "CreditsGateway" URL with the same account naming as SendSMS. Both branches
    ''' return the raw reply unchanged, and a failure returns the exception message instead.
    ''' </summary>
    Public Function GetAccountCreditsNew(ByVal sAccountName As String) As String
        Dim request As HttpWebRequest
        Dim response As HttpWebResponse
        Dim sContents As String
        Dim sPassWord As String
        Dim sURL As String
        Dim reader As StreamReader
        Dim ex As Exception
        Dim sReturnValue As String

        sPassWord = "<GATEWAY_PASSWORD>"

        sURL = ""
        sURL += ConfigurationSettings.AppSettings("CreditsGateway")
        sURL += "?username=" & HttpUtility.UrlEncode(sAccountName.Trim) & "@pelrotia"
        sURL += "&password=" & sPassWord.Trim
        Try
            request = WebRequest.Create(sURL)
            response = request.GetResponse()
            reader = New StreamReader(response.GetResponseStream(), System.Text.Encoding.GetEncoding(1252))
            sContents = reader.ReadToEnd()
            If InStr(sContents, "OK") > 0 Then
                sReturnValue = sContents
            Else
                sReturnValue = sContents
            End If
            response.Close()
            reader.Close()
            Return sReturnValue
        Catch ex
            If Not response Is Nothing Then response.Close()
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Logs in to the session-based API and returns the session ID that the send and balance calls
    ''' below take. For a reply such as "OK: 42", everything after the first colon is returned,
    ''' trimmed, giving "42". A reply without OK is returned whole, and any exception gives "".
    ''' Callers must therefore tell an error reply from a session ID by its content, not just by
    ''' checking for "".
    ''' </summary>
    Public Function AuthenticateVodazoneSMS(ByVal sApiID As String, ByVal sUserName As String) As String
        Dim request As HttpWebRequest
        Dim response As HttpWebResponse
        Dim reader As StreamReader
        Dim ex As Exception
        Dim sURL As String
        Dim sContents As String
        Dim sReturnValue As String
        Dim svReturnValue As String
        Dim sPassword As String

        Try

            sPassword = "<SMS_API_PASSWORD>"

            sURL = ""
            sURL += "http://api.vodazone.co.za/http/auth?"
            sURL += "api_id=" & sApiID.Trim
            sURL += "&user=" & sUserName.Trim
            sURL += "&password=" & sPassword.Trim
            request = WebRequest.Create(sURL)
            response = request.GetResponse()
            reader = New StreamReader(response.GetResponseStream(), System.Text.Encoding.GetEncoding(1252))
            sContents = reader.ReadToEnd()
            If InStr(sContents, "OK") > 0 Then
                sReturnValue = sContents.Substring((sContents.IndexOf(":") + 1)).Trim
            Else
                sReturnValue = sContents
            End If
            response.Close()
            reader.Close()
            svReturnValue = sReturnValue
        Catch ex
            svReturnValue = ""
        End Try

        Return svReturnValue

    End Function

    ''' <summary>
    ''' The message is sent with delivery acknowledgement switched on. The raw reply is returned
    ''' whatever it contains, and "" on any exception, so parsing the message ID is left to the
    ''' caller.
    ''' </summary>
    Public Function SendVodazoneSMS(ByVal sSessionID As String, ByVal sMobile As String, ByVal sOriginator As String, ByVal sMessage As String) As String
        Dim request As HttpWebRequest
        Dim response As HttpWebResponse
        Dim reader As StreamReader
        Dim ex As Exception
        Dim sURL As String
        Dim sContents As String
        Dim sReturnValue As String
        Dim svReturnValue As String

        Try

            'Send out actual message

            sURL = ""
            sURL += "http://api.vodazone.co.za/http/sendmsg?"
            sURL += "session_id=" & sSessionID.Trim
            sURL += "&to=" & sMobile.Trim
            ' Only the text is URL-encoded. The session ID, number and sender go into the URL as
            ' given.
            sURL += "&text=" & HttpUtility.UrlEncode(sMessage.Trim)
            sURL += "&from=" & sOriginator.Trim
            sURL += "&deliv_ack=1"
            request = WebRequest.Create(sURL)
            response = request.GetResponse()
            reader = New StreamReader(response.GetResponseStream(), System.Text.Encoding.GetEncoding(1252))
            sContents = reader.ReadToEnd()
            If InStr(sContents, "ID") > 0 Then
                sReturnValue = sContents
            Else
                sReturnValue = sContents
            End If
            response.Close()
            reader.Close()
            svReturnValue = sReturnValue
        Catch ex
            svReturnValue = ""
        End Try

        Return svReturnValue

    End Function

    ''' <summary>
    ''' Asks for the status of one message by its API message ID. Only the text before the first
    ''' colon is cut off, so "ID: 7 Status: 2" comes back as "7 Status: 2". A reply without ID comes
    ''' back whole, and an exception gives "".
    ''' </summary>
    Public Function QueryVodazoneSMS(ByVal sApiID As String, ByVal sUserName As String, ByVal sMsgID As String) As String
        Dim request As HttpWebRequest
        Dim response As HttpWebResponse
        Dim reader As StreamReader
        Dim ex As Exception
        Dim sURL As String
        Dim sContents As String
        Dim sReturnValue As String
        Dim svReturnValue As String
        Dim sPassword As String

        Try

            sPassword = "<SMS_API_PASSWORD>"

            sURL = ""
            sURL += "http://api.vodazone.co.za/http/querymsg?"
            sURL += "user=" & sUserName.Trim
            sURL += "&password=" & sPassword.Trim
            sURL += "&api_id=" & sApiID.Trim
            sURL += "&apimsgid=" & sMsgID.Trim
            request = WebRequest.Create(sURL)
            response = request.GetResponse()
            reader = New StreamReader(response.GetResponseStream(), System.Text.Encoding.GetEncoding(1252))
            sContents = reader.ReadToEnd()
            If InStr(sContents, "ID") > 0 Then
                sReturnValue = sContents.Substring((sContents.IndexOf(":") + 1)).Trim()
            Else
                sReturnValue = sContents
            End If
            response.Close()
            reader.Close()
            svReturnValue = sReturnValue
        Catch ex
            svReturnValue = ""
        End Try

        Return svReturnValue

    End Function

    ''' <summary>
    ''' Gets the balance for a session. A reply such as "Credit: 12.5" is reduced to "12.5". Other
    ''' replies come back whole, and an exception gives "".
    ''' </summary>
    Public Function GetVodazoneAccountCredits(ByVal sSessionID As String) As String
        Dim request As HttpWebRequest
        Dim response As HttpWebResponse
        Dim reader As StreamReader
        Dim ex As Exception
        Dim sURL As String
        Dim sContents As String
        Dim sReturnValue As String
        Dim svReturnValue As String

        Try

            sURL = ""
            sURL += "http://api.vodazone.co.za/http/getbalance?"
            sURL += "session_id=" & sSessionID.Trim
            request = WebRequest.Create(sURL)
            response = request.GetResponse()
            reader = New StreamReader(response.GetResponseStream(), System.Text.Encoding.GetEncoding(1252))
            sContents = reader.ReadToEnd()
            If InStr(sContents, "Credit") > 0 Then
                sReturnValue = sContents.Substring((sContents.IndexOf(":") + 1)).Trim
            Else
                sReturnValue = sContents
            End If
            response.Close()
            reader.Close()
            svReturnValue = sReturnValue
        Catch ex
            svReturnValue = ""
        End Try

        Return svReturnValue

    End Function

    ''' <summary>
    ''' Returns the replies received for one two-way account between two dates, in SeqNum order,
    ''' with the sent flag shown as YES or NO. The date strings are parsed with the invariant
    ''' culture, so month comes before day in forms like 03/04. BETWEEN includes both ends. A
    ''' to-date with no time means midnight, so replies later on that day fall outside the range.
    ''' </summary>
    Public Function GetSMSReplyListDS(ByVal sTwoWayAccountName As String, ByVal sFromDate As String, ByVal sToDate As String) As DataSet
        Dim cn As New OleDb.OleDbConnection
        Dim comm As OleDbCommand
        Dim da As OleDbDataAdapter
        Dim ds As DataSet
        Dim sSQL As String

        cn = OpenOleDBConnection()
        sSQL = ""
        sSQL += "SELECT SeqNum, "
        sSQL += "       CellPhone, "
        sSQL += "       Message, "
        sSQL += "       DateReceived, "
        sSQL += "       IIF(SMSSentInd = 1, 'YES', 'NO') AS SMSSent "
        sSQL += "  FROM TwoWaySMS "
        sSQL += " WHERE TwoWayAccountName = ? "
        sSQL += "   AND DateReceived BETWEEN ? AND ? "
        sSQL += " ORDER BY SeqNum "
        comm = New OleDbCommand(sSQL, cn)
        comm.Parameters.AddWithValue("@TwoWayAccountName", sTwoWayAccountName)
        ' If a parse or the fill fails, the connection is closed and the same exception is
        ' rethrown, so the caller still sees the original error.
        Try
            comm.Parameters.Add("@FromDate", OleDbType.Date).Value = DateTime.Parse(sFromDate.Trim, System.Globalization.CultureInfo.InvariantCulture)
            comm.Parameters.Add("@ToDate", OleDbType.Date).Value = DateTime.Parse(sToDate.Trim, System.Globalization.CultureInfo.InvariantCulture)
            da = New OleDbDataAdapter(comm)
            ds = New DataSet
            da.Fill(ds)
        Catch
            CloseOleDBConnection(cn)
            Throw
        End Try
        da.Dispose()
        da = Nothing
        comm.Dispose()
        comm = Nothing
        CloseOleDBConnection(cn)
        cn = Nothing

        Return ds

    End Function

    ''' <summary>
    ''' Handles one incoming reply. If the account has an outbound email address, the reply is
    ''' forwarded there, and it is stored with flag 1 only when the mail call succeeds. If there is
    ''' no address or the send fails, it is stored with flag 0. The reply is stored in every case.
    ''' </summary>
    Public Sub ProcessMessage(ByVal sTwoWayAccountName As String, ByVal sCellNum As String, ByVal sMsg As String)
        Dim sOutboundEmail As String

        sOutboundEmail = GetOutboundEmail(sTwoWayAccountName.Trim)
        If sOutboundEmail <> "" Then
            If SendEmail(sOutboundEmail.Trim, sCellNum, sMsg) Then
                InsertResponseIntoDB(sTwoWayAccountName, sCellNum, sMsg, 1)
            Else
                InsertResponseIntoDB(sTwoWayAccountName, sCellNum, sMsg, 0)
            End If
        Else
            InsertResponseIntoDB(sTwoWayAccountName, sCellNum, sMsg, 0)
        End If
    End Sub

    Private Function GetOutboundURL(ByVal sTwoWayAccountName As String) As String
        Dim cn As New OleDb.OleDbConnection
        Dim comm As OleDbCommand
        Dim da As OleDbDataAdapter
        Dim ds As DataSet
        Dim dr As DataRow
        Dim sSQL As String
        Dim sOutboundURL As String

        cn = OpenOleDBConnection()
        sSQL = ""
        sSQL += "SELECT OutboundURL "
        sSQL += "  FROM TwoWayAccount "
        sSQL += " WHERE TRIM(TwoWayAccountName) = ? "
        comm = New OleDbCommand(sSQL, cn)
        comm.Parameters.AddWithValue("@TwoWayAccountName", sTwoWayAccountName.Trim)
        da = New OleDbDataAdapter(comm)
        ds = New DataSet
        da.Fill(ds)
        da.Dispose()
        da = Nothing
        comm.Dispose()
        comm = Nothing
        CloseOleDBConnection(cn)
        cn = Nothing

        sOutboundURL = ""
        For Each dr In ds.Tables(0).Rows
            sOutboundURL = BlankIfNull(dr("OutboundURL"))
        Next

        Return sOutboundURL

    End Function

    ''' <summary>
    ''' Returns "" when the account is unknown or its email field is null, and ProcessMessage treats
    ''' "" as "don't forward". The name is matched after trimming on both sides.
    ''' </summary>
    Private Function GetOutboundEmail(ByVal sTwoWayAccountName As String) As String
        Dim cn As New OleDb.OleDbConnection
        Dim comm As OleDbCommand
        Dim da As OleDbDataAdapter
        Dim ds As DataSet
        Dim dr As DataRow
        Dim sSQL As String
        Dim sOutboundEmail As String

        cn = OpenOleDBConnection()
        sSQL = ""
        sSQL += "SELECT OutboundEmail "
        sSQL += "  FROM TwoWayAccount "
        sSQL += " WHERE TRIM(TwoWayAccountName) = ? "
        comm = New OleDbCommand(sSQL, cn)
        comm.Parameters.AddWithValue("@TwoWayAccountName", sTwoWayAccountName.Trim)
        da = New OleDbDataAdapter(comm)
        ds = New DataSet
        da.Fill(ds)
        da.Dispose()
        da = Nothing
        comm.Dispose()
        comm = Nothing
        CloseOleDBConnection(cn)
        cn = Nothing

        sOutboundEmail = ""
        For Each dr In ds.Tables(0).Rows
            sOutboundEmail = BlankIfNull(dr("OutboundEmail"))
        Next

        Return sOutboundEmail

    End Function

    ''' <summary>
    ''' Writes one reply row. The three text values are trimmed and bound to the ? placeholders in
    ''' the order they are added. The integer flag goes straight into the SQL text because it can
    ''' only be a number.
    ''' </summary>
    Public Sub InsertResponseIntoDB(ByVal sTwoWayAccountName As String, ByVal sCellNumber As String, ByVal sMessage As String, ByVal nSMSSentInd As Integer)

        Dim cn As New OleDbConnection
        Dim cmd As New OleDbCommand
        Dim sQuery As String

        cn = OpenOleDBConnection()
        cmd.Connection = cn
        cmd.CommandType = System.Data.CommandType.Text

        sQuery = ""
        sQuery += "INSERT INTO TwoWaySMS( "
        sQuery += "TwoWayAccountName, "
        sQuery += "CellPhone, "
        sQuery += "Message, "
        sQuery += "SMSSentInd) "
        sQuery += "VALUES( "
        sQuery += "?, "
        sQuery += "?, "
        sQuery += "?, "
        sQuery += nSMSSentInd & ") "
        cmd.CommandText = sQuery
        cmd.Parameters.AddWithValue("@TwoWayAccountName", sTwoWayAccountName.Trim)
        cmd.Parameters.AddWithValue("@CellPhone", sCellNumber.Trim)
        cmd.Parameters.AddWithValue("@Message", sMessage.Trim)
        ' Errors from the open or the insert are not caught here; they reach the caller, and the
        ' connection stays open.
        cmd.ExecuteNonQuery()

        cmd.Dispose()
        cmd = Nothing
        CloseOleDBConnection(cn)
        cn = Nothing

    End Sub

    ''' <summary>
    ''' Sends the reply as mail through a late-bound COM object created by its ProgID. The cell
    ''' number is the subject and the message text is the body. The result is True unless any step
    ''' throws, including creating the object when the component isn't registered.
    ''' </summary>
    Private Function SendEmail(ByVal sOutboundEmail As String, ByVal sCellNum As String, ByVal sMsg As String) As Boolean
        Dim oMessage As Object
        Dim ex As Exception

        SendEmail = True
        Try
            oMessage = CreateObject("CDONTS.NewMail")
            oMessage.From = ConfigurationSettings.AppSettings("Pelrotia1EmailAddress")
            oMessage.To = sOutboundEmail.Trim
            oMessage.BodyFormat = 0
            oMessage.MailFormat = 0
            oMessage.Subject = sCellNum.Trim
            oMessage.Body = sMsg.Trim
            oMessage.importance = 1
            oMessage.Send()
            oMessage = Nothing
        Catch ex
            SendEmail = False
        End Try

    End Function

    ''' <summary>
    ''' Returns the three number columns plus the outbound URL and email for one two-way account,
    ''' matched after trimming. The result is an empty table if the name is unknown.
    ''' </summary>
    Public Function GetTwoWayAccountDetails(ByVal sTwoWayAccountName As String) As DataSet
        Dim cn As New OleDb.OleDbConnection
        Dim comm As OleDbCommand
        Dim da As OleDbDataAdapter
        Dim ds As DataSet
        Dim sSQL As String

        cn = OpenOleDBConnection()
        sSQL = ""
        sSQL += "SELECT VodacomNumber, "
        sSQL += "       MTNNumber, "
        sSQL += "       CellCNumber, "
        sSQL += "       OutboundURL, "
        sSQL += "       OutboundEmail "
        sSQL += "  FROM TwoWayAccount "
        sSQL += " WHERE TRIM(TwoWayAccountName) = ? "
        comm = New OleDbCommand(sSQL, cn)
        comm.Parameters.AddWithValue("@TwoWayAccountName", sTwoWayAccountName.Trim)
        da = New OleDbDataAdapter(comm)
        ds = New DataSet
        da.Fill(ds)
        da.Dispose()
        da = Nothing
        comm.Dispose()
        comm = Nothing
        CloseOleDBConnection(cn)
        cn = Nothing

        Return ds

    End Function

End Class
