' Prints point-of-sale vouchers for three job-work movements: goods issued to a jobber, goods
' received back from a jobber, and goods issued to a customer. Each public routine follows the
' same path. It refreshes the printer settings through UpdateHashTable and UpdatePrinterVariables,
' stops if the resolved printer is "[none]", and builds one SQL query that joins the voucher
' header and detail lines with location, party, voucher, user, product and job data. It then hands
' the resulting dataset to AddCustomerServiceDetail. The class fields strQuery and strDevice are
' shared by all three routines, so each one overwrites them before use.
Imports System.Drawing.Printing
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.XtraReports.Parameters
Imports System.ServiceModel
Imports log4net
Imports System.Drawing.Printing.PrintDocument
Imports System.Data.SqlClient

Partial Public Class Printing

#Region "Jobber POS Print"

	''' <summary>
	''' Prints an issue-to-jobber voucher identified by dblSerial, using the printer configured for
	''' stationname. Any exception raised inside the Try block is shown to the user through
	''' DisplayMessage and is not rethrown. Failures in the printer-setup calls before the Try reach
	''' the caller instead.
	''' </summary>
	Public Sub IssueToJobberPOSPrint(ByVal dblSerial As Double, ByVal strConString As String, ByVal stationname As String)
		Dim ds As Data.DataSet = Nothing
		Dim intNoofCopies As Integer = 0
		Dim isPrinterOutputProcess As Boolean
		Dim strJobberPrinterName As String
		Dim strJobberWidePrinter As String = ""
		strJobberPrinterName = ""

		' These locals start empty or False. They hold the printer state for this one call, so
		' nothing carries over from an earlier print.
		isPrinterOutputProcess = False

		'Update Printer Variables
		UpdateHashTable()
		' The printer names and the output-process flag are read only after this call. Unless it
		' sets strJobberPrinterName, the name stays empty, the "[none]" test below never matches,
		' and the routine goes on to query and print.
		UpdatePrinterVariables(strJobberWidePrinter, strJobberPrinterName, isPrinterOutputProcess, strConString, stationname, False)


		' The test is case-insensitive because of ToLower, so "[NONE]" and "[None]" also skip the
		' print entirely. In that case no query runs and no message is shown.
		If strJobberPrinterName.ToLower = "[none]" Then
			Return
		End If

		' strDevice is a class field shared with the other print routines, so it is cleared here
		' before this voucher's output is prepared.
		strDevice = ""
		Try
			' Returns one row per detail line, with the header, location and account columns
			' repeated on every row. '[NONE]' placeholders become empty strings, and account
			' '00001' gets a blank customer name. CardID and Cu_Mobile are fixed as '' so the
			' column set lines up with the customer voucher. VchNumber joins prefix, date part and
			' number with '/' only where a part is non-empty. For example, prefix 'IJ', an empty
			' date part and number 45 give 'IJ/45'. The LEFT JOIN keeps lines with no product
			' child, and ISNULL turns their child fields into ''. The inner join on RecdCustDetail
			' drops detail lines that have no received-customer record with the same TrackNumber.
			strQuery = "SELECT " & _
							"L.CompanyName, " & _
							"L.Address1 AS Comp_Add1, " & _
							"L.Address2 AS Comp_Add2, " & _
							"L.Address3 AS Comp_Add3, " & _
							"(CASE WHEN L.CityName<>'[NONE]' THEN L.CityName ELSE '' END) AS Comp_City, " & _
							"(CASE WHEN L.StateName<>'[NONE]' THEN L.StateName ELSE '' END) AS Comp_State, " & _
							"L.Phone AS Comp_Phone, " & _
							"(CASE WHEN L.CountryName<>'[NONE]' THEN L.CountryName ELSE '' END) AS Comp_Country, " & _
							"L.Region, " & _
							"L.Pincode AS Comp_Pincode, " & _
							"L.Email AS Comp_Email, " & _
							"L.Website AS Comp_Sebsite, " & _
							"L.PanNo AS Comp_PanNo, " & _
							"L.CSTNo AS Comp_CSTNo, " & _
							"L.VATNo AS Comp_VatNo, " & _
							"L.ServiceTaxNo AS Comp_ServiceTaxNo, " & _
							"(CASE WHEN AM.AccountID<>'00001' THEN AM.AccountName ELSE '' END) AS Cu_CustomerName, " & _
							"'' AS CardID, " & _
							"'' AS Cu_Mobile, " & _
							"AM.Address1 AS Cu_Add1, " & _
							"AM.Address2 AS Cu_Add2, " & _
							"AM.Address3 AS Cu_Add3, " & _
							"(CASE WHEN AM.CityName<>'[NONE]' THEN AM.CityName ELSE '' END) AS Cu_CityName, " & _
							"(CASE WHEN AM.StateName<>'[NONE]' THEN AM.StateName ELSE '' END) AS Cu_StateName, " & _
							"(CASE WHEN AM.CountryName<>'[NONE]' THEN AM.CountryName ELSE '' END) AS Cu_CountryName, " & _
							"AM.Pincode AS Cu_Pincode, " & _
							"AM.Phone AS Cu_Phone, " & _
							"AM.Email AS Cu_Email, " & _
							"AM.WebSite AS Cu_Website, " & _
							"H.VoucherDate, " & _
							"H.VchIDPrefix + (CASE WHEN H.VchIDPrefix<>'' THEN '/' ELSE '' END) + H.VchIDYMD + (CASE WHEN H.VchIDYMD <>'' THEN '/' ELSE '' END) + CONVERT(NVARCHAR,H.VchNumber) AS VchNumber, " & _
							"H.QtyTotal, " & _
							"VM.VoucherName, " & _
							"VM.VoucherTypeID, " & _
							"U.UserName, " & _
							"D.Quantity, " & _
							"D.Remarks, " & _
							"D.TrackNumber, " & _
							"RCD.DeliveryDate, " & _
							"D.ProductChildID, " & _
							"PD.PrintName AS ProductName, " & _
							"PD.UnitName, " & _
							"(CASE WHEN JM.JobName<>'[NONE]' THEN JM.JobName ELSE '' END) AS JobName, " & _
							"ISNULL(PCD.Field1,'') AS Field1, ISNULL(PCD.Field2,'') AS Field2, ISNULL(PCD.Field3,'') AS Field3, " & _
							"ISNULL(PCD.MfgDate, '') AS MfgDate, ISNULL(PCD.ExpDate, '') AS ExpDate, " & _
							"(CASE WHEN ISNULL(PCD.List1, '') <> 'None' THEN ISNULL(PCD.List1, '') ELSE '' END) AS List1, (CASE WHEN ISNULL(PCD.List2, '') <> 'None' THEN ISNULL(PCD.List2, '') ELSE '' END) AS List2, (CASE WHEN ISNULL(PCD.List3, '') <> 'None' THEN ISNULL(PCD.List3, '') ELSE '' END) AS List3, " & _
							"ISNULL(PCD.Field1Name,'') AS Field1Name, " & _
							"ISNULL(PCD.Field2Name,'') AS Field2Name, " & _
							"ISNULL(PCD.Field3Name,'') AS Field3Name, " & _
							"ISNULL(PCD.Field4Name,'') AS Field4Name, " & _
							"ISNULL(PCD.Field5Name,'') AS Field5Name, " & _
							"ISNULL(PCD.Field6Name,'') AS Field6Name " & _
							"FROM (((((IssueJobberHeader AS H INNER JOIN LocationDetail AS L ON H.LocationID=L.LocationID) " & _
							"INNER JOIN AccountWithAdd AS AM ON H.AccountID=AM.AccountID) " & _
							"INNER JOIN VoucherMaster AS VM ON H.VoucherID=VM.VoucherID) " & _
							"INNER JOIN UserMaster AS U ON H.UserID=U.UserID) " & _
							"INNER JOIN (((IssueJobberDetail AS D INNER JOIN ProductDetail AS PD ON D.ProductID=PD.ProductID) " & _
							"INNER JOIN JobMaster AS JM ON D.JobID=JM.JobID) LEFT JOIN ProductChildDetail AS PCD ON D.ProductChildID=PCD.ProductChildID) " & _
							"ON H.SerialNumber=D.SerialNumber) INNER JOIN RecdCustDetail AS RCD ON RCD.TrackNumber = D.TrackNumber " & _
							"Where H.SerialNumber=" & dblSerial

			' The query text is built from dblSerial by concatenation. A serial of 1520 ends the
			' statement with "Where H.SerialNumber=1520".
			ds = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)

			' A serial with no matching rows, for example one whose lines all fail an inner join,
			' returns silently without printing anything.
			If ds.Tables(0).Rows.Count < 1 Then Return

			' Only this routine passes True as the sixth argument; the other two pass False. The
			' serial number, the printer names and the output flag are passed exactly as they were
			' resolved above.
			AddCustomerServiceDetail(ds, strJobberWidePrinter, strJobberPrinterName, isPrinterOutputProcess, dblSerial, True, 0, "")

		Catch ex As Exception
			' Errors are reported in a dialog with only an OK button, showing the exception text.
			' Execution then simply ends, so the caller cannot tell whether the print succeeded.
			DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", ex.Message, mdlStandard.MessageBoxType.fusOKOnly, "", True, 0, mdlStandard.MessageFocusButton.fus1stButton)
		End Try
	End Sub

	''' <summary>
	''' Prints a received-from-jobber voucher. The setup steps, the "[none]" early exit and the
	''' error handling are the same as for the issue voucher. The query differs in its tables and in
	''' the memo columns it returns.
	''' </summary>
	Public Sub RecdFromJobberPOSPrint(ByVal dblSerial As Double, ByVal strConString As String, ByVal stationname As String)
		Dim ds As Data.DataSet = Nothing
		Dim intNoofCopies As Integer = 0
		Dim isPrinterOutputProcess As Boolean
		Dim strJobberPrinterName As String
		Dim strJobberWidePrinter As String = ""
		strJobberPrinterName = ""

		isPrinterOutputProcess = False

		'Update Printer Variables
		UpdateHashTable()
		' As in the issue routine, the printer variables are only meaningful after this call, and
		' they are checked right after it.
		UpdatePrinterVariables(strJobberWidePrinter, strJobberPrinterName, isPrinterOutputProcess, strConString, stationname, False)

		If strJobberPrinterName.ToLower = "[none]" Then
			Return
		End If

		' The voucher is printed through the same shared class fields, so strDevice is reset here
		' too.
		strDevice = ""
		Try
			' Unlike the issue query, this one returns no DeliveryDate. Instead it adds
			' AgainstMemo and AgainstMemoDate, taken from the issue-to-jobber header that each
			' received line points to through IssJobSerialNumber. AgainstMemo uses the same
			' slash-joined format as VchNumber. Because that join is INNER, a received line whose
			' issue header is missing is left out of the print.
			strQuery = "SELECT " & _
							"L.CompanyName, " & _
							"L.Address1 AS Comp_Add1, " & _
							"L.Address2 AS Comp_Add2, " & _
							"L.Address3 AS Comp_Add3, " & _
							"(CASE WHEN L.CityName<>'[NONE]' THEN L.CityName ELSE '' END) AS Comp_City, " & _
							"(CASE WHEN L.StateName<>'[NONE]' THEN L.StateName ELSE '' END) AS Comp_State, " & _
							"L.Phone AS Comp_Phone, " & _
							"(CASE WHEN L.CountryName<>'[NONE]' THEN L.CountryName ELSE '' END) AS Comp_Country, " & _
							"L.Region, " & _
							"L.Pincode AS Comp_Pincode, " & _
							"L.Email AS Comp_Email, " & _
							"L.Website AS Comp_Sebsite, " & _
							"L.PanNo AS Comp_PanNo, " & _
							"L.CSTNo AS Comp_CSTNo, " & _
							"L.VATNo AS Comp_VatNo, " & _
							"L.ServiceTaxNo AS Comp_ServiceTaxNo, " & _
							"(CASE WHEN AM.AccountID<>'00001' THEN AM.AccountName ELSE '' END) AS Cu_CustomerName, " & _
							"'' AS CardID, " & _
							"'' AS Cu_Mobile, " & _
							"AM.Address1 AS Cu_Add1, " & _
							"AM.Address2 AS Cu_Add2, " & _
							"AM.Address3 AS Cu_Add3, " & _
							"(CASE WHEN AM.CityName<>'[NONE]' THEN AM.CityName ELSE '' END) AS Cu_CityName, " & _
							"(CASE WHEN AM.StateName<>'[NONE]' THEN AM.StateName ELSE '' END) AS Cu_StateName, " & _
							"(CASE WHEN AM.CountryName<>'[NONE]' THEN AM.CountryName ELSE '' END) AS Cu_CountryName, " & _
							"AM.Pincode AS Cu_Pincode, " & _
							"AM.Phone AS Cu_Phone, " & _
							"AM.Email AS Cu_Email, " & _
							"AM.WebSite AS Cu_Website, " & _
							"H.VoucherDate, " & _
							"H.VchIDPrefix + (CASE WHEN H.VchIDPrefix<>'' THEN '/' ELSE '' END) + H.VchIDYMD + (CASE WHEN H.VchIDYMD <>'' THEN '/' ELSE '' END) + CONVERT(NVARCHAR, H.VchNumber) AS VchNumber, " & _
							"H.QtyTotal, " & _
							"VM.VoucherName, " & _
							"VM.VoucherTypeID, " & _
							"U.UserName, " & _
							"D.Quantity, " & _
							"D.Remarks, " & _
							"D.TrackNumber, " & _
							"D.ProductChildID, " & _
							"PD.PrintName AS ProductName, " & _
							"PD.UnitName, " & _
							"(CASE WHEN JM.JobName<>'[NONE]' THEN JM.JobName ELSE '' END) AS JobName, " & _
							"ISNULL(PCD.Field1,'') AS Field1, " & _
							"ISNULL(PCD.Field2,'') AS Field2, " & _
							"ISNULL(PCD.Field3,'') AS Field3, " & _
							"ISNULL(PCD.MfgDate, '') AS MfgDate, ISNULL(PCD.ExpDate, '') AS ExpDate, " & _
							"(CASE WHEN ISNULL(PCD.List1, '') <> 'None' THEN ISNULL(PCD.List1, '') ELSE '' END) AS List1, (CASE WHEN ISNULL(PCD.List2, '') <> 'None' THEN ISNULL(PCD.List2, '') ELSE '' END) AS List2, (CASE WHEN ISNULL(PCD.List3, '') <> 'None' THEN ISNULL(PCD.List3, '') ELSE '' END) AS List3, " & _
							"ISNULL(PCD.Field1Name,'') AS Field1Name, " & _
							"ISNULL(PCD.Field2Name,'') AS Field2Name, " & _
							"ISNULL(PCD.Field3Name,'') AS Field3Name, " & _
							"ISNULL(PCD.Field4Name,'') AS Field4Name, " & _
							"ISNULL(PCD.Field5Name,'') AS Field5Name, " & _
							"ISNULL(PCD.Field6Name,'') AS Field6Name, " & _
							"IJH.VchIDPrefix + (CASE WHEN IJH.VchIDPrefix<>'' THEN '/' ELSE '' END) + IJH.VchIDYMD + (CASE WHEN IJH.VchIDYMD <>'' THEN '/' ELSE '' END) + CONVERT(NVARCHAR, IJH.VchNumber) AS AgainstMemo, " & _
							"IJH.VoucherDate AS AgainstMemoDate " & _
							"FROM (((RecdJobberHeader AS H INNER JOIN LocationDetail AS L ON H.LocationID=L.LocationID " & _
							"INNER JOIN AccountWithAdd AS AM ON H.AccountID=AM.AccountID) INNER JOIN VoucherMaster AS VM ON H.VoucherID = VM.VoucherID) " & _
							"INNER JOIN UserMaster AS U ON H.UserID=U.UserID) " & _
							"INNER JOIN (((RecdJobberDetail AS D " & _
							"INNER JOIN ProductDetail AS PD ON D.ProductID=PD.ProductID) INNER JOIN JobMaster AS JM ON D.JobID=JM.JobID) " & _
							"LEFT JOIN ProductChildDetail AS PCD ON D.ProductChildID = PCD.ProductChildID) " & _
							"ON H.SerialNumber = D.SerialNumber " & _
							"INNER JOIN IssueJobberHeader AS IJH ON D.IssJobSerialNumber=IJH.SerialNumber " & _
							"WHERE H.SerialNumber=" & dblSerial

			' This uses the same data-access call and arguments as the other two routines; only
			' the query text differs.
			ds = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)

			' The check relies on the first table of the dataset holding the joined rows. An empty
			' result ends the routine without a message.
			If ds.Tables(0).Rows.Count < 1 Then Return

			' False marks this as a non-issue-to-jobber layout for AddCustomerServiceDetail. The
			' last two arguments, 0 and "", are the same in all three routines.
			AddCustomerServiceDetail(ds, strJobberWidePrinter, strJobberPrinterName, isPrinterOutputProcess, dblSerial, False, 0, "")

		Catch ex As Exception
			' Any failure while querying or printing the received voucher is shown in the same
			' dialog as for the issue voucher.
			DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", ex.Message, mdlStandard.MessageBoxType.fusOKOnly, "", True, 0, mdlStandard.MessageFocusButton.fus1stButton)
		End Try
	End Sub

	''' <summary>
	''' Prints an issue-to-customer voucher. The customer columns here come from CustomerDetail
	''' rather than AccountWithAdd, so the real CardID, mobile number and balance points are
	''' available to the printout.
	''' </summary>
	Public Sub IssueToCustomerPOSPrint(ByVal dblSerial As Double, ByVal strConString As String, ByVal stationname As String)
		Dim ds As Data.DataSet = Nothing
		Dim intNoofCopies As Integer = 0
		Dim isPrinterOutputProcess As Boolean
		Dim strJobberPrinterName As String
		Dim strJobberWidePrinter As String = ""
		strJobberPrinterName = ""

		isPrinterOutputProcess = False

		'Update Printer Variables
		UpdateHashTable()
		' This is the same printer-resolution call as in the jobber routines. The customer voucher
		' goes to whichever printer it resolves to for stationname.
		UpdatePrinterVariables(strJobberWidePrinter, strJobberPrinterName, isPrinterOutputProcess, strConString, stationname, False)


		' Returning here leaves strQuery and strDevice unchanged from whatever the previous print
		' set.
		If strJobberPrinterName.ToLower = "[none]" Then
			Return
		End If

		strDevice = ""

		Try
			' Customer '00001' gets a blank name. Any other customer gets Salutation, a space,
			' then CustomerName, for example 'Mr' and 'Rao' give 'Mr Rao'. AgainstMemo here is the
			' received-from-customer voucher linked through D.RecdSerialNumber. DeliveryDate still
			' comes from RecdCustDetail matched on TrackNumber. Detail lines lacking either match
			' are excluded by the inner joins.
			strQuery = "SELECT " & _
							"L.CompanyName, " & _
							"L.Address1 AS Comp_Add1, " & _
							"L.Address2 AS Comp_Add2, " & _
							"L.Address3 AS Comp_Add3, " & _
							"(CASE WHEN L.CityName<>'[NONE]' THEN L.CityName ELSE '' END) AS Comp_City, " & _
							"(CASE WHEN L.StateName<>'[NONE]' THEN L.StateName ELSE '' END) AS Comp_State, " & _
							"L.Phone AS Comp_Phone, " & _
							"(CASE WHEN L.CountryName<>'[NONE]' THEN L.CountryName ELSE '' END) AS Comp_Country, " & _
							"L.Region, " & _
							"L.Pincode AS Comp_Pincode, " & _
							"L.Email AS Comp_Email, " & _
							"L.Website AS Comp_Sebsite, " & _
							"L.PanNo AS Comp_PanNo, " & _
							"L.CSTNo AS Comp_CSTNo, " & _
							"L.VATNo AS Comp_VatNo, " & _
							"L.ServiceTaxNo AS Comp_ServiceTaxNo, " & _
							"Cu.CardID, " & _
							"(CASE WHEN Cu.CustomerID<>'00001' THEN Cu.Salutation + ' ' + Cu.CustomerName ELSE '' END) AS Cu_CustomerName, " & _
							"Cu.Address1 AS Cu_Add1, " & _
							"Cu.Address2 AS Cu_Add2, " & _
							"Cu.Address3 AS Cu_Add3, " & _
							"(CASE WHEN Cu.CityName<>'[NONE]' THEN Cu.CityName ELSE '' END) AS Cu_CityName, " & _
							"(CASE WHEN Cu.StateName<>'[NONE]' THEN Cu.StateName ELSE '' END) AS Cu_StateName, " & _
							"(CASE WHEN Cu.CountryName <>'[NONE]' THEN Cu.CountryName ELSE '' END) AS Cu_CountryName, " & _
							"Cu.Pincode AS Cu_Pincode, " & _
							"Cu.Phone AS Cu_Phone, " & _
							"Cu.Mobile AS Cu_Mobile, " & _
							"Cu.Email AS Cu_Email, " & _
							"Cu.WebSite AS Cu_Website, " & _
							"Cu.BalancePoint AS Cu_BalancePoint, " & _
							"H.VoucherDate, " & _
							"H.VchIDPrefix + (CASE WHEN H.VchIDPrefix<>'' THEN '/' ELSE '' END) + H.VchIDYMD + (CASE WHEN H.VchIDYMD <>'' THEN '/' ELSE '' END) + CONVERT(NVARCHAR, H.VchNumber) AS VchNumber, " & _
							"H.QtyTotal, " & _
							"VM.VoucherName, " & _
							"VM.VoucherTypeID, " & _
							"U.UserName, " & _
							"D.Quantity, " & _
							"D.Remarks, " & _
							"D.TrackNumber, " & _
							"RCD.DeliveryDate, " & _
							"D.ProductChildID, " & _
							"PD.PrintName AS ProductName, " & _
							"PD.UnitName, (CASE WHEN JM.JobName<>'[NONE]' THEN JM.JobName ELSE '' END) AS JobName, " & _
							"ISNULL(PCD.Field1,'') AS Field1, " & _
							"ISNULL(PCD.Field2,'') AS Field2, " & _
							"ISNULL(PCD.Field3,'') AS Field3, " & _
							"ISNULL(PCD.MfgDate, '') AS MfgDate, ISNULL(PCD.ExpDate, '') AS ExpDate, " & _
							"(CASE WHEN ISNULL(PCD.List1, '') <> 'None' THEN ISNULL(PCD.List1, '') ELSE '' END) AS List1, (CASE WHEN ISNULL(PCD.List2, '') <> 'None' THEN ISNULL(PCD.List2, '') ELSE '' END) AS List2, (CASE WHEN ISNULL(PCD.List3, '') <> 'None' THEN ISNULL(PCD.List3, '') ELSE '' END) AS List3, " & _
							"ISNULL(PCD.Field1Name,'') AS Field1Name, " & _
							"ISNULL(PCD.Field2Name,'') AS Field2Name, " & _
							"ISNULL(PCD.Field3Name,'') AS Field3Name, " & _
							"ISNULL(PCD.Field4Name,'') AS Field4Name, " & _
							"ISNULL(PCD.Field5Name,'') AS Field5Name, " & _
							"ISNULL(PCD.Field6Name,'') AS Field6Name, " & _
							"RCH.VchIDPrefix + (CASE WHEN RCH.VchIDPrefix<>'' THEN '/' ELSE '' END) + RCH.VchIDYMD + (CASE WHEN RCH.VchIDYMD <>'' THEN '/' ELSE '' END) + CONVERT(NVARCHAR, RCH.VchNumber) AS AgainstMemo, " & _
							"RCH.VoucherDate AS AgainstMemoDate " & _
							"FROM (((((IssueCustHeader AS H INNER JOIN LocationDetail AS L ON H.LocationID=L.LocationID) " & _
							"INNER JOIN CustomerDetail AS Cu ON H.CustomerID=Cu.CustomerID) INNER JOIN VoucherMaster AS VM ON H.VoucherID=VM.VoucherID) " & _
							"INNER JOIN UserMaster AS U ON H.UserID=U.UserID) " & _
							"INNER JOIN (((IssueCustDetail AS D INNER JOIN ProductDetail AS PD ON D.ProductID = PD.ProductID) " & _
							"INNER JOIN JobMaster AS JM ON D.JobID = JM.JobID) " & _
							"LEFT JOIN ProductChildDetail AS PCD ON D.ProductChildID=PCD.ProductChildID) " & _
							"ON H.SerialNumber=D.SerialNumber) " & _
							"INNER JOIN RecdCustDetail AS RCD ON RCD.TrackNumber = D.TrackNumber " & _
							"INNER JOIN RecdCustHeader AS RCH ON D.RecdSerialNumber=RCH.SerialNumber " & _
							"WHERE H.SerialNumber=" & dblSerial

			' strQuery is a class field, so the text executed here is the one just assigned above.
			ds = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)

			' If nothing matches, no dialog is raised and nothing is sent to the printer.
			If ds.Tables(0).Rows.Count < 1 Then Return

			' The dataset columns prefixed Comp_ and Cu_ have the same names in all three queries,
			' so one routine can lay out every voucher type.
			AddCustomerServiceDetail(ds, strJobberWidePrinter, strJobberPrinterName, isPrinterOutputProcess, dblSerial, False, 0, "")

		Catch ex As Exception
			' The exception message is displayed and swallowed, just as in the two jobber
			' routines.
			DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", ex.Message, mdlStandard.MessageBoxType.fusOKOnly, "", True, 0, mdlStandard.MessageFocusButton.fus1stButton)
		End Try
	End Sub

#End Region

End Class
