-- Kitchen order ticket data for one sale (Printing.PrintKOT, read by PrintKOTItems and PrintFoodTag).
-- Called as EXEC SP_KOTPrinting GroupingOn, PrintOnGrouping, IsRePrint, SerialNumber, PrintYMD, 0, KOTNumber,
-- where KOTNumber is '' (converted to 0, as T-SQL converts '' to float) for every KOT of the sale.
-- Result 1: one row per line to print, with the kitchen printer it goes to (after redirection), that
--   printer's settings and commands, and the bill, table and customer details. Rows come sorted by
--   KOTNumber, Group and CancellationReasonID, then an item's lines (same ModifierProductID) together in
--   SrlNo order. Group is the grouping value chosen by GroupingOn (78 department, 79 group, 80 sub group,
--   81 brand, 262 counter; anything else puts every line in one group). PrintOnGrouping and the sixth
--   argument only matter to the caller.
-- Result 2: the KOT numbers whose lines are not yet printed; the caller then sets their IsPrinted.
-- Result 3: one row whose first cell is a heading for a table that already had KOTs printed, or ''.
CREATE PROCEDURE SP_KOTPrinting
    @GroupingOn int,
    @PrintOnGrouping int,
    @IsRePrint int,
    @SerialNumber numeric(18,4),
    @PrintYMD int,
    @Reserved int,
    @KOTNumber float
AS
BEGIN
    SELECT D.SerialNumber, D.SrlNo, D.KOTNumber,
        ISNULL(CASE WHEN RK.NewKOTNumber = 0 THEN '' ELSE LTRIM(RTRIM(
            (CASE WHEN @PrintYMD = 1 THEN RK.KOTIDPrefix + (CASE WHEN LEN(RK.KOTIDPrefix) > 0 THEN '/' ELSE '' END)
                + RK.KOTIDYMD + (CASE WHEN LEN(RK.KOTIDYMD) > 0 THEN '/' ELSE '' END) ELSE '' END)
            + CONVERT(nvarchar(20), RK.NewKOTNumber))) END, '') AS KOT1,
        ISNULL(RK.KOTDateTime, H.VoucherDate) AS KOTDateTime,
        ISNULL(RK.DeliveryDateTime, H.VoucherDate) AS DeliveryDateTime,
        H.VchIDPrefix + (CASE WHEN H.VchIDPrefix <> '' THEN '/' ELSE '' END)
            + (CASE WHEN @PrintYMD = 1 THEN H.VchIDYMD + (CASE WHEN H.VchIDYMD <> '' THEN '/' ELSE '' END) ELSE '' END)
            + CONVERT(nvarchar(20), H.VchNumber) AS VchNumber,
        H.VoucherDate,
        CASE WHEN H.HDSerial = 0 THEN '' ELSE (CASE WHEN H.CreateLocationID = H.LocationID THEN ''
            ELSE CONVERT(nvarchar(20), H.CreateLocationID) + '/' END) + CONVERT(nvarchar(20), H.HDSerial) END AS HDSerial,
        ISNULL(H.DeliveryType, 0) AS DeliveryType,
        ISNULL(H.TableName, '') AS TableName,
        ISNULL(H.TagOfTable, '') AS TagOfTable,
        ISNULL(H.NoOfPax, 0) AS NoOfPax,
        ISNULL(CASE WHEN SMM.ServiceModeName <> '[NONE]' THEN SMM.ServiceModeName ELSE '' END, '') AS ServiceModeName,
        ISNULL(Room.PrintName, '') AS RoomName,
        ISNULL(UM.PrintName, '') AS DetailUserPrintName,
        ISNULL(SP.SalesPersonName, '[None]') AS SalesPersonName,
        ISNULL(Cu.CustomerID, '') AS Cu_CustomerID, ISNULL(Cu.CardID, '') AS Cu_CardID,
        ISNULL(Cu.Salutation, '') AS Cu_Salutation, ISNULL(Cu.CustomerName, '') AS Cu_Name,
        ISNULL(Cu.Mobile, '') AS Cu_Mobile, ISNULL(Cu.Phone, '') AS Cu_Phone,
        ISNULL(Cu.StreetNumber, '') AS Cu_StreetNumber, ISNULL(Cu.StreetName, '') AS Cu_StreetName,
        ISNULL(Cu.LocalityName, '') AS Cu_LocalityName,
        ISNULL(Cu.Address1, '') AS Cu_Add1, ISNULL(Cu.Address2, '') AS Cu_Add2, ISNULL(Cu.Address3, '') AS Cu_Add3,
        ISNULL(CASE WHEN Cu.CityName <> '[NONE]' THEN Cu.CityName ELSE '' END, '') AS Cu_City,
        ISNULL(CASE WHEN Cu.StateName <> '[NONE]' THEN Cu.StateName ELSE '' END, '') AS Cu_State,
        ISNULL(CASE WHEN Cu.CountryName <> '[NONE]' THEN Cu.CountryName ELSE '' END, '') AS Cu_Country,
        ISNULL(Cu.Pincode, '') AS Cu_Pincode,
        CASE @GroupingOn WHEN 78 THEN ISNULL(PM1.DepartmentName, '') WHEN 79 THEN ISNULL(PM1.ProductGroupName, '')
            WHEN 80 THEN ISNULL(PM1.SubGroupName, '') WHEN 81 THEN ISNULL(PM1.BrandName, '')
            WHEN 262 THEN ISNULL(CM1.CounterName, '') ELSE '' END AS [Group],
        D.SaleType, D.ProductID, D.ModifierProductID, D.Quantity, D.SaleRate, ISNULL(D.Remarks, '') AS Remarks,
        ISNULL(D.SeatID, 0) AS SeatID, ISNULL(TM.SeatName, '') AS SeatName,
        D.CancellationReasonID, ISNULL(RC.CancellationReasonName, '') AS CancellationReasonName,
        ISNULL(PM.PrintName, '') AS ProductName, ISNULL(PM.ProductName, '') AS ItemProductName,
        ISNULL(PM.PrintName, '') AS ItemPrintName, ISNULL(PM.PrintNameOther, '') AS ItemPrintNameOther,
        ISNULL(PM.UnitName, '') AS UnitName, ISNULL(PM.UserDefinedCode, '') AS UserDefinedCode,
        ISNULL(PM.ProductRemarks, '') AS ProductRemarks,
        ISNULL(RC1.PrintTag, 58) AS PrintTag,
        ISNULL(RO.OPOSID, P.OPOSID) AS PrinterID,
        ISNULL(RO.OPOSName, P.OPOSName) AS PrinterName,
        CASE WHEN RS.StationID IS NOT NULL THEN RS.StationName WHEN D.PrinterID = 0 THEN SM10.StationName
            ELSE ISNULL(St.StationName, '') END AS StationName,
        P.OPOSName AS FromPrinter,
        CASE WHEN D.PrinterID = 0 THEN SM10.StationName ELSE ISNULL(St.StationName, '') END AS FromStation,
        ISNULL(RO.OPOSName, '') AS ToPrinter,
        ISNULL(RS.StationName, '') AS ToStation,
        SM10.StationName AS VchStationName,
        ISNULL(SM10.LocalKOT, 0) AS LocalKOT,
        ISNULL(LPM.OPOSName, '[None]') AS LocalBillPrinter,
        P.DriverType, P.DevicePort, P.PNoOfCols, P.NoOfColsCondense, P.NumberOfCopy,
        P.PNoOfLinesBeforePrint, P.PNoOfLinesAfterPrint, P.PCutPaperAfterPrint, P.HTMLCSSStyle,
        P.StandardNormal, P.StandardBold, P.CondenseNormal, P.CondenseBold, P.DblWidthBold,
        P.CenterAlign, P.LeftAlign, P.CutCommand, P.BuzzerCommand
    FROM SaleHeader AS H
        INNER JOIN SaleDetail AS D ON D.SerialNumber = H.SerialNumber
        INNER JOIN StationMaster AS SM10 ON SM10.StationID = H.StationID
        INNER JOIN OPOSMaster AS P ON P.OPOSID = (CASE WHEN D.PrinterID = 0 THEN SM10.BillPrinter ELSE D.PrinterID END)
        LEFT JOIN OPOSMaster AS LPM ON LPM.OPOSID = SM10.BillPrinter
        LEFT JOIN StationMaster AS St ON St.StationID = D.StationID
        LEFT JOIN PrinterRedirectMaster AS PRM ON PRM.OPOSID = P.OPOSID
            AND PRM.StationID = (CASE WHEN D.PrinterID = 0 THEN H.StationID ELSE D.StationID END)
        LEFT JOIN OPOSMaster AS RO ON RO.OPOSID = PRM.RedirectOPOSID
        LEFT JOIN StationMaster AS RS ON RS.StationID = PRM.RedirectStationID
        LEFT JOIN RestKOT AS RK ON RK.SerialNumber = D.KOTNumber
        LEFT JOIN ServiceModeMaster AS SMM ON SMM.ServiceModeID = H.ServiceModeID
        LEFT JOIN CustomerDetail AS Cu ON Cu.CustomerID = H.CustomerID
        LEFT JOIN RoomReservationDetail AS RRD ON RRD.ReservationID = H.ReservationID
        LEFT JOIN RoomMaster AS Room ON Room.RoomID = RRD.RoomID
        LEFT JOIN UserMaster AS UM ON UM.UserID = D.UserID
        LEFT JOIN SalesPersonMaster AS SP ON SP.SalesPersonID = D.SalesPersonID
        LEFT JOIN SeatMaster AS TM ON TM.SeatID = D.SeatID
        LEFT JOIN CancellationReasonMaster AS RC ON RC.CancellationReasonID = D.CancellationReasonID
        LEFT JOIN ProductDetail AS PM ON PM.ProductID = D.ProductID
        LEFT JOIN ProductDetail AS PM1 ON PM1.ProductID = D.ModifierProductID
        LEFT JOIN RestMenuChild AS RC1 ON RC1.MenuID = D.MenuID AND RC1.ProductID = D.ModifierProductID
        LEFT JOIN CounterMaster AS CM1 ON CM1.CounterID = RC1.CounterID
    WHERE H.SerialNumber = @SerialNumber
        AND (@IsRePrint = 1 OR D.IsPrinted = 0)
        AND (CONVERT(float, @KOTNumber) = 0 OR D.KOTNumber = CONVERT(float, @KOTNumber))
    ORDER BY D.KOTNumber, [Group], D.CancellationReasonID, D.ModifierProductID, D.SrlNo;

    SELECT DISTINCT D.KOTNumber
    FROM SaleDetail AS D
    WHERE D.SerialNumber = @SerialNumber AND D.IsPrinted = 0
        AND (CONVERT(float, @KOTNumber) = 0 OR D.KOTNumber = CONVERT(float, @KOTNumber));

    SELECT (CASE WHEN COUNT(*) > 0 THEN 'Running Table' ELSE '' END) AS RunningTable
    FROM SaleDetail AS D
    WHERE D.SerialNumber = @SerialNumber AND D.IsPrinted <> 0;
END
GO

-- Touch POS bill for report preview tag 37 (Printing.ShowPreview). Called as
-- EXEC sp_TouchPOSBillPrint Header, HeaderImagePath, DocumentTitle, Footer, DigitAmount, DigitQty,
-- DigitPercent, DigitTax, SerialNumber, DateFormat, TimeFormat, ServerLocation, SessionID.
-- Result sets in the order ShowPreview binds them: 0 Header (one row per bill line, with SerialNumber,
-- ProductID and CustomerID for the relations), 1 TaxSummary, 2 TaxDetail, 3 ChargesDetail, 4 GiftVoucher,
-- 5 Payment, 6 ProductUDF, 7 CustomerUDF, then one row that ShowPreview names "Session Detail". Gift vouchers
-- are the payments made with a prepaid card (CardSerial <> 0).
CREATE PROCEDURE sp_TouchPOSBillPrint
    @Header nvarchar(max),
    @HeaderImagePath nvarchar(500),
    @DocumentTitle nvarchar(200),
    @Footer nvarchar(max),
    @DigitAmount int,
    @DigitQty int,
    @DigitPercent int,
    @DigitTax int,
    @SerialNumber numeric(18,4),
    @DateFormat nvarchar(50),
    @TimeFormat nvarchar(50),
    @ServerLocation nvarchar(500),
    @SessionID nvarchar(50)
AS
BEGIN
    SELECT H.SerialNumber, D.SrlNo, D.ProductID, D.ProductChildID, H.CustomerID,
        @Header AS HeaderText, @HeaderImagePath AS HeaderImagePath, @DocumentTitle AS DocumentTitle, @Footer AS FooterText,
        L.CompanyName AS Comp_Name, L.Address1 AS Comp_Add1, L.Address2 AS Comp_Add2, L.Address3 AS Comp_Add3,
        L.CityName AS Comp_City, L.StateName AS Comp_State, L.CountryName AS Comp_Country, L.Pincode AS Comp_Pincode,
        L.Phone AS Comp_Phone, L.EMail AS Comp_EMail, L.VATNo AS Comp_VATNo, L.CurrencySymbol,
        H.VchIDPrefix + (CASE WHEN H.VchIDPrefix <> '' THEN '/' ELSE '' END) + CONVERT(nvarchar(20), H.VchNumber) AS VchNumber,
        H.VoucherDate, H.TableName, H.NoOfPax, U.PrintName AS UserPrintName,
        Cu.CustomerName AS Cu_Name, Cu.Mobile AS Cu_Mobile,
        PM.PrintName AS ProductName, PM.UnitName, D.Quantity, D.MRP, D.SaleRate, D.FinalSaleRate, D.FinalSaleAmount,
        D.TaxRate, D.TaxAmount, D.DiscountFinal, D.Remarks, D.KOTNumber,
        H.QtyTotal, H.SubTotal, H.TaxTotal, H.RoundOffAmt, H.BillAmount
    FROM SaleHeader AS H
        INNER JOIN SaleDetail AS D ON D.SerialNumber = H.SerialNumber
        LEFT JOIN ProductDetail AS PM ON PM.ProductID = D.ProductID
        LEFT JOIN LocationDetail AS L ON L.LocationID = H.LocationID
        LEFT JOIN UserMaster AS U ON U.UserID = H.UserID
        LEFT JOIN CustomerDetail AS Cu ON Cu.CustomerID = H.CustomerID
    WHERE H.SerialNumber = @SerialNumber AND D.CancellationReasonID = 0
    ORDER BY D.SrlNo;

    SELECT D.SerialNumber, T.TaxName, D.TaxRate, SUM(D.FinalSaleAmount) AS SaleValue, SUM(D.TaxAmount) AS TaxAmount
    FROM SaleDetail AS D
        LEFT JOIN TaxMaster AS T ON T.TaxID = D.TaxID
    WHERE D.SerialNumber = @SerialNumber AND D.CancellationReasonID = 0
    GROUP BY D.SerialNumber, T.TaxName, D.TaxRate;

    SELECT D.SerialNumber, D.SrlNo, D.ProductID, T.TaxName, D.TaxRate, D.TaxAmount
    FROM SaleDetail AS D
        LEFT JOIN TaxMaster AS T ON T.TaxID = D.TaxID
    WHERE D.SerialNumber = @SerialNumber AND D.CancellationReasonID = 0
    ORDER BY D.SrlNo;

    SELECT CD.SerialNumber, CD.ChargesSerialNumber, CM.ChargesName, CD.ChargesType, CD.Rate, CD.ChargesAmount
    FROM ChargesDetail AS CD
        INNER JOIN SaleHeader AS H ON H.SerialNumber = CD.SerialNumber AND H.VoucherID = CD.VoucherID
        LEFT JOIN ChargesMaster AS CM ON CM.ChargesID = CD.ChargesID
    WHERE CD.SerialNumber = @SerialNumber
    ORDER BY CD.ChargesSerialNumber;

    SELECT P.SerialNumber, P.CardSerial, M.MOPName, P.Amount
    FROM SalePayment AS P
        INNER JOIN ModeOfPayment AS M ON M.MOPID = P.MOPID
    WHERE P.SerialNumber = @SerialNumber AND P.CardSerial <> 0;

    SELECT P.SerialNumber, M.MOPName, P.Amount, P.TenderAmount, P.ReturnAmount, P.IsTIP
    FROM SalePayment AS P
        LEFT JOIN ModeOfPayment AS M ON M.MOPID = P.MOPID
    WHERE P.SerialNumber = @SerialNumber;

    SELECT PM.ProductID, PM.PMField1, PM.PMField2, PM.PMField3, PM.PMField4, PM.PMField5,
        PM.PMField6, PM.PMField7, PM.PMField8, PM.PMField9, PM.PMField10
    FROM ProductDetail AS PM
    WHERE PM.ProductID IN (SELECT D.ProductID FROM SaleDetail AS D WHERE D.SerialNumber = @SerialNumber);

    SELECT Cu.CustomerID, Cu.CardID, Cu.CustomerName, Cu.Mobile, Cu.Phone, Cu.EMail, Cu.BalancePoint
    FROM CustomerDetail AS Cu
    WHERE Cu.CustomerID IN (SELECT H.CustomerID FROM SaleHeader AS H WHERE H.SerialNumber = @SerialNumber);

    SELECT @SessionID AS SessionID, @ServerLocation AS ServerLocation, @DateFormat AS DateDisplayFormat, @TimeFormat AS TimeDisplayFormat,
        @DigitAmount AS DigitAfterDecimalRateANDAmount, @DigitQty AS DigitAfterDecimalQty,
        @DigitPercent AS DigitAfterDecimalPercent, @DigitTax AS DigitAfterDecimalTax;
END
GO
