-- Sample rows for the clsPrint example: station POS1 (bill printer BillPrinter) and the kitchen station Kitchen
-- (printer GrillPrinter), and bill 501 of table T3 whose KOT 41 holds two dishes and a modifier.
DELETE FROM OPOSMaster WHERE OPOSID IN (11, 12);
DELETE FROM StationMaster WHERE StationID IN (1, 12);
DELETE FROM SaleHeader WHERE SerialNumber = 501.0001;
DELETE FROM SaleDetail WHERE SerialNumber = 501.0001;
DELETE FROM RestKOT WHERE SerialNumber = 41.0001;
DELETE FROM RestMenuChild WHERE MenuID = 11;
DELETE FROM ProductMaster WHERE ProductID IN ('EX1', 'EX2', 'EX3');
DELETE FROM UserMaster WHERE UserID = 11;
DELETE FROM CounterMaster WHERE CounterID = 11;
DELETE FROM CustomerDetail WHERE CustomerID = 'EX1';
DELETE FROM LocationMaster WHERE LocationID = 1;
DELETE FROM ServiceModeMaster WHERE ServiceModeID = 0;
DELETE FROM SalesPersonMaster WHERE SalesPersonID = 0;
DELETE FROM SeatMaster WHERE SeatID = 0;

INSERT INTO OPOSMaster (OPOSID, OPOSName, OPOSType, DriverType, DevicePort, PNoOfCols, NoOfColsCondense, NumberOfCopy,
    PNoOfLinesBeforePrint, PNoOfLinesAfterPrint, PCutPaperAfterPrint, OpenDrawer, PrintLogo, LDDisplayMode, LDBlinkRate,
    LDNoOfLine, LDNoOfCharacter, HTMLCSSStyle, StandardNormal, StandardBold, CondenseNormal, CondenseBold, DblWidthNormal,
    DblWidthBold, CenterAlign, LeftAlign, CutCommand, BuzzerCommand, CashDrawerCommand, BarcodeCommand) VALUES
    (11, 'BillPrinter', 1, 211, 0, 40, 0, 1, 0, 1, 0, 58, 0, '', 0, 2, 20, '', '', '', '', '', '', '', '', '', '', '', '', ''),
    (12, 'GrillPrinter', 1, 211, 0, 40, 0, 1, 0, 1, 0, 58, 0, '', 0, 2, 20, '', '', '', '', '', '', '', '', '', '', '', '', '');
INSERT INTO StationMaster (StationID, StationName, BillPrinter, CashDrawer, BCPrinterID, LocalKOT) VALUES
    (1, 'POS1', 11, 0, 0, 0), (12, 'Kitchen', 12, 0, 0, 0);
INSERT INTO UserMaster (UserID, UserName, PrintName) VALUES (11, 'meera', 'Meera');
INSERT INTO LocationMaster (LocationID, LocationName, CompanyName) VALUES (1, 'Main', 'Harbour Cafe');
INSERT INTO CustomerDetail (CustomerID, CustomerName) VALUES ('EX1', 'Walk-in');
INSERT INTO ServiceModeMaster VALUES (0, '[NONE]');
INSERT INTO SalesPersonMaster VALUES (0, '[None]', '');
INSERT INTO SeatMaster VALUES (0, '');
INSERT INTO CounterMaster VALUES (11, 'Grill');
INSERT INTO ProductMaster (ProductID, ProductName, PrintName, PrintNameOther, UserDefinedCode) VALUES
    ('EX1', 'Grilled Fish', 'Grilled Fish', '', 'GF'), ('EX2', 'Garlic Bread', 'Garlic Bread', '', 'GB'),
    ('EX3', 'No Chilli', 'No Chilli', '', 'NC');
INSERT INTO RestMenuChild (MenuID, ProductID, CounterID, PrintTag) VALUES (11, 'EX1', 11, 58), (11, 'EX2', 11, 58);
INSERT INTO RestKOT (SerialNumber, NewKOTNumber, KOTIDPrefix, KOTIDYMD, KOTDateTime, DeliveryDateTime) VALUES
    (41.0001, 41, '', '', '2024-06-01 19:05', '2024-06-01 19:05');
INSERT INTO SaleHeader (SerialNumber, VoucherID, VoucherDate, VchIDPrefix, VchIDYMD, VchNumber, CreateLocationID,
    LocationID, StationID, UserID, CustomerID, HDSerial, DeliveryType, TableName, TagOfTable, NoOfPax, ServiceModeID,
    IsPrinted, Packages) VALUES
    (501.0001, 1, '2024-06-01 19:05', '', '', 501, 1, 1, 1, 11, 'EX1', 0, 0, 'T3', '', 2, 0, 0, 0);
INSERT INTO SaleDetail (SerialNumber, SrlNo, SaleType, ProductID, ModifierProductID, Quantity, SaleRate,
    FinalSaleAmount, Remarks, MenuID, PrinterID, StationID, UserID, SalesPersonID, SeatID, OrderNumber, KOTNumber,
    CancellationReasonID, IsPrinted) VALUES
    (501.0001, 1, 4, 'EX1', 'EX1', 1, 420, 420, '', 11, 12, 12, 11, 0, 0, 1, 41.0001, 0, 0),
    (501.0001, 2, 5, 'EX3', 'EX1', 1, 0, 0, '', 11, 12, 12, 11, 0, 0, 1, 41.0001, 0, 0),
    (501.0001, 3, 4, 'EX2', 'EX2', 2, 90, 180, 'extra butter', 11, 12, 12, 11, 0, 0, 1, 41.0001, 0, 0);
