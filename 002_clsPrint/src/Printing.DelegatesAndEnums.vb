' Declares the delegate signatures that the Printing class's voucher, bill, report, kitchen,
' prepaid, ticket and receipt print routines must match, plus a private enumeration of nineteen
' numbered table kinds used inside the class.
Imports Microsoft.PointOfService
Imports System.Data.SqlClient
Imports System.Math

Partial Public Class Printing

#Region "Delegate Functions"

#Region "Delegate Print Functions"
    ''' <summary>
    ''' Every delegate here except the two receipt ones (customer and jobber) ends with iReturnType
    ''' and a ByRef strReturnString, so a bound method can hand text back by assigning to that
    ''' argument. A target method's parameter types and order must match the delegate exactly, or it
    ''' cannot be bound.
    ''' </summary>
    Public Delegate Sub VoucherPosPrintASync(ByVal dblSerial As Double, ByVal iVoucherTypeID As Integer, ByVal CurrentLocation As String, ByVal strConString As String, ByVal StationName As String, ByVal MainDateDisplayFormat As String, ByVal MainTimeDisplayFormat As String, ByVal strOption As String, ByVal iReturnType As Integer, ByRef strReturnString As String)
    Public Delegate Sub StockReportPOSPrintASync(ByVal strConString As String, ByVal stationName As String, ByVal MLReportLocation As Integer, ByVal MainDateBillFormat As String, ByVal MainTimeDisplayFormat As String, ByVal DateRptFrom As String, ByVal DateRptTo As String, ByVal iReturnType As Integer, ByRef strReturnString As String)
    ''' <summary>
    ''' fgSubTotal and fgMOP are grid controls, which are reference types, so the bound method works
    ''' on the same grid instances the caller holds rather than on a copy of their contents.
    ''' </summary>
    Public Delegate Sub SaleBillPrintWithOPTASync(ByVal dblSerial As Double, ByVal strConString As String, ByVal StationName As String, ByVal POSPrintOption As String, ByVal VoucherOption As String, ByVal CreateLocation As Integer, ByVal ModifyLocation As Integer, ByVal ForLocation As Integer, ByVal CurrentLocation As Integer, ByVal MainDateDisplayFormat As String, ByVal MainTimeDisplayFormat As String, ByVal PrepaidCardValidity As Integer, ByVal SaleOperationType As Integer, ByVal MLDefaultLocation As Integer, ByVal strBillFrom As String, ByVal strSaleType As String, ByVal bIsPrintBill As Boolean, ByVal bPrintNameOther As Boolean, ByVal RestOrder As Boolean, ByVal bFromDisplay As Boolean, ByVal bFromSplit As Boolean, ByVal strPrintFrom As String, ByVal fgSubTotal As C1.Win.C1FlexGrid.C1FlexGrid, ByVal fgMOP As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ReprintMemoRights As Boolean, ByVal iPrintByType As Integer, ByVal iPackageCouponPrint As Integer, ByVal iReturnType As Integer, ByRef strReturnString As String)
    ''' <summary>
    ''' Unlike most signatures here, this delegate and the jobber receipt delegate below pass back
    ''' no result. Only the serial, the connection string and the station name reach the target.
    ''' </summary>
    Public Delegate Sub RecdFromCustomerPOSPrintASync(ByVal dblSerial As Double, ByVal strConString As String, ByVal stationname As String)
    Public Delegate Sub RecdFromJobberPOSPrintASync(ByVal dblSerial As Double, ByVal strConString As String, ByVal stationname As String)
    ''' <summary>
    ''' Report dates arrive as strings, alongside the date and time format strings, so any parsing
    ''' or formatting of the range is left to the bound method.
    ''' </summary>
    Public Delegate Sub SaleReportPosPrintASync(ByVal strConString As String, ByVal StationName As String, ByVal UserID As Integer, ByVal MLReportLocation As Integer, ByVal DisplayReportOfCurrentOperator As Integer, ByVal Serverdate As String, ByVal MainDateBillFormat As String, ByVal MainTimeDisplayFormat As String, ByVal DateRptFrom As String, ByVal DateRptTo As String, ByVal iReturnType As Integer, ByRef strReturnString As String)
    Public Delegate Sub PrintKOTProductionASync(ByVal dblSerial As Double, ByVal strQuery As String, ByVal strConString As String, ByVal StationName As String, ByVal MainDateDisplayFormat As String, ByVal MainTimeDisplayFormat As String, ByVal POSPrintOption As String, ByVal VoucherOption As String, ByVal SalesOperationType As Integer, ByVal iReturnType As Integer, ByRef strReturnString As String)
    Public Delegate Sub PrintPrepaidTransactionASync(ByVal dblSerial As Double, ByVal dblDeposit As Double, ByVal strConString As String, ByVal StationName As String, ByVal WindowsPrintOption As String, ByVal VoucherOption As String, ByVal MainDateDisplayFormat As String, ByVal MLCurrentLocation As Integer, ByVal iReturnType As Integer, ByRef strReturnString As String)
    Public Delegate Sub ServiceTicketASync(ByVal strCode As String, ByVal strConString As String, ByVal StationName As String, ByVal MLDefaultLocation As Integer, ByVal iReturnType As Integer, ByRef strReturnString As String)
    ''' <summary>
    ''' bPrintCOGS comes after the ByRef strReturnString, so a target method must also declare it
    ''' last for the signature to match.
    ''' </summary>
    Public Delegate Sub XANDZReportPrintASync(ByVal strconstring As String, ByVal strWhere As String, ByVal StationName As String, ByVal MainDateDisplayFormat As String, ByVal MainTimeDisplayFormat As String, ByVal DigitAfterDecimalQty As Integer, ByVal DigitAfterDecimalRateANDAmount As Integer, ByVal iTransactionID As Integer, ByVal ReportType As String, ByVal VoucherDate As String, ByVal iLocationId As Integer, ByVal iStaionID As Integer, ByVal strBatch As String, ByVal iUserId As Integer, ByVal strMOPQuery As String, ByVal bDepartmentAnalysis As Boolean, ByVal bHourlySales As Boolean, ByVal bPrintDetail As Boolean, ByVal bRemoveLineWithZero As Boolean, ByVal Status As String, ByVal iCreateLocationID As Integer, ByVal iReturnType As Integer, ByRef strReturnString As String, ByVal bPrintCOGS As Boolean)
#End Region

#End Region

#Region " Enumerations "

    ''' <summary>
    ''' Being Private, this enum can only be used by code inside Printing. Its members run from 0 to
    ''' 18 with no gaps, so each can serve as a zero-based position. Inserting or reordering a
    ''' member shifts the value of every later member, and anything that depends on those numbers
    ''' shifts with it.
    ''' </summary>
    Private Enum Table
        Header = 0
        Detail = 1
        ContainerDetail = 2
        ContainerSummary = 3
        ChargesDetail = 4
        CostCenterDetail = 5
        ReferenceDetail = 6
        ProductUDF = 7
        Payment = 8
        AccountUDF = 9
        CustomerUDF = 10
        OrderChild = 11
        Company = 12
        TaxDetail = 13
        TaxSummary = 14
        GiftVoucher = 15
        Packages = 16
        Employee = 17
        CreditNote = 18
    End Enum

#End Region

End Class
