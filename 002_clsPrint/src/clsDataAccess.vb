Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' Static helpers that run SQL through the Enterprise Library Database class or through the
''' IxrinixService client, plus the save path that hashes a user identity before sending XML to the
''' service; every member is Shared, so no state is kept between calls.
''' </summary>
Public Class clsDataAccess


    ''' <summary>
    ''' A new SqlDatabase is built on every call, and the retry loops below call this on each
    ''' attempt, so a retry never reuses an object from a failed attempt.
    ''' </summary>
    Public Shared Function CreateConnection(ByVal sConnString As String) As Database

        Return New SqlDatabase(sConnString)

    End Function


    ''' <summary>
    ''' Returns the affected-row count. On the service path any exception is shown to the user and
    ''' logged, and 0 is returned. On the local path exception text is matched: some errors are
    ''' retried, one ends the call with a dialog, and the rest are rethrown. TimeOut goes to
    ''' CommandTimeout, which is in seconds, so the default allows ten minutes.
    ''' </summary>
    Public Shared Function ExecuteNonQuery(ByVal sConnString As String, ByVal sCommandText As String, Optional ByVal TimeOut As Integer = 600, Optional ByVal bAddDirtyRead As Boolean = False, Optional ByVal bRemoteAccess As Boolean = False) As Integer

        ' A non-empty Printing.DirectServicePath overrides whatever the caller passed, so every
        ' call goes through the service while that path is set.
        If Printing.DirectServicePath <> "" Then bRemoteAccess = True
        If bRemoteAccess = True Then
            Dim sMessage As String = ""
            Dim Client As New IxrinixService.Service1Client()
            SetEndPointAddress(Client, Printing.DirectServicePath)

            Try
                Dim iReturnValue As Integer = 0
                ' The command text goes through CompressData before sending. Afterwards any
                ' non-empty sMessage is treated as service error text: it is shown and logged, but
                ' the count is still returned.
                iReturnValue = Client.ExecuteNonQuery(sMessage, "", TimeOut, CompressData(sCommandText), True)
                ' Close is used only on the success path; the catch uses Abort, because closing a
                ' faulted WCF channel throws again.
                If Client.State <> ServiceModel.CommunicationState.Closed Then
                    Client.Close()
                End If
                If sMessage <> "" Then
                    DisplayMessage(My.Resources.clsPrint.Information, "", sMessage, MessageBoxType.fusOKOnly, "", True, 0, MessageFocusButton.fus1stButton)
                    log4net1.logger.Log(sMessage, LogType.Errors)
                End If
                Return iReturnValue
            Catch ex As Exception
                Client.Abort()
                ' Text already placed in sMessage by the service is preferred for the dialog,
                ' while the log always gets the full exception.
                If sMessage = "" Then sMessage = ex.Message
                DisplayMessage(My.Resources.clsPrint.Information, "", sMessage, MessageBoxType.fusOKOnly, "", True, 0, MessageFocusButton.fus1stButton)
                log4net1.logger.Log(ex.ToString, LogType.Errors)
            End Try
            ' Reached only through the catch, so callers get 0 both for a failed call and for a
            ' statement that touched no rows.
            Return 0
        Else
            Dim iCheckNoOfTimes As Integer = 0
            ' The prefix is added once, before the loop, so retries do not stack it, and every
            ' local statement runs under read-uncommitted isolation.
            sCommandText = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED; " & sCommandText
            ' Each pass is one attempt. Success returns from inside the Try, retryable errors use
            ' Continue Do, and the other errors throw. iCheckNoOfTimes is shared by every branch,
            ' so retries of one kind use up the cap of another.
            Do

                Dim iReturnValue As Integer = 0
                Try

                    Dim db As Database = CreateConnection(sConnString)

                    'Create a SqlCommand object using the query supplied
                    Dim dbComm As System.Data.Common.DbCommand = db.GetSqlStringCommand(sCommandText)
                    dbComm.CommandTimeout = TimeOut

                    iReturnValue = db.ExecuteNonQuery(dbComm)


                    dbComm.Dispose()
                    dbComm = Nothing
                    db = Nothing
                    Return iReturnValue


                Catch ex As Exception

                    ' The transport and connection branches call CheckConnection and retry without
                    ' testing iCheckNoOfTimes, so they keep looping for as long as the same error
                    ' comes back.
                    If ex.Message.Contains("A transport-level error has occurred when sending the request to the server") = True Or ex.Message.Contains("A transport-level error has occurred when receiving results from the server") = True Then

                        CheckConnection(sConnString)
                        iCheckNoOfTimes = iCheckNoOfTimes + 1
                        Continue Do

                    ElseIf ex.Message.Contains("An error has occurred while establishing a connection to the server") = True Or ex.Message.Contains(".NET Framework runtime has been stopped") = True Or ex.Message.Contains("while establishing a connection to SQL Server") = True Then

                        CheckConnection(sConnString)
                        iCheckNoOfTimes = iCheckNoOfTimes + 1
                        Continue Do

                    ElseIf ex.Message.Contains("CLR integration") = True Then

                        ' This branch neither continues nor throws, so control reaches Exit Do and
                        ' the function ends with no Return, which in VB yields the Integer default
                        ' of 0.
                        DisplayMessage(My.Resources.clsPrint.Information, "", My.Resources.clsPrint.ServerError, MessageBoxType.fusExitOnly, "", True, 0, MessageFocusButton.fus1stButton)

                    ElseIf ex.Message.Contains("Unable to find index entry") = True And ex.Message.Contains("index is corrupt or there is a problem with the current update plan") = True And ex.Message.Contains("A severe error occurred on the current Command") = True And (iCheckNoOfTimes <= 3) Then

                        ' All three phrases must appear in one message. The retry is immediate,
                        ' with no sleep, and is allowed while the count is 0 to 3. At 4 the error
                        ' falls to the final Else and is rethrown.
                        iCheckNoOfTimes = iCheckNoOfTimes + 1
                        Continue Do

                    ElseIf ex.Message.Contains("deadlock") = True And (iCheckNoOfTimes <= 3) Then

                        iCheckNoOfTimes = iCheckNoOfTimes + 1
                        ' The count is raised before sleeping, so successive deadlock retries wait
                        ' 1, 2, 3 and 4 seconds. After the fourth the count is 4, and the next
                        ' deadlock goes to the prompt below.
                        System.Threading.Thread.Sleep(1000 * iCheckNoOfTimes)
                        Continue Do

                    ElseIf ex.Message.Contains("deadlock") = True And iCheckNoOfTimes > 3 Then

                        ' Choosing Retry leaves the count above 3, so each further deadlock shows
                        ' the prompt again and nothing sleeps in between.
                        Dim Message As fusMessageBoxResult = DisplayMessage(My.Resources.clsPrint.Information, " ", My.Resources.clsPrint.ServerBusy, MessageBoxType.fusRetryCancel, "", True, 0, MessageFocusButton.fus1stButton)

                        If Message = fusMessageBoxResult.fusRetry Then
                            Continue Do
                        Else
                            ' Wrapping ex.ToString in a plain Exception keeps the original type
                            ' name and stack text in the message, but callers can no longer catch
                            ' by the original exception type.
                            Throw New Exception(ex.ToString)
                        End If
                    Else

                        Throw New Exception(ex.ToString)

                    End If
                End Try
                ' Only the CLR-integration branch reaches this line.
                Exit Do
            Loop

        End If
    End Function

    ''' <summary>
    ''' UriKind.Absolute makes the Uri constructor throw for a relative or malformed address, so a
    ''' bad path fails here before any service call is made.
    ''' </summary>
    Public Shared Sub SetEndPointAddress(ByVal Client As IxrinixService.Service1Client, ByVal ServiceAddrss As String)

        Client.ChannelFactory.Endpoint.Address = New System.ServiceModel.EndpointAddress(New Uri(ServiceAddrss, UriKind.Absolute))

    End Sub

    ''' <summary>
    ''' Same routing as ExecuteNonQuery. On the service path a failure is only logged, with no
    ''' dialog, and Nothing is returned. On the local path the loop can leave only through Return or
    ''' Throw, and deadlocks past the cap are rethrown rather than offered to the user.
    ''' </summary>
    Public Shared Function ExecuteDataSet(ByVal sConnString As String, ByVal sCommandText As String, Optional ByVal TimeOut As Integer = 600, Optional ByVal bAddDirtyRead As Boolean = False, Optional ByVal bRemoteAccess As Boolean = False) As DataSet

        If Printing.DirectServicePath <> "" Then bRemoteAccess = True
        If bRemoteAccess = True Then
            Dim sMessage As String = ""
            Dim Client As New IxrinixService.Service1Client()
            SetEndPointAddress(Client, Printing.DirectServicePath)
            Dim ds As DataSet

            Try
                ds = Nothing
                Dim b As Byte()
                ' Unlike ExecuteNonQuery, the text is sent as given, and the returned bytes are
                ' turned back into a DataSet by Printing.DeCompressDataSet.
                b = Client.ExecuteDataset(sMessage, sCommandText, TimeOut)
                ds = Printing.DeCompressDataSet(b)

                If Client.State <> ServiceModel.CommunicationState.Closed Then
                    Client.Close()
                End If

                ' A non-empty sMessage is only logged here; the DataSet is still returned.
                If sMessage <> "" Then
                    log4net1.logger.Log(sMessage, LogType.Errors)
                End If
                Return ds
            Catch ex As Exception
                Client.Abort()
                log4net1.logger.Log(sMessage & " " & ex.ToString, LogType.Errors)
            End Try
            ' Callers that index Tables(0) on this result will fail. SaveData relies on its own
            ' catch to turn that failure into False.
            Return Nothing
        Else
            Dim iCheckNoOfTimes As Integer = 0
            ' The isolation prefix is applied here the same way as in ExecuteNonQuery.
            sCommandText = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED; " & sCommandText
            Do


                Dim bb As System.Data.SqlClient.SqlCommand = Nothing
                Dim db As Database = Nothing
                Try
                    Dim dr As DataSet = Nothing

                    db = CreateConnection(sConnString)

                    'Create a SqlCommand object using the query supplied
                    bb = db.GetSqlStringCommand(sCommandText)

                    bb.CommandTimeout = TimeOut


                    dr = db.ExecuteDataSet(bb)

                    bb = Nothing

                    db = Nothing


                    Return dr


                Catch ex As Exception

                    bb = Nothing

                    db = Nothing


                    If ex.Message.Contains("A transport-level error has occurred when sending the request to the server") = True Or ex.Message.Contains("A transport-level error has occurred when receiving results from the server") = True Then

                        CheckConnection(sConnString)
                        iCheckNoOfTimes = iCheckNoOfTimes + 1
                        Continue Do


                    ElseIf ex.Message.Contains("An error has occurred while establishing a connection to the server") = True Or ex.Message.Contains(".NET Framework runtime has been stopped") = True Or ex.Message.Contains("while establishing a connection to SQL Server") = True Then
                        CheckConnection(sConnString)
                        iCheckNoOfTimes = iCheckNoOfTimes + 1
                        Continue Do

                    ElseIf ex.Message.Contains("Cannot open database") = True And ex.Message.Contains("requested by the login. The login failed") = True Then

                        ' A failed login to the database is retried after CheckConnection, and,
                        ' like the transport branches, this branch has no cap on the count.
                        CheckConnection(sConnString)
                        iCheckNoOfTimes = iCheckNoOfTimes + 1
                        Continue Do
                    ElseIf (ex.Message.Contains("SQL Server service has been paused") = True Or ex.Message.Contains("A severe error occurred on the current Command") = True) And (iCheckNoOfTimes <= 3) Then

                        'Server Paused for maintenance/back-up activity
                        'The current command has been terminated. The results, if any, should be discarded.A severe error occurred on the current Command.The results, if any, should be discarded.
                        CheckConnection(sConnString)
                        ' Either phrase alone qualifies here, which is broader than the
                        ' three-phrase test in ExecuteNonQuery. It retries after CheckConnection
                        ' while the count is 0 to 3, and otherwise rethrows.
                        iCheckNoOfTimes = iCheckNoOfTimes + 1
                        Continue Do


                    ElseIf ex.Message.Contains("deadlock") = True And (iCheckNoOfTimes <= 3) Then

                        iCheckNoOfTimes = iCheckNoOfTimes + 1
                        ' Backoff is the same as in ExecuteNonQuery (1 to 4 seconds). A fifth
                        ' deadlock reaches the Else and is thrown instead of prompting.
                        System.Threading.Thread.Sleep(1000 * iCheckNoOfTimes)
                        Continue Do


                    Else

                        ' The rethrow keeps the inner text, as in ExecuteNonQuery.
                        Throw New Exception(ex.ToString)

                    End If
                End Try
            Loop

        End If
    End Function

    ''' <summary>
    ''' The service client is opened at Printing.ServicePath, not DirectServicePath, so saves always
    ''' go through the service. The work is delegated to SaveData, and the channel is closed in
    ''' Finally. Any exception gives False.
    ''' </summary>
    Public Shared Function InsertUpdateDelete(ByRef xElement As XElement, ByVal strConString As String, Optional ByVal bExportData As Boolean = True, Optional ByVal iMLDataType As MLExportImportDataType = -1, Optional ByVal iCreateLocationID As Integer = 0, Optional ByVal iModifyLocationID As Integer = 0, Optional ByVal iForOrToLocationID As Integer = 0, Optional ByVal iFromLocationID As Integer = 0, Optional ByVal strReturnKey As String = "", Optional ByRef output1 As Object = "", Optional ByVal bFromOutside As Boolean = False, Optional ByVal bSecurutyCheck As Boolean = True, Optional ByVal bValidateXML As Boolean = True, Optional ByVal iTimeOut As Integer = 600, Optional ByVal bRemoteInsert As Boolean = False, Optional ByVal iCheckNoOfTime As Integer = 1, Optional ByVal bSeedData As Boolean = False) As Boolean

        'This function is end point of any insert/Update/Delete Query. 
        'Every query on the application would actually be passed through this function.

        'Supply value for XElement


        'Parameters for XML string
        '        <Table1>
        '  <InsertLogs>
        '    <TID>1</TID>
        '    <TableName>tblReceiptMaster</TableName>
        '    <XElementString>insert into tblReceiptMaster(DocNumber, [DocDate], [AccountID], [CurrencyID], [ExchangeRate], [Remarks], [OldPrefix], [Denomination] ) values ('RE - 00001', '2012-05-16 05:27:02.867', 13, 1, 1, '', '', 0)</XElementString>
        '    <TransactionKey>DSF</TransactionKey>
        '  </InsertLogs>
        '</Table1>

        Dim Bvalue As Boolean = False
        Dim iCheckNoOfTimes As Integer = 0
        Dim iCheckDB As Integer = 0
        Dim strMessage As String = ""
        Dim strDuplicate As String = output1.ToString

        Dim clientSave As IxrinixService.Service1Client = Nothing
        Try
            clientSave = New IxrinixService.Service1Client()
            ' Here the endpoint is set inline rather than through SetEndPointAddress, with the
            ' same absolute-Uri rule.
            clientSave.ChannelFactory.Endpoint.Address = New System.ServiceModel.EndpointAddress(New Uri(Printing.ServicePath, UriKind.Absolute))


            ' When bRemoteInsert is True, bExportData is forced to False. SaveData's last two
            ' parameters are left at their defaults, 0 and "".
            Bvalue = SaveData(clientSave, strConString, False, strMessage, xElement, IIf(bRemoteInsert = True, False, bExportData), iMLDataType, iCreateLocationID, iModifyLocationID, iForOrToLocationID, iFromLocationID, strReturnKey, output1, bFromOutside, bSecurutyCheck, bValidateXML, iTimeOut, iCheckNoOfTime, bRemoteInsert, bSeedData)
        Catch ex As Exception
            log4net1.logger.Log(ex.Message, LogType.Errors)
        Finally
            ' A faulted channel is aborted, because Close would throw. Close is itself guarded
            ' with an Abort fallback, so cleanup never raises out of this function.
            If clientSave IsNot Nothing Then
                If clientSave.State = ServiceModel.CommunicationState.Faulted Then
                    clientSave.Abort()
                ElseIf clientSave.State <> ServiceModel.CommunicationState.Closed Then
                    Try
                        clientSave.Close()
                    Catch
                        clientSave.Abort()
                    End Try
                End If
            End If
        End Try

        ' Because the parameter is ByRef, the caller's XElement variable is set to Nothing after
        ' every call, whether it succeeded or not.
        xElement = Nothing

        Return Bvalue

    End Function
    ''' <summary>
    ''' Looks up the fixed user row, hashes it, and calls the service. When the result is False and
    ''' Message has text, the message is matched to choose between retrying through GoTo
    ''' ReturnQuery, logging, or marking a duplicate. Every failure ends in False.
    ''' </summary>
    Private Shared Function SaveData(ByVal clientSave As IxrinixService.Service1Client, ByVal strConString As String, ByVal isLocal As Boolean, ByRef Message As String, ByRef xElement As XElement, Optional ByVal bExportData As Boolean = True, Optional ByVal iMLDataType As MLExportImportDataType = -1, Optional ByVal iCreateLocationID As Integer = 0, Optional ByVal iModifyLocationID As Integer = 0, Optional ByVal iForOrToLocationID As Integer = 0, Optional ByVal iFromLocationID As Integer = 0, Optional ByVal strReturnKey As String = "", Optional ByRef output1 As Object = "", Optional ByVal bFromOutside As Boolean = False, Optional ByVal bSecurutyCheck As Boolean = True, Optional ByVal bValidateXML As Boolean = True, Optional ByVal iTimeOut As Integer = 600, Optional ByVal iCheckNoOfTime As Integer = 1, Optional ByVal bRemoteInsert As Boolean = False, Optional ByVal bSeedData As Boolean = False, Optional ByVal iPriority As Integer = 0, Optional ByVal strConnectionString As String = "") As Boolean

        Dim bResult As Boolean = False
        Dim iCheckNoOfTimes As Integer = 0
        Dim iCheckDB As Integer = 0

        ' The incoming output1 is captured as text so a caller that passed "0" or 0 can have it
        ' reset later.
        Dim strDuplicate As String = output1.ToString
        ' The XML is captured as text on entry, so every failure log records the request as it
        ' stood before the first attempt.
        Dim strXElementBuilder As String = xElement.ToString

' Each GoTo back here repeats the user lookup and the hash as well as the service call.
ReturnQuery:

        Try
            Dim strUserID As String

            strUserID = ""
            Dim dsUser As New DataSet
            ' If the query returns Nothing or no row, the indexing below throws, and the catch
            ' returns False.
            dsUser = ExecuteDataSet(strConString, "Select UserID,Password,MLGUID,DatabaseVersion from Usermaster,Server where userID=1")

            ' UserID, Password and MLGUID are joined with & and passed through CreateHash. The
            ' 32-character hex result is what the service receives as strUserID.
            strUserID = CreateHash(dsUser.Tables(0).Rows(0)("UserID") & dsUser.Tables(0).Rows(0)("Password") & dsUser.Tables(0).Rows(0)("MLGUID"))

            Dim strMessageKey As String = ""

            bResult = clientSave.InsertUpdateDelete(xElement, output1, Message, 1, 1, True, 1, 1, 1, 1, bExportData, iMLDataType, iCreateLocationID, iModifyLocationID, iForOrToLocationID, iFromLocationID, strReturnKey, bFromOutside, bSecurutyCheck, bValidateXML, iTimeOut, iCheckNoOfTime, strMessageKey, strUserID, False, False, bSeedData, Nothing, False, iPriority, strConnectionString)


            If bResult = False Then
                If Not Message = "" Then

                    ' This reset happens before the message is classified, so the duplicate branch
                    ' can still replace it with "Duplicate".
                    If strDuplicate = "0" Then output1 = 0

                    If Message.Contains("'PRIMARY' filegroup is full") = True Then

                        ' The filegroup-full error is retried once (iCheckDB goes from 0 to 1). A
                        ' second occurrence falls through to Return False without being logged.
                        If iCheckDB >= 1 Then
                        Else
                            iCheckDB = iCheckDB + 1
                            GoTo ReturnQuery
                        End If

                    ElseIf Message.Contains("deadlock") = True And iCheckNoOfTimes < 3 Then

                        ' The sleep comes before the increment, so the three retries wait 0, 1000
                        ' and 2000 ms while the count is 0, 1 and 2.
                        System.Threading.Thread.Sleep(1000 * iCheckNoOfTimes)

                        iCheckNoOfTimes = iCheckNoOfTimes + 1
                        GoTo ReturnQuery
                    ElseIf Message.Contains("deadlock") = True And iCheckNoOfTimes >= 3 Then

                        log4net1.logger.Log(Message, LogType.Errors)
                        log4net1.logger.Log(strXElementBuilder, LogType.Errors)

                    ElseIf Message.Contains("Violation of PRIMARY KEY") = True Or Message.Contains("Violation of UNIQUE KEY constraint") = True Or (Message.Contains("Cannot insert duplicate key row in object") = True And Message.Contains("with unique index") = True) Then

                        ' Callers flagged bFromOutside get "Duplicate" back in output1 and nothing
                        ' is logged. Other callers get the XML and the message logged.
                        If bFromOutside Then
                            output1 = "Duplicate"
                        Else
                            log4net1.logger.Log(strXElementBuilder, LogType.Errors)
                            log4net1.logger.Log(Message, LogType.Errors)


                        End If

                    ElseIf Message.Contains("The INSERT statement conflicted with the FOREIGN KEY constraint") = True And Message.Contains("column 'SerialNumber'") = True Then

                        ' This branch and the two that follow log the same way (XML, then
                        ' message); they differ only in which error text they match.
                        log4net1.logger.Log(strXElementBuilder, LogType.Errors)
                        log4net1.logger.Log(Message, LogType.Errors)

                    ElseIf Message.Contains("The SqlParameter is already contained by another SqlParameterCollection") = True Then

                        log4net1.logger.Log(strXElementBuilder, LogType.Errors)
                        log4net1.logger.Log(Message, LogType.Errors)

                    Else

                        log4net1.logger.Log(strXElementBuilder, LogType.Errors)
                        log4net1.logger.Log(Message, LogType.Errors)

                    End If

                    ' Every failure that carries a message ends here unless a GoTo retry was taken
                    ' above.
                    Return False
                End If

                ' A False result with no message logs nothing and leaves output1 untouched.
                Return False
            End If

            Return bResult

        Catch ex As Exception

            ' Only ex.Message is logged. This includes failures in the user lookup and in the
            ' hash.
            log4net1.logger.Log(ex.Message, LogType.Errors)

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Encoding.ASCII turns non-ASCII characters into '?' before hashing, so inputs that differ
    ''' only in such characters hash the same. Each of the 16 MD5 bytes becomes two lowercase hex
    ''' digits ("x2"; the byte 10 gives "0a"), which makes a 32-character String returned as Object.
    ''' </summary>
    Public Shared Function CreateHash(ByVal strString As String) As Object

        'Creating an MD5 hash of the desired String. This is used to give unique User ID to every program

        Dim dataHash() As Byte
        Dim MD5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create

        Dim dataToHash() As Byte = System.Text.Encoding.ASCII.GetBytes(strString)
        dataHash = MD5.ComputeHash(dataToHash)

        'Create a new StringBuilder to collect the bytes
        'And create a string.
        Dim sBuilder As New System.Text.StringBuilder()
        Dim i As Integer
        For i = 0 To dataHash.Length - 1
            sBuilder.Append(dataHash(i).ToString("x2"))
        Next i
        Return sBuilder.ToString()
    End Function
End Class

''' <summary>
''' Routes each message to one of three named log4net loggers chosen by LogType. Every message is
''' written at Info level, including errors.
''' </summary>
Public Class log4net1
    Public Class logger

        ''' <summary>
        ''' The loggers are fetched once, when the class is first used. Where their output goes
        ''' depends on how the log4net configuration handles these three names.
        ''' </summary>
        Private Shared ReadOnly logError As log4net.ILog = log4net.LogManager.GetLogger("LogError")
        Private Shared ReadOnly logMessage As log4net.ILog = log4net.LogManager.GetLogger("LogMessage")
        Private Shared ReadOnly logSync As log4net.ILog = log4net.LogManager.GetLogger("LogSync")


        ''' <summary>
        ''' A LogType value other than the three handled is dropped silently.
        ''' </summary>
        Public Shared Sub Log(ByVal sMessage As String, ByVal logType As LogType)
            If logType = LogType.Errors Then
                logError.Info(sMessage)
            ElseIf logType = LogType.Message Then
                logMessage.Info(sMessage)
            ElseIf logType = LogType.Syncs Then
                logSync.Info(sMessage)
            End If
        End Sub

    End Class
End Class
