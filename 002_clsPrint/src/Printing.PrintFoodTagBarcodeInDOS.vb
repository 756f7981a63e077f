' Builds food-tag barcode labels for the unprinted lines of one sale and hands them to
' FoodTagBarcode together with the barcode printer file name set for the station. One batch of two
' queries returns the sale's detail lines and the station's printer file. Nothing is printed when
' either result is empty. The main loop takes a row as an item and folds the following rows that
' share its ModifierProductID into up to ten Modifier and ten FQ slots. It then adds one or more
' label rows, depending on the item's PrintTag. The delegates and enums declared beside it give
' call signatures and numbered constants for the partial Printing class.
Imports System.ServiceModel
Imports System.Linq
Imports System.Web.HttpUtility
Imports System.IO.Ports
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraEditors
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports DevExpress.XtraReports.Import

Partial Public Class Printing

    ''' <summary>
    ''' Signature that takes the connection, station, user, location and report date range. Its text
    ''' result comes back through the ByRef strReturnString, with iReturnType passed in beside it.
    ''' </summary>
    Public Delegate Sub MOPSummaryASync(ByVal strConString As String, _
                              ByVal StationName As String, _
                                ByVal ServerDate As String, _
                                ByVal UserID As Integer, _
                                ByVal MLReportLocation As Integer, _
                                ByVal MLDefaultLocation As Integer, _
                                ByVal DisplayReportOfCurrentOperator As Integer,
                                ByVal DateRptFrom As String,
                                ByVal DateRptTo As String,
                                 ByVal iReturnType As Integer, _
                             ByRef strReturnString As String)

  
#Region "Close Register"


    ''' <summary>
    ''' Signature that carries the sale serial in dblOutput, a KOT number and reprint, tag and
    ''' table-move flags. KOTData and strReturnString are ByRef, so a target can hand back both a
    ''' table and text.
    ''' </summary>
    Public Delegate Sub PrintKOTASync(ByVal dblOutput As Double, _
                              ByVal strConString As String, _
                                ByVal strStationName As String, _
                                ByVal POSPrintOption As String, _
                                ByVal VoucherOption As String, _
                                ByVal CreateLocation As Integer, _
                                 ByVal ModifyLocation As Integer, _
                                ByVal ForLocation As Integer, _
                                 ByVal MLDefaultLocation As Integer, _
                                  ByVal SalesOperationType As Integer, _
                                ByVal dblKOTNumber As Double, _
                                    ByVal bIsRePrint As Boolean, _
                                      ByVal ChangeSetting As Boolean, _
                                    ByVal bPrintTag As Boolean, _
                         ByVal bMoveTableKOT As Boolean, _
                               ByVal strOldTable As String,
                                 ByVal bDirectAccess As Boolean, _
                                ByRef KOTData As DataTable, _
                           ByVal iReturnType As Integer, _
                             ByRef strReturnString As String)

    ''' <summary>
    ''' Signature with only a serial, a connection string and a station name, and no ByRef result.
    ''' </summary>
    Public Delegate Sub IssueToCustomerPOSPrintASync(ByVal dblSerial As Double, ByVal strConString As String, ByVal stationname As String)

    Public Delegate Sub IssueToJobberPOSPrintASync(ByVal dblSerial As Double, ByVal strConString As String, ByVal stationname As String)

#End Region

    ''' <summary>
    ''' Signature that takes the serial and a TransactionEntry value, and returns text through the
    ''' ByRef strReturnString.
    ''' </summary>
    Public Delegate Sub InventoryVoucherPrintASync(ByVal dblSerialNumber As Double, _
                                ByVal iTransactionEntry As TransactionEntry, _
                                ByVal strConString As String, _
                                ByVal stationname As String, _
                                ByVal POSPrintOption As String, _
                                ByVal MainDateDisplayFormat As String, _
                                ByVal MlCurrentLocation As Integer, _
                                ByVal iReturnType As Integer, _
                                ByRef strReturnString As String)

    ''' <summary>
    ''' Signature that takes the serial number as a String rather than a Double, unlike the other
    ''' voucher signatures here.
    ''' </summary>
    Public Delegate Sub OrderPrintPOSPrintASync(ByVal strConString As String, _
                                ByVal stationName As String, _
                                ByVal strSerialNumber As String, _
                                ByVal MainDateBillFormat As String, _
                                ByVal MainTimeDisplayFormat As String, _
                                ByVal iReturnType As Integer, _
                                ByRef strReturnString As String)

    ''' <summary>
    ''' Signature with no ByRef result. The printer IDs arrive as a two-dimensional string array.
    ''' </summary>
    Public Delegate Sub PrintBarcodeLabelInDOSAsync(ByVal strTag As String, _
                                ByVal strConString As String, _
                                ByVal stationname As String, _
                                ByVal BarcodeFileName As String, _
                                ByVal PCIDArray As String(,))

    ''' <summary>
    ''' Signature that takes the decimal places for quantities and amounts, plus batch, location,
    ''' station and user IDs, and returns text through strReturnString.
    ''' </summary>
    Public Delegate Sub PrintCountingSlipASync(ByVal strconstring As String, _
                                ByVal StationName As String, _
                                ByVal MainDateDisplayFormat As String, _
                                ByVal MainTimeDisplayFormat As String, _
                                ByVal DigitAfterDecimalQty As Integer, _
                                ByVal DigitAfterDecimalRateANDAmount As Integer, _
                                ByVal VoucherDate As String, _
                                ByVal iLocatioId As Integer, _
                                ByVal iStaionID As Integer, _
                                ByVal strBatch As String, _
                                ByVal iUserId As Integer, _
                                ByVal ReportType As String, _
                                ByVal iReturnType As Integer, _
                                ByRef strReturnString As String)

    ''' <summary>
    ''' Signature that takes a card ID and serial, a detail flag and a date range, and returns text
    ''' through strReturnString.
    ''' </summary>
    Public Delegate Sub PrintCustStatementASync(ByVal strCardID As String, _
                                ByVal iCardSerial As Integer, _
                                ByVal strConString As String, _
                                ByVal StationName As String, _
                                ByVal MLCurrentLocation As String, _
                                ByVal IsDetail As Boolean, _
                                ByVal strFromDate As String, _
                                ByVal strToDate As String, _
                                ByVal iReturnType As Integer, _
                                ByRef strReturnString As String)

    ''' <summary>
    ''' Every member has an explicit number, so adding or reordering members never changes the value
    ''' of an existing one.
    ''' </summary>
    Private Enum Command As Integer
        Bold = 0
        Center = 1
        Left = 2
        Right = 3
        Normal = 4
        Cut = 5
        DoubleWidth = 6
        None = 7
        OpenDrawer = 8
        Barcode = 9
        Buzzer = 10
    End Enum

    ''' <summary>
    ''' The values run from 117 to 120 rather than from zero, so converting a member to Integer
    ''' gives those exact numbers.
    ''' </summary>
    Public Enum CustomerDisplay As Integer
        Normal = 117
        Blink = 118
        Reverse = 119
        BlinkReverse = 120
    End Enum

    Private Enum Key As Integer
        Header = 0
        Detail = 1
        Payment = 2
        FormatAmount = 3
        FormatTax = 4
        FormatTime = 5
        FormatDate = 6
        FormatQty = 7
        FormatKOTQty = 8
        Line = 9
        Star = 10
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, unlike Command and Key, so a value of 0 matches no member.
    ''' </summary>
    Public Enum LDKey As Integer
        iDisplayInRate = 1
        iBlinkType = 2
        strCustomerDisplay = 3
        iCDBlinkRate = 4
        iCDNoOfLines = 5
        iCDNoOfCharacter = 6
        strWelcomeNote = 7
        strFinishNote = 8
        strQtyFormat = 9
        strAmtFormat = 10
    End Enum

    ''' <summary>
    ''' dblOutput is matched against SaleHeader.SerialNumber. When lngKOTNumber is 0, every
    ''' unprinted line of the sale is taken; any other value limits the tags to that KOT.
    ''' </summary>
    Public Sub PrintFoodTagBarcodeInDOS(ByVal dblOutput As Double, ByVal lngKOTNumber As Long, ByVal strConString As String, ByVal StationName As String, ByVal POSPrintOption As String, ByVal VoucherOption As String)

        Dim strBarcodeFileName As String = ""
        Dim dtBarcodePrint As DataTable
        Dim drPrint As DataRow
        Dim i As Integer

        Dim ds As DataSet

        ' Only lines with IsPrinted = 0 are read. The inner joins drop any line that lacks a
        ' matching menu child, service mode, product, unit or user row. VchNumber adds a slash
        ' only after parts that are not empty: prefix A, empty YMD and number 15 give A/15.
        Dim strSQL As String = "SELECT H.HDSerial, SMM.ServiceModeName, H.TableName, H.DeliveryType, PM.ProductName, C.PrintTag, D.ProductID, D.ModifierProductID, D.Quantity, U.UnitName, PM.PrintName, PM.PrintNameOther, D.Remarks, H.VoucherDate, UM.UserName, LTRIM(RTRIM(H.VchIDPrefix + " & _
                               "(CASE WHEN LEN(H.VchIDPrefix) > 0 THEN '/' ELSE '' END) + H.VchIDYMD + " & _
                               "(CASE WHEN LEN(H.VchIDYMD) > 0 THEN '/' ELSE '' END) + CONVERT(VarChar, H.VchNumber))) AS VchNumber, D.SaleType " & _
                               "FROM SaleHeader AS H INNER JOIN SaleDetail AS D ON H.SerialNumber = D.SerialNumber " & _
                               "INNER JOIN RestMenuChild AS C ON D.MenuID = C.MenuID AND D.ModifierProductID = C.ProductID " & _
                               "INNER JOIN ServiceModeMaster AS SMM ON SMM.ServiceModeID = H.ServiceModeID " & _
                               "INNER JOIN ProductMaster AS PM ON PM.ProductID = D.ProductID " & _
                               "INNER JOIN UnitMaster AS U ON U.UnitID = PM.UnitID " & _
                               "INNER JOIN UserMaster AS UM ON UM.UserID = H.UserID " & _
                               "WHERE D.IsPrinted = 0 AND H.SerialNumber = " & dblOutput
        ' A KOT number of zero adds no filter, so lines from all KOTs of the sale are returned.
        If lngKOTNumber <> 0 Then
            strSQL = strSQL & " AND D.KOTNumber = " & lngKOTNumber
        End If
        ' The grouping loop below relies on this order. Each item row must be directly followed by
        ' the rows that share its ModifierProductID, in SrlNo order.
        strSQL = strSQL & " ORDER BY D.KOTNumber, D.ModifierProductID, D.SrlNo "
        ' The second statement comes back as Tables(1). Single quotes in the station name are
        ' doubled so the name stays inside the N'' literal.
        strSQL = strSQL & "; Select FileName From StationMaster AS S INNER JOIN BarcodePrinterMaster AS BPM ON S.BCPrinterID = BPM.BCPrinterID Where S.StationName=N'" & Replace(StationName, "'", "''") & "'"


        ' Both statements run in one call, and the code reads their results by position as
        ' Tables(0) and Tables(1).
        ds = clsDataAccess.ExecuteDataSet(strConString, strSQL, 600, False, False)

        If ds IsNot Nothing Then
            ' With no unprinted lines there is nothing to tag, so the method returns before any
            ' table is built.
            If ds.Tables(0).Rows.Count <= 0 Then Exit Sub

            ' Labels are built only when the station is linked to a barcode printer with a
            ' non-empty FileName; otherwise the method does nothing.
            If ds.Tables(1).Rows.Count > 0 AndAlso ds.Tables(1).Rows(0)("FileName") <> "" Then
                strBarcodeFileName = ds.Tables(1).Rows(0)("FileName")
                ' i is the shared cursor into Tables(0). Both the outer loop and the inner group
                ' scan move it forward.
                i = 0
                dtBarcodePrint = New DataTable

                ' Every column gets a default, so slots and fields left unfilled for a tag come
                ' out as empty text or zero instead of DBNull.
                dtBarcodePrint.Columns.Add(New DataColumn("BarcodeQty", GetType(Integer)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = 1
                dtBarcodePrint.Columns.Add(New DataColumn("HDSerial", GetType(Integer)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = 0
                dtBarcodePrint.Columns.Add(New DataColumn("ServiceMode", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("Mode", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("Table", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("ProductName", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("Quantity", GetType(Double)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = 0
                dtBarcodePrint.Columns.Add(New DataColumn("Unit", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("PrintName", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("PrintNameOther", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("ProductID", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                ' Ten modifier name slots, filled in order from rows whose SaleType is 5.
                dtBarcodePrint.Columns.Add(New DataColumn("Modifier1", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("Modifier2", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("Modifier3", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("Modifier4", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("Modifier5", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("Modifier6", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("Modifier7", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("Modifier8", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("Modifier9", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("Modifier10", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                ' Per-tag quantities that pair with Modifier1 to Modifier10 by number.
                dtBarcodePrint.Columns.Add(New DataColumn("ModifierQty1", GetType(Double)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = 0
                dtBarcodePrint.Columns.Add(New DataColumn("ModifierQty2", GetType(Double)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = 0
                dtBarcodePrint.Columns.Add(New DataColumn("ModifierQty3", GetType(Double)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = 0
                dtBarcodePrint.Columns.Add(New DataColumn("ModifierQty4", GetType(Double)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = 0
                dtBarcodePrint.Columns.Add(New DataColumn("ModifierQty5", GetType(Double)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = 0
                dtBarcodePrint.Columns.Add(New DataColumn("ModifierQty6", GetType(Double)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = 0
                dtBarcodePrint.Columns.Add(New DataColumn("ModifierQty7", GetType(Double)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = 0
                dtBarcodePrint.Columns.Add(New DataColumn("ModifierQty8", GetType(Double)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = 0
                dtBarcodePrint.Columns.Add(New DataColumn("ModifierQty9", GetType(Double)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = 0
                dtBarcodePrint.Columns.Add(New DataColumn("ModifierQty10", GetType(Double)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = 0
                ' Ten more name slots, filled from grouped rows whose SaleType is not 5.
                dtBarcodePrint.Columns.Add(New DataColumn("FQ1", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("FQ2", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("FQ3", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("FQ4", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("FQ5", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("FQ6", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("FQ7", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("FQ8", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("FQ9", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("FQ10", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                ' Per-tag quantities that pair with FQ1 to FQ10 by number.
                dtBarcodePrint.Columns.Add(New DataColumn("FQQty1", GetType(Double)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = 0
                dtBarcodePrint.Columns.Add(New DataColumn("FQQty2", GetType(Double)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = 0
                dtBarcodePrint.Columns.Add(New DataColumn("FQQty3", GetType(Double)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = 0
                dtBarcodePrint.Columns.Add(New DataColumn("FQQty4", GetType(Double)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = 0
                dtBarcodePrint.Columns.Add(New DataColumn("FQQty5", GetType(Double)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = 0
                dtBarcodePrint.Columns.Add(New DataColumn("FQQty6", GetType(Double)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = 0
                dtBarcodePrint.Columns.Add(New DataColumn("FQQty7", GetType(Double)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = 0
                dtBarcodePrint.Columns.Add(New DataColumn("FQQty8", GetType(Double)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = 0
                dtBarcodePrint.Columns.Add(New DataColumn("FQQty9", GetType(Double)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = 0
                dtBarcodePrint.Columns.Add(New DataColumn("FQQty10", GetType(Double)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = 0
                dtBarcodePrint.Columns.Add(New DataColumn("ItemRemarks", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("Date", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("Time", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                dtBarcodePrint.Columns.Add(New DataColumn("User", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""
                ' MemoID receives the formatted VchNumber built in the query.
                dtBarcodePrint.Columns.Add(New DataColumn("MemoID", GetType(String)))
                dtBarcodePrint.Columns(dtBarcodePrint.Columns.Count - 1).DefaultValue = ""

                ' Each pass handles one item row and the rows grouped under it, then adds zero or
                ' more label rows for that item.
                Do While i < ds.Tables(0).Rows.Count
                    drPrint = dtBarcodePrint.NewRow

                    ' BarcodeQty is always 1. Extra copies are added as separate rows further
                    ' down.
                    drPrint("BarcodeQty") = 1
                    drPrint("HDSerial") = ds.Tables(0).Rows(i)("HDSerial")
                    drPrint("ServiceMode") = ds.Tables(0).Rows(i)("ServiceModeName")
                    ' Mode comes from the TableName text. Quick Mode and Quick Order both map to
                    ' Quick Mode, and any name not listed here counts as Table Mode.
                    If ds.Tables(0).Rows(i)("TableName") = "Quick Mode" Or ds.Tables(0).Rows(i)("TableName") = "Quick Order" Then
                        drPrint("Mode") = "Quick Mode"
                    ElseIf ds.Tables(0).Rows(i)("TableName") = "Prepaid" Then
                        drPrint("Mode") = "Prepaid"
                    ElseIf ds.Tables(0).Rows(i)("TableName") = "Home Delivery" Then
                        ' For Home Delivery, a DeliveryType equal to OptionResult.Pickup prints as
                        ' PickUp, and any other type keeps Home Delivery.
                        If ds.Tables(0).Rows(i)("DeliveryType") = OptionResult.Pickup Then
                            drPrint("Mode") = "PickUp"
                        Else
                            drPrint("Mode") = "Home Delivery"
                        End If
                    Else
                        drPrint("Mode") = "Table Mode"
                    End If
                    ' Table keeps the raw TableName even when Mode is not Table Mode.
                    drPrint("Table") = ds.Tables(0).Rows(i)("TableName")
                    drPrint("ProductName") = ds.Tables(0).Rows(i)("ProductName")
                    drPrint("Unit") = ds.Tables(0).Rows(i)("UnitName")
                    drPrint("PrintName") = ds.Tables(0).Rows(i)("PrintName")
                    drPrint("PrintNameOther") = ds.Tables(0).Rows(i)("PrintNameOther")
                    drPrint("ProductID") = ds.Tables(0).Rows(i)("ProductID")
                    drPrint("ItemRemarks") = ds.Tables(0).Rows(i)("Remarks")
                    ' Date and Time both come from VoucherDate, formatted with the class-level
                    ' display formats.
                    drPrint("Date") = Format(ds.Tables(0).Rows(i)("VoucherDate"), MainDateDisplayFormat)
                    drPrint("Time") = Format(ds.Tables(0).Rows(i)("VoucherDate"), MainTimeDisplayFormat)
                    drPrint("User") = ds.Tables(0).Rows(i)("UserName")
                    drPrint("MemoID") = ds.Tables(0).Rows(i)("VchNumber")

                    ' The item's ModifierProductID is the key that ties the following rows to this
                    ' item.
                    Dim Modifier As String = ds.Tables(0).Rows(i)("ModifierProductID")
                    Dim j As Integer
                    ' j keeps the item row's index, because i moves on during the group scan.
                    ' Later PrintTag and Quantity checks read row j.
                    j = i
                    ' The scan runs only when the very next row shares the key; otherwise the item
                    ' has no grouped rows.
                    If i + 1 < ds.Tables(0).Rows.Count Then
                        If Modifier = ds.Tables(0).Rows(i + 1)("ModifierProductID") Then

                            ' Count fills the Modifier slots and ModCount fills the FQ slots, so
                            ' the two kinds are numbered apart from each other.
                            Dim Count As Integer = 1

                            Dim ModCount As Integer = 1
                            ' Move onto the first grouped row.
                            i = i + 1
                            Do While i < ds.Tables(0).Rows.Count
                                If Modifier <> ds.Tables(0).Rows(i)("ModifierProductID") Then
                                    Exit Do
                                Else
                                    ' A row whose ProductID equals its ModifierProductID is itself
                                    ' an item, so the scan stops and that row starts the next tag.
                                    If ds.Tables(0).Rows(i)("ProductID") = ds.Tables(0).Rows(i)("ModifierProductID") Then

                                        Exit Do
                                    Else
                                        ' Rows with SaleType 5 go to the Modifier slots, and all
                                        ' other grouped rows go to the FQ slots.
                                        If ds.Tables(0).Rows(i)("SaleType") = 5 Then
                                            ' Only ten slots exist. An eleventh grouped row of
                                            ' either kind still increases its counter but is not
                                            ' written to the tag.
                                            If dtBarcodePrint.Columns.Contains("Modifier" & Count) Then
                                            drPrint("Modifier" & Count) = ds.Tables(0).Rows(i)("ProductName")
                                            ' The quantity is per tag. If the item prints one tag
                                            ' per unit, the row's quantity is divided by the
                                            ' item's quantity: an item quantity of 2 with a
                                            ' modifier quantity of 4 gives 2 on each tag. With
                                            ' OnItem it is divided by 1, so the full 4 appears on
                                            ' the one tag.
                                            drPrint("ModifierQty" & Count) = ds.Tables(0).Rows(i)("Quantity") / IIf(ds.Tables(0).Rows(j)("PrintTag") = OptionResult.OnItem, 1, ds.Tables(0).Rows(j)("Quantity"))
                                            End If
                                            Count = Count + 1
                                        Else
                                            If dtBarcodePrint.Columns.Contains("FQ" & ModCount) Then
                                            drPrint("FQ" & ModCount) = ds.Tables(0).Rows(i)("ProductName")
                                            drPrint("FQQty" & ModCount) = ds.Tables(0).Rows(i)("Quantity") / IIf(ds.Tables(0).Rows(j)("PrintTag") = OptionResult.OnItem, 1, ds.Tables(0).Rows(j)("Quantity"))
                                            End If
                                            ModCount += 1
                                        End If
                                    End If
                                End If
                                ' Grouped rows that are written and rows skipped past the slot
                                ' limit both move the cursor forward.
                                i = i + 1
                            Loop
                            ' The scan leaves i on the first row outside the group. Stepping back
                            ' one means the outer i + 1 lands on that row, so it is not skipped.
                            i = i - 1
                        End If
                    End If
                    ' A PrintTag of No or False prints no tag for the item, although its grouped
                    ' rows were still consumed above.
                    If ds.Tables(0).Rows(j)("PrintTag") <> OptionResult.No AndAlso ds.Tables(0).Rows(j)("PrintTag") <> OptionResult.False Then
                        ' OnItem gives one tag that carries the item's full quantity.
                        If ds.Tables(0).Rows(j)("PrintTag") = OptionResult.OnItem Then
                            drPrint("Quantity") = ds.Tables(0).Rows(j)("Quantity")
                            dtBarcodePrint.Rows.Add(drPrint)
                        Else
                            ' Any other PrintTag gives one tag per unit, each showing quantity 1.
                            ' An item quantity of 3 gives three identical rows, and a quantity of
                            ' 0 gives none.
                            drPrint("Quantity") = 1
                            For Qty As Integer = 1 To ds.Tables(0).Rows(j)("Quantity")
                                If Qty = 1 Then
                                    dtBarcodePrint.Rows.Add(drPrint)
                                Else
                                    Dim newRow As DataRow
                                    newRow = dtBarcodePrint.NewRow()
                                    Dim currentRow As DataRow = dtBarcodePrint.Rows(dtBarcodePrint.Rows.Count - 1)
                                    ' Each extra copy clones the values of the row just added, so
                                    ' every copy carries the same modifiers and fields as the
                                    ' first.
                                    newRow.ItemArray = currentRow.ItemArray.Clone()
                                    dtBarcodePrint.Rows.Add(newRow)
                                End If
                            Next
                        End If
                    End If

                    i = i + 1
                Loop

                ' The finished table, the printer file name and the sale and KOT identifiers are
                ' passed on together to FoodTagBarcode.
                FoodTagBarcode(strConString, StationName, dtBarcodePrint, strBarcodeFileName, dblOutput, lngKOTNumber)

            End If
        End If

    End Sub

End Class
