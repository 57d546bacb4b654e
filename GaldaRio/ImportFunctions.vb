' Reads an import template's definition, builds a per-user working table from it, loads
' fixed-length text lines into that table, and then adds and fills two bank-account check columns.
' Every method opens its own connection through GaldaRioFunctions with the stored user name and
' password, and every working-table name is the security user name joined directly to the template
' table name. The calls depend on one another in order. bSetupTableStructure fills the
' TableStructure array that bCreateTemporaryTable and ImportFixedLengthTextDataString both read.
' bAppendExtraFields must run after the rows are inserted, and bValidateBankAccounts needs the
' columns it adds. GetFileRecordCount and GetFileTotal read the finished table.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports ObriRix.GaldaRioFunctions
Imports CustExcelReader.ExcelReader
Imports System.Web.Mail


Public Class ImportFunctions

    ''' <summary>
    ''' Holds one impImportTemplateDetail row. FieldName, FieldTypeCode and FieldLength become a
    ''' column definition in bCreateTemporaryTable, and FieldSize is the character width cut from
    ''' each text line in ImportFixedLengthTextDataString.
    ''' </summary>
    Public Structure TableStructure
        Dim FieldNum As Long
        Dim FieldName As String
        Dim FieldSize As Integer
        Dim FieldTypeCode As String
        Dim FieldLength As String
        Dim ExcelColumn As String
        Dim RangeCheckCode As String
        Dim ExclusionRangeCode As String
        Dim CaseType As String
        Dim DefaultValueInd As String
        Dim DefaultValue As String
        Dim MandatoryInd As String
        Dim CurrencyInd As String
        Dim BankAccountValidationInd As String
        Dim BankType As String
        Dim CreditCardValidationInd As String
        Dim IntegerValidationInd As String
        Dim DateValidationInd As String
    End Structure

    ''' <summary>
    ''' These credentials are passed to GaldaRioFunctions before every connection, and
    ''' _sSecurityUserName prefixes every temporary table name.
    ''' </summary>
    Private _sUserName As String
    Private _sPassword As String
    Private _sSecurityUserName As String

    Public Property UserName() As String
        Get
            Return _sUserName
        End Get
        Set(ByVal Value As String)
            _sUserName = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return _sPassword
        End Get
        Set(ByVal Value As String)
            _sPassword = Value
        End Set
    End Property

    ''' <summary>
    ''' The prefix is joined with no separator, so a security user name "ABC" and template table
    ''' "IMPDATA" give the working table "ABCIMPDATA".
    ''' </summary>
    Public Property SecurityUserName() As String
        Get
            Return _sSecurityUserName
        End Get
        Set(ByVal Value As String)
            _sSecurityUserName = Value
        End Set
    End Property

    '************************************
    'Set up the Table Structure in memory
    '************************************
    Public Function bSetupTableStructure(ByRef rnTSFieldCount As Integer, _
                                         ByRef rsTemplateName As String, _
                                         ByRef rsTemplateTableName As String, _
                                         ByRef vTableStructure() As TableStructure) As Boolean

        ' Fills three ByRef outputs from one connection: the template's table name, the detail-row
        ' count, and the TableStructure array. Callers pass the count and array on to
        ' bCreateTemporaryTable and ImportFixedLengthTextDataString.
        Dim cnUBP As New OleDbConnection
        Dim nCount As Integer
        Dim LusFunctions As New ObriRix.GaldaRioFunctions
        Dim sSelect As String
        Dim drUBP As DataRow
        Dim cmUBP As OleDbCommand
        Dim daUBP As OleDbDataAdapter
        Dim dsUBP As DataSet

        Try
            ' The result starts True and turns False only in the Catch, so any failed query or
            ' cast reports failure.
            bSetupTableStructure = True
            rnTSFieldCount = 0

            With LusFunctions
                .UserName = _sUserName
                .Password = _sPassword
                cnUBP = .OpenOleDBConnection()

                '*********************************
                'get temporary table name template
                '*********************************
                sSelect = ""
                sSelect = sSelect & "SELECT TemplateTableName "
                sSelect = sSelect & "  FROM impImportTemplateName "
                sSelect = sSelect & " WHERE ImportTemplateNameCode = " & .ToSQL(rsTemplateName, FieldTypes.FTChar)
                cmUBP = New OleDbCommand(sSelect, cnUBP)
                daUBP = New OleDbDataAdapter(cmUBP)
                dsUBP = New DataSet()
                daUBP.Fill(dsUBP)
                daUBP.Dispose()
                daUBP = Nothing
                cmUBP.Dispose()
                cmUBP = Nothing

                ' If several header rows match, the last one wins. If none match,
                ' rsTemplateTableName keeps whatever value the caller passed in.
                For Each drUBP In dsUBP.Tables(0).Rows
                    rsTemplateTableName = CStr(drUBP(0))
                Next
                rnTSFieldCount = 0
                '***************************
                'get template field count
                '***************************
                sSelect = ""
                sSelect = sSelect & "SELECT COUNT(ImportTemplateDetailNum) "
                sSelect = sSelect & "  FROM impImportTemplateDetail "
                sSelect = sSelect & " WHERE ImportTemplateNameCode = " & .ToSQL(rsTemplateName, FieldTypes.FTChar)
                cmUBP = New OleDbCommand(sSelect, cnUBP)
                daUBP = New OleDbDataAdapter(cmUBP)
                dsUBP = New DataSet()
                daUBP.Fill(dsUBP)
                daUBP.Fill(dsUBP)
                daUBP.Dispose()
                daUBP = Nothing
                cmUBP.Dispose()
                cmUBP = Nothing

                ' COUNT returns a single row, so the loop only copies that value. An unknown
                ' template gives 0.
                For Each drUBP In dsUBP.Tables(0).Rows
                    rnTSFieldCount = CInt(drUBP(0))
                Next

                ' ReDim takes an upper bound, so the array gets count + 1 slots. For example, 3
                ' detail rows give indices 0 to 3, and index 3 keeps default values, which the
                ' loops using nFieldCount - 1 never reach.
                ReDim vTableStructure(rnTSFieldCount)

                '********************************
                'get Template Detail records
                '********************************
                sSelect = ""
                sSelect = sSelect & "SELECT DISTINCT impImportTemplateDetail.ImportTemplateDetailNum, "
                sSelect = sSelect & "       impImportTemplateDetail.FieldName, "
                sSelect = sSelect & "       impImportTemplateDetail.FieldSize, "
                sSelect = sSelect & "       impImportTemplateDetail.FieldTypeCode, "
                sSelect = sSelect & "       impImportTemplateDetail.FieldLength, "
                sSelect = sSelect & "       impImportTemplateDetail.ExcelColumn, "
                sSelect = sSelect & "       impImportTemplateDetail.RangeCheckCode, "
                sSelect = sSelect & "       impImportTemplateDetail.ExclusionRangeCode, "
                sSelect = sSelect & "       impImportTemplateDetail.CaseType, "
                sSelect = sSelect & "       impImportTemplateDetail.DefaultValueInd, "
                sSelect = sSelect & "       impImportTemplateDetail.DefaultValue, "
                sSelect = sSelect & "       impImportTemplateDetail.MandatoryInd, "
                sSelect = sSelect & "       impImportTemplateDetail.CurrencyInd, "
                sSelect = sSelect & "       impImportTemplateDetail.BankAccountValidationInd, "
                sSelect = sSelect & "       impImportTemplateDetail.BankType, "
                sSelect = sSelect & "       impImportTemplateDetail.CreditCardValidationInd, "
                sSelect = sSelect & "       impImportTemplateDetail.IntegerValidationInd, "
                sSelect = sSelect & "       impImportTemplateDetail.DateValidationInd "
                sSelect = sSelect & "  FROM impImportTemplateDetail "
                sSelect = sSelect & " WHERE impImportTemplateDetail.ImportTemplateNameCode = " & .ToSQL(rsTemplateName, FieldTypes.FTChar)
                ' Sorting by detail number fixes the array order. That order later sets the column
                ' order of the created table and the order in which fields are sliced from each
                ' text line, so the three must agree.
                sSelect = sSelect & " ORDER BY impImportTemplateDetail.ImportTemplateDetailNum "
                cmUBP = New OleDbCommand(sSelect, cnUBP)
                daUBP = New OleDbDataAdapter(cmUBP)
                dsUBP = New DataSet()
                daUBP.Fill(dsUBP)
                daUBP.Dispose()
                daUBP = Nothing
                cmUBP.Dispose()
                cmUBP = Nothing

                nCount = 0
                ' nCount is the array index, so the first returned row lands in slot 0 no matter
                ' what its ImportTemplateDetailNum is.
                For Each drUBP In dsUBP.Tables(0).Rows

                    vTableStructure(nCount).FieldNum = .ZeroIfNull(drUBP("ImportTemplateDetailNum"))
                    vTableStructure(nCount).FieldName = .EmptyIfNull(drUBP("FieldName"))
                    vTableStructure(nCount).FieldSize = .ZeroIfNull(drUBP("FieldSize"))
                    vTableStructure(nCount).FieldTypeCode = .EmptyIfNull(drUBP("FieldTypeCode"))
                    vTableStructure(nCount).FieldLength = .EmptyIfNull(drUBP("FieldLength"))
                    vTableStructure(nCount).ExcelColumn = .EmptyIfNull(drUBP("ExcelColumn"))
                    vTableStructure(nCount).RangeCheckCode = .EmptyIfNull(drUBP("RangeCheckCode"))
                    vTableStructure(nCount).ExclusionRangeCode = .EmptyIfNull(drUBP("ExclusionRangeCode"))
                    vTableStructure(nCount).CaseType = .EmptyIfNull(drUBP("CaseType"))
                    vTableStructure(nCount).DefaultValueInd = .EmptyIfNull(drUBP("DefaultValueInd"))
                    vTableStructure(nCount).DefaultValue = .EmptyIfNull(drUBP("DefaultValue"))
                    vTableStructure(nCount).MandatoryInd = .EmptyIfNull(drUBP("MandatoryInd"))
                    vTableStructure(nCount).CurrencyInd = .EmptyIfNull(drUBP("CurrencyInd"))
                    vTableStructure(nCount).BankAccountValidationInd = .EmptyIfNull(drUBP("BankAccountValidationInd"))
                    vTableStructure(nCount).BankType = .EmptyIfNull(drUBP("BankType"))
                    vTableStructure(nCount).CreditCardValidationInd = .EmptyIfNull(drUBP("CreditCardValidationInd"))
                    vTableStructure(nCount).IntegerValidationInd = .EmptyIfNull(drUBP("IntegerValidationInd"))
                    vTableStructure(nCount).DateValidationInd = .EmptyIfNull(drUBP("DateValidationInd"))
                    nCount = nCount + 1

                Next

                .CloseOleDBConnection(cnUBP)
                cnUBP = Nothing
            End With


        Catch Excep As Exception
            ' A failure can leave the array partly filled. Callers should trust the array only
            ' when the result is True.
            bSetupTableStructure = False
            LusFunctions.CloseOleDBConnection(cnUBP)
            MsgBox(Excep.Message, MsgBoxStyle.Critical, "Setup Table Structure Error")

        End Try

    End Function

    '***********************
    'create temporary table
    '***********************
    Public Function bCreateTemporaryTable(ByVal sTemplateTableName As String, _
                                          ByVal nFieldCount As Long, _
                                          ByRef vTableStructure() As TableStructure) As Boolean

        ' Drops and recreates the working table with a leading SeqNum int column followed by one
        ' column per template field. Uses On Error handlers so the drop may fail quietly but the
        ' create may not.
        Dim LusFunctions As New ObriRix.GaldaRioFunctions
        Dim cnUBP As New OleDbConnection
        Dim sFieldType As String
        Dim nCount As Integer
        Dim cmUBP As New OleDbCommand
        Dim sCreate As String
        Dim sInsert As String

        bCreateTemporaryTable = True

        ' With Resume Next, an error in this block, such as the table not existing yet, is skipped
        ' and execution carries on with the following statement, so the close below still runs.
        On Error GoTo RESUME1


        'add securityusername to temp table name
        sTemplateTableName = _sSecurityUserName & sTemplateTableName

        'first drop table
        With LusFunctions
            .UserName = _sUserName
            .Password = _sPassword
            cnUBP = .OpenOleDBConnection()

            ' The drop runs every time, so any rows from an earlier import into this table are
            ' discarded.
            sCreate = "DROP TABLE " & sTemplateTableName
            cmUBP.Connection = cnUBP
            cmUBP.CommandText = sCreate
            cmUBP.CommandType = CommandType.Text
            cmUBP.ExecuteNonQuery()
            .CloseOleDBConnection(cnUBP)
        End With

        ' From here on, any error jumps to RESUME2, which reports the failure and returns False
        ' instead of resuming.
        On Error GoTo RESUME2

        With LusFunctions
            .UserName = _sUserName
            .Password = _sPassword
            cnUBP = .OpenOleDBConnection()

            ' SeqNum comes first, which is why ImportFixedLengthTextDataString supplies the line
            ' counter as its first value.
            sCreate = "CREATE TABLE " & sTemplateTableName & "(SeqNum int, "
            sInsert = "INSERT INTO " & sTemplateTableName & "(SeqNum, "
            For nCount = 0 To CInt(nFieldCount - 1)
                'string together the field name and the FieldLength from impImportTemplateDetail
                If (vTableStructure(nCount).FieldLength <> Nothing) Then
                    sFieldType = vTableStructure(nCount).FieldTypeCode & "(" & vTableStructure(nCount).FieldLength & ")"
                Else
                    sFieldType = vTableStructure(nCount).FieldTypeCode & " " & vTableStructure(nCount).FieldLength
                End If
                'if last record then create without the comma else create it with the comma
                If nCount = CInt(nFieldCount - 1) Then
                    sCreate = sCreate & vTableStructure(nCount).FieldName & "  " & sFieldType & ")"
                    sInsert = sInsert & vTableStructure(nCount).FieldName & ") VALUES("
                Else
                    sCreate = sCreate & vTableStructure(nCount).FieldName & "  " & sFieldType & ", "
                    sInsert = sInsert & vTableStructure(nCount).FieldName & ", "
                End If

            Next

            cmUBP.Connection = cnUBP
            cmUBP.CommandText = sCreate
            cmUBP.CommandType = CommandType.Text
            cmUBP.ExecuteNonQuery()

            cmUBP.Dispose()
            cmUBP = Nothing
            .CloseOleDBConnection(cnUBP)
            cnUBP = Nothing

        End With
        LusFunctions = Nothing
        Exit Function

RESUME1:
        Resume Next

RESUME2:
        ' Reached only by errors after the drop. The connection is closed here because the normal
        ' close above was skipped.
        bCreateTemporaryTable = False
        MsgBox(Err.Description, MsgBoxStyle.Critical, "Create Table Error")
        cmUBP.Dispose()
        cmUBP = Nothing
        LusFunctions.CloseOleDBConnection(cnUBP)
        LusFunctions = Nothing

    End Function


    '***********************************************
    'append all the extra field needed in processing
    '***********************************************
    Public Function bAppendExtraFields(ByVal sTemplateTableName As String) As Boolean
        ' Adds ACCOUNTTYPECODE and VALIDBANKACCOUNT as CHAR(1) columns, which
        ' bValidateBankAccounts later writes. These columns are not in the template, so the table
        ' no longer matches the unnamed-column INSERT in ImportFixedLengthTextDataString. For that
        ' reason, this must run after all rows are imported.
        Dim LusFunctions As New ObriRix.GaldaRioFunctions
        Dim cnUBP As New OleDbConnection
        Dim cmUBP As New OleDbCommand
        Dim sSQL As String

        Try
            bAppendExtraFields = True
            'add securityusername to temp table name
            sTemplateTableName = _sSecurityUserName & sTemplateTableName

            With LusFunctions
                .UserName = _sUserName
                .Password = _sPassword
                cnUBP = .OpenOleDBConnection()

                '***********************************
                'append account type code field
                '***********************************
                sSQL = ""
                ' The two columns are added by separate statements on one connection. If the
                ' second fails, the first stays added and the method returns False.
                sSQL = sSQL & "ALTER TABLE " & sTemplateTableName
                sSQL = sSQL & "  ADD ACCOUNTTYPECODE CHAR(1) "
                cmUBP.Connection = cnUBP
                cmUBP.CommandText = sSQL
                cmUBP.CommandType = CommandType.Text
                cmUBP.ExecuteNonQuery()

                '***********************************
                'append valid bank account indicator
                '***********************************
                sSQL = ""
                sSQL = sSQL & "ALTER TABLE " & sTemplateTableName
                sSQL = sSQL & "  ADD VALIDBANKACCOUNT CHAR(1) "
                cmUBP.Connection = cnUBP
                cmUBP.CommandText = sSQL
                cmUBP.CommandType = CommandType.Text
                cmUBP.ExecuteNonQuery()

            End With

            cmUBP.Dispose()
            cmUBP = Nothing
            LusFunctions.CloseOleDBConnection(cnUBP)
            cnUBP = Nothing

        Catch Excep As Exception
            ' A second call on the same table fails because the database rejects adding a column
            ' that already exists. The result is False and an error box.
            bAppendExtraFields = False
            MsgBox(Excep.Message, MsgBoxStyle.Critical, "Append extra Fields Error")
            cmUBP.Dispose()
            cmUBP = Nothing
            LusFunctions.CloseOleDBConnection(cnUBP)
            cnUBP = Nothing
        End Try
    End Function

    '*********************************************
    'update account type code field if one is found
    '*********************************************
    Public Function bValidateBankAccounts(ByVal sTemplateTableName As String) As Boolean
        ' Goes through every row of the working table in SeqNum order and writes an account type
        ' and a Y/N validity flag for each. The template must therefore define BranchNumber and
        ' AccountNumber fields.
        Dim LusFunctions As New ObriRix.GaldaRioFunctions
        Dim cnUBP As New OleDbConnection
        Dim nCount As Integer
        Dim sAccountNumber, sBranchNumber As String
        Dim sSelect As String
        Dim daUBP As OleDbDataAdapter
        Dim drUBP As DataRow
        Dim dsUBP As DataSet
        Dim cmUBP As OleDbCommand

        Try
            bValidateBankAccounts = True
            ' The name is prefixed once here and passed on as is, because UpdateTempTable adds no
            ' prefix of its own.
            sTemplateTableName = _sSecurityUserName & sTemplateTableName
            With LusFunctions
                .UserName = _sUserName
                .Password = _sPassword
                cnUBP = .OpenOleDBConnection()
            End With

            ' If OpenOleDBConnection returns Nothing, no rows are read or updated and the result
            ' stays True.
            If cnUBP IsNot Nothing Then
                '**************************************************
                'first set account types assuming a savings account
                '**************************************************
                sSelect = ""
                sSelect = sSelect & "SELECT SeqNum, "
                sSelect = sSelect & "       BranchNumber, "
                sSelect = sSelect & "       AccountNumber "
                sSelect = sSelect & "  FROM " & sTemplateTableName
                sSelect = sSelect & " ORDER BY SeqNum "
                cmUBP = New OleDbCommand(sSelect, cnUBP)
                daUBP = New OleDbDataAdapter(cmUBP)
                dsUBP = New DataSet()
                daUBP.Fill(dsUBP)
                ' The rows are already copied into the DataSet, so the updates below, each made on
                ' its own connection by UpdateTempTable, do not affect this loop.
                For Each drUBP In dsUBP.Tables(0).Rows
                    '*****************************************
                    'validate the bank account number passed
                    '*****************************************
                    sBranchNumber = CStr(drUBP("BranchNumber"))
                    sAccountNumber = CStr(drUBP("AccountNumber"))
                    ' Type "1" is tried first, and type "2" only if "1" fails. An account valid
                    ' under both is therefore recorded as type 1, with ACCOUNTTYPECODE "1" and
                    ' VALIDBANKACCOUNT "Y".
                    If bValidateBankAccountNumber(sAccountNumber, "1", sBranchNumber) = False Then
                        If bValidateBankAccountNumber(sAccountNumber, "2", sBranchNumber) = False Then
                            ' When neither type validates, only the flag is set to "N", and
                            ' ACCOUNTTYPECODE is left as it was.
                            UpdateTempTable(sTemplateTableName, CLng(drUBP("SeqNum")), "VALIDBANKACCOUNT", "N")
                        Else
                            'set account type to a current account
                            UpdateTempTable(sTemplateTableName, CLng(drUBP("SeqNum")), "ACCOUNTTYPECODE", "2")
                            UpdateTempTable(sTemplateTableName, CLng(drUBP("SeqNum")), "VALIDBANKACCOUNT", "Y")
                        End If
                    Else
                        UpdateTempTable(sTemplateTableName, CLng(drUBP("SeqNum")), "ACCOUNTTYPECODE", "1")
                        UpdateTempTable(sTemplateTableName, CLng(drUBP("SeqNum")), "VALIDBANKACCOUNT", "Y")
                    End If

                Next
                daUBP.Dispose()
                daUBP = Nothing
                cmUBP.Dispose()
                cmUBP = Nothing

                LusFunctions.CloseOleDBConnection(cnUBP)
                cnUBP = Nothing
            End If


        Catch Excep As Exception
            bValidateBankAccounts = False
            LusFunctions.CloseOleDBConnection(cnUBP)
            MsgBox(Excep.Message, MsgBoxStyle.Critical, "Validate Bank Account Error")
        End Try

    End Function

    '*****************************************************
    'validate a bank account number via IOM/ODBC function
    '*****************************************************
    Public Function bValidateBankAccountNumber(ByVal sAccountNumber As String, _
                                               ByVal sAccountTypeCode As String, _
                                               ByVal sBranchCode As String) As Boolean
        ' Runs one account check through a late-bound COM object. Each call creates the object,
        ' opens and closes its own connection, and returns the object's Boolean answer. A row in
        ' bValidateBankAccounts can therefore cost two full connect and check cycles.
        Dim s_Connect As String
        Dim sDataNameSource As String
        Dim acbObject As Object


        Try
            bValidateBankAccountNumber = True

            sDataNameSource = "IOM"


            'Create Functions object
            acbObject = CreateObject("ACB.ACBModule")

            'Ensure Functions object exists before trying to use it
            If Not (acbObject Is Nothing) Then
                ' acbObject is declared As Object, so these members are resolved at run time. A
                ' missing member fails only when this line runs, not when the code is compiled.
                With acbObject
                    .ACB_IsOracle = True
                    .ACB_ODBCSetup = "ODBC;DSN=" & sDataNameSource & ";UID=IOM;PWD=<password>;DATABASE=IOM"
                    .OpenConnection()

                    ' Val turns the type-code text into a number, so "1" is passed as 1.
                    ' Surrounding spaces are trimmed from the account and branch before the call.
                    If .bValidateBankAccountNumber(sAccountNumber.Trim(), Val(sAccountTypeCode), sBranchCode.Trim()) Then
                        bValidateBankAccountNumber = True
                    Else
                        bValidateBankAccountNumber = False
                    End If

                    .CloseConnection()
                End With
            End If

            acbObject = Nothing


        Catch Excep As Exception
            ' Any exception, including failure to create the COM object or to open its connection,
            ' reaches the caller, so it is not taken for an invalid account.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Inserts one fixed-width text line as one row. The line counter becomes SeqNum, and each
    ''' template field takes FieldSize characters from the front of the line. It returns nothing;
    ''' any failure shows an error box and no row is inserted.
    ''' </summary>
    Public Sub ImportFixedLengthTextDataString(ByVal vsTemplateTableName As String, _
                                               ByVal vsTextDataString As String, _
                                               ByVal vlLineCounter As Long, _
                                               ByVal vsFieldCount As Long, _
                                               ByRef mTableStructure() As TableStructure)

        Dim LusFunctions As New ObriRix.GaldaRioFunctions
        Dim cnUBP As New OleDbConnection
        Dim nCount, nFieldLength As Integer
        Dim sInsert, sToken As String
        Dim cmUBP As New OleDbCommand
        Dim bSuccess As Boolean

        Try
            bSuccess = True

            With LusFunctions
                .UserName = _sUserName
                .Password = _sPassword
                cnUBP = .OpenOleDBConnection()
            End With


            If cnUBP IsNot Nothing Then
                '*********************************
                'insert data into temporary table
                '*********************************
                sInsert = "INSERT INTO " & _sSecurityUserName & vsTemplateTableName & " VALUES( "
                ' The line counter is written into the SQL text. The field values are sent as
                ' positional OleDb parameters, so they must be added in the same order as the "?"
                ' marks, which this loop does.
                sInsert = sInsert & CStr(vlLineCounter) & ", "

                For nCount = 0 To CInt(vsFieldCount - 1)

                    nFieldLength = mTableStructure(nCount).FieldSize
                    ' Each field is cut from the start of the remaining text and trimmed. For
                    ' example, with sizes 3 and 5 and the line "AB 12345", the fields become "AB"
                    ' and "12345". A line shorter than the total width makes Substring throw,
                    ' which ends in the Catch.
                    sToken = vsTextDataString.Substring(0, nFieldLength).Trim()

                    If nCount = CInt(vsFieldCount - 1) Then
                        ' Both branches bind the trimmed text in the same way, so converting it to
                        ' numeric or date columns is left to the provider and the database.
                        If mTableStructure(nCount).FieldTypeCode.ToUpper() = "CHAR" Or _
                            mTableStructure(nCount).FieldTypeCode.ToUpper() = "VARCHAR" Or _
                            mTableStructure(nCount).FieldTypeCode.ToUpper() = "VARCHAR2" Then
                            sInsert = sInsert & "?) "
                            cmUBP.Parameters.AddWithValue("?", sToken)
                        Else
                            sInsert = sInsert & "?) "
                            cmUBP.Parameters.AddWithValue("?", sToken)
                        End If

                    Else
                        If mTableStructure(nCount).FieldTypeCode.ToUpper() = "CHAR" Or _
                                        mTableStructure(nCount).FieldTypeCode.ToUpper() = "VARCHAR" Or _
                                        mTableStructure(nCount).FieldTypeCode.ToUpper() = "VARCHAR2" Then
                            sInsert = sInsert & "?, "
                            cmUBP.Parameters.AddWithValue("?", sToken)
                        Else
                            sInsert = sInsert & "?, "
                            cmUBP.Parameters.AddWithValue("?", sToken)
                        End If
                        ' The used characters are removed only between fields. After the last
                        ' field, any characters beyond its size are ignored.
                        vsTextDataString = vsTextDataString.Substring(nFieldLength)
                    End If

                Next
            End If

            If bSuccess Then
                With cmUBP
                    .Connection = cnUBP
                    .CommandText = sInsert
                    .CommandType = CommandType.Text
                    .ExecuteNonQuery()
                End With

                cmUBP.Dispose()
                cmUBP = Nothing
                LusFunctions.CloseOleDBConnection(cnUBP)
                LusFunctions = Nothing
            End If

        Catch Excep As Exception
            ' The exception is handled here and not passed on, so the caller cannot tell whether
            ' this line was inserted.
            MsgBox(Excep.Message, MsgBoxStyle.Critical, "Import Fixed Length Data String Error")
            cmUBP.Dispose()
            cmUBP = Nothing
            LusFunctions.CloseOleDBConnection(cnUBP)
            LusFunctions = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Sets one column of one row, identified by SeqNum, using its own connection. The table name
    ''' is used exactly as given, so callers must pass the already prefixed name.
    ''' </summary>
    Public Sub UpdateTempTable(ByVal sTemplateTableName As String, _
                               ByVal nLineNumber As Long, _
                               ByVal sFieldName As String, _
                               ByVal sFieldValue As String)

        Dim LusFunctions As New ObriRix.GaldaRioFunctions
        Dim cnUBP As New OleDbConnection
        Dim sUpdate As String
        Dim cmUBP As New OleDbCommand

        Try


            With LusFunctions
                .UserName = _sUserName
                .Password = _sPassword
                cnUBP = .OpenOleDBConnection()
            End With

            If cnUBP IsNot Nothing Then
                '*************************
                'update data in temp table
                '*************************
                sUpdate = ""
                sUpdate = sUpdate & "UPDATE " & sTemplateTableName
                ' The column name and SeqNum are written into the SQL text, and only the value is
                ' sent as a parameter.
                sUpdate = sUpdate & "   SET " & sFieldName & " = ? "
                sUpdate = sUpdate & " WHERE SeqNum = " & CStr(nLineNumber)
                With cmUBP
                    .Connection = cnUBP
                    .CommandText = sUpdate
                    .CommandType = CommandType.Text
                    .Parameters.AddWithValue("?", sFieldValue)
                    .ExecuteNonQuery()
                End With

                cmUBP.Dispose()
                cmUBP = Nothing
                LusFunctions.CloseOleDBConnection(cnUBP)
                LusFunctions = Nothing
            End If

        Catch Excep As Exception
            MsgBox(Excep.Message, MsgBoxStyle.Critical, "Update Temp Table Error")
            cmUBP.Dispose()
            cmUBP = Nothing
            LusFunctions.CloseOleDBConnection(cnUBP)
            LusFunctions = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Returns the row count of the prefixed working table, or 0 if no connection is returned.
    ''' Errors from the query are not caught here.
    ''' </summary>
    Public Function GetFileRecordCount(ByVal sTemplateTableName As String) As Long
        Dim cnUBP As New OleDbConnection
        Dim LusFunctions As New ObriRix.GaldaRioFunctions
        Dim sSelect As String
        Dim drUBP As DataRow
        Dim cmUBP As OleDbCommand
        Dim daUBP As OleDbDataAdapter
        Dim dsUBP As DataSet

        With LusFunctions
            .UserName = _sUserName
            .Password = _sPassword
            .SecurityUserName = _sSecurityUserName
            cnUBP = .OpenOleDBConnection()
        End With

        If cnUBP IsNot Nothing Then
            sSelect = ""
            sSelect = sSelect & "SELECT COUNT(*) "
            sSelect = sSelect & "  FROM " & _sSecurityUserName & sTemplateTableName
            cmUBP = New OleDbCommand(sSelect, cnUBP)
            daUBP = New OleDbDataAdapter(cmUBP)
            dsUBP = New DataSet()
            daUBP.Fill(dsUBP)
            daUBP.Dispose()
            daUBP = Nothing
            cmUBP.Dispose()
            cmUBP = Nothing
            LusFunctions.CloseOleDBConnection(cnUBP)
            cnUBP = Nothing

            GetFileRecordCount = 0
            ' COUNT(*) returns one row, so the loop only copies its value into the result.
            For Each drUBP In dsUBP.Tables(0).Rows
                GetFileRecordCount = CLng(drUBP(0))
            Next
            Exit Function
        End If

        GetFileRecordCount = 0


    End Function

    ''' <summary>
    ''' Returns the sum of the Amount column of the prefixed working table, or 0 if no connection is
    ''' returned. The table must therefore contain a field named Amount.
    ''' </summary>
    Public Function GetFileTotal(ByVal sTemplateTableName As String) As Double
        Dim cnUBP As New OleDbConnection
        Dim LusFunctions As New ObriRix.GaldaRioFunctions
        Dim nCount As Integer
        Dim sSelect As String
        Dim drUBP As DataRow
        Dim cmUBP As OleDbCommand
        Dim daUBP As OleDbDataAdapter
        Dim dsUBP As DataSet


        With LusFunctions
            .UserName = _sUserName
            .Password = _sPassword
            .SecurityUserName = _sSecurityUserName
            cnUBP = .OpenOleDBConnection()
        End With

        If cnUBP IsNot Nothing Then
            sSelect = ""
            ' Amount is treated as a whole number of cents. For example, "012345" becomes 123.45.
            ' Text that cannot be cast closes the connection and raises an error to the caller.
            sSelect = sSelect & "SELECT SUM(CAST(Amount As Money) / 100) "
            sSelect = sSelect & "  FROM " & _sSecurityUserName & sTemplateTableName
            cmUBP = New OleDbCommand(sSelect, cnUBP)
            daUBP = New OleDbDataAdapter(cmUBP)
            dsUBP = New DataSet()
            Try
                daUBP.Fill(dsUBP)
            Catch
                LusFunctions.CloseOleDBConnection(cnUBP)
                Throw
            End Try
            daUBP.Dispose()
            daUBP = Nothing
            cmUBP.Dispose()
            cmUBP = Nothing
            LusFunctions.CloseOleDBConnection(cnUBP)
            cnUBP = Nothing

            GetFileTotal = 0
            For Each drUBP In dsUBP.Tables(0).Rows
                ' SUM over an empty table returns NULL. The IsDBNull check keeps the result at 0
                ' in that case instead of failing in CDbl.
                If Not IsDBNull(drUBP(0)) Then
                    GetFileTotal = CDbl(drUBP(0))
                End If
            Next
            Exit Function
        End If

        GetFileTotal = 0


    End Function


End Class
