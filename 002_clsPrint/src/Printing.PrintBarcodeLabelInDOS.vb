' Prints barcode labels or purchase tickets for one voucher, described by a "~"-separated tag. Tag
' position 1 picks the voucher kind, and that kind picks a query. The query reads the matching
' header, detail and product tables, or, for selected barcodes, rows built from the caller's
' product-child array. The rows are copied into parallel per-row arrays of codes, copy counts,
' prices, matrix IDs and ten user-defined fields, which go to NewLabelPrint with a label-type
' name. Ticket kinds 40, 47 and 41 skip the query and pass only the serial number to
' NewPrintPurchaseBillTicket; every normal exit leaves mdlStandard.GLOBAL_arrPCID set to Nothing.
Imports System.Drawing.Printing
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraEditors

Partial Public Class Printing

    ''' <summary>
    ''' Tag positions used: 1 is the voucher kind, 2 is the serial number (or "RC" for kind 21), 3
    ''' is an optional label file name for kind 21, and 6 is the matrix column. PCIDArray is indexed
    ''' (row, item): row 0 holds the product-child ID, row 1 the quantity and row 2 the old price.
    ''' </summary>
    Public Sub PrintBarcodeLabelInDOS(ByVal strTag As String, ByVal strConString As String, ByVal stationname As String, Optional ByVal BarcodeFileName As String = "", Optional ByVal PCIDArray(,) As String = Nothing)
        Dim strProductCodes() As String = Nothing
        Dim strChildCodes() As String = Nothing
        Dim strPCIDs() As String = Nothing
        Dim lngPrice() As Double = Nothing
        Dim intNumCopies() As Integer = Nothing
        Dim intMatrixID() As Integer = Nothing
        Dim intNumCopiesRC() As Double = Nothing

        Dim intTempCopies As Integer = 0
        Dim strSQL As String = ""
        Dim intMatrixCol As Integer = 0
        Dim lngPrintRefSerialNo As Long = 0
        Dim doublePrintRefVchSeries As Double = 0
        Dim dsTemp As DataSet = Nothing
        Dim strHeader As String = ""
        Dim strDetail As String = ""
        Dim BarcodeFName As String = ""
        Dim strUDFField1() As String = Nothing, strUDFField2() As String = Nothing, strUDFField3() As String = Nothing
        Dim strUDFField4() As String = Nothing, strUDFField5() As String = Nothing, strUDFField6() As String = Nothing
        Dim strUDFField7() As String = Nothing, strUDFField8() As String = Nothing, strUDFField9() As String = Nothing
        Dim strUDFField10() As String = Nothing

        lngPrice = Nothing
        intNumCopies = Nothing
        intNumCopiesRC = Nothing
        intTempCopies = 0
        strSQL = ""
        intMatrixID = Nothing
        lngPrintRefSerialNo = 0
        doublePrintRefVchSeries = 0
        dsTemp = Nothing
        strHeader = ""
        strDetail = ""
        BarcodeFName = ""
        ' The caller's array is kept in the module global, and kind 21 reads it from there; the
        ' end of this method resets it to Nothing.
        mdlStandard.GLOBAL_arrPCID = PCIDArray

        ' IIf evaluates both branches, so position 2 is always read. For kind 21 the result is
        ' forced to 0 because position 2 there holds the "RC" flag, not a serial number.
        doublePrintRefVchSeries = IIf(FindCodeAtPosition(strTag, "~", 1) <> 21, FindCodeAtPosition(strTag, "~", 2), 0)

        ' If position 6 can't be converted to an Integer, the column falls back to 291. Only 292
        ' later switches copy counts to the alternate quantity.
        Try
            intMatrixCol = FindCodeAtPosition(strTag, "~", 6)
        Catch exMTX As Exception
            intMatrixCol = 291
        End Try

        Select Case Val(CInt(FindCodeAtPosition(strTag, "~", 1)))
            Case 2, 48

                If Val(CInt(FindCodeAtPosition(strTag, "~", 1))) = 2 Then
                    strHeader = "PurchaseHeader"
                    strDetail = "PurchaseDetail"
                ElseIf Val(CInt(FindCodeAtPosition(strTag, "~", 1))) = 48 Then
                    strHeader = "PurchaseChallanHeader"
                    strDetail = "PurchaseChallanDetail"
                End If

                ' Purchase and purchase challan differ only in table names. Label count is
                ' CEILING(quantity / BarcodeRatio), and a ratio of 0 or less counts as 1: quantity
                ' 10 with ratio 5 gives 2 labels, while quantity 7 with ratio 0 gives 7. MemoID
                ' joins the non-empty parts with "/": prefix "A", empty YMD and number 15 give
                ' "A/15". Only products with PrintBarcode = 1 are returned, ordered by matrix and
                ' then detail serial.
                strSQL = "SELECT PD.ProductID, CEILING(PD.AlternateQty / (CASE WHEN PM.BarcodeRatio <= 0 THEN 1 ELSE PM.BarcodeRatio END)) AS AlternateQty, " &
                "PD.ChildID, PD.ProductChildID, CEILING(PD.Quantity / (CASE WHEN PM.BarcodeRatio <= 0 THEN 1 ELSE PM.BarcodeRatio END)) AS Quantity, " &
                "PM.BarcodeRatio, PM.MatrixID, PH.UDFField1, PH.UDFField2, PH.UDFField3, PH.UDFField4, PH.UDFField5, PH.UDFField6, PH.UDFField7, " &
                " PH.UDFField8, PH.UDFField9, PH.UDFField10, PH.VchIDPrefix + (CASE WHEN PH.VchIDPrefix<> '' THEN '/' ELSE '' END) + PH.VchIDYMD + " &
                "(CASE WHEN PH.VchIDYMD <> '' THEN '/' ELSE '' END) + Convert(nVarchar, PH.VchNumber) AS MemoID, PH.SupplierRef AS BillNo, " &
                "PD.Quantity AS ItemQuantity, PD.AlternateQty AS ItemAltQuantity FROM " & strHeader & " AS PH INNER JOIN " & strDetail &
                " AS PD ON PH.SerialNumber = PD.SerialNumber INNER JOIN ProductMaster AS PM ON PD.ProductID = PM.ProductID " &
                "WHERE PD.SerialNumber = " & doublePrintRefVchSeries & " " & "AND PM.PrintBarcode = 1 ORDER BY PM.MatrixID, PD.SrlNo, PD.ProductID, PD.ChildID"

                dsTemp = clsDataAccess.ExecuteDataSet(strConString, strSQL, 600, False, False)
            Case 8
                ' Purchase orders are included only while ApprovalNo is 0, and they carry a blank
                ' MemoID.
                strSQL = "SELECT PD.ProductID, CEILING(PD.AlternateQty / (CASE WHEN PM.BarcodeRatio <= 0 THEN 1 ELSE PM.BarcodeRatio END)) AS AlternateQty, " &
                "PD.ChildID, PD.ProductChildID, CEILING(PD.Quantity / (CASE WHEN PM.BarcodeRatio <= 0 THEN 1 ELSE PM.BarcodeRatio END)) AS Quantity, " &
                "PM.BarcodeRatio, PM.MatrixID, PH.UDFField1, PH.UDFField2, PH.UDFField3, PH.UDFField4, PH.UDFField5, PH.UDFField6, PH.UDFField7, " &
                " PH.UDFField8, PH.UDFField9, PH.UDFField10, '' AS MemoID, PD.Quantity AS ItemQuantity, PD.AlternateQty AS ItemAltQuantity " &
                "FROM PurchaseOrderHeader AS PH INNER JOIN PurchaseOrderDetail AS PD ON PH.SerialNumber = PD.SerialNumber INNER JOIN ProductMaster AS PM ON PD.ProductID = " &
                "PM.ProductID WHERE PH.ApprovalNo = 0 AND PD.SerialNumber = " & doublePrintRefVchSeries & " AND " &
                "PM.PrintBarcode = 1 ORDER BY PM.MatrixID, PD.SrlNo, PD.ProductID, PD.ChildID"

                dsTemp = clsDataAccess.ExecuteDataSet(strConString, strSQL, 600, False, False)
            Case 4
                ' Opening stock reads the same purchase tables as kind 2 but leaves MemoID blank.
                strSQL = "SELECT PD.ProductID, CEILING(PD.AlternateQty / (CASE WHEN PM.BarcodeRatio <= 0 THEN 1 ELSE PM.BarcodeRatio END)) AS AlternateQty, " &
                "PD.ChildID, PD.ProductChildID, CEILING(PD.Quantity / (CASE WHEN PM.BarcodeRatio <= 0 THEN 1 ELSE PM.BarcodeRatio END)) AS Quantity, " &
                "PM.BarcodeRatio, PM.MatrixID, PH.UDFField1, PH.UDFField2, PH.UDFField3, PH.UDFField4, PH.UDFField5, PH.UDFField6, PH.UDFField7, " &
                " PH.UDFField8, PH.UDFField9, PH.UDFField10, '' AS MemoID, PD.Quantity AS ItemQuantity, PD.AlternateQty AS ItemAltQuantity " &
                "FROM PurchaseHeader AS PH INNER JOIN PurchaseDetail AS PD ON PH.SerialNumber = PD.SerialNumber INNER JOIN ProductMaster AS PM ON PD.ProductID = " &
                "PM.ProductID WHERE PD.SerialNumber = " & doublePrintRefVchSeries & " AND " &
                "PM.PrintBarcode = 1 ORDER BY PM.MatrixID, PD.SrlNo, PD.ProductID, PD.ChildID"
                dsTemp = clsDataAccess.ExecuteDataSet(strConString, strSQL, 600, False, False)
            Case 6
                ' Only stock journal lines with JournalType 73 produce labels.
                strSQL = "SELECT D.ProductID, CEILING(D.AlternateQty / (CASE WHEN PM.BarcodeRatio <= 0 THEN 1 ELSE PM.BarcodeRatio END)) AS AlternateQty, " _
                & "D.ChildID, D.ProductChildID, CEILING(D.Quantity / (CASE WHEN PM.BarcodeRatio <= 0 THEN 1 ELSE PM.BarcodeRatio END)) AS Quantity, " _
                & "PM.BarcodeRatio, PM.MatrixID, PH.UDFField1, PH.UDFField2, PH.UDFField3, PH.UDFField4, PH.UDFField5, PH.UDFField6, PH.UDFField7, " _
                & " PH.UDFField8, PH.UDFField9, PH.UDFField10, '' AS MemoID, D.Quantity AS ItemQuantity, D.AlternateQty AS ItemAltQuantity " _
                & "FROM StockJournalHeader AS PH INNER JOIN StockJournalDetail AS D ON PH.SerialNumber = D.SerialNumber INNER JOIN ProductMaster AS PM ON D.ProductID = " _
                & "PM.ProductID WHERE D.SerialNumber = " & doublePrintRefVchSeries & " AND " _
                & "PM.PrintBarcode = 1 AND D.JournalType=73 ORDER BY PM.MatrixID, D.SrlNo, D.ProductID, D.ChildID"
                dsTemp = clsDataAccess.ExecuteDataSet(strConString, strSQL, 600, False, False)
            Case 36
                ' When a line's ProductChildID differs from NewChild, the label uses NewChild and
                ' builds the product-child ID as ProductID + NewChild + LocationCode; otherwise
                ' the stored IDs are used. Both label counts come from Quantity, and the sale
                ' price becomes OldPrice for the label.
                strSQL = "SELECT D.ProductID, (Case When D.ProductChildID<>D.NewChild Then D.NewChild Else D.ChildID End) As ChildID, " _
                & "CEILING(D.Quantity / (CASE WHEN PM.BarcodeRatio <= 0 THEN 1 ELSE PM.BarcodeRatio END)) As AlternateQty, " _
                & "(Case When D.ProductChildID<>D.NewChild Then D.ProductID+D.NewChild+D.LocationCode Else D.ProductChildID End) As " _
                & "ProductChildID , " _
                & "CEILING(D.Quantity / (CASE WHEN PM.BarcodeRatio <= 0 THEN 1 ELSE PM.BarcodeRatio END)) AS Quantity, " _
                & "PM.BarcodeRatio, D.SalePrice As OldPrice, PM.MatrixID, PH.UDFField1, PH.UDFField2, PH.UDFField3, PH.UDFField4, PH.UDFField5, PH.UDFField6, PH.UDFField7, " _
                & "PH.UDFField8, PH.UDFField9, PH.UDFField10, '' AS MemoID, D.Quantity AS ItemQuantity, D.Quantity AS ItemAltQuantity " _
                & "FROM RateChangeHeader AS PH INNER JOIN RateChangeDetail AS D ON PH.SerialNumber = D.SerialNumber INNER JOIN ProductMaster AS PM ON D.ProductID = " _
                & "PM.ProductID  WHERE D.SerialNumber = " & doublePrintRefVchSeries & " AND PM.PrintBarcode = 1 ORDER BY PM.MatrixID, D.SrlNo, D.ProductID, D.ChildID"
                dsTemp = clsDataAccess.ExecuteDataSet(strConString, strSQL, 600, False, False)
            Case 21
                ' Selected-barcode printing has nothing to do without the caller's array.
                If GLOBAL_arrPCID Is Nothing Then Exit Sub
                ' The label file name is chosen in this order: tag position 3, then the
                ' BarcodeFileName argument, then the file name of the barcode printer assigned to
                ' this station.
                BarcodeFName = FindCodeAtPosition(strTag, "~", 3)
                If BarcodeFName = "" Then
                    If BarcodeFileName = "" Then
                        ' Doubling single quotes keeps the station name inside the N'...' Unicode
                        ' literal.
                        strSQL = "Select FileName From StationMaster AS S INNER JOIN BarcodePrinterMaster AS BPM ON S.BCPrinterID = BPM.BCPrinterID Where S.StationName=N'" & Replace(stationname, "'", "''") & "'"
                        dsTemp = clsDataAccess.ExecuteDataSet(strConString, strSQL, 600, False, False)
                        ' When the station has no printer row or its file name is blank, the
                        ' global array is cleared and nothing prints.
                        If dsTemp.Tables(0).Rows.Count > 0 AndAlso dsTemp.Tables(0).Rows(0)("FileName") <> "" Then
                            BarcodeFileName = dsTemp.Tables(0).Rows(0)("FileName")
                        Else
                            GLOBAL_arrPCID = Nothing
                            Exit Sub
                        End If
                    End If
                    BarcodeFName = BarcodeFileName
                End If

                strSQL = ""
                ' Each column k of the array becomes one SELECT joined by UNION ALL. k is kept as
                ' SrlNo so labels come out in the order the caller listed them.
                For k As Integer = 0 To UBound(GLOBAL_arrPCID, 2)
                    If FindCodeAtPosition(strTag, "~", 2) = "RC" Then
                        ' Val turns non-numeric text into 0, and the invariant culture keeps "."
                        ' as the decimal separator in the SQL text: "2.5" becomes 2.5 whatever the
                        ' machine's locale.
                        strSQL &= IIf(strSQL.Length > 0, " UNION ALL SELECT '", "SELECT '").ToString & Replace(GLOBAL_arrPCID(0, k), "'", "''") & "' AS ProductChildID, " & Val(GLOBAL_arrPCID(1, k)).ToString(Globalization.CultureInfo.InvariantCulture) & " AS Quantity, " & Val(GLOBAL_arrPCID(2, k)).ToString(Globalization.CultureInfo.InvariantCulture) & " As OldPrice, " & k & " AS SrlNo "
                    Else
                        ' Without "RC" the old price is blanked, and the outer query below doesn't
                        ' select it.
                        strSQL &= IIf(strSQL.Length > 0, " UNION ALL SELECT '", "SELECT '").ToString & Replace(GLOBAL_arrPCID(0, k), "'", "''") & "' AS ProductChildID, " & Val(GLOBAL_arrPCID(1, k)).ToString(Globalization.CultureInfo.InvariantCulture) & " AS Quantity, '' AS OldPrice, " & k & " AS SrlNo "
                    End If
                Next

                If FindCodeAtPosition(strTag, "~", 2) = "RC" Then
                    ' The product code is taken as characters 1–4 and the child code as characters
                    ' 5–8 of each product-child ID. The inner joins drop IDs missing from
                    ' ProductChildDetail and products not marked PrintBarcode. User-defined fields
                    ' and MemoID are blank because no voucher header exists here.
                    strSQL = "Select CEILING(D.Quantity / (CASE WHEN PD.BarcodeRatio <= 0 THEN 1 ELSE PD.BarcodeRatio END)) AS Quantity, " _
                    & "CEILING(D.Quantity / (CASE WHEN PD.BarcodeRatio <= 0 THEN 1 ELSE PD.BarcodeRatio END)) As AlternateQty, " _
                    & "SubString(D.ProductChildID,1,4) As ProductID, SubString(D.ProductChildID,5,4) As ChildID, PCD.ProductChildID, M.MatrixID, OldPrice, " _
                    & "'' AS UDFField1, '' AS UDFField2, '' AS UDFField3, '' AS UDFField4, '' AS UDFField5, '' AS UDFField6, '' AS UDFField7, " _
                    & " '' AS UDFField8, '' AS UDFField9, '' AS UDFField10, '' AS MemoID, D.Quantity AS ItemQuantity, D.Quantity AS ItemAltQuantity " _
                    & "From ProductChildDetail As PCD Inner Join (" & strSQL & ") As D On D.ProductChildID = PCD.ProductChildID " _
                    & "Inner Join (ProductDetail As PD Inner Join MatrixMaster As M On PD.MatrixID=M.MatrixID) On PD.ProductID = PCD.ProductID " _
                    & "Where PD.PrintBarcode=1 ORDER BY D.SrlNo"
                Else
                    strSQL = "Select CEILING(D.Quantity / (CASE WHEN PD.BarcodeRatio <= 0 THEN 1 ELSE PD.BarcodeRatio END)) AS Quantity, " _
                    & "CEILING(D.Quantity / (CASE WHEN PD.BarcodeRatio <= 0 THEN 1 ELSE PD.BarcodeRatio END)) As AlternateQty, " _
                    & "SubString(D.ProductChildID,1,4) As ProductID, SubString(D.ProductChildID,5,4) As ChildID, PCD.ProductChildID, M.MatrixID, " _
                    & "'' AS UDFField1, '' AS UDFField2, '' AS UDFField3, '' AS UDFField4, '' AS UDFField5, '' AS UDFField6, '' AS UDFField7, " _
                    & " '' AS UDFField8, '' AS UDFField9, '' AS UDFField10, '' AS MemoID, D.Quantity AS ItemQuantity, D.Quantity AS ItemAltQuantity " _
                    & "From ProductChildDetail As PCD Inner Join (" & strSQL & ") As D On D.ProductChildID = PCD.ProductChildID " _
                    & "Inner Join (ProductDetail As PD Inner Join MatrixMaster As M On PD.MatrixID=M.MatrixID) On PD.ProductID = PCD.ProductID " _
                    & "Where PD.PrintBarcode=1  ORDER BY D.SrlNo"
                End If
                ' This result replaces the station lookup's dataset, so the loop below sees only
                ' label rows.
                dsTemp = clsDataAccess.ExecuteDataSet(strConString, strSQL, 600, False, False)
        End Select


        ' Ticket kinds 40, 41 and 47 run no query, so they skip the row copy and go straight to
        ' the dispatch.
        If Not Val(CInt(FindCodeAtPosition(strTag, "~", 1))) = 41 And Not Val(CInt(FindCodeAtPosition(strTag, "~", 1))) = 40 And Not Val(CInt(FindCodeAtPosition(strTag, "~", 1))) = 47 Then
            If dsTemp.Tables(0).Rows.Count > 0 Then
                With dsTemp.Tables(0)
                    ' The row count minus one is the upper bound for ReDim: 3 rows give arrays
                    ' indexed 0 to 2, one slot per row in the same order.
                    Dim myFullRows As Long = .Rows.Count - 1
                    ReDim strProductCodes(myFullRows), strChildCodes(myFullRows), strPCIDs(myFullRows)
                    ReDim lngPrice(myFullRows), intNumCopies(myFullRows), intNumCopiesRC(myFullRows), intMatrixID(myFullRows)
                    ReDim strUDFField1(myFullRows), strUDFField2(myFullRows), strUDFField3(myFullRows), strUDFField4(myFullRows), strUDFField5(myFullRows)
                    ReDim strUDFField6(myFullRows), strUDFField7(myFullRows), strUDFField8(myFullRows), strUDFField9(myFullRows), strUDFField10(myFullRows)
                    Do While intTempCopies <= .Rows.Count - 1
                        strProductCodes(intTempCopies) = .Rows(intTempCopies)("ProductID")
                        strChildCodes(intTempCopies) = .Rows(intTempCopies)("ChildID")
                        strPCIDs(intTempCopies) = .Rows(intTempCopies)("ProductChildID")
                        strUDFField1(intTempCopies) = .Rows(intTempCopies)("UDFField1")
                        strUDFField2(intTempCopies) = .Rows(intTempCopies)("UDFField2")
                        strUDFField3(intTempCopies) = .Rows(intTempCopies)("UDFField3")
                        strUDFField4(intTempCopies) = .Rows(intTempCopies)("UDFField4")
                        strUDFField5(intTempCopies) = .Rows(intTempCopies)("UDFField5")
                        strUDFField6(intTempCopies) = .Rows(intTempCopies)("UDFField6")
                        strUDFField7(intTempCopies) = .Rows(intTempCopies)("UDFField7")
                        strUDFField8(intTempCopies) = .Rows(intTempCopies)("UDFField8")
                        strUDFField9(intTempCopies) = .Rows(intTempCopies)("UDFField9")
                        strUDFField10(intTempCopies) = .Rows(intTempCopies)("UDFField10")
                        ' Prices are filled only for rate change or "RC" selected barcodes. For
                        ' every other kind lngPrice stays an array of zeros.
                        If Val(CInt(FindCodeAtPosition(strTag, "~", 1))) = 36 Or FindCodeAtPosition(strTag, "~", 2) = "RC" Then
                            lngPrice(intTempCopies) = .Rows(intTempCopies)("OldPrice")
                        End If
                        ' Matrix column 292 prints by alternate quantity and any other value
                        ' prints by main quantity. intNumCopies holds the ratio-rounded label
                        ' count, while intNumCopiesRC keeps the unrounded item quantity.
                        If intMatrixCol = 292 Then
                            intNumCopies(intTempCopies) = CInt(CDbl(.Rows(intTempCopies)("AlternateQty")))
                            intNumCopiesRC(intTempCopies) = .Rows(intTempCopies)("ItemAltQuantity")
                        Else
                            intNumCopies(intTempCopies) = CInt(CDbl(.Rows(intTempCopies)("Quantity")))
                            intNumCopiesRC(intTempCopies) = .Rows(intTempCopies)("ItemQuantity")
                        End If
                        ' Val makes a non-numeric MatrixID 0 instead of stopping the loop.
                        intMatrixID(intTempCopies) = Val(.Rows(intTempCopies)("MatrixID"))


                        intTempCopies += 1
                    Loop
                    ' Only the first row's MemoID is kept. The queries give every row the same
                    ' value: one voucher's ID for kinds 2 and 48, and blank otherwise.
                    GLOBAL_strMemoIDAnalysis = .Rows(0)("MemoID")
                End With
                dsTemp = Nothing
            Else
                ' No label rows means nothing to print. Both branches leave the global array set
                ' to Nothing before returning.
                If GLOBAL_arrPCID Is Nothing Then
                    Exit Sub
                Else
                    GLOBAL_arrPCID = Nothing
                    Exit Sub
                End If
            End If
        End If

        ' Each label kind passes the same arrays with a different label-type name. The two Nothing
        ' arguments and the empty file name are the same for every kind except 21.
        Select Case Val(CInt(FindCodeAtPosition(strTag, "~", 1)))
            Case 2 'Purchase
                NewLabelPrint(strConString, stationname, doublePrintRefVchSeries, strProductCodes, strChildCodes, strPCIDs, intNumCopies, lngPrice, intMatrixID, Nothing, Nothing, "Purchase", strUDFField1, strUDFField2, strUDFField3, strUDFField4, strUDFField5, strUDFField6, strUDFField7, strUDFField8, strUDFField9, strUDFField10, "", intNumCopiesRC)
            Case 48 'Purchase Challan
                NewLabelPrint(strConString, stationname, doublePrintRefVchSeries, strProductCodes, strChildCodes, strPCIDs, intNumCopies, lngPrice, intMatrixID, Nothing, Nothing, "PurchaseChallan", strUDFField1, strUDFField2, strUDFField3, strUDFField4, strUDFField5, strUDFField6, strUDFField7, strUDFField8, strUDFField9, strUDFField10, "", intNumCopiesRC)

            Case 8 'PO
                NewLabelPrint(strConString, stationname, doublePrintRefVchSeries, strProductCodes, strChildCodes, strPCIDs, intNumCopies, lngPrice, intMatrixID, Nothing, Nothing, "PurchaseOrder", strUDFField1, strUDFField2, strUDFField3, strUDFField4, strUDFField5, strUDFField6, strUDFField7, strUDFField8, strUDFField9, strUDFField10, "", intNumCopiesRC)
            Case 4 'Opening Stock
                NewLabelPrint(strConString, stationname, doublePrintRefVchSeries, strProductCodes, strChildCodes, strPCIDs, intNumCopies, lngPrice, intMatrixID, Nothing, Nothing, "OpeningStock", strUDFField1, strUDFField2, strUDFField3, strUDFField4, strUDFField5, strUDFField6, strUDFField7, strUDFField8, strUDFField9, strUDFField10, "", intNumCopiesRC)
            Case 6 'Stock Journal
                NewLabelPrint(strConString, stationname, doublePrintRefVchSeries, strProductCodes, strChildCodes, strPCIDs, intNumCopies, lngPrice, intMatrixID, Nothing, Nothing, "StockJournal", strUDFField1, strUDFField2, strUDFField3, strUDFField4, strUDFField5, strUDFField6, strUDFField7, strUDFField8, strUDFField9, strUDFField10, "", intNumCopiesRC)
            Case 36 'Rate Change
                NewLabelPrint(strConString, stationname, doublePrintRefVchSeries, strProductCodes, strChildCodes, strPCIDs, intNumCopies, lngPrice, intMatrixID, Nothing, Nothing, "RateChange", strUDFField1, strUDFField2, strUDFField3, strUDFField4, strUDFField5, strUDFField6, strUDFField7, strUDFField8, strUDFField9, strUDFField10, "", intNumCopiesRC)
            Case 40 'Purchase
                ' Ticket kinds hand over only the serial number and a ticket name, so the arrays
                ' built above are unused for them.
                NewPrintPurchaseBillTicket(strConString, stationname, doublePrintRefVchSeries, "PurchaseTicket")
            Case 47 'PurchaseChallan
                NewPrintPurchaseBillTicket(strConString, stationname, doublePrintRefVchSeries, "PurchaseChallanTicket")
            Case 41
                NewPrintPurchaseBillTicket(strConString, stationname, doublePrintRefVchSeries, "PurchaseOrderTicket")
            Case 21 'Selected Barcode
                ' Only selected-barcode printing passes a label file name, the one chosen earlier
                ' from the tag, argument or station.
                NewLabelPrint(strConString, stationname, doublePrintRefVchSeries, strProductCodes, strChildCodes, strPCIDs, intNumCopies, lngPrice, intMatrixID, Nothing, Nothing, "SelectedBarcode", strUDFField1, strUDFField2, strUDFField3, strUDFField4, strUDFField5, strUDFField6, strUDFField7, strUDFField8, strUDFField9, strUDFField10, BarcodeFName, intNumCopiesRC)
        End Select

        ' Both branches end with the global array set to Nothing, so a later call can't reuse this
        ' call's items.
        If GLOBAL_arrPCID Is Nothing Then
            Exit Sub
        Else
            GLOBAL_arrPCID = Nothing
            Exit Sub
        End If

    End Sub

End Class
