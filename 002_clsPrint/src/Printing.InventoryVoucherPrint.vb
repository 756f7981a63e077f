' Builds the complete printer text, commands included, for one purchase or stock-transfer voucher
' and passes it to MakePrintingFile. One query returns a row per detail line, with the header,
' company and party fields repeated on every row, so header values are read from Rows(0). The text
' is built in this order: header, party block, item table, totals, then the purchase-only tax,
' charges, round-off and VAT analysis (or the stock-transfer amount in words), then narration and
' footer. The method shares class-level state with its helpers: iCol, iCondensedCol, the
' column-width fields, iDecimalQty/iDecimalAmt, bCutPaper, repstr and the HashTable4Print entries.
' Column widths must be set before the label row and the item rows. The VAT analysis overwrites
' those widths, so it has to run last.
Imports System.Data.SqlClient
Imports System.Drawing.Printing

Imports DevExpress.XtraReports
Imports DevExpress.XtraReports.UI

Imports clsManualProcess


Partial Public Class Printing

    ''' <summary>
    ''' Prints the voucher identified by dblSerialNumber, which is concatenated straight into every
    ''' SQL query below. Only Purchase and StockTransfer produce a query, and POSPrintOption is the
    ''' option source that every GetOptionData call reads. iReturnType and the ByRef strReturnString
    ''' are not used here; they are passed unchanged to MakePrintingFile, so any result it returns
    ''' comes back through strReturnString.
    ''' </summary>
    Public Sub InventoryVoucherPrint(ByVal dblSerialNumber As Double, _
                           ByVal iTransactionEntry As TransactionEntry, _
                           ByVal strConString As String, _
                           ByVal stationname As String, _
                           ByVal POSPrintOption As String, _
                           ByVal MainDateDisplayFormat As String, _
                           ByVal MlCurrentLocation As Integer, _
                           Optional ByVal iReturnType As Integer = 0, _
                           Optional ByRef strReturnString As String = "")

        ' ----------------------------------------------------------------------------------------------------------------------------------------------------
        '   Date            Change 
        ' 17-Aug-2016      Allow Warehouse print for Purchase
        ' ----------------------------------------------------------------------------------------------------------------------------------------------------


        Dim dsBillDetail As DataSet = Nothing
        ' Reused for up to three purchase-only queries: tax totals by account, the charges list,
        ' and the VAT analysis groups.
        Dim DSVAT As DataSet = Nothing
        ' i is the row index of the item loop and is reused as the counter of the later For loops.
        ' dblQty and dblValue hold the totals of Quantity and ItemValue. dblPVAT adds up
        ' DiscountAmount and dblPCST adds up ChargesAmount, both for purchase only.
        Dim i As Integer, dblQty As Double, dblValue As Double, dblPVAT As Double, dblPCST As Double
        ' Scratch widths that are set twice: first for the memo/date line and then for the
        ' operator line.
        Dim iPaperColumn As Integer, iTaxLeftColumn As Integer
        ' When True, the layout formulas use iCondensedCol instead of iCol. It is handed to
        ' UpdatePrinterVariables and read after that call.
        Dim blnCondensed As Boolean
        ' iPrintRate holds an option value (an OptionID such as PurchaseCost, MRP or Y_Zero_N),
        ' not a rate. iPrintAmount is 1 or the PrintAmount option value. Both stay 0 for any
        ' transaction type other than the two handled here.
        Dim iPrintRate As Integer, iPrintAmount As Integer

        ' Both printer names are read after UpdatePrinterVariables returns and are both passed to
        ' MakePrintingFile.
        Dim strPrinterName As String = ""
        Dim strKOTPrinterName As String = ""
        ' Collects the whole document, printable text mixed with the command strings returned by
        ' AssignCmd, until the single MakePrintingFile call at the end.
        Dim strPrinting As String = ""
        Dim strTempString As String = ""
        ' Holds the SQL expression used for the stock-transfer Rate and ItemValue columns, chosen
        ' from iPrintRate.
        Dim strFields As String = ""
        Dim strQuery As String = ""
        Dim strPrint As String = ""
        Dim strTaxName As String = ""

        ' i must start at 0 because the item loop uses it as its row index without resetting it.
        i = 0
        iTaxLeftColumn = 0
        iPaperColumn = 0
        blnCondensed = False
        iPrintRate = 0
        iPrintAmount = 0

        ' An empty option falls back to 2 decimals; otherwise Val parses the text, so "3" gives 3
        ' and non-numeric text gives 0.
        Dim strTemp As String = GetOptionData(POSPrintOption, OptionID.PrintDecimalPlaceQty, False)
        ' iDecimalQty and iDecimalAmt are class-level fields and are assigned before the hashtable
        ' update below.
        iDecimalQty = CInt(IIf(strTemp = "", 2, Val(strTemp)))
        strTemp = GetOptionData(POSPrintOption, OptionID.PrintDecimalPlaceAmt, False)
        iDecimalAmt = CInt(IIf(strTemp = "", 2, Val(strTemp)))
        strTemp = ""

        ' UPDATE HASHTABLE WITH PRINT QUANTITY AND AMOUNT FORMAT STRING
        Call UpdateHashTable()
        '///////////////////////////////////////////////////////////////////////////////////////////////
        'FILL THE PRINTING CONTROLS WITH VALUES.....
        '///////////////////////////////////////////////////////////////////////////////////////////////
        Call UpdatePrinterVariables(strPrinterName, strKOTPrinterName, _
                                    blnCondensed, strConString, stationname, False)

        ' A KOT printer set to "[none]" in any letter case turns printing off; the method returns
        ' before any query runs.
        If strKOTPrinterName.ToLower = "[none]" Then Exit Sub

        ' Sets minimum widths so the percentage-based column formulas below keep usable sizes; an
        ' iCol of 10, for example, is raised to 17.
        If iCol < 17 Then iCol = 17
        If iCondensedCol < 16 Then iCondensedCol = 16

        ' PREPARE LINE PRINTING CHARACTERS
        Call HashTableAddOrUpdate4Print(Key.Line, New String("-"c, iCol))
        ' Both separators are exactly iCol characters wide. Later lines emit them through
        ' HashTable4Print(Key.Line).
        Call HashTableAddOrUpdate4Print(Key.Star, New String("*"c, iCol))


        ' Purchase takes its rate choice from PrintItemRate and always prints the amount column.
        ' Stock transfer reads separate PrintRate and PrintAmount options. Val turns empty or
        ' non-numeric option text into 0.
        Select Case iTransactionEntry
            Case TransactionEntry.Purchase
                iPrintRate = CInt(Val(GetOptionData(POSPrintOption, OptionID.PrintItemRate, False)))
                iPrintAmount = 1
            Case TransactionEntry.StockTransfer
                iPrintRate = CInt(Val(GetOptionData(POSPrintOption, OptionID.PrintRate, False)))
                iPrintAmount = CInt(Val(GetOptionData(POSPrintOption, OptionID.PrintAmount, False)))
        End Select

        ' Only these two transaction types build a query; for any other type strPrint stays empty.
        Select Case iTransactionEntry
            Case TransactionEntry.Purchase
                ' Builds one row per purchase detail line in SrlNo order. Rate is PurchaseCost and
                ' ItemValue is Quantity * PurchaseCost, so 4 units at 25 give 100. The inner joins
                ' to tax, units, warehouse, matrix and station drop any detail line without a
                ' match. ProductChildDetail is a left join, with ISNULL defaults for each of its
                ' fields. "[NONE]" city, state, country and list values become ''. The voucher
                ' number is prefix + "/" when a prefix exists, then the YMD part + "/" only when
                ' Print_YMD_inMemoID is 1, then VchNumber. For example, prefix "PB" and number 12
                ' give "PB/12".
                strPrint = "SELECT SM10.StationName AS VchStationName, L.CompanyName AS Comp_Name, " & _
                            "L.Address1 AS Comp_Add1, L.Address2 AS Comp_Add2, L.Address3 AS Comp_Add3, " & _
                            "(CASE WHEN L.CityName<>'[NONE]' THEN L.CityName ELSE '' END) AS Comp_City, " & _
                            "(CASE WHEN L.StateName<>'[NONE]' THEN L.StateName ELSE '' END) AS Comp_State, " & _
                            "(CASE WHEN L.CountryName<>'[NONE]' THEN L.CountryName ELSE '' END) AS Comp_Country, " & _
                            "L.Pincode Comp_Pincode, L.Phone AS Comp_Phone, L.EMail AS Comp_EMail, L.Website AS Comp_Website, " & _
                            "L.PANNo AS Comp_PANNo, '' AS Comp_LSTNo, " & _
                            "L.CSTNo AS Comp_CSTNo, L.VATNo AS Comp_VATNo, L.ServiceTaxNo AS Comp_ServiceTaxNo, " & _
                            "L.ActivateScheme, L.CurrencySymbol, " & _
                            "U.UserName, H.SerialNumber, " & _
                            "H.VoucherDate, H.VchIDPrefix + (CASE WHEN H.VchIDPrefix <>'' THEN '/' ELSE '' END) + " & IIf(GetOptionData(POSPrintOption, OptionID.Print_YMD_inMemoID, False) = 1, " H.VchIDYMD + (CASE WHEN H.VchIDYMD <>'' THEN '/' ELSE '' END) + ", "") & _
                            " Convert(nVarChar,H.VchNumber) AS VchNumber, H.SupplierRef, H.SupplierRefDate, " & _
                            "H.RoundOffAmt, H.BillAmount, " & _
                            "H.UDFField1, H.UDFField2, " & _
                            "H.UDFField3, H.UDFField4, H.UDFField5, H.UDFField6, H.UDFField7, H.UDFField8, " & _
                            "H.UDFField9, H.UDFField10, A.AccountName, A.Address1, A.Address2, A.Address3, A.CityName, A.Pincode, " & _
                            "A.StateName, A.CountryName, A.VATNo, A.ServiceTaxNo, A.CSTNo, A.PANNo, P.ProductID, P.ProductName, P.DepartmentName, " & _
                            "P.ProductGroupName, P.SubGroupName, P.BrandName, " & _
                            "P.PrincipalCompanyName, P.UnitName, P.UserDefinedCode, P.UPCEAN, " & _
                            "P.UPCEAN1, P.UPCEAN2, P.UPCEAN3, P.UPCEAN4, D.ProductChildID, " & _
                            "D.Quantity, D.PurchaseCost AS Rate, D.SellingRate, " & _
                            "D.ChargesPercent, D.ChargesAmount, D.DiscountPercent, " & _
                            "D.DiscountAmount, D.Quantity * D.PurchaseCost AS ItemValue, " & _
                            "T.TaxName, D.TaxRate, D.IncludeInRate, 151 AS CalcMethod, D.TaxAmount, " & _
                            "D.AlternateQty, U1.UnitName AS AlternateUnit, " & _
                            "D.ConversionFactor, D.InputRate, U2.UnitName AS " & _
                            "InputRateUnit, H.VoucherID, ISNULL(PCD.Field1, '') AS Field1, " & _
                            "ISNULL(PCD.Field2, '') AS Field2, ISNULL(PCD.Field3, '') AS Field3, " & _
                            "ISNULL(PCD.MfgDate, '') AS MfgDate, ISNULL(PCD.ExpDate, '') AS ExpDate, " & _
                            "ISNULL((Case When PCD.List1<>'[NONE]' Then " & _
                            "PCD.List1 Else '' End), '') AS List1, ISNULL((Case When PCD.List2<>'[NONE]' Then PCD.List2 Else '' End), '') AS List2, " & _
                            "ISNULL((Case When PCD.List3<>'[NONE]' Then PCD.List3 Else " & _
                            "'' End), '') AS List3, MM.Field1Name,MM.Field2Name,MM.Field3Name,MM.Field4Name, " & _
                            "MM.Field5Name,MM.Field6Name, H.Narration, W.WarehouseName " & _
                            "FROM PurchaseHeader AS H INNER JOIN PurchaseDetail AS D ON " & _
                            "H.SerialNumber = D.SerialNumber INNER JOIN AccountWithAdd AS " & _
                            "A ON A.AccountID = H.AccountID INNER JOIN ProductDetail AS P " & _
                            "ON P.ProductID = D.ProductID INNER JOIN TaxMaster " & _
                            "AS T ON T.TaxID = D.TaxID INNER JOIN LocationDetail AS L ON " & _
                            "H.LocationID = L.LocationID INNER JOIN UserMaster AS U ON " & _
                            "H.UserID = U.UserID INNER JOIN UnitMaster AS U1 ON " & _
                            "U1.UnitID = D.AlternateUnitID INNER JOIN UnitMaster AS U2 ON " & _
                            "U2.UnitID = D.InputRateUnitID LEFT JOIN ProductChildDetail " & _
                            "AS PCD ON PCD.ProductChildID = D.ProductChildID " & _
                            "INNER JOIN MatrixMaster AS MM ON MM.MatrixID = P.MatrixID INNER JOIN " & _
                             "StationMaster AS SM10 ON SM10.StationID = H.StationID " & _
                             "INNER JOIN WarehouseMaster AS W ON W.WarehouseID = " & _
                             "D.WarehouseID WHERE H.SerialNumber = " & dblSerialNumber & " ORDER BY D.SrlNo "

            ' Stock-transfer details carry no rate of their own, so the printed rate is taken from
            ' the product-child record as selected by the rate option.
            Case TransactionEntry.StockTransfer
                ' Each option maps to an ISNULL-wrapped ProductChildDetail column, so a missing
                ' child record gives 0 instead of NULL.
                Select Case iPrintRate
                    Case CInt(OptionID.PurchaseCost)
                        strFields = "ISNULL(PCD.PurchaseCost, 0)"
                    Case CInt(OptionID.SellingPrice)
                        strFields = "ISNULL(PCD.SellingPrice, 0)"
                    Case CInt(OptionID.MRP)
                        strFields = "ISNULL(PCD.MRP, 0)"
                    ' Y_Zero_N and any unrecognised option both give a constant 0, which makes
                    ' Rate and ItemValue 0 on every row.
                    Case CInt(OptionID.Y_Zero_N)
                        strFields = "0"
                    Case Else
                        strFields = "0"
                End Select

                ' L is the source location, exposed as Comp_* columns, and L1 is the destination,
                ' exposed as the same names with a T prefix. AddCompanyANDAddress reads the
                ' destination with prefix "T". ItemValue is Quantity times the same expression as
                ' Rate; with the MRP option, 3 units of MRP 50 give 150. There are no discount,
                ' charge or tax columns, so the purchase-only sections below must not run for this
                ' type. Both warehouses come from the header.
                strPrint = "SELECT SM10.StationName AS VchStationName, L.CompanyName AS Comp_Name, " & _
                                "L.Address1 AS Comp_Add1, L.Address2 AS Comp_Add2, L.Address3 AS Comp_Add3, " & _
                                "(CASE WHEN L.CityName<>'[NONE]' THEN L.CityName ELSE '' END) AS Comp_City, " & _
                                "(CASE WHEN L.StateName<>'[NONE]' THEN L.StateName ELSE '' END) AS Comp_State, " & _
                                "(CASE WHEN L.CountryName<>'[NONE]' THEN L.CountryName ELSE '' END) AS Comp_Country, " & _
                                "L.Pincode Comp_Pincode, L.Phone AS Comp_Phone, L.EMail AS Comp_EMail, L.Website AS Comp_Website, " & _
                                "L.PANNo AS Comp_PANNo, '' AS Comp_LSTNo, " & _
                                "L.CSTNo AS Comp_CSTNo, L.VATNo AS Comp_VATNo, L.ServiceTaxNo AS Comp_ServiceTaxNo, " & _
                                "L.ActivateScheme, L.CurrencySymbol, " & _
                                "L1.CompanyName AS TComp_Name, " & _
                                "L1.Address1 AS TComp_Add1, L1.Address2 AS TComp_Add2, L1.Address3 AS TComp_Add3, " & _
                                "(CASE WHEN L1.CityName<>'[NONE]' THEN L1.CityName ELSE '' END) AS TComp_City, " & _
                                "(CASE WHEN L1.StateName<>'[NONE]' THEN L1.StateName ELSE '' END) AS TComp_State, " & _
                                "(CASE WHEN L1.CountryName<>'[NONE]' THEN L1.CountryName ELSE '' END) AS TComp_Country, " & _
                                "L1.Pincode AS TComp_Pincode, L1.Phone AS TComp_Phone, L1.EMail AS TComp_EMail, " & _
                                "L1.Website AS TComp_Website, L1.PANNo AS TComp_PANNo, '' AS TComp_LSTNo, " & _
                                "L1.CSTNo AS TComp_CSTNo, L1.VATNo AS TComp_VATNo, L1.ServiceTaxNo AS TComp_ServiceTaxNo, " & _
                                "L1.ActivateScheme AS TActivateScheme, L1.CurrencySymbol AS TCurrencySymbol, " & _
                                "U.UserName, H.SerialNumber, " & _
                                "H.VoucherDate, H.VchIDPrefix + (CASE WHEN H.VchIDPrefix <>'' THEN '/' ELSE '' END) + " & IIf(GetOptionData(POSPrintOption, OptionID.Print_YMD_inMemoID, False) = 1, " H.VchIDYMD + (CASE WHEN H.VchIDYMD <>'' THEN '/' ELSE '' END) + ", "") & _
                                " Convert(nVarChar,H.VchNumber) AS VchNumber, H.UDFField1, H.UDFField2, " & _
                                "H.UDFField3, H.UDFField4, H.UDFField5, H.UDFField6, H.UDFField7, " & _
                                "H.UDFField8, H.UDFField9, H.UDFField10, P.ProductID, P.ProductName, " & _
                                "P.DepartmentName, P.ProductGroupName, P.SubGroupName, P.BrandName, " & _
                                "P.PrincipalCompanyName, P.UnitName, " & _
                                "P.UserDefinedCode, P.UPCEAN, P.UPCEAN1, P.UPCEAN2, P.UPCEAN3, P.UPCEAN4, " & _
                                "D.ProductChildID, D.Quantity, " & strFields & " AS Rate, D.Quantity * " & strFields & " AS ItemValue, " & _
                                "D.AlternateQty, U1.UnitName AS AlternateUnit, " & _
                                "D.ConversionFactor, H.VoucherID, ISNULL(PCD.Field1, '') AS Field1, " & _
                                "ISNULL(PCD.Field2, '') AS Field2, ISNULL(PCD.Field3, '') AS Field3, " & _
                                "ISNULL(PCD.MfgDate, '') AS MfgDate, ISNULL(PCD.ExpDate, '') AS ExpDate, ISNULL((Case When PCD.List1<>'[NONE]' Then " & _
                                "PCD.List1 Else '' End), '') AS List1, ISNULL((Case When PCD.List2<>'[NONE]' Then PCD.List2 Else '' End), '') AS List2, " & _
                                "ISNULL((Case When PCD.List3<>'[NONE]' Then PCD.List3 Else " & _
                                "'' End), '') AS List3, MM.Field1Name,MM.Field2Name,MM.Field3Name,MM.Field4Name, " & _
                                "MM.Field5Name,MM.Field6Name, H.Narration, WF.WarehouseName AS FromWarehouse, WT.WarehouseName AS " & _
                                "ToWarehouse FROM StockTransferHeader AS H INNER JOIN StockTransferDetail AS D ON H.SerialNumber = " & _
                                "D.SerialNumber INNER JOIN ProductDetail AS P ON P.ProductID = D.ProductID " & _
                                "INNER JOIN LocationDetail AS L ON H.FromLocationID = " & _
                                "L.LocationID INNER JOIN LocationDetail AS L1 ON H.ToLocationID = L1.LocationID " & _
                                "INNER JOIN UserMaster AS U ON H.UserID = " & _
                                "U.UserID INNER JOIN " & _
                                "UnitMaster AS U1 ON U1.UnitID = D.AlternateUnitID " & _
                                "LEFT JOIN ProductChildDetail AS PCD ON PCD.ProductChildID = " & _
                                "D.ProductChildID INNER JOIN MatrixMaster AS " & _
                                "MM ON MM.MatrixID = P.MatrixID INNER JOIN WarehouseMaster AS WF ON WF.WarehouseID " & _
                                "= H.FromWarehouseID INNER JOIN WarehouseMaster AS WT ON WT.WarehouseID = H.ToWarehouseID INNER JOIN " & _
                                "StationMaster AS SM10 ON SM10.StationID = H.StationID WHERE H.SerialNumber = " & dblSerialNumber & " ORDER BY D.SrlNo "
        End Select

        ' GET THE VOUCHER
        dsBillDetail = clsDataAccess.ExecuteDataSet(strConString, strPrint, 600, False, False)
        ' Returns without printing when the voucher has no rows that survive the joins.
        If dsBillDetail.Tables(0).Rows.Count <= 0 Then Exit Sub

        ' PRINT HEADER
        If GetOptionData(POSPrintOption, OptionID.PrintHeaderOption, False) = OptionID.UserDefined Then
            ' User-defined header: Header1 is converted to printer codes and wrapped at iCol by
            ' BreakString. The trailing line break is trimmed before the line is printed centred
            ' and bold.
            strTempString = ConvertToPrinterCode(GetOptionData(POSPrintOption, OptionID.Header1, False))
            strTempString = RTrim(BreakString(strTempString, iCol, 0, "", vbCrLf, "", ""))
            strPrinting = strPrinting & AssignCmd(Command.Center, False, False) & _
                                        AssignCmd(Command.Bold, False, False) & strTempString & vbCrLf


            ' Header2 goes through ConvertToPrinterCode twice and is then split on '*'. Each piece
            ' is wrapped and printed as its own centred line, so "Line A*Line B" prints two lines.
            strTempString = _
            ConvertToPrinterCode(ConvertToPrinterCode(GetOptionData(POSPrintOption, OptionID.Header2, False)))
            If strTempString <> "" Then
                Dim Arr1() As String
                Arr1 = strTempString.Split(CChar("*"))
                strPrinting += AssignCmd(Command.Normal, False, False) + AssignCmd(Command.Center, False, False)

                For Each xTemp As String In Arr1
                    strPrinting += RTrim(BreakString(xTemp, iCol, 0, "", vbCrLf, "", "")) + _
                                    vbCrLf
                Next
            End If
        Else

            ' Without a user-defined header, the company block comes from the Comp_* columns of
            ' the first row, centred.
            strPrinting += AddCompanyANDAddress(dsBillDetail, "Comp_Name", "", True, Command.Center, 0)

            ' Only a stock transfer shows its source warehouse under the company block. The
            ' "[None]" check is case-sensitive, so a name stored in another case is printed.
            If iTransactionEntry = TransactionEntry.StockTransfer Then
                If dsBillDetail.Tables(0).Rows(0).Item("FromWarehouse") <> ("[None]") Then _
                        strPrinting &= "Warehouse: " & dsBillDetail.Tables(0).Rows(0).Item("FromWarehouse") & vbCrLf
            End If
        End If

        ' PRINT DOCUMENT TITLE IF ANY
        strTempString = GetOptionData(POSPrintOption, OptionID.DocumentTitle, False)
        ' The title is printed only when the option text is non-empty, centred and bold. The
        ' condensed flag is passed to the bold command here.
        If strTempString <> "" Then
            strPrinting += AssignCmd(Command.Center, False, False) + AssignCmd(Command.Bold, False, blnCondensed) + _
                            ConvertToPrinterCode(strTempString) + vbCrLf
        End If

        'skips the line.....
        strPrinting = strPrinting & AssignCmd(Command.Normal, False, False) + AssignCmd(Command.Left, True, False) & HashTable4Print(Key.Line) & vbCrLf

        ' PRINT DATE AND TIME
        If blnCondensed Then
            ' Splits the width for the memo/date line: the date takes about 27.5% (18.1% when
            ' condensed) and the memo number takes the rest minus 10. With iCol 40: iPaperColumn =
            ' CInt(11.0) = 11 and iTaxLeftColumn = 40 - 21 = 19.
            iPaperColumn = CInt(0.181 * iCondensedCol)
            iTaxLeftColumn = iCondensedCol - (iPaperColumn + 10)
        Else
            iPaperColumn = CInt(0.275 * iCol)
            iTaxLeftColumn = iCol - (iPaperColumn + 10)
        End If


        ' The memo number is printed when the option is 1 or Y_One_N, padded on the right to
        ' iTaxLeftColumn. Otherwise blanks of similar width take its place, so the date still
        ' lands on the right.
        If GetOptionData(POSPrintOption, OptionID.PrintMemoID, False) = 1 _
                Or GetOptionData(POSPrintOption, OptionID.PrintMemoID, False) = OptionID.Y_One_N Then
            strTempString = AssignCmd(Command.Bold, False, True) + "Memo# "
            strTempString = strTempString + AssignCmd(Command.Normal, True, False) & _
                              PadCharacter((dsBillDetail.Tables(0).Rows(0).Item("VchNumber").ToString), _
                               iTaxLeftColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)

        Else
            strTempString = Space(7)
            strTempString = strTempString & _
                            PadCharacter("", iTaxLeftColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)

        End If

        ' The date is formatted with MainDateDisplayFormat and filled on the left to iPaperColumn,
        ' which right-aligns it within that width.
        strTempString = strTempString & _
                         PadCharacter(Format(dsBillDetail.Tables(0).Rows(0).Item("VoucherDate"), MainDateDisplayFormat), _
                          iPaperColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & _
                                                                      vbCrLf

        ' PRINT STATION NAME....
        If CInt(Val(GetOptionData(POSPrintOption, OptionID.PrintStation, False))) = 1 Then
            strTempString = strTempString & _
                            AssignCmd(Command.None, True, False) & _
                            "Station# " & CStr(dsBillDetail.Tables(0).Rows(0).Item("VchStationName")) & vbCrLf

        End If
        ' Adds the memo, date and station text built above to the document.
        strPrinting = strPrinting + strTempString

        '//////////////////////////////////////////////////////////////
        ' PRINT OPERATOR NAME
        'The user name is taken from the user name table based on the user id 
        'is taken from the voucher header table
        '//////////////////////////////////////////////////////////////
        If blnCondensed Then
            ' Recomputes the widths for the operator line. With iCol 40: iPaperColumn = 12 and
            ' iTaxLeftColumn = 40 - 14 = 26, so "Op: name" is padded to 25 characters, followed by
            ' one space.
            iPaperColumn = CInt(0.22 * iCondensedCol)
            iTaxLeftColumn = iCondensedCol - (iPaperColumn + 2)
        Else
            iPaperColumn = CInt(0.3 * iCol)
            iTaxLeftColumn = iCol - (iPaperColumn + 2)
        End If

        ' The operator line is printed only when PrintUserName is 1 or Y_One_N; UserName comes
        ' from the first row.
        If GetOptionData(POSPrintOption, OptionID.PrintUserName, False) = 1 _
                Or GetOptionData(POSPrintOption, OptionID.PrintUserName, False) = OptionID.Y_One_N Then
            strPrinting = strPrinting & _
                            PadCharacter("Op: " & CStr(dsBillDetail.Tables(0).Rows(0).Item("UserName")), iTaxLeftColumn - 1, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) _
                             & " " & vbCrLf
        Else
            ' Resets the scratch width when no operator line is printed.
            iTaxLeftColumn = 0
        End If
        ' Separator that closes the header section.
        strPrinting = strPrinting & AssignCmd(Command.Normal, False, False) + AssignCmd(Command.Left, True, False) & HashTable4Print(Key.Line) & vbCrLf

        ' Clears the scratch string before the party block.
        strTempString = ""
        Select Case iTransactionEntry
            'IF THE CURRENT TRANSACTION IS PURCHASE THEN PRINT NAME AND ADDRESS OF SUPPLIER

            Case TransactionEntry.Purchase

                ' PRINT SUPPLIER NAME AND ADDRESS
                If CStr(dsBillDetail.Tables(0).Rows(0).Item("AccountName")) <> "" Then
                    ' "To" and the supplier name are printed only when AccountName is non-empty.
                    strPrinting = strPrinting & AssignCmd(Command.Left, False, False) & AssignCmd(Command.Bold, True, False) & _
                                    "To" + vbCrLf
                    strPrinting = strPrinting & CStr(dsBillDetail.Tables(0).Rows(0).Item("AccountName")) + vbCrLf
                End If

                ' Supplier address lines follow in normal left-aligned type, and each empty line
                ' is skipped.
                strPrinting = strPrinting + AssignCmd(Command.Normal, False, False) + AssignCmd(Command.Left, True, False)
                If CStr(dsBillDetail.Tables(0).Rows(0).Item("Address1")) <> "" Then strPrinting = strPrinting & CStr(dsBillDetail.Tables(0).Rows(0).Item("Address1")) & vbCrLf
                If CStr(dsBillDetail.Tables(0).Rows(0).Item("Address2")) <> "" Then strPrinting = strPrinting & CStr(dsBillDetail.Tables(0).Rows(0).Item("Address2")) & vbCrLf
                If CStr(dsBillDetail.Tables(0).Rows(0).Item("Address3")) <> "" Then strPrinting = strPrinting & CStr(dsBillDetail.Tables(0).Rows(0).Item("Address3")) & vbCrLf
                strTempString = ""
                ' City and pincode share one line, joined with "-" only when both are present:
                ' "Springfield" and "12345" give "Springfield-12345". A city of "[None]" is
                ' treated as empty.
                If dsBillDetail.Tables(0).Rows(0).Item("CityName") <> "" And dsBillDetail.Tables(0).Rows(0).Item("CityName") <> "[None]" Then strTempString = CStr(dsBillDetail.Tables(0).Rows(0).Item("CityName"))
                If dsBillDetail.Tables(0).Rows(0).Item("Pincode").ToString <> "" Then strTempString = strTempString & IIf(strTempString <> "", "-", "") & dsBillDetail.Tables(0).Rows(0).Item("Pincode").ToString
                If strTempString <> "" Then strPrinting = strPrinting & strTempString & vbCrLf
                If CStr(dsBillDetail.Tables(0).Rows(0).Item("StateName")) <> "" Then strPrinting = strPrinting & CStr(dsBillDetail.Tables(0).Rows(0).Item("StateName")) & vbCrLf

                '###############################################################################################################
            Case TransactionEntry.StockTransfer
                '###############################################################################################################
                strPrinting = strPrinting + AssignCmd(Command.Left, True, False) + "To" + vbCrLf
                ' Prefix "T" makes the helper read the TComp_* columns, so the destination
                ' location is printed left-aligned.
                strPrinting += AddCompanyANDAddress(dsBillDetail, "Comp_Name", "T", False, Command.Left, 0)
                ' The destination warehouse follows unless its name is exactly "[None]".
                If iTransactionEntry = TransactionEntry.StockTransfer Then
                    If dsBillDetail.Tables(0).Rows(0).Item("ToWarehouse") <> ("[None]") Then _
                            strPrinting &= "Warehouse: " & dsBillDetail.Tables(0).Rows(0).Item("ToWarehouse") & vbCrLf
                End If
                '###############################################################################################################
        End Select
        '###############################################################################################################

        ' set column widths for serial no, qty, amount, unit, price 
        If blnCondensed Then
            ' Item-table widths are set as fractions of the line width, and the product column
            ' gets what is left minus 5 for the five separator spaces. With iCol 40 (normal):
            ' serial CInt(1.6)=2, qty CInt(2.8)=3, price 8, amount 8, unit CInt(3.0)=3, product
            ' 40-(2+3+3+8+8+5)=11.
            iSrlNumberColumn = CInt(0.05 * iCondensedCol)
            iQtyColumn = CInt(0.07 * iCondensedCol)
            iPriceColumn = CInt(0.14 * iCondensedCol)
            iAmountColumn = CInt(0.14 * iCondensedCol)
            iUnitNameColumn = CInt(0.07 * iCondensedCol)
            iProductNameColumn = iCondensedCol - (iSrlNumberColumn + iQtyColumn + iUnitNameColumn + iPriceColumn + iAmountColumn + 5)
        Else
            ' Normal-mode fractions; CInt rounds to the nearest integer, with halves going to
            ' even.
            iSrlNumberColumn = CInt(0.04 * iCol)
            iQtyColumn = CInt(0.07 * iCol)
            iPriceColumn = CInt(0.2 * iCol)
            iAmountColumn = CInt(0.2 * iCol)
            iUnitNameColumn = CInt(0.075 * iCol)
            iProductNameColumn = iCol - (iSrlNumberColumn + iQtyColumn + iUnitNameColumn + iPriceColumn + iAmountColumn + 5)
        End If

        ' IF QTY DECIMAL PLACE IS GIVEN SET VALUES FOR PRINT
        Select Case Val(GetOptionData(POSPrintOption, OptionID.PrintDecimalPlaceQty, False))
            ' Extra quantity decimals widen the qty column and shrink the product column by the
            ' same amount, so the row width does not change. With DecimalPlace3, the qty column
            ' goes from 3 to 6 and the product column from 11 to 8.
            Case CInt(OptionID.DecimalPlace2)
                iQtyColumn = iQtyColumn + 2
                iProductNameColumn = iProductNameColumn - 2
            Case CInt(OptionID.DecimalPlace3)
                iQtyColumn = iQtyColumn + 3
                iProductNameColumn = iProductNameColumn - 3
            Case CInt(OptionID.DecimalPlace4)
                iQtyColumn = iQtyColumn + 4
                iProductNameColumn = iProductNameColumn - 4
        End Select
        ' IF UNIT IS OFF ADD UNIT COLUMN AREA TO ITEM COLUMN
        If Val(GetOptionData(POSPrintOption, OptionID.PrintUnitPOS, False)) = OptionID.None _
        Or Val(GetOptionData(POSPrintOption, OptionID.PrintUnitPOS, False)) = OptionID.Y_Zero_N Then
            ' When the unit column is switched off, its width is given to the product column and
            ' the unit width becomes 0.
            iProductNameColumn = iProductNameColumn + iUnitNameColumn
            iUnitNameColumn = 0
        End If

        ' IF SERIAL NO IS OFF ADD SERIAL NO. COLUMN AREA TO ITEM COLUMN
        If Val(GetOptionData(POSPrintOption, OptionID.PrintSerialNumber, False)) = OptionID.Y_Zero_N _
        Or Val(GetOptionData(POSPrintOption, OptionID.PrintSerialNumber, False)) = OptionID.None Then
            ' When the serial column is switched off, its width plus its separator space (+1) are
            ' given to the product column.
            iProductNameColumn = iProductNameColumn + iSrlNumberColumn + 1
            iSrlNumberColumn = 0
        End If
        If Val(GetOptionData(POSPrintOption, OptionID.PrintQuantity, False)) = OptionID.Y_Zero_N _
        Or Val(GetOptionData(POSPrintOption, OptionID.PrintQuantity, False)) = OptionID.None Then
            ' The same transfer of width happens for a hidden quantity column.
            iProductNameColumn = iProductNameColumn + iQtyColumn + 1
            iQtyColumn = 0
        End If

        ' The rate column is hidden when the rate option is Y_Zero_N or None. For stock transfer
        ' this matches the SQL, which then returns only zeros for Rate.
        If iPrintRate = OptionID.Y_Zero_N Or iPrintRate = OptionID.None Then
            iProductNameColumn = iProductNameColumn + iPriceColumn + 1
            iPriceColumn = 0
        End If

        ' The amount column is hidden the same way. For purchase iPrintAmount is always 1, so this
        ' applies only to stock transfer.
        If iPrintAmount = OptionID.Y_Zero_N Or iPrintAmount = OptionID.None Then
            iProductNameColumn = iProductNameColumn + iAmountColumn + 1
            iAmountColumn = 0
        End If

        ' PRINT LINE ABOVE ITEM COLUMN LABELS
        strPrinting = strPrinting & AssignCmd(Command.Normal, False, False) + AssignCmd(Command.Left, True, False) & HashTable4Print(Key.Line) & vbCrLf


        '///////////////////////////////////////////////////////////////////////////////////////////////////////////////////
        ' PRINT LABELS OF ITEMS TO BE PRINTED...........
        '**/////////////////////////////////////////////////////////////////////////////////////////////////////////////////


        strPrinting = strPrinting & AssignCmd(Command.Left, False, False) & AssignCmd(Command.Bold, False, True)


        ' Column labels are printed only for switched-on columns, using the same option values
        ' that kept their widths, so the labels line up with the item rows.
        If (Val(GetOptionData(POSPrintOption, OptionID.PrintSerialNumber, False)) = OptionID.Y_One_N _
                Or Val(GetOptionData(POSPrintOption, OptionID.PrintSerialNumber, False)) = 1) Then _
        strPrinting = strPrinting & _
                        PadCharacter("Sr", iSrlNumberColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
        ' The product label is always printed, padded to whatever width the product column ended
        ' up with.
        strPrinting = strPrinting & _
                            PadCharacter("Product", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "

        ' The quantity label is right-aligned (filled on the left) to match the right-aligned
        ' numbers below it.
        If (Val(GetOptionData(POSPrintOption, OptionID.PrintQuantity, False)) = OptionID.Y_One_N _
                Or Val(GetOptionData(POSPrintOption, OptionID.PrintQuantity, False)) = 1) Then _
         strPrinting = strPrinting & PadCharacter("Qty", iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
        ' The unit label is "Uni" in normal mode and "Unit" in condensed mode, padded to the unit
        ' column width.
        If (Val(GetOptionData(POSPrintOption, OptionID.PrintUnitPOS, False)) = OptionID.Y_One_N _
                Or Val(GetOptionData(POSPrintOption, OptionID.PrintUnitPOS, False)) = 1) Then _
        strPrinting = strPrinting & _
                           PadCharacter(IIf(blnCondensed = False, "Uni", "Unit").ToString, iUnitNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "


        ' The rate test is the exact negation of the hiding test above, so the label and the row
        ' values appear together or not at all.
        If Not (iPrintRate = OptionID.Y_Zero_N Or iPrintRate = OptionID.None) Then
            strPrinting = strPrinting & _
                            PadCharacter("Rate", iPriceColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
        End If

        ' The amount label appears only for Y_One_N or 1.
        If (iPrintAmount = OptionID.Y_One_N Or iPrintAmount = 1) Then _
        strPrinting = strPrinting & _
                                PadCharacter("Amount", iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
        'skips the line.....
        strPrinting += vbCrLf

        ' Resets to normal type after the bold label row.
        strPrinting += AssignCmd(Command.Normal, True, False)
        ' Guards against narrow widths before the rows are printed. For example, iCol 17 with 4
        ' quantity decimals gives a product width of -1, which becomes 1 here.
        If iProductNameColumn < 0 Then iProductNameColumn = 1

        strPrinting = strPrinting & AssignCmd(Command.Normal, False, False) + AssignCmd(Command.Left, True, False) & HashTable4Print(Key.Line) & vbCrLf

        ' Running totals for the totals row and, for purchase, for the discount and charge summary
        ' lines.
        dblQty = 0.0
        dblValue = 0.0
        dblPCST = 0.0
        dblPVAT = 0.0
        '###############################################################################################################
        '                                                            ' FOR ITEM INFO
        '###############################################################################################################
        Do While i <= dsBillDetail.Tables(0).Rows.Count - 1
            ' The serial number is the 1-based position in the result, not the stored SrlNo.
            If Val(GetOptionData(POSPrintOption, OptionID.PrintSerialNumber, False)) = OptionID.Y_One_N _
                Or Val(GetOptionData(POSPrintOption, OptionID.PrintSerialNumber, False)) = 1 Then _
               strPrinting = strPrinting & _
                                PadCharacter(CStr(i + 1), iSrlNumberColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "

            strTempString = ""

            ' When an item code is wanted, the code type option picks ProductChildID, UPCEAN or
            ' UserDefinedCode. Any other type leaves the code empty, and the name is then printed
            ' alone.
            If Val(GetOptionData(POSPrintOption, OptionID.PrintItemCodeYN, False)) = OptionID.Y_One_N _
                    Or Val(GetOptionData(POSPrintOption, OptionID.PrintItemCodeYN, False)) = 1 Then
                Select Case Val(GetOptionData(POSPrintOption, OptionID.PrintItemCodeType, False))
                    Case OptionID.ProductChildID
                        strTempString = CStr(dsBillDetail.Tables(0).Rows(i).Item("ProductChildID"))
                    Case OptionID.UPCEAN
                        strTempString = CStr(dsBillDetail.Tables(0).Rows(i).Item("UPCEAN"))
                    Case OptionID.UserDefinedCode
                        strTempString = CStr(dsBillDetail.Tables(0).Rows(i).Item("UserDefinedCode"))
                End Select
            End If
            ' The code and the name are joined by a single space only when a code was found.
            strTempString = strTempString & IIf(strTempString.Length > 0, Space(1), "") & dsBillDetail.Tables(0).Rows(i).Item("ProductName")

            ' One-line mode: long names are cut to the product column width, and short names are
            ' padded to it.
            If Val(GetOptionData(POSPrintOption, OptionID.PrintDescription1Line, False)) = OptionID.Y_One_N _
                    Or Val(GetOptionData(POSPrintOption, OptionID.PrintDescription1Line, False)) = 1 Then
                If strTempString.Length > iProductNameColumn Then
                    strTempString = Left(strTempString, iProductNameColumn)
                Else
                    strTempString = PadCharacter(strTempString, iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                End If
            Else
                If Len(strTempString) > iProductNameColumn Then
                    ' Wrap mode: a long name is padded to the full line width minus the serial
                    ' column and its space. For example, with iCol 40 and serial width 2 that
                    ' width is 37, so the name occupies its own line.
                    strTempString = PadCharacter(strTempString, CInt(iCol.ToString() - (iSrlNumberColumn + IIf(iSrlNumberColumn = 0, 0, 1))), " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                Else
                    strTempString = PadCharacter(strTempString, iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                End If

                ' A name wider than the product column gets a continuation line made of blank
                ' serial and product columns. The quantity, unit, rate and amount then appear on
                ' that next line under their labels.
                If Len(strTempString) > iProductNameColumn Then
                    strTempString = strTempString & vbCrLf & PadCharacter("", iSrlNumberColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & IIf(iSrlNumberColumn = 0, "", " ")
                    strTempString = strTempString & PadCharacter("", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                End If
            End If

            ' Separator space between the product column and the numeric columns.
            strPrinting = strPrinting & strTempString & " "

            If Val(GetOptionData(POSPrintOption, OptionID.PrintQuantity, False)) = OptionID.Y_One_N _
                    Or Val(GetOptionData(POSPrintOption, OptionID.PrintQuantity, False)) = 1 Then
                ' Quantity is formatted with the FormatQty string from the hashtable and
                ' right-aligned within the qty column.
                strPrinting = strPrinting & _
                                    PadCharacter(Format(dsBillDetail.Tables(0).Rows(i).Item("Quantity"), CStr(HashTable4Print(Key.FormatQty))), iQtyColumn, _
                                    " ", _
                                    FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
            End If

            If Val(GetOptionData(POSPrintOption, OptionID.PrintUnitPOS, False)) = OptionID.Y_One_N _
                    Or Val(GetOptionData(POSPrintOption, OptionID.PrintUnitPOS, False)) = 1 Then
                ' A unit name longer than its column is cut with Left before being padded.
                If dsBillDetail.Tables(0).Rows(i).Item("UnitName").ToString.Length > iUnitNameColumn Then
                    strPrinting = strPrinting & _
                                 PadCharacter(Left(dsBillDetail.Tables(0).Rows(i).Item("UnitName").ToString, iUnitNameColumn), iUnitNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                Else
                    strPrinting = strPrinting & _
    PadCharacter(dsBillDetail.Tables(0).Rows(i).Item("UnitName").ToString, iUnitNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "

                End If
            End If

            If Not (iPrintRate = OptionID.Y_Zero_N Or iPrintRate = OptionID.None) Then
                ' Rate and ItemValue go through Val before formatting, so NULL or non-numeric
                ' values print as zero amounts.
                strPrinting = strPrinting & _
                                    PadCharacter(Format(Val(dsBillDetail.Tables(0).Rows(i).Item("Rate")), CStr(HashTable4Print(Key.FormatAmount))), iPriceColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
            End If

            If (iPrintAmount = OptionID.Y_One_N Or iPrintAmount = 1) Then
                strPrinting = strPrinting & _
                                PadCharacter(Format(Val(dsBillDetail.Tables(0).Rows(i).Item("ItemValue")), CStr(HashTable4Print(Key.FormatAmount))), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
            End If
            strPrinting += vbCrLf

            strTempString = ""

            ' Purchase only: an optional detail line beneath each item, followed by an optional
            ' warehouse line.
            If (iTransactionEntry = TransactionEntry.Purchase) Then
                If Val(GetOptionData(POSPrintOption, OptionID.PrintDiscChgsAndTAxIn2ndLine, False)) = OptionID.Y_One_N _
                    Or Val(GetOptionData(POSPrintOption, OptionID.PrintDiscChgsAndTAxIn2ndLine, False)) = 1 Then


                    ' Each part appears only when its percent or its amount is non-zero. Discount
                    ' 5% worth 10 and tax 12% worth 24 give "D @ 5.00% 10.00 T @ 12.00% 24.00"
                    ' with the amount format.
                    If dsBillDetail.Tables(0).Rows(i).Item("DiscountPercent") <> 0 _
                    Or dsBillDetail.Tables(0).Rows(i).Item("DiscountAmount") <> 0 Then
                        strTempString = "D @ " & Format(dsBillDetail.Tables(0).Rows(i).Item("DiscountPercent"), CStr(HashTable4Print(Key.FormatAmount))) & "% " & _
                                        Format(dsBillDetail.Tables(0).Rows(i).Item("DiscountAmount"), CStr(HashTable4Print(Key.FormatAmount)))
                    End If

                    If dsBillDetail.Tables(0).Rows(i).Item("ChargesPercent") <> 0 _
                    Or dsBillDetail.Tables(0).Rows(i).Item("ChargesAmount") <> 0 Then
                        ' A single space separates this part from any part already built.
                        strTempString = strTempString & _
                                        (IIf(strTempString = "", "", Space(1)) & _
                                       "C @ " & Format(dsBillDetail.Tables(0).Rows(i).Item("ChargesPercent"), CStr(HashTable4Print(Key.FormatAmount))) & "% " & _
                                       Format(dsBillDetail.Tables(0).Rows(i).Item("ChargesAmount"), CStr(HashTable4Print(Key.FormatAmount))))
                    End If

                    If dsBillDetail.Tables(0).Rows(i).Item("TaxRate") <> 0 _
                    Or dsBillDetail.Tables(0).Rows(i).Item("TaxAmount") <> 0 Then
                        strTempString = strTempString & _
                                        (IIf(strTempString = "", "", Space(1)) & _
                                        "T @ " & Format(dsBillDetail.Tables(0).Rows(i).Item("TaxRate"), CStr(HashTable4Print(Key.FormatAmount))) & "% " & _
                                        Format(dsBillDetail.Tables(0).Rows(i).Item("TaxAmount"), CStr(HashTable4Print(Key.FormatAmount))))
                    End If

                    ' The detail line is indented past the serial column. Text longer than the
                    ' remaining width is wrapped by BreakString, which is given the same indent;
                    ' shorter text is padded.
                    If strTempString.Length > 0 Then
                        If strTempString.Length > iCol.ToString() - (iSrlNumberColumn + IIf(iSrlNumberColumn = 0, 0, 1)) Then
                            strPrinting = strPrinting & Space(iSrlNumberColumn + IIf(iSrlNumberColumn = 0, 0, 1)) & _
                                           BreakString(strTempString, iCol - (iSrlNumberColumn + IIf(iSrlNumberColumn = 0, 0, 1)), _
                                                       iSrlNumberColumn + IIf(iSrlNumberColumn = 0, 0, 1), _
                                                       " ", vbCrLf, "", "") & vbCrLf
                        Else
                            strPrinting = strPrinting & Space(iSrlNumberColumn + IIf(iSrlNumberColumn = 0, 0, 1)) & _
                            PadCharacter(strTempString, iCol - (iSrlNumberColumn + IIf(iSrlNumberColumn = 0, 0, 1)), _
                            " ", _
                            FillDirection.FillAtRight, FillDirection.FillAtRight) & vbCrLf
                        End If

                    End If
                End If

                ' PRINT WAREHOUSE OF SELECTED ITEM 
                If Val(GetOptionData(POSPrintOption, OptionID.PrintWarehouse, False)) = OptionID.Y_One_N _
                    Or Val(GetOptionData(POSPrintOption, OptionID.PrintWarehouse, False)) = 1 Then
                    ' The warehouse of each purchase line is printed as "W: name", cut to the
                    ' width that remains after the indent.
                    strPrinting += Space(iSrlNumberColumn + IIf(iSrlNumberColumn = 0, 0, 1)) & Left("W: " & dsBillDetail.Tables(0).Rows(i).Item("WarehouseName"), iCol - (iSrlNumberColumn + IIf(iSrlNumberColumn = 0, 0, 1))) & vbCrLf
                End If

            End If


            ' Matrix detail mode: Y_Zero_N adds nothing, SingleLine joins every present attribute
            ' on one line, and MultiLine prints one per line. Any other option value prints
            ' nothing.
            Select Case (Val(GetOptionData(POSPrintOption, OptionID.PrintMatrixDetail, False)))
                Case OptionID.Y_Zero_N
                    strPrinting = strPrinting & ""

                Case OptionID.SingleLine

                    ' Each present List or Field value appears as the first two characters of its
                    ' matrix label, then ": ", then the value. Values that are "None" or empty are
                    ' skipped, and present parts are separated by "/". With Colour=Red and only
                    ' the sixth label Batch=B7 present, the result is "Co: Red/Ba: B7".
                    strTempString = IIf(dsBillDetail.Tables(0).Rows(i).Item("List1").ToString = "None" Or dsBillDetail.Tables(0).Rows(i).Item("List1").ToString = "", "", _
                            Left(dsBillDetail.Tables(0).Rows(i).Item("Field1Name").ToString, 2) & _
                            ": " & dsBillDetail.Tables(0).Rows(i).Item("List1").ToString).ToString & _
                        IIf(dsBillDetail.Tables(0).Rows(i).Item("List1").ToString = "None" Or dsBillDetail.Tables(0).Rows(i).Item("List1").ToString = "", "", "/").ToString & _
                        IIf(dsBillDetail.Tables(0).Rows(i).Item("List2").ToString = "None" Or dsBillDetail.Tables(0).Rows(i).Item("List2").ToString = "", "", _
                          Left(dsBillDetail.Tables(0).Rows(i).Item("Field2Name").ToString, 2) & _
                          ": " & dsBillDetail.Tables(0).Rows(i).Item("List2").ToString).ToString & _
                        IIf(dsBillDetail.Tables(0).Rows(i).Item("List2").ToString = "None" Or dsBillDetail.Tables(0).Rows(i).Item("List2").ToString = "", "", "/").ToString & _
                        IIf(dsBillDetail.Tables(0).Rows(i).Item("List3").ToString = "None" Or dsBillDetail.Tables(0).Rows(i).Item("List3").ToString = "", "", _
                             Left(dsBillDetail.Tables(0).Rows(i).Item("Field3Name").ToString, 2) & _
                             ": " & dsBillDetail.Tables(0).Rows(i).Item("List3").ToString).ToString & _
                        IIf(dsBillDetail.Tables(0).Rows(i).Item("List3").ToString = "None" Or dsBillDetail.Tables(0).Rows(i).Item("List3").ToString = "", "", "/").ToString & _
                        IIf(dsBillDetail.Tables(0).Rows(i).Item("Field1").ToString = "", "", _
                        Left(dsBillDetail.Tables(0).Rows(i).Item("Field4Name").ToString, 2) & _
                        ": " & dsBillDetail.Tables(0).Rows(i).Item("Field1").ToString).ToString & _
                        IIf(dsBillDetail.Tables(0).Rows(i).Item("Field1").ToString = "", "", "/").ToString & _
                        IIf(dsBillDetail.Tables(0).Rows(i).Item("Field2").ToString = "", "", _
                         Left(dsBillDetail.Tables(0).Rows(i).Item("Field5Name").ToString, 2) & _
                         ": " & dsBillDetail.Tables(0).Rows(i).Item("Field2").ToString).ToString & _
                        IIf(dsBillDetail.Tables(0).Rows(i).Item("Field2").ToString = "", "", "/").ToString & _
                        IIf(dsBillDetail.Tables(0).Rows(i).Item("Field3").ToString = "", "", _
                         Left(dsBillDetail.Tables(0).Rows(i).Item("Field6Name").ToString, 2) & _
                         ": " & dsBillDetail.Tables(0).Rows(i).Item("Field3").ToString).ToString

                    ' Manufacture and expiry dates are appended only when they are non-empty and
                    ' not 01/01/1900; that value counts as no date.
                    strTempString = strTempString & _
                    IIf(dsBillDetail.Tables(0).Rows(i).Item("MfgDate").ToString = "" Or dsBillDetail.Tables(0).Rows(i).Item("MfgDate") = "01/01/1900", "", _
                         " Mfg Dt: " & Format(dsBillDetail.Tables(0).Rows(i).Item("MfgDate"), MainDateDisplayFormat)).ToString
                    strTempString = strTempString & IIf(dsBillDetail.Tables(0).Rows(i).Item("ExpDate").ToString = "" Or dsBillDetail.Tables(0).Rows(i).Item("ExpDate") = "01/01/1900", "", _
                         " Exp Dt: " & Format(dsBillDetail.Tables(0).Rows(i).Item("ExpDate"), MainDateDisplayFormat)).ToString
                    ' The combined attribute line is indented past the serial column and cut to
                    ' the remaining width.
                    If strTempString <> "" Then
                        strPrinting = strPrinting & Space(iSrlNumberColumn + IIf(iSrlNumberColumn = 0, 0, 1)) & _
                                        Left(strTempString, iCol - (iSrlNumberColumn + IIf(iSrlNumberColumn = 0, 0, 1))) & vbCrLf
                    End If
                    strTempString = ""

                ' Multi-line mode uses the full matrix labels. Each line is indented and cut like
                ' the single-line version.
                Case OptionID.MultiLine

                    If dsBillDetail.Tables(0).Rows(i).Item("List1").ToString <> "None" And dsBillDetail.Tables(0).Rows(i).Item("List1").ToString <> "" Then
                        strPrinting = strPrinting & Space(iSrlNumberColumn + IIf(iSrlNumberColumn = 0, 0, 1)) & _
                                       Left(dsBillDetail.Tables(0).Rows(i).Item("Field1Name").ToString & _
                                       ": " & CStr(dsBillDetail.Tables(0).Rows(i).Item("List1")), iCol - (iSrlNumberColumn + IIf(iSrlNumberColumn = 0, 0, 1))) & vbCrLf
                    End If

                    If dsBillDetail.Tables(0).Rows(i).Item("List2").ToString <> "None" And dsBillDetail.Tables(0).Rows(i).Item("List2").ToString <> "" Then
                        strPrinting = strPrinting & Space(iSrlNumberColumn + IIf(iSrlNumberColumn = 0, 0, 1)) & _
                                        Left(dsBillDetail.Tables(0).Rows(i).Item("Field2Name").ToString & _
                                        ": " & CStr(dsBillDetail.Tables(0).Rows(i).Item("List2")), iCol - (iSrlNumberColumn + IIf(iSrlNumberColumn = 0, 0, 1))) & vbCrLf
                    End If

                    If dsBillDetail.Tables(0).Rows(i).Item("List3").ToString <> "None" And dsBillDetail.Tables(0).Rows(i).Item("List3").ToString <> "" Then
                        strPrinting = strPrinting & Space(iSrlNumberColumn + IIf(iSrlNumberColumn = 0, 0, 1)) & _
                                      Left(dsBillDetail.Tables(0).Rows(i).Item("Field3Name").ToString & _
                                      ": " & CStr(dsBillDetail.Tables(0).Rows(i).Item("List3")), iCol - (iSrlNumberColumn + IIf(iSrlNumberColumn = 0, 0, 1))) & vbCrLf
                    End If

                    If dsBillDetail.Tables(0).Rows(i).Item("Field1").ToString <> "" Then
                        strPrinting = strPrinting & Space(iSrlNumberColumn + IIf(iSrlNumberColumn = 0, 0, 1)) & _
                                       Left(dsBillDetail.Tables(0).Rows(i).Item("Field4Name").ToString & _
                                       ": " & CStr(dsBillDetail.Tables(0).Rows(i).Item("Field1")), iCol - (iSrlNumberColumn + IIf(iSrlNumberColumn = 0, 0, 1))) & vbCrLf
                    End If

                    If dsBillDetail.Tables(0).Rows(i).Item("Field2").ToString <> "" Then
                        strPrinting = strPrinting & Space(iSrlNumberColumn + IIf(iSrlNumberColumn = 0, 0, 1)) & _
                                         Left(dsBillDetail.Tables(0).Rows(i).Item("Field5Name").ToString & _
                                         ": " & CStr(dsBillDetail.Tables(0).Rows(i).Item("Field2")), iCol - (iSrlNumberColumn + IIf(iSrlNumberColumn = 0, 0, 1))) & vbCrLf
                    End If
                    If dsBillDetail.Tables(0).Rows(i).Item("Field3").ToString <> "" Then
                        strPrinting = strPrinting & Space(iSrlNumberColumn + IIf(iSrlNumberColumn = 0, 0, 1)) & _
                                      Left(dsBillDetail.Tables(0).Rows(i).Item("Field6Name").ToString & _
                                      ": " & CStr(dsBillDetail.Tables(0).Rows(i).Item("Field3")), iCol - (iSrlNumberColumn + IIf(iSrlNumberColumn = 0, 0, 1))) & vbCrLf
                    End If
                    ' The date lines here are indented by the serial width, the class-level
                    ' iItemCodeColumn and two separators, not by the serial indent used for the
                    ' lines above.
                    If dsBillDetail.Tables(0).Rows(i).Item("MfgDate").ToString <> "" And dsBillDetail.Tables(0).Rows(i).Item("MfgDate") <> "01/01/1900" Then
                        strPrinting = strPrinting & Space(iSrlNumberColumn + 1 + iItemCodeColumn + 1) & Left("Mfg Dt: " + Format(dsBillDetail.Tables(0).Rows(i).Item("MfgDate"), MainDateDisplayFormat), iCol - (iSrlNumberColumn + 1 + iItemCodeColumn + 1)) & vbCrLf
                    End If
                    If dsBillDetail.Tables(0).Rows(i).Item("ExpDate").ToString <> "" And dsBillDetail.Tables(0).Rows(i).Item("ExpDate") <> "01/01/1900" Then
                        strPrinting = strPrinting & Space(iSrlNumberColumn + 1 + iItemCodeColumn + 1) & Left("Exp Dt: " + Format(dsBillDetail.Tables(0).Rows(i).Item("ExpDate"), MainDateDisplayFormat), iCol - (iSrlNumberColumn + 1 + iItemCodeColumn + 1)) & vbCrLf

                    End If


            End Select

            ' Quantity and ItemValue are summed for every row. The purchase-only sums feed the
            ' "Item Disc" and "Item Charges" lines printed after the totals.
            dblQty = dblQty + Val(dsBillDetail.Tables(0).Rows(i).Item("Quantity"))

            dblValue = dblValue + Val(dsBillDetail.Tables(0).Rows(i).Item("ItemValue"))
            If iTransactionEntry = TransactionEntry.Purchase Then
                dblPCST = dblPCST + Val(dsBillDetail.Tables(0).Rows(i).Item("ChargesAmount"))
                dblPVAT = dblPVAT + Val(dsBillDetail.Tables(0).Rows(i).Item("DiscountAmount"))
            End If

            ' Moves to the next row.
            i = i + 1
            If i > dsBillDetail.Tables(0).Rows.Count - 1 Then Exit Do
        Loop
        '###############################################################################################################
        '                                                            ' PRINT ITEM INFO ENDS HERE
        '###############################################################################################################


        strPrinting = strPrinting & AssignCmd(Command.Normal, True, False) & HashTable4Print(Key.Line) + vbCrLf

        ' The totals row starts with blanks up to the end of the product column, so the total
        ' quantity falls under the qty column.
        strPrinting = strPrinting & PadCharacter("", (iSrlNumberColumn + iProductNameColumn + 1 + IIf(iSrlNumberColumn = 0, 0, 1)), " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)

        If Val(GetOptionData(POSPrintOption, OptionID.PrintQuantity, False)) = OptionID.Y_One_N _
            Or Val(GetOptionData(POSPrintOption, OptionID.PrintQuantity, False)) = 1 Then
            ' The total quantity uses the same FormatQty and width as the item rows.
            strPrinting = strPrinting & PadCharacter(Format(dblQty, CStr(HashTable4Print(Key.FormatQty))), iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
        End If
        '*****************************************************

        If (iPrintAmount = OptionID.Y_One_N Or iPrintAmount = 1) Then
            ' Blanks skip the price and unit columns, each with its separator when present, so
            ' dblValue lands under the amount column.
            strPrinting = strPrinting & PadCharacter("", iPriceColumn + IIf(iPriceColumn = 0, 0, 1) + iUnitNameColumn + IIf(iUnitNameColumn = 0, 0, 1), _
                          " ", _
                          FillDirection.FillAtLeft, FillDirection.FillAtRight)
            strPrinting = strPrinting & PadCharacter(Format(dblValue, CStr(HashTable4Print(Key.FormatAmount))), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
        End If

        ' Ends the totals row.
        strPrinting = strPrinting & vbCrLf

        ' Purchase-only summary: discounts, charges, taxes by account, other charges, round-off,
        ' the bill total, amount in words and the VAT analysis.
        If iTransactionEntry = TransactionEntry.Purchase Then

            If dblPVAT <> 0 Then
                ' The discount is shown as a percentage of the item total and as a negative
                ' amount. With item total 1000 and discounts 50 this prints "Item Disc: 5.00%" and
                ' -50.00 at the right edge.
                strTempString = "Item Disc: " & Format(dblPVAT * 100 / dblValue, CStr(HashTable4Print(Key.FormatAmount))) & "%"
                strPrinting = strPrinting & strTempString & Space(iCol - strTempString.Length - iAmountColumn) & _
                              PadCharacter(Format(dblPVAT * -1, CStr(HashTable4Print(Key.FormatAmount))), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
            End If

            If dblPCST <> 0 Then
                ' Item charges use the same layout with a positive amount. For example, charges of
                ' 30 on an item total of 1000 give 3.00%.
                strTempString = "Item Charges: " & Format(dblPCST * 100 / dblValue, CStr(HashTable4Print(Key.FormatAmount))) & "%"
                strPrinting = strPrinting & strTempString & Space(iCol - strTempString.Length - iAmountColumn) & _
                              PadCharacter(Format(dblPCST, CStr(HashTable4Print(Key.FormatAmount))), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
            End If
            ' i-e print itemwise charges and also print itemwise tax as a single group and total also

            ' ITEMWISE TAX
            strQuery = "SELECT AM.AccountName, Sum(Z.TaxAmount) AS TaxAmount " & _
                               "FROM (SELECT SerialNumber, TaxID1 AS TaxID, CASE WHEN " & _
                               "TaxRate1 > 0 THEN TaxAmount1 ELSE TaxAmount1*-1 END AS " & _
                               "TaxAmount FROM PurchaseDetail WHERE SerialNumber = " & dblSerialNumber & " AND " & _
                               "IncludeInRate=0 UNION ALL SELECT SerialNumber, TaxID2 AS TaxID, CASE WHEN " & _
                               "TaxRate2 > 0 THEN TaxAmount2 ELSE TaxAmount2*-1 END AS " & _
                               "TaxAmount FROM PurchaseDetail WHERE SerialNumber = " & dblSerialNumber & " AND " & _
                               "IncludeInRate=0 UNION ALL SELECT SerialNumber, TaxID3 AS TaxID, CASE WHEN " & _
                               "TaxRate3 > 0 THEN TaxAmount3 ELSE TaxAmount3*-1 END AS " & _
                               "TaxAmount FROM PurchaseDetail WHERE SerialNumber = " & dblSerialNumber & " AND " & _
                               "IncludeInRate=0 UNION ALL SELECT SerialNumber, TaxID4 AS TaxID, CASE WHEN " & _
                               "TaxRate4 > 0 THEN TaxAmount4 ELSE TaxAmount4*-1 END AS " & _
                               "TaxAmount FROM PurchaseDetail WHERE SerialNumber = " & dblSerialNumber & " AND " & _
                                 "IncludeInRate=0) AS Z " & _
                                "INNER JOIN AccountMaster AS AM ON Z.TaxID = AM.AccountID " & _
                                "GROUP BY AM.AccountName, Z.TaxID "
            ' The query turns the four tax slots of each detail line into rows, skipping lines
            ' with IncludeInRate set. It negates an amount whose rate is not positive and sums the
            ' amounts per tax account, giving one printed line per account.
            DSVAT = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)
            If DSVAT.Tables(0).Rows.Count > 0 Then
                With DSVAT.Tables(0)
                    For i = 0 To .Rows.Count - 1
                        ' The account name is left-aligned and the amount right-aligned. Math.Max
                        ' keeps the gap at 0 or more when a long name would otherwise make Space
                        ' negative.
                        strPrinting &= .Rows(i).Item("AccountName") & _
                                        Space(Math.Max(0, iCol - (.Rows(i).Item("AccountName").Length + iAmountColumn))) & _
                            PadCharacter(Format(.Rows(i).Item("TaxAmount"), CStr(HashTable4Print(Key.FormatAmount))), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                    Next
                End With
            End If
            ' Drops the tax result so DSVAT can be reused.
            DSVAT = Nothing

            ' Lists the voucher's extra charges in ChargesSerialNumber order for this serial and
            ' the VoucherID of the first row. Charges of type 133 keep their sign and all other
            ' types are negated. The printed label is the ChargesName column, which is the format
            ' type followed by the charge name.
            strQuery = "SELECT CD.ChargesSerialNumber, CD.SerialNumber, " & _
                        "CD.VoucherID, FM.FormatType + ' ' + CM.ChargesName AS ChargesName, " & _
                        GetDataFormat4Query("R", " CD.Rate", "Rate", True) & ", " & _
                        GetDataFormat4Query("R", " CD.ChargesAmount * (CASE WHEN CD.ChargesType = 133 THEN 1 ELSE -1 END)", "Amount", True) & ", " & _
                        "FM.FormatType + ': ' + CM.ChargesName + " & _
                        "(CASE WHEN CD.Rate <> 0 THEN " & _
                        "' @ ' + CONVERT(CHAR, " & GetDataFormat4Query("R", " CD.Rate", "", False) & ") " & _
                        "ELSE '' END) AS Charge " & _
                        "FROM ChargesDetail AS CD INNER " & _
                        "JOIN ChargesMaster AS CM ON CD.ChargesID = CM.ChargesID " & _
                        "INNER JOIN FormatMaster AS FM ON FM.FormatID = CD.ChargesType " & _
                        "WHERE CD.SerialNumber = " & dblSerialNumber & " " & _
                        "AND CD.VoucherID = " & dsBillDetail.Tables(0).Rows(0).Item("VoucherID") & " ORDER BY CD.ChargesSerialNumber"
            DSVAT = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)
            If DSVAT.Tables(0).Rows.Count > 0 Then
                With DSVAT.Tables(0)
                    For i = 0 To .Rows.Count - 1
                        ' Each charge prints as its label, a gap, and the amount right-aligned in
                        ' the amount column.
                        strPrinting &= .Rows(i).Item("ChargesName") & _
                                        Space(Math.Max(0, iCol - (.Rows(i).Item("ChargesName").Length + iAmountColumn))) & _
                                        PadCharacter(Format(.Rows(i).Item("Amount"), CStr(HashTable4Print(Key.FormatAmount))), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                    Next
                End With
            End If
            ' The round-off line follows the charges rows and is printed whenever the voucher
            ' has a non-zero round-off amount, with or without charges rows.
            If dsBillDetail.Tables(0).Rows(0).Item("RoundOffAmt") <> 0 Then
                ' "RoundOff: " is 10 characters long, which is why 10 is subtracted when sizing
                ' the gap before the right-aligned amount.
                strPrinting = strPrinting & "RoundOff: " & Space(iCol - (10 + iAmountColumn)) & _
                            PadCharacter(Format(dsBillDetail.Tables(0).Rows(0).Item("RoundOffAmt"), CStr(HashTable4Print(Key.FormatAmount))), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
            End If
            strPrinting = strPrinting & AssignCmd(Command.Normal, True, False) & HashTable4Print(Key.Line) + vbCrLf
            ' The "Total" label is right-aligned across every column before the amount, separators
            ' included, plus one. With the iCol 40 example that is 3+4+9+11+4+1 = 32, and the
            ' 8-character amount fills the line. The figure printed is the header BillAmount, not
            ' the item total.
            strPrinting = strPrinting & PadCharacter("Total ", _
                      iSrlNumberColumn + IIf(iSrlNumberColumn = 0, 0, 1) + _
                      iQtyColumn + IIf(iQtyColumn = 0, 0, 1) + _
                      iPriceColumn + IIf(iPriceColumn = 0, 0, 1) + iProductNameColumn + _
                      iUnitNameColumn + IIf(iUnitNameColumn = 0, 0, 1) + 1, " ", _
                                        FillDirection.FillAtLeft, FillDirection.FillAtRight) & _
                    PadCharacter(Format(dsBillDetail.Tables(0).Rows(0).Item("BillAmount"), CStr(HashTable4Print(Key.FormatAmount))), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & _
                     vbCrLf
            strPrinting = strPrinting & HashTable4Print(Key.Line) + vbCrLf
            '///////////////////////////////////////////////////////////////////////////////////////////////////////////////////
            ' PRINT AMOUNT IN WORD
            '///////////////////////////////////////////////////////////////////////////////////////////////////////////////////
            If Val(GetOptionData(POSPrintOption, OptionID.PrintAmountInWord, False)) = OptionID.Y_One_N _
           Or Val(GetOptionData(POSPrintOption, OptionID.PrintAmountInWord, False)) = 1 Then
                ' The amount in words uses the absolute BillAmount, wrapped at iCol inside
                ' parentheses. A negative bill gets the "(Negetive " prefix so its sign is still
                ' shown.
                strPrinting = strPrinting & AssignCmd(Command.Normal, True, False) & _
                              BreakString(IIf(Val(dsBillDetail.Tables(0).Rows(0).Item("BillAmount")) < 0, "(Negetive ", "(").ToString & AmtInWord(Math.Abs(Val(dsBillDetail.Tables(0).Rows(0).Item("BillAmount"))), strConString, MlCurrentLocation).Trim & ")", _
                                          iCol, 0, " ", vbCrLf, "", "") _
                           + vbCrLf

            End If

            ' *************************************************************************************************************
            ' **********************CALCULATION OF VAT AMOUNT STARTS HERE************************************************
            ' *************************************************************************************************************
            strQuery = "SELECT SUM(D.ItemValue-D.Taxamount) AS ItemValue, " & _
                            "Abs(D.TaxRate) AS TaxRate, SUM(D.TaxAmount) AS TaxAmount, SUM(D.ItemValue) AS SaleValue, T.TaxName AS " & _
                            "TaxName, T.TaxValue, D.IncludeInRate AS IncludeInRate, 151 AS CalcMethod " & _
                            "FROM PurchaseDetail  AS D INNER JOIN TaxMaster AS T ON D.TaxID=T.TaxID WHERE SerialNumber=" & dblSerialNumber & " " & _
                            "GROUP BY D.TaxRate, T.TaxName, D.IncludeInRate, T.TaxValue HAVING SUM(PurchaseCost)<>0 "

            ' FOR VAT
            DSVAT = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)
            ' The query groups the detail lines by tax rate, name, value and include flag.
            ' ItemValue is the taxable part (ItemValue minus TaxAmount) and SaleValue the full
            ' value, and groups whose PurchaseCost totals 0 are left out.
            If DSVAT.Tables(0).Rows.Count > 0 Then
                ' Double accumulators for the totals row of the VAT table.
                Dim iItemValue As Double, iTaxAmount As Double, iSaleValue As Double

                'Set column widths for serial no, qty, amount, unit, price 
                iSrlNumberColumn = 0
                ' The VAT table replaces the shared column widths, which is why it runs after
                ' every use of the item-table widths. With iCol 40: tax amount 8, item amount 8,
                ' total 8 and tax label 13; without the total column the label gets 22.
                iQtyColumn = CInt(iCol * 0.2)
                If Val(GetOptionData(POSPrintOption, OptionID.PrintTotalInVATAnalysis, False)) = 1 _
                    Or Val(GetOptionData(POSPrintOption, OptionID.PrintTotalInVATAnalysis, False)) = OptionID.Y_One_N Then
                    iAmountColumn = CInt(iCol * 0.2)
                Else
                    iAmountColumn = 0
                End If
                iPriceColumn = CInt(iCol * 0.2)
                iUnitNameColumn = 0
                iProductNameColumn = iCol - (iQtyColumn + iPriceColumn + iAmountColumn + IIf(iAmountColumn = 0, 0, 1) + 2)

                ' Centred bold "VAT Analysis" heading, followed by a separator and the bold column
                ' labels.
                strTempString = AssignCmd(Command.Center, False, False) + AssignCmd(Command.Bold, False, True) & vbCrLf & "VAT Analysis" & vbCrLf
                strTempString = strTempString & AssignCmd(Command.Left, True, False) & HashTable4Print(Key.Line) & vbCrLf & AssignCmd(Command.Bold, False, True)


                'Print Headings of tax name, tax amount, total tax and total
                If Val(GetOptionData(POSPrintOption, OptionID.PrintTaxPercentInVATAnalysis, False)) = 1 _
                Or Val(GetOptionData(POSPrintOption, OptionID.PrintTaxPercentInVATAnalysis, False)) = OptionID.Y_One_N Then
                    ' In percent mode the tax label column is headed "Tax %" and each row shows
                    ' TaxValue followed by " %" instead of TaxName.
                    strTempString = strTempString & _
                                    PadCharacter("Tax %", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                Else
                    strTempString = strTempString & _
                                     PadCharacter("Tax", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                End If

                ' The tax amount uses the iQtyColumn width and the item amount uses iPriceColumn,
                ' both right-aligned.
                strTempString = strTempString & _
                                    PadCharacter("Tax Amt", iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "

                strTempString = strTempString & _
                                    PadCharacter("Item Amt", iPriceColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                ' The total column, which holds SaleValue, appears only when
                ' PrintTotalInVATAnalysis is 1 or Y_One_N.
                If Val(GetOptionData(POSPrintOption, OptionID.PrintTotalInVATAnalysis, False)) = 1 _
                    Or Val(GetOptionData(POSPrintOption, OptionID.PrintTotalInVATAnalysis, False)) = OptionID.Y_One_N Then _
                strTempString = strTempString & " " & _
                                        PadCharacter("Total", iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)


                ' Separator after the column labels.
                strTempString = strTempString & vbNewLine & AssignCmd(Command.Normal, True, False) & HashTable4Print(Key.Line) & vbCrLf

                ' Resets the VAT totals before the rows are added up.
                iTaxAmount = 0
                iItemValue = 0
                iSaleValue = 0
                ' Prints one row per tax group.
                For i = 0 To DSVAT.Tables(0).Rows.Count - 1
                    If Val(GetOptionData(POSPrintOption, OptionID.PrintTaxPercentInVATAnalysis, False)) = 1 _
                    Or Val(GetOptionData(POSPrintOption, OptionID.PrintTaxPercentInVATAnalysis, False)) = OptionID.Y_One_N Then
                        strTaxName = Format(DSVAT.Tables(0).Rows(i).Item("TaxValue"), CStr(HashTable4Print(Key.FormatAmount))) & " %"
                    Else
                        strTaxName = CStr(DSVAT.Tables(0).Rows(i).Item("TaxName"))
                    End If
                    ' A tax label longer than its column is cut; a shorter one is padded on the
                    ' right.
                    If Len(strTaxName) > iProductNameColumn Then
                        strTempString = strTempString & Left(strTaxName, iProductNameColumn)
                    Else
                        strTempString = strTempString & _
                        PadCharacter(strTaxName, iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                    End If
                    strTempString = strTempString & " " & _
                                    PadCharacter(Format(DSVAT.Tables(0).Rows(i).Item("TaxAmount"), CStr(HashTable4Print(Key.FormatAmount))), iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)


                    ' The item amount column shows the taxable value from the query, not the full
                    ' line value.
                    strTempString = strTempString & " " & _
                                    PadCharacter(Format(Val(DSVAT.Tables(0).Rows(i).Item("ItemValue")), CStr(HashTable4Print(Key.FormatAmount))), iPriceColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)

                    If Val(GetOptionData(POSPrintOption, OptionID.PrintTotalInVATAnalysis, False)) = 1 _
                                        Or Val(GetOptionData(POSPrintOption, OptionID.PrintTotalInVATAnalysis, False)) = OptionID.Y_One_N Then _
                    strTempString = strTempString & " " & _
                                        PadCharacter(Format(Val(DSVAT.Tables(0).Rows(i).Item("SaleValue")), CStr(HashTable4Print(Key.FormatAmount))), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)

                    strTempString = strTempString & vbCrLf
                    ' Adds up the three figures for the totals row.
                    iItemValue = iItemValue + Val(DSVAT.Tables(0).Rows(i).Item("ItemValue"))
                    iTaxAmount = iTaxAmount + Val(DSVAT.Tables(0).Rows(i).Item("TaxAmount"))
                    iSaleValue = iSaleValue + Val(DSVAT.Tables(0).Rows(i).Item("SaleValue"))
                Next

                strTempString = strTempString & AssignCmd(Command.Normal, True, False) & HashTable4Print(Key.Line) & vbCrLf
                ' print the total column

                If Trim(strTempString) <> "" Then
                    ' The heading is already in strTempString at this point, so the totals row is
                    ' added whenever the VAT block prints.
                    strTempString = strTempString & PadCharacter("Total", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & _
                                                        " "
                    strTempString = strTempString & PadCharacter(Format(iTaxAmount, CStr(HashTable4Print(Key.FormatAmount))), iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & _
                                                        " "


                    strTempString = strTempString & PadCharacter(Format(iItemValue, CStr(HashTable4Print(Key.FormatAmount))), iPriceColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                    If Val(GetOptionData(POSPrintOption, OptionID.PrintTotalInVATAnalysis, False)) = 1 _
                                  Or Val(GetOptionData(POSPrintOption, OptionID.PrintTotalInVATAnalysis, False)) = OptionID.Y_One_N Then _
                    strTempString = strTempString & " " & _
                                                    PadCharacter(Format(iSaleValue, CStr(HashTable4Print(Key.FormatAmount))), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)

                    ' Closes the VAT table with a separator.
                    strTempString = strTempString & vbCrLf & HashTable4Print(Key.Line) & vbCrLf
                End If
                ' Adds the VAT block to the document.
                If strTempString <> "" Then strPrinting = strPrinting & strTempString
            End If
            '*****************************************************************************************************************
        ElseIf iTransactionEntry = TransactionEntry.StockTransfer Then
            ' Stock transfer has no tax or charge section; only a separator and the optional
            ' amount in words follow the totals.
            strPrinting = strPrinting & AssignCmd(Command.Normal, True, False) & HashTable4Print(Key.Line) + vbCrLf
            If Val(GetOptionData(POSPrintOption, OptionID.PrintAmountInWord, False)) = OptionID.Y_One_N _
                Or Val(GetOptionData(POSPrintOption, OptionID.PrintAmountInWord, False)) = 1 Then
                ' The stock-transfer amount in words uses dblValue, the sum of quantity times the
                ' selected rate, so it is zero when the rate option is off.
                strPrinting = strPrinting & _
                                BreakString(IIf(dblValue < 0, "(Negetive ", "(").ToString & AmtInWord(dblValue, strConString, MlCurrentLocation).Trim & ")", _
                                            iCol, 0, " ", vbCrLf, "", "") & vbCrLf
            End If
        End If

        ' ************************* NARRATION ****************************
        If (Val(GetOptionData(POSPrintOption, OptionID.PrintNarration, False)) = OptionID.Y_One_N Or Val(GetOptionData(POSPrintOption, OptionID.PrintNarration, False)) = 1) _
                AndAlso dsBillDetail.Tables(0).Rows(0).Item("Narration").ToString <> "" Then
            ' The narration block is printed only when the option is set and the text is
            ' non-empty. The class-level repstr is printed on its own line before the bold
            ' "Narration : " label.
            strPrinting = strPrinting & AssignCmd(Command.Normal, True, False) & repstr & vbCrLf & AssignCmd(Command.Bold, False, True) & "Narration : " & AssignCmd(Command.Normal, True, False) & dsBillDetail.Tables(0).Rows(0).Item("Narration").ToString & vbCrLf
        End If

        ' PRINT FOOTER OF DOCUMENT
        strTempString = ConvertToPrinterCode(GetOptionData(POSPrintOption, OptionID.Footer1, False))
        ' Footer1 is printed whether or not it is empty, so an empty option still yields a centred
        ' blank line.
        strTempString = RTrim(BreakString(strTempString, iCol, 0, "", vbCrLf, "", ""))
        ' Footer1 is printed centred and bold.
        strPrinting = strPrinting & AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, False, False) & strTempString & vbCrLf

        ' PRINT FOOTER OF DOCUMENT
        strTempString = ConvertToPrinterCode(ConvertToPrinterCode(GetOptionData(POSPrintOption, OptionID.Footer2, False)))

        ' Footer2 uses the same double conversion and '*' line splitting as Header2.
        If strTempString <> "" Then
            Dim Arr1() As String

            Arr1 = strTempString.Split(CChar("*"))
            strPrinting += AssignCmd(Command.Normal, False, False) + AssignCmd(Command.Center, True, False)

            For Each xTemp As String In Arr1
                strPrinting += RTrim(BreakString(xTemp, iCol, 0, "", vbCrLf, "", "")) + _
                                vbCrLf
            Next
        End If

        ' The cut command is appended only when the class-level bCutPaper is set.
        If bCutPaper Then strPrinting = strPrinting + AssignCmd(Command.Cut, False, False)


        strTempString = ""
        ' A short tag ("Pur" or "St") identifies the transaction type to MakePrintingFile; any
        ' other type passes an empty tag.
        Select Case iTransactionEntry
            Case TransactionEntry.Purchase
                strTempString = "Pur"
            Case TransactionEntry.StockTransfer
                strTempString = "St"
        End Select
        ' Hands the finished text to MakePrintingFile with both printer names, the serial number
        ' and the type tag. The return type and strReturnString go with it, and the method itself
        ' produces nothing else.
        MakePrintingFile(strPrinterName, strPrinting, strKOTPrinterName, dblSerialNumber, strTempString, 0, "", "", Nothing, iReturnType, strReturnString)

    End Sub

End Class
