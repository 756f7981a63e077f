' Builds printable text blocks for a customer address and a company header from table 0 of a
' DataSet, and loads the bill-printer settings for a station into class-level fields. Both address
' functions read a single row, skip empty or "[None]" values, and end each printed line with
' vbNewLine. UpdatePrinterVariables first looks for the station and its printer in the cached
' rsStation and rsOPOS tables and queries the database only when a cache has no match. It then
' checks rsRedirect and, when a redirect target exists, replaces the loaded settings with the
' target printer's values.
Imports System.Net.Mail
Imports System.Security.Permissions
Imports System.ServiceModel
Imports System.Drawing.Printing
Imports log4net
Imports Microsoft.Win32

Imports System.Windows.Forms
Imports Microsoft.PointOfService
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraEditors
Imports zxing

Partial Public Class Printing

    ''' <summary>
    ''' Reads only row 0 of table 0, so an empty table throws. Passing bAddStreet False drops the
    ''' street number, street name and locality but still prints the Add1 to Add3 lines. Passing
    ''' bAddPhone False drops the contact line.
    ''' </summary>
    Private Function AddCustomerAddress(ByVal ds As DataSet, Optional ByVal bAddStreet As Boolean = True, Optional ByVal bAddPhone As Boolean = True) As String
        Dim strAddress As String = ""
        Dim strStreet As String = ""
        If bAddStreet Then
            If ds.Tables(0).Rows(0).Item("Cu_StreetNumber").ToString <> "" Then
                strStreet = ds.Tables(0).Rows(0).Item("Cu_StreetNumber").ToString
            End If
            If ds.Tables(0).Rows(0).Item("Cu_StreetName").ToString <> "" And ds.Tables(0).Rows(0).Item("Cu_StreetName").ToString <> "[None]" Then
                ' Joins number and name on one line, as "12/ Main Road". When the name is skipped,
                ' the number stands on its own line.
                strStreet = strStreet & IIf(strStreet.Length > 0, "/ ", "") & ds.Tables(0).Rows(0).Item("Cu_StreetName").ToString & vbNewLine
            ElseIf strStreet <> "" Then
                strStreet = strStreet & vbNewLine
            End If
            ' Locality always gets its own line, even when no street number or name was found.
            If ds.Tables(0).Rows(0).Item("Cu_LocalityName").ToString <> "" And ds.Tables(0).Rows(0).Item("Cu_LocalityName").ToString <> "[None]" Then
                strStreet = strStreet + ds.Tables(0).Rows(0).Item("Cu_LocalityName").ToString & vbNewLine
            End If
            ' strAddress is still empty at this point, so assigning here is the same as appending.
            If strStreet <> "" Then
                strAddress = strStreet
            End If
        End If

        If ds.Tables(0).Rows(0).Item("Cu_Add1").ToString <> "" Then
            strAddress = strAddress & ds.Tables(0).Rows(0).Item("Cu_Add1").ToString & vbNewLine
        End If
        If ds.Tables(0).Rows(0).Item("Cu_Add2").ToString <> "" Then
            strAddress = strAddress & ds.Tables(0).Rows(0).Item("Cu_Add2").ToString & vbNewLine
        End If
        If ds.Tables(0).Rows(0).Item("Cu_Add3").ToString <> "" Then
            strAddress = strAddress & ds.Tables(0).Rows(0).Item("Cu_Add3").ToString & vbNewLine
        End If

        If ds.Tables(0).Rows(0).Item("Cu_City").ToString <> "" Then
            ' City and pincode share one line, for example "Metro" and "400001" give
            ' "Metro-400001". A pincode without a city is not printed.
            strAddress = strAddress & ds.Tables(0).Rows(0).Item("Cu_City").ToString & IIf(ds.Tables(0).Rows(0).Item("Cu_Pincode").ToString <> "", "-" & ds.Tables(0).Rows(0).Item("Cu_Pincode").ToString, "").ToString & vbNewLine
        End If

        If ds.Tables(0).Rows(0).Item("Cu_State").ToString <> "" Then
            ' State and country share one line joined by a bare comma, as "State,Country". The
            ' state ends the line only when there is no country. The comma is added only when a
            ' state is present.
            strAddress = strAddress & ds.Tables(0).Rows(0).Item("Cu_State").ToString & IIf(ds.Tables(0).Rows(0).Item("Cu_Country").ToString <> "", "", vbNewLine).ToString
        End If
        If ds.Tables(0).Rows(0).Item("Cu_Country").ToString <> "" Then
            strAddress = strAddress & IIf(ds.Tables(0).Rows(0).Item("Cu_State").ToString <> "", ",", "").ToString & ds.Tables(0).Rows(0).Item("Cu_Country").ToString & vbNewLine
        End If

        If bAddPhone Then
            ' Only one contact number is printed. Mobile takes priority and is tagged (M); the
            ' phone is used only when mobile is empty and is tagged (P).
            If CStr(ds.Tables(0).Rows(0).Item("Cu_Mobile")) <> "" Or CStr(ds.Tables(0).Rows(0).Item("Cu_Phone")) <> "" Then
                If CStr(ds.Tables(0).Rows(0).Item("Cu_Mobile")) <> "" Then
                    strAddress = strAddress & "Contact No: " & CStr(ds.Tables(0).Rows(0).Item("Cu_Mobile")) & " (M)" & vbNewLine
                Else
                    If CStr(ds.Tables(0).Rows(0).Item("Cu_Phone")) <> "" Then
                        strAddress = strAddress & "Contact No: " & CStr(ds.Tables(0).Rows(0).Item("Cu_Phone")) & " (P)" & vbNewLine
                    End If
                End If
            End If
        End If
        Return strAddress
    End Function

    ''' <summary>
    ''' strPrefix is put in front of every column name, so the same routine can read differently
    ''' prefixed company columns, and iRow picks the row. The name line opens with the iCommand
    ''' alignment, then double width or bold, and the block is switched back to Normal before the
    ''' address lines.
    ''' </summary>
    Private Function AddCompanyANDAddress(ByVal ds As DataSet, Optional ByVal strCompanyNameVar As String = "CompanyName", Optional ByVal strPrefix As String = "", Optional ByVal bDoubleWidth As Boolean = True, Optional ByVal iCommand As Printing.Command = Printing.Command.Center, Optional ByVal iRow As Integer = 0) As String
        Dim strAddress As String = ""

        ' IIf evaluates both AssignCmd calls whichever way bDoubleWidth goes; only the chosen
        ' result is used.
        strAddress = strAddress & AssignCmd(iCommand, False, False) & IIf(bDoubleWidth, AssignCmd(Printing.Command.DoubleWidth, False, False), AssignCmd(Printing.Command.Bold, False, False)) & ds.Tables(0).Rows(iRow).Item(strPrefix & strCompanyNameVar).ToString & vbNewLine
        strAddress = strAddress & AssignCmd(Printing.Command.Normal, False, False) & AssignCmd(iCommand, True, False)
        If ds.Tables(0).Rows(iRow).Item(strPrefix & "Comp_Add1").ToString <> "" Then
            strAddress = strAddress & CStr(ds.Tables(0).Rows(iRow).Item(strPrefix & "Comp_Add1")) & vbNewLine
        End If
        If ds.Tables(0).Rows(iRow).Item(strPrefix & "Comp_Add2").ToString <> "" Then
            strAddress = strAddress & CStr(ds.Tables(0).Rows(iRow).Item(strPrefix & "Comp_Add2")) & vbNewLine
        End If
        If ds.Tables(0).Rows(iRow).Item(strPrefix & "Comp_Add3").ToString <> "" Then
            strAddress = strAddress & CStr(ds.Tables(0).Rows(iRow).Item(strPrefix & "Comp_Add3")) & vbNewLine
        End If

        Dim strTempAddress As String = ""
        ' A city of "[None]" counts as absent. The pincode is hyphen-joined to the city when one
        ' is present, and otherwise prints alone on the line.
        If ds.Tables(0).Rows(iRow).Item(strPrefix & "Comp_City").ToString <> "" And ds.Tables(0).Rows(iRow).Item(strPrefix & "Comp_City").ToString <> "[None]" Then
            strTempAddress = ds.Tables(0).Rows(iRow).Item(strPrefix & "Comp_City").ToString
        End If
        If ds.Tables(0).Rows(iRow).Item(strPrefix & "Comp_Pincode").ToString <> "" Then
            strTempAddress = strTempAddress & IIf(strTempAddress <> "", "-", "") & ds.Tables(0).Rows(iRow).Item(strPrefix & "Comp_Pincode").ToString
        End If

        If strTempAddress <> "" Then
            strAddress = strAddress & strTempAddress & vbNewLine
        End If
        If ds.Tables(0).Rows(iRow).Item(strPrefix & "Comp_State").ToString <> "" And ds.Tables(0).Rows(iRow).Item(strPrefix & "Comp_State").ToString <> "[None]" Then
            strAddress = strAddress & ds.Tables(0).Rows(iRow).Item(strPrefix & "Comp_State").ToString & vbNewLine
        End If


        ' Phone, CST, VAT and service tax numbers print as raw values with no labels, one per line
        ' in this order, and each is skipped when empty.
        If ds.Tables(0).Rows(iRow).Item(strPrefix & "Comp_Phone").ToString <> "" Then
            strAddress = strAddress & ds.Tables(0).Rows(iRow).Item(strPrefix & "Comp_Phone").ToString & vbNewLine
        End If
        If ds.Tables(0).Rows(iRow).Item(strPrefix & "Comp_CSTNo").ToString <> "" Then
            strAddress = strAddress & ds.Tables(0).Rows(iRow).Item(strPrefix & "Comp_CSTNo").ToString & vbNewLine
        End If
        If ds.Tables(0).Rows(iRow).Item(strPrefix & "Comp_VatNo").ToString <> "" Then
            strAddress = strAddress & ds.Tables(0).Rows(iRow).Item(strPrefix & "Comp_VatNo").ToString & vbNewLine
        End If

        If ds.Tables(0).Rows(iRow).Item(strPrefix & "Comp_ServiceTaxNo").ToString <> "" Then
            strAddress = strAddress & ds.Tables(0).Rows(iRow).Item(strPrefix & "Comp_ServiceTaxNo").ToString & vbNewLine
        End If


        Return strAddress
    End Function
    ''' <summary>
    ''' Returns the station and printer names and the condensed flag through the ByRef arguments;
    ''' every other setting goes into class fields. With bUpdate2ndQueryOnly True the lookup is
    ''' skipped, iBillPrinterID keeps its earlier value, and iStationID stays 0, so the redirect
    ''' match uses StationID 0.
    ''' </summary>
    Private Sub UpdatePrinterVariables(ByRef strStationName As String, ByRef strPrinterName As String, ByRef IsCondensed As Boolean, ByVal StrConString As String, ByVal StationName As String, Optional ByVal bUpdate2ndQueryOnly As Boolean = False)
        Dim iBillPrinter As Integer = 0
        Dim iStationID As Integer = 0
        If bUpdate2ndQueryOnly = False Then
            ' Doubled quotes let the name sit inside both the DataTable.Select filter and the SQL
            ' literal, for example Bar's becomes Bar''s.
            Dim strSafeStationName As String = Replace(StationName, "'", "''")
            Dim dr() As DataRow = rsStation.Tables(0).Select("StationName = '" & strSafeStationName & "'")
            ' The cached rsStation table is tried first. If neither it nor the query finds the
            ' station, both ids stay 0.
            If dr.Length > 0 Then
                iBillPrinter = CInt(dr(0).Item("BillPrinter"))
                iStationID = CInt(dr(0).Item("StationID"))
            Else
                strDevice = "SELECT BillPrinter, StationID FROM StationMaster WHERE StationName=N'" & strSafeStationName & "'"
                ds1 = clsDataAccess.ExecuteDataSet(StrConString, strDevice, 600, False, False)
                If ds1.Tables(0).Rows.Count > 0 Then
                    iBillPrinter = CInt(ds1.Tables(0).Rows(0).Item("BillPrinter"))
                    iStationID = CInt(ds1.Tables(0).Rows(0).Item("StationID"))
                End If
            End If

            ' A cache hit is copied into a fresh one-table DataSet, so the With block below reads
            ' the same shape as the fallback query result. The fallback selects the printer
            ' through the station name rather than iBillPrinter.
            Dim drPrinter() As DataRow = rsOPOS.Tables(0).Select("OPOSID = " & iBillPrinter)
            If drPrinter.Length > 0 Then
                ds1 = New DataSet
                ds1.Tables.Add(drPrinter.CopyToDataTable)
            Else
                strDevice = "SELECT * FROM OPOSMaster WHERE OPOSID IN (SELECT BillPrinter FROM StationMaster WHERE StationName=N'" & strSafeStationName & "')"
                ds1 = clsDataAccess.ExecuteDataSet(StrConString, strDevice, 600, False, False)
            End If


            ' Only row 0 is read; if neither source returned a row, this access throws.
            With ds1.Tables(0).Rows(0)
                iBillPrinterID = .Item("OPOSID")
                ' The name waits in strTempPrinterName and reaches strPrinterName only when no
                ' redirect is applied.
                strTempPrinterName = .Item("OPOSName")
                bCutPaper = .Item("PCutPaperAfterPrint")
                iCol = .Item("PNoOfCols")
                iCondensedCol = .Item("NoOfColsCondense")
                iNoOfCopies = .Item("NumberOfCopy")
                iDeviceType = .Item("DriverType")
                strHTMLCSSStyle = .Item("HTMLCSSStyle")
                iDevicePort = .Item("DevicePort")
                iNoOfLinesAfterPrint = .Item("PNoOfLinesAfterPrint")
                iNoOfLinesBeforePrint = .Item("PNoOfLinesBeforePrint")
                CutPaper_Cmd = .Item("CutCommand")
                Buzzer_Cmd = .Item("BuzzerCommand")
                CenterAllign_Cmd = .Item("CenterAlign")
                LeftAllignNormal_Cmd = .Item("LeftAlign")
                Normal_Cmd = .Item("StandardNormal")
                Bold_Cmd = .Item("StandardBold")
                ' The condensed commands load only when a condensed column count is set; otherwise
                ' they keep their earlier values.
                If iCondensedCol <> 0 Then
                    Condensed_Cmd = .Item("CondenseNormal")
                    Condensed_Bold = .Item("CondenseBold")
                End If
            End With
        End If
        ' A redirect applies only when rsRedirect has a row for this printer and station, and the
        ' target station and target printer both exist in the caches. Any miss falls back to the
        ' original station and printer names.
        Dim dr1() As DataRow = rsRedirect.Tables(0).Select("OPOSID = " & iBillPrinterID & " AND STationID = " & iStationID)
        If dr1.Length > 0 Then
            Dim dr11() As DataRow = rsStation.Tables(0).Select("StationID = " & dr1(0).Item("RedirectStationID"))
            If dr11.Length > 0 Then
                Dim drPrinter() As DataRow = rsOPOS.Tables(0).Select("OPOSID = " & dr1(0).Item("RedirectOPOSID"))
                If drPrinter.Length > 0 Then
                    ' The redirect path also loads BigFont_Cmd, iOpenDrawer and OpenDrawer_Cmd,
                    ' which the direct path above does not set.
                    strStationName = dr11(0).Item("StationName")
                    iBillPrinterID = drPrinter(0).Item("OPOSID")
                    strPrinterName = drPrinter(0).Item("OPOSName")
                    bCutPaper = drPrinter(0).Item("PCutPaperAfterPrint")
                    iCol = drPrinter(0).Item("PNoOfCols")
                    iCondensedCol = drPrinter(0).Item("NoOfColsCondense")
                    iNoOfCopies = drPrinter(0).Item("NumberOfCopy")
                    iDeviceType = drPrinter(0).Item("DriverType")
                    strHTMLCSSStyle = drPrinter(0).Item("HTMLCSSStyle")
                    iDevicePort = drPrinter(0).Item("DevicePort")
                    iNoOfLinesAfterPrint = drPrinter(0).Item("PNoOfLinesAfterPrint")
                    iNoOfLinesBeforePrint = drPrinter(0).Item("PNoOfLinesBeforePrint")
                    CutPaper_Cmd = drPrinter(0).Item("CutCommand")
                    Buzzer_Cmd = drPrinter(0).Item("BuzzerCommand")
                    CenterAllign_Cmd = drPrinter(0).Item("CenterAlign")
                    LeftAllignNormal_Cmd = drPrinter(0).Item("LeftAlign")
                    Normal_Cmd = drPrinter(0).Item("StandardNormal")
                    Bold_Cmd = drPrinter(0).Item("StandardBold")
                    If iCondensedCol <> 0 Then
                        Condensed_Cmd = drPrinter(0).Item("CondenseNormal")
                        Condensed_Bold = drPrinter(0).Item("CondenseBold")
                    End If
                    BigFont_Cmd = drPrinter(0).Item("DblWidthBold")
                    iOpenDrawer = drPrinter(0).Item("OpenDrawer")
                    OpenDrawer_Cmd = drPrinter(0).Item("CashDrawerCommand")
                Else
                    strStationName = StationName
                    strPrinterName = strTempPrinterName
                End If
            Else
                strStationName = StationName
                strPrinterName = strTempPrinterName
            End If
        Else
            strStationName = StationName
            strPrinterName = strTempPrinterName
        End If
        ' A nonzero condensed count replaces the line width. For example, PNoOfCols 48 with
        ' NoOfColsCondense 64 gives iCol 64 and IsCondensed True. With 0, iCol stays 48,
        ' Condensed_Bold is cleared, and IsCondensed keeps the caller's value.
        If iCondensedCol > 0 Then
            IsCondensed = True
            iCol = iCondensedCol
        Else
            Condensed_Bold = ""
        End If
    End Sub
End Class
