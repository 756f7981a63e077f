-- Tables and views read or written by clsPrint and XMLUtility, in plain T-SQL.
-- Keys of vouchers (SerialNumber and the columns that point at one) are numeric(18,4): serial numbers
-- are made as LastNumber + "." + four-digit location, e.g. 12.0001. Amounts, rates and quantities are
-- numeric(18,3). Flags read with CBool or compared with True are bit; flags summed or taken by MAX
-- (SaleDetail.IsPrinted, CustomerMaster.Status) are int.

-- Printers and other POS devices. Read by Printing.vb, Printing.SetVariables.vb, Printing.PrinterCommandsAndKOT.vb, Printing.PrintKOTItems.vb, Printing.AddressesAndPrinterVariables.vb, Printing.PrinterCodesAndCashDrawer.vb, Printing.PrintKOTProduction.vb, PrintingQuery
CREATE TABLE OPOSMaster (
    OPOSID int NOT NULL,
    OPOSName nvarchar(100),
    OPOSType int,
    DriverType int,
    DevicePort int,
    PNoOfCols int,
    NoOfColsCondense int,
    NumberOfCopy int,
    PNoOfLinesBeforePrint int,
    PNoOfLinesAfterPrint int,
    PCutPaperAfterPrint bit,
    OpenDrawer int,
    PrintLogo bit,
    LogoFile nvarchar(260),
    PrintFormat nvarchar(100),
    IsFixed bit,
    IsActive bit,
    LDDisplayMode nvarchar(50),
    LDBlinkRate int,
    LDNoOfLine int,
    LDNoOfCharacter int,
    HTMLCSSStyle nvarchar(max),
    StandardNormal nvarchar(100),
    StandardBold nvarchar(100),
    CondenseNormal nvarchar(100),
    CondenseBold nvarchar(100),
    DblWidthNormal nvarchar(100),
    DblWidthBold nvarchar(100),
    CenterAlign nvarchar(100),
    LeftAlign nvarchar(100),
    CutCommand nvarchar(100),
    BuzzerCommand nvarchar(100),
    CashDrawerCommand nvarchar(100),
    BarcodeCommand nvarchar(100)
)
GO

-- Stations and their bill printer, cash drawer and barcode printer. Read by Printing.SetVariables.vb, Printing.AddressesAndPrinterVariables.vb, Printing.PrinterCodesAndCashDrawer.vb, Printing.PrintKOTProduction.vb, Printing.PrintBarcodeLabelInDOS.vb, mdlBarcode
CREATE TABLE StationMaster (
    StationID int NOT NULL,
    StationName nvarchar(100),
    BillPrinter int,
    CashDrawer int,
    BCPrinterID int,
    LocalKOT bit
)
GO

-- Printer redirection per printer and station. Read by Printing.SetVariables.vb, Printing.AddressesAndPrinterVariables.vb, PrintingQuery
CREATE TABLE PrinterRedirectMaster (
    OPOSID int,
    StationID int,
    RedirectOPOSID int,
    RedirectStationID int
)
GO

-- Read by Printing.SetVariables.vb, Printing.CouponsAndAmountInWords.vb, Printing.VoucherPosPrint.vb, LocationDetail
CREATE TABLE CurrencyMaster (
    CurrencyID int NOT NULL,
    Symbol nvarchar(10),
    FormalName nvarchar(50),
    SymbolForDecimalPortion nvarchar(50),
    AmtInWordType int,
    DigitAfterDecimal int
)
GO

-- Locations (companies). Read by Printing.SetVariables.vb, Printing.CouponsAndAmountInWords.vb, Printing.VoucherPosPrint.vb, Printing.PrintCountingSlip.vb, Printing.XANDZReportPrint.vb, clsXmlUtility, LocationDetail
CREATE TABLE LocationMaster (
    LocationID int NOT NULL,
    LocationName nvarchar(100),
    LocationCode nvarchar(10),
    CompanyName nvarchar(100),
    Address1 nvarchar(100),
    Address2 nvarchar(100),
    Address3 nvarchar(100),
    StreetNumber nvarchar(20),
    StreetID int,
    LocalityID int,
    CityID int,
    Pincode nvarchar(20),
    Phone nvarchar(50),
    EMail nvarchar(100),
    Website nvarchar(100),
    PANNo nvarchar(50),
    CSTNo nvarchar(50),
    VATNo nvarchar(50),
    ServiceTaxNo nvarchar(50),
    Region nvarchar(50),
    ActivateScheme bit,
    CurrencyID int,
    IsActive bit,
    DataSendID int
)
GO

-- Address masters. Read by PrintingQuery, Printing.VoucherPosPrint.vb, Printing.SaleAndStockReports.vb, Printing.ServiceTicketAndOrderPrint.vb, LocationDetail
CREATE TABLE CityMaster (
    CityID int NOT NULL,
    CityName nvarchar(100),
    StateID int
)
GO

CREATE TABLE StateMaster (
    StateID int NOT NULL,
    StateName nvarchar(100),
    CountryID int
)
GO

CREATE TABLE CountryMaster (
    CountryID int NOT NULL,
    CountryName nvarchar(100)
)
GO

CREATE TABLE StreetMaster (
    StreetID int NOT NULL,
    StreetName nvarchar(100)
)
GO

CREATE TABLE LocalityMaster (
    LocalityID int NOT NULL,
    LocalityName nvarchar(100)
)
GO

-- Users. Read by PrintingQuery, Printing.VoucherPosPrint.vb, Printing.MOPSummary.vb, Printing.PrintPrepaidTransaction.vb, Printing.JobberAndCustomerVouchers.vb, Printing.InventoryVoucherPrint.vb, Printing.PrintCountingSlip.vb, Printing.XANDZReportPrint.vb, Printing.PrintFoodTagBarcodeInDOS.vb, clsDataAccess.SaveData
CREATE TABLE UserMaster (
    UserID int NOT NULL,
    UserName nvarchar(50),
    PrintName nvarchar(50),
    Password nvarchar(100)
)
GO

-- Sale bills. Read by PrintingQuery, Printing.CouponsAndAmountInWords.vb, Printing.SaleAndStockReports.vb, Printing.MOPSummary.vb, Printing.ServiceTicketAndOrderPrint.vb, Printing.ShowPreview.vb, Printing.CreateCustStatement.vb, Printing.XANDZReportPrint.vb, Printing.PrintFoodTagBarcodeInDOS.vb, SP_KOTPrinting, sp_TouchPOSBillPrint
CREATE TABLE SaleHeader (
    SerialNumber numeric(18,4) NOT NULL,
    VoucherID int,
    VoucherDate datetime,
    VchIDPrefix nvarchar(20),
    VchIDYMD nvarchar(20),
    VchNumber int,
    CreateLocationID int,
    ModifyLocationID int,
    LocationID int,
    StationID int,
    UserID int,
    SessionID nvarchar(50),
    BatchID nvarchar(20),
    CustomerID nvarchar(20),
    AddressType int,
    CompanyName nvarchar(100),
    Address1 nvarchar(100),
    Address2 nvarchar(100),
    Address3 nvarchar(100),
    StreetNumber nvarchar(20),
    StreetID int,
    LocalityID int,
    CityID int,
    Pincode nvarchar(20),
    Remarks nvarchar(500),
    Narration nvarchar(500),
    QtyTotal numeric(18,3),
    TaxTotal numeric(18,3),
    SubTotal numeric(18,3),
    RoundOffAmt numeric(18,3),
    BillAmount numeric(18,3),
    CRMPoints numeric(18,3),
    IsPrinted int,
    Status int,
    NoOfPax int,
    ServiceModeID int,
    LayoutID int,
    TableName nvarchar(50),
    TagOfTable nvarchar(50),
    DiscountCouponID int,
    HDSerial int,
    DeliveryType int,
    DateTimeIn datetime,
    DateTimeOut datetime,
    BillReference nvarchar(50),
    ReservationID nvarchar(20),
    Packages int
)
GO

-- Sale bill lines. Read by PrintingQuery, Printing.PrinterCommandsAndKOT.vb, Printing.CouponsAndAmountInWords.vb, Printing.SaleAndStockReports.vb, Printing.MOPSummary.vb, Printing.ServiceTicketAndOrderPrint.vb, Printing.CreateCustStatement.vb, Printing.XANDZReportPrint.vb, Printing.PrintFoodTagBarcodeInDOS.vb, both procedures
CREATE TABLE SaleDetail (
    SerialNumber numeric(18,4) NOT NULL,
    SrlNo int,
    SaleType int,
    ProductID nvarchar(20),
    ModifierProductID nvarchar(20),
    ChildID nvarchar(10),
    LocationCode nvarchar(10),
    ProductChildID nvarchar(40),
    WarehouseID int,
    Quantity numeric(18,3),
    MRP numeric(18,3),
    SaleRate numeric(18,3),
    FinalSaleRate numeric(18,3),
    FinalSaleAmount numeric(18,3),
    IncludeInRate bit,
    TaxID int,
    TaxRate numeric(18,3),
    TaxAmount numeric(18,3),
    TaxID1 int,
    TaxID2 int,
    TaxID3 int,
    TaxID4 int,
    TaxAmount1 numeric(18,3),
    TaxAmount2 numeric(18,3),
    TaxAmount3 numeric(18,3),
    TaxAmount4 numeric(18,3),
    TaxableValue1 numeric(18,3),
    TaxableValue2 numeric(18,3),
    TaxableValue3 numeric(18,3),
    TaxableValue4 numeric(18,3),
    DiscountProduct numeric(18,3),
    DiscountManual numeric(18,3),
    DiscountFinal numeric(18,3),
    ChargesPercent numeric(18,3),
    ChargesAmount numeric(18,3),
    SchemeID int,
    SchemeDiscAmt numeric(18,3),
    SalesPersonID int,
    Remarks nvarchar(500),
    MenuID int,
    PrinterID int,
    StationID int,
    UserID int,
    UserStationID int,
    SeatID int,
    OrderNumber int,
    KOTNumber numeric(18,4),
    CancellationReasonID int,
    IsPrinted int
)
GO

-- Read by Printing.MOPSummary.vb, Printing.CreateCustStatement.vb, Printing.XANDZReportPrint.vb, sp_TouchPOSBillPrint
CREATE TABLE SalePayment (
    SerialNumber numeric(18,4) NOT NULL,
    MOPID int,
    Amount numeric(18,3),
    TenderAmount numeric(18,3),
    ReturnAmount numeric(18,3),
    ExchangeRate numeric(18,6),
    CardSerial int,
    IsTIP bit
)
GO

-- Sale returns. Read by Printing.MOPSummary.vb, Printing.CreateCustStatement.vb, Printing.XANDZReportPrint.vb, GetPreviewQuery
CREATE TABLE SaleReturnHeader (
    SerialNumber numeric(18,4) NOT NULL,
    VoucherID int,
    VoucherDate datetime,
    VchIDPrefix nvarchar(20),
    VchIDYMD nvarchar(20),
    VchNumber int,
    CreateLocationID int,
    LocationID int,
    StationID int,
    UserID int,
    BatchID nvarchar(20),
    CustomerID nvarchar(20),
    BillAmount numeric(18,3),
    RoundOffAmt numeric(18,3),
    NoOfPax int,
    DateTimeOut datetime
)
GO

CREATE TABLE SaleReturnDetail (
    SerialNumber numeric(18,4) NOT NULL,
    SrlNo int,
    ProductID nvarchar(20),
    ChildID nvarchar(10),
    LocationCode nvarchar(10),
    ProductChildID nvarchar(40),
    WarehouseID int,
    Quantity numeric(18,3),
    SaleRate numeric(18,3),
    FinalSaleAmount numeric(18,3),
    DiscountFinal numeric(18,3),
    IncludeInRate bit,
    TaxID int,
    TaxRate numeric(18,3),
    TaxAmount numeric(18,3),
    TaxID1 int,
    TaxID2 int,
    TaxID3 int,
    TaxID4 int,
    TaxAmount1 numeric(18,3),
    TaxAmount2 numeric(18,3),
    TaxAmount3 numeric(18,3),
    TaxAmount4 numeric(18,3),
    TaxableValue1 numeric(18,3),
    TaxableValue2 numeric(18,3),
    TaxableValue3 numeric(18,3),
    TaxableValue4 numeric(18,3),
    CancellationReasonID int
)
GO

CREATE TABLE SaleReturnPayment (
    SerialNumber numeric(18,4) NOT NULL,
    MOPID int,
    Amount numeric(18,3),
    TenderAmount numeric(18,3),
    ReturnAmount numeric(18,3),
    ExchangeRate numeric(18,6),
    CardSerial int
)
GO

-- Sale orders. Read by PrintingQuery, Printing.MOPSummary.vb, Printing.ServiceTicketAndOrderPrint.vb, Printing.XANDZReportPrint.vb, GetPreviewQuery
CREATE TABLE SaleOrderHeader (
    SerialNumber numeric(18,4) NOT NULL,
    VoucherID int,
    VoucherDate datetime,
    VchIDPrefix nvarchar(20),
    VchIDYMD nvarchar(20),
    VchNumber int,
    CreateLocationID int,
    LocationID int,
    StationID int,
    UserID int,
    BatchID nvarchar(20),
    CustomerID nvarchar(20),
    DeliveryDate datetime,
    AccountSerialNumber numeric(18,4),
    BillAmount numeric(18,3),
    RoundOffAmt numeric(18,3)
)
GO

CREATE TABLE SaleOrderDetail (
    SerialNumber numeric(18,4) NOT NULL,
    SrlNo int,
    ProductID nvarchar(20),
    ProductChildID nvarchar(40),
    Quantity numeric(18,3),
    SaleRate numeric(18,3),
    TaxID int,
    TaxRate numeric(18,3),
    TaxAmount numeric(18,3),
    FinalSaleAmount numeric(18,3),
    DiscountFinal numeric(18,3)
)
GO

CREATE TABLE SaleOrderPayment (
    SerialNumber numeric(18,4) NOT NULL,
    MOPID int,
    Amount numeric(18,3),
    TenderAmount numeric(18,3),
    ReturnAmount numeric(18,3)
)
GO

-- Delivery challans. Read by GetPreviewQuery
CREATE TABLE SaleChallanHeader (
    SerialNumber numeric(18,4) NOT NULL,
    VoucherID int,
    VoucherDate datetime,
    VchIDPrefix nvarchar(20),
    VchNumber int,
    LocationID int,
    UserID int,
    CustomerID nvarchar(20),
    BillAmount numeric(18,3)
)
GO

CREATE TABLE SaleChallanDetail (
    SerialNumber numeric(18,4) NOT NULL,
    SrlNo int,
    ProductID nvarchar(20),
    ProductChildID nvarchar(40),
    Quantity numeric(18,3),
    SaleRate numeric(18,3),
    DiscountFinal numeric(18,3),
    FinalSaleAmount numeric(18,3)
)
GO

-- Modes of payment. Read by Printing.MOPSummary.vb, Printing.PrintPrepaidTransaction.vb, Printing.CreateCustStatement.vb, Printing.PrintCountingSlip.vb, Printing.XANDZReportPrint.vb, sp_TouchPOSBillPrint
CREATE TABLE ModeOfPayment (
    MOPID int NOT NULL,
    MOPName nvarchar(50),
    MOPTypeID int,
    AccountID int
)
GO

-- Customers with their printable address (Cu_ columns; the "A" columns are the alternate address).
-- Read by PrintingQuery, Printing.ServiceTicketAndOrderPrint.vb, Printing.JobberAndCustomerVouchers.vb, SyveRio.Printing.vb, mdlBarcode.NewCustomerTicket, both procedures
CREATE TABLE CustomerDetail (
    CustomerID nvarchar(20) NOT NULL,
    CardID nvarchar(20),
    Salutation nvarchar(20),
    CustomerName nvarchar(100),
    CompanyName nvarchar(100),
    Address1 nvarchar(100),
    Address2 nvarchar(100),
    Address3 nvarchar(100),
    StreetNumber nvarchar(20),
    StreetName nvarchar(100),
    LocalityName nvarchar(100),
    CityName nvarchar(100),
    StateName nvarchar(100),
    CountryName nvarchar(100),
    Pincode nvarchar(20),
    Phone nvarchar(50),
    Mobile nvarchar(50),
    Fax nvarchar(50),
    EMail nvarchar(100),
    Website nvarchar(100),
    Address1A nvarchar(100),
    Address2A nvarchar(100),
    Address3A nvarchar(100),
    StreetNumberA nvarchar(20),
    StreetNameA nvarchar(100),
    LocalityNameA nvarchar(100),
    CityNameA nvarchar(100),
    StateNameA nvarchar(100),
    CountryNameA nvarchar(100),
    PincodeA nvarchar(20),
    PhoneA nvarchar(50),
    MobileA nvarchar(50),
    FaxA nvarchar(50),
    WebsiteA nvarchar(100),
    EMailA nvarchar(100),
    AllowCreditSale bit,
    AccountID int,
    CardTypeName nvarchar(50),
    CardIssueDate datetime,
    BirthDate datetime,
    AnniversaryDate datetime,
    DiscountPercent numeric(18,3),
    OpeningPoint numeric(18,3),
    EarnedPoint numeric(18,3),
    RedeemedPoint numeric(18,3),
    BalancePoint numeric(18,3),
    Remarks nvarchar(500)
)
GO

-- Customers and their prepaid cards. Read by Printing.ServiceTicketAndOrderPrint.vb, Printing.PrintPrepaidTransaction.vb, Printing.CreateCustStatement.vb
CREATE TABLE CustomerMaster (
    CustomerID nvarchar(20) NOT NULL,
    CustomerName nvarchar(100),
    FirstName nvarchar(50),
    SalutationID int,
    Mobile nvarchar(50),
    CardID nvarchar(20),
    CardSerial int,
    Status int,
    [Limit] numeric(18,3),
    Spent numeric(18,3),
    Deposit numeric(18,3)
)
GO

-- Restaurant and bill masters. Read by PrintingQuery, Printing.PrintFoodTagBarcodeInDOS.vb, SP_KOTPrinting
CREATE TABLE LayoutMaster (
    LayoutID int NOT NULL,
    LayoutName nvarchar(50)
)
GO

CREATE TABLE ServiceModeMaster (
    ServiceModeID int NOT NULL,
    ServiceModeName nvarchar(50)
)
GO

CREATE TABLE SchemeMaster (
    SchemeID int NOT NULL,
    SchemeName nvarchar(100)
)
GO

CREATE TABLE SalesPersonMaster (
    SalesPersonID int NOT NULL,
    SalesPersonName nvarchar(100),
    SalesPersonInitial nvarchar(10)
)
GO

CREATE TABLE WarehouseMaster (
    WarehouseID int NOT NULL,
    WarehouseName nvarchar(100)
)
GO

CREATE TABLE CancellationReasonMaster (
    CancellationReasonID int NOT NULL,
    CancellationReasonName nvarchar(100),
    PrintOnKOT bit,
    PrintOnReceipt bit,
    ReduceInventory bit
)
GO

-- The reasons as XANDZReportPrint joins them for sale lines. Read by Printing.XANDZReportPrint.vb
CREATE VIEW CancellationReason AS
SELECT CancellationReasonID, CancellationReasonName, ReduceInventory FROM CancellationReasonMaster
GO

CREATE TABLE RestMenuMaster (
    MenuID int NOT NULL,
    MenuName nvarchar(100),
    GroupON int
)
GO

-- Menu items: counter, food-tag option (PrintTag) and sub menus (comma list). Read by PrintingQuery, Printing.PrintFoodTagBarcodeInDOS.vb, SP_KOTPrinting
CREATE TABLE RestMenuChild (
    MenuID int NOT NULL,
    ProductID nvarchar(20),
    CounterID int,
    PrintTag int,
    PreparationTime int,
    SubMenu nvarchar(200)
)
GO

CREATE TABLE CounterMaster (
    CounterID int NOT NULL,
    CounterName nvarchar(100)
)
GO

CREATE TABLE SeatMaster (
    SeatID int NOT NULL,
    SeatName nvarchar(50)
)
GO

CREATE TABLE MatrixListMaster (
    DataID int NOT NULL,
    DataName nvarchar(100)
)
GO

-- Kitchen order tickets; SaleDetail.KOTNumber holds RestKOT.SerialNumber. Read by PrintingQuery, SP_KOTPrinting
CREATE TABLE RestKOT (
    SerialNumber numeric(18,4) NOT NULL,
    NewKOTNumber int,
    KOTIDPrefix nvarchar(20),
    KOTIDYMD nvarchar(20),
    KOTDateTime datetime,
    DeliveryDateTime datetime
)
GO

CREATE TABLE RoomReservationDetail (
    ReservationID nvarchar(20) NOT NULL,
    RoomID int
)
GO

CREATE TABLE RoomMaster (
    RoomID int NOT NULL,
    PrintName nvarchar(50)
)
GO

-- Bill-wise references of accounting vouchers. Read by PrintingQuery (SaleOrder), Printing.VoucherPosPrint.vb
CREATE TABLE RefMaster (
    SerialNumber numeric(18,4) NOT NULL,
    AccountID int,
    RefName nvarchar(50),
    RefDate datetime,
    RefType int,
    ToBy int,
    DebitAmount numeric(18,3),
    CreditAmount numeric(18,3)
)
GO

-- Product masters. Read by PrintingQuery, Printing.SaleAndStockReports.vb, Printing.MOPSummary.vb, Printing.ServiceTicketAndOrderPrint.vb, Printing.CreateCustStatement.vb, Printing.JobberAndCustomerVouchers.vb, Printing.PrintBarcodeLabelInDOS.vb, Printing.InventoryVoucherPrint.vb, Printing.XANDZReportPrint.vb, Printing.PrintFoodTagBarcodeInDOS.vb, mdlBarcode, procedures
CREATE TABLE DepartmentMaster (
    DepartmentID int NOT NULL,
    DepartmentName nvarchar(100)
)
GO

CREATE TABLE ProductGroupMaster (
    ProductGroupID int NOT NULL,
    ProductGroupName nvarchar(100)
)
GO

CREATE TABLE UnitMaster (
    UnitID int NOT NULL,
    UnitName nvarchar(50)
)
GO

CREATE TABLE MatrixMaster (
    MatrixID int NOT NULL,
    MatrixName nvarchar(100),
    Field1Name nvarchar(50),
    Field2Name nvarchar(50),
    Field3Name nvarchar(50),
    Field4Name nvarchar(50),
    Field5Name nvarchar(50),
    Field6Name nvarchar(50)
)
GO

CREATE TABLE ProductMaster (
    ProductID nvarchar(20) NOT NULL,
    ProductName nvarchar(100),
    PrintName nvarchar(100),
    PrintNameOther nvarchar(100),
    UserDefinedCode nvarchar(50),
    UPCEAN nvarchar(50),
    UPCEAN1 nvarchar(50),
    UPCEAN2 nvarchar(50),
    UPCEAN3 nvarchar(50),
    UPCEAN4 nvarchar(50),
    DepartmentID int,
    ProductGroupID int,
    SubGroupName nvarchar(100),
    BrandName nvarchar(100),
    PrincipalCompanyName nvarchar(100),
    UnitID int,
    AlternateUnitName nvarchar(50),
    MatrixID int,
    ItemType int,
    TaxIDSale int,
    BinLocation nvarchar(50),
    Picture1 nvarchar(260),
    CouponFile nvarchar(260),
    ProductRemarks nvarchar(500),
    BarcodeRatio numeric(18,3),
    PrintBarcode bit,
    GenerateProduction bit,
    StandardCostPrice numeric(18,3),
    PMField1 nvarchar(100),
    PMField2 nvarchar(100),
    PMField3 nvarchar(100),
    PMField4 nvarchar(100),
    PMField5 nvarchar(100),
    PMField6 nvarchar(100),
    PMField7 nvarchar(100),
    PMField8 nvarchar(100),
    PMField9 nvarchar(100),
    PMField10 nvarchar(100)
)
GO

-- Products with the names of their department, group, unit and matrix
CREATE VIEW ProductDetail AS
SELECT P.ProductID, P.ProductName, P.PrintName, P.PrintNameOther, P.UserDefinedCode,
    P.UPCEAN, P.UPCEAN1, P.UPCEAN2, P.UPCEAN3, P.UPCEAN4,
    P.DepartmentID, D.DepartmentName, P.ProductGroupID, G.ProductGroupName, P.SubGroupName, P.BrandName,
    P.PrincipalCompanyName, P.UnitID, U.UnitName, P.AlternateUnitName, P.MatrixID, M.MatrixName,
    P.ItemType, P.TaxIDSale, P.BinLocation, P.Picture1, P.CouponFile, P.ProductRemarks, P.BarcodeRatio, P.PrintBarcode,
    P.PMField1, P.PMField2, P.PMField3, P.PMField4, P.PMField5, P.PMField6, P.PMField7, P.PMField8, P.PMField9, P.PMField10
FROM ProductMaster AS P
    LEFT JOIN DepartmentMaster AS D ON D.DepartmentID = P.DepartmentID
    LEFT JOIN ProductGroupMaster AS G ON G.ProductGroupID = P.ProductGroupID
    LEFT JOIN UnitMaster AS U ON U.UnitID = P.UnitID
    LEFT JOIN MatrixMaster AS M ON M.MatrixID = P.MatrixID
GO

-- Product children (batch, size, prices). Read by PrintingQuery, Printing.JobberAndCustomerVouchers.vb, Printing.PrintBarcodeLabelInDOS.vb, Printing.InventoryVoucherPrint.vb, Printing.XANDZReportPrint.vb, mdlBarcode, GenerateChildID
CREATE TABLE ProductChildMaster (
    ProductChildID nvarchar(40) NOT NULL,
    ProductID nvarchar(20),
    ChildID nvarchar(10),
    LocationCode nvarchar(10),
    AccountID int,
    Field1 nvarchar(100),
    Field2 nvarchar(100),
    Field3 nvarchar(100),
    MfgDate datetime,
    ExpDate datetime,
    List1 nvarchar(100),
    List2 nvarchar(100),
    List3 nvarchar(100),
    PurchaseCost numeric(18,3),
    SellingPrice numeric(18,3),
    MRP numeric(18,3),
    PlusPercent numeric(18,3),
    MinusPercent numeric(18,3),
    Markup numeric(18,3),
    Margin numeric(18,3),
    Discount numeric(18,3)
)
GO

-- Product children with the field captions of their product's matrix
CREATE VIEW ProductChildDetail AS
SELECT C.ProductChildID, C.ProductID, C.ChildID, C.LocationCode, C.AccountID, C.Field1, C.Field2, C.Field3,
    C.MfgDate, C.ExpDate, C.List1, C.List2, C.List3, C.PurchaseCost, C.SellingPrice, C.MRP,
    C.PlusPercent, C.MinusPercent, C.Markup, C.Margin, C.Discount,
    M.Field1Name, M.Field2Name, M.Field3Name, M.Field4Name, M.Field5Name, M.Field6Name
FROM ProductChildMaster AS C
    LEFT JOIN ProductMaster AS P ON P.ProductID = C.ProductID
    LEFT JOIN MatrixMaster AS M ON M.MatrixID = P.MatrixID
GO

-- Locations with the names of their street, locality, city, state, country and currency symbol.
-- Read by PrintingQuery, Printing.SaleAndStockReports.vb, Printing.MOPSummary.vb, Printing.ServiceTicketAndOrderPrint.vb, Printing.PrintPrepaidTransaction.vb, Printing.PrintCustStatement.vb, Printing.CreateCustStatement.vb, Printing.JobberAndCustomerVouchers.vb, Printing.InventoryVoucherPrint.vb, SyveRio.Printing.vb
CREATE VIEW LocationDetail AS
SELECT L.LocationID, L.LocationName, L.LocationCode, L.CompanyName, L.Address1, L.Address2, L.Address3,
    L.StreetNumber, L.StreetID, ST.StreetName, L.LocalityID, LO.LocalityName, L.CityID, C.CityName, S.StateName,
    CO.CountryName, L.Pincode, L.Phone, L.EMail, L.Website, L.PANNo, L.CSTNo, L.VATNo, L.ServiceTaxNo,
    L.Region, L.ActivateScheme, L.CurrencyID, CU.Symbol AS CurrencySymbol
FROM LocationMaster AS L
    LEFT JOIN StreetMaster AS ST ON ST.StreetID = L.StreetID
    LEFT JOIN LocalityMaster AS LO ON LO.LocalityID = L.LocalityID
    LEFT JOIN CityMaster AS C ON C.CityID = L.CityID
    LEFT JOIN StateMaster AS S ON S.StateID = C.StateID
    LEFT JOIN CountryMaster AS CO ON CO.CountryID = S.CountryID
    LEFT JOIN CurrencyMaster AS CU ON CU.CurrencyID = L.CurrencyID
GO

-- Stock on hand. Read by Printing.SaleAndStockReports.vb (StockReportPOSPrint)
CREATE TABLE Stock (
    LocationID int,
    ProductID nvarchar(20),
    Quantity numeric(18,3),
    SRate numeric(18,3)
)
GO

-- Taxes. Read by PrintingQuery, Printing.InventoryVoucherPrint.vb, Printing.XANDZReportPrint.vb, mdlBarcode, sp_TouchPOSBillPrint
CREATE TABLE TaxMaster (
    TaxID int NOT NULL,
    TaxName nvarchar(100),
    TaxValue numeric(18,3),
    IncludeInRate bit
)
GO

CREATE TABLE TaxChild (
    TaxID int,
    AccountID int,
    CalcMethod int,
    UserInputValue numeric(18,3)
)
GO

-- Recipes and last purchase rates for the cost of goods sold. Read by Printing.XANDZReportPrint.vb
CREATE TABLE ProductRecipeMaster (
    ProductID nvarchar(20),
    RecipeProductID nvarchar(20),
    RecipeQuantity numeric(18,3),
    Quantity numeric(18,3),
    Factor numeric(18,3),
    OverHead numeric(18,3)
)
GO

CREATE TABLE LastRate (
    ProductID nvarchar(20),
    PurchaseCost numeric(18,3)
)
GO

-- Accounts. Read by Printing.VoucherPosPrint.vb, Printing.JobberAndCustomerVouchers.vb, Printing.InventoryVoucherPrint.vb, Printing.XANDZReportPrint.vb, mdlBarcode
CREATE TABLE GroupMaster (
    GroupID int NOT NULL,
    ParentGroupID int
)
GO

CREATE TABLE AccountMaster (
    AccountID int NOT NULL,
    AccountName nvarchar(100),
    GroupID int
)
GO

-- Accounts (suppliers, jobbers) with their address. Read by Printing.JobberAndCustomerVouchers.vb, Printing.InventoryVoucherPrint.vb
CREATE TABLE AccountWithAdd (
    AccountID int NOT NULL,
    AccountName nvarchar(100),
    Address1 nvarchar(100),
    Address2 nvarchar(100),
    Address3 nvarchar(100),
    CityName nvarchar(100),
    StateName nvarchar(100),
    CountryName nvarchar(100),
    Pincode nvarchar(20),
    Phone nvarchar(50),
    Email nvarchar(100),
    WebSite nvarchar(100),
    PANNo nvarchar(50),
    CSTNo nvarchar(50),
    VATNo nvarchar(50),
    ServiceTaxNo nvarchar(50)
)
GO

CREATE TABLE CostCenterMaster (
    CostCenterID int NOT NULL,
    CostCenterName nvarchar(100)
)
GO

-- Accounting vouchers. Read by Printing.VoucherPosPrint.vb, Printing.XANDZReportPrint.vb
CREATE TABLE TransactionMaster (
    SerialNumber numeric(18,4) NOT NULL,
    VoucherID int,
    VoucherDate datetime,
    VchIDPrefix nvarchar(20),
    VchIDYMD nvarchar(20),
    VchNumber int,
    CreateLocationID int,
    LocationID int,
    StationID int,
    UserID int,
    BatchID nvarchar(20),
    Narration nvarchar(500)
)
GO

CREATE TABLE TransactionChild (
    SerialNumber numeric(18,4) NOT NULL,
    AccountID int,
    CostCenterID int,
    ToBy int,
    DebitAmount numeric(18,3),
    CreditAmount numeric(18,3),
    AssessableValue numeric(18,3)
)
GO

-- Voucher types and their numbering. Read by Printing.VoucherPosPrint.vb, Printing.JobberAndCustomerVouchers.vb, Printing.XANDZReportPrint.vb, SyveRio.Printing.vb, GenerateMemoID
CREATE TABLE VoucherMaster (
    VoucherID int NOT NULL,
    VoucherName nvarchar(100),
    VoucherTypeID int,
    Prefix nvarchar(20),
    StartingNumber int,
    NumberSystemID int
)
GO

-- Coded lists (To/By, numbering system, transaction types, salutations, ports).
CREATE TABLE FormatMaster (
    FormatID int NOT NULL,
    FormatType nvarchar(100)
)
GO

-- Prepaid card transactions. Read by Printing.PrintPrepaidTransaction.vb, Printing.CreateCustStatement.vb, Printing.XANDZReportPrint.vb
CREATE TABLE PrepaidTransaction (
    SerialNumber numeric(18,4) NOT NULL,
    VoucherDate datetime,
    VchIDPrefix nvarchar(20),
    VchIDYMD nvarchar(20),
    VchNumber int,
    CustomerID nvarchar(20),
    CardSerial int,
    TransactionType int,
    MOPID int,
    Amount numeric(18,3),
    ExchangeRate numeric(18,6),
    LocationID int,
    CreateLocationID int,
    StationID int,
    UserID int,
    BatchID nvarchar(20)
)
GO

-- Cash counted per mode of payment at the start and end of a batch (shift). DenominationOP and
-- DenominationCL hold the query that lists the counted notes. Read by Printing.PrintCountingSlip.vb, Printing.XANDZReportPrint.vb
CREATE TABLE CashDrawerBalancing (
    VoucherDate datetime,
    ClosingDate datetime,
    BatchID nvarchar(20),
    LocationID int,
    CreateLocationID int,
    StationID int,
    UserID int,
    MOPID int,
    Opening numeric(18,3),
    Closing numeric(18,3),
    DenominationOP nvarchar(max),
    DenominationCL nvarchar(max)
)
GO

CREATE TABLE BatchMaster (
    BatchID nvarchar(20) NOT NULL,
    LocationID int,
    StartDateTime datetime,
    EndDateTime datetime
)
GO

-- Service jobs: goods received from customers, sent to jobbers and back. Read by Printing.JobberAndCustomerVouchers.vb, SyveRio.Printing.vb
CREATE TABLE JobMaster (
    JobID int NOT NULL,
    JobName nvarchar(100)
)
GO

CREATE TABLE RecdCustHeader (
    SerialNumber numeric(18,4) NOT NULL,
    VoucherID int,
    VoucherDate datetime,
    VchIDPrefix nvarchar(20),
    VchIDYMD nvarchar(20),
    VchNumber int,
    LocationID int,
    UserID int,
    CustomerID nvarchar(20),
    QtyTotal numeric(18,3)
)
GO

CREATE TABLE RecdCustDetail (
    SerialNumber numeric(18,4) NOT NULL,
    ProductID nvarchar(20),
    ProductChildID nvarchar(40),
    JobID int,
    TrackNumber nvarchar(20),
    Quantity numeric(18,3),
    Remarks nvarchar(500),
    DeliveryDate datetime,
    IssCustQty numeric(18,3),
    BalQty numeric(18,3),
    IssueJobberQty numeric(18,3),
    RecdJobberQty numeric(18,3),
    BalJobQty numeric(18,3)
)
GO

CREATE TABLE IssueCustHeader (
    SerialNumber numeric(18,4) NOT NULL,
    VoucherID int,
    VoucherDate datetime,
    VchIDPrefix nvarchar(20),
    VchIDYMD nvarchar(20),
    VchNumber int,
    LocationID int,
    UserID int,
    CustomerID nvarchar(20),
    QtyTotal numeric(18,3)
)
GO

CREATE TABLE IssueCustDetail (
    SerialNumber numeric(18,4) NOT NULL,
    RecdSerialNumber numeric(18,4),
    ProductID nvarchar(20),
    ProductChildID nvarchar(40),
    JobID int,
    TrackNumber nvarchar(20),
    Quantity numeric(18,3),
    Remarks nvarchar(500)
)
GO

CREATE TABLE IssueJobberHeader (
    SerialNumber numeric(18,4) NOT NULL,
    VoucherID int,
    VoucherDate datetime,
    VchIDPrefix nvarchar(20),
    VchIDYMD nvarchar(20),
    VchNumber int,
    LocationID int,
    UserID int,
    AccountID int,
    QtyTotal numeric(18,3)
)
GO

CREATE TABLE IssueJobberDetail (
    SerialNumber numeric(18,4) NOT NULL,
    ProductID nvarchar(20),
    ProductChildID nvarchar(40),
    JobID int,
    TrackNumber nvarchar(20),
    Quantity numeric(18,3),
    Remarks nvarchar(500)
)
GO

CREATE TABLE RecdJobberHeader (
    SerialNumber numeric(18,4) NOT NULL,
    VoucherID int,
    VoucherDate datetime,
    VchIDPrefix nvarchar(20),
    VchIDYMD nvarchar(20),
    VchNumber int,
    LocationID int,
    UserID int,
    AccountID int,
    QtyTotal numeric(18,3)
)
GO

CREATE TABLE RecdJobberDetail (
    SerialNumber numeric(18,4) NOT NULL,
    IssJobSerialNumber numeric(18,4),
    ProductID nvarchar(20),
    ProductChildID nvarchar(40),
    JobID int,
    TrackNumber nvarchar(20),
    Quantity numeric(18,3),
    Remarks nvarchar(500)
)
GO

-- Purchases. Read by Printing.PrintBarcodeLabelInDOS.vb, Printing.InventoryVoucherPrint.vb, mdlBarcode (labels and purchase tickets)
CREATE TABLE PurchaseHeader (
    SerialNumber numeric(18,4) NOT NULL,
    VoucherID int,
    VoucherDate datetime,
    VchIDPrefix nvarchar(20),
    VchIDYMD nvarchar(20),
    VchNumber int,
    LocationID int,
    StationID int,
    UserID int,
    AccountID int,
    SupplierRef nvarchar(50),
    SupplierRefDate datetime,
    QtyTotal numeric(18,3),
    SubTotal numeric(18,3),
    RoundOffAmt numeric(18,3),
    BillAmount numeric(18,3),
    Narration nvarchar(500),
    UDFField1 nvarchar(100),
    UDFField2 nvarchar(100),
    UDFField3 nvarchar(100),
    UDFField4 nvarchar(100),
    UDFField5 nvarchar(100),
    UDFField6 nvarchar(100),
    UDFField7 nvarchar(100),
    UDFField8 nvarchar(100),
    UDFField9 nvarchar(100),
    UDFField10 nvarchar(100)
)
GO

CREATE TABLE PurchaseDetail (
    SerialNumber numeric(18,4) NOT NULL,
    SrlNo int,
    ProductID nvarchar(20),
    ChildID nvarchar(10),
    ProductChildID nvarchar(40),
    WarehouseID int,
    Quantity numeric(18,3),
    AlternateQty numeric(18,3),
    AlternateUnitID int,
    ConversionFactor numeric(18,3),
    InputRate numeric(18,3),
    InputRateUnitID int,
    PurchaseCost numeric(18,3),
    SellingRate numeric(18,3),
    ItemValue numeric(18,3),
    ChargesPercent numeric(18,3),
    ChargesAmount numeric(18,3),
    DiscountPercent numeric(18,3),
    DiscountAmount numeric(18,3),
    IncludeInRate bit,
    TaxID int,
    TaxRate numeric(18,3),
    TaxAmount numeric(18,3),
    TaxID1 int,
    TaxID2 int,
    TaxID3 int,
    TaxID4 int,
    TaxRate1 numeric(18,3),
    TaxRate2 numeric(18,3),
    TaxRate3 numeric(18,3),
    TaxRate4 numeric(18,3),
    TaxAmount1 numeric(18,3),
    TaxAmount2 numeric(18,3),
    TaxAmount3 numeric(18,3),
    TaxAmount4 numeric(18,3)
)
GO

CREATE TABLE PurchaseChallanHeader (
    SerialNumber numeric(18,4) NOT NULL,
    VoucherDate datetime,
    VchIDPrefix nvarchar(20),
    VchIDYMD nvarchar(20),
    VchNumber int,
    UserID int,
    AccountID int,
    SupplierRef nvarchar(50),
    QtyTotal numeric(18,3),
    SubTotal numeric(18,3),
    BillAmount numeric(18,3),
    UDFField1 nvarchar(100),
    UDFField2 nvarchar(100),
    UDFField3 nvarchar(100),
    UDFField4 nvarchar(100),
    UDFField5 nvarchar(100),
    UDFField6 nvarchar(100),
    UDFField7 nvarchar(100),
    UDFField8 nvarchar(100),
    UDFField9 nvarchar(100),
    UDFField10 nvarchar(100)
)
GO

CREATE TABLE PurchaseChallanDetail (
    SerialNumber numeric(18,4) NOT NULL,
    SrlNo int,
    ProductID nvarchar(20),
    ChildID nvarchar(10),
    ProductChildID nvarchar(40),
    Quantity numeric(18,3),
    AlternateQty numeric(18,3),
    PurchaseCost numeric(18,3)
)
GO

CREATE TABLE PurchaseOrderHeader (
    SerialNumber numeric(18,4) NOT NULL,
    VoucherDate datetime,
    VchIDPrefix nvarchar(20),
    VchIDYMD nvarchar(20),
    VchNumber int,
    UserID int,
    AccountID int,
    SupplierRef nvarchar(50),
    ApprovalNo int,
    QtyTotal numeric(18,3),
    SubTotal numeric(18,3),
    BillAmount numeric(18,3),
    UDFField1 nvarchar(100),
    UDFField2 nvarchar(100),
    UDFField3 nvarchar(100),
    UDFField4 nvarchar(100),
    UDFField5 nvarchar(100),
    UDFField6 nvarchar(100),
    UDFField7 nvarchar(100),
    UDFField8 nvarchar(100),
    UDFField9 nvarchar(100),
    UDFField10 nvarchar(100)
)
GO

CREATE TABLE PurchaseOrderDetail (
    SerialNumber numeric(18,4) NOT NULL,
    SrlNo int,
    ProductID nvarchar(20),
    ChildID nvarchar(10),
    ProductChildID nvarchar(40),
    Quantity numeric(18,3),
    AlternateQty numeric(18,3),
    PurchaseCost numeric(18,3)
)
GO

-- Stock journal and rate change vouchers whose items get labels. Read by Printing.PrintBarcodeLabelInDOS.vb
CREATE TABLE StockJournalHeader (
    SerialNumber numeric(18,4) NOT NULL,
    UDFField1 nvarchar(100),
    UDFField2 nvarchar(100),
    UDFField3 nvarchar(100),
    UDFField4 nvarchar(100),
    UDFField5 nvarchar(100),
    UDFField6 nvarchar(100),
    UDFField7 nvarchar(100),
    UDFField8 nvarchar(100),
    UDFField9 nvarchar(100),
    UDFField10 nvarchar(100)
)
GO

CREATE TABLE StockJournalDetail (
    SerialNumber numeric(18,4) NOT NULL,
    SrlNo int,
    JournalType int,
    ProductID nvarchar(20),
    ChildID nvarchar(10),
    ProductChildID nvarchar(40),
    Quantity numeric(18,3),
    AlternateQty numeric(18,3)
)
GO

CREATE TABLE RateChangeHeader (
    SerialNumber numeric(18,4) NOT NULL,
    UDFField1 nvarchar(100),
    UDFField2 nvarchar(100),
    UDFField3 nvarchar(100),
    UDFField4 nvarchar(100),
    UDFField5 nvarchar(100),
    UDFField6 nvarchar(100),
    UDFField7 nvarchar(100),
    UDFField8 nvarchar(100),
    UDFField9 nvarchar(100),
    UDFField10 nvarchar(100)
)
GO

CREATE TABLE RateChangeDetail (
    SerialNumber numeric(18,4) NOT NULL,
    SrlNo int,
    ProductID nvarchar(20),
    ChildID nvarchar(10),
    NewChild nvarchar(10),
    LocationCode nvarchar(10),
    ProductChildID nvarchar(40),
    Quantity numeric(18,3),
    SalePrice numeric(18,3)
)
GO

-- Stock transfers between locations. Read by Printing.InventoryVoucherPrint.vb
CREATE TABLE StockTransferHeader (
    SerialNumber numeric(18,4) NOT NULL,
    VoucherID int,
    VoucherDate datetime,
    VchIDPrefix nvarchar(20),
    VchIDYMD nvarchar(20),
    VchNumber int,
    FromLocationID int,
    ToLocationID int,
    FromWarehouseID int,
    ToWarehouseID int,
    StationID int,
    UserID int,
    Narration nvarchar(500),
    UDFField1 nvarchar(100),
    UDFField2 nvarchar(100),
    UDFField3 nvarchar(100),
    UDFField4 nvarchar(100),
    UDFField5 nvarchar(100),
    UDFField6 nvarchar(100),
    UDFField7 nvarchar(100),
    UDFField8 nvarchar(100),
    UDFField9 nvarchar(100),
    UDFField10 nvarchar(100)
)
GO

CREATE TABLE StockTransferDetail (
    SerialNumber numeric(18,4) NOT NULL,
    SrlNo int,
    ProductID nvarchar(20),
    ProductChildID nvarchar(40),
    Quantity numeric(18,3),
    AlternateQty numeric(18,3),
    AlternateUnitID int,
    ConversionFactor numeric(18,3)
)
GO

-- Voucher charges. Read by Printing.InventoryVoucherPrint.vb, Printing.XANDZReportPrint.vb, sp_TouchPOSBillPrint
CREATE TABLE ChargesMaster (
    ChargesID int NOT NULL,
    ChargesName nvarchar(100)
)
GO

CREATE TABLE ChargesDetail (
    SerialNumber numeric(18,4) NOT NULL,
    VoucherID int,
    ChargesSerialNumber int,
    ChargesID int,
    ChargesType int,
    Rate numeric(18,3),
    ChargesAmount numeric(18,3)
)
GO

-- Barcode printers and their label files. Read by Printing.PrintBarcodeLabelInDOS.vb, Printing.PrintFoodTagBarcodeInDOS.vb, mdlBarcode.InitFusionPrinterVariables
CREATE TABLE BarcodePrinterMaster (
    BCPrinterID int NOT NULL,
    BCPrinterName nvarchar(100),
    StationID int,
    PortID int,
    FileName nvarchar(260)
)
GO

-- Option data by option type (XML). Read by mdlBarcode.GetCodedNumber
CREATE TABLE OptionChild (
    OptionTypeID int NOT NULL,
    OptionData nvarchar(max)
)
GO

-- Serial number counters. Read by GenerateSerialNumber
CREATE TABLE AutoNumber (
    TableName nvarchar(100) NOT NULL,
    FieldName nvarchar(100) NOT NULL,
    LastNumber int
)
GO

-- This database's own location, version and GUID. Read by clsDataAccess.SaveData, clsXmlUtility
CREATE TABLE Server (
    LocationID int,
    DatabaseVersion float,
    MLGUID nvarchar(50)
)
GO

-- Which locations get which kinds of data. Read by SendDataToOutBox
CREATE TABLE DataSendChild (
    DataSendID int,
    DataID int,
    LocationID int,
    SyncData bit
)
GO

-- Replication queues. Read by SendDataToOutBox, SaveDataToInbox
CREATE TABLE OutBoxData (
    ID numeric(18,4) NOT NULL,
    OutBoxXML nvarchar(max),
    LocationID int,
    IsResponse bit,
    IsUploaded bit
)
GO

CREATE TABLE InboxData (
    ID numeric(18,4) NOT NULL,
    InboxXML nvarchar(max)
)
GO

-- Employees, their attendance (a row a day attended) and their pay lines by date; PayTypeID is
-- mdlStandard's OptionResult: Earnings 461, Deductions 462, Statutory_Deduction 463. Read by GetPreviewQuery (pay slip)
CREATE TABLE EmployeeMaster (
    EmpID nvarchar(20) NOT NULL,
    EmpName nvarchar(100)
)
GO

CREATE TABLE EmployeeAttendance (
    EmpID nvarchar(20) NOT NULL,
    AttendanceDate datetime
)
GO

CREATE TABLE EmployeePay (
    EmpID nvarchar(20) NOT NULL,
    PayDate datetime,
    PayTypeID int,
    PayName nvarchar(100),
    Amount numeric(18,3)
)
GO
