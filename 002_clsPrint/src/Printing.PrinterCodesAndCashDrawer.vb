' Turns template text into printer output, drives a point-of-service cash drawer, and builds
' coupon text for printing. ConvertToPrinterCode finds command markers and passes the text between
' them to ChangeToAsciiCharacter, which turns comma-separated character codes into characters;
' ProductCoupon runs this on each coupon template before it fills in the placeholders.
' OpenCashDrawer first calls SetDeviceVariableForCashDrawer to put the station's drawer name in
' strTempCashDrawerName, then InitializeCashDrawer, which uses that name. CashDevice, CashDrawer
' and iOpenDrawer are kept between calls, and CloseCashDrawer clears CashDevice so the next
' InitializeCashDrawer builds a new instance.
Imports System.Net.Mail
Imports System.Drawing.Printing
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.IO.Path
Imports System.IO
Imports Microsoft.PointOfService


Partial Public Class Printing

#Region "Variable Declaration"

#End Region

#Region "Constant Declaration"


#End Region

    ''' <summary>
    ''' Returns a join fragment that aliases strTable as ST and matches its AccountID to
    ''' strOtherField; both values are pasted into the SQL text unchanged.
    ''' </summary>
    Private Function GetSQL(ByVal strTable As String, ByVal strOtherField As String) As String
        GetSQL = "INNER JOIN " & strTable & " AS ST ON ST.AccountID = " & strOtherField

    End Function

	''' <summary>
	''' Replaces each marked command with the characters its codes stand for and returns the whole
	''' text with the markers removed; text with no complete marker pair comes back unchanged.
	''' </summary>
	Private Function ConvertToPrinterCode(strConvertString As String) As String
		Dim lngStart As Long = 1
		Dim lngEnd As Long = 1
		Dim lngpos As Long = 1
		Dim strConvertedText As String
		Dim tempString As String = ""
		strConvertedText = ""
		ConvertToPrinterCode = ""

        Dim strProcessMessage As String = ""

		'as per the new format printing
		If InStr(1, strConvertString, Const_StartFontSetting) Then
			' The result was set to an empty string above, so text holding the font-setting marker
			' returns empty rather than unchanged.
			Exit Function

		End If

		' Each pass handles the first start marker and the first end marker and removes both, so
		' the next search finds the next pair; the loop stops once no start marker is left.
		Do
            lngpos = InStr(1, strConvertString, Const_StartCommand)
            lngStart = lngpos
            lngEnd = InStr(1, strConvertString, Const_EndCommand)
            If lngStart = 0 Or lngEnd = 0 Then
                tempString = strConvertString
                Exit Do
            Else
                ' The offsets treat the start marker as four characters long; with the start
                ' marker at position 3 and the end marker at 13, the codes are read from position
                ' 7 with length 13-1-6 = 6.
                strConvertedText = Mid(strConvertString, lngStart + 4, lngEnd - 1 - (lngStart + 3))

                strProcessMessage = ChangeToAsciiCharacter(strConvertedText)

                ' The rebuilt text keeps both markers around the converted characters, and the two
                ' single Replace calls below then remove only their first occurrence.
                tempString = Left(strConvertString, lngStart + 3) & strProcessMessage & Right(strConvertString, Len(strConvertString) - ((lngEnd - 1)))

                tempString = Replace(tempString, Const_StartCommand, "", 1, 1, CompareMethod.Binary)
                tempString = Replace(tempString, Const_EndCommand, "", 1, 1, CompareMethod.Binary)
                strProcessMessage = ""

                strConvertString = tempString
                lngStart = lngEnd + 1
                lngEnd = lngEnd + 1

            End If

		Loop While lngpos <> 0
		ConvertToPrinterCode = tempString

    End Function
	''' <summary>
	''' Reads strUser from left to right and, at each separator, converts the text since the
	''' previous separator with Val and Chr; text after the last separator is dropped, so "65,66,"
	''' gives "AB" but "65,66" gives "A".
	''' </summary>
	Public Function ChangeToAsciiCharacter(ByVal strUser As String, Optional ByVal strSeprator As String = ",", Optional ByVal bolRemoveLastSeprator As Boolean = True) As String
		Dim lngposStart As Long
		Dim lngposEnd As Long
		Dim intLen As Integer
		Dim strTemp As String = ""
		Dim strTempChar As String = ""

		lngposStart = 1
		Dim lngposTemp As Long = 1

		intLen = Len(strUser)

		For lngposEnd = lngposTemp To intLen
			If Mid(strUser, lngposEnd, 1) = strSeprator Then
				lngposTemp = lngposEnd
				Try
					' An empty or non-numeric piece becomes code 0; a code that Chr rejects makes
					' the whole result an empty string.
					strTempChar = Chr(Val(Mid(strUser, lngposStart, lngposTemp - lngposStart)))
				Catch ex As Exception
					Return ""
				End Try
				strTemp = strTemp & strTempChar
                lngposStart = lngposTemp + 1
			End If
		Next lngposEnd

		' This checks the converted result for a literal comma, whatever strSeprator is, and
		' removes it only when it is the last character, so codes "65,44," give "A".
		If bolRemoveLastSeprator Then
			lngposStart = InStrRev(strTemp, ",")
			lngposEnd = Len(strTemp)
			If lngposStart > 0 And lngposStart = lngposEnd Then
				strTemp = Left(strTemp, lngposStart - 1)
			End If
		End If
        Return strTemp

	End Function
    ''' <summary>
    ''' This does nothing while CashDevice is set, so the device and drawer objects are reused
    ''' across calls until CloseCashDrawer clears CashDevice; if no device has the name in
    ''' strTempCashDrawerName, CashDrawer is not assigned.
    ''' </summary>
    Public Sub InitializeCashDrawer()
        If CashDevice Is Nothing Then
            iOpenDrawer = 654
            POSEx = New PosExplorer()
            CashDevice = POSEx.GetDevice(Microsoft.PointOfService.DeviceType.CashDrawer, strTempCashDrawerName)

            If Not (CashDevice Is Nothing) Then
                CashDrawer = DirectCast(POSEx.CreateInstance(CashDevice), Microsoft.PointOfService.CashDrawer)
            End If
        End If
    End Sub
    ''' <summary>
    ''' This closes the drawer and clears only CashDevice; CashDrawer keeps its reference until
    ''' InitializeCashDrawer replaces it.
    ''' </summary>
    Public Sub CloseCashDrawer()
        If Not CashDrawer Is Nothing Then
            CashDrawer.Close()
            CashDevice = Nothing
        End If


    End Sub
#Region "SetDeviceVariableForCashDrawer"
    ''' <summary>
    ''' Looks up the cash drawer ID for the station in the cached rsStation table and the device row
    ''' in rsOPOS, and queries the database only when the cached device row is missing.
    ''' </summary>
    Public Sub SetDeviceVariableForCashDrawer(strConString As String, StationName As String)
        Dim rsData As DataSet
        Dim strSql As String = ""
        Dim rowsStation As DataRow()
        Dim rowsDevice As DataRow()
        Dim deviceID As Integer

        strTempCashDrawerName = ""
        Try

            ' Apostrophes are doubled because the DataTable.Select filter puts the name inside
            ' single quotes.
            rowsStation = rsStation.Tables(0).Select("StationName = '" & Replace(mdlStandard.ReplaceFixedCharacters(StationName, False, 0, False), "'", "''") & "'")

            deviceID = 0

            If rowsStation.Length > 0 Then

                ' A station that is not found keeps ID 0, so the rsOPOS lookup below only matches
                ' a row whose OPOSID is 0.
                deviceID = rowsStation(0)("CashDrawer")

            End If

            rowsDevice = rsOPOS.Tables(0).Select("OPOSID = " & deviceID)

            If rowsDevice.Length > 0 Then
                rsData = New DataSet
                rsData.Tables.Add(rowsDevice.CopyToDataTable)
            Else
                ' Fallback query on the master tables that joins the station's CashDrawer column
                ' to OPOSId, with a 600 second timeout.
                strSql = "Select OPOSName from OPOSMASTER O inner join STATIONMASTER S on S.CashDrawer=O.OPOSId Where S.StationName= N'" & Replace(mdlStandard.ReplaceFixedCharacters(StationName, False, 0, False), "'", "''") & "'"
                rsData = clsDataAccess.ExecuteDataSet(strConString, strSql, 600, False, False)
            End If

            ' strTempCashDrawerName is cleared first, so on failure no name from an earlier
            ' call stays in use.
            If rsData.Tables(0).Rows.Count > 0 Then
                strTempCashDrawerName = rsData.Tables(0).Rows(0)("OPOSName")
                Exit Sub

            Else

                log4net1.logger.Log(My.Resources.clsPrint.NoDevicefound & " '" & StationName & "'" & vbCrLf & My.Resources.clsPrint.PleaseCheckDeviceName, LogType.Errors)
            End If
        Catch ex As Exception
            log4net1.logger.Log(My.Resources.clsPrint.NoDevicefound & " '" & StationName & "'" & vbCrLf & My.Resources.clsPrint.PleaseCheckDeviceName, LogType.Errors)

        End Try
    End Sub
#End Region
    ''' <summary>
    ''' The drawer name is resolved again on every call, and "[None]" or an empty name ends the call
    ''' quietly; the drawer opens only when OpenCashDrawer is True and iOpenDrawer is not 58.
    ''' </summary>
    Public Sub OpenCashDrawer(strConString As String, StationName As String, OpenCashDrawer As Boolean)
        SetDeviceVariableForCashDrawer(strConString, StationName)

        If strTempCashDrawerName = "[None]" Or strTempCashDrawerName = "" Then
            Exit Sub

        End If

        If OpenCashDrawer Then
            InitializeCashDrawer()
            Try

                If iOpenDrawer = 58 Then
                    log4net1.logger.Log(My.Resources.clsPrint.ErrorCashDrawer, LogType.Message)
                Else
                    ' The drawer must be opened before it is claimed, and a claim already held is
                    ' reused; Claim waits up to 100 milliseconds.
                    If CashDrawer.Claimed = False Then
                        If CashDrawer.State = ControlState.Closed Then CashDrawer.Open()
                        CashDrawer.Claim(100)
                    End If
                    ' The device is enabled only for the OpenDrawer call and disabled right after
                    ' it, so it does not stay enabled between sales.
                    CashDrawer.DeviceEnabled = True
                    CashDrawer.OpenDrawer()
                    CashDrawer.DeviceEnabled = False
                End If
            Catch ex As Exception

                ' Other exceptions are logged as errors.
                If ex.Message.Contains("Failed to set property DeviceEnabled") Then
                    ' A failure to enable the device is logged at message level, not as an error.
                    log4net1.logger.Log(My.Resources.clsPrint.ErrorCashDrawer & " " & ex.Message, LogType.Message)
                Else
                    log4net1.logger.Log(My.Resources.clsPrint.ErrorCashDrawer & " " & ex.Message, LogType.Errors)
                End If
            End Try
        End If

    End Sub
	''' <summary>
	''' Returns strTemp1 with one block added for each row whose coupon file exists, repeated
	''' Quantity times; rows with an empty CouponFile or a missing file add nothing.
	''' </summary>
	Public Function ProductCoupon(ByVal rsTemp As DataSet, dblSerial As Double, strPrinterName As String, strStationName As String, iDeviceType As Integer, Optional strTemp1 As String = "") As String
		Dim iCount, iCounter, iPoints As Integer
		Dim strout As String
		iCount = 0
		iCounter = 1
		iPoints = 0
        strout = ""
        Dim strResult As String = ""
		With rsTemp.Tables(0)
			' Only the first row's ReprintOPT is checked, and any non-zero value returns strTemp1
			' without any coupons.
			If Val(.Rows(0).Item("ReprintOPT")) <> 0 Then
                Return strTemp1
            End If
            Do While iCount <= .Rows.Count - 1
                If .Rows(iCount).Item("CouponFile").ToString = "" Then
                    iCount = iCount + 1
                Else
                    ' Template files are read from the FormatFiles folder under ServerLocation.
                    strResult = ServerLocation.ToString & "FormatFiles\" & .Rows(iCount).Item("CouponFile").ToString
                    If File.Exists(strResult) Then
                        strout = My.Computer.FileSystem.ReadAllText(strResult)
                        iPoints = .Rows(iCount).Item("Quantity")
                        strout = ConvertToPrinterCode(strout)

                        ' IIf evaluates both Replace calls and keeps one: device type 212 gets the
                        ' OPOS tags removed, and every other type gets the OPOS command strings.
                        strout = IIf(iDeviceType <> 212, Replace(strout, "<OPOS_REFRESH>", OPOS_RefreshCommand, 1, -1, CompareMethod.Text), Replace(strout, "<OPOS_REFRESH>", "", 1, -1, CompareMethod.Text))
                        strout = IIf(iDeviceType <> 212, Replace(strout, "<OPOS_BOLD>", OPOS_FontBold, 1, -1, CompareMethod.Text), Replace(strout, "<OPOS_BOLD>", "", 1, -1, CompareMethod.Text))
                        strout = IIf(iDeviceType <> 212, Replace(strout, "<OPOS_RIGHT>", OPOS_RightAlign, 1, -1, CompareMethod.Text), Replace(strout, "<OPOS_RIGHT>", "", 1, -1, CompareMethod.Text))
                        strout = IIf(iDeviceType <> 212, Replace(strout, "<OPOS_CENTERALIGN>", OPOS_CenterAlign, 1, -1, CompareMethod.Text), Replace(strout, "<OPOS_CENTERALIGN>", "", 1, -1, CompareMethod.Text))
                        strout = IIf(iDeviceType <> 212, Replace(strout, "<OPOS_DOUBLE>", OPOS_FontDblWidth, 1, -1, CompareMethod.Text), Replace(strout, "<OPOS_DOUBLE>", "", 1, -1, CompareMethod.Text))
                        strout = IIf(iDeviceType <> 212, Replace(strout, "<OPOS_CUT>", OPOS_CutCommand, 1, -1, CompareMethod.Text), Replace(strout, "<OPOS_CUT>", "", 1, -1, CompareMethod.Text))
                        strout = Replace(strout, "<COMPANY_NAME>", .Rows(iCount).Item("Comp_Name"), 1, -1, CompareMethod.Text)
                        strout = Replace(strout, "<MEMO_NUMBER>", .Rows(iCount).Item("VchNumber"), 1, -1, CompareMethod.Text)
                        ' The date and the time both come from VoucherDate, using the formats
                        ' stored in HashTable4Print.
                        strout = Replace(strout, "<MEMO_DATE>", Format(.Rows(iCount).Item("VoucherDate"), HashTable4Print(Key.FormatDate)), 1, -1, CompareMethod.Text)
                        strout = Replace(strout, "<MEMO_TIME>", Format(.Rows(iCount).Item("VoucherDate"), HashTable4Print(Key.FormatTime)), 1, -1, CompareMethod.Text)
                        strout = Replace(strout, "<CUSTOMER_NAME>", .Rows(iCount).Item("Cu_Name"), 1, -1, CompareMethod.Text)
                        strout = Replace(strout, "<CUSTOMER_POINT>", .Rows(iCount).Item("Cu_TotalPoint"), 1, -1, CompareMethod.Text)
                        strTemp = ""
                        ' Copies after the first start with a line break and a cut command, so a
                        ' Quantity of 3 gives coupon, cut, coupon, cut, coupon; a Quantity of 0 or
                        ' less adds nothing. iCounter goes back to 1 so the next row starts its
                        ' count again.
                        While iCounter <= iPoints
                            strTemp = strTemp & IIf(iCounter > 1 And iCounter <= iPoints, vbCrLf & IIf(iDeviceType <> 212, OPOS_CutCommand, ConvertToPrinterCode(CutPaper_Cmd)).ToString, "").ToString & strout

                            iCounter = iCounter + 1
                            If iCounter > iPoints Then
                                iCounter = 1
                                Exit While
                            End If
                        End While

                        ' Coupons are added after any text the caller passed in strTemp1, in row
                        ' order.
                        strTemp1 = strTemp1 & strTemp
                    End If
                    iCount = iCount + 1
                    If iCount > .Rows.Count - 1 Then
                        Exit Do
                    End If
                End If
            Loop


        End With
        Return strTemp1
    End Function


End Class
