' Prints a customer statement for one card by assembling a text job and handing it to the
' print-file step. The company header is read from LocationDetail for the given location, the
' statement body is appended, and a cut command may be added. Class-level state such as strQuery,
' ds, iCol, iDeviceType and bCutPaper is shared across these steps.
Imports System.Drawing.Printing
Imports System.Drawing
Imports DevExpress.Data.Filtering
Imports DevExpress.Utils
Imports DevExpress.XtraPrinting
Imports System.Resources
Imports System.Security.Cryptography
Imports DevExpress.Export.Xl
Imports DevExpress.Office.Utils
Imports System.Globalization

Partial Public Class Printing
#Region "Prepare Print"

#End Region

#Region "Create XML"
    Public Sub PrintCustStatement(strCardID As String, iCardSerial As Integer, strConString As String, StationName As String, MLCurrentLocation As String,
                                  Optional IsDetail As Boolean = False, Optional strFromDate As String = "01/01/1900", Optional strToDate As String = "12/31/2070",
                                  Optional iReturnType As Integer = 0, Optional ByRef strReturnString As String = "")
        Dim strOutput As String = "", strLine As String = "", strPrinterDetails As String = ""
        Dim bProfileFound As Boolean = False

        Dim lLocationID As Long
        ' Parsing with the invariant culture means only a whole number reaches the SQL text. For
        ' example, "12" becomes 12, while "12a" throws before any database work is done.
        If Not Long.TryParse(MLCurrentLocation, NumberStyles.Integer, CultureInfo.InvariantCulture, lLocationID) Then
            Throw New ArgumentException("Location ID must be a whole number.", "MLCurrentLocation")
        End If

        Call UpdateHashTable()
        ' This runs before any output is built, and strPrinterDetails and bProfileFound are passed
        ' on to the steps below.
        Call UpdatePrinterVariables(strLine, strPrinterDetails, bProfileFound, strConString, StationName, False)
        strQuery = "SELECT CompanyName, Address1 AS Comp_Add1, Address2 AS Comp_Add2, Address3 AS Comp_Add3, " &
            "CityName AS Comp_City, StateName AS Comp_State, " &
            "CountryName AS Comp_Country, Pincode AS Comp_Pincode, " &
            "Phone AS Comp_Phone, Email AS Comp_Email, Website AS Comp_Website, " &
            "PanNo AS Comp_PanNo, CSTNo AS Comp_CSTNo, " &
            "VATNo AS Comp_VatNo, ServiceTaxNo AS Comp_ServiceTaxNo " &
            "FROM LocationDetail WHERE LocationID=" & lLocationID.ToString(CultureInfo.InvariantCulture)
        ds = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)

        ' If no location row is found, the header is skipped but the statement is still printed.
        If ds.Tables(0).Rows.Count > 0 Then
            strOutput &= AddCompanyANDAddress(ds, "CompanyName", "", True, Command.Center, 0)
        End If

        strOutput &= vbNewLine &
           CreateCustStatement(strConString, strCardID, bProfileFound, False, False, IIf(IsDetail = True, True, False), iCol, iDeviceType, iCardSerial, strFromDate, strToDate) & vbNewLine

        ' The cut command is added only when paper cutting is on and the device type is 212.
        If bCutPaper = True AndAlso iDeviceType = 212 Then strOutput &= AssignCmd(Command.Cut, False, False)

        MakePrintingFile(StationName, strOutput, strPrinterDetails, iCardSerial, "Customer", 0, "", "", Nothing, iReturnType, strReturnString)
    End Sub

#End Region
End Class
