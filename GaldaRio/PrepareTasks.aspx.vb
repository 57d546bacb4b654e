Option Explicit On

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Web
Imports ExcelReader

''' <summary>
''' Starts long-running jobs for a logged-in user on background threads and sends the browser
''' straight to a wait page. Page_Load reads the Task query value and copies the inputs that job
''' needs from session or query string into page fields. It then clears the user's earlier progress
''' entries, makes a fresh Guid, starts a thread on one of four worker methods and redirects to
''' PleaseWait.aspx with that Guid and the task. Each worker reports steps and errors through
''' ProgressBar, keyed by the session's SecurityUserName, and on success records the Guid with "1"
''' in ThreadResults. Workers read only the fields set before their thread starts, so those
''' assignments must stay ahead of Start.
''' </summary>
Public Class PrepareTasks
    Inherits System.Web.UI.Page

    Dim sTask As String
    ''' <summary>
    ''' Label of the step in progress; each Catch logs the exception message under whatever text
    ''' this held when the exception was thrown.
    ''' </summary>
    Dim sSubTask As String

    ''' <summary>
    ''' Filled from the current request when the page is built; the UploadFile case replaces it with
    ''' the collection kept in session.
    ''' </summary>
    Dim _files As HttpFileCollection = HttpContext.Current.Request.Files
    ''' <summary>
    ''' The saved file name is appended to this with no separator added, so the path needs to end in
    ''' one.
    ''' </summary>
    Dim sFileSavePath As String
    Dim sAccountName As String
    Dim sOriginator As String

    Dim sSheetRange As String
    Dim sSheetName As String
    ''' <summary>
    ''' Set on each pass of the upload loop and read later by InitExcel, so the workbook opened is
    ''' the last file saved.
    ''' </summary>
    Dim sNewFileName As String

    Dim sFromDate As String
    Dim sToDate As String

    ''' <summary>
    ''' Created by InitExcel on first use and released and set to Nothing once the sheet has been
    ''' read.
    ''' </summary>
    Dim _exr As ExcelReader = Nothing
    Dim _dt As DataTable

    ''' <summary>
    ''' Each Guid goes to PleaseWait.aspx in the query string and is the key under which the worker
    ''' records its result in ThreadResults.
    ''' </summary>
    Protected IsFileUploaded As Guid
    Protected IsBulkSMSSent As Guid
    Protected IsSMSListReady As Guid
    Protected IsSMSReplyListReady As Guid

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Session("UserName") = "" Or Session("UserName") Is Nothing Then
            ' Without a user name in session no task is started.
            Response.Redirect("ReloadLoginForms.aspx?Message=NotLoggedIn")
        Else
            ' A request without Task throws here, and a Task value matching no Case leaves the
            ' page to render with nothing started.
            sTask = Request.QueryString("Task").ToString()
            Select Case sTask
                Case "UploadFile"
                    ' Upload inputs come from session, stored there before this page is reached,
                    ' not from the query string.
                    sAccountName = CType(Session("AccountName"), String)
                    sOriginator = CType(Session("Originator"), String)

                    sSheetRange = CType(Session("SheetRange"), String)
                    sSheetName = CType(Session("SheetName"), String)

                    _files = CType(Session("FileCollection"), HttpFileCollection)
                    sFileSavePath = CType(Session("FileSavePath"), String)

                    'Clears existing tasks due to a previous operation that took place for 
                    'the current user in case the process failed
                    ProgressBar.ClearTasks(CType(Session("SecurityUserName"), String))

                    'Generates a unique identifier for the thread execution
                    IsFileUploaded = Guid.NewGuid()

                    ' The thread is started before the redirect; Response.Redirect ends this
                    ' request, while the worker thread keeps running on the fields copied above.
                    Dim ts As New ThreadStart(AddressOf UploadFile)
                    Dim t As New Thread(ts)
                    t.Start()
                    ' Only the account name is URL-encoded; the Guid and task values go into the
                    ' URL as they are.
                    Response.Redirect("PleaseWait.aspx?IsFileUploaded=" & IsFileUploaded.ToString() & "&Task=" & sTask & "&AccountName=" & Server.UrlEncode(sAccountName))

                Case "SendBulkSMS"
                    ' Only the account name is needed here, and it is taken from the query string
                    ' rather than session.
                    sAccountName = Request.QueryString("AccountName").ToString()

                    'Clears existing tasks due to a previous operation that took place for 
                    'the current user in case the process failed
                    ProgressBar.ClearTasks(CType(Session("SecurityUserName"), String))

                    'Generates a unique identifier for the thread execution
                    IsBulkSMSSent = Guid.NewGuid()

                    Dim ts As New ThreadStart(AddressOf SendBulkSMS)
                    Dim t As New Thread(ts)
                    t.Start()
                    Response.Redirect("PleaseWait.aspx?IsBulkSMSSent=" & IsBulkSMSSent.ToString() & "&Task=" & sTask & "&AccountName=" & Server.UrlEncode(sAccountName))

                Case "GetSMSList"
                    sAccountName = Request.QueryString("AccountName").ToString()
                    ' Dates stay as text; the worker trims them and passes them on without
                    ' parsing.
                    sFromDate = Request.QueryString("FromDate").ToString()
                    sToDate = Request.QueryString("ToDate").ToString()

                    'Clears existing tasks due to a previous operation that took place for 
                    'the current user in case the process failed
                    ProgressBar.ClearTasks(CType(Session("SecurityUserName"), String))

                    'Generates a unique identifier for the thread execution
                    IsSMSListReady = Guid.NewGuid()

                    Dim tsSMS As New ThreadStart(AddressOf GetSMSListDS)
                    Dim tSMS As New Thread(tsSMS)
                    ' Apartment state is set before Start, since it cannot be changed once the
                    ' thread is running.
                    tSMS.ApartmentState = System.Threading.ApartmentState.STA
                    tSMS.Start()
                    Response.Redirect("PleaseWait.aspx?IsSMSListReady=" & IsSMSListReady.ToString() & "&Task=" & sTask & "&AccountName=" & Server.UrlEncode(sAccountName))

                Case "GetSMSReplyList"
                    sAccountName = Request.QueryString("AccountName").ToString()
                    sFromDate = Request.QueryString("FromDate").ToString()
                    sToDate = Request.QueryString("ToDate").ToString()

                    'Clears existing tasks due to a previous operation that took place for 
                    'the current user in case the process failed
                    ProgressBar.ClearTasks(CType(Session("SecurityUserName"), String))

                    'Generates a unique identifier for the thread execution
                    IsSMSReplyListReady = Guid.NewGuid()

                    Dim tsSMS As New ThreadStart(AddressOf GetSMSReplyListDS)
                    Dim tSMS As New Thread(tsSMS)
                    tSMS.ApartmentState = System.Threading.ApartmentState.STA
                    tSMS.Start()
                    Response.Redirect("PleaseWait.aspx?IsSMSReplyListReady=" & IsSMSReplyListReady.ToString() & "&Task=" & sTask & "&AccountName=" & Server.UrlEncode(sAccountName))

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Saves each posted file, reads one sheet of the last saved workbook, replaces the account's
    ''' SMS rows with the sheet's rows, and marks IsFileUploaded done in ThreadResults.
    ''' </summary>
    Private Sub UploadFile()
        Dim oGaldaRioFunctions As New ObriRix.GaldaRioFunctions
        Dim oDSContactsFileData As New DataSet()
        Dim oDBConnection As New OleDb.OleDbConnection()
        Dim oDBCommand As New OleDb.OleDbCommand()
        Try
            Dim sFileData As String
            Dim sFileName As String
            Dim sFileExtension As String
            Dim oHttpPostedFile As HttpPostedFile

            sSubTask = "Uploading File..."
            ProgressBar.AddTask(CType(Session("SecurityUserName"), String), sSubTask, "")

            'Read the files
            For iCount As Integer = 0 To _files.Count - 1

                oHttpPostedFile = _files(iCount)

                'Get The Filename
                sNewFileName = sAccountName & " - " & oGaldaRioFunctions.GetSystemDateTime()
                sFileName = System.IO.Path.GetFileName(oHttpPostedFile.FileName)
                sNewFileName = sNewFileName & " - " & sFileName

                sFileExtension = System.IO.Path.GetExtension(sFileName)

                ' Files with no extension, including empty upload slots whose FileName is blank,
                ' are skipped and not saved.
                If Not sFileExtension = "" Then
                    oHttpPostedFile.SaveAs(sFileSavePath & sNewFileName)
                End If

            Next

            sSubTask = "File Uploaded Successfully"
            ProgressBar.AddTask(CType(Session("SecurityUserName"), String), sSubTask, "")

            With oGaldaRioFunctions
                sSubTask = "Reading content from the file..."
                ProgressBar.AddTask(CType(Session("SecurityUserName"), String), sSubTask, "")

                'Read From Excel File
                InitExcel(_exr)

                _dt = _exr.GetTable()

                ' A copy is added so the dataset holds a table of its own, apart from the _dt
                ' field.
                oDSContactsFileData.Tables.Add(_dt.Copy())

                _exr.Close()
                _exr.Dispose()
                _exr = Nothing

            End With

            With oGaldaRioFunctions
                sSubTask = "File Read In Successfully"
                ProgressBar.AddTask(CType(Session("SecurityUserName"), String), sSubTask, "")

                sSubTask = "Inserting content into Database..."
                ProgressBar.AddTask(CType(Session("SecurityUserName"), String), sSubTask, "")

                Dim iCount As Long
                Dim iTotalInsertNum As Long
                Dim sSQL As String

                ' When no connection is returned the delete and inserts are skipped and the method
                ' goes on to report the remaining steps and record its result.
                oDBConnection = .OpenOleDBConnection()

                If Not (oDBConnection Is Nothing) Then
                    oDBCommand.Connection = oDBConnection
                    oDBCommand.CommandType = CommandType.Text


                    ' Every existing row whose trimmed AccountName matches is removed first, so
                    ' the table then holds just the rows of this upload. OleDb binds the ? markers
                    ' by position, so parameters must be added in marker order; their names are
                    ' not used for matching.
                    sSQL = ""
                    sSQL = sSQL & "DELETE * "
                    sSQL = sSQL & "  FROM SMS "
                    sSQL = sSQL & " WHERE LTRIM(RTRIM(AccountName)) = ? "
                    oDBCommand.CommandText = sSQL
                    oDBCommand.Parameters.Clear()
                    oDBCommand.Parameters.Add("@AccountName", sAccountName.Trim())
                    oDBCommand.ExecuteNonQuery()

                    ' Column 0 of each row is taken as the cell phone and column 1 as the message;
                    ' a row with fewer than two columns throws, leaving the rows inserted before
                    ' it in place.
                    iTotalInsertNum = oDSContactsFileData.Tables(0).Rows.Count()

                    'Nove-se no dataset para actualizar as bases de dados
                    For iCount = 0 To iTotalInsertNum - 1
                        sSQL = ""
                        sSQL = sSQL & "INSERT INTO SMS(AccountName, "
                        sSQL = sSQL & "                Originator, "
                        sSQL = sSQL & "                CellPhone, "
                        sSQL = sSQL & "                Message) "
                        sSQL = sSQL & "VALUES(?, "
                        sSQL = sSQL & "       ?, "
                        sSQL = sSQL & "       ?, "
                        sSQL = sSQL & "       ?) "
                        oDBCommand.CommandText = sSQL
                        oDBCommand.Parameters.Clear()
                        oDBCommand.Parameters.Add("@AccountName", sAccountName.Trim())
                        oDBCommand.Parameters.Add("@Originator", sOriginator.Trim())
                        oDBCommand.Parameters.Add("@CellPhone", oDSContactsFileData.Tables(0).Rows(CType(iCount, Integer))(0).ToString())
                        oDBCommand.Parameters.Add("@Message", oDSContactsFileData.Tables(0).Rows(CType(iCount, Integer))(1).ToString())
                        oDBCommand.ExecuteNonQuery()
                    Next

                    oDBCommand.Dispose()
                    oDBCommand = Nothing

                    oDSContactsFileData = Nothing

                    .CloseOleDBConnection(oDBConnection)
                    oDBConnection = Nothing

                End If

            End With

            ' This final step and the ThreadResults entry are reached only when no exception was
            ' thrown above.
            sSubTask = "Content inserted into Database successfully"
            ProgressBar.AddTask(CType(Session("SecurityUserName"), String), sSubTask, "")

            'Relates the thread ID with the process executed
            ThreadResults.Add(IsFileUploaded, "1")

        Catch Ex As Exception
            ' After a failure the reader and connection are released if still held, the error is
            ' logged under the current step, and no ThreadResults entry is made.
            If Not (_exr Is Nothing) Then _exr.Dispose()
            If Not (oDBConnection Is Nothing) Then oGaldaRioFunctions.CloseOleDBConnection(oDBConnection)
            ProgressBar.AddTask(CType(Session("SecurityUserName"), String), sSubTask, Ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one SMS per row that GetSMSListDS returns for the account and flags each sent row by
    ''' SeqNum, all over one connection opened before the loop.
    ''' </summary>
    Private Sub SendBulkSMS()
        Dim oDBConnection As New OleDb.OleDbConnection()
        Dim oDBCommand As New OleDb.OleDbCommand()
        Dim sSQL As String
        Dim oDS As New DataSet()
        Dim oDRSMSInfo As DataRow
        Dim sReturnCode As String
        Dim sSMSOriginator As String
        Dim sSMSMessage As String
        Dim sSMSReceipientMSISDN As String
        Dim sSMSSenderAlphaNameOrNum As String
        Dim oGaldaRioFunctions As New ObriRix.GaldaRioFunctions()

        Try
            sSubTask = "Sending SMSes..."
            ProgressBar.AddTask(CType(Session("SecurityUserName"), String), sSubTask, "")

            ' Starts as ERROR so a value is defined before any send returns a code.
            sReturnCode = "ERROR"

            oDS = oGaldaRioFunctions.GetSMSListDS(sAccountName)
            oDBConnection = oGaldaRioFunctions.OpenOleDBConnection()

            For Each oDRSMSInfo In oDS.Tables(0).Rows
                sSMSSenderAlphaNameOrNum = sAccountName
                sSMSOriginator = oDRSMSInfo("Originator").Trim
                ' Numbers go through GetInternationalNumber before sending, while the sender name
                ' is always the account name.
                sSMSReceipientMSISDN = oGaldaRioFunctions.GetInternationalNumber(oDRSMSInfo("CellPhone"))
                sSMSMessage = oDRSMSInfo("Message").Trim
                sReturnCode = oGaldaRioFunctions.SendSMS(sSMSSenderAlphaNameOrNum, sSMSOriginator, sSMSReceipientMSISDN, sSMSMessage)
                ' Any return code containing "OK" counts as sent, so "OK:123" marks the row; other
                ' codes are logged under "Sending SMSes..." and the loop goes on to the next row.
                If InStr(sReturnCode, "OK") > 0 Then
                    If Not (oDBConnection Is Nothing) Then
                        oDBCommand.Connection = oDBConnection
                        oDBCommand.CommandType = CommandType.Text

                        sSQL = ""
                        sSQL = sSQL & "UPDATE SMS "
                        sSQL = sSQL & "   SET SMSSentInd = 1 "
                        sSQL = sSQL & " WHERE SeqNum = ?"
                        oDBCommand.CommandText = sSQL
                        oDBCommand.Parameters.Clear()
                        ' SeqNum identifies the single row just sent, so only that row gets
                        ' SMSSentInd = 1.
                        oDBCommand.Parameters.Add("@SeqNum", oDRSMSInfo("SeqNum"))
                        oDBCommand.ExecuteNonQuery()

                    End If
                Else
                    ProgressBar.AddTask(CType(Session("SecurityUserName"), String), sSubTask, sReturnCode)
                End If
            Next

            oDBCommand.Dispose()
            oDBCommand = Nothing

            oDS = Nothing

            oGaldaRioFunctions.CloseOleDBConnection(oDBConnection)
            oDBConnection = Nothing

            ' Reported after the loop whether or not individual sends were logged as failed.
            sSubTask = "SMSes sent successfully"
            ProgressBar.AddTask(CType(Session("SecurityUserName"), String), sSubTask, "")

            'Relates the thread ID with the process executed
            ThreadResults.Add(IsBulkSMSSent, "1")


        Catch Ex As Exception
            If Not (oDBConnection Is Nothing) Then oGaldaRioFunctions.CloseOleDBConnection(oDBConnection)
            ProgressBar.AddTask(CType(Session("SecurityUserName"), String), sSubTask, Ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Asks the remote RequestSMSInfo service for the account's messages between the two dates and
    ''' leaves the result in session for the page that shows it.
    ''' </summary>
    Private Sub GetSMSListDS()
        Dim oDS As New DataSet()
        Dim oRequestSMSInfo As New RequestSMSInfoLive.RequestSMSInfo()

        Try

            oRequestSMSInfo.Url = "http://sms-gateway.example/Service/RequestSMSInfo.asmx"
            ' A timeout of -1 makes the call wait with no limit, so this thread stays until the
            ' service answers or fails.
            oRequestSMSInfo.Timeout = -1

            oDS = oRequestSMSInfo.GetUserSMSList(sAccountName.Trim, sFromDate.Trim, sToDate.Trim)

            ' A Nothing result leaves session unchanged, yet the Guid is still marked done below.
            If Not (oDS Is Nothing) Then
                Session("GetSMSListDS") = oDS
            End If

            'Relates the thread ID with the process executed
            ThreadResults.Add(IsSMSListReady, "1")

        Catch ex As Exception
            Dim sErrors As String = ex.Message
            ProgressBar.AddTask(CType(Session("SecurityUserName"), String), sSubTask, sErrors)
        End Try

    End Sub

    ''' <summary>
    ''' Gets reply messages for the account and date range through GaldaRioFunctions and leaves the
    ''' dataset in session, following the same pattern as GetSMSListDS.
    ''' </summary>
    Private Sub GetSMSReplyListDS()
        Dim oDS As New DataSet()

        Dim oGaldaRioFunctions As New ObriRix.GaldaRioFunctions()

        Try
            oDS = oGaldaRioFunctions.GetSMSReplyListDS(sAccountName.Trim, sFromDate.Trim, sToDate.Trim)

            If Not (oDS Is Nothing) Then
                Session("GetSMSReplyListDS") = oDS
            End If

            'Relates the thread ID with the process executed
            ThreadResults.Add(IsSMSReplyListReady, "1")

        Catch ex As Exception
            ProgressBar.AddTask(CType(Session("SecurityUserName"), String), sSubTask, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Creates the reader only when the reference passed is Nothing, and applies sheet name, range
    ''' and open-connection settings on every call.
    ''' </summary>
    Private Sub InitExcel(ByRef exr As ExcelReader)
        If exr Is Nothing Then
            exr = New ExcelReader()
            ''--------------------------------------------------------
            ''THESE SETTING WILL CHANGE DEPENDING UPON YOUR EXCEL FILE
            ''--------------------------------------------------------
            exr.ExcelFilename = sFileSavePath & sNewFileName
            ' With Headers off the first sheet row is returned as data and stored like any other
            ' contact.
            exr.Headers = False
            exr.MixedData = True

        End If

        If _dt Is Nothing Then
            ' Makes sure _dt exists; UploadFile then replaces it with the table returned by
            ' GetTable.
            _dt = New DataTable("par")
        End If

        ' The connection stays open after reading, which is why UploadFile calls Close and Dispose
        ' itself.
        exr.KeepConnectionOpen = True
        exr.SheetName = sSheetName
        exr.SheetRange = sSheetRange

    End Sub

End Class
