' Holds the printer and customer-display settings for a point-of-sale print class. It keeps shared
' settings (service paths, window position and size, lookup DataSets, number formats) alongside
' many per-instance option flags and printer command strings. SetVariables fills the printer
' fields for one station. It finds the station's bill printer in the cached rsStation and rsOPOS
' tables, falls back to a database query when the cache has no match, and copies that printer
' row's columns into fields. rsStation and rsOPOS must each hold a table before SetVariables runs.
' Afterwards iCol holds the line width the other members lay text out to.
Imports System.IO
Imports System.IO.Ports
Imports Microsoft.PointOfService
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports DevExpress.XtraGrid.Views.Grid
Imports System.ServiceModel
Imports System.Web.Script.Serialization
Imports System.Web
Imports System.Reflection.Emit
Imports System.Web.UI
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Web.UI.WebControls
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms


Partial Public Class Printing
    ''' <summary>
    ''' Shared backing field, so one value serves every Printing instance in the process; setting
    ''' ServerLocation through any instance changes it for all of them.
    ''' </summary>
    Private Shared _ServerLocation As String
    Public Shared Property ServerLocation() As String
        Get
            Return _ServerLocation
        End Get
        Set(ByVal value As String)
            _ServerLocation = value
        End Set
    End Property

    Private Shared _AttachmentFilePath As String
    Public Shared Property AttachmentFilePath() As String
        Get
            Return _AttachmentFilePath
        End Get
        Set(ByVal value As String)
            _AttachmentFilePath = value
        End Set
    End Property

    Private Shared _EMailID As String
    Public Shared Property EmailID() As String
        Get
            Return _EMailID
        End Get
        Set(ByVal value As String)
            _EMailID = value
        End Set
    End Property

    ''' <summary>
    ''' The four window values are shared Doubles that are only stored and returned here; nothing in
    ''' this class reads them.
    ''' </summary>
    Private Shared _WindowTop As Double
    ' To hold the top position 
    Public Shared Property WindowTop() As Double
        Get
            Return _WindowTop
        End Get
        Set(ByVal value As Double)
            _WindowTop = value
        End Set
    End Property

    Private Shared _WindowHeight As Double
    'To hold the height of the window.
    Public Shared Property WindowHeight() As Double
        Get
            Return _WindowHeight
        End Get
        Set(ByVal value As Double)
            _WindowHeight = value
        End Set
    End Property

    Private Shared _WindowWidth As Double
    'To hold the width of the window.
    Public Shared Property WindowWidth() As Double
        Get
            Return _WindowWidth
        End Get
        Set(ByVal value As Double)
            _WindowWidth = value
        End Set
    End Property

    Private Shared _WindowBottom As Double
    ' To hold the bottom position 
    Public Shared Property WindowBottom() As Double
        Get
            Return _WindowBottom
        End Get
        Set(ByVal value As Double)
            _WindowBottom = value
        End Set
    End Property

    Private Shared _globalhash As Hashtable

    Private Shared _globalArray As Array

    Private Shared _Mainhash As Hashtable
    Private Shared _ServicePath As String
    ''' <summary>
    ''' Shared like the other path properties, so it is set once for the whole process rather than
    ''' per Printing object.
    ''' </summary>
    Public Shared Property ServicePath() As String
        Get
            Return _ServicePath
        End Get
        Set(ByVal value As String)
            _ServicePath = value
        End Set
    End Property
    Private Shared _DirectServicePath As String
    Public Shared Property DirectServicePath() As String
        Get
            Return _DirectServicePath
        End Get
        Set(ByVal value As String)
            _DirectServicePath = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the shared hashtables above, this one is per instance and starts empty for each new
    ''' Printing object.
    ''' </summary>
    Dim HashTable4Print As Hashtable = New Hashtable()
    ''' <summary>
    ''' POS for .NET objects for the line display and cash drawer; the device fields start as
    ''' Nothing and nothing in SetVariables assigns them.
    ''' </summary>
    Public POSEx As PosExplorer
    Public Display As DeviceInfo = Nothing
    Public POSDisplay As LineDisplay = Nothing
    Public CashDevice As DeviceInfo = Nothing
    Public CashDrawer As CashDrawer = Nothing
    Dim frmForm As New Form

    ''' <summary>
    ''' Column count for a printed line. SetVariables sets it from PNoOfCols and then replaces it
    ''' with iCondensedCol when a condensed command was loaded.
    ''' </summary>
    Dim iCol As Integer = 0
    Dim strQuery As String = ""
    Dim ds As DataSet = New DataSet
    Dim ds1 As DataSet = New DataSet
    Dim ds2 As DataSet = New DataSet
    Dim lngLayoutID As Long
    Dim lngTableLayoutID As Long
    Dim strTemp As String = ""
    Dim strWhere As String = ""
    Dim iTime As Integer = 0
    Dim iMatrixDetail As Integer = 0
    Dim iPrintShortDetail As Integer = 0
    Dim bDescriptionOneLine As Integer = 0
    Dim iItemRemarks As Integer = 0
    Dim iAmtInWords As Integer = 0
    Dim iTenderANDReturn As Integer = 0
    Dim iNetSavingBill As Integer = 0
    Dim iTaxAnalysis As Integer = 0
    Dim iTotalInTaxAnalysis As Integer = 0
    Dim iTaxPercentInTaxAnalysis As Integer = 0
    Dim iGatePass As Integer = 0
    Dim iMemoBarcode As Integer = 0
    Dim iDeliveryDetail As Integer = 0
    Dim iCustomerName As Integer = 0
    Dim iCustomerCardNo As Integer = 0
    Dim iCustomerAddr As Integer = 0
    Dim iCustomerEarnedPoint As Integer = 0
    Dim iCustomerTotalPoints As Integer = 0
    Dim iMemoIDBarCode As Integer = 0
    Dim iOrderNoBarCode As Integer = 0
    Dim iPrintTableNo As Integer = 0
    Dim iPrintKOTNumber As Integer = 0
    Dim iPrintKOTNumberOnKOT As Integer = 0
    Dim iPrintNoOfCustomer As Integer = 0
    Dim iPrintKOTDateTime As Integer = 0
    Dim iPrintDeliveryCoupon As Integer = 0
    Dim iPrintCoupon4Packages As Integer = 0
    Dim iPrintCouponOption As Integer = 0
    Dim iPrintSeparator As Integer = 0
    Dim iPrintSeparatorOnGrouping As Integer = 0
    Dim bCutPaper As Boolean = False
    ''' <summary>
    ''' Default only; SetVariables overwrites it with the printer row's OpenDrawer value.
    ''' </summary>
    Dim iOpenDrawer As Integer = 58
    Dim bPrintLogo As Boolean = False
    Dim iPrintExcnageTotal As Integer = 0
    Dim iItemCodeType As Integer = 0
    Dim iSubTotal As Integer = 0
    Dim iMOPDetail As Integer = 0
    ''' <summary>
    ''' The quantity and amount decimal counts start at -1 rather than 0, and SetVariables does not
    ''' assign them.
    ''' </summary>
    Dim iDecimalQty As Integer = -1
    Dim iDecimalAmt As Integer = -1
    Dim iDecimalKOTQty As Integer = 0
    Dim iDecimalCouponQty As Integer = 0
    Dim iKOTUnit As Integer = 0
    Dim iCouponUnit As Integer = 0
    Dim iNoOfOrderCopies As Integer = 0
    Dim iSortItem As Integer = 0
    Dim iItemizedTax As Integer = 0
    Dim iItemizedDisc As Integer = 0
    Dim iItemCode As Integer = 0
    Dim iGroupingOn As Integer = 0
    Dim iGroupingOnKOT As Integer = 0
    Dim iGroupingOnCoupon As Integer = 0
    Dim iCounterDetail As Integer = 0
    ''' <summary>
    ''' Copies and blank-line counts come from the printer row's NumberOfCopy, PNoOfLinesAfterPrint
    ''' and PNoOfLinesBeforePrint columns.
    ''' </summary>
    Dim iNoOfCopies As Integer = 0
    Dim iNoOfLinesAfterPrint As Integer = 0
    Dim iNoOfLinesBeforePrint As Integer = 0
    ''' <summary>
    ''' Despite the i prefix this is a String; SetVariables fills it from the LDDisplayMode column
    ''' with CStr.
    ''' </summary>
    Dim iDisplayMode As String = ""
    Dim iBlinkRate As Integer = 0
    Dim iTotalNoOfLines As Integer = 0
    Dim iTotalNoOfCharacter As Integer = 0
    Dim iNoOfDecimalInRate As Integer = 0
    Dim iPrintGrouping As Integer = 0
    Dim iPrintCouponTable As Integer = 0
    Dim iPrintCouponDate As Integer = 0
    Dim iPrintCreditCardSlip As Integer = 0
    Dim strLogoFile As Integer = 0
    Dim strHeaderBold As String = ""
    Dim strHeaderFood As String = ""
    Dim strHeaderDrink As String = ""
    Dim strHeaderNormal As String = ""
    Dim strDocumentTitle As String = ""
    Dim strFooterBold As String = ""
    Dim strFooterNormal As String = ""
    Dim strCouponHeader As String = ""
    Dim strHeaderOrder As String = ""
    Dim strFooterOrder As String = ""
    Dim strHeaderCoupon As String = ""
    Dim strFooterCoupon As String = ""
    Dim iAmountColumn As Integer = 0
    Dim iDateColumn As Integer = 0
    Dim iTimeColumn As Integer = 0
    Dim iPriceColumn As Integer = 0
    Dim iQtyColumn As Integer = 0
    Dim iProductNameColumn As Integer = 0
    Dim iSrlNumberColumn As Integer = 0
    Dim iTaxColumn As Integer = 0
    Dim iDiscColumn As Integer = 0
    Dim iItemCodeColumn As Integer = 0
    Dim iUnitNameColumn As Integer = 0
    Dim iMRPColumn As Integer = 0
    Dim iSrlNumberColumnT As Integer = 0
    Dim iQtyColumnT As Integer = 0
    Dim iPriceColumnT As Integer = 0
    Dim iAmountColumnT As Integer = 0
    Dim iTotalT As Integer = 0
    Dim iSValue As Integer = 0
    Dim iPrintKOT As Integer = 0
    Dim iPrintMemoIDOnKOT As Integer = 0
    Dim iPrintMemoIDOnCoupon As Integer = 0
    Dim iPrintItemCodeKOT As Integer = 58
    Dim iPrintItemCodeCoupon As Integer = 58
    Dim iPrintHeaderFrom As Integer = 0
    Dim iBillPrinterID As Integer = 0
    Dim iDeviceType As Integer = 0
    Dim strHTMLCSSStyle As String = ""
    Dim iDevicePort As Integer = 0
    Dim iPrintCurrentDateTime As Integer = 0
    Dim iPrintUnitPOS As Integer = 0
    Dim repstr As String = ""
    Dim strDevice As String = ""
    Dim strTempPrinterName As String = ""
    Dim strKOTQuery As String = ""
    Dim strCustomerDisplay As String = ""
    Dim strTempCashDrawerName As String = ""
    ''' <summary>
    ''' Starts at 55 but SetVariables always overwrites it. A zero from the row also clears both
    ''' condensed command strings, so iCol then keeps the normal width.
    ''' </summary>
    Dim iCondensedCol As Integer = 55
    Dim iPrintOnGrouping As Integer = 0
    Dim iPrintItemRate As Integer = 0
    Dim iPrintQuantity As Integer = 0
    Dim iPrintSerialNumber As Integer = 0
    Dim iPrintPendingOrder As Integer = 0
    Dim iPrintModifierOnPendingOrder As Integer = 0
    Dim iPrintDiscountPercentOn As Integer = 0
    Dim iPrintLedgerClosingBalance As Integer = 0
    Dim iPrintSalesPerson As Integer = 0
    Dim iPrintMemoID As Integer = 0
    Dim iPrintYMD As Integer = 0
    Dim iPrintUserName As Integer = 0
    Dim iPrintNarration As Integer = 0
    Dim iPrintCreditInfo As Integer = 0
    Dim iPrintPrepaidExpireDate As Integer = 0
    Dim iPrintMRP As Integer = 0
    Dim iPrintWaitStaffKOT As Integer = 0
    Dim iPrintWaitStaffCoupon As Integer = 0
    Dim iPrintKOTLocal As Integer = 0
    Dim iPrintZeroModifier As Integer = 0
    Dim iPrintZeroFQ As Integer = 0
    Dim dblFirstTotal As Double = 0
    Dim iPrintPOSRemarkTag As Integer = 0
    Dim iPrintModifierTag As Integer = 0
    Dim iPrintFQTag As Integer = 0
    Dim iPrintUserTag As Integer = 0
    Dim iPrintDateTimeTag As Integer = 0
    Dim strFoodTagHeading As String = ""
    Dim iPrintMemoIDTag As Integer = 0
    Dim iDecimalQtyTag As Integer = 0
    Dim iPrintUnitTag As Integer = 0
    Dim iPrintCodeTag As Integer = 0
    Dim iPrintFoodTag As Integer = 0
    Dim iPrintFoodTagOn As Integer = 0
    Dim iConsolidateItemQtyPOS As Integer = 1
    Dim iPrintFQQtyKOT As Integer = 0
    Dim iPrintFQQtyCoupon As Integer = 0
    Dim iPrintFQQtyMemo As Integer = 0
    Dim iPrintProductNamePOS As Integer = 0
    Dim iPrintProductNameOtherPOS As Integer = 0
    Dim iPrintProductNameKOT As Integer = 0
    Dim iPrintProductNameOtherKOT As Integer = 0
    Dim iPrintProductNameCoupon As Integer = 0
    Dim iPrintProductNameOtherCoupon As Integer = 0
    Dim iPrintProductNameFoodTag As Integer = 0
    Dim iPrintProductNameOtherFoodTag As Integer = 0
    ''' <summary>
    ''' Shared digit count for quantities, public so other code can read or set it without an
    ''' instance.
    ''' </summary>
    Public Shared MainDigitAfterDecimalQty As Integer
    Dim frmPrev As Form = New Form
    Private WithEvents frmDesign As Form = New Form

    ''' <summary>
    ''' Same escape character (code 27) that starts each OPOS sequence constant below.
    ''' </summary>
    Dim ESC As Char = Chr(27)
    Dim mCloseAllowed As Boolean = True

#Region "Printer Specific Constants"
    ' Following constants are Pritner specific 
    Const strFillCharacter As String = " "
    ''' <summary>
    ''' Single-character constants used for padding, separator lines and gaps between columns when
    ''' building fixed-width text.
    ''' </summary>
    Const strLineCharacter As String = "-"
    Const strColCharacter As String = " "

    '<summary>
    '   Specify the OPOS Escape sequence to clear the display, if display is an LCD or Gen2 Scanner 
    '</summary>
    Const OPOS_RefreshCommand As String = Chr(27) + "|" + "N"

    '<summary>
    '   Specify the OPOS Escape sequence to left align the characters on display 
    '</summary>
    Const OPOS_LeftAlign As String = Chr(27) + "|" + "l" + "A"

    '<summary>
    '   Specify the OPOS Escape sequence to right align the charaters on the display 
    '</summary> 
    Const OPOS_RightAlign As String = Chr(27) + "|" + "r" + "A"

    '<summary>
    '   Specify the OPOS Escape sequence to center align the characters on the display
    '</summary>   
    Const OPOS_CenterAlign As String = Chr(27) + "|" + "c" + "A"

    '<summary>
    '  Specify the OPOS Escape sequence to to print bold character 
    '</summary>   
    Const OPOS_FontBold As String = Chr(27) + "|" + "b" + "C"

    '<summary>
    '  Specify the OPOS Escape sequence to print double widht 
    '</summary>   
    Const OPOS_FontDblWidth As String = Chr(27) + "|" + "2C"

    '<summary>
    '  Specify the OPOS Escape sequence for printing Cut command
    '</summary>
    Const OPOS_CutCommand As String = Chr(27) + "|" + "fP"

    '<summary>
    '  Specify the OPOS Escape sequence for printing Barcode command
    '</summary>
    Const OPOS_BarcodeCommand As String = Chr(27) + "|" + "R"

#End Region

    ' Rest of the class are Constants that hold the codes and commands for the printer driver 
    Dim Condensed_Cmd As String = ""
    ''' <summary>
    ''' Printer command strings start empty and are loaded per printer from columns of the
    ''' OPOSMaster row by SetVariables. Their contents come from the database and are not
    ''' interpreted here.
    ''' </summary>
    Dim Condensed_Bold As String = ""
    Dim Normal_Cmd As String = ""
    Dim Bold_Cmd As String = ""

    Dim CutPaper_Cmd As String = ""

    Dim Buzzer_Cmd As String = ""
    Dim CenterAllign_Cmd As String = ""
    Dim LeftAllignNormal_Cmd As String = ""
    Dim BigFont_Cmd As String = ""
    Dim OpenDrawer_Cmd As String = ""
    Dim Barcode_Cmd As String = ""
    Dim Main_Barcode_Cmd As String = ""

    ''' <summary>
    ''' The markers come in matching pairs: each end marker is its start marker with a slash after
    ''' the opening angle bracket.
    ''' </summary>
    Public Const Const_StartCommand As String = "<NP>"
    Public Const Const_EndCommand As String = "</NP>"
    Public Const Const_StartFontName As String = "<FONTNAME>"
    Public Const Const_EndFontName As String = "</FONTNAME>"
    Public Const Const_StartFontSize As String = "<FONTSIZE>"
    Public Const Const_EndFontSize As String = "</FONTSIZE>"
    Public Const Const_StartFontBold As String = "<FONTBOLD>"
    Public Const Const_EndFontBold As String = "</FONTBOLD>"
    Public Const Const_StartFontItalic As String = "<FONTITALIC>"
    Public Const Const_EndFontItalic As String = "</FONTITALIC>"
    Public Const Const_StartFontUnderLine As String = "<FONTUNDERLINE>"
    Public Const Const_EndFontUnderLine As String = "</FONTUNDERLINE>"
    Public Const Const_StartAlignment As String = "<ALIGNMENT>"
    Public Const Const_EndAlignment As String = "</ALIGNMENT>"
    Public Const Const_StartFontSetting As String = "<FONTSETTING>"
    Public Const Const_EndFontSetting As String = "</FONTSETTING>"

    ''Global Variable
    Public LD_HashTable As Hashtable = New Hashtable                                 ' To hold the hashtable of device drivers 
    Public XRPreview As DevExpress.XtraReports.UI.XtraReport                         ' To create interface between different class modules      
    Public GLOBAL_dsTemp As DataSet = Nothing            ' TO Hold the result set 
    Public GLOBAL_strFileName As String = ""             ' To hold the file name 
    Public GLOBAL_iTag As Integer = 0                    ' To hold the TAg value 
    Public GLOBAL_IsCheck As Boolean = False             ' To hold the global settings of selective print option 

    ''' <summary>
    ''' A new frmPrint form is created with every Printing instance, as part of field
    ''' initialisation.
    ''' </summary>
    Dim frmPrint As New frmPrint()

    ''' <summary>
    ''' These shared DataSets start with no tables. SetVariables reads Tables(0) of rsStation and
    ''' rsOPOS directly, so both must be loaded first or the lookup raises an error.
    ''' </summary>
    Public Shared Property rsOPOS As DataSet = New DataSet
    Public Shared Property rsStation As DataSet = New DataSet
    Public Shared Property rsLocation As DataSet = New DataSet
    Public Shared Property rsCurrency As DataSet = New DataSet
    Public Shared Property rsRedirect As DataSet = New DataSet

    ''' <summary>
    ''' Shared display formats for rates, amounts, percents, tax, dates and times; they default to
    ''' zero digits and empty format strings.
    ''' </summary>
    Public Shared MainDigitAfterDecimalRateANDAmount As Integer = 0
    Public Shared MainDigitAfterDecimalPercent As Integer = 0
    Public Shared MainDigitAfterDecimalTax As Integer = 0
    Public Shared MainDateDisplayFormat As String = ""
    Public Shared MainTimeDisplayFormat As String = ""

    ''' <summary>
    ''' strConString is used only when the cached rsOPOS table has no row for the station's printer.
    ''' Each call overwrites every printer field, so calling it again for another station leaves no
    ''' earlier values behind.
    ''' </summary>
    Public Sub SetVariables(ByVal strConString As String, ByVal strStationName As String)
        Dim drOPOS() As DataRow
        ' Single quotes are doubled so the name stays one literal in the filter expression; for
        ' example, Bar's becomes Bar''s inside the quotes.
        Dim drStation() As DataRow = rsStation.Tables(0).Select("StationName = '" + Replace(strStationName, "'", "''") + "'")
        ' Stays 0 when no station row matches, so the cached lookup below then searches for OPOSID
        ' = 0.
        Dim iPrinterID As Integer = 0
        If drStation.Length > 0 Then
            ' Only the first matching station row is used; CInt requires BillPrinter to be a
            ' number and not DBNull.
            iPrinterID = CInt(drStation(0)("BillPrinter"))
        End If
        ' Numeric comparison, so the printer ID is placed in the expression without quotes.
        drOPOS = rsOPOS.Tables(0).Select("OPOSID = " + CStr(iPrinterID))
        If drOPOS.Length > 0 Then
            ' A fresh DataSet is built each call. CopyToDataTable copies the matching rows into a
            ' new table, so ds1.Tables(0) has the same columns as the query result in the other
            ' branch.
            ds1 = New DataSet
            ds1.Tables.Add(drOPOS.CopyToDataTable())
        Else
            ' The fallback resolves station to printer inside the database. The N prefix makes the
            ' station name a Unicode literal, and quotes are doubled as in the cached filter.
            strDevice = "SELECT * FROM OPOSMaster WHERE OPOSID IN (SELECT BillPrinter FROM StationMaster WHERE StationName=N'" + Replace(strStationName, "'", "''") + "')"
            ds1 = clsDataAccess.ExecuteDataSet(strConString, strDevice, 600, False, False)
        End If
        ' Every value comes from Rows(0), so at least one printer row is required, and each column
        ' read with CInt, CBool or CStr must hold a convertible, non-null value.
        With ds1.Tables(0)
            strTempPrinterName = .Rows(0)("OPOSName").ToString()
            iBillPrinterID = CInt(.Rows(0)("OPOSID"))
            ' Normal line width; it becomes the final value of iCol only when no condensed command
            ' is loaded below.
            iCol = CInt(.Rows(0)("PNoOfCols"))
            iCondensedCol = CInt(.Rows(0)("NoOfColsCondense"))
            bCutPaper = CBool(.Rows(0)("PCutPaperAfterPrint"))
            iOpenDrawer = CInt(.Rows(0)("OpenDrawer"))
            bPrintLogo = CBool(.Rows(0)("PrintLogo"))
            iNoOfCopies = CInt(.Rows(0)("NumberOfCopy"))
            iNoOfLinesAfterPrint = CInt(.Rows(0)("PNoOfLinesAfterPrint"))
            iNoOfLinesBeforePrint = CInt(.Rows(0)("PNoOfLinesBeforePrint"))
            ' Line-display settings (mode, blink rate, lines, characters per line) are read from
            ' the same OPOSMaster row as the printer settings.
            iDisplayMode = CStr(.Rows(0)("LDDisplayMode"))
            iBlinkRate = CInt(.Rows(0)("LDBlinkRate"))
            iTotalNoOfLines = CInt(.Rows(0)("LDNoOfLine"))
            iTotalNoOfCharacter = CInt(.Rows(0)("LDNoOfCharacter"))
            ' Driver type, CSS style and port are also stored per printer, so switching stations
            ' can change how output is rendered.
            iDeviceType = CInt(.Rows(0)("DriverType"))
            strHTMLCSSStyle = CStr(.Rows(0)("HTMLCSSStyle"))
            iDevicePort = CInt(.Rows(0)("DevicePort"))
            ' Condensed commands are read only when the row gives a non-zero condensed width.
            ' Otherwise they are set to empty, so values from a previous call cannot carry over.
            If iCondensedCol <> 0 Then
                Condensed_Cmd = CStr(.Rows(0)("CondenseNormal"))
                Condensed_Bold = CStr(.Rows(0)("CondenseBold"))
            Else
                Condensed_Cmd = ""
                Condensed_Bold = ""
            End If
            ' The standard print, cut, buzzer, alignment, large-font, drawer and barcode commands
            ' are loaded on every call, whatever the condensed setting.
            Normal_Cmd = CStr(.Rows(0)("StandardNormal"))
            Bold_Cmd = CStr(.Rows(0)("StandardBold"))
            CutPaper_Cmd = CStr(.Rows(0)("CutCommand"))
            Buzzer_Cmd = CStr(.Rows(0)("BuzzerCommand"))
            CenterAllign_Cmd = CStr(.Rows(0)("CenterAlign"))
            LeftAllignNormal_Cmd = CStr(.Rows(0)("LeftAlign"))
            BigFont_Cmd = CStr(.Rows(0)("DblWidthBold"))
            OpenDrawer_Cmd = CStr(.Rows(0)("CashDrawerCommand"))
            Barcode_Cmd = CStr(.Rows(0)("BarcodeCommand"))
        End With
        ' Condensed printing is used only when a non-empty command exists. Example: PNoOfCols 42,
        ' NoOfColsCondense 56 and a non-empty CondenseNormal give iCol 56. NoOfColsCondense 0, or
        ' an empty CondenseNormal, leaves iCol at 42.
        If Condensed_Cmd <> "" Then
            iCol = iCondensedCol
        End If
    End Sub
End Class
