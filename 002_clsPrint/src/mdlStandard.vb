Imports System.Data.SqlClient
Imports System.Threading
Imports C1.Win.C1FlexGrid

Public Module mdlStandard

    ''' <summary>
    ''' Kept as a Double so the build can be compared numerically, unlike the dotted string
    ''' constants below, which can only be compared as text.
    ''' </summary>
    Public Const POSExeVersion As Double = 2.0413
    Public Const ProductVersion As String = "1.0.2.0413"
    Public Const AssemblyVersion As String = "1.0.2.0413"
    Public Const FileVersion As String = "1.0.2.0413"

    Public bUpdateVersionSuccess As Boolean = False
    Public SmartRID As Object = Nothing
    ''' <summary>
    ''' Created as soon as the module is first used, so it is not Nothing unless a caller assigns
    ''' Nothing to it; every part of the program that touches it shares this one form instance.
    ''' </summary>
    Public frmPrev As New Form

#Region "XML Data related Variables"

    Public xElement As XElement
    ''' <summary>
    ''' One list shared by every caller in the application, so parameters added by one caller stay
    ''' in it until some caller clears it.
    ''' </summary>
    Public list As New List(Of System.Data.SqlClient.SqlParameter) 'Used as Generic list for multiple types of data
    Public SaveTransferData As Integer = 0
    ''' <summary>
    ''' Declared without bounds, so it stays Nothing until a caller ReDims it; read its bounds only
    ''' after that has happened.
    ''' </summary>
    Public GLOBAL_arrList(,) As String
    Public GLOBAL_ListData As String = ""
    Public GLOBAL_bSaveLastData As Boolean = False
    ''' <summary>
    ''' Bounds (2, 0) give three rows (indices 0 to 2) and a single column (index 0).
    ''' </summary>
    Public GLOBAL_arrPCID(2, 0) As String

#End Region

#Region "MessageBox Constants"
    ''' <summary>
    ''' DisplayMessage and CheckConnection read GLOBAL_iMsgBoxResult after the dialog closes and
    ''' interpret it with these values; DisplayMessage returns it cast to this type.
    ''' </summary>
    Public Enum fusMessageBoxResult
        fusOK = 0
        fusYes = 1
        fusNo = 2
        fusAbort = 3
        fusRetry = 4
        fusIgnore = 5
        fusShutdown = 6
        fusExit = 7
        fusCancel = 8
        fusConfigure = 9
        fusLocate = 10
        fusAddRow = 11
        fusAddQty = 12
        fusAdd = 13
    End Enum
    ''' <summary>
    ''' DisplayMessage writes the numeric value of this type into the dialog's Tag string, for
    ''' example fusYesNo is written as "1".
    ''' </summary>
    Public Enum MessageBoxType
        fusOKOnly = &H0     'OK or Print option only
        fusYesNo = &H1      ' Yes and No options
        fusAbortRetryIgnore = &H2   ' Abort, Retry, and Ignore options
        fusShutdownExitCancel = &H3   ' Shutdown, Exit, and Cancel options
        fusConfigureLocate = &H4    ' Configure and Locate Option
        fusOKCancel = &H5
        fusExitOnly = &H6
        fusOkExit = &H7
        fusRetryCancel = &H8
        fusRetryIgnoreAdd = &H9
    End Enum
    ''' <summary>
    ''' Numbered from 1, not 0; DisplayMessage defaults to fus1stButton and writes the number into
    ''' the Tag string after the notes field.
    ''' </summary>
    Public Enum MessageFocusButton
        fus1stButton = &H1  ' Focus by Default to 1st button
        fus2stButton = &H2  ' Focus by Default to 2nd button 
        fus3stButton = &H3  ' Focus by Default to third button
        fus4stButton = &H4 ' Focus by Default to Fouth Button
    End Enum
    ''' <summary>
    ''' Shared result slot read after a modal dialog returns. Nothing in this module resets it
    ''' before a dialog opens, so a dialog that does not set it leaves the previous result in place.
    ''' </summary>
    Public GLOBAL_iMsgBoxResult As Integer
    ' These constants mentioned below will be used for Messagehead name
    ' Messages will be displayed as per these constants mentioned below
    Public Enum MessageType
        ErrorReporting = 0
        PrintingError = 1
        DownloadUpdate = 2
        InstallUpdate = 3
        ServerDisconnect = 4
        ProductChildItemAdd = 5
    End Enum

    'MessageBox buttions constants
    Public Const msg_strOK As String = "&OK"
    Public Const msg_strYes As String = "&Yes"
    Public Const msg_strNo As String = "&No"
    Public Const msg_strAbort As String = "&Abort"
    Public Const msg_strRetry As String = "&Retry"
    Public Const msg_strIgnore As String = "&Ignore"
    Public Const msg_strShutdown As String = "&Shutdown"
    Public Const msg_strExit As String = "E&xit"
    Public Const msg_strCancel As String = "&Cancel"
    Public Const msg_strConfigure As String = "C&onfigure"
    Public Const msg_strLocate As String = "&Locate"
    Public Const msg_strAdd As String = "&Add"

#End Region

    ''' <summary>
    ''' Parses strXML and scans every child of the root element. A child matches when its local
    ''' name, minus its first five characters, has a leading number equal to iOptionID. The result
    ''' is the UserData attribute when bUserData is True and the attribute exists, and the element's
    ''' text otherwise. The loop does not stop at a match, so the last matching child wins. When
    ''' nothing matches, the result is "".
    ''' </summary>
    Public Function GetOptionData(ByVal strXML As String, ByVal iOptionID As OptionID, Optional ByVal bUserData As Boolean = False) As String
        Dim strGetOptionData As String = ""
        Try
            Dim xRoot As XElement = XElement.Parse(strXML)

            For Each element As XElement In xRoot.Elements

                ' Substring(5) drops the first five characters and Val reads the leading digits,
                ' so a child named ABCDE443 yields 443 and matches OptionID.PrintingType. A name
                ' of exactly five characters yields Val("") = 0. A shorter name makes Substring
                ' throw, which ends the whole scan in the Catch branch.
                If Val(element.Name.LocalName.Substring(5)) = iOptionID Then
                    ' Any() checks that the attribute exists before Attribute(...).Value is read,
                    ' because Attribute returns Nothing when the attribute is absent. A child
                    ' without the attribute falls back to its text even when bUserData is True.
                    If bUserData AndAlso element.Attributes("UserData").Any Then
                        strGetOptionData = element.Attribute("UserData").Value
                    Else
                        strGetOptionData = element.Value
                    End If
                End If
            Next
            ' Only the locally parsed tree is emptied; the caller's XML string is not affected.
            xRoot.RemoveAll()
            Return strGetOptionData
        Catch ex As Exception
            ' An XML parse error and a too-short element name both end here and give the same ""
            ' as no match at all, and any match found before the error is discarded.
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Blocks until CheckDatabaseConnection succeeds. Each failed attempt shows a modal
    ''' ServerDisconnect dialog; choosing Exit ends the process, and any other choice goes round to
    ''' test the connection again.
    ''' </summary>
    Public Sub CheckConnection(ByVal strConString As String)
        While (Not CheckDatabaseConnection(strConString))
            Dim frmMessage As New frmMessageBox
            If frmMessage.Visible Then
                Exit While
            End If
            ' OpenType and Tag are set before ShowDialog so the form has them when it loads.
            frmMessage.OpenType = MessageType.ServerDisconnect
            frmMessage.Tag = "Server Disco"
            frmMessage.ShowDialog()
            ' Environment.Exit ends the process at once with exit code 0, without returning to the
            ' caller.
            If GLOBAL_iMsgBoxResult = fusMessageBoxResult.fusExit Then Environment.Exit(0)
        End While
    End Sub

    ''' <summary>
    ''' Packs every display field into the dialog's Tag, shows the dialog modally, and returns
    ''' whatever the dialog left in GLOBAL_iMsgBoxResult. Only the caption and the message pass
    ''' through ChangeLanguageText. The DisplayType parameter is not read here.
    ''' </summary>
    Public Function DisplayMessage(ByVal strCaption As String, ByVal strPicturePath As String, ByVal strMessage As String, ByVal etMessageBoxType As MessageBoxType, Optional ByVal strNotes As String = "", Optional ByVal isDisplay As Boolean = True, Optional ByVal DisplayType As Int32 = 0, Optional ByVal FocusButton As MessageFocusButton = MessageFocusButton.fus1stButton) As fusMessageBoxResult
        Try
            Dim frmMessageBox As New frmMessageBox
            ' The fields are caption, picture path, message, box type number, notes and focus
            ' button number, each followed by a tilde. For example, caption "Error", no picture,
            ' message "Failed", fusYesNo, no notes and fus1stButton give "Error~~Failed~1~~1~". A
            ' tilde inside any text adds an extra separator; ReplaceFixedCharacters strips tildes
            ' from user text.
            frmMessageBox.Tag = ChangeLanguageText(strCaption) & "~" & strPicturePath & "~" & ChangeLanguageText(strMessage) & "~" & etMessageBoxType & "~" & strNotes & "~" & FocusButton & "~"
            ' Both branches open the form modally; the only difference is that Visible is set to
            ' False first when isDisplay is True.
            If isDisplay Then
                frmMessageBox.Visible = False
                frmMessageBox.ShowDialog()
            Else
                frmMessageBox.ShowDialog()
            End If
            DisplayMessage = CType(GLOBAL_iMsgBoxResult, fusMessageBoxResult)
        Catch ex As Exception
            ' Any exception, for example while creating or showing the form, is reported to the
            ' caller as fusOK.
            Return fusMessageBoxResult.fusOK
        End Try

    End Function

    ''' <summary>
    ''' Pads InString to iCount characters with FillChar. The needed count, iCount minus the length,
    ''' is split into two equal halves of Int(count / 2) fills each, plus one extra fill when the
    ''' count is odd. FillDir decides where these go. A string already iCount long or longer comes
    ''' back unchanged, never truncated. A FillChar of several characters is still counted as one
    ''' fill, so the result is then longer than iCount.
    ''' </summary>
    Public Function PadCharacter(ByVal InString As String, ByVal iCount As Integer, Optional ByVal FillChar As String = " ", Optional ByVal FillDir As FillDirection = FillDirection.FillAtLeft, Optional ByVal CenterSide As FillDirection = FillDirection.FillAtRight) As String

        Dim x As Integer
        Dim iCalPad As Integer
        Dim iMod As Integer
        Dim FillCharLast As String
        Dim RetString As String
        Dim sResult As String = ""

        ' Assign default return value (a zero-length string) to the function.
        RetString = ""

        ' Example: InString "AB" and iCount 7 give iCalPad = 5, so each half is 2 fills and the
        ' odd remainder adds 1 more, 5 fills in all.
        iCalPad = iCount - Len(InString)
        FillCharLast = ""
        If iCalPad = 1 Then
            iMod = 1
        Else
            ' For a negative odd shortfall, Mod returns -1, so no extra fill is added; the For
            ' loop below does not run either, because Int of a negative half is below 1.
            iMod = iCalPad Mod 2
        End If

        'Get the string to be added
        For x = 1 To Int(iCalPad / 2)
            sResult = sResult & FillChar
        Next x
        If iMod > 0 Then
            FillCharLast = FillChar
        End If
        ' Continuing the "AB"/7 example with spaces: FillAtRight gives "AB" followed by 5 spaces,
        ' and FillAtLeft gives 5 spaces followed by "AB". FillAtCenter gives 2 spaces, "AB", 3
        ' spaces when CenterSide is FillAtRight, and 3 spaces, "AB", 2 spaces otherwise. A FillDir
        ' value outside the enum returns the input unpadded.
        Select Case FillDir
            Case FillDirection.FillAtRight
                InString = InString & sResult & sResult & FillCharLast
            Case FillDirection.FillAtLeft
                InString = FillCharLast & sResult & sResult & InString
            Case FillDirection.FillAtCenter
                If CenterSide = FillDirection.FillAtRight Then
                    InString = sResult & InString & sResult & FillCharLast
                Else
                    InString = FillCharLast & sResult & InString & sResult
                End If
        End Select
        RetString = InString
        PadCharacter = RetString
    End Function

#Region "Format Related Functions"

    ''' <summary>
    ''' The name says where the fill goes, not where the text goes: FillAtLeft puts padding before
    ''' the text and so right-aligns it. PadCharacter's default is FillAtLeft.
    ''' </summary>
    Public Enum FillDirection
        FillAtRight = 0
        FillAtLeft = 1
        FillAtCenter = 2
    End Enum

    ''' <summary>
    ''' Removes the characters ! ' ~ ; and the double quote, turns each CR+LF pair into one space,
    ''' then optionally changes case and trims. Because of this, the result contains no single quote
    ''' and no tilde or semicolon. Example: "Tom's;" + CRLF + "Shop!" becomes "Toms Shop".
    ''' </summary>
    Public Function ReplaceFixedCharacters(ByVal strUserInput As String, Optional ByVal flgTally As Boolean = False, Optional ByVal iConvertProperCase As Integer = 0, Optional ByVal isTrim As Boolean = False) As String
        'Convert Cases of Variables By iConvertProperCase value 
        'iConvertProperCase = 0 then keep the case unchanged
        'iConvertProperCase = 2 then convert into Lower case
        'iConvertProperCase = 3 then convert into Upper case
        'isTrim is to check wheather trim requireed or not

        Dim strFixResult As String = ""
        strFixResult = Replace(strUserInput, "!", "")
        strFixResult = Replace(strFixResult, "'", "")
        strFixResult = Replace(strFixResult, "~", "")
        strFixResult = Replace(strFixResult, ";", "")
        strFixResult = Replace(strFixResult, """", "")
        ' Only the two-character CR+LF sequence is replaced; a lone CR or LF stays in the text.
        strFixResult = Replace(strFixResult, vbCrLf, " ")
        ' Any iConvertProperCase value other than 2 or 3, including 1, leaves the case unchanged,
        ' the same as 0.
        If iConvertProperCase = 0 Then
            strFixResult = StrConv(strFixResult, VbStrConv.None)
        ElseIf iConvertProperCase = 2 Then
            strFixResult = StrConv(strFixResult, VbStrConv.Lowercase)
        ElseIf iConvertProperCase = 3 Then
            ' vbUpperCase is the Visual Basic constant with the same value as VbStrConv.Uppercase.
            strFixResult = StrConv(strFixResult, vbUpperCase)
        Else
            strFixResult = StrConv(strFixResult, VbStrConv.None)
        End If
        ' Trimming runs after the CR+LF replacement, so a line break at either end, once turned
        ' into a space, is also removed.
        If isTrim Then
            strFixResult = strFixResult.Trim
        End If
        Return strFixResult
    End Function

    ''' <summary>
    ''' Trims the input, then copies it character by character, replacing each character outside the
    ''' allowed set with a period. Only TypeAlphabetWithNumber and TypeAlphabetWithNumberAndSpace
    ''' have cases here; for any other iDataType nothing is appended and the result is "". Example:
    ''' "ab-c 1" gives "ab.c.1" under TypeAlphabetWithNumber and "ab.c 1" under the space variant.
    ''' </summary>
    Public Function ReplaceFixedCharacters(ByVal strString As String, ByVal iDataType As iDataType) As String
        Dim iAscValue As Integer = 0
        Dim strFixedString As String = ""
        ' Leading and trailing blanks are removed before filtering, so they never turn into
        ' periods.
        strString = strString.Trim
        For i As Integer = 0 To strString.Trim.Length - 1
            ' Asc returns the character code under the current code page, so characters outside
            ' that range also fall outside the allowed ranges and become periods.
            iAscValue = Asc(strString.Substring(i, 1))
            'When we will be restricted the characters which are not alphabet and number
            ' Then we will be ignoring special characters and replace by .(Uni Code 46) from the presented string and return the value 
            Select Case iDataType
                Case iDataType.TypeAlphabetWithNumber
                    ' Allowed codes are A to Z (65 to 90), a to z (97 to 122), 0 to 9 (48 to 57),
                    ' and underscore (95). The range 96 to 105 overlaps the lowercase letters, so
                    ' its only extra effect is to also keep code 96.
                    If Not ((iAscValue >= 65 And iAscValue <= 90) Or (iAscValue >= 97 And iAscValue <= 122) Or (iAscValue >= 48 And iAscValue <= 57) Or (iAscValue >= 96 And iAscValue <= 105) Or (iAscValue = 95)) Then 'This is for Special Character Uni Code Value
                        iAscValue = 46
                    End If
                    strFixedString = strFixedString & Chr(iAscValue)
                Case iDataType.TypeAlphabetWithNumberAndSpace
                    ' Same test as the case above, with code 32 (space) also allowed.
                    If Not ((iAscValue >= 65 And iAscValue <= 90) Or (iAscValue >= 97 And iAscValue <= 122) Or (iAscValue >= 48 And iAscValue <= 57) Or (iAscValue >= 96 And iAscValue <= 105) Or (iAscValue = 95) Or (iAscValue = 32)) Then 'This is for Special Character Uni Code Value
                        iAscValue = 46
                    End If
                    strFixedString = strFixedString & Chr(iAscValue)
            End Select
        Next
        Return strFixedString
    End Function

    ''' <summary>
    ''' Maps a decimal-digit count to a .NET numeric format string; any value other than 0 to 3
    ''' returns "". For example, 2 gives "###0.00", which formats 1234.5 as "1234.50", while 0 gives
    ''' "##0", which rounds 0.6 to "1".
    ''' </summary>
    Public Function GetDataFormat(ByVal iDigit As Integer) As String
        Dim strFormatString As String = ""
        Select Case iDigit
            Case 0
                strFormatString = "##0"
            Case 1
                strFormatString = "###0.0"
            Case 2
                strFormatString = "###0.00"
            Case 3
                strFormatString = "###0.000"
        End Select
        Return strFormatString
    End Function

    ''' <summary>
    ''' Builds a SQL Server CONVERT expression that casts strField to Decimal(18, n) and adds an
    ''' alias. Here n comes from the shared digit settings in Printing chosen by the type code: Q
    ''' uses quantity, R and A use rate and amount, P uses percent. Any other code leaves n at 0.
    ''' </summary>
    Public Function GetDataFormat4Query(ByVal strFieldType As String, ByVal strField As String, Optional ByVal strAs As String = "", Optional ByVal bAliasReqd As Boolean = True) As String
        Dim iDecimalDigit As Integer = 0
        Dim objCPrinting As New Printing
        Select Case strFieldType
            Case "Q"
                iDecimalDigit = Printing.MainDigitAfterDecimalQty
            Case "R"
                iDecimalDigit = Printing.MainDigitAfterDecimalRateANDAmount
            Case "A"
                iDecimalDigit = Printing.MainDigitAfterDecimalRateANDAmount
            Case "P"
                iDecimalDigit = Printing.MainDigitAfterDecimalPercent
        End Select
        ' Example: ("Q", "Qty") with quantity digits 3 gives "CONVERT(Decimal(18, 3), Qty) AS Qty
        ' ". Passing strAs "Quantity" changes the alias to Quantity, and bAliasReqd False drops
        ' the alias but keeps the trailing space, so the result can be joined directly to the next
        ' clause.
        Dim strSql As String = "CONVERT(Decimal(18, " & iDecimalDigit & "), " & strField & ")" & IIf(bAliasReqd = True, " AS " & IIf(strAs = "", strField, strAs).ToString, "") & " "
        Return strSql
    End Function

    ''' <summary>
    ''' Returns the first column of the first row of a lookup query, or "" when there is no row. It
    ''' also returns "" when bCheckTableField is True and a schema check fails. Because
    ''' CheckTableOrFieldInData returns False on any error, an unreachable server also leads to ""
    ''' here rather than an exception.
    ''' </summary>
    Public Function ReturnIDDesc(ByVal strConString As String, ByVal strTableName As String, ByVal strOutputField As String, ByVal strInputField As String, ByVal strCriteria As String, Optional ByVal bCheckTableField As Boolean = True) As String
        Dim ds As New DataSet
        Dim strSqlQuery As String = ""
        Dim strResult As String = ""
        If bCheckTableField Then
            ' The output field must be a real column of the table; the literal "COUNT(*)" is the
            ' one output that skips this check.
            If Not CheckTableOrFieldInData(strConString, strTableName, strOutputField) And Not strOutputField = "COUNT(*)" Then
                Return strResult
            End If

            ' A numeric input field skips the column check, so a caller can pass "1" to produce a
            ' WHERE clause such as 1 = N'1'.
            If Not CheckTableOrFieldInData(strConString, strTableName, strInputField) And Not (IsNumeric(strInputField)) Then
                Return strResult
            End If
        End If
        ' Only the criteria value has its single quotes doubled; the table and field names are
        ' inserted as given. Example: table tblX, output Name, input ID and criteria O'Neil give
        ' SELECT Name AS Result FROM tblX WHERE ID = N'O''Neil'.
        strSqlQuery = ("SELECT " & strOutputField & " AS Result FROM " & strTableName & " WHERE " & strInputField & " = N'" & strCriteria.Replace("'", "''") & "'")
        ds = clsDataAccess.ExecuteDataSet(strConString, strSqlQuery, 600, False, False)
        If ds.Tables(0).Rows.Count > 0 Then
            strResult = ds.Tables(0).Rows(0).Item(0).ToString
        End If
        Return strResult
    End Function

    ''' <summary>
    ''' Rewrites a ":PM" or ":AM" suffix as " PM" or " AM", so "4:30:PM" becomes "4:30 PM", then
    ''' parses the text with the current thread's culture. Day and month order therefore follow that
    ''' culture. Text that still cannot be parsed throws a FormatException to the caller.
    ''' </summary>
    Public Function CultureDate(ByVal DateValue As String) As Date
        DateValue = DateValue.Replace(":PM", " PM")
        DateValue = DateValue.Replace(":AM", " AM")
        Return Convert.ToDateTime(DateValue, Thread.CurrentThread.CurrentCulture.DateTimeFormat)
    End Function

    ''' <summary>
    ''' Returns the text between the (intPos - 1)-th and the intPos-th occurrence of the first
    ''' character of the trimmed strCode. Every value must therefore be followed by that character,
    ''' including the last one. If the requested occurrence does not exist, the negative Substring
    ''' length raises an error, and the function returns "".
    ''' </summary>
    Public Function FindCodeAtPosition(ByVal FindInStr As String, ByVal strCode As String, Optional ByVal intPos As Integer = 1) As String
        Dim OldPos As Integer
        ' Any runtime error in the body jumps to L0, so every failure gives the same "" as empty
        ' input.
        On Error GoTo L0
        Dim lpos As Integer = 0

        If CheckStrings(FindInStr, strCode) Then
            strCode = Left(Trim(strCode), 1)
            For index As Integer = 1 To intPos
                OldPos = lpos
                ' CodePosition returns 1-based positions. Example: for "3~7~12~" and intPos 2, the
                ' first pass finds position 2 and the second pass, starting at 3, finds position
                ' 4.
                lpos = CodePosition(FindInStr, strCode, lpos + 1)
            Next
            ' The previous 1-based position equals the 0-based index just after that separator, so
            ' in the example Substring(2, 4 - 1 - 2) returns "7". For intPos 1, OldPos is 0 and
            ' Substring(0, 1) returns "3"; for intPos 3 the result is "12".
            Return FindInStr.Substring(OldPos, lpos - 1 - OldPos)
        Else
            Return ""
        End If
L0:
        Return ""
    End Function

    ''' <summary>
    ''' Builds a SQL Server condition on the date part of strField. Without ToDate, it compares
    ''' against FromDate using the chosen operator. With ToDate, it emits a BETWEEN and ignores
    ''' iOperator.
    ''' </summary>
    Public Function CreateDateWhereCond(ByVal strField As String, ByVal FromDate As String, Optional ByVal ToDate As String = "", Optional ByVal iOperator As Operators = Operators.Equals) As String
        Dim strResult As String = ""
        Dim strDateCriteria As String = ""
        ' Operators.Range has no case here, so in the single-date form it leaves the comparison
        ' operator empty; a range is expressed by passing ToDate.
        Select Case iOperator
            Case Operators.Equals : strDateCriteria = " = "
            Case Operators.GreaterThan : strDateCriteria = " > "
            Case Operators.GreaterThanEquals : strDateCriteria = " >= "
            Case Operators.LessThan : strDateCriteria = " < "
            Case Operators.LessThanEquals : strDateCriteria = " <= "
            Case Operators.NotEquals : strDateCriteria = " <> "
        End Select
        If ToDate = "" Then
            ' Style 111 turns the field into yyyy/mm/dd text without the time, so converting it
            ' back gives midnight of that day and the time part does not affect the comparison.
            ' FromDate is wrapped in quotes here, with its own quotes doubled.
            strResult = "CONVERT(DATETIME, CONVERT(VARCHAR, " & strField & ", 111), 102)" & strDateCriteria & " CONVERT(DateTime, '" & FromDate.Replace("'", "''") & "', 102) "
        Else
            ' In the BETWEEN form, FromDate and ToDate are inserted exactly as passed, without
            ' added quotes, so the caller must supply them as complete SQL date literals or
            ' expressions.
            strResult = "CONVERT(DATETIME, CONVERT(VARCHAR, " & strField & ", 111), 102)" & " BETWEEN CONVERT(DateTime, " & FromDate & ", 102) AND CONVERT(DateTime, " & ToDate & ", 102) "
        End If
        Return strResult
    End Function

    ''' <summary>
    ''' Turns a location code string into a parenthesised condition. A single number 0 or below
    ''' matches all rows. A single positive number becomes strField = number. A tilde-terminated
    ''' list becomes strField = a OR strField = b and so on. Non-numeric text makes CInt throw, and
    ''' this function does not catch it.
    ''' </summary>
    Public Function CreateLocationWhereCondition(ByVal strField As String, ByVal strReportLocation As String) As String
        Dim strResult As String = ""
        ' The number of tildes sets how many values are read, so text after the last tilde is
        ' ignored: "3~7" reads only 3, while "3~7~" reads both.
        Dim iCharOccFr As Integer = CharacterOccurance(strReportLocation, "~"c)
        If iCharOccFr = 0 Then
            If CInt(strReportLocation) <= 0 Then
                strResult = " 1 = 1 "
            ElseIf CInt(strReportLocation) > 0 Then
                strResult = strField & " = " & strReportLocation.ToString
            Else
                strResult = " 1 = 1 "
            End If
        End If

        For index As Integer = 1 To iCharOccFr
            ' Example: strField Loc and "3~7~" give (Loc = 3 OR Loc = 7). An empty segment, as in
            ' "3~~", makes CInt("") throw.
            strResult &= IIf(strResult.Length > 0, " OR ", "") & strField & " = " & CInt(FindCodeAtPosition(strReportLocation, "~", index)).ToString
        Next

        ' The parentheses keep the OR terms grouped when the result is joined to other conditions
        ' with AND; a lone "0" becomes "( 1 = 1 )".
        If strResult.Length > 0 Then
            strResult = "(" & strResult & ")"
        End If

        Return strResult
    End Function

    ''' <summary>
    ''' The Integer overload. An integer's text never contains a tilde, so the count below is always
    ''' 0 and only the single-value branch applies: 0 or below matches all rows, and any positive
    ''' value becomes strField = value.
    ''' </summary>
    Public Function CreateLocationWhereCondition(ByVal strField As String, ByVal MLReportLocation As Integer) As String
        Dim strResult As String = ""
        Dim iCharOccFr As Integer = CharacterOccurance(MLReportLocation, "~"c)
        If iCharOccFr = 0 Then
            If MLReportLocation <= 0 Then
                strResult = " 1 = 1 "
            ElseIf MLReportLocation > 0 Then
                strResult = strField & " = " & MLReportLocation
            Else
                strResult = " 1 = 1 "
            End If
        End If

        For index As Integer = 1 To iCharOccFr
            strResult &= IIf(strResult.Length > 0, " OR ", "") & strField & " = " & FindCodeAtPosition(MLReportLocation, "~", index)
        Next

        If strResult.Length > 0 Then
            strResult = "(" & strResult & ")"
        End If

        Return strResult
    End Function

#End Region

    ''' <summary>
    ''' Returns the text as passed; the bUpdateLanguageOnly flag has no effect here. DisplayMessage
    ''' sends its caption and message through this call.
    ''' </summary>
    Public Function ChangeLanguageText(ByVal strTemp As String, Optional ByVal bUpdateLanguageOnly As Boolean = False) As String
        Return strTemp
    End Function

    ''' <summary>
    ''' Returns False when either string is empty. In Visual Basic, comparing Nothing with "" is
    ''' True, so Nothing also counts as empty.
    ''' </summary>
    Private Function CheckStrings(strFirst As String, strSecond As String) As Boolean

        If strFirst = "" Or strSecond = "" Then
            Return False
        End If
        If Len(strFirst) = 0 Or Len(strSecond) = 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Checks the SQL Server system tables for a table or object name, or for a column on it when
    ''' strFieldName is given. Any row found means True. Any exception, including a failed
    ''' connection, is swallowed and gives False, which callers cannot tell apart from the object
    ''' being absent.
    ''' </summary>
    Public Function CheckTableOrFieldInData(ByVal strConString As String, ByVal strTableName As String, Optional ByVal strFieldName As String = "") As Boolean
        Dim bResult As Boolean = False
        Try
            ' SysObjects is joined to SysColumns on the object ID, so the test is true only when
            ' the named column belongs to the named object.
            Dim strSelectStringFieldName As String = "SELECT SO.Name AS TableName, SC.Name AS FieldName FROM SysObjects AS SO INNER JOIN SysColumns AS SC ON SO.ID=SC.ID WHERE SO.Name='" & Replace(strTableName, "'", "''") & "' AND SC.Name='" & Replace(strFieldName, "'", "''") & "'"
            ' This query does not filter by object type, so a view or procedure with that name
            ' also returns True.
            Dim strSelectStringTableName As String = "SELECT * FROM SysObjects WHERE Name = '" & Replace(strTableName, "'", "''") & "'"
            Dim ds As New DataSet
            Dim strSelectString As String = ""
            Dim prm As New List(Of SqlParameter)
            If strFieldName = "" Then
                ds = clsDataAccess.ExecuteDataSet(strConString, strSelectStringTableName, 600, False, False)
            Else
                ds = clsDataAccess.ExecuteDataSet(strConString, strSelectStringFieldName, 600, False, False)
            End If
            If ds.Tables(0).Rows.Count > 0 Then
                bResult = True
            Else
                bResult = False
            End If
            ds.Clear()
        Catch ex As Exception
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Tests a connection string by opening it and running the sp_tables system procedure. It
    ''' returns True only when both steps succeed and False on any exception. The wait cursor is
    ''' shown for the duration and reset on both paths.
    ''' </summary>
    Public Function CheckDatabaseConnection(ByVal strConString As String) As Boolean
        Dim bResult As Boolean = False
        Cursor.Current = Cursors.WaitCursor
        Try
            Using conn As New SqlConnection(strConString)
            conn.Open()
            ' Running a command proves more than Open alone: the login must also be able to
            ' execute against the database.
            Dim cmd As New SqlCommand("sp_tables", conn)
            cmd.CommandType = CommandType.StoredProcedure
            Dim CDR As SqlDataReader = cmd.ExecuteReader
            conn.Close()
            bResult = True
            End Using
        Catch ex As Exception
            ' The cursor is reset inside the Catch as well, because the early Return skips the
            ' reset further down.
            Cursor.Current = Cursors.Default
            Return bResult
        End Try
        Cursor.Current = Cursors.Default
        Return bResult
    End Function

    ''' <summary>
    ''' Counts exact, case-sensitive matches of one character; for example "3~7~" with a tilde gives
    ''' 2. A Nothing word makes ToCharArray throw a NullReferenceException.
    ''' </summary>
    Public Function CharacterOccurance(ByVal word As String, ByVal letter As Char) As Integer
        Dim ch() As Char = word.ToCharArray
        Dim cnt As Integer = 0
        For Each x As Char In ch
            If x.Equals(letter) Then
                cnt += 1
            End If
        Next
        Return cnt
    End Function

    ''' <summary>
    ''' Returns the 1-based position of the first character of the trimmed strCode, searching from
    ''' intPos with a case-sensitive comparison. It returns 0 when the character is not found or
    ''' either string is empty. Example: "3~7~" with a tilde and intPos 3 returns 4. An intPos below
    ''' 1 makes InStr throw; FindCodeAtPosition always passes at least 1.
    ''' </summary>
    Public Function CodePosition(ByVal FindInStr As String, ByVal strCode As String, Optional ByVal intPos As Integer = 1) As Integer
        ' This routine returns the position at which a code is in the finding string.
        'Parameters
        '   FindInstr   String in which the code to be searched
        '   strCode     Code to find
        '   intPos      Which position code to find

        If CheckStrings(FindInStr, strCode) Then
            strCode = Left(Trim(strCode), 1)
            Return InStr(intPos, FindInStr, strCode, CompareMethod.Binary)
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Encodes the text as UTF-8 and gzip-compresses it in memory. An empty string still gives a
    ''' valid gzip stream holding zero bytes of content. A Nothing string makes GetBytes throw.
    ''' </summary>
    Public Function CompressData(ByVal strxml As String) As Byte()
        Dim s = strxml
        Dim enc = System.Text.Encoding.UTF8
        Dim line = enc.GetBytes(s) 'Get compress byte array.

        Dim ms = New System.IO.MemoryStream()
        Dim zipStream = New System.IO.Compression.GZipStream(ms, System.IO.Compression.CompressionMode.Compress)
        zipStream.Write(line, 0, line.Length)
        ' The gzip stream must be closed before ToArray, because closing writes the last
        ' compressed block and the gzip trailer. Closing it also closes the memory stream, but
        ' MemoryStream.ToArray still works after close.
        zipStream.Close()

        Dim compressedData = ms.ToArray() 'here we get the compressed bytes.
        ms.Dispose()
        Return compressedData
    End Function

    ''' <summary>
    ''' Custom-draw handler body for DevExpress grid column headers. It paints the header's border
    ''' and background in the header panel's back color, draws the caption, and draws the header's
    ''' inner elements while skipping the sort glyph. It then marks the event handled so the default
    ''' header is not drawn over it.
    ''' </summary>
    Public Sub DrawCustomBorderHeader(ByRef deView As DevExpress.XtraGrid.Views.Grid.GridView, ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.ColumnHeaderCustomDrawEventArgs)
        Try
            deView.Appearance.FixedLine.BackColor = Color.Transparent
            ' Header areas with no column are marked handled without drawing anything.
            If e.Column Is Nothing Then
                e.Handled = True
                Return
            End If
            Dim headerBrush As Brush
            Dim headerRect As Rectangle = e.Bounds
            ControlPaint.DrawBorder(e.Graphics, e.Bounds, deView.Appearance.HeaderPanel.BackColor, ButtonBorderStyle.Solid)
            ' Both gradient colors are the same header color, so the fill is a solid color in
            ' whatever gradient mode the column uses.
            headerBrush = e.Cache.GetGradientBrush(headerRect, deView.Appearance.HeaderPanel.BackColor, deView.Appearance.HeaderPanel.BackColor, e.Column.AppearanceHeader.GradientMode)
            headerRect.Inflate(0, 0)
            e.Graphics.FillRectangle(headerBrush, headerRect)
            ' The caption is drawn from the header's own info args, so it stays in the caption
            ' rectangle the grid has already computed.
            e.Appearance.DrawString(e.Cache, CType(e.Info, DevExpress.Utils.Drawing.HeaderObjectInfoArgs).Caption, CType(e.Info, DevExpress.Utils.Drawing.HeaderObjectInfoArgs).CaptionRect)
            For Each elementInfo As DevExpress.Utils.Drawing.DrawElementInfo In CType(e.Info, DevExpress.Utils.Drawing.HeaderObjectInfoArgs).InnerElements
                If TypeOf elementInfo.ElementInfo Is DevExpress.Utils.Drawing.SortedShapeObjectInfoArgs Then
                    ' The sort glyph is removed from the inner elements and the loop ends at once,
                    ' so the changed collection is not enumerated again. Elements listed after the
                    ' glyph are not drawn in this pass.
                    CType(e.Info, DevExpress.Utils.Drawing.HeaderObjectInfoArgs).InnerElements.Remove(elementInfo)
                    Exit For
                End If
                DevExpress.Utils.Drawing.ObjectPainter.DrawObject(e.Cache, elementInfo.ElementPainter, elementInfo.ElementInfo)
            Next
            e.Handled = True
        Catch ex As Exception
            ' Any error still marks the event handled, so the default painter does not draw this
            ' header.
            e.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' Implicit values count up from 1, and each explicit value restarts the count.
    ''' WindowsPrintOption is 101 and SelectCustomerOnStart jumps to 103, so 102 is unused; MLGUID =
    ''' 259 makes StockAging, eighteen members later, 277, as its note records. Adding a member
    ''' anywhere renumbers every implicit member after it up to the next explicit value.
    ''' </summary>
    Public Enum HTKey 'Search Based On Field ID Of Options
        DateUserDisplay = 1
        DateResult
        DateUserInput
        DateCurrent
        DateBookBegin
        FinancialYear
        DateFrom
        DateTo
        DateRptFrom
        DateRptTo
        DateRFrom
        DateRTo
        TimeRFrom
        TimeRTo
        DateExpFrom
        DateExpTo
        TimeUserInput
        ListSelect
        ListFrom
        ListWhere
        ListOrderBy
        CompanyName
        UserName
        UserID
        ComputerName
        ComputerID
        SessionID
        LastVoucher
        LastSerial
        LastDate
        MLCurrentLocation
        MLDefaultLocation
        MLLocationCode
        WarehouseID
        DBVersion
        LedCash
        LedDueFromCustomer
        LedSale
        LedPurchase
        LedPrepaidCard
        LedSaleReturn
        LedPurchaseReturn
        LedDiscountRecd
        LedComplimentarySale
        LedCreditCardReceivable
        LedDiscountAllowed
        LedCreditNoteIssue
        LedOpeningStock
        AppName
        DateDefaultCentury
        MLModifyLocation
        ConnectionString
        LastTransactionDate
        DatabaseName
        ServerName
        MLCurrentLocationName
        IMUserId
        IMUserPass
        LinkEmailid
        LinkEmailPass
        LinkIncomingServer
        LinkIncomingPort
        LinkOutgoingServer
        linkOutgoingPort
        LinkAuthentication
        MethodOfLink
        ServerLocation
        FTPUser
        FTPPass
        FTPHost
        FTPPort
        FTPAuthentication
        ExportPath
        ImportPath
        LinkUseSSL
        IsServer
        SystemName
        MLIsLinkActive
        GlobalOption
        DigitAfterDecimalRateAndAmount
        DigitAfterDecimalQty
        DigitAfterDecimalPercent
        AllowNegativeStock
        ReceiptVoucherOption
        ContraVoucherOption
        JournalVoucherOption
        PaymentVoucherOption
        PhysicalStockVoucher
        StockJournalVoucherOption
        PurchaseVoucherOption
        PurchaseReturnVoucherOption
        SaleVoucherOption
        SaleReturnVoucherOption
        StockTransferVoucherOption
        OpeningStockVoucherOption
        SaleOrderVoucherOption
        PurchaseOrderVoucherOption
        AllowNumericProductID
        AllowTransactionModificationAtOtherLocation
        POSPrintOption
        WindowsPrintOption
        SelectCustomerOnStart = 103
        VoucherOption
        UserFullName
        HoldTransactionName
        ServerDate
        DefaultScreen
        LoginMode
        StationID
        MainDateFormatID
        MainDateFormat
        MainDateSeperaterID
        MainDateSeperater
        MainDateInputFormat
        MainDateBillFormat
        MainDateDisplayFormat
        MainDateSqlFormat
        MainDateShortFormat
        MainTimeFormatId
        MaintimeFormat
        MainTimeDisplayFormat
        MainTimeInputFormat
        TimeUserDisplay
        DBAuthMode
        DBUserName
        DBPassWord
        BackUpPath
        BackupQuery
        MLReportLocation
        MLReportWarehouse
        MLReportLocationName
        MLReportWarehouseName
        StockReportOption
        AccLedger
        AccJournal
        AccTrialBalance
        AccDayBook
        PriceListID
        NoOfUser
        ApplicationType
        ApplicationDate
        IsActive
        MenuFilter
        ''' <summary>
        ''' MenuFilter is 144, so 145 is unused here; ChainStore restarts the count at 146.
        ''' </summary>
        ChainStore = 146
        AdvancedDataTools
        GraphicalReport
        ''' <summary>
        ''' GraphicalReport is 148, so 149 is unused.
        ''' </summary>
        SchemeAndCompaign = 150
        CustomerRelation
        PriceList
        AnalysisReport
        DaysLeft
        SoftwareEdition
        EditionMessage
        LicenseURL
        NumberCode
        ServerMachineName
        ReportName
        UseMultiUnit
        UseMultiUnitTransaction
        OrderAndChallanManagement
        TailoringAndAlteration
        ''' <summary>
        ''' TailoringAndAlteration is 164, so 165 is unused.
        ''' </summary>
        PivotReports = 166
        Language
        CustomerSentinel
        SalesManSentinel
        LessQtySentinel
        WeighingScaleSentinel = 180
        RateCalcCol
        DiscPriority
        MaintainLog
        LogSizeMax
        PrepaidOperationType
        TempLayoutStream
        MainDateTimeDisplayFormat
        AllowPrepaidInML
        ActivateScheme
        CurrencySymbol
        DateFromForEntry
        DateToForEntry
        DateRenumber
        ''' <summary>
        ''' DateRenumber is 193, so 194 to 203 are unused.
        ''' </summary>
        RepeatNarration = 204
        SMSURL
        ActivateSMS
        SMS_BSSale
        SMS_BSSaleReturn
        SMS_BSSaleOrder
        SMS_BSPurchase
        SMS_BSPurchaseReturn
        SMS_BSCash
        SMS_BSBank
        SMS_BSScheduleTime
        SMS_ASale
        SMS_APayment
        SMS_ARecdFromJobber
        SMS_APrepaid
        SMS_APrepaidSale
        SMS_CBDay
        SMS_CADay
        SMS_CScheduleTime
        AllowEntryInDemo
        ''' <summary>
        ''' AllowEntryInDemo is 223, so 224 to 226 are unused.
        ''' </summary>
        ListStyle = 227
        DisplayReportOfCurrentOperator
        Field1CaptionProductMaster
        Field1InputIDProductMaster
        Field1ListIDProductMaster
        Field2CaptionProductMaster
        Field2InputIDProductMaster
        Field2ListIDProductMaster
        Field3CaptionProductMaster
        Field3InputIDProductMaster
        Field3ListIDProductMaster
        Field4CaptionProductMaster
        Field4InputIDProductMaster
        Field4ListIDProductMaster
        Field5CaptionProductMaster
        Field5InputIDProductMaster
        Field5ListIDProductMaster
        Field6CaptionProductMaster
        Field6InputIDProductMaster
        Field6ListIDProductMaster
        Field7CaptionProductMaster
        Field7InputIDProductMaster
        Field7ListIDProductMaster
        Field8CaptionProductMaster
        Field8InputIDProductMaster
        Field8ListIDProductMaster
        Field9CaptionProductMaster
        Field9InputIDProductMaster
        Field9ListIDProductMaster
        Field10CaptionProductMaster
        Field10InputIDProductMaster
        Field10ListIDProductMaster
        ''' <summary>
        ''' Field10ListIDProductMaster is 258, so MLGUID follows it directly without a gap.
        ''' </summary>
        MLGUID = 259
        RestrictSalePrice
        DateRptFromTemp
        DateRptToTemp
        AllowOfflineMasterModificationAtBranch
        PreAllocationOfBills
        MethodOfEntry
        LineNarration
        InfoOnProductSelect
        StockValueFrom
        BGMenu
        BGTouchLogin
        BGNormalLogin
        AddColumnInReport
        ConditionalFormattingInReport
        InterestCalculationInReport
        DigitAfterDecimalTax
        ContainerManagement
        StockAging 'Code: 277
        AllowZeroRateEntry
        AutoOpenDeliveryDetail
        ChangeInputText
        PrepaidCardValidity
        Check8DigitCode
        ButtonStyle
        PValueCalcOn
        RandomPOSPrintOption
        RandomVoucherOption
        OrderAndInvoiceLink
        ShowImageInReport
        BatchID
        ScaleInputFormat
        ScaleInputCodeStart
        ScaleInputUPCEANLen
        ScaleInputProductIDLen
        ScaleInputUDCLen
        ScaleInputWeightStart
        ScaleInputWeightLen
        ScaleInputRateStart
        ScaleInputRateLen
        ScaleInputAmtStart
        ScaleInputAmtLen
    End Enum

    ''' <summary>
    ''' Numbered from Add = 1 to PostDays = 10 with no gaps; DesignationID is 8 and BackDays is 9.
    ''' </summary>
    Public Enum HTUserRights
        'UserID (Y/N)
        Add = 1
        Modify
        Delete
        Yes
        No
        View
        Print

        'Designation ID
        DesignationID

        'BackDays/PostDays
        BackDays
        PostDays

    End Enum

#Region "ExportImport"
    ''' <summary>
    ''' Starts at 0, so RateChange is 3. PhysicalStock jumps to 6, leaving 4 and 5 unused.
    ''' CustomerMaster is 18, so 19 is unused, and SaleRestaurant is 20, so 21 is unused.
    ''' RecdFromCustomer restarts at 22 and WorkOrder ends at 31. The same names carry different
    ''' numbers in TransactionEntry and VoucherType.
    ''' </summary>
    Public Enum MLExportImportDataType
        AccountingVoucher
        OpeningVoucherAccounts
        CustomerService
        RateChange
        PhysicalStock = 6
        StockJournal
        Purchase
        PurchaseReturn
        Sale
        SaleReturn
        StockTransfer
        OpeningStock
        SaleOrder
        PurchaseOrder
        InventoryMaster
        AccountMaster
        CustomerMaster
        SaleRestaurant = 20
        RecdFromCustomer = 22
        IssueToJobber
        RecdFromJobber
        IssueToCustomer
        PurchaseChallan
        PurchaseChallanReturn
        SaleChallan
        SaleChallanReturn
        StockTransferOrder
        WorkOrder
    End Enum
#End Region

    ''' <summary>
    ''' Starts at 0; ResetDefaultLayout is 79 and WithBalance jumps to 81, so 80 is unused.
    ''' </summary>
    Public Enum ReportFunction
        Detail
        Summary
        Expand
        Collapse
        Print
        SaveView
        LoadView
        Options
        Location
        Warehouse
        OtherReport
        ItemDetail
        ItemSummary
        SelectAccount
        SelectGroup
        LedgerSelect
        TrialBalanceSelect
        BestFit
        PaymentReport
        TaxSummary
        TaxPurchase
        TaxSale
        CustomerStatement
        CustomerBarcode
        AccountConfirmation
        PaymentReminder
        CustomerBarcodeDesigner
        DefaultView
        Adjusted
        Unadjusted
        Both
        Transfer
        BarcodePrint
        ProductDiagnostic
        ScanProduct
        Analysis
        Collection
        MOPSummary
        SalesReport
        StockReport
        Chart
        SaveChartLayout
        LoadChartLayout
        DefaultChartLayout
        TopBottomNumber
        Quantity
        Amount
        Top
        Bottom
        ReNumber
        NoOfDay
        NotYetSold
        NotSold
        Purchase
        Sale
        Stock
        Delete
        AlternateQty
        ActualQty
        OpenPivot
        Adjust
        Accounts
        Inv_MOP
        Inv_Acc
        Discripancy
        Optimize
        Open
        Recipe
        ConsumptionDetail
        IncludeSale
        COGS
        TotalCost
        DeliveryDate
        VoucherDate
        SaveFile
        SaleReturn
        PurchaseReturn
        Aging
        SetAge
        ResetDefaultLayout
        WithBalance = 81
        WithOutBalance
        BothBalance
        SelectCard
        PrintStatement
        Reconciliation
        RefreshData
        WalkIns
        Periodicity
        Search
        TradingAccount
        Formatting
        AddColumn
        ROQEntry
        Interest
        TaxName
        TaxLedger
        SelectUser
        PaymentReminderBR
        PurchaseOrder
        SwapVoucher
        LedgerPrint
        DailyReport
        BillSize
        PriceRange
        ReportParameter
        ExcludeColumns
        CoveringLetter
    End Enum

#Region "List Of Constant"
    Public GLOBAL_rngCellRange As CellRange
    ''' <summary>
    ''' An untyped table shared across the application; keys and values are Object, so readers must
    ''' cast what they take out.
    ''' </summary>
    Public LD_HashTable As New Hashtable
#End Region

    ''' <summary>
    ''' A COM Scripting FileSystemObject created when the module is first used and shared by every
    ''' caller.
    ''' </summary>
    Public fsoFile As New Scripting.FileSystemObject

    Public GLOBAL_fntFontName As Font
    Public GLOBAL_iListWidth As Integer = 135

    ''' <summary>
    ''' Nothing until a caller assigns or ReDims it.
    ''' </summary>
    Public GLOBAL_arrColWidth() As Integer

#Region "Enums From Option Data"

    ''' <summary>
    ''' Every member has an explicit value, so reordering members does not change any number.
    ''' Several names at the end alias earlier values; for example Impact_OPOS equals DOS (212) and
    ''' HomeDeliveryMode equals FoodTag_HD (763). Because of such aliases, ToString on a shared
    ''' value may return either name.
    ''' </summary>
    Public Enum OptionResult
        ''' <summary>
        ''' False, True and the other keyword names are bracketed so they can be used as member
        ''' names.
        ''' </summary>
        [False] = 0
        [True] = 1
        Yearly = 17
        Monthly = 18
        Daily = 19
        Yes = 57
        No = 58
        Ask = 59
        POS = 60
        Windows = 61
        Product = 62
        Customer = 63
        Max = 64
        Min = 65
        Both = 66
        Standard = 67
        Higher = 68
        Lower = 69
        MRP1 = 70
        SP = 71
        Purchase = 72
        Production = 73
        StockTransfer = 74
        ComputerStock = 75
        SalesReturn = 76
        None = 77
        Department = 78
        Group = 79
        SubGroup = 80
        Brand = 81
        Buy_X_Get_Y = 89
        Mix_N_Match_Unit_Price = 90
        Mix_N_Match_Percent_Off = 91
        Bill_Discount = 92
        Maximum_Value = 93
        Minimum_Value = 94
        Warn = 96
        [Stop] = 97
        ScanPOS = 98
        TableMode = 99
        QuickMode = 100
        HomeDelivery = 101
        Summary = 102
        Detail = 103
        Sale = 104
        Column = 105
        FRCode = 106
        UPCEAN = 107
        UserDefinedCode = 108
        Horizontal = 109
        Vertical = 110
        Alphabetically = 111
        BinLocation = 112
        Zero = 113
        One = 114
        Two = 115
        Three = 116
        Normal = 117
        Blink = 118
        Reverse = 119
        Blink_Reverse = 120
        Location = 121
        [Option] = 122
        All = 125
        Adjusted = 129
        Add = 133
        Less = 134
        [Single] = 135
        [Double] = 136
        ActualRate = 137
        AverageRate = 138
        LastRate = 139
        CostPrice = 140
        SalePrice = 141
        MRP = 142
        StockStatement = 143
        StockAnalysis = 144
        AllVoucher = 145
        DebitEntryOnly = 146
        CreditEntryOnly = 147
        [Default] = 151
        MatrixList1 = 152
        MatrixList2 = 153
        MatrixList3 = 154
        MatrixField1 = 155
        MatrixField2 = 156
        MatrixField3 = 157
        OnLine = 161
        OffLine = 162
        InventoryFinished = 164
        InventoryRaw = 165
        Stock = 208
        Supplier = 209
        Principalcompany = 210
        OPOS = 211
        DOS = 212
        [New] = 227
        Consumption = 235
        Shortage = 236
        Excess = 237
        Wastage = 238
        OnlyWithStock = 239
        Counter = 262
        PriceList = 263
        RestProduction = 264
        Sunday = 267
        Monday = 268
        Tuesday = 269
        Wednesday = 270
        Thursday = 271
        Friday = 272
        Saturday = 273
        Coupon_Cross_Promotion = 274
        DueDate = 276
        VoucherDate = 277
        Pending = 278
        OverDue = 279
        Debit = 280
        Credit = 281
        LedgerBreakup = 283
        PrintFormat_RAW = 284
        PrintFormat_TEXT = 285
        ChangePrice = 286
        Discount = 287
        DeleteRow = 288
        Sale_ScanPOS = 289
        Sale_TouchPOS = 290
        ActualQuantity = 291
        AlternateQuantity = 292
        Advanced = 313
        Classic = 314
        BelowCost = 315
        BelowSalePrice = 316
        AboveMRP = 317
        Quarterly = 318
        Weekly = 319
        HalfYearly = 320
        BiMonthly = 321
        MultipleMode = 324
        SingleMode = 325
        Inventory = 326
        Account = 327
        'For Changing of Option and Rate And Amt At Window Set Default value
        RateOrAmount = 328
        'Used in TransactionModification
        [Boolean] = 329
        [Date] = 330
        DateAndTime = 331
        [Integer] = 332
        Percent = 333
        Quantity = 334
        [String] = 335
        Time = 336
        Left = 337
        Right = 338
        Center = 339
        Sum = 340
        Average = 341
        Count = 342
        DataArea = 343
        ColumnArea = 344
        FilterArea = 345
        RowArea = 346
        Month30Days = 353
        Days365 = 354
        CalenderMonth = 355
        CalenderYear = 356
        Fixed = 357
        OnSaleValue = 358
        OnQty = 361
        PLUTUS = 364
        ProperCase = 365
        NoChange = 366
        SmartRID = 367
        Keyboard = 368
        SubMenu = 369
        PurchaseRate = 375
        PurchaseCost = 376
        List = 377
        NumPad = 378
        Main_Product = 379
        Combo_Match_1 = 380
        Combo_Match_2 = 381
        Combo_Match_3 = 382
        Combo_Match_4 = 383
        Combo = 384
        Product_Discount = 385
        Driver = 386
        MinimumCharges = 387
        RentByHour = 388
        RentByMin = 389
        ProductChildID = 390
        ProductID = 391
        Image = 392
        SaleRate = 393
        MRPCol = 394
        Voucher = 395
        Payment = 396
        Bottom = 397
        Top = 398
        Amount = 399
        TotalCost = 400
        CostOfGoodsSold = 401
        NotSold = 402
        NotYetSold = 403
        TaxName = 404
        TaxLedger = 405
        UnAdjusted = 406
        DayEndReport = 407
        AnalysisReport = 408
        DailyReport = 409
        Ledger = 410
        BillRef = 411
        PurchaseInvoice = 412
        SaleInvoice = 413
        Consolidated = 414
        IncludeInRate = 416
        ExcludeInRate = 417
        SmartCardDevice = 418
        HomeDeliveryMode4Cust = 419
        OnTop = 420
        WithItem = 421
        Card_Expiry_Date = 422
        Due_GreaterThan_Zero = 423
        Due_GreaterThan_Creditlimit = 424

        Crore_Lakh_Thousand = 428
        Billion_Million_Thousand = 429

        Set_1 = 430
        Set_2 = 431
        Set_3 = 432
        Set_4 = 433
        Set_5 = 434
        Set_6 = 435
        Set_7 = 436
        Set_8 = 437
        Set_9 = 438
        Set_10 = 439
        Scale = 440
        Blank = 442
        CostCenter = 443
        SalesPerson = 444

        Earnings = 461
        Deductions = 462
        Statutory_Deduction = 463
        Employers_PF_Contribution = 464
        Employers_ESI_Contribution = 465
        Loans_And_Advances = 466
        On_Attendance = 469
        On_Production = 470
        Computation = 471
        Flat_Rate = 472
        User_Defined = 473
        As_per_Calender = 474
        On_Current_Earning = 475
        On_Current_Deduction = 476
        On_Current_Subtotal = 477
        As_per_Formula = 478
        With_Pay = 479
        Without_Pay = 480
        Fortnight = 481
        FingerPrint = 482
        DailyAttendance = 483
        ChangeQty = 484

        OnTop_Name = 486
        OnTop_Code = 487
        WithItem_Name = 488
        WithItem_Code = 489

        Pickup = 652
        BeforePrint = 653
        AfterPrint = 654

        Unique = 655

        [AND] = 656
        [OR] = 657
        Mix_N_Match = 658
        Group_Owner = 659
        Guest = 660
        OnItem = 661

        Delivered = 662
        [In] = 663
        Out = 664
        ConsumptionAverage = 666
        APITwo = 667
        PurchaseChallanVoucher = 668
        RejectionOutVoucher = 669
        SaleChallanVoucher = 670
        RejectionInVoucher = 671
        StockTransferIndentVoucher = 672
        WorkOrderVoucher = 673
        Always = 674
        Arrived = 675
        CloseBatchOnly = 676
        CloseBatchAndPrint = 677
        Skip = 678
        Replace = 679
        'Resultant constants for POSAccountWise
        CustomerID = 681
        CardId = 682

        Prepared = 683
        OfficeWork = 684
        'For Tax report
        BillValue = 686
        ProductValue = 687

        'For Latest Price Reports
        Minutes_5 = 688
        Minutes_10 = 689
        Minutes_15 = 690
        Minutes_30 = 691
        Minutes_60 = 692

        AbsoluteVariation = 694
        Default_Pivot = 695
        Index = 696
        PercentOfColumn = 697
        PercentOfColumnGrandTotal = 698
        PercentOfGrandTotal = 699
        PercentOfRow = 700
        PercentOfRowGrandTotal = 701
        PercentVariation = 702
        RankInColumnLargestToSmallest = 703
        RankInColumnSmallestToLargest = 704
        RankInRowLargestToSmallest = 705
        RankInRowSmallestToLargest = 706

        Defined = 707
        DayAuditReport = 708
        LastClosedDayID = 709

        TouchPOSBillPrint = 710
        Prepaid = 711
        PrepaidSale = 712
        HDAssignDriver = 713
        HDDelivered = 714
        AccReceipt = 715
        AccDebitNote = 716
        AccCreditNote = 717

        'Pms Option
        PMSReservation = 718
        PMSCheckIn = 719
        PMSCheckOut = 720
        PMSReceipt = 721
        WithCreditLimit = 722

        VAT = 725
        Excise = 726
        ServiceTax = 727
        AsSurcharge = 728
        OnMRPValue = 729
        OnTaxableValue = 730

        QuikWallet = 731
        Momoe = 732
        Binge = 733

        'For ERP Machine
        SAP = 734
        TP1 = 735
        SunAccounting = 736

        CallerID = 738

        This_Week = 743
        Last_Week = 744

        OTPForSMSVerification = 745

        CRMPoints = 746

        MLLinkWithoutIP = 747

        'For CRM
        UseExistingChild = 749
        GenerateNewChild = 750

        SAP_CashSheet = 751
        CashSheet = 752

        MLCompareReportSales = 753

        FoodTag_HD = 763
        FoodTag_HD_Quick = 764
        FoodTag_HD_Table = 765
        FoodTag_HD_Table_Quick = 766
        FoodTag_KOTPrinter = 767
        FoodTag_BarcodePrinterDOS = 768

        ''' <summary>
        ''' From here on, most members reuse values defined above instead of adding new numbers.
        ''' </summary>
        Impact_OPOS = DOS
        HomeDeliveryMode = FoodTag_HD
        HomeDeliveryMode2 = FoodTag_HD_Quick
        HomeDeliveryMode3 = FoodTag_HD_Table
        HomeDeliveryMode4 = FoodTag_HD_Table_Quick
        Mode2 = QuickMode
        Mode55 = TableMode
        ThermalPrinter_CRW3600 = FoodTag_BarcodePrinterDOS
        VirtualPrinter = 769
        Tag = 770
        FromKOT2 = 771
        ItemCodeOther = 772
        OnModifier = 773
    End Enum

#End Region

    ''' <summary>
    ''' GetOptionData compares these numbers with the digits after the first five characters of each
    ''' XML element name. All values are explicit, so their order in the list does not matter;
    ''' Header1 and Header2 appear before Header with higher numbers.
    ''' </summary>
    Public Enum OptionID
        DefaultAccountID = 2
        DefaultWarehouseID = 105
        RoundingLimit = 144
        Menu3ID = 173
        MOP = 228
        EffectiveTime3 = 331
        PrintKOTCustInfo = 334
        PrintKOTCustAdd = 349
        PrintRunningTable = 374
        TIPMOP = 394
        TIPAccountID = 395
        Sales = 439
        AskBeforeSavingTransaction = 441
        PrintingType = 443  ' With Option Windows and POS
        AutoPrintTransaction = 445
        AutoPreviewTransaction = 447
        SalesOperationType = 452
        CreditSaleLimit = 454
        NoOfPerson = 456
        GeneratePointIfDiscountGiven = 458
        SelectCustomerAtPOS = 462
        AllowNegativeStock = 464
        PrintCoupon = 466
        Menu1ID = 468
        Menu = 469
        Menu2ID = 470
        PrintKOT = 472
        EffectiveTime1 = 474
        EffectiveTime2 = 475
        AuotFillLastPrice = 476
        AutoFillLastMatrix = 478
        SalePriceRO = 480

        TableSectionID = 482
        PrintSeparator = 484
        'Supplier specific purchase return
        SupplierSpecificPR = 486
        'Compare Physical Stock With
        ComparePhysicalStockWith = 488
        'Physical stock input category
        PhysicalStockInputCategory = 490

        'Deposit for prepaidcard
        CardDeposit = 492
        CardValidity = 493

        'Purchase rate and purchase cost as rate of purchase and purchase return
        Purchase = 494
        PurchaseReturn = 496

        DefaultPriceList = 508

        'Cust Statement Address
        CustStatementFormat = 559

        PrintOnRefund = 561
        NumericProductID = 574
        MethodOfCommunication = 576
        AllowTransactionModificationAtOtherLocation = 578
        'Consolidate Voucher to Account
        ConsolidateSaleVchToAccount = 580

        DigitAfterDecimalQty = 586

        PriceListSale = 600
        SkipTender = 601

        DisplayStockCol = 603
        DisplayStockTypeCol = 605
        DisplayWarehousecol = 607
        DisplaySalesPersonCol = 609
        DisplayMRPCol = 611
        DisplayAutoDiscCol = 613
        DisplayManualdiscCol = 615
        DisplayFinalDiscCol = 617
        DisplayTaxNameCol = 619
        DisplayTaxPercCol = 621
        DisplayTaxAmtCol = 623

        ActivatePrepaid = 625

        AutoRoundOff = 627

        AutoPrintBarcode = 629

        Receipt = 631
        Payment = 633
        Contra = 635
        Journal = 637

        Header1 = 656
        Header2 = 657

        Header = 648
        DocumentTitle = 649
        Footer = 650
        FormatFiles = 651
        PrintMultipleFormatPreview = 652
        NoOfCopy = 654
        PrintLogoFileName = 655

        Footer1 = 658
        Footer2 = 659

        PrintMemoTime = 660

        PrintDescription1Line = 662
        PrintItemCode = 664
        PrintItemCodeType = 666

        PrintItemizedDiscount = 668

        PrintItemizedTax = 670

        PrintItemRemarks = 672

        PrintMatrixDetail = 674

        PrintSubtotal = 678
        PrintExchangeTotal = 680
        PrintTenderAndReturnAmount = 682
        PrintMOPDetail = 684
        PrintNetSavingOnBill = 686
        PrintTaxAnalysis = 688
        PrintAmountInWord = 690

        PrintGatePass = 692

        PrintEarnedPoint = 694
        PrintTotalPoint = 696
        PrintCustomerName = 698
        PrintCardID = 700

        PrintCustomerAddress = 702
        PrintDeliverydetails = 704

        PrintOrderOfItem = 706
        PrintDecimalPlaceQty = 708
        PrintMemoIDBarcode = 710

        'TableNo On Coupon Print Option
        PrintTableNumber = 712

        PrintKOTNumberOnBill = 714

        PrintKOTHeading = 716

        PrintSeparatorOnKOT = 717
        PrintGroupingOn = 719
        PrintSeparatorOnGrouping = 721

        PrintDateTimeOnKOT = 723

        PrintMemoIDOnKOT = 725
        PrintCounterDetailOnCoupon = 727

        NoOfCols = 729
        NoOfLinesAfterPrint = 730

        CutPaperAfterPrint = 731

        OpenDrawer = 733

        PrintLogo = 735

        DisplayMode = 737

        BlinkRate = 739

        NoOfLines = 740
        TotalCharacter = 741
        DecimalInRate = 742

        PrintNumberOfCustomer = 744

        PrintMultipleFormatBarcode = 752

        SaleReturn = 754

        BarcodeHeader = 763
        BarcodeLogoFile = 764
        BarcodeFormatFile = 765
        BarcodeNoOfCopy = 766

        Opening = 769

        PrintHeaderOption = 783

        SaleOrder = 794

        AutoFillOrderDetail = 798

        OtherDiscountAccount = 800
        OtherChargesAccount = 802
        RoundOffAccount = 804
        SeparateEntryforOtherDiscAndChgs = 806

        DisplayPurchaseRateColumn = 810
        DisplaySaleRateColumn = 812
        DisplayMRPValueColum = 814
        DisplayPurchaseValueColumn = 816
        DisplaySaleValueColumn = 818

        StockValuationMethod = 852
        StockValuationRate = 854
        StockReportType = 856
        EntryWiseBalance = 859
        IncludeOpeningBalance = 861
        MethodOfBalancing = 863
        PrintVoucherNo = 865
        FilterVoucher = 867
        BillWiseDetails = 869
        ShowCostCenter = 871
        ShowNarration = 873

        ScanField = 888
        PriceListPurchase = 890

        ' To check the Custumer is Expired or not
        Zero = 895
        One = 896
        Two = 897
        Three = 898
        Four = 899
        Five = 900
        Six = 901
        Seven = 902
        Eight = 903
        Nine = 904
        [Decimal] = 905
        AllowExpiredCard = 908
        PrintKOTLocal = 910
        CheckMaxQty = 912
        PrintDecimalQtyKOT = 914 'Decimal qty allowed in kot print
        PrintUnitKOT = 918
        PrintDecimalQtyCoupon = 916
        PrintUnitCoupon = 920

        UseMultiUnit = 922

        PrintVoidItem = 930
        PrintGrouping = 940
        ScanField4Pur = 943
        PrintDateTimeOnCoupon = 944
        PrintTableNumberOnCoupon = 946
        PromptForRegisterMode = 954
        FromDate = 957
        ToDate = 958

        UseDayOpenClose = 982

        PrintDecimalPlaceAmt = 984  'Amount digit
        AskForReservationOnFinish = 992

        'Shift option
        PrintShiftPOS = 1026
        PrintShiftKOT = 1028
        PrintShiftCoupon = 1030

        ShowInfoOnCustomerSelect = 1043
        ShowInfoAfterTender = 1045

        PrintItemCodeKOT = 1050
        PrintItemCodeCoupon = 1052

        PrintUnitPOS = 1054
        DefaultStockJournalType = 1056
        NewPriceOnRateChange = 1062
        PopulateChildRateChange = 1064
        DisplayCommissionPercent = 1066
        DisplayCommissionAmt = 1068
        DisplayCost = 1070
        DisplayMRP = 1072   ' Added here because it is not available in element but used in RateChange

        ExportToLocation = 1079
        IPPort = 1075
        ExportType = 1076
        ExportFolder = 1078
        CustomerSentinel = 1083
        SalesManSentinel = 1085 'checks the sale of salesman like stock
        LessQtySentinel = 1087 'acts as sentinel for the less quantity of purchase return
        WeighingScaleSentinel = 1089
        PrintWaitStaffKOT = 1101
        PrintWaitStaffCoupon = 1103
        DiscountPriority = 1110
        MaintainLog = 1112
        MaxLogLimit = 1114
        PrepaidCardDeposit = 1117
        PrepaidCardValidity = 1118
        CashDrawerCommand = 1121
        OrderHeader = 1124
        OrderFooter = 1125
        PrintReceiptAfterOrder = 1126
        CalculateDueDaysOn = 1128
        TypeOfBillToShow = 1130
        ShowPendingAmountType = 1132
        PrintCutOnGrouping = 1140
        PrintCheque = 1144
        FormatFileCheque = 1146
        PrintPendingOrder = 1149
        PrintModifierOnPendingOrder = 1151
        PrintItemRate = 1153
        PrintQuantity = 1155
        AskForServiceMode = 1159

        'Allow Back Date Insertion in Reconciliation
        AllowBackDateReconciliation = 1162

        ReportAsPerEntryDate = 1164
        PrintTicket = 1170
        TicketFormatFile = 1172
        PrintMultipleFormat4Ticket = 1173
        ActivatePrepaidInML = 1176
        PrintFormat = 1186
        CustomerExist = 1189
        MethodOfUpdateSale = 1193
        CalcCostFromRecipe = 1195
        PrintBarcodeOn = 1197
        Field1Caption = 1208
        Field2Caption = 1209
        Field3Caption = 1210
        Field4Caption = 1211
        Field5Caption = 1212
        Field6Caption = 1213
        Field7Caption = 1214
        Field8Caption = 1215
        Field9Caption = 1216
        Field10Caption = 1217
        Field1 = 1218
        Field2 = 1219
        Field3 = 1220
        Field4 = 1221
        Field5 = 1222
        Field6 = 1223
        Field7 = 1224
        Field8 = 1225
        Field9 = 1226
        Field10 = 1227
        RepeatNarration = 1228
        PrintLedgerClosingBalance = 1235
        VoucherCharges = 1237
        PromptForWaitStaff = 1257
        PrintDiscountPercentRate = 1259

        AllowReturnWithoutPurchase = 1261
        AllowReturnWithoutSale = 1263
        AllowEntryInDemo = 1265

        PrintSerialNumber = 1271
        ListStyle = 1273

        PrintSalesPerson = 1337

        ' Restrict Sale Price if Purchase rate > Sale rate
        RestrictSalePrice = 1339

        ' Enable Rate List Under Matrix
        MatrixList1 = 1341
        MatrixList2 = 1343
        MatrixList3 = 1345

        ' Enable Matrix Input
        MatrixField1 = 1347
        MatrixField2 = 1349
        MatrixField3 = 1351

        ' Create Memo ID for Challans and enable nav buttons on approve/ modify/ save
        PrintMemoID = 1354
        Print_YMD_inMemoID = 1356

        PrintUserName = 1358

        AllowOfflineMasterModificationAtBranch = 1366

        PreAllocationOfBills = 1368
        MethodOfEntry = 1370
        LineNarration = 1372
        InfoOnProductSelect = 1374
        ShowLineNarration = 1376

        StockValueFrom = 1380

        OtherChargesCol = 1385
        OtherDiscCol = 1387

        PrintNarration = 1501

        CheckPreviousChanges = 1511
        AutoFillChallanDetail = 1514

        AllowZeroRateEntry = 1516

        PrintTotalInVATAnalysis = 1520
        PrintTaxPercentInVATAnalysis = 1522

        SupplierCol = 1525

        AMField1 = 1533
        AMField2 = 1534
        AMField3 = 1535
        AMField4 = 1536
        AMField5 = 1537
        AMField6 = 1538
        AMField7 = 1539
        AMField8 = 1540
        AMField9 = 1541
        AMField10 = 1542

        CMField1 = 1543
        CMField2 = 1544
        CMField3 = 1545
        CMField4 = 1546
        CMField5 = 1547
        CMField6 = 1548
        CMField7 = 1549
        CMField8 = 1550
        CMField9 = 1551
        CMField10 = 1552

        PrintCreditInformation = 1553
        AutoOpenDeliveryDetail = 1555

        ShowSupplierInfo = 1577
        CouponHeader = 1579
        CouponFooter = 1580
        PrintCreditCardSlip = 1583
        ChangeInputText = 1585
        PrintPrepaidExpiryDate = 1587
        PrintMRP = 1589
        Check8DigitCode = 1591
        AutoFillIndentDetail = 1595
        ButtonStyle = 1601
        PValueCalcOn = 1603
        OrderAndInvoiceLink = 1616
        ShowImageInReport = 1618

        PrintItemCodeYN = 1622
        PrintRate = 1624
        PrintAmount = 1626

        'Print Disc, Chgs and Tax in a separate line
        PrintDiscChgsAndTAxIn2ndLine = 1632

        ScaleInputFormat = 1639
        AskReportParameter = 1640

        'Bill Rounded
        BillRoundOff = 1642
        BillRoundOffLimit = 1644

        SelectCustomerAtStart = 1653   'Filter Customer
        SalesTally = 1657
        SalesReturnTally = 1659
        VoucherExclude = 1661
        PrintLedgerBalance = 1664
        PrintStation = 1666
        PrintCurrDateTime = 1692
        OrderNoBarcode = 1696

        PrintDeliveryCoupon = 1694

        NoOfOrderCopies = 1698
        ConsolidateQty = 1702
        CheckPendingHomeDelivery = 1704
        AllowUserToLoginToOtherLocation = 1706
        OrderSelectionField = 1710
        PrintRateOnKOT = 1718
        PromptForSeat = 1722
        PromptForOrderTag = 1724

        'Card Status In Card Report
        CardStatus = 1728

        MethodOfInput = 1730
        PrintWarehouse = 1733
        OpeningDrawerBal = 1735
        ClosingDrawerBal = 1737
        PrintMOPCountingSlip = 1739
        PrintDeptAnalysis = 1741
        PrintHourlySales = 1743
        PrintDetail = 1745
        RemoveZeroEntry = 1747
        LMField1 = 1750
        LMField2 = 1751
        LMField3 = 1752
        LMField4 = 1753
        LMField5 = 1754
        LMField6 = 1755
        LMField7 = 1756
        LMField8 = 1757
        LMField9 = 1758
        LMField10 = 1759

        RemoteDataService = 1792
        Prompt4UDF = 1793
        DefaultRateType = 1795
        ShowReportWithCardSession = 1797

        'Option for Hold KOT condition
        UseHoldKOT = 1799

        PrintZeroModifier = 1801
        'Enables FQ item having 0 qty to print
        PrintZeroFQ = 1803

        Coupon4Package = 2146
        FormatFile4Package = 2148
        ApplyScheme = 2151
        CalcTaxWithoutDisc = 2168
        PrintPOSRemarkTag = 2170
        PrintModifierTag = 2172
        PrintFQTag = 2174
        PrintUserTag = 2176
        PrintDateTimeTag = 2178
        FoodTagHeading = 2180
        PrintMemoIDTag = 2181
        DecimalQtyTag = 2183
        PrintUnitTag = 2185
        PrintCodeTag = 2187
        PrintFoodTag = 2189
        DefaultStatusTransfer = 2192
        AllowExpiryProduct = 2198
        RoomReservation = 2200
        Payroll = 2202

        MoveTableKOT = 2209
        TrackInOut = 2211
        PrintRateOnCoupon = 2213

        AutoFillReturnProduct = 2215

        CalcVarianceAsPerRecipe = 2217

        KOTNoOfPax = 2222

        PromptZReport = 2224

        ApplySchemeSO = 2226

        ChangeIfDiscExist = 2231

        EnableChildInTouchPOS = 2249   'Touch Pos Option

        'Restricts the stock input
        StockOnChallanDate = 2251

        NarrationCol = 2257
        UDF1Col = 2259
        UDF2Col = 2261
        UDF3Col = 2263
        UDF4Col = 2265
        UDF5Col = 2267
        UDF6Col = 2269
        UDF7Col = 2271
        UDF8Col = 2273
        UDF9Col = 2275
        UDF10Col = 2277
        'Filter product on price list
        FilterProductOnPriceList = 2286
        CardTypeRange = 2288
        ShowNoOfVisit = 2289
        SmartCardLink4Green = 2292
        BreakfastStart = 2294
        LunchStart = 2295
        DinnerStart = 2296
        GroupingOn = 2297

        LineNarrationCol = 2305

        'Minimum bill amt that can be used for home delivery discount calc
        CheckMinBillAmt = 2310

        ApplyDelChgs = 2312
        ExcludeCardType = 2314

        'Consolidated item qty at pos
        ConsolidateItemQtyPOS = 2323

        PrintFQQtyKOT = 2325
        PrintFQQtyCoupon = 2327
        PrintFQQtyMemo = 2329

        HeaderFood = 2342
        HeaderDrink = 2343

        GenerateCRMPointOn = 2347

        TimeIntervalForSpa = 2357
        PrintMemoIDOnCoupon = 2361
        PrintKOTNumberOnKOT = 2377
        EnableChildInEntry = 2380  'Enable Child in Master Entry
        ChallanSentinel = 2385
        PromptTableNumber = 2386

        CustomerCardInputFormat = 2390
        DayStartTime = 2394
        UseUserLocation = 2395
        PrintProductNamePOS = 2397 'Printing Name Of Product
        PrintProductNameOtherPOS = 2399 'Printing Other Name Of Product
        PrintProductNameKOT = 2401 'Printing Name Of Product On KOT
        PrintProductNameOtherKOT = 2403 'Printing Other Name Of Product On KOT
        PrintProductNameCoupon = 2405 'Printing Name Of Product On Coupon
        PrintProductNameOtherCoupon = 2407 'Printing Other Name Of Product On Coupon
        PrintProductNameFoodTag = 2409 'Printing Product Name On Food Tag
        PrintProductNameOtherFoodTag = 2411 'Printing OtherProduct Name On Food Tag

        RestrictWarehouse = 2431 'Restricting warehouse

        OpenSimpleHDScreen = 2435 'open simple hd screen

        ActivateApproval = 2449
        CheckExistingRef = 2451 'Check Existing Reference
        SaleToPurchaseConversionMethod = 2496
        MaintainLogForMaster = 2506
        PrintCOGS = 2530

        PrintFoodTagOn = 2532

        ' Option values these print options are compared with (OptionResult's numbers).
        Y_One_N = OptionResult.Yes
        Y_Zero_N = OptionResult.No
        None = OptionResult.None
        UserDefined = OptionResult.[Option]
        PurchaseCost = OptionResult.PurchaseCost
        SellingPrice = OptionResult.SalePrice
        MRP = OptionResult.MRP
        DecimalPlace2 = OptionResult.Two
        DecimalPlace3 = OptionResult.Three
        DecimalPlace4 = 123
        ProductChildID = OptionResult.ProductChildID
        UPCEAN = OptionResult.UPCEAN
        UserDefinedCode = OptionResult.UserDefinedCode
        SingleLine = OptionResult.[Single]
        MultiLine = OptionResult.[Double]
    End Enum


    '<<<<<<<<<<<<<<<<<<<<<<< Enum from tblenTransEntry >>>>>>>>>>>>>>>>>>>>>>>>>
    '   Transactional Entry Enum
    '   Sales, Purchase, PhysicalStock, 
    '   StockJournal, Stocktransfer, Purchase 
    '   Order setc
    '**************************************************
    Public Enum TransactionEntry
        Purchase = 1
        PurchaseReturn
        Sale
        SaleReturn
        OpeningStock
        PurchaseOrder
        SaleOrder
        StockTransfer
        PhysicalStock
        StockJournal
        RecdFromCustomer
        IssueToJobber
        RecdFromJobber
        IssueToCustomer
        PurchaseChallan
        PurchaseChallanReturn
        SaleChallan
        SaleChallanReturn
        RateChange
        Prepaid
        Reconciliation
        ProductROQ
        StockTransferOrder
    End Enum

    ''' <summary>
    ''' Explicit values 264 to 266.
    ''' </summary>
    Public Enum PrepaidRecharge
        Fill = 264
        ReFill = 265
        Refund = 266
    End Enum

    ''' <summary>
    ''' Numbered from Contra = 1 to StockTransferOrder = 28 with no gaps.
    ''' </summary>
    Public Enum VoucherType
        Contra = 1
        DebitNote
        CreditNote
        Journal
        Receipt
        Payment
        PhysicalStock
        StockJournal
        PurchaseOrder
        Purchase
        PurchaseReturn
        SaleOrder
        Sale
        SaleReturn
        StockTransfer
        InventoryOpeningStock
        AccountOpening
        RecdFromCustomer
        IssueToJobber
        RecdFromJobber
        IssueToCustomer
        PurchaseChallan
        PurchaseChallanReturn
        SaleChallan
        SaleChallanReturn
        RateChange
        Prepaid
        StockTransferOrder
    End Enum

    ''' <summary>
    ''' Starts at 0, while Preview starts at 1, so members with matching names differ by one; for
    ''' example Prev_SalePreview is 9 but Preview.SalePreview is 10.
    ''' </summary>
    Public Enum PrevMode
        Prev_PurchasePreview
        Prev_PurchaseBarcode
        Prev_OpenigStockPreview
        Prev_OpenigStockBarcode
        Prev_StockJournalPreview
        Prev_StockJournalBarcode
        Prev_PurchaseOrderPreview
        Prev_PurchaseOrderBarcode
        Prev_PurchaseReturnPreview
        Prev_SalePreview
        Prev_SaleReturnPreview
        Prev_AccReceiptPreview
        Prev_AccPaymentPreview
        Prev_AccContraPreview
        Prev_AccJournalPreview
        Prev_SaleOrderPreview
        Prev_StockTransferPreview
        Prev_PhysicalStockPreview
        Prev_ProductInfoPreview
        Prev_CustomerInfoPreview
    End Enum

    ''' <summary>
    ''' Every member after the first is implicit, so the blank lines and comments below do not leave
    ''' gaps. ChequePreview is 38 and ReconciliationPreview is 39. Inserting a member anywhere
    ''' renumbers everything after it.
    ''' </summary>
    Public Enum Preview As Integer
        PurchasePreview = 1
        PurchaseBarcode
        OpenigStockPreview
        OpenigStockBarcode
        StockJournalPreview
        StockJournalBarcode
        PurchaseOrderPreview
        PurchaseOrderBarcode
        PurchaseReturnPreview
        SalePreview
        SaleReturnPreview
        AccReceiptPreview
        AccPaymentPreview
        AccContraPreview
        AccJournalPreview
        SaleOrderPreview
        StockTransferPreview
        PhysicalStockPreview
        ProductInfoPreview
        CustomerInfoPreview
        SelectedBarcode
        LedgerPrint
        PaymentReminderBR
        AccountConfirmation
        PaymentReminder
        CustomerStatement
        AccAccountOpeningPreview
        MenuPrinting
        RecipePrinting
        RecdFromCustomerPreview
        IssueToJobberPreview
        RecdFromJobberPreview
        ProductDiagnostic
        IssueToCustomerPreview
        RateChangePreview
        RateChangeBarcode
        RestSalePreview
        ChequePreview

        ReconciliationPreview

        PurchaseTicket
        PurchaseOrderTicket
        ReconciliationPreviewShowAll

        SaleChallanPreview
        SaleChallanReturnPreview
        PurchaseChallanPreview
        PurchaseChallanReturnPreview
        PurchaseChallanTicket
        PurchaseChallanBarcode
        StockTransferOrderPreview
        AccDebitNotePreview
        AccCreditNotePreview

        BulkEmail
        BulkPrint

        AttendanceVoucherPreview
        PayrollvoucherPreview
        PaySlip

        'PMS Start

        RoomReservation

        HotelBill
        HotelCheckInCard

        HotelBookingConfirmation
        HotelMoneyReceipt

        MOP_Summary
        Stock_Report
        Sale_Report
        Z_Report
        X_Report
        Day_End_Report_With_Group
        Day_End_Report_Without_Group
        Daily_Report
        Length_of_Seating
        Expiry_Report
        TripSheet

        SalePreviewPackage

        BulkPrintCustomer
        HotelOSStatement

        CoveringLetter

        WorkOrder
        CustomerDueService

        BulkEmailCustomer

        BulkEmailBillCustomer

        PriceListPrinting
        DayAuditReport
        CashSheet
        MLCompareReportSales
        AuditReport
        AuditReportForMaster

        SaleOrderApprovedPreview
        SaleOrderRejectedPreview
        PurchaseOrderApprovedPreview
        StockReplenishmentReport

        LocationWiseSalesReport
    End Enum

    '<<<<<<<<<<<<<<<<<<<<<<< Enum from tblenType >>>>>>>>>>>>>>>>>>>>>>>>>
    '==================================================
    '   Transaction Entry Types
    '==================================================
    Public Enum TypeOfInput
        NormalSale
        ComplimentarySale
        ManualSale
        ExchangeSale
        RestMenuItem
        RestModifierItem
        ForcedQuestionItem
        UnitBreakage
        CourseBreakage
        Production = 73
        Consumption = 235
        Shortage = 236
        Excess = 237
        Wastage = 238
        ScaleInput = 239
    End Enum

    ''' <summary>
    ''' CreateDateWhereCond maps Equals to NotEquals onto SQL operators; Range has no mapping there.
    ''' </summary>
    Public Enum Operators
        Equals = 0
        GreaterThan = 1
        LessThan = 2
        GreaterThanEquals = 3
        LessThanEquals = 4
        NotEquals = 5
        Range = 6
    End Enum

#Region " Enums Defined for used in Restaurant Keys in Generating XML for KOT "
    ''' <summary>
    ''' All members are implicit, running from LayoutId = 1 through isReserved = 40, CustomerID = 41
    ''' and UpdateDate = 67, to OldUseAmount = 83 with no gaps. Inserting a member before the end
    ''' shifts every later number.
    ''' </summary>
    Public Enum RestKey
        LayoutId = 1
        LayoutName
        MenuId
        MenuName
        ServerDate
        ServerTime
        ModifierId
        ModifierName
        TableId
        TableName
        VoucherId
        NumberSystem
        SelectCustomerAtPOS
        NoOfPerson
        PrintKOT
        PrintCoupon
        SalePriceRO
        RoundingLimit
        MOP
        ServerDateTime
        SalesOperationType
        MemoNo
        isdisplay
        KOTGroupOn
        TenderXML
        TableTag
        voucheridprefix
        TipAccountId
        SaleAccountId
        CreateLocation
        ModifyLocation
        ForLocation
        FixedLayout
        PromptforRegisterMode
        OldTenderXMl
        UseDayOpenClose
        ShiftName
        ShiftID
        isOldData
        isReserved
        'Do not change the order of the fields below;
        'if the KOT report needs any change,
        'add a new code at the end of this list
        CustomerID
        LinkCustomerID
        CustomerName
        SalesPersonID
        SalesPersonName
        ReservationSerialNumber
        ReservationCustID
        OpenFastQuick
        Warehouse
        RestProdNumberSystem
        RestProdVoucherID
        RestProdvoucheridprefix
        RestProdVoucherOption
        RestProdWindowsPrintOption
        ActivatePrepaidSystem
        OrderVoucherID
        LastCardID
        OldSaleOperationType
        ServiceModeID
        ServiceModeName
        SelectServiceModeAtStart
        CardDiscount
        PricelistID
        PricelistName
        DiscPriority
        SelectWaitStaffAtStart
        UpdateDate
        'Labels for Tag Printing
        RestMainNumberSystem
        RestMainVoucherID
        RestMainvoucheridprefix
        SplitTableName
        isSplitted
        NoOfSplit
        HoldTransactionName
        OpenFastTable
        OriginalRestMode
        TakingKOTDetail
        HoldSerialNumber
        ListOption
        isCustomerOpen
        DateTimeIn
        OldCardAmount
        OldUseAmount

    End Enum
#End Region

#Region "Enum And Macros for Hiding Rights for Controls"

    ''' <summary>
    ''' Starts at 0; TypeAlphabetWithNumber is 1 and TypeAlphabetWithNumberAndSpace is 10. These are
    ''' the only two values the character-filtering ReplaceFixedCharacters handles.
    ''' </summary>
    Public Enum iDataType
        TypeOnlyAlphabet
        TypeAlphabetWithNumber
        TypeAlphabetWithNumberAndSpecialCharacter
        TypeNumberWithoutDecimal
        TypeNumberWithOneDecimal
        TypeNumberWithTwoDecimal
        TypeNumberWithThreeDecimal
        TypeDate
        TypeString
        TypeNumber
        TypeAlphabetWithNumberAndSpace
        TypeAlphabetWithNumberAndSpaceAndSomeOtherChar
    End Enum

    ''' <summary>
    ''' None is 0, which is also the value of an unassigned variable of this type.
    ''' </summary>
    Public Enum EmailAttachmentType
        None = 0
        PDF = 1
        Excel = 2
        CSV = 3
        MHT = 4
        RTF = 5
        Text = 6
        Image = 7
    End Enum

#End Region

End Module
