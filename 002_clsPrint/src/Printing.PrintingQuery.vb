' Builds the SQL text used for voucher printing and returns it as a string. The query joins a
' voucher header, its detail lines and many master tables into one SELECT. PrintingQuery has two
' shapes. The bill shape (bIsBill) returns company, customer, totals, tax and scheme data for each
' line. The other shape works out, for each detail line, which printer and station it goes to,
' including printer redirects and KOT numbering. Table names come from HashTable4Print, and the
' class-level values iPrintYMD, iConsolidateItemQtyPOS and iGroupingOn switch columns on or off.
' The join nesting is written in pieces, so each "(" opened early must be closed by a later join
' for the same sale type.
Imports clsCommon
Imports clsBarcode
Imports System.Data.SqlClient
Imports log4net
Imports log4net.Repository

Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports

Imports System.Math

Partial Public Class Printing
    ''' <summary>
    ''' strSaleType is compared against "Sale", "SaleOrder", "SaleChallan" and "SaleChallanReturn".
    ''' Any other value gets the same pieces as Sale, except the parts added only when the type
    ''' equals "Sale". dblSerialNumber is written into the SQL as a number literal. The bill shape
    ''' always filters on it. The other shape filters on it only when IsCoupon is set.
    ''' iConsolidateEntry is read only on the coupon path.
    ''' </summary>
    Public Function PrintingQuery(Optional ByVal strGroup As String = "", Optional ByVal strSaleType As String = "",
                                    Optional ByVal bIsBill As Boolean = False, Optional ByVal dblSerialNumber As Double = 0.0,
                                    Optional ByVal bPrintNameOther As Boolean = False, Optional ByVal IsCoupon As Boolean = False,
                                    Optional ByVal iConsolidateEntry As Integer = 0) As String
        ' Holds the customer column list, which ends in ", " so the next column can follow it
        ' directly. Both query shapes splice this text into their select list.
        Dim strAddress As String = ""
        ' For Sale, each address, phone, fax, website and street column comes from the header's
        ' AddressType. When AddressType is 648 the plain Cu columns are used; otherwise the "A"
        ' columns are used. City, state and country also turn the '[NONE]' placeholder into an
        ' empty string.
        If strSaleType = "Sale" Then
            strAddress = "Cu.Salutation AS Cu_Salutation, Cu.CustomerName AS Cu_Name,Cu.CustomerID AS Cu_CustomerID, " &
                        "(CASE WHEN H.AddressType = 648 THEN Cu.Address1 ELSE Cu.Address1A END) AS Cu_Add1, " &
                        "(CASE WHEN H.AddressType = 648 THEN Cu.Address2 ELSE Cu.Address2A END) AS Cu_Add2, " &
                        "(CASE WHEN H.AddressType = 648 THEN Cu.Address3 ELSE Cu.Address3A END) AS Cu_Add3, " &
                        "(CASE WHEN H.AddressType = 648 THEN (CASE WHEN Cu.CityName<>'[NONE]' THEN Cu.CityName ELSE '' END) ELSE (CASE WHEN Cu.CityNameA<>'[NONE]' THEN Cu.CityNameA ELSE '' END) END) AS Cu_City, " &
                        "(CASE WHEN H.AddressType = 648 THEN (CASE WHEN Cu.StateName<>'[NONE]' THEN Cu.StateName ELSE '' END) ELSE (CASE WHEN Cu.StateNameA <>'[NONE]' THEN Cu.StateNameA ELSE '' END) END) AS Cu_State, " &
                        "(CASE WHEN H.AddressType = 648 THEN (CASE WHEN Cu.CountryName<>'[NONE]' THEN Cu.CountryName ELSE '' END) ELSE (CASE WHEN Cu.CountryNameA <>'[NONE]' THEN Cu.CountryNameA ELSE '' END) END) AS Cu_Country, " &
                        "(CASE WHEN H.AddressType = 648 THEN Cu.Pincode ELSE Cu.PincodeA END) AS Cu_Pincode, " &
                        "(CASE WHEN H.AddressType = 648 THEN Cu.Phone ELSE Cu.PhoneA END) AS Cu_Phone, " &
                        "(CASE WHEN H.AddressType = 648 THEN Cu.Mobile ELSE Cu.MobileA END) AS Cu_Mobile, Cu.AllowCreditSale, " &
                        "(CASE WHEN H.AddressType = 648 THEN Cu.Fax ELSE Cu.FaxA END) AS Cu_Fax, Cu.CardID AS Cu_CardID, " &
                        "(CASE WHEN H.AddressType = 648 THEN Cu.EMail ELSE Cu.EMail END) AS Cu_EMail, " &
                        "(CASE WHEN H.AddressType = 648 THEN Cu.Website ELSE Cu.WebsiteA END) AS Cu_Website, " &
                        "Cu.OpeningPoint AS Cu_OpeningPoint, (CASE WHEN H.AddressType = 648 THEN Cu.StreetNumber ELSE Cu.StreetNumberA " &
                        "END) AS Cu_StreetNumber, (CASE WHEN H.AddressType = 648 THEN Cu.StreetName ELSE Cu.StreetNameA END) AS Cu_StreetName, " &
                        "(CASE WHEN H.AddressType = 648 THEN Cu.LocalityName ELSE Cu.LocalityNameA " &
                        "END) AS Cu_LocalityName, "
        Else
            ' For every sale type other than Sale, only the primary customer address columns are
            ' used, with '[NONE]' blanked the same way.
            strAddress = "Cu.Salutation AS Cu_Salutation, Cu.CustomerName AS Cu_Name,Cu.CustomerID AS Cu_CustomerID, " &
                        "Cu.Address1 AS Cu_Add1, Cu.Address2 AS Cu_Add2, Cu.Address3 AS Cu_Add3, " &
                        "(CASE WHEN Cu.CityName<>'[NONE]' THEN Cu.CityName ELSE '' END) AS Cu_City, " &
                        "(CASE WHEN Cu.StateName<>'[NONE]' THEN Cu.StateName ELSE '' END) AS Cu_State, " &
                        "(CASE WHEN Cu.CountryName<>'[NONE]' THEN Cu.CountryName ELSE '' END) AS Cu_Country, Cu.Pincode AS Cu_Pincode, " &
                        "Cu.Phone AS Cu_Phone, Cu.Mobile AS Cu_Mobile, Cu.AllowCreditSale, Cu.Fax AS Cu_Fax, Cu.CardID AS Cu_CardID, Cu.EMail AS Cu_EMail, " &
                        "Cu.Website AS Cu_Website, " &
                        "Cu.OpeningPoint AS Cu_OpeningPoint, Cu.StreetNumber AS Cu_StreetNumber, Cu.StreetName AS Cu_StreetName, " &
                        "Cu.LocalityName AS Cu_LocalityName, "
        End If

        ' The bill shape starts here: one row per detail line, carrying header, company
        ' (LocationDetail L) and customer columns. Its FROM clause is built in step with the
        ' column sections below, so every alias a column uses must also be joined under the same
        ' sale-type condition.
        If bIsBill Then
            ' Company columns come from the location of the voucher. LSTNo is always returned as
            ' an empty string, so report layouts still find the field.
            strQuery = "SELECT L.CompanyName AS Comp_Name, L.Address1 AS Comp_Add1, L.Address2 AS Comp_Add2, L.Address3 AS Comp_Add3, " &
                        "(CASE WHEN L.CityName<>'[NONE]' THEN L.CityName ELSE '' END) AS Comp_City, " &
                        "(CASE WHEN L.StateName<>'[NONE]' THEN L.StateName ELSE '' END) AS Comp_State, " &
                        "(CASE WHEN L.CountryName<>'[NONE]' THEN L.CountryName ELSE '' END) AS Comp_Country, L.Pincode Comp_Pincode, " &
                        "L.Phone AS Comp_Phone, L.EMail AS Comp_EMail, L.Website AS Comp_Website, L.PANNo AS Comp_PANNo, " &
                        "'' AS Comp_LSTNo, L.CSTNo AS Comp_CSTNo, L.VATNo AS Comp_VATNo, L.ServiceTaxNo AS Comp_ServiceTaxNo, " &
                        "L.ActivateScheme, L.CurrencySymbol, " &
                        strAddress
            ' VchNumber joins prefix, optional YMD part and number with "/", skipping any empty
            ' part. For example, prefix "A", YMD "B" and number 17 give "A/B/17" when iPrintYMD is
            ' 1, and "A/17" otherwise. An empty prefix gives just "17". In the rest of this
            ' section, MRP falls back to SaleRate when it is zero, and FinalSaleAmount is computed
            ' as FinalSaleRate times Quantity.
            strQuery = strQuery & " H.VchIDPrefix + (CASE WHEN H.VchIDPrefix <>'' THEN '/' ELSE '' END) + " &
                                            IIf(iPrintYMD = 1, " H.VchIDYMD + (CASE WHEN H.VchIDYMD <>'' THEN '/' ELSE '' END) + ", "") & " Convert(nVarChar,H.VchNumber) AS VchNumber, " &
                        "H.CompanyName AS D_CompName, H.Address1 AS D_Add1, H.Address2 AS D_Add2, H.Address3 AS D_Add3, " &
                        "(CASE WHEN C2.CityName<>'[NONE]' THEN C2.CityName ELSE '' END) AS " &
                        "D_City, (CASE WHEN S2.StateName<>'[NONE]' THEN S2.StateName ELSE '' END) AS D_State, " &
                        "(CASE WHEN CM2.CountryName<>'[NONE]' THEN CM2.CountryName ELSE '' END) AS " &
                        "D_Country, H.Pincode AS D_Pincode, H.StreetNumber AS D_StreetNumber, SMH.StreetName AS D_StreetName, H.Remarks AS HeaderRemarks, " &
                        "LMH.LocalityName AS D_LocalityName, H.Narration, H.CreateLocationID, H.LocationID, H.ModifyLocationID,H.SessionID, H.QtyTotal, H.TaxTotal, H.SubTotal, 0 AS " &
                        "OtherCharges, 0 AS OtherChargesPercent, 0 AS OtherDiscountPercent, '' As OtherDiscount,H.RoundOffAmt, H.BillAmount, H.IsPrinted AS ReprintOPT, H.VoucherDate, " &
                        "L.LocationName, U.UserName, U.PrintName AS UserPrintName,D.SaleType, D.ModifierProductID, D.ProductID, D.ChildID, D.LocationCode, D.ProductChildID, W.WarehouseName, " &
                        "D.Quantity, (CASE WHEN D.MRP = 0 THEN D.SaleRate ELSE D.MRP END) AS MRP, D.SaleRate, D.IncludeInRate, 151 AS CalcMethod, D.Remarks, SP.SalesPersonInitial, SP.SalesPersonName, " &
                        "D.SalesPersonID, TM.TaxName, D.TaxRate, D.TaxAmount, D.DiscountProduct + D.DiscountManual AS DiscountPercent, D.DiscountFinal AS Discount, D.ChargesPercent, " &
                        "D.ChargesAmount, D.FinalSaleRate,(D.FinalSaleRate*D.Quantity) AS FinalSaleAmount, D.IsPrinted,D.PrinterID, P.OPOSName AS PrinterName, P.*, SM10.StationName AS VchStationName, "

            ' Points, pax, status, service mode and menu columns are added only when the SMM and M
            ' joins are also emitted below. Those joins use the same three-way condition, so the
            ' conditions must be changed together.
            If Not strSaleType = "SaleOrder" And Not strSaleType = "SaleChallan" And Not strSaleType = "SaleChallanReturn" Then
                strQuery = strQuery & " H.CRMPoints AS Cu_PointEarned, H.NoOfPax, H.Status, (CASE WHEN SMM.ServiceModeName <>'[NONE]' THEN SMM.ServiceModeName ELSE '' END) AS ServiceModeName, M.MenuName, "
            End If

            ' Customer point balance and account are included for every sale type, because Cu is
            ' always joined.
            strQuery = strQuery & " Cu.BalancePoint AS Cu_TotalPoint, Cu.AccountID, H.VoucherDate, "

            ' HDSerial is empty when H.HDSerial is 0. It is just the serial when the voucher was
            ' created at its own location. Otherwise the creating location is put in front:
            ' CreateLocationID 3 with serial 25 gives "3/25". LTRIM/RTRIM strip the padding that
            ' CONVERT to Char adds.
            If strSaleType = "Sale" Then
                strQuery = strQuery & " H.TagOfTable, H.DiscountCouponID, CASE WHEN H.HDSerial = 0 THEN '' ELSE (CASE WHEN H.CreateLocationID = H.LocationID THEN '' ELSE LTRIM(RTRIM(CONVERT(Char, H.CreateLocationID))) + '/' END) + LTRIM(RTRIM(CONVERT(Char, H.HDSerial))) END AS HDSerial, H.DeliveryType, "
            End If

            ' Layout, table, KOT and cancellation columns are skipped for challans. This matches
            ' the L1 and RC joins and the CancellationReasonID column in the derived detail table,
            ' which are skipped under the same condition.
            If Not strSaleType = "SaleChallan" And Not strSaleType = "SaleChallanReturn" Then
                strQuery = strQuery & " L1.LayoutName, H.TableName, H.DateTimeIn, H.DateTimeOut, H.BillReference, '' AS KOTNumber, '' AS KOT1, " &
                                        "ISNULL(RC.CancellationReasonName, '') AS CancellationReasonName, ISNULL(RC.PrintOnReceipt,0) AS PrintOnReceipt, D.CancellationReasonID, "
            End If

            ' Only sale orders carry delivery date and advance serial number. SchemeName and
            ' SchemeDiscAmt are emitted on both paths because SchemeMaster is always inner-joined.
            If strSaleType = "SaleOrder" Then
                strQuery = strQuery & " H.DeliveryDate, H.AccountSerialNumber, (CASE WHEN SM.SchemeName<>'[NONE]' THEN SM.SchemeName ELSE '' END) AS SchemeName, D.SchemeDiscAmt, "
            Else
                strQuery = strQuery & " (CASE WHEN SM.SchemeName<>'[NONE]' THEN SM.SchemeName ELSE '' END) AS SchemeName, D.SchemeDiscAmt, "
            End If

            ' With bPrintNameOther, ProductName uses PrintNameOther and falls back to PrintName
            ' when that is empty. IIf returns Object, hence ToString. PCD columns are wrapped in
            ' ISNULL because ProductChildDetail is left-joined and may have no row. Its list
            ' values also turn '[NONE]' into an empty string.
            strQuery = strQuery & IIf(bPrintNameOther, "CASE WHEN PM.PrintNameOther = '' THEN PM.PrintName ELSE PM.PrintNameOther END", "PM.PrintName").ToString() & " AS ProductName, PM.ProductName AS ItemProductName, PM.PrintName AS ItemPrintName, PM.PrintNameOther AS ItemPrintNameOther, " &
                                    "PM.UPCEAN, PM.UPCEAN1, PM.UPCEAN2, PM.UPCEAN3, PM.UPCEAN4, PM.BinLocation, PM.Picture1, PM.CouponFile, PM.UnitName, PM.UserDefinedCode, " &
                                    "PM.DepartmentName AS [Dept], PM.ProductGroupName AS [Grp], PM.SubGroupName AS [SubGrp], PM.ProductRemarks AS RestRemarks, PM.BrandName AS [Brand], PM.MatrixName, " &
                                    "ISNULL(PCD.Field1, '') AS Field1, ISNULL(PCD.Field2, '') AS Field2, ISNULL(PCD.Field3, '') AS Field3, ISNULL(PCD.MfgDate, '') AS MfgDate, " &
                                    "ISNULL(PCD.ExpDate, '') AS ExpDate, ISNULL((Case When PCD.List1<>'[NONE]' Then PCD.List1 Else '' End), '') AS List1, " &
                                    "ISNULL((Case When PCD.List2<>'[NONE]' Then PCD.List2 Else '' End), '') AS List2, ISNULL((Case When PCD.List3<>'[NONE]' Then PCD.List3 Else '' End), '') AS List3, " &
                                    "MM.Field1Name,MM.Field2Name,MM.Field3Name,MM.Field4Name, MM.Field5Name,MM.Field6Name "
            ' This is the last fixed column, so later optional columns are each appended with
            ' their own leading comma.
            If Not strSaleType = "SaleOrder" And Not strSaleType = "SaleChallan" And Not strSaleType = "SaleChallanReturn" Then
                strQuery = strQuery + ", M.GroupON "
            End If
            ' When strGroup is given, it is treated as a SQL expression and exposed as the [Group]
            ' column. An empty strGroup adds nothing.
            strQuery = strQuery + IIf(strGroup.Length > 0, " ," & strGroup + " As [Group]", "").ToString()
            ' RefName comes from the RM join, which is built only for sale orders.
            If strSaleType = "SaleOrder" Then
                strQuery = strQuery & ", ISNULL(RM.RefName,'') AS RefName"
            End If
            ' RoomName comes from the room reservation joins, which are added only for Sale.
            ' ISNULL keeps it empty when the voucher has no reservation.
            If strSaleType = "Sale" Then
                strQuery = strQuery & ", ISNULL(Room.PrintName, '') AS RoomName "
            End If
            ' Five base "(" are opened for the header-side joins. With the one opened just after
            ' them, they are closed by the U, C2, S2, CM2, Cu and L joins: six in total.
            strQuery = strQuery & " FROM (((((" ' Inner join Header For Bill...
            ' These two "(" are closed together by the "))" after the LayoutMaster join, which has
            ' the same challan condition.
            If Not strSaleType = "SaleChallan" And Not strSaleType = "SaleChallanReturn" Then
                strQuery = strQuery & "((" ' INNER JOIN PARANTHESES_1...
            End If
            If Not strSaleType = "SaleOrder" And Not strSaleType = "SaleChallan" And Not strSaleType = "SaleChallanReturn" Then
                ' This "(" is closed by the ServiceModeMaster join, which has the same three-way
                ' condition.
                strQuery = strQuery & "("  ' INNER JOIN PARANTHESES_2...
            End If
            ' For sale orders an extra "(" wraps the header and the RM join. RM is RefMaster
            ' restricted to rows whose RefName is 'ADVSO/' plus that row's own serial, for example
            ' 'ADVSO/42'. It is then matched to H.AccountSerialNumber. The header is inner-joined
            ' to city, state and country, so a header without a full city chain returns no rows.
            strQuery = strQuery & "(" & IIf(strSaleType = "SaleOrder", "(", "").ToString() & HashTable4Print(Key.Header) & " AS H " &
                                        IIf(strSaleType = "SaleOrder", "LEFT JOIN (SELECT * FROM RefMaster WHERE RefName = 'ADVSO/' + LTRIM(RTRIM(CONVERT(Char, SerialNumber)))) AS RM ON H.[AccountSerialNumber]=RM.[SerialNumber]) ", "").ToString() &
                                        " LEFT JOIN UserMaster " &
                                    "AS U ON H.UserID = U.UserID) INNER JOIN CityMaster AS C2 ON C2.CityID = H.CityID) INNER JOIN StateMaster AS S2 ON S2.StateID = C2.StateID) INNER " &
                                    "JOIN CountryMaster AS CM2 ON CM2.CountryID = S2.CountryID)"

            ' Closes the two parentheses opened for non-challan types.
            If Not strSaleType = "SaleChallan" And Not strSaleType = "SaleChallanReturn" Then
                strQuery = strQuery & " LEFT JOIN LayoutMaster AS L1 ON L1.LayoutID = H.LayoutID))" ' "Repeated" - INNER JOIN PARANTHESES_1...
            End If
            ' Closes the parenthesis opened for types other than sale order and challans. The
            ' service mode is inner-joined, so a header needs a matching ServiceModeMaster row.
            If Not strSaleType = "SaleOrder" And Not strSaleType = "SaleChallan" And Not strSaleType = "SaleChallanReturn" Then
                strQuery = strQuery & "INNER JOIN ServiceModeMaster AS SMM ON H.ServiceModeID=SMM.ServiceModeID)" ' "Repeated" - INNER JOIN PARANTHESES_2...
            End If
            ' Eight "(" are opened for the detail-side joins, plus one unless it is a sale order.
            ' The number of "(" opened here must equal the ")" closed later. For Sale, 8+1+1+1 =
            ' 11 open. The closes are five after the derived detail table, one for RC, one for M
            ' and four ending at the warehouse join: 11. For SaleOrder it is 10 and 10; for a
            ' challan it is 9 and 9.
            strQuery = strQuery & " INNER JOIN CustomerDetail AS Cu ON Cu.CustomerID = H.CustomerID) LEFT JOIN LocationDetail AS L " &
                                    "ON L.LocationID = H.LocationID) INNER JOIN ((((((((" &
                                    IIf(Not strSaleType = "SaleOrder", "(", "").ToString()
            ' Together with the next block, this opens the two extra parentheses that the RC and M
            ' joins close for non-challan types.
            If Not strSaleType = "SaleChallan" And Not strSaleType = "SaleChallanReturn" Then
                strQuery = strQuery & "("
            End If
            If Not strSaleType = "SaleChallan" And Not strSaleType = "SaleChallanReturn" Then
                strQuery = strQuery & "("
            End If

            ' When iConsolidateItemQtyPOS is 57 or 1, the voucher's detail lines are merged. Lines
            ' that share product, child, location code, warehouse, modifier, printed flag,
            ' cancellation reason, MRP and sale rate become one row. Quantity, tax, final discount
            ' and scheme discount are summed, and the other values take their MAX. For example,
            ' two lines of one product at the same rate with quantities 2 and 3 print as one line
            ' of 5. A line with a different SaleRate stays separate.
            If iConsolidateItemQtyPOS = 57 Or iConsolidateItemQtyPOS = 1 Then
                strQuery = strQuery & "SELECT SD.SaleType, SD.ProductID, SD.ChildID, SD.LocationCode, SD.ProductChildID, " &
                                            "SD.WarehouseID, SD.ModifierProductID, SUM(SD.Quantity) AS Quantity, SD.MRP AS MRP, SD.SaleRate AS SaleRate, " &
                                            "SD.IncludeInRate, 151 AS CalcMethod, MAX(SD.Remarks) AS Remarks, MAX(SD.SalesPersonID) AS SalesPersonID, " &
                                            "MAX(SD.TaxID) AS TaxID, MAX(SD.TaxRate) AS TaxRate, SUM(SD.TaxAmount) AS TaxAmount, " &
                                            "MAX(SD.DiscountProduct) AS DiscountProduct, MAX(SD.DiscountManual) AS DiscountManual, " &
                                            "SUM(SD.DiscountFinal) AS DiscountFinal, MAX(SD.FinalSaleRate) AS FinalSaleRate, " &
                                            "SD.IsPrinted, MAX(SD.ChargesPercent) As ChargesPercent, MAX(SD.ChargesAmount) As ChargesAmount, MAX(SD.PrinterID) AS PrinterID, "
                ' MenuID is aggregated with MAX so it can stay out of the GROUP BY. It is added
                ' only when the M join exists.
                If Not strSaleType = "SaleOrder" And Not strSaleType = "SaleChallan" And Not strSaleType = "SaleChallanReturn" Then
                    strQuery = strQuery & "MAX(SD.MenuID) AS MenuId, "
                End If
                ' SchemeID is always returned because SchemeMaster is inner-joined on it. Without
                ' it, every detail row would drop out.
                strQuery = strQuery & "MAX(SD.SchemeID) AS SchemeID, SUM(SD.SchemeDiscAmt) AS SchemeDiscAmt, "
                If Not strSaleType = "SaleChallan" And Not strSaleType = "SaleChallanReturn" Then
                    strQuery = strQuery & "'' AS KOTNumber, '' As KOT1, SD.CancellationReasonID, "
                End If
                ' The serial filter sits inside the derived table, so only this voucher's lines
                ' are aggregated. MIN(SrlNo) keeps the first position of a merged group for
                ' ordering.
                strQuery = strQuery & " SD.SerialNumber, MIN(SD.SrlNo) AS SrlNo FROM " & HashTable4Print(Key.Detail) & " AS SD INNER JOIN " & HashTable4Print(Key.Header) & " AS SH ON SD.SerialNumber = SH.SerialNumber " &
                                    "WHERE SH.SerialNumber = " & dblSerialNumber & " GROUP BY SD.SaleType, SD.ProductID, SD.ChildID, " &
                                    "SD.LocationCode, SD.ProductChildID, SD.WarehouseID, " &
                                    "SD.IncludeInRate, " &
                                    "SD.IsPrinted, SD.ModifierProductID, "
                ' CancellationReasonID is selected without aggregation for non-challan types, so
                ' it must be in the GROUP BY under the same condition. Otherwise the statement
                ' would not compile.
                If Not strSaleType = "SaleChallan" And Not strSaleType = "SaleChallanReturn" Then
                    strQuery = strQuery & "SD.CancellationReasonID, "
                End If
                strQuery = strQuery & "SD.SerialNumber,SD.MRP, SD.SaleRate"
            Else
                ' Without consolidation, each detail line of the voucher is one row, with the same
                ' column names as the grouped form. The outer query works the same on both.
                strQuery = strQuery & "SELECT SD.SaleType, SD.ProductID, SD.ChildID, SD.LocationCode, SD.ProductChildID, " &
                                            "SD.WarehouseID, SD.ModifierProductID, SD.Quantity, SD.MRP AS MRP, SD.SaleRate AS SaleRate, " &
                                            "SD.IncludeInRate, 151 AS CalcMethod, SD.Remarks, " &
                                            "SD.SalesPersonID, " &
                                            "SD.TaxID, SD.TaxRate, SD.TaxAmount, SD.DiscountProduct, SD.DiscountManual, " &
                                            "SD.DiscountFinal, SD.FinalSaleRate, " &
                                            "SD.IsPrinted, SD.ChargesPercent, SD.ChargesAmount, SD.PrinterID, SD.SchemeID, SD.SchemeDiscAmt, "
                If Not strSaleType = "SaleOrder" And Not strSaleType = "SaleChallan" And Not strSaleType = "SaleChallanReturn" Then
                    strQuery = strQuery & "SD.MenuID, "
                End If
                If Not strSaleType = "SaleChallan" And Not strSaleType = "SaleChallanReturn" Then
                    strQuery = strQuery & "'' AS KOTNumber, '' AS KOT1, SD.CancellationReasonID, "
                End If
                ' Both detail forms keep SerialNumber, because the derived table D is joined back
                ' to H on it.
                strQuery = strQuery & " SD.SerialNumber, SD.SrlNo FROM " & HashTable4Print(Key.Detail) & " AS SD INNER JOIN " & HashTable4Print(Key.Header) & " AS SH ON SD.SerialNumber = SH.SerialNumber " &
                                    "WHERE SH.SerialNumber = " & dblSerialNumber
            End If
            ' Closes the derived table as D. SchemeMaster and ProductDetail with MatrixMaster are
            ' inner joins, so a line whose scheme, product or matrix is missing is dropped.
            ' ProductChildDetail and the modifier product PM1 are left joins and keep the line.
            strQuery = strQuery & ") AS D INNER JOIN SchemeMaster AS SM ON D.SchemeID=SM.SchemeID) LEFT JOIN ProductChildDetail AS PCD ON D.ProductChildID=PCD.ProductChildID) " &
                                    "LEFT JOIN ProductDetail AS PM1 ON PM1.ProductID = D.ModifierProductID) INNER JOIN (ProductDetail AS PM INNER JOIN " &
                                    "MatrixMaster AS MM ON PM.MatrixID = MM.MatrixID) ON PM.ProductID = D.ProductID) "

            ' Closes one of the extra detail-side parentheses for non-challan types. The left join
            ' keeps lines that have no cancellation reason.
            If Not strSaleType = "SaleChallan" And Not strSaleType = "SaleChallanReturn" Then
                strQuery = strQuery & "LEFT JOIN CancellationReasonMaster AS RC ON RC.CancellationReasonID = D.CancellationReasonID) "
            End If
            ' Closes the parenthesis added for types other than sale order and challans. This is
            ' the menu join behind MenuName and GroupON.
            If Not strSaleType = "SaleOrder" And Not strSaleType = "SaleChallan" And Not strSaleType = "SaleChallanReturn" Then
                strQuery = strQuery & "LEFT JOIN RestMenuMaster AS M ON D.MenuID = M.MenuID) "
            End If

            ' Closes the four remaining detail-side parentheses, then attaches the whole detail
            ' block to the header by SerialNumber. The printer comes from OPOSMaster by the line's
            ' PrinterID, and P.* in the select exposes all its columns. Tax and sales person are
            ' inner joins, so lines without them are dropped. Voucher station, street and locality
            ' are inner-joined on the header.
            strQuery = strQuery & "LEFT JOIN OPOSMaster AS P ON P.OPOSID = D.PrinterID) " &
                                    "INNER JOIN TaxMaster AS TM ON D.TaxID = TM.TaxID) INNER JOIN SalesPersonMaster AS SP ON D.SalesPersonID = SP.SalesPersonID) " &
                                    "LEFT JOIN WarehouseMaster AS W ON D.WarehouseID = W.WarehouseID) ON H.SerialNumber = D.SerialNumber " &
                                    "INNER JOIN StationMaster AS SM10 ON SM10.StationID = H.StationID INNER JOIN StreetMaster AS SMH ON H.StreetID = SMH.StreetID " &
                                    "INNER JOIN LocalityMaster AS LMH ON H.LocalityID = LMH.LocalityID "
            ' Room lookup is added for Sale only, matching the RoomName column. Both joins are
            ' left joins, so a voucher without a reservation still prints.
            If strSaleType = "Sale" Then
                strQuery = strQuery & " LEFT JOIN RoomReservationDetail AS RRD ON RRD.ReservationID = H.ReservationID " &
                                        "LEFT JOIN RoomMaster AS Room ON Room.RoomID = RRD.RoomID "
            End If

        Else
            ' The non-bill shape returns one row per detail line with its target printer and
            ' station. When D.PrinterID is 0, the line goes to the bill printer (LPM) of station
            ' SM10, unless PrinterRedirectMaster has a redirect for it. Otherwise it goes to
            ' D.PrinterID unless a redirect exists. A missing redirect row leaves OPOSID NULL,
            ' which ISNULL turns into 1, so the original printer is kept. Device settings follow
            ' the same choice between LPM and P. KOT1 is empty when NewKOTNumber is 0; otherwise
            ' it is the KOT number, with prefix and YMD when iPrintYMD is 1. On this path strGroup
            ' is appended with no comma before it, so a non-empty strGroup must begin with one.
            strQuery = "SELECT CASE WHEN H.HDSerial = 0 THEN '' ELSE (CASE WHEN H.CreateLocationID = H.LocationID THEN '' ELSE LTRIM(RTRIM(CONVERT(Char, H.CreateLocationID))) + '/' END) + LTRIM(RTRIM(CONVERT(Char, H.HDSerial))) END AS HDSerial, H.DeliveryType, " &
                            "H.CreateLocationID, H.LocationID, H.ModifyLocationID, " &
                            "L.CompanyName AS Comp_Name, L.Address1 AS Comp_Add1, " &
                            "L.Address2 AS Comp_Add2, L.Address3 AS Comp_Add3, " &
                            "L.CityName AS Comp_City, L.StateName AS Comp_State, L.CountryName AS Comp_Country, " &
                            "L.Pincode Comp_Pincode, " &
                            "L.Phone AS Comp_Phone, " &
                            "L.EMail AS Comp_EMail, L.Website AS Comp_Website, L.PANNo AS Comp_PANNo, " &
                            "'' AS Comp_LSTNo, " &
                            "L.CSTNo AS Comp_CSTNo, L.VATNo AS Comp_VATNo, L.ServiceTaxNo AS Comp_ServiceTaxNo, " &
                            "H.VoucherDate, " &
                            "H.VchIDPrefix + (CASE WHEN H.VchIDPrefix <>'' THEN '/' ELSE '' END) + " &
                            IIf(iPrintYMD = 1, " H.VchIDYMD + (CASE WHEN H.VchIDYMD <>'' THEN '/' ELSE '' END) + ", "") &
                            " Convert(nVarChar,H.VchNumber) AS VchNumber, " &
                            "L1.LayoutName, " &
                            "(CASE WHEN SMM.ServiceModeName<>'[NONE]' THEN SMM.ServiceModeName " &
                            "ELSE '' END) AS ServiceModeName, H.Status, H.TableName, H.NoOfPax, " &
                            "H.DateTimeIn, H.DateTimeOut, H.TagOfTable, H.IsPrinted AS " &
                            "ReprintOPT, L.LocationName, U.UserName, U.PrintName AS UserPrintName,UM.PrintName AS DetailUserPrintName, D.SaleType, " &
                            "D.ProductID, D.ChildID, D.LocationCode, " &
                            "D.ProductChildID, W.WarehouseName, D.Quantity, D.MRP, " &
                            "D.SaleRate, D.Remarks, SP.SalesPersonName, D.FinalSaleRate, " &
                            "D.FinalSaleAmount, D.IsPrinted, D.ModifierProductID, " &
                            "(CASE WHEN D.PrinterID = 0 THEN (CASE WHEN ISNULL(ROLocal.OPOSID, '1') = 1 THEN " &
                            "SM10.BillPrinter ELSE ROLocal.OPOSID END) WHEN ISNULL(RO.OPOSID, '1') = 1 THEN D.PrinterID ELSE " &
                            "RO.OPOSID END) AS PrinterID, (CASE WHEN D.PrinterID = 0 THEN (CASE WHEN " &
                            "ISNULL(ROLocal.OPOSID, '1') = 1 THEN H.StationID ELSE RSLocal.StationID " &
                            "END) WHEN ISNULL(RO.OPOSID, '1') = 1 THEN D.StationID ELSE " &
                            "RS.StationID END) AS StationID, (CASE WHEN D.PrinterID = 0 THEN (CASE WHEN ISNULL(ROLocal.OPOSID, " &
                            "'1') = 1 THEN LPM.OPOSName ELSE ROLocal.OPOSName END) WHEN ISNULL(RO.OPOSID, '1') = 1 THEN P.OPOSName " &
                            "ELSE RO.OPOSName END) AS PrinterName, ISNULL((CASE WHEN " &
                            "D.PrinterID = 0 THEN (CASE WHEN ISNULL(ROLocal.OPOSID, '1') = 1 THEN SM10.StationName ELSE " &
                            "RSLocal.StationName END) WHEN ISNULL(RO.OPOSID, " &
                            "'1') = 1 THEN St.StationName ELSE RS.StationName END), '') AS " &
                            "StationName, CASE WHEN D.PrinterID = 0 THEN LPM.OPOSName ELSE " &
                            "P.OPOSName END AS OPOSName, CASE WHEN D.PrinterID = 0 THEN LPM.OPOSType ELSE " &
                            "P.OPOSType END AS OPOSType, CASE WHEN D.PrinterID = 0 THEN LPM.PNoOfCols ELSE " &
                            "P.PNoOfCols END AS PNoOfCols, CASE WHEN D.PrinterID = 0 THEN LPM.NumberOfCopy ELSE " &
                            "P.NumberOfCopy END AS NumberOfCopy, CASE WHEN D.PrinterID = 0 THEN LPM.PNoOfLinesAfterPrint ELSE P.PNoOfLinesAfterPrint " &
                            "END AS PNoOfLinesAfterPrint, CASE WHEN D.PrinterID = 0 THEN LPM.PNoOfLinesBeforePrint ELSE " &
                            "P.PNoOfLinesBeforePrint END AS PNoOfLinesBeforePrint, CASE WHEN D.PrinterID = 0 " &
                            "THEN LPM.PCutPaperAfterPrint ELSE P.PCutPaperAfterPrint END AS PCutPaperAfterPrint, CASE WHEN D.PrinterID = 0 " &
                            "THEN LPM.OpenDrawer ELSE P.OpenDrawer END AS OpenDrawer, CASE WHEN D.PrinterID = 0 THEN LPM.PrintLogo " &
                            "ELSE P.PrintLogo END AS PrintLogo, CASE WHEN D.PrinterID = 0 " &
                            "THEN LPM.LogoFile ELSE P.LogoFile END AS LogoFile, CASE WHEN D.PrinterID = 0 " &
                            "THEN LPM.LDDisplayMode ELSE P.LDDisplayMode END AS LDDisplayMode, CASE WHEN D.PrinterID = 0 " &
                            "THEN LPM.LDBlinkRate ELSE P.LDBlinkRate END AS LDBlinkRate, CASE WHEN D.PrinterID = 0 " &
                            "THEN LPM.LDNoOfLine ELSE P.LDNoOfLine END AS LDNoOfLine, " &
                            "CASE WHEN D.PrinterID = 0 " &
                            "THEN LPM.LDNoOfCharacter ELSE P.LDNoOfCharacter END AS LDNoOfCharacter, CASE WHEN D.PrinterID = 0 THEN LPM.IsFixed " &
                            "ELSE P.IsFixed END AS IsFixed, CASE WHEN D.PrinterID = 0 " &
                            "THEN LPM.IsActive ELSE P.IsActive END AS IsActive, CASE WHEN D.PrinterID = 0 THEN LPM.DriverType ELSE P.DriverType END AS DriverType, CASE WHEN D.PrinterID = 0 THEN " &
                            "LPM.DevicePort ELSE P.DevicePort END AS DevicePort, CASE WHEN D.PrinterID = 0 THEN LPM.NoOfColsCondense ELSE P.NoOfColsCondense END AS NoOfColsCondense, CASE WHEN " &
                            "D.PrinterID = 0 THEN LPM.CondenseNormal ELSE P.CondenseNormal END AS CondenseNormal, CASE WHEN D.PrinterID = 0 THEN LPM.CondenseBold ELSE P.CondenseBold END AS " &
                            "CondenseBold, CASE WHEN D.PrinterID = 0 THEN LPM.StandardNormal ELSE P.StandardNormal END AS StandardNormal, CASE WHEN D.PrinterID = 0 THEN LPM.StandardBold ELSE P.StandardBold END AS StandardBold, " &
                            "CASE WHEN D.PrinterID = 0 THEN LPM.DblWidthNormal ELSE P.DblWidthNormal END AS DblWidthNormal, CASE WHEN D.PrinterID = 0 THEN LPM.DblWidthBold ELSE P.DblWidthBold " &
                            "END AS DblWidthBold, CASE WHEN D.PrinterID = 0 THEN LPM.CenterAlign ELSE P.CenterAlign END AS CenterAlign, CASE WHEN D.PrinterID = 0 THEN LPM.LeftAlign ELSE P.LeftAlign " &
                            "END AS LeftAlign, CASE WHEN D.PrinterID = 0 THEN LPM.CutCommand ELSE P.CutCommand END AS CutCommand, CASE WHEN D.PrinterID = 0 THEN LPM.BuzzerCommand ELSE P.BuzzerCommand " &
                            "END AS BuzzerCommand, CASE WHEN D.PrinterID = 0 THEN LPM.CashDrawerCommand ELSE P.CashDrawerCommand END AS CashDrawerCommand, CASE WHEN D.PrinterID = 0 THEN LPM.PrintFormat ELSE " &
                            "P.PrintFormat END AS PrintFormat, M.MenuName, isNull(RC1.PrintTag,58) as PrintTag, PM.ProductRemarks, D.KOTNumber, (CASE WHEN RK.NewKOTNumber = 0 THEN '' ELSE LTRIM(RTRIM(" &
                            IIf(iPrintYMD = 1, "RK.KOTIDPrefix + (CASE WHEN LEN(RK.KOTIDPrefix) > 0 THEN '/' ELSE '' END) + RK.KOTIDYMD + (CASE WHEN LEN(RK.KOTIDYMD) > 0 THEN '/' ELSE '' END) + ", "") &
                            " CONVERT(VarChar, RK.NewKOTNumber))) END) AS KOT1, D.ChargesPercent, D.ChargesAmount, " &
                            "ISNULL(RC.CancellationReasonName, '') AS CancellationReasonName, ISNULL(RC.PrintOnKOT, 0) AS PrintOnKOT, ISNULL(RK.KOTDateTime, '') AS KOTDateTime,ISNULL(RK.DeliveryDateTime, '') AS DeliveryDateTime, " &
                            "D.CancellationReasonID,D.SeatID,TM.SeatName, " &
                            IIf(bPrintNameOther, "CASE WHEN PM.PrintNameOther = '' THEN PM.PrintName ELSE PM.PrintNameOther END", "PM.PrintName").ToString() & " AS ProductName, PM.ProductName AS ItemProductName, PM.PrintName AS ItemPrintName, PM.PrintNameOther AS ItemPrintNameOther, " _
                            & "PM.UPCEAN, " & "PM.UPCEAN1, PM.UPCEAN2, PM.UPCEAN3, PM.UPCEAN4, PM.BinLocation, PM.UnitName, PM.UserDefinedCode, " &
                            "PM1.DepartmentName AS [Dept], PM1.ProductGroupName AS [Grp], " &
                            "PM1.SubGroupName AS [SubGrp], PM1.BrandName AS [Brand], ISNULL(Room.PrintName, '') AS RoomName, " &
                               "PM.MatrixName, M.GroupON, (CASE WHEN D.PrinterID = 0 THEN LPM.OPOSName ELSE P.OPOSName END) AS FromPrinter, " &
                            "ISNULL((CASE WHEN D.PrinterID = 0 THEN SM10.StationName ELSE St.StationName " &
                            "END), '') AS FromStation, ISNULL((CASE WHEN D.PrinterID = 0 THEN ROLocal.OPOSName ELSE RO.OPOSName END), '') AS ToPrinter, RC1.PreparationTime, " & strAddress & "ISNULL(CM1.CounterName, '') AS [Counter], " &
                            IIf(iGroupingOn = 369, " ISNULL(SM1.DataName, '') ", "' '") & " AS [SubMenu], ISNULL((CASE WHEN " &
                            "D.PrinterID = 0 THEN RSLocal.StationName ELSE RS.StationName END), '') AS ToStation, SM10.LocalKOT, SM10.StationName AS " &
                            "VchStationName, LPM.OPOSName AS LocalBillPrinter, SM11.StationName AS VchStationName4Coupon " & strGroup & IIf(strGroup.Length > 0, " AS [Group]", "").ToString() & " " &
                            "FROM (((((" & HashTable4Print(Key.Header) & " AS H LEFT JOIN " &
                            "UserMaster AS U ON H.UserID = U.UserID) LEFT JOIN LayoutMaster AS L1 " &
                            "ON L1.LayoutID = H.LayoutID) LEFT JOIN LocationDetail AS L ON L.LocationID = H.LocationID) " &
                            ") INNER JOIN ServiceModeMaster AS SMM ON H.ServiceModeID=SMM.ServiceModeID)  " &
                            "INNER JOIN ((((((((((((("
            ' For coupons, D is a derived table holding only this voucher's lines whose
            ' CancellationReasonID is 0. Its UserStationID is fixed at 1, so SM10, its bill
            ' printer LPM and the local redirect all resolve through station 1.
            If IsCoupon = True Then
                ' When iConsolidateEntry is 1, lines sharing product, modifier, remarks, child,
                ' location code and charges are merged. Quantity is summed, and MAX is taken for
                ' the other columns, with KOTNumber used for both KOTNumber and KOT1. MAX(SrlNo)
                ' keeps the latest position of a merged group.
                If iConsolidateEntry = 1 Then
                    strQuery = strQuery & "(Select Max(SrlNo)as SrlNo,ModifierProductID, ProductID, SaleType, ChildID, LocationCode, ProductchildID, ChargesPercent, ChargesAmount, " &
                        "Max(KOTNumber) AS KOTNumber, MAX(KOTNumber) AS KOT1, Max(CancellationReasonID) As CancellationReasonID, Max(MenuID) As MenuID, Max(PrinterID) As PrinterID, Max(StationID) As StationID, " &
                        "Max(SalesPersonID) As SalesPersonID, Max(WarehouseID) As WarehouseID, Sum(Quantity) As Quantity, Max(MRP) As MRP, Max(FinalSaleRate) As FinalSaleRate, " &
                        "Max(FinalSaleAmount) As FinalSaleAmount, Max(SaleRate) As SaleRate, Remarks, Max(IsPrinted) As IsPrinted, SerialNumber, MAX(SeatID) AS SeatID," &
                        "Max(userID) As UserID,1 as UserStationID  From " & HashTable4Print(Key.Detail) & " WHERE " &
                        "SerialNumber = " & dblSerialNumber & " AND CancellationReasonID=0 Group By ModifierProductID, ProductID, Remarks, SerialNumber, SaleType, ChildID, LocationCode, ProductchildID, " &
                        "ChargesPercent, ChargesAmount) As D "
                Else
                    ' Without consolidation, each non-cancelled coupon line of the voucher is a
                    ' row of its own, with the same columns apart from KOT1.
                    strQuery = strQuery & "(Select SrlNo, ModifierProductID, ProductID, SaleType, ChildID, LocationCode, ProductchildID, ChargesPercent, ChargesAmount, " &
                        "KOTNumber, CancellationReasonID, MenuID, PrinterID, StationID, " &
                        "SalesPersonID, WarehouseID, Quantity, MRP, FinalSaleRate, " &
                        "FinalSaleAmount, SaleRate, Remarks, IsPrinted, SerialNumber, SeatID,1 as UserStationID,UserID  From " & HashTable4Print(Key.Detail) & " WHERE " &
                        "SerialNumber = " & dblSerialNumber & " AND CancellationReasonID=0) As D "
                End If
            Else
                ' Otherwise the detail table is used directly and limited only through its join to
                ' H. It must therefore provide every column used below, including UserStationID,
                ' UserID, StationID, KOTNumber and SeatID.
                strQuery = strQuery & HashTable4Print(Key.Detail) & " As D "
            End If

            ' Thirteen parentheses opened before the detail source are closed one per join, from
            ' UM to the SeatMaster join, before the block is attached to H. The redirect joins
            ' match on both printer and station, so a redirect applies only to that printer at
            ' that station. SeatMaster, SalesPersonMaster, both StationMaster joins and
            ' CustomerDetail are inner joins, so a line missing any of them is not returned.
            strQuery = strQuery & " LEFT JOIN UserMaster AS UM ON UM.UserID = D.UserID ) " &
                                            "LEFT JOIN ProductDetail AS PM1 ON PM1.ProductID = D.ModifierProductID) LEFT JOIN " &
                                            "ProductDetail AS PM ON PM.ProductID = D.ProductID) LEFT JOIN RestKOT AS RK ON RK.SerialNumber=D.KOTNumber) LEFT JOIN CancellationReasonMaster AS RC ON RC.CancellationReasonID = D.CancellationReasonID) LEFT JOIN " &
                                            "RestMenuMaster AS M ON D.MenuID = M.MenuID) LEFT JOIN " &
                                            "OPOSMaster AS P ON P.OPOSID = D.PrinterID) " &
                                            "LEFT JOIN StationMaster AS St ON St.StationID = D.StationID) LEFT JOIN " &
                                            "((PrinterRedirectMaster AS PRM LEFT JOIN " &
                                            "OPOSMaster AS RO ON RO.OPOSID = PRM.RedirectOPOSID) LEFT JOIN " &
                                            "StationMaster AS RS ON RS.StationID = PRM.RedirectStationID) " &
                                            "ON D.PrinterID = PRM.OPOSID AND D.StationID = " &
                                            "PRM.StationID) INNER JOIN SalesPersonMaster AS SP ON D.SalesPersonID = SP.SalesPersonID) " &
                                            "LEFT JOIN WarehouseMaster AS W ON D.WarehouseID = W.WarehouseID) LEFT JOIN (RestMenuChild AS RC1 INNER JOIN " &
                                            "CounterMaster AS CM1 ON CM1.CounterID = RC1.CounterID) ON RC1.MenuID = D.MenuID AND RC1.ProductID = D.ModifierProductID) " &
                                            "INNER JOIN SeatMaster TM on D.SeatID=TM.SeatID) " &
                                            "ON H.SerialNumber = D.SerialNumber " &
                                            "INNER JOIN StationMaster AS SM11 ON SM11.StationID = H.StationID INNER JOIN StationMaster AS SM10 ON SM10.StationID = D.UserStationID LEFT JOIN OPOSMaster AS LPM ON SM10.BillPrinter = LPM.OPOSID LEFT JOIN ((PrinterRedirectMaster AS " &
                                            "PRMLocal LEFT JOIN OPOSMaster AS ROLocal ON ROLocal.OPOSID = PRMLocal.RedirectOPOSID) LEFT JOIN StationMaster AS RSLocal " &
                                            "ON RSLocal.StationID = PRMLocal.RedirectStationID) ON " &
                                            "D.PrinterID = PRMLocal.OPOSID AND D.StationID = PRMLocal.StationID " &
                                            "INNER JOIN CustomerDetail AS Cu ON Cu.CustomerID = H.CustomerID " &
                                            "LEFT JOIN RoomReservationDetail AS RRD ON RRD.ReservationID = H.ReservationID " &
                                            "LEFT JOIN RoomMaster AS Room ON Room.RoomID = RRD.RoomID "

            ' When iGroupingOn is 369, RestMenuChild.SubMenu is treated as a comma list. It is
            ' wrapped as XML and split with nodes(), and each value is converted to Int. The
            ' largest value per menu and product picks the MatrixListMaster row shown as
            ' [SubMenu]. For example, "3,7,5" becomes <M>3</M><M>7</M><M>5</M> and gives SubMenuID
            ' 7. With any other setting, [SubMenu] is a single space.
            If iGroupingOn = 369 Then
                strQuery = strQuery & " LEFT JOIN (SELECT MenuID, ProductID, MAX(CONVERT(Int, SubMenu)) AS SubMenuID FROM " &
                                        "(SELECT A.MenuID,  A.ProductID, Split.a.value('.', 'VARCHAR(10)') AS SubMenu FROM " &
                                        "(SELECT MenuID, ProductID, CAST ('<M>' + REPLACE(SubMenu, ',', '</M><M>') + '</M>' AS XML) AS SubMenu FROM RestMenuChild) AS A " &
                                        "CROSS APPLY SubMenu.nodes ('/M') AS Split(a)) AS X GROUP BY MenuID, ProductID) AS WS ON WS.MenuID = " &
                                        "RC1.MenuId ANd WS.ProductID = RC1.ProductID " &
                                        "LEFT JOIN MatrixListMaster AS SM1 ON SM1.DataID = WS.SubMenuID "
            End If
        End If
        ' The text returned here is the same text left in the class-level strQuery.
        Return strQuery
    End Function

End Class
