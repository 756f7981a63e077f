-- Rows the example starts from: this database is location 1 (HO); locations 2 and 3 are active, 4 is closed.
INSERT INTO Server (LocationID, DatabaseVersion, MLGUID) VALUES (1, 1.5, N'HO-0001');
INSERT INTO LocationMaster (LocationID, LocationName, LocationCode, IsActive, DataSendID) VALUES
    (1, N'Head office', N'HO', 1, 1), (2, N'Mall shop', N'MS', 1, 1), (3, N'Station kiosk', N'SK', 1, 1), (4, N'Old market', N'OM', 0, 1);
INSERT INTO AutoNumber (TableName, FieldName, LastNumber) VALUES (N'SaleHeader', N'SerialNumber', 120), (N'OutboxData', N'ID', 0);
INSERT INTO FormatMaster (FormatID, FormatType) VALUES (1, N'Yearly'), (2, N'Monthly'), (3, N'Daily');
INSERT INTO VoucherMaster (VoucherID, VoucherName, Prefix, StartingNumber, NumberSystemID) VALUES (1, N'Sale', N'S', 1, 2);
INSERT INTO SaleHeader (SerialNumber, VoucherID, VoucherDate, VchIDPrefix, VchNumber, CreateLocationID, BillAmount)
    VALUES (120.0001, 1, GETDATE(), N'S', 57, 1, 80);
INSERT INTO ProductChildMaster (ProductChildID, ProductID, ChildID, LocationCode, Field1) VALUES (N'TEA0003HO', N'TEA', N'0003', N'HO', N'Green');
INSERT INTO CustomerMaster (CustomerID, CustomerName) VALUES (N'C0009', N'Asha Rao');
