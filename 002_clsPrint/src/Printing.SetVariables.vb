' Loads one station's printer device settings and print options into the Printing class's fields
' and its print hashtable. On the first call, or when ChangeSetting is True, one batched query
' refreshes the cached currency, redirect, device, station and location DataSets; later calls
' reuse those caches. The station's bill printer row is then taken from the cached device table,
' or queried directly, and its widths, flags and control command strings are copied into fields.
' Dozens of option values are then parsed from the two option strings, some with defaults when
' absent. Finally the sale type chooses the table names, and the KOT quantity format is stored
' through HashTableAddOrUpdate4Print.
#Region "Import"
Imports log4net
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraGrid
Imports C1.Win.C1FlexGrid
Imports DevExpress.XtraReports.UI
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports DevExpress.XtraReports.Design
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraReports.Native
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Security.Cryptography

Imports DevExpress.Printing.Core
Imports System.ServiceModel
Imports zxing
Imports System.Web.Script.Serialization
Imports Microsoft.VisualBasic.ApplicationServices
#End Region

Partial Public Class Printing


    ''' <summary>
    ''' ChangeSetting forces the caches to reload even if they are already filled. strSaleType picks
    ''' the table names stored for Header, Detail and Payment. POSPrintOption and VoucherOption are
    ''' opaque option strings that are only read through mdlStandard.GetOptionData.
    ''' </summary>
    Public Sub SetVariables(ByVal strConString As String, ByVal strStationName As String, ByVal POSPrintOption As String, ByVal VoucherOption As String, Optional ByVal ChangeSetting As Boolean = False, Optional ByVal strSaleType As String = "Sale")

        Dim rowBillPrinter() As DataRow
        Dim rowOpos16() As DataRow
        Dim iStationPrinterID As Integer
        Dim strPrintOption As String = ""
        Dim VoucherPrintOption As String = ""
        Dim rsTemp2 As DataSet
        Dim strTemp As String
        Dim strSafeStationName As String = ""

        ' Single quotes are doubled because the name is placed inside quoted literals in both the
        ' DataTable.Select filter and the fallback SQL text. An unescaped quote in a station name
        ' would break both expressions.
        If strStationName IsNot Nothing Then strSafeStationName = strStationName.Replace("'", "''")

        ' An empty or missing station cache forces the reload branch, so the first call always
        ' fills every cache whatever ChangeSetting says.
        If rsStation Is Nothing OrElse rsStation.Tables.Count = 0 Then
            ChangeSetting = True
        End If

        ' All five caches are rebuilt together, so they always come from the same database read.
        If ChangeSetting Then
            rsTemp2 = New DataSet
            strTemp = ""
            ' The five SELECTs run as one batch. The result tables come back in statement order,
            ' which is what the index-based copies below depend on. Reordering or inserting a
            ' statement would put the wrong table into each cache.
            strTemp = "SELECT * FROM CurrencyMaster"
            strTemp = strTemp & "; SELECT * FROM PrinterRedirectMaster"
            strTemp = strTemp & "; SELECT * FROM OPOSMaster"
            strTemp = strTemp & "; SELECT * FROM StationMaster"
            strTemp = strTemp & "; Select * from LocationMaster"
            rsTemp2 = clsDataAccess.ExecuteDataSet(strConString, strTemp, 600, False, False)
            rsCurrency = New DataSet
            rsRedirect = New DataSet
            rsOPOS = New DataSet
            rsStation = New DataSet
            rsLocation = New DataSet
            ' Each table is copied because a DataTable can belong to only one DataSet, and rsTemp2
            ' still owns the originals.
            rsCurrency.Tables.Add(rsTemp2.Tables(0).Copy)
            rsRedirect.Tables.Add(rsTemp2.Tables(1).Copy)
            rsOPOS.Tables.Add(rsTemp2.Tables(2).Copy)
            rsStation.Tables.Add(rsTemp2.Tables(3).Copy)
            rsLocation.Tables.Add(rsTemp2.Tables(4).Copy)

            'Get Main Digit After Decimal Point
            MainDigitAfterDecimalQty = Val(mdlStandard.GetOptionData(POSPrintOption, OptionID.PrintDecimalPlaceQty, False))
            ' The stored quantity option is offset by 113. The format table at the end maps 113 to
            ' "#0" and 115 to "#0.00", so subtracting 113 gives a digit count: a stored 115
            ' becomes 2. Values below 113, including 0 when the option is absent, are kept as they
            ' are.
            If MainDigitAfterDecimalQty >= 113 Then MainDigitAfterDecimalQty -= 113
            MainDigitAfterDecimalRateANDAmount = Val(mdlStandard.GetOptionData(POSPrintOption, OptionID.PrintDecimalPlaceAmt, False))
            ' The same 113 offset applies to the amount option. For example, a stored 114 gives 1
            ' digit after the decimal point.
            If MainDigitAfterDecimalRateANDAmount >= 113 Then MainDigitAfterDecimalRateANDAmount -= 113
            ' Percent and tax precision are fixed here and do not come from any option.
            MainDigitAfterDecimalPercent = 2
            MainDigitAfterDecimalTax = 3

        End If

        ' The station is matched by name in the cached StationMaster table. If no row matches,
        ' iStationPrinterID stays 0 and the device lookup below runs with OPOSID 0.
        rowBillPrinter = rsStation.Tables(0).Select("StationName = " & "'" & strSafeStationName & "'")
        If rowBillPrinter.Length > 0 Then iStationPrinterID = rowBillPrinter(0)("BillPrinter")
        ' The cached device table is tried first, to avoid a database round trip. CopyToDataTable
        ' needs at least one row, which is why it runs only inside the Length > 0 branch.
        rowOpos16 = rsOPOS.Tables(0).Select("OPOSID = " & iStationPrinterID)
        If rowOpos16.Length > 0 Then
            ds1 = New DataSet
            ds1.Tables.Add(rowOpos16.CopyToDataTable)
        Else
            ' This fallback goes to the database with a subquery on StationMaster, using the N
            ' prefix for a Unicode literal. It covers a device missing from the cache, for example
            ' one added after the caches were loaded without ChangeSetting. strDevice keeps the
            ' query text in a field.
            strDevice = "SELECT * FROM OPOSMaster WHERE OPOSID IN (SELECT BillPrinter FROM StationMaster WHERE StationName=N'" & strSafeStationName & "')"
            ds1 = clsDataAccess.ExecuteDataSet(strConString, strDevice, 600, False, False)
        End If

        'Printer Settings
        With ds1.Tables.Item(0)
            ' Everything below reads Rows(0), so the station's bill printer must resolve to at
            ' least one OPOSMaster row. On an empty table, Rows(0) raises an exception. Each
            ' column is assigned straight into a typed field, so a DBNull value in any of these
            ' columns fails the conversion.
            strTempPrinterName = .Rows(0).Item("OPOSName").ToString
            iBillPrinterID = .Rows(0).Item("OPOSID")
            iCol = .Rows(0).Item("PNoOfCols")
            iCondensedCol = .Rows(0).Item("NoOfColsCondense")
            bCutPaper = .Rows(0).Item("PCutPaperAfterPrint")
            iOpenDrawer = .Rows(0).Item("OpenDrawer")
            bPrintLogo = .Rows(0).Item("PrintLogo")
            iNoOfCopies = .Rows(0).Item("NumberOfCopy")
            iNoOfLinesAfterPrint = .Rows(0).Item("PNoOfLinesAfterPrint")
            iNoOfLinesBeforePrint = .Rows(0).Item("PNoOfLinesBeforePrint")
            iDisplayMode = .Rows(0).Item("LDDisplayMode")
            iBlinkRate = .Rows(0).Item("LDBlinkRate")
            iTotalNoOfLines = .Rows(0).Item("LDNoOfLine")
            iTotalNoOfCharacter = .Rows(0).Item("LDNoOfCharacter")
            iDeviceType = .Rows(0).Item("DriverType")
            strHTMLCSSStyle = .Rows(0).Item("HTMLCSSStyle")
            iDevicePort = .Rows(0).Item("DevicePort")


            ' Condensed command strings are loaded only when the device declares a nonzero
            ' condensed column count. Otherwise they are set to empty so that the width switch
            ' below cannot happen.
            If iCondensedCol <> 0 Then
                Condensed_Cmd = .Rows(0).Item("CondenseNormal")
                Condensed_Bold = .Rows(0).Item("CondenseBold")
            Else
                Condensed_Cmd = ""
                Condensed_Bold = ""
            End If

            Normal_Cmd = .Rows(0).Item("StandardNormal")

            Bold_Cmd = .Rows(0).Item("StandardBold")
            CutPaper_Cmd = .Rows(0).Item("CutCommand")
            Buzzer_Cmd = .Rows(0).Item("BuzzerCommand")
            CenterAllign_Cmd = .Rows(0).Item("CenterAlign")
            LeftAllignNormal_Cmd = .Rows(0).Item("LeftAlign")
            BigFont_Cmd = .Rows(0).Item("DblWidthBold")
            OpenDrawer_Cmd = .Rows(0).Item("CashDrawerCommand")
            Barcode_Cmd = .Rows(0).Item("BarcodeCommand")
        End With

        ' The line width becomes the condensed column count only when a condensed command actually
        ' exists. Example: with PNoOfCols 42, NoOfColsCondense 56 and a non-empty CondenseNormal,
        ' iCol ends as 56. If CondenseNormal is empty, iCol stays 42 even though the count is
        ' nonzero.
        If Condensed_Cmd <> "" Then iCol = iCondensedCol
        ' strPrintOption is the same string as POSPrintOption, so the later reads from
        ' POSPrintOption and from strPrintOption look in the same option set.
        strPrintOption = POSPrintOption
        VoucherPrintOption = VoucherOption


        ' Each numeric option is parsed with Val, which gives 0 for empty or non-numeric text. An
        ' option that is absent from the string therefore reads as 0 unless a default is applied
        ' afterwards.
        iTime = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintMemoTime, False))
        iMatrixDetail = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintMatrixDetail, False))
        iPrintShortDetail = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintDescription1Line, False))
        iItemRemarks = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintItemRemarks, False))
        iAmtInWords = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintAmountInWord, False))
        iTenderANDReturn = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintTenderAndReturnAmount, False))
        iNetSavingBill = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintNetSavingOnBill, False))
        iTaxAnalysis = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintTaxAnalysis, False))

        iTotalInTaxAnalysis = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintTotalInVATAnalysis, False))
        iTaxPercentInTaxAnalysis = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintTaxPercentInVATAnalysis, False))

        iGatePass = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintGatePass, False))
        iDeliveryDetail = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintDeliverydetails, False))
        iCustomerName = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintCustomerName, False))
        iCustomerCardNo = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintCardID, False))
        iCustomerAddr = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintCustomerAddress, False))
        iCustomerEarnedPoint = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintEarnedPoint, False))
        iCustomerTotalPoints = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintTotalPoint, False))
        iMemoIDBarCode = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintMemoIDBarcode, False))
        iOrderNoBarCode = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.OrderNoBarcode, False))
        iPrintMemoIDOnKOT = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintMemoIDOnKOT, False))
        iPrintMemoIDOnCoupon = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintMemoIDOnCoupon, False))
        iPrintTableNo = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintTableNumber, False))
        iPrintKOTNumber = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintKOTNumberOnBill, False))
        iPrintKOTNumberOnKOT = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintKOTNumberOnKOT, False))
        iPrintNoOfCustomer = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintNumberOfCustomer, False))
        iPrintKOTDateTime = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintDateTimeOnKOT, False))
        ' Delivery coupon and package coupon flags come from the voucher option string, not the
        ' print option string.
        iPrintDeliveryCoupon = Val(mdlStandard.GetOptionData(VoucherPrintOption, OptionID.PrintDeliveryCoupon, False))
        iPrintCoupon4Packages = Val(mdlStandard.GetOptionData(VoucherPrintOption, OptionID.Coupon4Package, False))
        iPrintSeparator = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintSeparator, False))
        iPrintSeparatorOnGrouping = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintSeparatorOnGrouping, False))
        iPrintExcnageTotal = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintExchangeTotal, False))
        iItemCodeType = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintItemCodeType, False))
        iSubTotal = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintSubtotal, False))
        iMOPDetail = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintMOPDetail, False))
        ' iDecimalQty keeps the raw stored value with its 113 offset, unlike
        ' MainDigitAfterDecimalQty above, which has it removed.
        iDecimalQty = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintDecimalPlaceQty, False))
        iDecimalAmt = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintDecimalPlaceAmt, False))
        ' An absent amount precision defaults to 115, the code that the format table at the end
        ' maps to two decimals. Example: a stored 0 becomes 115, and a stored 114 stays 114.
        iDecimalAmt = IIf(iDecimalAmt = 0, 115, iDecimalAmt)
        iSortItem = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintOrderOfItem, False))
        iItemizedTax = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintItemizedTax, False))
        iItemizedDisc = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintItemizedDiscount, False))
        iItemCode = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintItemCode, False))
        iGroupingOn = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintGroupingOn, False))
        iCounterDetail = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintCounterDetailOnCoupon, False))
        ' KOT and coupon printing flags are read from the voucher option string.
        iPrintKOT = Val(mdlStandard.GetOptionData(VoucherPrintOption, OptionID.PrintKOT, False))
        iPrintCouponOption = Val(mdlStandard.GetOptionData(VoucherPrintOption, OptionID.PrintCoupon, False))
        iPrintHeaderFrom = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintHeaderOption, False))
        iDecimalKOTQty = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintDecimalQtyKOT, False))
        iPrintItemCodeKOT = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintItemCodeKOT, False))
        iPrintGrouping = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintGrouping, False))
        iNoOfOrderCopies = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.NoOfOrderCopies, False))

        ' An absent KOT quantity precision defaults to 113, the zero-decimal code.
        If iDecimalKOTQty = 0 Then
            iDecimalKOTQty = 113
        End If

        iDecimalCouponQty = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintDecimalQtyCoupon, False))

        ' The coupon quantity precision gets the same 113 default as the KOT quantity.
        If iDecimalCouponQty = 0 Then
            iDecimalCouponQty = 113
        End If

        iKOTUnit = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintUnitKOT, False))
        iCouponUnit = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintUnitCoupon, False))
        iPrintCouponDate = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintDateTimeOnCoupon, False))
        iPrintCouponTable = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintTableNumberOnCoupon, False))
        iPrintCurrentDateTime = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintCurrDateTime, False))
        iPrintItemCodeCoupon = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintItemCodeCoupon, False))
        iPrintUnitPOS = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintUnitPOS, False))
        iPrintOnGrouping = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintCutOnGrouping, False))
        iPrintItemRate = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintItemRate, False))
        iPrintQuantity = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintQuantity, False))
        iPrintLedgerClosingBalance = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintLedgerClosingBalance, False))
        iPrintWaitStaffKOT = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintWaitStaffKOT, False))
        iPrintWaitStaffCoupon = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintWaitStaffCoupon, False))
        ' Local KOT printing is also a voucher option.
        iPrintKOTLocal = Val(mdlStandard.GetOptionData(VoucherPrintOption, OptionID.PrintKOTLocal, False))
        ' The outer Val re-parses a number that is already numeric and does not change the value.
        iPrintZeroModifier = Val(Val(mdlStandard.GetOptionData(POSPrintOption, OptionID.PrintZeroModifier, False)))
        iPrintZeroFQ = Val(Val(mdlStandard.GetOptionData(POSPrintOption, OptionID.PrintZeroFQ, False)))

        iPrintPOSRemarkTag = Val(Val(mdlStandard.GetOptionData(POSPrintOption, OptionID.PrintPOSRemarkTag, False)))

        'New Added on 21 Sep 2017
        iPrintModifierTag = Val(Val(mdlStandard.GetOptionData(POSPrintOption, OptionID.PrintModifierTag, False)))
        iPrintFQTag = Val(Val(mdlStandard.GetOptionData(POSPrintOption, OptionID.PrintFQTag, False)))
        iPrintUserTag = Val(Val(mdlStandard.GetOptionData(POSPrintOption, OptionID.PrintUserTag, False)))
        iPrintDateTimeTag = Val(Val(mdlStandard.GetOptionData(POSPrintOption, OptionID.PrintDateTimeTag, False)))
        ' The food tag heading is kept as raw text and not parsed as a number.
        strFoodTagHeading = mdlStandard.GetOptionData(POSPrintOption, OptionID.FoodTagHeading, False)
        iPrintMemoIDTag = Val(Val(mdlStandard.GetOptionData(POSPrintOption, OptionID.PrintMemoIDTag, False)))
        iDecimalQtyTag = Val(Val(mdlStandard.GetOptionData(POSPrintOption, OptionID.DecimalQtyTag, False)))
        iPrintUnitTag = Val(Val(mdlStandard.GetOptionData(POSPrintOption, OptionID.PrintUnitTag, False)))
        iPrintCodeTag = Val(Val(mdlStandard.GetOptionData(POSPrintOption, OptionID.PrintCodeTag, False)))

        ' Food tag printing and its placement come from the voucher option string.
        iPrintFoodTag = Val(Val(mdlStandard.GetOptionData(VoucherPrintOption, OptionID.PrintFoodTag, False)))
        iPrintFoodTagOn = Val(Val(mdlStandard.GetOptionData(VoucherPrintOption, OptionID.PrintFoodTagOn, False)))

        Dim temp As String = mdlStandard.GetOptionData(POSPrintOption, OptionID.ConsolidateItemQtyPOS, False)
        ' Consolidation defaults to 1 when the option is missing entirely. A plain Val would give
        ' 0 here, so the empty check is what makes an absent option mean on. An explicit "0" still
        ' turns it off.
        If temp = "" Then
            iConsolidateItemQtyPOS = 1
        Else
            iConsolidateItemQtyPOS = Val(temp)
        End If

        iPrintFQQtyKOT = Val(mdlStandard.GetOptionData(POSPrintOption, OptionID.PrintFQQtyKOT, False))
        iPrintFQQtyCoupon = Val(mdlStandard.GetOptionData(POSPrintOption, OptionID.PrintFQQtyCoupon, False))
        iPrintFQQtyMemo = Val(mdlStandard.GetOptionData(POSPrintOption, OptionID.PrintFQQtyMemo, False))


        temp = mdlStandard.GetOptionData(strPrintOption, OptionID.PrintSerialNumber, False)
        ' Serial numbers follow the same rule: absent means 1, and any stored text is parsed.
        If temp = "" Then
            iPrintSerialNumber = 1
        Else
            iPrintSerialNumber = Val(temp)
        End If

        iPrintPendingOrder = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintPendingOrder, False))
        iPrintModifierOnPendingOrder = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintModifierOnPendingOrder, False))
        iPrintDiscountPercentOn = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintDiscountPercentRate, False))
        iPrintSalesPerson = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintSalesPerson, False))

        ' Header and footer texts are stored as raw strings. An absent option presumably leaves
        ' them empty, since the code applies no default.
        strHeaderBold = mdlStandard.GetOptionData(strPrintOption, OptionID.Header1, False)
        strHeaderFood = mdlStandard.GetOptionData(strPrintOption, OptionID.HeaderFood, False)
        strHeaderDrink = mdlStandard.GetOptionData(strPrintOption, OptionID.HeaderDrink, False)
        strHeaderNormal = mdlStandard.GetOptionData(strPrintOption, OptionID.Header2, False)

        strDocumentTitle = mdlStandard.GetOptionData(strPrintOption, OptionID.DocumentTitle, False)
        strFooterBold = mdlStandard.GetOptionData(strPrintOption, OptionID.Footer1, False)
        strFooterNormal = mdlStandard.GetOptionData(strPrintOption, OptionID.Footer2, False)

        strCouponHeader = mdlStandard.GetOptionData(strPrintOption, OptionID.PrintKOTHeading, False)
        strHeaderOrder = mdlStandard.GetOptionData(strPrintOption, OptionID.OrderHeader, False)
        strFooterOrder = mdlStandard.GetOptionData(strPrintOption, OptionID.OrderFooter, False)
        strHeaderCoupon = mdlStandard.GetOptionData(strPrintOption, OptionID.CouponHeader, False)
        strFooterCoupon = mdlStandard.GetOptionData(strPrintOption, OptionID.CouponFooter, False)

        temp = mdlStandard.GetOptionData(strPrintOption, OptionID.PrintMemoID, False)

        ' Memo ID printing also defaults to 1 when the option is absent.
        If temp = "" Then
            iPrintMemoID = 1
        Else
            iPrintMemoID = Val(temp)
        End If


        iPrintYMD = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.Print_YMD_inMemoID, False))
        iPrintUserName = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintUserName, False))
        iPrintNarration = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintNarration, False))
        iPrintCreditInfo = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintCreditInformation, False))
        iPrintCreditCardSlip = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintCreditCardSlip, False))
        iPrintPrepaidExpireDate = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintPrepaidExpiryDate, False))
        iPrintMRP = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintMRP, False))

        iPrintProductNamePOS = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintProductNamePOS, False))
        iPrintProductNameOtherPOS = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintProductNameOtherPOS, False))

        iPrintProductNameKOT = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintProductNameKOT, False))
        iPrintProductNameOtherKOT = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintProductNameOtherKOT, False))

        iPrintProductNameCoupon = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintProductNameCoupon, False))
        iPrintProductNameOtherCoupon = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintProductNameOtherCoupon, False))

        iPrintProductNameFoodTag = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintProductNameFoodTag, False))
        iPrintProductNameOtherFoodTag = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintProductNameOtherFoodTag, False))

        ' The sale type selects the table names stored under the Header, Detail and Payment keys.
        ' The two challan types set no Payment entry, so the Payment key is not touched for them.
        ' An unrecognised sale type sets none of the three keys.
        Select Case strSaleType

            Case "SaleOrder"
                Me.HashTableAddOrUpdate4Print(Printing.Key.Header, "SaleOrderHeader")
                Me.HashTableAddOrUpdate4Print(Printing.Key.Detail, "SaleOrderDetail")
                Me.HashTableAddOrUpdate4Print(Printing.Key.Payment, "SaleOrderPayment")
            Case "Sale"
                Me.HashTableAddOrUpdate4Print(Printing.Key.Header, "SaleHeader")
                Me.HashTableAddOrUpdate4Print(Printing.Key.Detail, "SaleDetail")
                Me.HashTableAddOrUpdate4Print(Printing.Key.Payment, "SalePayment")
            Case "SaleReturn"
                Me.HashTableAddOrUpdate4Print(Printing.Key.Header, "SaleReturnHeader")
                Me.HashTableAddOrUpdate4Print(Printing.Key.Detail, "SaleReturnDetail")
                Me.HashTableAddOrUpdate4Print(Printing.Key.Payment, "SaleReturnPayment")
            Case "SaleChallan"
                Me.HashTableAddOrUpdate4Print(Printing.Key.Header, "SaleChallanHeader")
                Me.HashTableAddOrUpdate4Print(Printing.Key.Detail, "SaleChallanDetail")
            Case "SaleChallanReturn"
                Me.HashTableAddOrUpdate4Print(Printing.Key.Header, "SaleChallanReturnHeader")
                Me.HashTableAddOrUpdate4Print(Printing.Key.Detail, "SaleChallanReturnDetail")
        End Select

        ' The KOT precision is read again from the raw option rather than from iDecimalKOTQty.
        ' Both 0 and 113 give "#0", 114 gives "#0.0", 115 gives "#0.00" and 116 gives "#0.000".
        ' Any other value falls back to "#0".
        Dim decimalkot As Double = Val(mdlStandard.GetOptionData(strPrintOption, OptionID.PrintDecimalQtyKOT, False))
        If decimalkot = 113 OrElse decimalkot = 0 Then
            temp = "#0"
        ElseIf decimalkot = 114 Then
            temp = "#0.0"
        ElseIf decimalkot = 115 Then
            temp = "#0.00"
        ElseIf decimalkot = 116 Then
            temp = "#0.000"
        Else
            temp = "#0"
        End If
        ' The chosen format string is stored under FormatKOTQty in the print hashtable, replacing
        ' any format kept from an earlier call.
        HashTableAddOrUpdate4Print(Printing.Key.FormatKOTQty, temp)


    End Sub

End Class
