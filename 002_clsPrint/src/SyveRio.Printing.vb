' Builds receipt text for a thermal or OPOS printer by mixing printer commands from AssignCmd with
' padded text columns from PadCharacter, where each column width is a fixed fraction of a total
' character count. RecdFromCustomerPOSPrint is the entry point: it refreshes the print settings,
' loads one received-from-customer voucher with all of its item rows, and passes the DataSet to
' AddCustomerServiceDetail. That routine assembles the whole receipt and gives it to
' MakePrintingFile. Column widths such as iAmountColumn and iProductNameColumn are class-level
' fields, so each routine overwrites them for the calls that follow. CreateCustStatementHeader
' only returns a header string.
Imports System.Xml
Imports System.Drawing.Printing
Imports System.Web.Script.Serialization

Partial Public Class Printing

#Region " Variables for Formatting "

    'Variables used for setting format in receipts

    'Variables used for defining width of columns

#End Region

#Region " Variables for OPOS "
    ' || delimited Command for OPOS

#End Region

    'Start; Statement/ Account Summary
    Public Function CreateCustStatementHeader(ByVal iDriverType As Integer, ByVal bIsCondensed As Boolean, Optional ByVal icolumn As Integer = 40, Optional ByVal IsDetail As Boolean = False) As String
        Dim strHeader As String = ""

        ' With icolumn 40 the condensed fractions give raw widths of 7.2, 1.44, 8 and 5.6 (plus
        ' 5.08 for quantity), and the normal fractions give 10, 1.6, 11, 8 and 7, before
        ' conversion to the fields' type. The item or particular column then takes whatever width
        ' is left.
        If bIsCondensed Then
            iAmountColumn = 0.18 * icolumn
            iSrlNumberColumn = 0.036 * icolumn
            iDateColumn = 0.2 * icolumn
            iTimeColumn = 0.14 * icolumn
            iQtyColumn = 0.127 * icolumn
        Else
            iAmountColumn = 0.25 * icolumn
            iSrlNumberColumn = 0.04 * icolumn
            iDateColumn = 0.275 * icolumn
            iTimeColumn = 0.2 * icolumn
            iQtyColumn = 0.175 * icolumn
        End If

        If IsDetail Then
            ' The 3 accounts for the single space appended after each of the three cells before
            ' Item (Sr, Qty and Amount).
            iProductNameColumn = icolumn - (iSrlNumberColumn + iQtyColumn + iAmountColumn + 3)

            ' Device type 212 gets no OPOS refresh prefix; every other device type starts the
            ' header with OPOS_RefreshCommand.
            strHeader = IIf(iDeviceType <> 212, OPOS_RefreshCommand, "")
            ' A bold command precedes each cell, and the row ends with Command.Normal so that the
            ' lines after the header are not printed bold.
            strHeader += AssignCmd(Command.Bold, False, True)
            strHeader += PadCharacter("Sr", iSrlNumberColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
            strHeader += AssignCmd(Command.Bold, False, True)
            strHeader += PadCharacter("Qty", iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
            strHeader += AssignCmd(Command.Bold, False, True)
            strHeader += PadCharacter("Amount", iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
            strHeader += AssignCmd(Command.Bold, False, True)
            strHeader += PadCharacter("Item", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
            strHeader += AssignCmd(Command.Normal, False, False)

        Else
            ' The 4 accounts for the spaces after Sr, Date, Time and Amount. Here iDateColumn and
            ' iTimeColumn are class-level fields, not the locals of the same name in
            ' AddCustomerServiceDetail.
            iProductNameColumn = icolumn - (iSrlNumberColumn + iDateColumn + iTimeColumn + iAmountColumn + 4)

            strHeader = IIf(iDeviceType <> 212, OPOS_RefreshCommand, "")
            strHeader += AssignCmd(Command.Bold, False, True)
            strHeader += PadCharacter("Sr", iSrlNumberColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
            strHeader += AssignCmd(Command.Bold, False, True)
            strHeader += PadCharacter("Date", iDateColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
            strHeader += AssignCmd(Command.Bold, False, True)
            strHeader += PadCharacter("Time", iTimeColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
            strHeader += AssignCmd(Command.Bold, False, True)
            strHeader += PadCharacter("Amount", iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
            strHeader += AssignCmd(Command.Bold, False, True)
            ' Left trims the label to the column width, so a narrow remaining column still gets a
            ' cell of the computed width.
            strHeader += PadCharacter(Left("Particular", iProductNameColumn), iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
            strHeader += AssignCmd(Command.Normal, False, False)

        End If

        Return strHeader
    End Function

    'End; Statement/ Account Summary


#Region "    Prints Tax Invoice for RFC"

    ''' <summary>
    ''' Builds a complete received-from-customer receipt from ds.Tables(0). Row 0 supplies the
    ''' voucher, user and customer fields, and every row adds one item line. The finished text goes
    ''' to MakePrintingFile. IsCondensed switches to the condensed width fractions. bPrintDeliveryDt
    ''' chooses between a delivery-date column and the against-invoice footer.
    ''' </summary>
    Private Sub AddCustomerServiceDetail(ByVal ds As DataSet, ByVal strStationName As String, ByVal strPrinterName As String, ByVal IsCondensed As Boolean, ByVal dblSerial As Double, Optional ByVal bPrintDeliveryDt As Boolean = True, Optional ByVal iReturnType As Integer = 0, Optional ByRef strReturnString As String = "")

        Dim strPrintString As String = ""
        Dim strPartyName As String = ""
        Dim strDivider As String = ""
        Dim iDateColumn As Integer = 0
        Dim iTimeColumn As Integer = 0
        Dim iParticularColumn As Integer = 0
        Dim iSrNo As Integer = 1
        Dim TotalQty As Double = 0.0
        ' Raises the shared iCol to at least 20. The change persists for later calls, because iCol
        ' is not local.
        If iCol < 20 Then iCol = 20
        strDivider = New String("-", iCol)
        Dim i As Integer
        Dim j As Integer
        Dim dt As DataTable


        dt = ds.Tables(0)

        ' Adds leading blank lines. A count of zero or less adds none.
        For i = 0 To iNoOfLinesBeforePrint - 1
            strPrintString += vbCrLf

        Next
        strPrintString += AddCompanyANDAddress(ds, "CompanyName", "", True, Command.Center, 0)
        strPrintString = strPrintString & vbCrLf & AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, False, True) & CStr(dt.Rows(0)("VoucherName")) & vbCrLf & vbCrLf
        strPrintString = strPrintString & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, True, False) & strDivider & vbCrLf

        ' With iCol 40 the normal branch gives iParticularColumn 8 and iDateColumn 11, so
        ' iTimeColumn is 40-(8+11+2)=19. The condensed branch gives 6, 8 and 24. The 2 covers the
        ' two separating spaces.
        If IsCondensed Then
            iParticularColumn = iCol * 0.14
            iDateColumn = iCol * 0.2

        Else
            iParticularColumn = iCol * 0.2
            iDateColumn = iCol * 0.275

        End If
        iTimeColumn = iCol - (iParticularColumn + iDateColumn + 2)

        ' The memo number fills the widest (iTimeColumn) cell. The voucher time, formatted with
        ' the FormatTime key, goes in iParticularColumn, and the date goes in iDateColumn, so the
        ' line spans iCol characters.
        strPrintString = strPrintString & AssignCmd(Command.None, True, False) & PadCharacter("Memo# " & CStr(dt.Rows(0)("VchNumber")), iTimeColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
        strPrintString = strPrintString & PadCharacter(Format(CultureDate(dt.Rows(0)("VoucherDate")), HashTable4Print(Key.FormatTime)), iParticularColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
        strPrintString = strPrintString & PadCharacter(Format(CultureDate(dt.Rows(0)("VoucherDate")), HashTable4Print(Key.FormatDate)), iDateColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
        strPrintString = strPrintString & PadCharacter("User: " & CStr(dt.Rows(0)("UserName")), iTimeColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " " & vbCrLf

        strPrintString = strPrintString & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, True, False) & strDivider & vbCrLf
        ' The query blanks the name for customer ID 00001, so that customer gets no name line. A
        ' non-empty CardID is appended in parentheses.
        If CStr(dt.Rows(0)("Cu_CustomerName")) <> "" Then
            strPartyName = CStr(dt.Rows(0)("Cu_CustomerName"))
            If strPartyName <> "" And CStr(dt.Rows(0)("CardID")) <> "" Then strPartyName = strPartyName & "(" & CStr(dt.Rows(0)("CardID")) & ")"

            strPrintString += AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, True, False) & strPartyName & vbCrLf
            ' strPartyName is cleared because it is reused below for the city line and the column
            ' header.
            strPartyName = ""

        End If

        ' Each address, contact and location field is printed centred on its own line only when
        ' non-empty. The query has already turned [NONE] placeholders into empty strings.
        If CStr(dt.Rows(0)("Cu_Add1")) <> "" Then
            strPrintString += AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, True, False) & CStr(dt.Rows(0)("Cu_Add1")) & vbCrLf
        End If

        If CStr(dt.Rows(0)("Cu_Add2")) <> "" Then
            strPrintString += AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, True, False) & CStr(dt.Rows(0)("Cu_Add2")) & vbCrLf
        End If

        If CStr(dt.Rows(0)("Cu_Add3")) <> "" Then
            strPrintString += AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, True, False) & CStr(dt.Rows(0)("Cu_Add3")) & vbCrLf
        End If

        If CStr(dt.Rows(0)("Cu_CityName")) <> "" Then
            strPartyName = dt.Rows(0)("Cu_CityName").ToString
            ' The pincode is joined to the city as City-Pincode, and is printed only when a city
            ' exists.
            If CStr(dt.Rows(0)("Cu_Pincode")) <> "" And strPartyName <> "" Then strPartyName += "-" & CStr(dt.Rows(0)("Cu_Pincode"))
            strPrintString += AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, True, False) & strPartyName & vbCrLf
            strPartyName = ""
        End If

        If CStr(dt.Rows(0)("Cu_StateName")) <> "" Then
            strPrintString += AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, True, False) & CStr(dt.Rows(0)("Cu_StateName")) & vbCrLf
        End If

        If CStr(dt.Rows(0)("Cu_CountryName")) <> "" Then
            strPrintString += AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, True, False) & CStr(dt.Rows(0)("Cu_CountryName")) & vbCrLf
        End If

        If CStr(dt.Rows(0)("Cu_Mobile")) <> "" Then
            strPrintString += AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, True, False) & CStr(dt.Rows(0)("Cu_Mobile")) & vbCrLf
        End If
        If CStr(dt.Rows(0)("Cu_Phone")) <> "" Then
            strPrintString += AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, True, False) & CStr(dt.Rows(0)("Cu_Phone")) & vbCrLf
        End If
        strPrintString = strPrintString & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, True, False) & strDivider & vbCrLf


        ' In condensed mode iCol itself is replaced by iCondensedCol. The item widths below and
        ' the later Space padding use that value, while strDivider keeps the width it was built
        ' with.
        If IsCondensed Then
            iCol = iCondensedCol
            iSrlNumberColumn = iCol * 0.036
            iQtyColumn = iCol * 0.109
            iPriceColumn = iCol * 0.2
            iAmountColumn = iCol * 0.2

        Else
            ' With iCol 40 this gives Sr 2, Qty 6, JobName 11 and Delivery 11 characters, so
            ' iProductNameColumn is 40-(2+6+11+11+4)=6.
            iSrlNumberColumn = iCol * 0.05
            iQtyColumn = iCol * 0.15
            iPriceColumn = iCol * 0.275
            iAmountColumn = iCol * 0.275

        End If

        ' The 4 covers the spaces after Sr, Item and Qty, and the space before the delivery-date
        ' cell.
        iProductNameColumn = iCol - (iSrlNumberColumn + iQtyColumn + iPriceColumn + iAmountColumn + 4)


        strPartyName = AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, False, False) & AssignCmd(Command.Bold, False, False)
        strPartyName += AssignCmd(Command.Bold, False, True)
        strPartyName += PadCharacter("Sr", iSrlNumberColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
        strPartyName += PadCharacter("Item", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
        strPartyName += PadCharacter("Qty", iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
        ' JobName uses the price width, and the delivery date uses the amount width. Neither a
        ' price nor an amount is printed on this receipt.
        strPartyName += PadCharacter("JobName", iPriceColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
        If bPrintDeliveryDt Then
            strPartyName += " " & PadCharacter(Left("Delivery Dt.", iAmountColumn), iAmountColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & vbCrLf
        Else
            strPartyName += vbCrLf
        End If
        strPrintString = strPrintString & strPartyName & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, True, False) & strDivider & vbCrLf

        ' Each row gets a running serial number. Product and job names are cut with Left to their
        ' column widths, and quantity uses the FormatQty pattern.
        For j = 0 To dt.Rows.Count - 1
            strPrintString += AssignCmd(Command.None, True, False) & PadCharacter(CStr(iSrNo), iSrlNumberColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
            strPrintString += PadCharacter(Left(dt.Rows(j)("ProductName"), iProductNameColumn), iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
            strPrintString += PadCharacter(Format(dt.Rows(j)("Quantity"), HashTable4Print(Key.FormatQty)), iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
            strPrintString += PadCharacter(Left(dt.Rows(j)("JobName"), iPriceColumn), iPriceColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
            If bPrintDeliveryDt Then
                strPrintString += " " & PadCharacter(Format(CultureDate(dt.Rows(j)("DeliveryDate")), HashTable4Print(Key.FormatDate)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
            Else
                strPrintString += vbCrLf
            End If
            ' Val turns the quantity into a number for the total. Text that does not start with
            ' digits adds 0.
            TotalQty = TotalQty + Val(dt.Rows(j)("Quantity"))
            iSrNo = iSrNo + 1
        Next

        ' The Total label spans the Sr width, one space and the Item width, so the summed quantity
        ' lines up under the Qty column.
        strPrintString = strPrintString & strDivider & vbCrLf & AssignCmd(Command.Bold, False, True) & PadCharacter("Total", iSrlNumberColumn + 1 + iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " " & PadCharacter(Format(TotalQty, HashTable4Print(Key.FormatQty)), iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, True, False) & strDivider & vbCrLf
        If Not bPrintDeliveryDt Then
            ' Space pads the value to the right edge. For example, iCol 40 with the 20-character
            ' label and memo A/1 gives 17 spaces. If label plus value is longer than iCol, Space
            ' gets a negative count and throws.
            strPrintString += "Against Invoice No: " & Space(iCol - ("Against Invoice No: ".Length + CStr(dt.Rows(0)("AgainstMemo")).Length)) & CStr(dt.Rows(0)("AgainstMemo")) & vbCrLf
            strPrintString += "Ref Dated: " & Space(iCol - ("Ref Dated: ".Length + Format(CultureDate(CStr(dt.Rows(0)("AgainstMemoDate"))), MainDateDisplayFormat).Length)) & Format(CultureDate(CStr(dt.Rows(0)("AgainstMemoDate"))), MainDateDisplayFormat) & vbCrLf & strDivider
        End If

        For i = 0 To iNoOfLinesAfterPrint - 1
            strPrintString += vbCrLf

        Next

        ' The cut command is sent only when bCutPaper is set and the device type is 212.
        If bCutPaper AndAlso iDeviceType = 212 Then
            strPrintString += AssignCmd(Command.Cut, False, False)
        End If

        ' The serial is converted with CInt, which rounds, and the job is tagged RFC. iReturnType
        ' and strReturnString are passed straight through.
        MakePrintingFile(strStationName, strPrintString, strPrinterName, CInt(dblSerial), "RFC", CInt(0), "", "", Nothing, iReturnType, strReturnString)
        dt = Nothing


    End Sub

    ''' <summary>
    ''' Prints the received-from-customer voucher whose SerialNumber is dblSerial. It does nothing
    ''' when the printer is [none] or the voucher has no rows.
    ''' </summary>
    Public Sub RecdFromCustomerPOSPrint(ByVal dblSerial As Double, ByVal strConString As String, ByVal stationname As String)

        Dim dsData As DataSet = Nothing

        Dim i As Integer = 0

        Dim strStationName As String = ""
        Dim strPrinterName As String = ""
        Dim bFirst As Boolean = False

        ' The hashtable is refreshed first because the formatting keys, such as FormatDate and
        ' FormatQty, are read from HashTable4Print while the receipt is built.
        UpdateHashTable()
        ' After this call strStationName and strPrinterName select the output, and bFirst is later
        ' passed as the condensed flag.
        UpdatePrinterVariables(strStationName, strPrinterName, bFirst, strConString, stationname, False)

        ' The comparison is case-insensitive, so [NONE] also skips printing.
        If strPrinterName.ToLower = "[none]" Then Exit Sub

        strDevice = ""

        Try
            ' Inner joins require matching location, customer, voucher, user, product and job
            ' rows, while ProductChildDetail is optional. Placeholder values become empty strings.
            ' VchNumber is built as prefix/ymd/number, adding each slash only after a non-empty
            ' part; for example, prefix R, empty ymd and number 12 give R/12.
            strQuery = "SELECT L.CompanyName, L.Address1 AS Comp_Add1, L.Address2 AS Comp_Add2, L.Address3 AS Comp_Add3, (CASE WHEN L.CityName<>'[NONE]' THEN L.CityName ELSE '' END) AS Comp_City, (CASE WHEN L.StateName<>'[NONE]' THEN L.StateName ELSE '' END) AS Comp_State, (CASE WHEN L.CountryName<>'[NONE]' THEN L.CountryName ELSE '' END)  AS Comp_Country, L.Region, L.Pincode AS Comp_Pincode, L.Email AS Comp_EMail, L.Website AS Comp_Website, L.Phone AS Comp_Phone, L.PanNo AS Comp_PanNo, L.CSTNo AS Comp_CSTNo, L.VATNo AS Comp_VatNo, L.ServiceTaxNo AS Comp_ServiceTaxNo, Cu.CardID, (CASE WHEN Cu.CustomerID<>'00001' THEN Cu.Salutation + ' ' + Cu.CustomerName ELSE '' END) AS Cu_CustomerName, Cu.Address1 AS Cu_Add1, Cu.Address2 AS Cu_Add2, Cu.Address3 AS Cu_Add3, (CASE WHEN Cu.CityName<>'[NONE]' THEN Cu.CityName ELSE '' END) AS Cu_CityName, (CASE WHEN Cu.StateName<>'[NONE]' THEN Cu.StateName ELSE '' END) AS Cu_StateName, (CASE WHEN Cu.CountryName <>'[NONE]' THEN Cu.CountryName ELSE '' END) AS Cu_CountryName, Cu.Pincode AS Cu_Pincode, Cu.Phone AS Cu_Phone, Cu.Mobile AS Cu_Mobile, Cu.Email AS Cu_Email, Cu.WebSite AS Cu_Website, Cu.BalancePoint AS Cu_BalancePoint, H.VoucherDate, H.VchIDPrefix + (CASE WHEN H.VchIDPrefix<>'' THEN '/' ELSE '' END) + H.VchIDYMD + (CASE WHEN H.VchIDYMD <>'' THEN '/' ELSE '' END) + CONVERT(NVARCHAR,H.VchNumber) AS VchNumber, H.QtyTotal, VM.VoucherName, VM.VoucherTypeID, U.UserName, D.Quantity, D.Remarks, D.TrackNumber, D.DeliveryDate, D.IssCustQty, D.BalQty, D.IssueJobberQty, D.RecdJobberQty, D.BalJobQty, D.ProductChildID, PD.PrintName AS ProductName, PD.UnitName, (CASE WHEN JM.JobName<>'[NONE]' THEN JM.JobName ELSE '' END) AS JobName, ISNULL(PCD.Field1,'') AS Field1, ISNULL(PCD.Field2,'') AS Field2, ISNULL(PCD.Field3,'') AS Field3, ISNULL(PCD.MfgDate, '') AS MfgDate, ISNULL(PCD.ExpDate, '') AS ExpDate, (CASE WHEN ISNULL(PCD.List1, '') <> 'None' THEN ISNULL(PCD.List1, '') ELSE '' END) AS List1, (CASE WHEN ISNULL(PCD.List2, '') <> 'None' THEN ISNULL(PCD.List2, '') ELSE '' END) AS List2, (CASE WHEN ISNULL(PCD.List3, '') <> 'None' THEN ISNULL(PCD.List3,'') ELSE '' END) AS List3, ISNULL(PCD.Field1Name,'') AS Field1Name, ISNULL(PCD.Field2Name,'') AS Field2Name, ISNULL(PCD.Field3Name,'') AS Field3Name, ISNULL(PCD.Field4Name,'') AS Field4Name, ISNULL(PCD.Field5Name,'') AS Field5Name, ISNULL(PCD.Field6Name,'') AS Field6Name FROM ((((RecdCustHeader AS H INNER JOIN LocationDetail AS L ON H.LocationID=L.LocationID) INNER JOIN CustomerDetail AS Cu ON H.CustomerID=Cu.CustomerID) INNER JOIN VoucherMaster AS VM ON H.VoucherID=VM.VoucherID) INNER JOIN UserMaster AS U ON H.UserID=U.UserID) INNER JOIN (((RecdCustDetail AS D INNER JOIN ProductDetail AS PD ON D.ProductID=PD.ProductID) INNER JOIN JobMaster AS JM ON D.JobID=JM.JobID) LEFT JOIN ProductChildDetail AS PCD ON D.ProductChildID=PCD.ProductChildID) ON H.SerialNumber=D.SerialNumber WHERE H.SerialNumber=" & dblSerial
            dsData = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)

            ' With no matching rows, nothing is printed and no message is shown.
            If dsData.Tables(0).Rows.Count < 1 Then Exit Sub

            ' The optional parameters keep their defaults, so the delivery-date column is printed
            ' and the against-invoice footer is skipped.
            AddCustomerServiceDetail(dsData, strStationName, strPrinterName, bFirst, dblSerial)

        Catch ex As Exception
            ' Any failure in the query or in building the receipt is reported through
            ' DisplayMessage with the exception text, and is not rethrown.
            DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", ex.Message, MessageBoxType.fusOKOnly, "", True, 0, MessageFocusButton.fus1stButton)

        End Try

    End Sub


#End Region

End Class
