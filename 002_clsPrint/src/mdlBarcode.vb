#Region "Imports"

Imports clsPrint.mdlStandard
Imports DevExpress.XtraEditors.Controls

#End Region

''' <summary>
''' Builds label-printer job text from a barcode format file. A section of that file supplies
''' printer, label and closing commands, plus one label template per column. Placeholders such as
''' &lt;PRODUCT_NAME&gt; in each template are replaced with product, customer, purchase or food-tag
''' values, which come from the database or from a DataTable. The finished text in strOutFile is
''' then handed to Printing.MakePrintingFile. State lives in module-level fields, so each public
''' print routine follows the same order: look up the station's printer, read the format section,
''' fill templates row by row, append the closing commands, hand off the job, then call
''' ClearAllVariables.
''' </summary>
Public Module mdlBarcode
#Region "Declarations"

    ''' <summary>
    ''' Printer kinds accepted by InitFusionPrinterVariables. Only FusionBarcode has a branch there,
    ''' so any other value leaves the printer fields as they were.
    ''' </summary>
    Public Enum FusionPrinterType
        FusionBarcode = 1
        FusionSaleReceipt = 2
        FusionSaleReturnReceipt = 3
        FusionKOT = 4
        FusionTextReport = 5
        FusionCustomerDisplay = 6
    End Enum

    ''' <summary>
    ''' Chooses which start and end markers InitiaLizeBarcodeCommands looks for, so one format file
    ''' can hold separate product, purchase-ticket, customer and food-tag sections. Barcode_Product
    ''' is the default when a caller passes only the matrix number.
    ''' </summary>
    Private Enum Barcode_Format
        Barcode_Product = 1
        Barcode_Purchase = 2
        Barcode_CRM = 3
        Barcode_FoodTag = 4
    End Enum

    ''' <summary>
    ''' Every member has an explicit number from 1 to 31, so inserting or reordering members does
    ''' not shift the others; keep the numbers unique.
    ''' </summary>
    Public Enum MatrixProperties
        Properties_NA = 1
        Properties_MfgDate = 2
        Properties_ExpDate = 3
        Properties_SrlNumber = 4
        Properties_Warranty = 5
        Properties_BatchNoNumeric = 6
        Properties_BatchNoAlphaNumeric = 7
        Properties_Size = 8
        Properties_Color = 9
        Properties_Design = 10
        Properties_QuantityInteger = 11
        Properties_PType = 12
        Properties_PCost = 13
        Properties_Amount = 14
        Properties_MRP = 15
        Properties_MarkUp = 16
        Properties_Margin = 17
        Properties_Discount = 18
        Properties_SellingRate = 19
        Properties_Height = 20
        Properties_Length = 21
        Properties_Width = 22
        Properties_Weight = 23
        Properties_Perfume = 24
        Properties_Capacity = 25
        Properties_Warehouse = 26
        Properties_TraceBill = 27
        Properties_PRate = 28
        Properties_MPercent = 29
        Properties_PPercent = 30
        Properties_SRateWithTax = 31 'Tax included rate
    End Enum

    ''' <summary>
    ''' Section markers in the format file. FindStartingInBarcodeFile and ReadBarocodeFormatFile
    ''' compare whole lines against these strings exactly, so a marker with leading spaces or
    ''' different letter case is not found.
    ''' </summary>
    Private Const Const_StartProductBarcodeIni As String = "<START_PRODUCTBARCODE>"
    Private Const Const_EndProductBarcodeIni As String = "<END_PRODUCTBARCODE>"
    Private Const Const_StartPurchaseBarcodeIni As String = "<START_PURCHASEBARCODE>"
    Private Const Const_EndPurchaseBarcodeIni As String = "<END_PURCHASEBARCODE>"
    Private Const Const_StartCRMBarcodeIni As String = "<START_CRMBARCODE>"
    Private Const Const_EndCRMBarcodeIni As String = "<END_CRMBARCODE>"
    Private Const Const_StartFTBarcodeIni As String = "<START_FTBARCODE>"
    Private Const Const_EndFTBarcodeIni As String = "<END_FTBARCODE>"
    ''' <summary>
    ''' Inside the page-labels block, "PAGELABELSQTY = n" sets the number of label columns per row
    ''' and "LABELCOPYQTY = n" sets the copies per label. The key is trimmed and upper-cased before
    ''' comparison, so "  pagelabelsqty=3" also matches.
    ''' </summary>
    Private Const Const_StartPageLabels As String = "<START_PAGELABELS>"
    Private Const Const_EndPageLabels As String = "<END_PAGELABELS>"
    Private Const Const_PageLabelsQty As String = "PAGELABELSQTY"
    Private Const Const_LabelsCopyQty As String = "LABELCOPYQTY"

    ''' <summary>
    ''' Sub-blocks of a format section. Their lines are collected, each ending in vbCrLf, into
    ''' strPrinterInitialize, strLabelInitialize, strLabelClosing and strPrinterClosing. The first
    ''' and last frame the whole job; the middle two frame each printed row of labels.
    ''' </summary>
    Private Const Const_StartPrinterIni As String = "<START_PRINTERINITIALIZE>"
    Private Const Const_EndPrinterIni As String = "<END_PRINTERINITIALIZE>"
    Private Const Const_StartLabelIni As String = "<START_LABELINITIALIZE>"
    Private Const Const_EndLabelIni As String = "<END_LABELINITIALIZE>"
    Private Const Const_StartLabel As String = "<START_LABEL>"
    Private Const Const_EndLabel As String = "<END_LABEL>"
    Private Const Const_StartLabelClosing As String = "<START_LABELCLOSING>"
    Private Const Const_EndLabelClosing As String = "<END_LABELCLOSING>"
    Private Const Const_StartPrinterClosing As String = "<START_PRINTERCLOSING>"
    Private Const Const_EndPrinterClosing As String = "<END_PRINTERCLOSING>"

    '*******************LABEL REPLACATE*******************
    Private Const Const_StartReplacateCommand As String = "<START_REPLACATECommand>"
    Private Const Const_EndReplacateCommand As String = "<END_REPLACATECommand>"
    '****************************************************
    Private Const strProductName As String = "<PRODUCT_NAME>"
    ''' <summary>
    ''' Placeholder tokens that may appear in label templates. ReplaceValuesInArray swaps each token
    ''' for its matching module field with Replace, which changes every occurrence in the template,
    ''' not just the first.
    ''' </summary>
    Private Const strProductName1st25 As String = "<PRODUCT_NAME_1st_25>"
    ''' <summary>
    ''' Filled from the product name split at 25 characters. A 30-character name puts its first 25
    ''' characters here and the remaining 5 in &lt;PRODUCT_NAME_2nd_25&gt;; a name of 25 or fewer
    ''' leaves the second token empty.
    ''' </summary>
    Private Const strProductName2nd25 As String = "<PRODUCT_NAME_2nd_25>"
    Private Const strProductCode As String = "<PRODUCT_CODE>"
    ''' <summary>
    ''' Replaced with the product's UPCEAN value. If the trimmed value has length 4 or less, 8 or
    ''' 11, the product code is substituted instead; the same rule applies to UPCEAN1 through
    ''' UPCEAN4.
    ''' </summary>
    Private Const strProductUPCEAN As String = "<PRODUCT_UPCEAN>"
    Private Const strProductUPCEAN1 As String = "<PRODUCT_UPCEAN1>"
    Private Const strProductUPCEAN2 As String = "<PRODUCT_UPCEAN2>"
    Private Const strProductUPCEAN3 As String = "<PRODUCT_UPCEAN3>"
    Private Const strProductUPCEAN4 As String = "<PRODUCT_UPCEAN4>"
    Private Const strProductList1 As String = "<PRODUCT_LIST1>"
    Private Const strProductList2 As String = "<PRODUCT_LIST2>"
    Private Const strProductList3 As String = "<PRODUCT_LIST3>"
    Private Const strProductField1 As String = "<PRODUCT_FIELD1>"
    Private Const strProductField2 As String = "<PRODUCT_FIELD2>"
    Private Const strProductField3 As String = "<PRODUCT_FIELD3>"
    Private Const strProductMfgDate As String = "<PRODUCT_MFGDATE>"
    Private Const strProductExpDate As String = "<PRODUCT_EXPDATE>"
    Private Const strMatrixCaption1 As String = "<MATRIX_CAPTION1>"
    Private Const strMatrixCaption2 As String = "<MATRIX_CAPTION2>"
    Private Const strMatrixCaption3 As String = "<MATRIX_CAPTION3>"
    Private Const strMatrixCaption4 As String = "<MATRIX_CAPTION4>"
    Private Const strMatrixCaption5 As String = "<MATRIX_CAPTION5>"
    Private Const strMatrixCaption6 As String = "<MATRIX_CAPTION6>"
    Private Const strProductSalePrice As String = "<PRODUCT_SALEPRICE>"
    Private Const strSRateWithTax As String = "<PRODUCT_SRATEWITHTAX>"
    Private Const strProductMRPMinusSP As String = "<PRODUCT_MRPMINUSSP>"
    Private Const strProductType As String = "<PRODUCT_TYPE>"
    Private Const strProductOldPrice As String = "<PRODUCT_OLDPRICE>"
    Private Const strProductMRP As String = "<PRODUCT_MRP>"

    Private Const strProductCostPrice As String = "<PRODUCT_COSTPRICE>"
    ''' <summary>
    ''' Coded price tokens receive the digit-by-digit substitution that GetCodedNumber builds in
    ''' SQL. The printed text therefore follows the configured code characters rather than the plain
    ''' number.
    ''' </summary>
    Private Const strProductCodedCostPrice As String = "<PRODUCT_CODEDCOSTPRICE>"
    Private Const strCurrentMonth As String = "<CURRENT_MONTH>"
    Private Const strCurrentYear As String = "<CURRENT_YEAR>"
    Private Const strCurrentDay As String = "<CURRENT_DAY>"
    ''' <summary>
    ''' Row repeat count. Where this token appears in the label initialize or closing block, it is
    ''' replaced by how many times the row should print, passed through PadCharacter with width 4
    ''' and "0" fill on the left.
    ''' </summary>
    Private Const strLabelPrintQty As String = "<LABEL_PRINTQTY>"
    Private Const strTransactionMemoID As String = "<TRANSACTION_MEMOID>"
    Private Const strTransactionSupplierCode As String = "<TRANSACTION_SUPPLIERCODE>"

    ''' <summary>
    ''' Replaced by the item quantity from dblItemQty. When dblItemQty is omitted, iQty is used as
    ''' it was before copy multiplication; the token is emptied when no quantity text is set.
    ''' </summary>
    Private Const strItemQuantity As String = "<ITEM_QUANTITY>"

    ''' <summary>
    ''' Coded forms of today's month, year and day. The product query computes them with
    ''' GetCodedNumber over Month, Year and Day of the database server's GetDate().
    ''' </summary>
    Private Const strCodedCurrentMonth As String = "<CODED_CURRENT_MONTH>"
    Private Const strCodedCurrentYear As String = "<CODED_CURRENT_YEAR>"
    Private Const strCodedCurrentDay As String = "<CODED_CURRENT_DAY>"

    Private Const strProductWeight As String = "<PRODUCT_WEIGHT>"
    ''' <summary>
    ''' Computed at substitution time as Val of the sale-price text times Val of the weight text. A
    ''' sale price of 12.50 and a weight of 2.000 give 25.
    ''' </summary>
    Private Const strProductTotalAmount As String = "<PRODUCT_TOTALAMOUNT>"
    Private Const strProductID As String = "<PRODUCT_ID>"
    Private Const strSalePriceWithoutDecimal As String = "<PRODUCT_SALEPRICEWITHOUTDECIMAL>"
    Private Const strProductCodedSalePrice As String = "<PRODUCT_CODEDSALEPRICE>"
    Private Const strUserDefinedCode As String = "<USER_DEFINED_CODE>"
    Private Const strAlternateUnitName As String = "<PRODUCT_ALTERNATEUNITNAME>"
    Private Const strStockUnitName As String = "<PRODUCT_STOCKUNITNAME>"
    Private Const strPMField1 As String = "<PRODUCT_UDFFIELD1>"
    Private Const strPMField2 As String = "<PRODUCT_UDFFIELD2>"
    Private Const strPMField3 As String = "<PRODUCT_UDFFIELD3>"
    Private Const strPMField4 As String = "<PRODUCT_UDFFIELD4>"
    Private Const strPMField5 As String = "<PRODUCT_UDFFIELD5>"
    Private Const strPMField6 As String = "<PRODUCT_UDFFIELD6>"
    Private Const strPMField7 As String = "<PRODUCT_UDFFIELD7>"
    Private Const strPMField8 As String = "<PRODUCT_UDFFIELD8>"
    Private Const strPMField9 As String = "<PRODUCT_UDFFIELD9>"
    Private Const strPMField10 As String = "<PRODUCT_UDFFIELD10>"

    ''' <summary>
    ''' Transaction-level UDF tokens come from the caller's strUDFField1 to strUDFField10 arrays.
    ''' The PRODUCT_UDFFIELD tokens above come instead from PMField1 to PMField10 of the product
    ''' record.
    ''' </summary>
    Private Const strUDFField1 As String = "<UDF_FIELD1>"
    Private Const strUDFField2 As String = "<UDF_FIELD2>"
    Private Const strUDFField3 As String = "<UDF_FIELD3>"
    Private Const strUDFField4 As String = "<UDF_FIELD4>"
    Private Const strUDFField5 As String = "<UDF_FIELD5>"
    Private Const strUDFField6 As String = "<UDF_FIELD6>"
    Private Const strUDFField7 As String = "<UDF_FIELD7>"
    Private Const strUDFField8 As String = "<UDF_FIELD8>"
    Private Const strUDFField9 As String = "<UDF_FIELD9>"
    Private Const strUDFField10 As String = "<UDF_FIELD10>"

    Private Const strDepartment As String = "<PRODUCT_DEPARTMENT>"
    Private Const strGroup As String = "<PRODUCT_GROUP>"
    Private Const strSubGroup As String = "<PRODUCT_SUBGROUP>"
    Private Const strBrand As String = "<PRODUCT_BRAND>"
    Private Const strBarcodeRatio As String = "<BARCODE_RATIO>"

    '*******************PURCHASE VARIABLES******************************
    Private Const strPurchaseSuppliorName As String = "<PURCHASEBILL_SUPPLIORNAME>"
    ''' <summary>
    ''' Purchase-ticket tokens. SetBarcodeVariableValueForPurcahseTicket fills them once per
    ''' voucher, and ReplaceValuesInArrayForPurchaseTicket substitutes them.
    ''' </summary>
    Private Const strPurchaseSuppliorRef As String = "<PURCHASEBILL_SUPPLIORREFNO>"
    Private Const strPurchaseGrandTotal As String = "<PURCHASEBILL_GRANDTOTAL>"
    Private Const strPurchaseGrossAmt As String = "<PURCHASEBILL_GROSSAMOUNT>"
    Private Const strPurchaseTotalQty As String = "<PURCHASEBILL_TOTALQTY>"
    Private Const strPurchaseMemoID As String = "<PURCHASEBILL_MEMOID>"
    Private Const strPurchaseOperator As String = "<PURCHASEBILL_OPERATOR>"
    Private Const strPurchaseMemoDate As String = "<PURCHASEBILL_MEMODATE>"
    Private Const strComputerDateTime As String = "<COMPUTER_DATETIME>"
    Private Const strPurchaseAvgMarkup As String = "<PURCHASEBILL_AVGMARKUP>"
    Private Const strPurchaseAvgMargin As String = "<PURCHASEBILL_AVGMARGIN>"
    Private Const strPurchaseQuantityXRate As String = "<PURCHASEBILL_QUANTITYXRATE>"
    Private Const strPurchaseUDFField1 As String = "<PURCHASEBILL_UDFFIELD1>"
    Private Const strPurchaseUDFField2 As String = "<PURCHASEBILL_UDFFIELD2>"
    Private Const strPurchaseUDFField3 As String = "<PURCHASEBILL_UDFFIELD3>"
    Private Const strPurchaseUDFField4 As String = "<PURCHASEBILL_UDFFIELD4>"
    Private Const strPurchaseUDFField5 As String = "<PURCHASEBILL_UDFFIELD5>"
    Private Const strPurchaseUDFField6 As String = "<PURCHASEBILL_UDFFIELD6>"
    Private Const strPurchaseUDFField7 As String = "<PURCHASEBILL_UDFFIELD7>"
    Private Const strPurchaseUDFField8 As String = "<PURCHASEBILL_UDFFIELD8>"
    Private Const strPurchaseUDFField9 As String = "<PURCHASEBILL_UDFFIELD9>"
    Private Const strPurchaseUDFField10 As String = "<PURCHASEBILL_UDFFIELD10>"

    '*******************CUSTOMER VARIABLES********************************
    Private Const strCustomerCardNumber As String = "<CUSTOMER_CARDNUMBER>"
    ''' <summary>
    ''' Customer-ticket tokens. SetBarcodeVariableValuesForCustomerTicket fills them per customer,
    ''' and ReplaceValuesInArrayForCustomerTicket substitutes them.
    ''' </summary>
    Private Const strCustomerName As String = "<CUSTOMER_NAME>"
    Private Const strCustomerDOB As String = "<CUSTOMER_DOB>"
    Private Const strCustomerAD As String = "<CUSTOMER_AD>"
    Private Const strCustomerAddress1 As String = "<CUSTOMER_ADDRESS1>"
    Private Const strCustomerAddress2 As String = "<CUSTOMER_ADDRESS2>"
    Private Const strCustomerAddress3 As String = "<CUSTOMER_ADDRESS3>"
    Private Const strCustomerAddress4 As String = "<CUSTOMER_ADDRESS4>"
    Private Const strCustomerPhoneO As String = "<CUSTOMER_PHONE_O>"
    Private Const strCustomerMobile As String = "<CUSTOMER_MOBILE>"
    Private Const strCustomerOtherInfo As String = "<CUSTOMER_OTHER_INFO>"
    Private Const strCustomerEmail As String = "<CUSTOMER_EMAIL>"
    Private Const strCustomerCity As String = "<CUSTOMER_CITY>"
    Private Const strCustomerPinCode As String = "<CUSTOMER_PINCODE>"
    Private Const strCustomerState As String = "<CUSTOMER_STATE>"
    Private Const strCustomerCountry As String = "<CUSTOMER_COUNTRY>"

    '**************************FOOD TAG CONSTANTS**************************
    Private Const strFTHDSerial As String = "<FT_HDSERIAL>"
    ''' <summary>
    ''' Food-tag tokens. Each one maps to a same-named column of the DataTable row passed to
    ''' FoodTagBarcode, copied by SetBarcodeValueInFoodTag.
    ''' </summary>
    Private Const strFTServiceMode As String = "<FT_SERVICEMODE>"
    Private Const strFTMode As String = "<FT_MODE>"
    Private Const strFTTable As String = "<FT_TABLE>"
    Private Const strFTProductName As String = "<FT_PRODUCTNAME>"
    Private Const strFTQuantity As String = "<FT_QUANTITY>"
    Private Const strFTUnit As String = "<FT_UNIT>"
    Private Const strFTPrintName As String = "<FT_PRINTNAME>"
    Private Const strFTPrintNameOther As String = "<FT_PRINTNAMEOTHER>"
    Private Const strFTProductID As String = "<FT_PRODUCTID>"
    Private Const strFTModifier1 As String = "<FT_MODIFIER1>"
    Private Const strFTModifier2 As String = "<FT_MODIFIER2>"
    Private Const strFTModifier3 As String = "<FT_MODIFIER3>"
    Private Const strFTModifier4 As String = "<FT_MODIFIER4>"
    Private Const strFTModifier5 As String = "<FT_MODIFIER5>"
    Private Const strFTModifier6 As String = "<FT_MODIFIER6>"
    Private Const strFTModifier7 As String = "<FT_MODIFIER7>"
    Private Const strFTModifier8 As String = "<FT_MODIFIER8>"
    Private Const strFTModifier9 As String = "<FT_MODIFIER9>"
    Private Const strFTModifier10 As String = "<FT_MODIFIER10>"
    Private Const strFTModifierQty1 As String = "<FT_MODIFIERQTY1>"
    Private Const strFTModifierQty2 As String = "<FT_MODIFIERQTY2>"
    Private Const strFTModifierQty3 As String = "<FT_MODIFIERQTY3>"
    Private Const strFTModifierQty4 As String = "<FT_MODIFIERQTY4>"
    Private Const strFTModifierQty5 As String = "<FT_MODIFIERQTY5>"
    Private Const strFTModifierQty6 As String = "<FT_MODIFIERQTY6>"
    Private Const strFTModifierQty7 As String = "<FT_MODIFIERQTY7>"
    Private Const strFTModifierQty8 As String = "<FT_MODIFIERQTY8>"
    Private Const strFTModifierQty9 As String = "<FT_MODIFIERQTY9>"
    Private Const strFTModifierQty10 As String = "<FT_MODIFIERQTY10>"
    Private Const strFTFQ1 As String = "<FT_FQ1>"
    Private Const strFTFQ2 As String = "<FT_FQ2>"
    Private Const strFTFQ3 As String = "<FT_FQ3>"
    Private Const strFTFQ4 As String = "<FT_FQ4>"
    Private Const strFTFQ5 As String = "<FT_FQ5>"
    Private Const strFTFQ6 As String = "<FT_FQ6>"
    Private Const strFTFQ7 As String = "<FT_FQ7>"
    Private Const strFTFQ8 As String = "<FT_FQ8>"
    Private Const strFTFQ9 As String = "<FT_FQ9>"
    Private Const strFTFQ10 As String = "<FT_FQ10>"
    Private Const strFTFQQty1 As String = "<FT_FQQTY1>"
    Private Const strFTFQQty2 As String = "<FT_FQQTY2>"
    Private Const strFTFQQty3 As String = "<FT_FQQTY3>"
    Private Const strFTFQQty4 As String = "<FT_FQQTY4>"
    Private Const strFTFQQty5 As String = "<FT_FQQTY5>"
    Private Const strFTFQQty6 As String = "<FT_FQQTY6>"
    Private Const strFTFQQty7 As String = "<FT_FQQTY7>"
    Private Const strFTFQQty8 As String = "<FT_FQQTY8>"
    Private Const strFTFQQty9 As String = "<FT_FQQTY9>"
    Private Const strFTFQQty10 As String = "<FT_FQQTY10>"
    Private Const strFTItemRemarks As String = "<FT_ITEMREMARKS>"
    Private Const strFTDate As String = "<FT_DATE>"
    Private Const strFTTime As String = "<FT_TIME>"
    Private Const strFTUser As String = "<FT_USER>"
    Private Const strFTMemoID As String = "<FT_MEMOID>"

#Region "Food Tag Variables"
    '******************************FOOD TAG VARIABLES*********************************
    '*******************PRODUCT VARIABLES******************************
    Private strFT_HDSerial As String = ""
    ''' <summary>
    ''' Current food-tag values. SetBarcodeValueInFoodTag overwrites them for every row, and a waste
    ''' fill blanks them; between calls they keep the last row's values.
    ''' </summary>
    Private strFT_ServiceMode As String = ""
    Private strFT_Mode As String = ""
    Private strFT_Table As String = ""
    Private strFT_ProductName As String = ""
    Private strFT_Quantity As String = ""
    Private strFT_Unit As String = ""
    Private strFT_PrintName As String = ""
    Private strFT_PrintNameOther As String = ""
    Private strFT_ProductID As String = ""
    Private strFT_Modifier1 As String = ""
    Private strFT_Modifier2 As String = ""
    Private strFT_Modifier3 As String = ""
    Private strFT_Modifier4 As String = ""
    Private strFT_Modifier5 As String = ""
    Private strFT_Modifier6 As String = ""
    Private strFT_Modifier7 As String = ""
    Private strFT_Modifier8 As String = ""
    Private strFT_Modifier9 As String = ""
    Private strFT_Modifier10 As String = ""
    Private strFT_ModifierQty1 As String = ""
    Private strFT_ModifierQty2 As String = ""
    Private strFT_ModifierQty3 As String = ""
    Private strFT_ModifierQty4 As String = ""
    Private strFT_ModifierQty5 As String = ""
    Private strFT_ModifierQty6 As String = ""
    Private strFT_ModifierQty7 As String = ""
    Private strFT_ModifierQty8 As String = ""
    Private strFT_ModifierQty9 As String = ""
    Private strFT_ModifierQty10 As String = ""
    Private strFT_FQ1 As String = ""
    Private strFT_FQ2 As String = ""
    Private strFT_FQ3 As String = ""
    Private strFT_FQ4 As String = ""
    Private strFT_FQ5 As String = ""
    Private strFT_FQ6 As String = ""
    Private strFT_FQ7 As String = ""
    Private strFT_FQ8 As String = ""
    Private strFT_FQ9 As String = ""
    Private strFT_FQ10 As String = ""
    Private strFT_FQQty1 As String = ""
    Private strFT_FQQty2 As String = ""
    Private strFT_FQQty3 As String = ""
    Private strFT_FQQty4 As String = ""
    Private strFT_FQQty5 As String = ""
    Private strFT_FQQty6 As String = ""
    Private strFT_FQQty7 As String = ""
    Private strFT_FQQty8 As String = ""
    Private strFT_FQQty9 As String = ""
    Private strFT_FQQty10 As String = ""
    Private strFT_Remarks As String = ""
    Private strFT_Date As String = ""
    Private strFT_Time As String = ""
    Private strFT_User As String = ""
    Private strFT_MemoID As String = ""


#End Region

    ''' <summary>
    ''' One template string per label column, filled by ReadBarocodeFormatFile from consecutive
    ''' label blocks. Print routines clone it for each row, so the template with its placeholders
    ''' survives for the next item.
    ''' </summary>
    Private strArrLabels() As String

    '******************************VARIABLE FOR MEMOID
    Public GLOBAL_strMemoIDAnalysis As String = "" 'Assign MemoID Code from Form

    Private strQuery As String = ""

    Private clsPrint As New Printing
    ''' <summary>
    ''' These formats are read once, when the module's fields are first initialized. Later changes
    ''' to the Printing settings in the same process do not reach these three strings.
    ''' </summary>
    Private strAmtFormat As String = GetDataFormat(Printing.MainDigitAfterDecimalRateANDAmount).ToString
    Private strDateFormat As String = Printing.MainDateDisplayFormat
    Private strQtyFormat As String = GetDataFormat(Printing.MainDigitAfterDecimalQty).ToString

    ''' <summary>
    ''' Copy count handed to MakePrintingFile. It is set to 1 only when InitFusionPrinterVariables
    ''' finds a printer row, and the label and food-tag runs set it back to 0 at the end.
    ''' </summary>
    Private iNoOfCopies As Integer = 0
    ''' <summary>
    ''' Printer target fields filled by InitBarcodePrinter from the station's printer row. When the
    ''' station name comes back empty, the print routines use their StationName argument instead.
    ''' </summary>
    Public strPrinterPortName As String = ""
    Public strPrinterComputerName As String = ""
    Public strPrinterName As String = ""
    Public strBCFormatFile As String = "" 'Name of the barcode format file
    ''' <summary>
    ''' The same character that CheckSpecialCharaterInLine uses by default to mark a comment line in
    ''' the format file.
    ''' </summary>
    Public Const Const_CommentCharacter = ";"

    ''' <summary>
    ''' Command blocks built up by ReadBarocodeFormatFile. Reading only appends to them and never
    ''' assigns, so ClearAllVariables must empty them between jobs or a second read would repeat
    ''' their contents.
    ''' </summary>
    Private strPrinterInitialize As String = ""
    Private strLabelInitialize As String = ""
    Private strLabelClosing As String = ""
    Private strPrinterClosing As String = ""
    Private strLabelReplacateCommand As String = ""


    ''' <summary>
    ''' Labels per printed row, taken from the page-labels block. Every quantity is divided by this
    ''' value and taken Mod it, so a format that never sets it leaves 0 and the Mod raises a
    ''' division error.
    ''' </summary>
    Private iColumns As Integer = 0
    ''' <summary>
    ''' Copies per label from LABELCOPYQTY. The label, customer and food-tag routines treat 0 or
    ''' less as 1.
    ''' </summary>
    Private lngLabelsCopyQty As Long = 0

    ''' <summary>
    ''' Per-product values for the current label. SetBarcodeVariableValue fills them and a waste
    ''' fill overwrites them with placeholders; they carry over between items until one of the two
    ''' replaces them.
    ''' </summary>
    Private strPRODUCT_CODE As String = ""
    Private strPRODUCT_UPCEAN As String = ""
    Private strPRODUCT_UPCEAN1 As String = ""
    Private strPRODUCT_UPCEAN2 As String = ""
    Private strPRODUCT_UPCEAN3 As String = ""
    Private strPRODUCT_UPCEAN4 As String = ""
    Private strPRODUCT_NAME As String = ""
    Private strPRODUCT_NAME_1st_25 As String = ""
    Private strPRODUCT_NAME_2nd_25 As String = ""
    Private strPRODUCT_List2 As String = ""
    Private strPRODUCT_SALEPRICE As String = ""
    Private strPRODUCT_SRateWithTax As String = ""
    Private strPRODUCT_MRPMinusSP As String = ""
    Private strPRODUCT_Field1 As String = ""
    Private strPRODUCT_List1 As String = ""
    Private str_MATRIXCAPTION1 As String = ""
    Private str_MATRIXCAPTION2 As String = ""
    Private str_MATRIXCAPTION3 As String = ""
    Private str_MATRIXCAPTION4 As String = ""
    Private str_MATRIXCAPTION5 As String = ""
    Private str_MATRIXCAPTION6 As String = ""
    Private strPRODUCT_TYPE As String = ""
    Private strPRODUCT_OLDPRICE As String = ""
    Private strPRODUCT_MRP As String = ""

    Private strPRODUCT_COSTPRICE As String = ""
    Private strPRODUCT_CODEDCOSTPRICE As String = ""
    Private strCURRENT_MONTH As String = ""
    Private strCURRENT_YEAR As String = ""
    Private strCURRENT_DAY As String = ""
    Private strCODED_CURRENT_MONTH As String = ""
    Private strCODED_CURRENT_YEAR As String = ""
    Private strCODED_CURRENT_DAY As String = ""

    Private strPRODUCT_List3 As String = ""
    Private strPRODUCT_Field2 As String = ""
    Private strPRODUCT_Field3 As String = ""
    Private strPRODUCT_MfgDate As String = ""
    Private strPRODUCT_ExpDate As String = ""
    Private strLABEL_PRINTQTY As Long = 0
    ''' <summary>
    ''' Copied from GLOBAL_strMemoIDAnalysis each time InitiaLizeBarcodeCommands runs. A form must
    ''' set that public field before it starts a print run.
    ''' </summary>
    Private strTRANSACTION_MEMOID As String = ""
    Private strTRANSACTION_SUPPLIERCODE As String = ""

    ''' <summary>
    ''' Text of the item quantity for the current product, set from the strTItemQuantity argument
    ''' and emptied by a waste fill.
    ''' </summary>
    Private strITEM_QUANTITY As String = ""

    Private strPRODUCT_WEIGHT As String = ""
    Private strPRODUCT_TOTALAMOUNT As String = ""
    Private strPRODUCT_ID As String = ""
    Private strPRODUCT_SALEPRICEWITHOUTDECIMAL As String = ""
    Private strPRODUCT_CODEDSALEPRICE As String = ""
    Private strPRODUCT_USERDEFINEDCODE As String = ""
    Private strPRODUCT_ALTERNATEUNITNAME As String = ""
    Private strPRODUCT_STOCKUNITNAME As String = ""
    Private strPRODUCT_UDFFIELD1 As String = ""
    Private strPRODUCT_UDFFIELD2 As String = ""
    Private strPRODUCT_UDFFIELD3 As String = ""
    Private strPRODUCT_UDFFIELD4 As String = ""
    Private strPRODUCT_UDFFIELD5 As String = ""
    Private strPRODUCT_UDFFIELD6 As String = ""
    Private strPRODUCT_UDFFIELD7 As String = ""
    Private strPRODUCT_UDFFIELD8 As String = ""
    Private strPRODUCT_UDFFIELD9 As String = ""
    Private strPRODUCT_UDFFIELD10 As String = ""

    Private str_UDFFIELD1 As String = ""
    Private str_UDFFIELD2 As String = ""
    Private str_UDFFIELD3 As String = ""
    Private str_UDFFIELD4 As String = ""
    Private str_UDFFIELD5 As String = ""
    Private str_UDFFIELD6 As String = ""
    Private str_UDFFIELD7 As String = ""
    Private str_UDFFIELD8 As String = ""
    Private str_UDFFIELD9 As String = ""
    Private str_UDFFIELD10 As String = ""

    Private str_Department As String = ""
    Private str_Group As String = ""
    Private str_SubGroup As String = ""
    Private str_Brand As String = ""
    Private str_BarcodeRatio As String = ""

    ''' <summary>
    ''' Purchase-ticket values. They are assigned only when the header query returns a row, so an
    ''' unknown voucher leaves whatever the previous ticket stored.
    ''' </summary>
    Private strPURCHASEBILL_SUPPLIORNAME As String = ""
    Private strPURCHASEBILL_SUPPLIORREFNO As String = ""
    Private strPURCHASEBILL_GrandTotal As String = ""
    Private strPURCHASEBILL_TOTALQTY As String = ""
    Private strPURCHASEBILL_GROSSAMOUNT As String = ""
    Private strPURCHASEBILL_MEMOID As String = ""
    Private strPURCHASEBILL_MEMODATE As String = ""
    Private strPURCHASEBILL_OPERATOR As String = ""
    Private strCOMPUTER_DATETIME As String = ""
    Private strPURCHASEBILL_AVGMARKUP As String = ""
    Private strPURCHASEBILL_AVGMARGIN As String = ""
    Private strPURCHASEBILL_QUANTITYXRATE As String = ""

    Private strPURCHASEBILL_UDFField1 As String = ""
    Private strPURCHASEBILL_UDFField2 As String = ""
    Private strPURCHASEBILL_UDFField3 As String = ""
    Private strPURCHASEBILL_UDFField4 As String = ""
    Private strPURCHASEBILL_UDFField5 As String = ""
    Private strPURCHASEBILL_UDFField6 As String = ""
    Private strPURCHASEBILL_UDFField7 As String = ""
    Private strPURCHASEBILL_UDFField8 As String = ""

    Private strPURCHASEBILL_UDFField9 As String = ""
    Private strPURCHASEBILL_UDFField10 As String = ""


    '**********************CUSTOMER VARIABLES******************************************
    Private strCUSTOMER_CARDNUMBER As String = ""
    ''' <summary>
    ''' Customer values. They are cleared when a customer is not found, and set to "000000" and the
    ''' waste text for waste labels.
    ''' </summary>
    Private strCUSTOMER_NAME As String = ""
    Private strCUSTOMER_DOB As String = ""
    Private strCUSTOMER_AD As String = ""
    Private strCUSTOMER_ADDRESS1 As String = ""
    Private strCUSTOMER_ADDRESS2 As String = ""
    Private strCUSTOMER_ADDRESS3 As String = ""
    Private strCUSTOMER_ADDRESS4 As String = ""
    Private strCUSTOMER_PHONE_O As String = ""
    Private strCUSTOMER_MOBILE As String = ""
    Private strCUSTOMER_OTHERINFO As String = ""
    Private strCUSTOMER_EMAIL As String = ""
    Private strCUSTOMER_CITY As String = ""
    Private strCUSTOMER_PINCODE As String = ""
    Private strCUSTOMER_STATE As String = ""
    Private strCUSTOMER_COUNTRY As String = ""

    '******************************
    Private strInFile As String = ""
    ''' <summary>
    ''' The whole job text is built here in order: printer initialize first; then, for each row, the
    ''' label initialize, the column templates and the label closing; finally the printer closing.
    ''' </summary>
    Private strOutFile As String = ""
    ''' <summary>
    ''' Handle of the open format file, taken from FreeFile. A value of 0 means no file has been
    ''' opened since the last ClearAllVariables.
    ''' </summary>
    Private intInFileNumber As Integer = 0
    Private intOutFileNumber As Integer = 0

#End Region

    '************************************BARCODE SUB*******************************************
    Public Sub FoodTagBarcode(ByVal strConString As String, ByVal StationName As String, ByVal dtTable As DataTable, ByVal strFile As String, ByVal dblSerial As Double, ByVal lngKOTNumber As Long)


        ' Prints food-tag labels from dtTable, one label per unit of each row's BarcodeQty, packed
        ' iColumns to a row. The table must carry BarcodeQty and every column read by
        ' SetBarcodeValueInFoodTag. BarcodeQty values are reduced in place when labels are
        ' borrowed across rows, so the caller's table is changed.
        Dim strTemp As String = ""
        Dim strTemp1 As String = ""
        Dim clsPrint As New Printing
        ' A non-empty strFile overrides the format file name stored for the station's printer.
        If strFile <> "" Then
            InitFusionPrinterVariables(strConString, StationName, FusionPrinterType.FusionBarcode, 0, strFile)
        Else
            InitFusionPrinterVariables(strConString, StationName, FusionPrinterType.FusionBarcode, 0, "")
        End If

        ' An empty station name from the printer row falls back to the caller's station.
        If Trim(strPrinterComputerName) = "" Then
            strPrinterComputerName = StationName
        End If

        ' A port name of NPRNT ends the run before any format is read, so nothing is built or
        ' handed off.
        If strPrinterPortName <> "NPRNT" Then
            intOutFileNumber = 5
        Else
            Exit Sub
        End If

        Dim lngResult As Long
        ' Reads the food-tag section. A result of 0 means its start marker was not found and a
        ' message was already shown, so the run stops.
        lngResult = InitiaLizeBarcodeCommands(0, Barcode_Format.Barcode_FoodTag)

        If lngResult = 0 Then
            Exit Sub
        End If

        ' LABELCOPYQTY is only defaulted here. Food-tag quantities are taken from BarcodeQty as
        ' they are, without multiplying.
        If lngLabelsCopyQty <= 0 Then
            lngLabelsCopyQty = 1
        End If

        'Write Initialize command to file
        strOutFile = strOutFile & strPrinterInitialize


NewBarcodeProcess:

        Dim x As Integer
        Dim intRows As Integer

        x = 0
        Dim lngA As Long, lngNumberOfPage As Long, lngRemainder As Long
        Dim lngTotalLabels As Long
        Dim lngVval As Long

        Dim strTempArray() As String

        Dim strNormalLABEL As String = ""
        Dim strNormalLABELClosing As String = ""


        Dim lngQ As Long

        lngA = 0
        lngNumberOfPage = 0
        lngRemainder = 0

        lngQ = 0

        ' x walks the rows. The remainder logic below can advance x to borrow labels from later
        ' rows, and step it back so that a partly used row is revisited with its reduced
        ' BarcodeQty.
        While x < (dtTable.Rows.Count)
            ' With iColumns 3 and BarcodeQty 7, lngNumberOfPage is Int(7/3) = 2 full rows and
            ' lngRemainder is 1, which goes to the fill logic.
            lngTotalLabels = dtTable.Rows(x)("BarcodeQty")
            lngNumberOfPage = Int(lngTotalLabels / iColumns)
            lngRemainder = lngTotalLabels Mod iColumns

            'Define Data From Grid
            SetBarcodeValueInFoodTag(dtTable.Rows(x))

            ' Full rows: every column gets this row's values, and the row is written once, with
            ' its repeat count in <LABEL_PRINTQTY>, instead of being written lngNumberOfPage
            ' times.
            If lngNumberOfPage > 0 Then
                strTempArray = strArrLabels.Clone
                ReplaceValuesInArrayFoodTag(strTempArray, 0, iColumns - 1)
                lngQ = lngNumberOfPage
                ' For two full rows, <LABEL_PRINTQTY> in the label initialize block, and likewise
                ' in the closing block, receives the count 2 through PadCharacter.
                strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                strOutFile = strOutFile & strNormalLABEL
                SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                strOutFile = strOutFile & strNormalLABELClosing
                If lngRemainder > 0 And x = dtTable.Rows.Count Then
                    strTempArray = Nothing
                    strTempArray = strArrLabels.Clone
                    ReplaceValuesInArrayFoodTag(strTempArray, 0, lngRemainder - 1)

                    ReplaceValuesInArrayFoodTag(strTempArray, lngRemainder, iColumns - 1, "Waste Label")
                    lngQ = 1
                    strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                    strOutFile = strOutFile & strNormalLABEL
                    SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                    strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                    strOutFile = strOutFile & strNormalLABELClosing
                    lngRemainder = 0
                End If
            End If

            ' Remainder: the first lngRemainder columns take this row's values, and the
            ' lngWasteHolded empty columns are filled from following rows until the row is full or
            ' the rows run out.
            If lngRemainder > 0 Then
                '************************Establish New Process
                Dim lngWasteHolded As Long
                lngWasteHolded = iColumns - lngRemainder
                Dim lngWasteHolded1 As Long
                lngWasteHolded1 = lngWasteHolded
                strTempArray = strArrLabels.Clone
                Dim K As Long, j As Long
                K = 0 : j = lngRemainder - 1
                ReplaceValuesInArrayFoodTag(strTempArray, K, j)
                ' Each pass borrows from the next row. Every branch that writes the row also
                ' leaves the loop, so at most one shared row is written per remainder.
                While lngWasteHolded > 0
                    x = x + 1
                    ' No later row: SetBarcodeValueInFoodTag reloads the last row, then
                    ' ReplaceValuesInArrayFoodTag blanks all food-tag values for the remaining
                    ' columns as waste labels. The row prints once.
                    If x >= dtTable.Rows.Count Then
                        If lngWasteHolded > 0 Then
                            K = j + 1 : j = K + lngWasteHolded - 1
                            'Define Data From Grid
                            SetBarcodeValueInFoodTag(dtTable.Rows(x - 1))
                            ReplaceValuesInArrayFoodTag(strTempArray, K, j, "Waste Label")
                        End If
                        lngQ = 1
                        strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                        strOutFile = strOutFile & strNormalLABEL
                        SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                        strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                        strOutFile = strOutFile & strNormalLABELClosing
                        Exit While
                    Else
                        'Define Data From Grid
                        SetBarcodeValueInFoodTag(dtTable.Rows(x))
                        If x = dtTable.Rows.Count Then
                            dtTable.Rows(x)("BarcodeQty") = dtTable.Rows(x)("BarcodeQty") - lngWasteHolded
                            lngVval = lngWasteHolded
                            lngWasteHolded = lngWasteHolded - dtTable.Rows(x)("BarcodeQty")
                            If dtTable.Rows(x)("BarcodeQty") > 0 Then
                                K = j + 1 : j = K + lngVval - 1
                                ReplaceValuesInArrayFoodTag(strTempArray, K, j)
                                x = x - 1
                                lngQ = 1
                                strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                strOutFile = strOutFile & strNormalLABEL
                                SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                                strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                strOutFile = strOutFile & strNormalLABELClosing
                                Exit While
                            ElseIf dtTable.Rows(x)("BarcodeQty") = 0 Then
                                K = j + 1 : j = K + lngVval - 1
                                ReplaceValuesInArrayFoodTag(strTempArray, K, j)
                                lngQ = 1
                                strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                strOutFile = strOutFile & strNormalLABEL
                                SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                                strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                strOutFile = strOutFile & strNormalLABELClosing
                                Exit While
                            Else
                                K = j + 1 : j = K
                                ReplaceValuesInArrayFoodTag(strTempArray, K, j)
                                K = j + 1 : j = iColumns - 1
                                ReplaceValuesInArrayFoodTag(strTempArray, K, j, "Waste Label")
                                lngQ = 1
                                strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                strOutFile = strOutFile & strNormalLABEL
                                SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                                strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                strOutFile = strOutFile & strNormalLABELClosing
                                Exit While
                            End If
                        Else
                            ' A later row exists: its BarcodeQty is reduced by the gap, which
                            ' changes the caller's DataTable. Quantity keeps its count from before
                            ' the reduction, for the case where it is too small to close the gap.
                            If x < dtTable.Rows.Count Then
                                Dim Quantity As Long
                                Quantity = dtTable.Rows(x)("BarcodeQty")
                                dtTable.Rows(x)("BarcodeQty") = dtTable.Rows(x)("BarcodeQty") - lngWasteHolded
                                lngVval = lngWasteHolded
                                ' The row still has labels after covering the gap. For example,
                                ' with iColumns 3, a row of qty 1 and a next row of qty 5: columns
                                ' 1 and 2 take the next row, whose BarcodeQty drops to 3, and x
                                ' steps back so the outer loop prints those 3 as a full row.
                                If dtTable.Rows(x)("BarcodeQty") > 0 Then
                                    lngWasteHolded = 0
                                Else
                                    lngWasteHolded = lngWasteHolded - Quantity
                                End If
                                If dtTable.Rows(x)("BarcodeQty") > 0 Then
                                    K = j + 1 : j = K + lngVval - 1
                                    ReplaceValuesInArrayFoodTag(strTempArray, K, j)
                                    x = x - 1
                                    lngQ = 1
                                    strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                    strOutFile = strOutFile & strNormalLABEL
                                    SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                                    strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                    strOutFile = strOutFile & strNormalLABELClosing
                                    Exit While
                                ElseIf dtTable.Rows(x)("BarcodeQty") = 0 Then
                                    K = j + 1 : j = K + lngVval - 1
                                    ReplaceValuesInArrayFoodTag(strTempArray, K, j)
                                    lngQ = 1
                                    strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                    strOutFile = strOutFile & strNormalLABEL
                                    SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                                    strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                    strOutFile = strOutFile & strNormalLABELClosing
                                    Exit While
                                Else
                                    ' Too few: the row's whole original Quantity fills the next
                                    ' columns and lngWasteHolded keeps the rest of the gap open.
                                    ' With iColumns 4 and rows of qty 1, 1 and 5: row 0 takes
                                    ' column 0, row 1 takes column 1 and leaves a gap of 2, and
                                    ' row 2 then fills columns 2 and 3 and keeps 3.
                                    K = j + 1 : j = K + Quantity - 1
                                    ReplaceValuesInArrayFoodTag(strTempArray, K, j)
                                    If j >= iColumns - 1 Then
                                        lngQ = 1
                                        strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                        strOutFile = strOutFile & strNormalLABEL
                                        SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                                        strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                        strOutFile = strOutFile & strNormalLABELClosing
                                        x = x + 1

                                        'Define Data From Grid
                                        SetBarcodeValueInFoodTag(dtTable.Rows(x))

                                        K = 0 : j = 0
                                        Exit While
                                    End If
                                End If
                            Else
                                Exit While
                            End If
                        End If
                    End If
                End While
            End If
            ' Moves to the next row after a full-row or fill pass. After a step back, this lands
            ' again on the row that still has labels.
            x = x + 1
        End While
        ' Closes the job, which is then handed to MakePrintingFile with the "FT" code. The module
        ' state is cleared afterwards, so the next run starts from an empty strOutFile and fresh
        ' command blocks.
        strOutFile = strOutFile & strPrinterClosing

        'PRODUCT BARCODE ONLY
        clsPrint.MakePrintingFile(strPrinterComputerName, strOutFile, strPrinterName, dblSerial, "B", iNoOfCopies, "FT")

        Dim intInd As Integer = 0
        FileClose(intInFileNumber)
        ClearAllVariables()
        ' Reset so that a later run finding no printer row does not reuse this copy count.
        iNoOfCopies = 0
        Exit Sub
ErrHandeler:
        ' Abort clears the module state and ends the run. Retry closes the format file and
        ' executes the failing statement again. Ignore closes the file and resumes at the
        ' statement after the one that failed.
        Select Case DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", "New Label Print" & vbCrLf & "-" & Err.Description, MessageBoxType.fusAbortRetryIgnore)
            Case fusMessageBoxResult.fusAbort
                ClearAllVariables()
                Exit Sub
            Case fusMessageBoxResult.fusRetry
                FileClose(intInFileNumber)
                Resume

            Case fusMessageBoxResult.fusIgnore
                FileClose(intInFileNumber)
                Resume Next
        End Select

    End Sub
    ''' <summary>
    ''' Prints product labels from parallel arrays indexed alike. PID, CID and PCDID identify each
    ''' item, iQty gives its label count, OldPrice and the optional weights fill price tokens, and
    ''' ten UDF arrays fill &lt;UDF_FIELDn&gt;. Every array, the UDF arrays included, needs at least
    ''' UBound(PID)+1 elements, because each is indexed without a Nothing check. iQty is changed in
    ''' place, and strTransactionType picks the code passed to MakePrintingFile.
    ''' </summary>
    Public Sub NewLabelPrint(ByVal strConString As String, ByVal StationName As String, ByVal dblSerial As Double, ByVal PID() As String, ByVal CID() As String, ByVal PCDID() As String, ByVal iQty() As Integer, ByVal OldPrice() As Double, ByVal iMatrixID() As Integer, Optional ByVal iNormalOrRateChange As Integer = 0, Optional ByRef dblProductWeight As Object = Nothing, Optional ByVal strTransactionType As String = "Purchase", Optional ByVal strUDFField1() As String = Nothing, Optional ByVal strUDFField2() As String = Nothing, Optional ByVal strUDFField3() As String = Nothing, Optional ByVal strUDFField4() As String = Nothing, Optional ByVal strUDFField5() As String = Nothing, Optional ByVal strUDFField6() As String = Nothing, Optional ByVal strUDFField7() As String = Nothing, Optional ByVal strUDFField8() As String = Nothing, Optional ByVal strUDFField9() As String = Nothing, Optional ByVal strUDFField10() As String = Nothing, Optional ByVal strFile As String = "", Optional dblItemQty() As Double = Nothing)

        Dim strTemp As String = ""
        Dim strTemp1 As String = ""
        Dim clsPrint As New Printing

        Dim i As Integer = 0
        Dim lngQ As Long = 0
        Dim lngResult As Long
        Dim lngA, lngNumberOfPage, lngRemainder As Long
        Dim lngTmp As Long
        Dim lngWasteHolded, lngVval As Long
        Dim K, j As Long
        Dim strTempArray() As String
        Dim strDataFormat As String
        Dim strRateChangeOpenLabel As String
        Dim lngMatrixID As Long

        Dim ds As DataSet = Nothing
        Dim TempQty() As Double
        Dim strNormalLABELClosing As String = ""
        Dim strNormalLABEL As String = ""

        Dim intRows As Integer

        ' Amount format for the old price, built from the same decimal setting as the module's
        ' strAmtFormat.
        strDataFormat = GetDataFormat(Printing.MainDigitAfterDecimalRateANDAmount).ToString
        ' From here on, errors go to ErrHandeler. This includes a product child ID with no row,
        ' for which SetBarcodeVariableValue raises when it reads Rows(0).
        On Error GoTo ErrHandeler
        i = 0
        If strFile <> "" Then
            InitFusionPrinterVariables(strConString, StationName, FusionPrinterType.FusionBarcode, iNormalOrRateChange, strFile)
        Else
            InitFusionPrinterVariables(strConString, StationName, FusionPrinterType.FusionBarcode, iNormalOrRateChange, "")
        End If


        If Trim(strPrinterComputerName) = "" Then
            strPrinterComputerName = StationName
        End If

        If strPrinterPortName <> "NPRNT" Then
            intOutFileNumber = 5
        Else
            Exit Sub
        End If
        ' Only the first item's matrix ID is passed to InitiaLizeBarcodeCommands, and the section
        ' read is the product section of the default Barcode_Product format.
        lngMatrixID = iMatrixID(i)
        InitiaLizeBarcodeCommands(lngMatrixID)
        If lngLabelsCopyQty <= 0 Then
            lngLabelsCopyQty = 1
        End If
        ' Item quantities for <ITEM_QUANTITY> are captured before SetLabelQuantity multiplies
        ' iQty. With iQty {2} and LABELCOPYQTY 3, the token shows 2 while six labels print.
        If dblItemQty Is Nothing Then
            TempQty = Array.ConvertAll(iQty, Function(q) CDbl(q))
        Else
            TempQty = dblItemQty
        End If

        'OPERATION FOR NORMAL LABELS ONLY
        SetLabelQuantity(lngLabelsCopyQty, iQty)
        'Write Initialize command to file
        strOutFile = strOutFile & strPrinterInitialize
NewBarcodeProcess:
        ' i walks the items. As in the food-tag loop, the fill logic moves i forward to borrow
        ' labels from later items, and back one step when an item still has labels left.
        While i <= UBound(PID)
            ' For iQty 7 and iColumns 3: lngA = Int(7/3) = 2 full rows, and lngRemainder = 7 Mod 3
            ' = 1.
            lngQ = iQty(i)
            lngA = Int(lngQ / iColumns)
            lngRemainder = lngQ Mod iColumns

            ' Old price and weight are set before SetBarcodeVariableValue, which does not touch
            ' them. A waste fill empties both, which is why they are set again for every item.
            strPRODUCT_OLDPRICE = Format(OldPrice(i), strDataFormat)
            If Not IsNothing(dblProductWeight) Then
                strPRODUCT_WEIGHT = Format(dblProductWeight(i), "###.000")
            End If

            'NORMAL LABEL
            SetBarcodeVariableValue(strConString, PID(i), CID(i), PCDID(i), strUDFField1(i), strUDFField2(i), strUDFField3(i), strUDFField4(i), strUDFField5(i), strUDFField6(i), strUDFField7(i), strUDFField8(i), strUDFField9(i), strUDFField10(i), TempQty(i))
            ' Full rows of this item are written once, with lngA as the repeat count.
            If lngA > 0 Then
                strTempArray = strArrLabels.Clone
                ReplaceValuesInArray(strTempArray, 0, iColumns - 1)
                lngQ = lngA
                strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                strOutFile = strOutFile & strNormalLABEL
                SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                strOutFile = strOutFile & strNormalLABELClosing
                ' The last item's remainder has nothing to borrow from, so its row is finished
                ' here: its own columns first, then waste labels. lngRemainder is zeroed so the
                ' fill logic is skipped. With iColumns 3 and a last iQty of 4: one full row, then
                ' a row of one label and two waste labels.
                If lngRemainder > 0 And i = UBound(PID) Then
                    strTempArray = Nothing
                    strTempArray = strArrLabels.Clone
                    ReplaceValuesInArray(strTempArray, 0, lngRemainder - 1)
                    ReplaceValuesInArray(strTempArray, lngRemainder, iColumns - 1, "Waste Label")
                    lngQ = 1
                    strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                    strOutFile = strOutFile & strNormalLABEL
                    SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                    strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                    strOutFile = strOutFile & strNormalLABELClosing
                    lngRemainder = 0
                End If
            End If

            ' Starts a shared row: this item takes columns 0 to lngRemainder-1, and lngTmp counts
            ' the columns still empty.
            If lngRemainder > 0 Then
                '************************Establish New Process
                lngTmp = iColumns - lngRemainder
                lngWasteHolded = lngTmp
                strTempArray = strArrLabels.Clone
                K = 0 : j = lngRemainder - 1
                ReplaceValuesInArray(strTempArray, K, j)
                While lngTmp > 0
                    i = i + 1
                    ' Past the last item: the last item's values are reloaded, the empty columns K
                    ' to j become waste labels, and the row prints once.
                    If i > UBound(PID) Then
                        If lngTmp > 0 Then
                            K = j + 1 : j = K + lngTmp - 1
                            strPRODUCT_OLDPRICE = OldPrice(i - 1)
                            If Not IsNothing(dblProductWeight) Then
                                strPRODUCT_WEIGHT = Format(dblProductWeight(i - 1), "###.000")
                            End If

                            SetBarcodeVariableValue(strConString, PID(i - 1), CID(i - 1), PCDID(i - 1), strUDFField1(i - 1), strUDFField2(i - 1), strUDFField3(i - 1), strUDFField4(i - 1), strUDFField5(i - 1), strUDFField6(i - 1), strUDFField7(i - 1), strUDFField8(i - 1), strUDFField9(i - 1), strUDFField10(i - 1), TempQty(i - 1))
                            ReplaceValuesInArray(strTempArray, K, j, "Waste Label")
                        End If
                        lngQ = 1
                        strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                        strOutFile = strOutFile & strNormalLABEL
                        SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                        strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                        strOutFile = strOutFile & strNormalLABELClosing
                        Exit While
                    Else
                        ' Borrows from the next item; its values are loaded before its labels are
                        ' placed in the shared row.
                        strPRODUCT_OLDPRICE = OldPrice(i)
                        If Not IsNothing(dblProductWeight) Then
                            strPRODUCT_WEIGHT = Format(dblProductWeight(i), "###.000")
                        End If

                        SetBarcodeVariableValue(strConString, PID(i), CID(i), PCDID(i), strUDFField1(i), strUDFField2(i), strUDFField3(i), strUDFField4(i), strUDFField5(i), strUDFField6(i), strUDFField7(i), strUDFField8(i), strUDFField9(i), strUDFField10(i), TempQty(i))
                        ' The next item is the last one, and its count drops by the gap. Example:
                        ' iColumns 4, a gap of 3 and a last iQty of 5. iQty becomes 2, columns 1
                        ' to 3 are filled and i steps back. The outer loop then sees 2 labels: no
                        ' full row, so the fill logic places them and pads with two waste labels.
                        If i = UBound(PID) Then
                            iQty(i) = iQty(i) - lngTmp
                            lngVval = lngTmp
                            lngTmp = lngTmp - iQty(i)

                            ' Labels remain after closing the gap, so i steps back and the outer
                            ' loop's increment brings it back to this item.
                            If iQty(i) > 0 Then
                                K = j + 1 : j = K + lngVval - 1
                                ReplaceValuesInArray(strTempArray, K, j)
                                i = i - 1
                                lngQ = 1
                                strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                strOutFile = strOutFile & strNormalLABEL
                                SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                                strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                strOutFile = strOutFile & strNormalLABELClosing
                                Exit While
                            ElseIf iQty(i) = 0 Then
                                K = j + 1 : j = K + lngVval - 1
                                ReplaceValuesInArray(strTempArray, K, j)
                                lngQ = 1
                                strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                strOutFile = strOutFile & strNormalLABEL
                                SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                                strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                strOutFile = strOutFile & strNormalLABELClosing
                                Exit While
                            Else
                                ' The last item is smaller than the gap, so iQty(i) is negative
                                ' and iQty(i) + lngVval equals its original count. With a gap of 3
                                ' and a last iQty of 1: iQty becomes -2, K = 1, and j = 1 + (-2) +
                                ' 3 - 1 = 1. Column 1 takes the item, and columns 2 and 3 become
                                ' waste.
                                K = j + 1 : j = K + iQty(i) + lngVval - 1
                                ReplaceValuesInArray(strTempArray, K, j)
                                K = j + 1 : j = iColumns - 1
                                ReplaceValuesInArray(strTempArray, K, j, "Waste Label")
                                lngQ = 1
                                strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                strOutFile = strOutFile & strNormalLABEL
                                SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                                strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                strOutFile = strOutFile & strNormalLABELClosing
                                Exit While
                            End If
                        Else
                            ' Middle item: intTemp keeps its count from before the gap is
                            ' subtracted. If it covers the gap, lngTmp becomes 0; otherwise lngTmp
                            ' shrinks by intTemp, and the loop goes on to the next item.
                            If i < UBound(PID) Then
                                Dim intTemp As Integer
                                intTemp = iQty(i)
                                iQty(i) = iQty(i) - lngTmp
                                lngVval = lngTmp
                                If iQty(i) > 0 Then
                                    lngTmp = 0
                                Else
                                    lngTmp = lngTmp - intTemp
                                End If

                                ' Enough labels are left over: the gap is filled, and i steps back
                                ' so the outer loop revisits this item with its reduced count.
                                If iQty(i) > 0 Then
                                    K = j + 1 : j = K + lngVval - 1
                                    ReplaceValuesInArray(strTempArray, K, j)
                                    i = i - 1
                                    lngQ = 1
                                    strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                    strOutFile = strOutFile & strNormalLABEL
                                    SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                                    strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                    strOutFile = strOutFile & strNormalLABELClosing
                                    Exit While
                                ElseIf iQty(i) = 0 Then
                                    K = j + 1 : j = K + lngVval - 1
                                    ReplaceValuesInArray(strTempArray, K, j)
                                    lngQ = 1
                                    strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                    strOutFile = strOutFile & strNormalLABEL
                                    SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                                    strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                    strOutFile = strOutFile & strNormalLABELClosing
                                    Exit While
                                Else
                                    ' Too few labels: all intTemp of them go into the row from
                                    ' column K, and the next pass fills on from column j + 1 with
                                    ' the following item.
                                    K = j + 1 : j = K + intTemp - 1
                                    ReplaceValuesInArray(strTempArray, K, j)
                                    If j >= iColumns - 1 Then
                                        lngQ = 1
                                        strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                        strOutFile = strOutFile & strNormalLABEL
                                        SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                                        strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                        strOutFile = strOutFile & strNormalLABELClosing
                                        i = i + 1
                                        strPRODUCT_OLDPRICE = OldPrice(i)
                                        If Not IsNothing(dblProductWeight) Then
                                            strPRODUCT_WEIGHT = Format(dblProductWeight(i), "###.000")
                                        End If
                                        SetBarcodeVariableValue(strConString, PID(i), CID(i), PCDID(i), strUDFField1(i), strUDFField2(i), strUDFField3(i), strUDFField4(i), strUDFField5(i), strUDFField6(i), strUDFField7(i), strUDFField8(i), strUDFField9(i), strUDFField10(i), TempQty(i))
                                        K = 0 : j = 0
                                        Exit While
                                    End If
                                End If
                            Else
                                Exit While
                            End If
                        End If
                    End If
                End While
            End If
            ' Advances to the next item; after a step back, this is the same item again with its
            ' reduced iQty.
            i = i + 1
        End While

        strOutFile = strOutFile & strPrinterClosing

        ' Each transaction type maps to its own code for MakePrintingFile. A value not listed here
        ' still builds the job text, but hands nothing to MakePrintingFile.
        Select Case strTransactionType 'THIS VALUE COMES FROM PROPERTIES PRINTER
            Case "Purchase"

                ''PURCHASE RECEIPT BARCODE
                clsPrint.MakePrintingFile(strPrinterComputerName, strOutFile, strPrinterName, dblSerial, "B", iNoOfCopies, "P")


            Case "PurchaseChallan"

                '*******************PURCHASE CHALLAN RECEIPT BARCODE************************
                clsPrint.MakePrintingFile(strPrinterComputerName, strOutFile, strPrinterName, dblSerial, "B", iNoOfCopies, "PC")

            Case "PurchaseOrder"
                '*******************PURCHASE ORDER RECEIPT BARCODE************************
                clsPrint.MakePrintingFile(strPrinterComputerName, strOutFile, strPrinterName, dblSerial, "B", iNoOfCopies, "PO")



            Case "OpeningStock"   '*******************OPENING STOCK RECEIPT BARCODE************************


                clsPrint.MakePrintingFile(strPrinterComputerName, strOutFile, strPrinterName, dblSerial, "B", iNoOfCopies, "OS")


            Case "StockJournal"   '*******************STOCK JOURNAL RECEIPT BARCODE************************

                clsPrint.MakePrintingFile(strPrinterComputerName, strOutFile, strPrinterName, dblSerial, "B", iNoOfCopies, "SJ")

            Case "RateChange"   '*******************RATE CHANGE RECEIPT BARCODE************************

                clsPrint.MakePrintingFile(strPrinterComputerName, strOutFile, strPrinterName, dblSerial, "B", iNoOfCopies, "RC")

            Case "SelectedBarcode"
                clsPrint.MakePrintingFile(strPrinterComputerName, strOutFile, strPrinterName, dblSerial, "B", iNoOfCopies, "SB")
        End Select

        Dim intInd As Integer = 0
        ' The format file is closed and the module state cleared, so a following call rereads the
        ' format and starts a new strOutFile.
        FileClose(intInFileNumber)
        ClearAllVariables()
        iNoOfCopies = 0

        Exit Sub
ErrHandeler:
        ' Abort clears the module state and leaves. Retry closes the format file and executes the
        ' failing statement again. Ignore closes it and continues with the statement after the one
        ' that failed.
        Select Case DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", "New Label Print" & vbCrLf & "-" & Err.Description, MessageBoxType.fusAbortRetryIgnore)
            Case fusMessageBoxResult.fusAbort
                ClearAllVariables()
                Exit Sub
            Case fusMessageBoxResult.fusRetry
                FileClose(intInFileNumber)
                Resume

            Case fusMessageBoxResult.fusIgnore
                FileClose(intInFileNumber)
                Resume Next
        End Select
    End Sub

    'END OF BARCODE SUB
    Private Sub SetLabelQuantity(ByVal lngLabelQty As Long, ByRef iQty() As Integer)
        ' Multiplies each label count by the copies-per-label setting, in place, so the caller's
        ' array changes. With lngLabelQty 2, {3, 1} becomes {6, 2}; a setting of 1 leaves the
        ' array untouched.
        Dim i As Long
        If lngLabelQty <> 1 Then
            For i = 0 To UBound(iQty)
                iQty(i) = iQty(i) * lngLabelQty
            Next
        End If
    End Sub

    ''' <summary>
    ''' Substitutes the current product fields into columns lngIndex1 to lngIndex2 of a cloned
    ''' template array. strArray is ByVal, but an array is a reference, so the caller's clone
    ''' receives the changes. A non-empty strPname first turns the fields into a waste label, and
    ''' they stay that way until SetBarcodeVariableValue reloads them.
    ''' </summary>
    Private Sub ReplaceValuesInArray(ByVal strArray() As String, ByVal lngIndex1 As Long, ByVal lngIndex2 As Long, Optional ByVal strPname As String = "")

        Dim j As Integer = 0
        If Len(strPname) > 0 Then
            strPRODUCT_NAME = strPname
            ' Same 25-character split as in SetBarcodeVariableValue. "Waste Label" is shorter than
            ' 25 characters, so its second part comes out empty.
            If strPname.Length > 25 Then
                strPRODUCT_NAME_1st_25 = strPname.Substring(0, 25)
                strPRODUCT_NAME_2nd_25 = strPname.Substring(25, strPname.Length - 25)
            Else
                strPRODUCT_NAME_1st_25 = strPname
                strPRODUCT_NAME_2nd_25 = ""
            End If

            ' Waste labels get zero-filled codes and UPCEAN values and an ID of 0000, while every
            ' text and price field is emptied.
            strPRODUCT_CODE = "00000000000"
            strPRODUCT_UPCEAN = "0000000000000"
            strPRODUCT_UPCEAN1 = "0000000000000"
            strPRODUCT_UPCEAN2 = "0000000000000"
            strPRODUCT_UPCEAN3 = "0000000000000"
            strPRODUCT_UPCEAN4 = "0000000000000"
            strPRODUCT_List2 = ""
            strPRODUCT_SALEPRICE = ""
            strPRODUCT_SRateWithTax = ""
            strPRODUCT_MRPMinusSP = ""
            strPRODUCT_Field1 = ""
            strPRODUCT_List1 = ""
            strPRODUCT_TYPE = ""
            strPRODUCT_OLDPRICE = ""
            strPRODUCT_MRP = ""
            strPRODUCT_List3 = ""
            strPRODUCT_Field2 = ""
            strPRODUCT_Field3 = ""
            strPRODUCT_MfgDate = ""
            strPRODUCT_ExpDate = ""
            str_MATRIXCAPTION1 = ""
            str_MATRIXCAPTION2 = ""
            str_MATRIXCAPTION3 = ""
            str_MATRIXCAPTION4 = ""
            str_MATRIXCAPTION5 = ""
            str_MATRIXCAPTION6 = ""
            strPRODUCT_COSTPRICE = ""
            strPRODUCT_CODEDCOSTPRICE = ""
            strPRODUCT_WEIGHT = ""
            strPRODUCT_TOTALAMOUNT = ""
            strPRODUCT_ID = "0000"
            strPRODUCT_SALEPRICEWITHOUTDECIMAL = ""
            strPRODUCT_CODEDSALEPRICE = ""
            strPRODUCT_ALTERNATEUNITNAME = ""
            strPRODUCT_STOCKUNITNAME = ""
            strPRODUCT_UDFFIELD1 = ""
            strPRODUCT_UDFFIELD2 = ""
            strPRODUCT_UDFFIELD3 = ""
            strPRODUCT_UDFFIELD4 = ""
            strPRODUCT_UDFFIELD5 = ""
            strPRODUCT_UDFFIELD6 = ""
            strPRODUCT_UDFFIELD7 = ""
            strPRODUCT_UDFFIELD8 = ""
            strPRODUCT_UDFFIELD9 = ""
            strPRODUCT_UDFFIELD10 = ""

            str_UDFFIELD1 = ""
            str_UDFFIELD2 = ""
            str_UDFFIELD3 = ""
            str_UDFFIELD4 = ""
            str_UDFFIELD5 = ""
            str_UDFFIELD6 = ""
            str_UDFFIELD7 = ""
            str_UDFFIELD8 = ""
            str_UDFFIELD9 = ""
            str_UDFFIELD10 = ""

            strITEM_QUANTITY = ""
        End If
        ' Every token is replaced in each column of the range. Columns outside the range keep
        ' their placeholders until another call fills them.
        For j = lngIndex1 To lngIndex2
            strArray(j) = Replace(strArray(j), strProductName, strPRODUCT_NAME)
            strArray(j) = Replace(strArray(j), strProductName1st25, strPRODUCT_NAME_1st_25)
            strArray(j) = Replace(strArray(j), strProductName2nd25, strPRODUCT_NAME_2nd_25)

            strArray(j) = Replace(strArray(j), strProductCode, strPRODUCT_CODE)

            ' UPCEAN values whose trimmed length is 0 to 4, 8 or 11 are replaced by the product
            ' code. The module field itself is overwritten, so the replacement holds for later
            ' columns until the next product load.
            If Len(Trim(strPRODUCT_UPCEAN)) <= 4 Or Len(Trim(strPRODUCT_UPCEAN)) = 8 Or Len(Trim(strPRODUCT_UPCEAN)) = 11 Then
                strPRODUCT_UPCEAN = strPRODUCT_CODE
            End If
            If Len(Trim(strPRODUCT_UPCEAN1)) <= 4 Or Len(Trim(strPRODUCT_UPCEAN1)) = 8 Or Len(Trim(strPRODUCT_UPCEAN1)) = 11 Then
                strPRODUCT_UPCEAN1 = strPRODUCT_CODE
            End If
            If Len(Trim(strPRODUCT_UPCEAN2)) <= 4 Or Len(Trim(strPRODUCT_UPCEAN2)) = 8 Or Len(Trim(strPRODUCT_UPCEAN2)) = 11 Then
                strPRODUCT_UPCEAN2 = strPRODUCT_CODE
            End If
            If Len(Trim(strPRODUCT_UPCEAN3)) <= 4 Or Len(Trim(strPRODUCT_UPCEAN3)) = 8 Or Len(Trim(strPRODUCT_UPCEAN3)) = 11 Then
                strPRODUCT_UPCEAN3 = strPRODUCT_CODE
            End If
            If Len(Trim(strPRODUCT_UPCEAN4)) <= 4 Or Len(Trim(strPRODUCT_UPCEAN4)) = 8 Or Len(Trim(strPRODUCT_UPCEAN4)) = 11 Then
                strPRODUCT_UPCEAN4 = strPRODUCT_CODE
            End If

            strArray(j) = Replace(strArray(j), strProductUPCEAN, strPRODUCT_UPCEAN)
            strArray(j) = Replace(strArray(j), strProductUPCEAN1, strPRODUCT_UPCEAN1)
            strArray(j) = Replace(strArray(j), strProductUPCEAN2, strPRODUCT_UPCEAN2)
            strArray(j) = Replace(strArray(j), strProductUPCEAN3, strPRODUCT_UPCEAN3)
            strArray(j) = Replace(strArray(j), strProductUPCEAN4, strPRODUCT_UPCEAN4)

            strArray(j) = Replace(strArray(j), strProductList1, strPRODUCT_List1)
            strArray(j) = Replace(strArray(j), strProductList2, strPRODUCT_List2)
            strArray(j) = Replace(strArray(j), strProductList3, strPRODUCT_List3)

            strArray(j) = Replace(strArray(j), strProductField1, strPRODUCT_Field1)
            strArray(j) = Replace(strArray(j), strProductField2, strPRODUCT_Field2)
            strArray(j) = Replace(strArray(j), strProductField3, strPRODUCT_Field3)

            strArray(j) = Replace(strArray(j), strProductMfgDate, strPRODUCT_MfgDate)
            strArray(j) = Replace(strArray(j), strProductExpDate, strPRODUCT_ExpDate)

            strArray(j) = Replace(strArray(j), strMatrixCaption1, str_MATRIXCAPTION1)
            strArray(j) = Replace(strArray(j), strMatrixCaption2, str_MATRIXCAPTION2)
            strArray(j) = Replace(strArray(j), strMatrixCaption3, str_MATRIXCAPTION3)
            strArray(j) = Replace(strArray(j), strMatrixCaption4, str_MATRIXCAPTION4)
            strArray(j) = Replace(strArray(j), strMatrixCaption5, str_MATRIXCAPTION5)
            strArray(j) = Replace(strArray(j), strMatrixCaption6, str_MATRIXCAPTION6)

            strArray(j) = Replace(strArray(j), strProductSalePrice, strPRODUCT_SALEPRICE)
            strArray(j) = Replace(strArray(j), strSRateWithTax, strPRODUCT_SRateWithTax)
            strArray(j) = Replace(strArray(j), strProductMRPMinusSP, strPRODUCT_MRPMinusSP)
            strArray(j) = Replace(strArray(j), strProductType, strPRODUCT_TYPE)
            strArray(j) = Replace(strArray(j), strProductOldPrice, strPRODUCT_OLDPRICE)

            strArray(j) = Replace(strArray(j), strProductMRP, strPRODUCT_MRP)

            strArray(j) = Replace(strArray(j), strProductCostPrice, strPRODUCT_COSTPRICE)
            strArray(j) = Replace(strArray(j), strProductCodedCostPrice, strPRODUCT_CODEDCOSTPRICE)
            strArray(j) = Replace(strArray(j), strCurrentMonth, strCURRENT_MONTH)
            strArray(j) = Replace(strArray(j), strCurrentYear, strCURRENT_YEAR)
            strArray(j) = Replace(strArray(j), strCurrentDay, strCURRENT_DAY)

            strArray(j) = Replace(strArray(j), strCodedCurrentMonth, strCODED_CURRENT_MONTH)
            strArray(j) = Replace(strArray(j), strCodedCurrentYear, strCODED_CURRENT_YEAR)
            strArray(j) = Replace(strArray(j), strCodedCurrentDay, strCODED_CURRENT_DAY)

            ' An empty memo ID or item quantity still removes its token, leaving nothing in its
            ' place.
            If strTRANSACTION_MEMOID <> "" Then
                strArray(j) = Replace(strArray(j), strTransactionMemoID, strTRANSACTION_MEMOID)
            Else
                strArray(j) = Replace(strArray(j), strTransactionMemoID, "")
            End If

            If strITEM_QUANTITY <> "" Then
                strArray(j) = Replace(strArray(j), strItemQuantity, strITEM_QUANTITY)
            Else
                strArray(j) = Replace(strArray(j), strItemQuantity, "")
            End If


            strArray(j) = Replace(strArray(j), strTransactionSupplierCode, strTRANSACTION_SUPPLIERCODE)

            strArray(j) = Replace(strArray(j), strProductWeight, strPRODUCT_WEIGHT)
            ' Recomputed for every column from the formatted sale-price and weight texts. Val
            ' reads each text from its start up to the first character it cannot use in a number.
            strPRODUCT_TOTALAMOUNT = Val(strPRODUCT_SALEPRICE) * Val(strPRODUCT_WEIGHT)
            strArray(j) = Replace(strArray(j), strProductTotalAmount, strPRODUCT_TOTALAMOUNT)
            strArray(j) = Replace(strArray(j), strProductID, strPRODUCT_ID)
            strArray(j) = Replace(strArray(j), strSalePriceWithoutDecimal, strPRODUCT_SALEPRICEWITHOUTDECIMAL)
            strArray(j) = Replace(strArray(j), strProductCodedSalePrice, strPRODUCT_CODEDSALEPRICE)
            strArray(j) = Replace(strArray(j), strUserDefinedCode, strPRODUCT_USERDEFINEDCODE)
            strArray(j) = Replace(strArray(j), strAlternateUnitName, strPRODUCT_ALTERNATEUNITNAME)
            strArray(j) = Replace(strArray(j), strStockUnitName, strPRODUCT_STOCKUNITNAME)
            strArray(j) = Replace(strArray(j), strPMField1, strPRODUCT_UDFFIELD1)
            strArray(j) = Replace(strArray(j), strPMField2, strPRODUCT_UDFFIELD2)
            strArray(j) = Replace(strArray(j), strPMField3, strPRODUCT_UDFFIELD3)
            strArray(j) = Replace(strArray(j), strPMField4, strPRODUCT_UDFFIELD4)
            strArray(j) = Replace(strArray(j), strPMField5, strPRODUCT_UDFFIELD5)
            strArray(j) = Replace(strArray(j), strPMField6, strPRODUCT_UDFFIELD6)
            strArray(j) = Replace(strArray(j), strPMField7, strPRODUCT_UDFFIELD7)
            strArray(j) = Replace(strArray(j), strPMField8, strPRODUCT_UDFFIELD8)
            strArray(j) = Replace(strArray(j), strPMField9, strPRODUCT_UDFFIELD9)
            strArray(j) = Replace(strArray(j), strPMField10, strPRODUCT_UDFFIELD10)

            strArray(j) = Replace(strArray(j), strUDFField1, str_UDFFIELD1)
            strArray(j) = Replace(strArray(j), strUDFField2, str_UDFFIELD2)
            strArray(j) = Replace(strArray(j), strUDFField3, str_UDFFIELD3)
            strArray(j) = Replace(strArray(j), strUDFField4, str_UDFFIELD4)
            strArray(j) = Replace(strArray(j), strUDFField5, str_UDFFIELD5)
            strArray(j) = Replace(strArray(j), strUDFField6, str_UDFFIELD6)
            strArray(j) = Replace(strArray(j), strUDFField7, str_UDFFIELD7)
            strArray(j) = Replace(strArray(j), strUDFField8, str_UDFFIELD8)
            strArray(j) = Replace(strArray(j), strUDFField9, str_UDFFIELD9)
            strArray(j) = Replace(strArray(j), strUDFField10, str_UDFFIELD10)

            strArray(j) = Replace(strArray(j), strDepartment, str_Department)
            strArray(j) = Replace(strArray(j), strGroup, str_Group)
            strArray(j) = Replace(strArray(j), strSubGroup, str_SubGroup)

            strArray(j) = Replace(strArray(j), strBrand, str_Brand)
            strArray(j) = Replace(strArray(j), strBarcodeRatio, str_BarcodeRatio)
        Next

    End Sub

    ''' <summary>
    ''' Food-tag counterpart of ReplaceValuesInArray. A non-empty strPname blanks every food-tag
    ''' field (the text itself is not written anywhere), then the tokens in columns lngIndex1 to
    ''' lngIndex2 are replaced with the current values.
    ''' </summary>
    Private Sub ReplaceValuesInArrayFoodTag(ByVal strArray() As String, ByVal lngIndex1 As Long, ByVal lngIndex2 As Long, Optional ByVal strPname As String = "")

        Dim j As Integer = 0
        If Len(strPname) > 0 Then
            strFT_HDSerial = ""
            strFT_ServiceMode = ""
            strFT_Mode = ""
            strFT_Table = ""
            strFT_ProductName = ""
            strFT_Quantity = ""
            strFT_Unit = ""
            strFT_PrintName = ""
            strFT_PrintNameOther = ""
            strFT_ProductID = ""
            strFT_Modifier1 = ""
            strFT_Modifier2 = ""
            strFT_Modifier3 = ""
            strFT_Modifier4 = ""
            strFT_Modifier5 = ""
            strFT_Modifier6 = ""
            strFT_Modifier7 = ""
            strFT_Modifier8 = ""
            strFT_Modifier9 = ""
            strFT_Modifier10 = ""
            strFT_ModifierQty1 = ""
            strFT_ModifierQty2 = ""
            strFT_ModifierQty3 = ""
            strFT_ModifierQty4 = ""
            strFT_ModifierQty5 = ""
            strFT_ModifierQty6 = ""
            strFT_ModifierQty7 = ""
            strFT_ModifierQty8 = ""
            strFT_ModifierQty9 = ""
            strFT_ModifierQty10 = ""
            strFT_FQ1 = ""
            strFT_FQ2 = ""
            strFT_FQ3 = ""
            strFT_FQ4 = ""
            strFT_FQ5 = ""
            strFT_FQ6 = ""
            strFT_FQ7 = ""
            strFT_FQ8 = ""
            strFT_FQ9 = ""
            strFT_FQ10 = ""
            strFT_FQQty1 = ""
            strFT_FQQty2 = ""
            strFT_FQQty3 = ""
            strFT_FQQty4 = ""
            strFT_FQQty5 = ""
            strFT_FQQty6 = ""
            strFT_FQQty7 = ""
            strFT_FQQty8 = ""
            strFT_FQQty9 = ""
            strFT_FQQty10 = ""
            strFT_Remarks = ""
            strFT_Date = ""
            strFT_Time = ""
            strFT_User = ""
            strFT_MemoID = ""
        End If
        For j = lngIndex1 To lngIndex2
            strArray(j) = Replace(strArray(j), strFTHDSerial, strFT_HDSerial)
            strArray(j) = Replace(strArray(j), strFTServiceMode, strFT_ServiceMode)
            strArray(j) = Replace(strArray(j), strFTMode, strFT_Mode)
            strArray(j) = Replace(strArray(j), strFTTable, strFT_Table)
            strArray(j) = Replace(strArray(j), strFTProductName, strFT_ProductName)
            strArray(j) = Replace(strArray(j), strFTQuantity, strFT_Quantity)
            strArray(j) = Replace(strArray(j), strFTUnit, strFT_Unit)
            strArray(j) = Replace(strArray(j), strFTPrintName, strFT_PrintName)
            strArray(j) = Replace(strArray(j), strFTPrintNameOther, strFT_PrintNameOther)
            strArray(j) = Replace(strArray(j), strFTProductID, strFT_ProductID)
            strArray(j) = Replace(strArray(j), strFTModifier1, strFT_Modifier1)
            strArray(j) = Replace(strArray(j), strFTModifier2, strFT_Modifier2)
            strArray(j) = Replace(strArray(j), strFTModifier3, strFT_Modifier3)
            strArray(j) = Replace(strArray(j), strFTModifier4, strFT_Modifier4)
            strArray(j) = Replace(strArray(j), strFTModifier5, strFT_Modifier5)

            strArray(j) = Replace(strArray(j), strFTModifier6, strFT_Modifier6)
            strArray(j) = Replace(strArray(j), strFTModifier7, strFT_Modifier7)
            strArray(j) = Replace(strArray(j), strFTModifier8, strFT_Modifier8)
            strArray(j) = Replace(strArray(j), strFTModifier9, strFT_Modifier9)
            strArray(j) = Replace(strArray(j), strFTModifier10, strFT_Modifier10)

            strArray(j) = Replace(strArray(j), strFTModifierQty1, strFT_ModifierQty1)
            strArray(j) = Replace(strArray(j), strFTModifierQty2, strFT_ModifierQty2)
            strArray(j) = Replace(strArray(j), strFTModifierQty3, strFT_ModifierQty3)
            strArray(j) = Replace(strArray(j), strFTModifierQty4, strFT_ModifierQty4)
            strArray(j) = Replace(strArray(j), strFTModifierQty5, strFT_ModifierQty5)

            strArray(j) = Replace(strArray(j), strFTModifierQty6, strFT_ModifierQty6)
            strArray(j) = Replace(strArray(j), strFTModifierQty7, strFT_ModifierQty7)
            strArray(j) = Replace(strArray(j), strFTModifierQty8, strFT_ModifierQty8)
            strArray(j) = Replace(strArray(j), strFTModifierQty9, strFT_ModifierQty9)
            strArray(j) = Replace(strArray(j), strFTModifierQty10, strFT_ModifierQty10)

            strArray(j) = Replace(strArray(j), strFTFQ1, strFT_FQ1)
            strArray(j) = Replace(strArray(j), strFTFQ2, strFT_FQ2)
            strArray(j) = Replace(strArray(j), strFTFQ3, strFT_FQ3)
            strArray(j) = Replace(strArray(j), strFTFQ4, strFT_FQ4)
            strArray(j) = Replace(strArray(j), strFTFQ5, strFT_FQ5)

            strArray(j) = Replace(strArray(j), strFTFQ6, strFT_FQ6)
            strArray(j) = Replace(strArray(j), strFTFQ7, strFT_FQ7)
            strArray(j) = Replace(strArray(j), strFTFQ8, strFT_FQ8)
            strArray(j) = Replace(strArray(j), strFTFQ9, strFT_FQ9)
            strArray(j) = Replace(strArray(j), strFTFQ10, strFT_FQ10)


            strArray(j) = Replace(strArray(j), strFTFQQty1, strFT_FQQty1)
            strArray(j) = Replace(strArray(j), strFTFQQty2, strFT_FQQty2)
            strArray(j) = Replace(strArray(j), strFTFQQty3, strFT_FQQty3)
            strArray(j) = Replace(strArray(j), strFTFQQty4, strFT_FQQty4)
            strArray(j) = Replace(strArray(j), strFTFQQty5, strFT_FQQty5)

            strArray(j) = Replace(strArray(j), strFTFQQty6, strFT_FQQty6)
            strArray(j) = Replace(strArray(j), strFTFQQty7, strFT_FQQty7)
            strArray(j) = Replace(strArray(j), strFTFQQty8, strFT_FQQty8)
            strArray(j) = Replace(strArray(j), strFTFQQty9, strFT_FQQty9)
            strArray(j) = Replace(strArray(j), strFTFQQty10, strFT_FQQty10)


            strArray(j) = Replace(strArray(j), strFTItemRemarks, strFT_Remarks)
            strArray(j) = Replace(strArray(j), strFTDate, strFT_Date)
            strArray(j) = Replace(strArray(j), strFTTime, strFT_Time)
            strArray(j) = Replace(strArray(j), strFTUser, strFT_User)
            strArray(j) = Replace(strArray(j), strFTMemoID, strFT_MemoID)
        Next
    End Sub
    ''' <summary>
    ''' Resets the format-file state and the job text between runs. Product, customer, purchase and
    ''' food-tag values, the printer and computer names, and the format file name are left as they
    ''' are.
    ''' </summary>
    Private Sub ClearAllVariables()

        strPrinterInitialize = ""
        strLabelInitialize = ""
        strLabelClosing = ""
        strPrinterClosing = ""

        iColumns = 0
        lngLabelsCopyQty = 0

        ' Leaves strArrLabels with one empty slot; ReadBarocodeFormatFile resizes it when it
        ' reaches the page-labels block.
        ReDim strArrLabels(0)
        strArrLabels(0) = ""

        strInFile = ""
        strOutFile = ""
        intInFileNumber = 0
        intOutFileNumber = 0

        strPrinterPortName = ""

        strLabelReplacateCommand = ""

        strPrinterPortName = ""

    End Sub

    ''' <summary>
    ''' Appends arrTemp(iFrom) through arrTemp(iTo) to strOutFile in column order. Each template
    ''' already ends in vbCrLf, added when the format file was read.
    ''' </summary>
    Private Sub SendDataFromArrayIntoFile(ByRef arrTemp() As String, ByVal iFrom As Integer, ByVal iTo As Integer)
        Dim i As Integer
        For i = iFrom To iTo
            strOutFile = strOutFile & arrTemp(i)
        Next
    End Sub

    ''' <summary>
    ''' Opens the format file, finds the section for barFormat, and loads that section's command
    ''' blocks, templates and page settings into module fields. Returns 1 when the section was
    ''' found, or 0 after showing a message when it was not.
    ''' </summary>
    Private Function InitiaLizeBarcodeCommands(ByVal iMatrixNumber As Integer, Optional ByVal barFormat As Barcode_Format = Barcode_Format.Barcode_Product) As Long

        Dim lngLineNumber As Long
        Dim lngValue As Long
        Dim strFolderPath As String
        Dim strTemp As String
        Dim strPosi As String = ""
        lngLineNumber = 0 : strTemp = "" : lngValue = 0
        Dim clsPrint As New Printing

        ' The path is formed by plain concatenation, so Printing.ServerLocation must end with a
        ' path separator for FormatFiles to land below it.
        strFolderPath = Printing.ServerLocation & "FormatFiles\"

        strInFile = strFolderPath & strBCFormatFile

        ' A handle left from an earlier read, such as a run that returned 0 before closing, is
        ' closed before a new handle is taken from FreeFile.
        If intInFileNumber > 0 Then
            FileClose(intInFileNumber)
        End If

        intInFileNumber = FreeFile()
        ' Opened for sequential input with read access; LineInput and EOF in the helpers below all
        ' use this handle.
        FileOpen(intInFileNumber, strInFile, OpenMode.Input, OpenAccess.Read)

        ' Date tokens use the workstation clock at the moment the format is read. The coded date
        ' tokens come from the database server's date in the product query.
        strCURRENT_MONTH = PadCharacter(Format(Date.Now, "MM"), 2, " ", FillDirection.FillAtLeft)
        strCURRENT_YEAR = PadCharacter(Format(Date.Now, "yyyy"), 2, " ", FillDirection.FillAtLeft)
        strCURRENT_DAY = PadCharacter(Format(Date.Now, "dd"), 2, " ", FillDirection.FillAtLeft)

        ' Taken once here, so every label in this run carries the same memo ID.
        strTRANSACTION_MEMOID = GLOBAL_strMemoIDAnalysis


        ' Each case looks for its start marker and reads up to its end marker. A missing start
        ' marker shows "Format Not Found" and returns 0, with the file still open.
        Select Case barFormat
            Case Barcode_Format.Barcode_Product
                lngLineNumber = FindStartingInBarcodeFile(Const_StartProductBarcodeIni)
                If lngLineNumber <> 0 Then
                    ReadBarocodeFormatFile(Const_EndProductBarcodeIni)
                Else
                    DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", "Format Not Found", MessageBoxType.fusOKOnly)
                    Return 0
                End If

            Case Barcode_Format.Barcode_Purchase

                lngLineNumber = FindStartingInBarcodeFile(Const_StartPurchaseBarcodeIni)
                If lngLineNumber <> 0 Then
                    ReadBarocodeFormatFile(Const_EndPurchaseBarcodeIni)
                Else
                    DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", "Format Not Found", MessageBoxType.fusOKOnly)
                    Return 0
                End If

            Case Barcode_Format.Barcode_CRM
                '*************************CUSTOMER BARCODE
                lngLineNumber = FindStartingInBarcodeFile(Const_StartCRMBarcodeIni)
                If lngLineNumber <> 0 Then
                    ReadBarocodeFormatFile(Const_EndCRMBarcodeIni)
                Else
                    DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", "Format Not Found", MessageBoxType.fusOKOnly)
                    Return 0
                End If


            Case Barcode_Format.Barcode_FoodTag
                '*************************FOOD TAG BARCODE
                lngLineNumber = FindStartingInBarcodeFile(Const_StartFTBarcodeIni)
                If lngLineNumber <> 0 Then
                    ReadBarocodeFormatFile(Const_EndFTBarcodeIni)
                Else
                    DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", "Format Not Found", MessageBoxType.fusOKOnly)
                    Return 0
                End If

        End Select

        ' Closed once the section has been read; the return value is FindStartingInBarcodeFile's
        ' result of 1.
        FileClose(intInFileNumber)

        lngValue = lngLineNumber
        InitiaLizeBarcodeCommands = lngValue


    End Function


    ''' <summary>
    ''' Reads lines from the current position until one equals strStartLoop exactly, after comment
    ''' lines have been blanked, or the file ends. Returns 1 only when reading stopped before end of
    ''' file, so at least one line must follow the marker; the section's own content and end marker
    ''' provide it.
    ''' </summary>
    Private Function FindStartingInBarcodeFile(ByVal strStartLoop As String) As Long
        Dim j As Long
        Dim strTemp As String
        strTemp = "" : j = 0

        ' Stops on the first exact match, leaving the file positioned just after the marker for
        ' ReadBarocodeFormatFile.
        While Not EOF(intInFileNumber) And strTemp <> strStartLoop
            strTemp = LineInput(intInFileNumber)
            strTemp = CheckSpecialCharaterInLine(strTemp)
        End While

        ' EOF after the loop means the marker was not seen before the last line, so 0 is returned.
        If EOF(intInFileNumber) Then
            j = 0
        Else
            j = 1
        End If
        FindStartingInBarcodeFile = j
    End Function

    ''' <summary>
    ''' Consumes lines up to strEndLoop, sending each recognised block marker to a loop that
    ''' collects lines up to that block's end marker. LineInput past the end of the file raises an
    ''' error, so a section whose END marker is absent stops with an error instead of returning.
    ''' </summary>
    Private Sub ReadBarocodeFormatFile(ByVal strEndLoop As String)
        Dim lngArrIndex As Long
        Dim lngNumber As Long
        Dim strTempLabel As String
        Dim strLineRead As String = ""
        lngArrIndex = 0
        strTempLabel = ""
        lngNumber = 0

        Dim strLabels As String
        strLabels = CStr(0)
        ' strLineRead starts empty, so the loop body runs at least once; lines that match no block
        ' marker are skipped.
        While strLineRead <> strEndLoop

            strLineRead = LineInput(intInFileNumber)
            strLineRead = CheckSpecialCharaterInLine(strLineRead)

            Select Case strLineRead

                Case Const_StartPrinterIni
                    strLineRead = LineInput(intInFileNumber)
                    ' Only the first line of this block, and of the label-initialize block, is
                    ' trimmed. Later lines keep their spacing, and a comment line becomes an empty
                    ' line followed by vbCrLf.
                    strLineRead = Trim(CheckSpecialCharaterInLine(strLineRead))
                    While (strLineRead <> Const_EndPrinterIni)
                        strPrinterInitialize = strPrinterInitialize & strLineRead & vbCrLf
                        strLineRead = LineInput(intInFileNumber)
                        strLineRead = CheckSpecialCharaterInLine(strLineRead)
                    End While

                Case Const_StartLabelIni
                    strLineRead = LineInput(intInFileNumber)
                    strLineRead = Trim(CheckSpecialCharaterInLine(strLineRead))
                    While (strLineRead <> Const_EndLabelIni)
                        strLabelInitialize = strLabelInitialize & strLineRead & vbCrLf
                        strLineRead = LineInput(intInFileNumber)
                        strLineRead = CheckSpecialCharaterInLine(strLineRead)
                    End While
                    '*************LABEL REPLACATE COMMAND
                Case Const_StartReplacateCommand
                    strLineRead = LineInput(intInFileNumber)
                    strLineRead = Trim(CheckSpecialCharaterInLine(strLineRead))
                    While (strLineRead <> Const_EndReplacateCommand)
                        strLabelReplacateCommand = strLabelReplacateCommand & strLineRead & vbCrLf
                        strLineRead = LineInput(intInFileNumber)
                        strLineRead = CheckSpecialCharaterInLine(strLineRead)
                    End While

                ' Template lines are kept exactly as read, leading spaces included, and are joined
                ' with vbCrLf into one string per label block.
                Case Const_StartLabel
                    strLineRead = LineInput(intInFileNumber)
                    strLineRead = CheckSpecialCharaterInLine(strLineRead)
                    While (strLineRead <> Const_EndLabel)
                        strTempLabel = strTempLabel & strLineRead & vbCrLf
                        strLineRead = LineInput(intInFileNumber)
                        strLineRead = CheckSpecialCharaterInLine(strLineRead)
                    End While
                    ' Each label block fills the next column slot. More blocks than iColumns
                    ' raises an index error, and blocks read before the page-labels block are lost
                    ' when that block's ReDim reallocates the array.
                    strArrLabels(lngArrIndex) = strTempLabel
                    lngArrIndex = lngArrIndex + 1
                    strTempLabel = ""

                Case Const_StartLabelClosing
                    strLineRead = LineInput(intInFileNumber)
                    strLineRead = CheckSpecialCharaterInLine(strLineRead)
                    While (strLineRead <> Const_EndLabelClosing)
                        strLabelClosing = strLabelClosing & strLineRead & vbCrLf
                        strLineRead = LineInput(intInFileNumber)
                        strLineRead = CheckSpecialCharaterInLine(strLineRead)
                    End While

                Case Const_StartPrinterClosing
                    strLineRead = LineInput(intInFileNumber)
                    strLineRead = CheckSpecialCharaterInLine(strLineRead)
                    While (strLineRead <> Const_EndPrinterClosing)
                        strPrinterClosing = strPrinterClosing & strLineRead & vbCrLf
                        strLineRead = LineInput(intInFileNumber)
                        strLineRead = CheckSpecialCharaterInLine(strLineRead)
                    End While

                ' The page-settings block must come before the label blocks in the section,
                ' because the ReDim at its end discards the array's contents.
                Case Const_StartPageLabels
                    strLineRead = LineInput(intInFileNumber)
                    strLineRead = CheckSpecialCharaterInLine(strLineRead)
                    While strLineRead <> Const_EndPageLabels
                        ' "PAGELABELSQTY=3" sets iColumns to 3 and "LABELCOPYQTY=2" sets the copy
                        ' count to 2; any other key is ignored.
                        If InStr(1, strLineRead, "=") > 0 Then
                            lngNumber = InStr(1, strLineRead, "=")
                            strLabels = UCase(Trim(Mid$(strLineRead, 1, lngNumber - 1)))
                            Select Case strLabels
                                Case Const_PageLabelsQty
                                    iColumns = Val(Trim(Mid$(strLineRead, lngNumber + 1)))
                                Case Const_LabelsCopyQty
                                    lngLabelsCopyQty = Val(Trim(Mid$(strLineRead, lngNumber + 1)))
                            End Select
                        Else
                            ' A line without "=" is read by Val as the column count. A bare "3"
                            ' sets 3 columns, while a blank line or a line that starts with text
                            ' sets 0.
                            iColumns = Val(strLineRead)
                        End If
                        strLineRead = LineInput(intInFileNumber)
                    End While
                    ' Sizes the template array to iColumns slots, indices 0 to iColumns - 1,
                    ' discarding anything stored earlier.
                    ReDim strArrLabels(iColumns - 1)

            End Select

        End While

    End Sub

    ''' <summary>
    ''' Returns an empty string for a line whose first character is strFindCharacter, and the line
    ''' unchanged otherwise. A comment mark after leading spaces is not recognised.
    ''' </summary>
    Public Function CheckSpecialCharaterInLine(ByVal strTemp As String, Optional ByVal strFindCharacter As String = ";") As String
        Dim strTempLocal As String
        strTempLocal = IIf(Left$(strTemp, 1) = strFindCharacter, "", strTemp)
        CheckSpecialCharaterInLine = strTempLocal
    End Function

    ''' <summary>
    ''' Looks up the barcode printer attached to StationName by joining BarcodePrinterMaster,
    ''' StationMaster and FormatMaster, with apostrophes in the station name doubled. On a hit, it
    ''' sets iNoOfCopies to 1 and copies the first row into the printer fields. With no hit, it
    ''' shows a message and leaves those fields as they were.
    ''' </summary>
    Public Sub InitFusionPrinterVariables(ByVal strConString As String, ByVal StationName As String, ByVal fusPrinterType As FusionPrinterType, Optional ByVal iRateChange As Long = 0, Optional ByVal strFileName As String = "")
        Dim ds As DataSet = Nothing
        Dim strQuery As String = ""


        Select Case fusPrinterType
            Case FusionPrinterType.FusionBarcode
                '**************************LIVE
                strQuery = "Select FM.FormatType As PortName, SM.StationName, BC.BCPrinterName, BC.FileName From ((Select * From BarcodePrinterMaster Where BCPrinterID In (Select BCPrinterID From StationMaster Where StationName=N'" & Replace(StationName, "'", "''") & "')) As BC Inner Join StationMaster As SM On BC.StationID=SM.stationID) Inner Join FormatMaster As FM On BC.PortID=FM.FormatID"

                ' clsDataAccess.ExecuteDataSet runs the lookup; only table 0 of the result is
                ' read.
                ds = clsDataAccess.ExecuteDataSet(strConString, strQuery)

                If ds.Tables(0).Rows.Count > 0 Then
                    iNoOfCopies = 1
                    If strFileName <> "" Then
                        InitBarcodePrinter(ds, iRateChange, strFileName)
                    Else
                        InitBarcodePrinter(ds, iRateChange)
                    End If
                Else
                    DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", "No Barcode Printer Found" & vbCrLf & "Create Printer From Printer Configuration AND attach it with station from station setup", MessageBoxType.fusOKOnly)
                End If
        End Select
        ds = Nothing
    End Sub

    ''' <summary>
    ''' Copies port, station and printer name from the first row; any further matching rows are
    ''' ignored. A non-empty strFile replaces the FileName column as the format file.
    ''' </summary>
    Private Sub InitBarcodePrinter(ByRef rsT As DataSet, ByVal iRateChange As Long, Optional ByVal strFile As String = "")
        Dim tbTemp As DataTable

        tbTemp = rsT.Tables(0)

        strPrinterPortName = tbTemp.Rows(0).Item("PortName")   '"NPRNT"_____"LPT1____"COM1_TXT_____"USB1"
        strPrinterComputerName = tbTemp.Rows(0).Item("StationName")    'Station NAME
        strPrinterName = tbTemp.Rows(0).Item("BCPrinterName")
        If strFile <> "" Then
            strBCFormatFile = strFile
        Else
            strBCFormatFile = tbTemp.Rows(0).Item("FileName") 'Name of the Barcode file
        End If

        tbTemp = Nothing
    End Sub

    ''' <summary>
    ''' Returns a SQL expression, not a value: strFieldName wrapped in nested REPLACE calls that map
    ''' each digit and the decimal point to code characters from GetOptionData. It works in two
    ''' passes. Digits first become the placeholders ! @ # $ % ^ &amp; * ( ) and "." becomes ~; then
    ''' each placeholder becomes its configured code, so a code that is itself a digit is not
    ''' replaced again by a later digit step.
    ''' </summary>
    Public Function GetCodedNumber(ByVal strconstring As String, ByVal strFieldName As String) As String
        Dim strOptionTypeID As String
        Dim strOptionData As String

        strOptionTypeID = ReturnIDDesc(strconstring, "OptionChild", "OptionData", "OptionTypeID", "145", True)
        strOptionData = GetOptionData(strOptionTypeID.ToString, OptionID.One, False)
        ' Example: the value 12.5 first becomes !@~%, and then each placeholder is replaced by the
        ' configured code for 1, 2, the decimal point and 5. A configured code equal to a
        ' placeholder handled later in the chain is translated a second time; codes that avoid
        ' those symbols come through unchanged.
        GetCodedNumber = "REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(" & strFieldName & ", '1', '!'), '2', '@'), '3', '#'), '4', '$'), '5', '%'), '6', '^'), '7', '&'), '8', '*'), '9', '('), '0', ')'), '.', '~'), '!', '" & GetOptionData(strOptionTypeID, OptionID.One, False) & "'), '@', '" & GetOptionData(strOptionTypeID, OptionID.Two, False) & "'), '#', '" & GetOptionData(strOptionTypeID, OptionID.Three, False) & "'), '$', '" & GetOptionData(strOptionTypeID, OptionID.Four, False) & "'), '%', '" & GetOptionData(strOptionTypeID, OptionID.Five, False) & "'), '^', '" & GetOptionData(strOptionTypeID, OptionID.Six, False) & "'), '&', '" & GetOptionData(strOptionTypeID, OptionID.Seven, False) & "'), '*', '" & GetOptionData(strOptionTypeID, OptionID.Eight, False) & "'), '(', '" & GetOptionData(strOptionTypeID, OptionID.Nine, False) & "'), ')', '" & GetOptionData(strOptionTypeID, OptionID.Zero, False) & "'), '~', '" & GetOptionData(strOptionTypeID, OptionID.Decimal, False) & "') "
    End Function

    ''' <summary>
    ''' Copies the food-tag columns of one DataTable row into the module fields by column name. Each
    ''' column must exist and hold a non-null value, because a missing column, or a DBNull converted
    ''' to String, raises an error.
    ''' </summary>
    Private Sub SetBarcodeValueInFoodTag(ByVal dtRow As DataRow)

        strFT_HDSerial = dtRow("HDSerial")
        strFT_ServiceMode = dtRow("ServiceMode")
        strFT_Mode = dtRow("Mode")
        strFT_Table = dtRow("Table")
        strFT_ProductName = dtRow("ProductName")
        strFT_Quantity = dtRow("Quantity")
        strFT_Unit = dtRow("Unit")
        strFT_PrintName = dtRow("PrintName")
        strFT_PrintNameOther = dtRow("PrintNameOther")
        strFT_ProductID = dtRow("ProductID")
        strFT_Modifier1 = dtRow("Modifier1")
        strFT_Modifier2 = dtRow("Modifier2")
        strFT_Modifier3 = dtRow("Modifier3")
        strFT_Modifier4 = dtRow("Modifier4")
        strFT_Modifier5 = dtRow("Modifier5")
        strFT_Modifier6 = dtRow("Modifier6")
        strFT_Modifier7 = dtRow("Modifier7")
        strFT_Modifier8 = dtRow("Modifier8")
        strFT_Modifier9 = dtRow("Modifier9")
        strFT_Modifier10 = dtRow("Modifier10")
        strFT_ModifierQty1 = dtRow("ModifierQty1")
        strFT_ModifierQty2 = dtRow("ModifierQty2")
        strFT_ModifierQty3 = dtRow("ModifierQty3")
        strFT_ModifierQty4 = dtRow("ModifierQty4")
        strFT_ModifierQty5 = dtRow("ModifierQty5")
        strFT_ModifierQty6 = dtRow("ModifierQty6")
        strFT_ModifierQty7 = dtRow("ModifierQty7")
        strFT_ModifierQty8 = dtRow("ModifierQty8")
        strFT_ModifierQty9 = dtRow("ModifierQty9")
        strFT_ModifierQty10 = dtRow("ModifierQty10")
        strFT_FQ1 = dtRow("FQ1")
        strFT_FQ2 = dtRow("FQ2")
        strFT_FQ3 = dtRow("FQ3")
        strFT_FQ4 = dtRow("FQ4")
        strFT_FQ5 = dtRow("FQ5")
        strFT_FQ6 = dtRow("FQ6")
        strFT_FQ7 = dtRow("FQ7")
        strFT_FQ8 = dtRow("FQ8")
        strFT_FQ9 = dtRow("FQ9")
        strFT_FQ10 = dtRow("FQ10")
        strFT_FQQty1 = dtRow("FQQty1")
        strFT_FQQty2 = dtRow("FQQty2")
        strFT_FQQty3 = dtRow("FQQty3")
        strFT_FQQty4 = dtRow("FQQty4")
        strFT_FQQty5 = dtRow("FQQty5")
        strFT_FQQty6 = dtRow("FQQty6")
        strFT_FQQty7 = dtRow("FQQty7")
        strFT_FQQty8 = dtRow("FQQty8")
        strFT_FQQty9 = dtRow("FQQty9")
        strFT_FQQty10 = dtRow("FQQty10")
        strFT_Remarks = dtRow("ItemRemarks")
        strFT_Date = dtRow("Date")
        strFT_Time = dtRow("Time")
        strFT_User = dtRow("User")
        strFT_MemoID = dtRow("MemoID")
    End Sub

    ''' <summary>
    ''' Loads one product child's label values. The query selects by ProductChildID
    ''' (strProductMCLCode) and every field is read from Rows(0), so an ID with no row raises an
    ''' error. strProductMCode becomes the &lt;PRODUCT_ID&gt; text, and the UDF and quantity
    ''' arguments are stored exactly as passed.
    ''' </summary>
    Private Sub SetBarcodeVariableValue(ByVal strConString As String, ByVal strProductMCode As String, ByVal strProductCCode As String, ByVal strProductMCLCode As String, Optional ByVal strTUDFField1 As String = "", Optional ByVal strTUDFField2 As String = "", Optional ByVal strTUDFField3 As String = "", Optional ByVal strTUDFField4 As String = "", Optional ByVal strTUDFField5 As String = "", Optional ByVal strTUDFField6 As String = "", Optional ByVal strTUDFField7 As String = "", Optional ByVal strTUDFField8 As String = "", Optional ByVal strTUDFField9 As String = "", Optional ByVal strTUDFField10 As String = "", Optional ByVal strTItemQuantity As String = "")

        Dim ds As DataSet = Nothing
        Dim strQuery As String = ""

        Dim dblTemp As Double
        Dim dblCostPrice As Double
        Dim dblSalePrice As Double

        dblTemp = 0 : dblCostPrice = 0 : dblSalePrice = 0

        ' SRateWithTax adds tax only when it is not already included in the rate: a selling price
        ' of 100 with TaxValue 5 gives 105, or stays 100 when IncludeInRate is 1. MRPMinusSP is
        ' MRP less the selling price, and the List columns come back empty instead of "None".
        strQuery = "SELECT PM.UPCEAN, PM.UPCEAN1, PM.UPCEAN2, PM.UPCEAN3, PM.UPCEAN4, PM.PrintName AS PrintDescription, PM.UnitName As StockUnitName, PM.AlternateUnitName As AlternateUnitName, PM.UserDefinedCode, PM.ProductID, PCD.ChildID, 0 AS PropertyID, '' AS PropertyValue, '' AS PropertyName, '' AS PropertyCaption, PCD.AccountID, PCD.ProductChildID, PCD.PlusPercent, PCD.MinusPercent, (CASE WHEN PCD.List1<>'None' THEN PCD.List1 ELSE '' END) AS List1, (CASE WHEN PCD.List2<>'None' THEN PCD.List2 ELSE '' END) AS List2, (CASE WHEN PCD.List3<>'None' THEN PCD.List3 ELSE '' END) AS List3, PCD.Field1, PCD.Field2, PCD.Field3, PCD.MfgDate, PCD.ExpDate, PCD.Field1Name, PCD.Field2Name, PCD.Field3Name, PCD.Field4Name, PCD.Field5Name, PCD.Field6Name, PCD.PurchaseCost, PCD.MRP, PCD.SellingPrice, PCD.SellingPrice + (CASE WHEN T.IncludeInRate = 1 THEN 0 ELSE PCD.SellingPrice * T.TaxValue / 100 END) AS SRateWithTax, PCD.MRP - PCD.SellingPrice AS MRPMinusSP, PCD.Markup, PCD.Margin, PCD.Discount, FM.FormatType AS ProductType, " & GetCodedNumber(strConString, "PCD.PurchaseCost") & " AS [Code_CostPrice], " & GetCodedNumber(strConString, "PCD.SellingPrice") & " AS [Code_SalePrice], " & GetCodedNumber(strConString, "Month(GetDate())") & " AS [Code_Month], " & GetCodedNumber(strConString, "Year(GetDate())") & " AS [Code_Year], " & GetCodedNumber(strConString, "Day(GetDate())") & " AS [Code_Date], PM.PMField1, PM.PMField2, PM.PMField3, PM.PMField4, PM.PMField5, PM.PMField6, PM.PMField7, PM.PMField8, PM.PMField9, PM.PMField10, PM.DepartmentName, PM.ProductGroupName, PM.SubGroupName, PM.BrandName, PM.BarcodeRatio FROM (ProductDetail AS PM INNER JOIN FormatMaster AS FM ON PM.ItemType=FM.FormatID) INNER JOIN ProductChildDetail AS PCD ON PM.ProductID = PCD.ProductID INNER JOIN TaxMaster AS T ON T.TaxID = PM.TaxIDSale WHERE PCD.ProductChildID='" & Replace(strProductMCLCode, "'", "''") & "'"

        ds = clsDataAccess.ExecuteDataSet(strConString, strQuery)

        Dim tbTemp As DataTable
        tbTemp = ds.Tables(0)

        ' Product code and ID are upper-cased. The code also serves as the fallback for short
        ' UPCEAN values in ReplaceValuesInArray.
        strPRODUCT_CODE = UCase(strProductMCLCode)
        strPRODUCT_ID = UCase(strProductMCode)
        ' A 30-character print name splits into 25 and 5 characters for the two name tokens.
        strPRODUCT_NAME = tbTemp.Rows(0).Item("PrintDescription")
        '************NEW
        If strPRODUCT_NAME.Length > 25 Then
            strPRODUCT_NAME_1st_25 = strPRODUCT_NAME.Substring(0, 25)
            strPRODUCT_NAME_2nd_25 = strPRODUCT_NAME.Substring(25, strPRODUCT_NAME.Length - 25)
        Else
            strPRODUCT_NAME_1st_25 = strPRODUCT_NAME
            strPRODUCT_NAME_2nd_25 = ""
        End If
        '*******************************

        strPRODUCT_UPCEAN = tbTemp.Rows(0).Item("UPCEAN")
        strPRODUCT_UPCEAN1 = tbTemp.Rows(0).Item("UPCEAN1")
        strPRODUCT_UPCEAN2 = tbTemp.Rows(0).Item("UPCEAN2")
        strPRODUCT_UPCEAN3 = tbTemp.Rows(0).Item("UPCEAN3")
        strPRODUCT_UPCEAN4 = tbTemp.Rows(0).Item("UPCEAN4")
        strPRODUCT_USERDEFINEDCODE = tbTemp.Rows(0).Item("UserDefinedCode")
        ' "None" is mapped to an empty string here as well as in the query.
        If CStr(tbTemp.Rows(0).Item("List2")) <> "None" Then
            strPRODUCT_List2 = tbTemp.Rows(0).Item("List2")
        Else
            strPRODUCT_List2 = ""
        End If

        strPRODUCT_Field1 = tbTemp.Rows(0).Item("Field1")
        If CStr(tbTemp.Rows(0).Item("List1")) <> "None" Then
            strPRODUCT_List1 = tbTemp.Rows(0).Item("List1")
        Else
            strPRODUCT_List1 = ""
        End If
        ' Prices use the module amount format. <PRODUCT_SALEPRICEWITHOUTDECIMAL> uses "#0", which
        ' rounds, so 99.75 prints as 100.
        strPRODUCT_SALEPRICE = Format(tbTemp.Rows(0).Item("SellingPrice"), strAmtFormat)

        '*****************

        strPRODUCT_SRateWithTax = Format(tbTemp.Rows(0).Item("SRateWithTax"), strAmtFormat)

        '**********************

        strPRODUCT_MRPMinusSP = Format(tbTemp.Rows(0).Item("MRPMinusSP"), strAmtFormat)

        '***************************
        dblSalePrice = Val(tbTemp.Rows(0).Item("SellingPrice"))
        strPRODUCT_SALEPRICEWITHOUTDECIMAL = Format(tbTemp.Rows(0).Item("SellingPrice"), "#0")

        strPRODUCT_TYPE = tbTemp.Rows(0).Item("ProductType")
        If CStr(tbTemp.Rows(0).Item("List3")) <> "None" Then
            strPRODUCT_List3 = tbTemp.Rows(0).Item("List3")
        Else
            strPRODUCT_List3 = ""
        End If

        strPRODUCT_Field2 = tbTemp.Rows(0).Item("Field2")
        strPRODUCT_Field3 = tbTemp.Rows(0).Item("Field3")
        strPRODUCT_MfgDate = Format(tbTemp.Rows(0).Item("MfgDate"), strDateFormat)
        strPRODUCT_ExpDate = Format(tbTemp.Rows(0).Item("ExpDate"), strDateFormat)
        '****************
        strPRODUCT_MRP = Format(tbTemp.Rows(0).Item("MRP"), strAmtFormat)


        strTRANSACTION_SUPPLIERCODE = tbTemp.Rows(0).Item("AccountID")
        '****************
        'Cost Price
        strPRODUCT_COSTPRICE = Val(CStr(tbTemp.Rows(0).Item("PurchaseCost")))
        ' The cost price text is Val of the column, converted back to a string with no amount
        ' formatting, for example 12.5.
        dblCostPrice = Val(strPRODUCT_COSTPRICE)
        '*************CODED COST 
        strPRODUCT_CODEDCOSTPRICE = tbTemp.Rows(0).Item("Code_CostPrice")
        strPRODUCT_CODEDSALEPRICE = tbTemp.Rows(0).Item("Code_SalePrice")

        ' Coded values are taken straight from the GetCodedNumber expressions computed in the
        ' query.
        strCODED_CURRENT_MONTH = tbTemp.Rows(0).Item("Code_Month")
        strCODED_CURRENT_YEAR = tbTemp.Rows(0).Item("Code_Year")
        strCODED_CURRENT_DAY = tbTemp.Rows(0).Item("Code_Date")

        '*************
        strPRODUCT_ALTERNATEUNITNAME = tbTemp.Rows(0).Item("AlternateUnitName")
        strPRODUCT_STOCKUNITNAME = tbTemp.Rows(0).Item("StockUnitName")
        strPRODUCT_UDFFIELD1 = tbTemp.Rows(0).Item("PMField1")
        strPRODUCT_UDFFIELD2 = tbTemp.Rows(0).Item("PMField2")
        strPRODUCT_UDFFIELD3 = tbTemp.Rows(0).Item("PMField3")
        strPRODUCT_UDFFIELD4 = tbTemp.Rows(0).Item("PMField4")
        strPRODUCT_UDFFIELD5 = tbTemp.Rows(0).Item("PMField5")
        strPRODUCT_UDFFIELD6 = tbTemp.Rows(0).Item("PMField6")
        strPRODUCT_UDFFIELD7 = tbTemp.Rows(0).Item("PMField7")
        strPRODUCT_UDFFIELD8 = tbTemp.Rows(0).Item("PMField8")
        strPRODUCT_UDFFIELD9 = tbTemp.Rows(0).Item("PMField9")
        strPRODUCT_UDFFIELD10 = tbTemp.Rows(0).Item("PMField10")

        str_MATRIXCAPTION1 = tbTemp.Rows(0).Item("Field1Name")
        str_MATRIXCAPTION2 = tbTemp.Rows(0).Item("Field2Name")
        str_MATRIXCAPTION3 = tbTemp.Rows(0).Item("Field3Name")
        str_MATRIXCAPTION4 = tbTemp.Rows(0).Item("Field4Name")
        str_MATRIXCAPTION5 = tbTemp.Rows(0).Item("Field5Name")
        str_MATRIXCAPTION6 = tbTemp.Rows(0).Item("Field6Name")

        str_Department = tbTemp.Rows(0).Item("DepartmentName")
        str_Group = tbTemp.Rows(0).Item("ProductGroupName")
        str_SubGroup = tbTemp.Rows(0).Item("SubGroupName")
        str_Brand = tbTemp.Rows(0).Item("BrandName")

        str_BarcodeRatio = tbTemp.Rows(0).Item("BarcodeRatio")

        ' Transaction UDF values come from the caller, not the database, so each holds whatever
        ' the caller passed for this item.
        str_UDFFIELD1 = strTUDFField1
        str_UDFFIELD2 = strTUDFField2
        str_UDFFIELD3 = strTUDFField3
        str_UDFFIELD4 = strTUDFField4
        str_UDFFIELD5 = strTUDFField5
        str_UDFFIELD6 = strTUDFField6
        str_UDFFIELD7 = strTUDFField7
        str_UDFFIELD8 = strTUDFField8
        str_UDFFIELD9 = strTUDFField9
        str_UDFFIELD10 = strTUDFField10

        ' The quantity arrives as text converted from the Double the caller passed, so 2.0 becomes
        ' 2.
        strITEM_QUANTITY = strTItemQuantity

        tbTemp = Nothing
        ds = Nothing

    End Sub

    ''' <summary>
    ''' Replaces purchase-ticket tokens in columns lngIndex1 to lngIndex2 with the values loaded by
    ''' SetBarcodeVariableValueForPurcahseTicket. There is no waste-label path, because tickets are
    ''' written as a single row.
    ''' </summary>
    Private Sub ReplaceValuesInArrayForPurchaseTicket(ByRef strArray() As String, ByVal lngIndex1 As Long, ByVal lngIndex2 As Long)

        Dim j As Integer = 0

        For j = lngIndex1 To lngIndex2

            strArray(j) = Replace(strArray(j), strPurchaseSuppliorName, strPURCHASEBILL_SUPPLIORNAME)
            strArray(j) = Replace(strArray(j), strPurchaseSuppliorRef, strPURCHASEBILL_SUPPLIORREFNO)
            strArray(j) = Replace(strArray(j), strPurchaseGrandTotal, strPURCHASEBILL_GrandTotal)
            strArray(j) = Replace(strArray(j), strPurchaseGrossAmt, strPURCHASEBILL_GROSSAMOUNT)
            strArray(j) = Replace(strArray(j), strPurchaseTotalQty, strPURCHASEBILL_TOTALQTY)
            strArray(j) = Replace(strArray(j), strPurchaseMemoID, strPURCHASEBILL_MEMOID)

            strArray(j) = Replace(strArray(j), strPurchaseMemoDate, strPURCHASEBILL_MEMODATE)

            strArray(j) = Replace(strArray(j), strPurchaseOperator, strPURCHASEBILL_OPERATOR)
            strArray(j) = Replace(strArray(j), strComputerDateTime, strCOMPUTER_DATETIME)
            strArray(j) = Replace(strArray(j), strPurchaseAvgMargin, strPURCHASEBILL_AVGMARGIN)
            strArray(j) = Replace(strArray(j), strPurchaseAvgMarkup, strPURCHASEBILL_AVGMARKUP)
            strArray(j) = Replace(strArray(j), strPurchaseQuantityXRate, strPURCHASEBILL_QUANTITYXRATE)

            strArray(j) = Replace(strArray(j), strPurchaseUDFField1, strPURCHASEBILL_UDFField1)
            strArray(j) = Replace(strArray(j), strPurchaseUDFField2, strPURCHASEBILL_UDFField2)
            strArray(j) = Replace(strArray(j), strPurchaseUDFField3, strPURCHASEBILL_UDFField3)
            strArray(j) = Replace(strArray(j), strPurchaseUDFField4, strPURCHASEBILL_UDFField4)
            strArray(j) = Replace(strArray(j), strPurchaseUDFField5, strPURCHASEBILL_UDFField5)
            strArray(j) = Replace(strArray(j), strPurchaseUDFField6, strPURCHASEBILL_UDFField6)
            strArray(j) = Replace(strArray(j), strPurchaseUDFField7, strPURCHASEBILL_UDFField7)
            strArray(j) = Replace(strArray(j), strPurchaseUDFField8, strPURCHASEBILL_UDFField8)

            strArray(j) = Replace(strArray(j), strPurchaseUDFField9, strPURCHASEBILL_UDFField9)
            strArray(j) = Replace(strArray(j), strPurchaseUDFField10, strPURCHASEBILL_UDFField10)

        Next

    End Sub

    ''' <summary>
    ''' Loads header-level values for one voucher by serial number. strTransaction picks the tables:
    ''' PurchaseTicket and PurchaseChallanTicket name their own header and detail tables, and any
    ''' other value uses the order tables with an ApprovalNo = 0 filter.
    ''' </summary>
    Private Sub SetBarcodeVariableValueForPurcahseTicket(ByVal strConString As String, ByVal Stationname As String, ByVal dblSerialNumber As Double, Optional ByVal strTransaction As String = "PurchaseTicket")

        Dim ds As DataSet = Nothing
        Dim strQuery As String = ""
        Dim strPurchaseHeader As String = ""
        Dim strPurchaseDetail As String = ""
        Dim strApprovalString As String = ""

        If strTransaction = "PurchaseTicket" Then
            strPurchaseHeader = "PurchaseHeader"
            strPurchaseDetail = "PurchaseDetail"
        ElseIf strTransaction = "PurchaseChallanTicket" Then
            strPurchaseHeader = "PurchaseChallanHeader"
            strPurchaseDetail = "PurchaseChallanDetail"
        Else
            strPurchaseHeader = "PurchaseOrderHeader"
            strPurchaseDetail = "PurchaseOrderDetail"
            strApprovalString = " AND H.ApprovalNo = 0 "
        End If
        ' MemoID joins the prefix, the YMD part and the voucher number, with "/" only after
        ' non-empty parts. Prefix "PB", YMD "A1" and number 15 give "PB/A1/15"; an empty prefix
        ' gives "A1/15". QuantityXRate is SUM(PurchaseCost*Quantity) over the detail lines. The
        ' inner joins mean a voucher without detail lines or user returns no row.
        strQuery = "SELECT H.SerialNumber, H.VchIDPrefix + (CASE WHEN H.VchIDPrefix<>'' THEN '/' ELSE '' END) + H.VchIDYMD + (CASE WHEN H.VchIDYMD <> '' THEN '/' ELSE '' END) + CONVERT(nVArchar, VchNumber) AS MemoID, H.SupplierRef AS BillNo, H.VoucherDate AS MemoDate, AM.AccountName AS Name, H.BillAmount AS RoundOffAmount, H.QtyTotal AS TotalQty, H.SubTotal AS TotalItemValue, H.UDFField1, H.UDFField2, H.UDFField3, H.UDFField4, H.UDFField5, H.UDFField6, H.UDFField7, H.UDFField8, H.UDFField9, H.UDFField10, PD.QuantityXRate, U.UserName FROM (" & strPurchaseHeader & " AS H INNER JOIN (SELECT SUM(PurchaseCost*Quantity) AS QuantityXRate, SerialNumber FROM " & strPurchaseDetail & " WHERE SerialNumber=" & dblSerialNumber & " GROUP BY SerialNumber) AS PD ON H.SerialNumber = PD.SerialNumber) LEFT JOIN AccountMaster AS AM ON H.AccountID=AM.AccountID INNER JOIN UserMaster AS U ON U.UserID = H.UserID WHERE H.SerialNumber=" & dblSerialNumber & strApprovalString & ""
        ds = clsDataAccess.ExecuteDataSet(strConString, strQuery)

        Dim tbTemp As DataTable
        tbTemp = ds.Tables(0)

        ' With no row, none of the ticket fields are assigned, so they keep the previous ticket's
        ' values.
        If tbTemp.Rows.Count > 0 Then
            strPURCHASEBILL_SUPPLIORNAME = tbTemp.Rows(0).Item("Name")
            strPURCHASEBILL_SUPPLIORREFNO = tbTemp.Rows(0).Item("BillNo")
            strPURCHASEBILL_GrandTotal = Format(tbTemp.Rows(0).Item("RoundOffAmount"), strAmtFormat)
            strPURCHASEBILL_TOTALQTY = Format(tbTemp.Rows(0).Item("TotalQty"), strQtyFormat)
            strPURCHASEBILL_GROSSAMOUNT = Format(tbTemp.Rows(0).Item("TotalItemValue"), strAmtFormat)
            strPURCHASEBILL_MEMOID = tbTemp.Rows(0).Item("MemoID")
            strPURCHASEBILL_OPERATOR = tbTemp.Rows(0).Item("UserName")

            strPURCHASEBILL_MEMODATE = Format(tbTemp.Rows(0).Item("MemoDate"), strDateFormat)
            strCOMPUTER_DATETIME = Format(Date.Now, "dd-MM-yy hh:mm")
            strPURCHASEBILL_QUANTITYXRATE = Format(tbTemp.Rows(0).Item("QuantityXRate"), strAmtFormat)

            strPURCHASEBILL_UDFField1 = tbTemp.Rows(0).Item("UDFField1")
            strPURCHASEBILL_UDFField2 = tbTemp.Rows(0).Item("UDFField2")
            strPURCHASEBILL_UDFField3 = tbTemp.Rows(0).Item("UDFField3")
            strPURCHASEBILL_UDFField4 = tbTemp.Rows(0).Item("UDFField4")
            strPURCHASEBILL_UDFField5 = tbTemp.Rows(0).Item("UDFField5")
            strPURCHASEBILL_UDFField6 = tbTemp.Rows(0).Item("UDFField6")
            strPURCHASEBILL_UDFField7 = tbTemp.Rows(0).Item("UDFField7")
            strPURCHASEBILL_UDFField8 = tbTemp.Rows(0).Item("UDFField8")

            strPURCHASEBILL_UDFField9 = tbTemp.Rows(0).Item("UDFField9")
            strPURCHASEBILL_UDFField10 = tbTemp.Rows(0).Item("UDFField10")

        End If
        tbTemp = Nothing
        '*******************************SEPARATE QUERY TO GET THE DATA IN TYPE FIELDS FROM PURCHASE ORDER HEADER
        strQuery = "SELECT AVG(PCD.Markup) AS MarkUp, AVG(PCD.Margin) AS Margin FROM " & strPurchaseDetail & " AS PD INNER JOIN ProductChildDetail AS PCD ON PD.ProductChildID = PCD.ProductChildID WHERE PD.SerialNumber=" & dblSerialNumber & ""
        ' Average markup and margin across the voucher's detail lines, read from each line's
        ' product child record.
        ds = clsDataAccess.ExecuteDataSet(strConString, strQuery)
        Dim tb As DataTable
        tb = ds.Tables(0)

        If tb.Rows.Count > 0 Then
            strPURCHASEBILL_AVGMARGIN = Format(tb.Rows(0).Item("Margin"), strAmtFormat)
            strPURCHASEBILL_AVGMARKUP = Format(tb.Rows(0).Item("Markup"), strAmtFormat)
        End If
        tb = Nothing
        ds = Nothing
    End Sub


    ''' <summary>
    ''' Prints a ticket for one purchase, challan or order voucher, using the commands and templates
    ''' of the format's purchase section. The ticket label is filled once and written with a repeat
    ''' count equal to LABELCOPYQTY.
    ''' </summary>
    Public Sub NewPrintPurchaseBillTicket(ByVal strConString As String, ByVal StationName As String, ByVal dblPurchaseMemoSerialNumber As Double, Optional ByVal strTransaction As String = "PurchaseTicket")

        Dim i As Integer = 0
        Dim lngQty, lngA, lngVval As Long

        Dim strTempArray() As String
        Dim strReturn As String

        lngQty = 0 : strReturn = "" : lngVval = 0

        On Error GoTo ErrHandeler

        InitFusionPrinterVariables(strConString, StationName, FusionPrinterType.FusionBarcode, 0, "")

        If Trim(strPrinterComputerName) = "" Then
            strPrinterComputerName = StationName
        End If

        If strPrinterPortName <> "NPRNT" Then
            intOutFileNumber = 5
        Else
            Exit Sub
        End If

        Dim lngResult As Long
        lngResult = InitiaLizeBarcodeCommands(0, Barcode_Format.Barcode_Purchase)

        If lngResult = 0 Then
            Exit Sub
        End If
        ' The repeat count is LABELCOPYQTY as read, with no default, so a format without that key
        ' gives a count of 0.
        lngQty = (1 * lngLabelsCopyQty)

        If strTransaction = "PurchaseTicket" Then  'Allocate values in Barocde Variable from DB
            SetBarcodeVariableValueForPurcahseTicket(strConString, StationName, dblPurchaseMemoSerialNumber, "PurchaseTicket")
        ElseIf strTransaction = "PurchaseChallanTicket" Then
            SetBarcodeVariableValueForPurcahseTicket(strConString, StationName, dblPurchaseMemoSerialNumber, "PurchaseChallanTicket")
        Else
            SetBarcodeVariableValueForPurcahseTicket(strConString, StationName, dblPurchaseMemoSerialNumber, "PurchaseOrderTicket")
        End If


        ' Assigned rather than appended, so any leftover text is discarded when the ticket job
        ' starts.
        strOutFile = strPrinterInitialize

        '**********NO MATTER HOW MANY COLUMN IN LABEL PRINT ROLL PURCAHSE TICKET IS PRINT IN SINGEL COLUMN
        If iColumns = 1 Then
            strTempArray = strArrLabels.Clone
            ReplaceValuesInArrayForPurchaseTicket(strTempArray, 0, 0)
            strReturn = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQty, 4, "0", FillDirection.FillAtLeft))
            strOutFile = strOutFile & strReturn
            SendDataFromArrayIntoFile(strTempArray, 0, 0)
            strReturn = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQty, 4, "0", FillDirection.FillAtLeft))
            strOutFile = strOutFile & strReturn

            '******************************TO CUT PAPER AFTER PURCAHSE TICKET ONE MORE COPY IS PRINT
            'BECAUSE CUT OPTION IN LABEL PRINTING ROLL WORKS AFTER LABEL END REGION AND NOT AFTER PAGE END....
            strTempArray = strArrLabels.Clone
            ReplaceValuesInArrayForPurchaseTicket(strTempArray, 0, 0)
            strReturn = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQty, 4, "0", FillDirection.FillAtLeft))
            strOutFile = strOutFile & strReturn
            SendDataFromArrayIntoFile(strTempArray, 0, 0)
            strReturn = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQty, 4, "0", FillDirection.FillAtLeft))
            strOutFile = strOutFile & strReturn
            '*********************************
        ElseIf iColumns > 1 Then
            strTempArray = strArrLabels.Clone
            ReplaceValuesInArrayForPurchaseTicket(strTempArray, 0, 1)
            strReturn = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQty, 4, "0", FillDirection.FillAtLeft))
            strOutFile = strOutFile & strReturn
            SendDataFromArrayIntoFile(strTempArray, 0, 1)
            strReturn = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQty, 4, "0", FillDirection.FillAtLeft))
            strOutFile = strOutFile & strReturn
        End If

        strOutFile = strOutFile & strPrinterClosing

        '*******************PURCHASE RECEIPT TICKET**********************
        Dim clsPrint1 As New Printing
        ' Ticket code for MakePrintingFile is PT, PCT or POT according to strTransaction, passed
        ' together with the voucher serial number.
        If strTransaction = "PurchaseTicket" Then
            clsPrint1.MakePrintingFile(strPrinterComputerName, strOutFile, strPrinterName, dblPurchaseMemoSerialNumber, "B", iNoOfCopies, "PT")
        ElseIf strTransaction = "PurchaseChallanTicket" Then
            clsPrint1.MakePrintingFile(strPrinterComputerName, strOutFile, strPrinterName, dblPurchaseMemoSerialNumber, "B", iNoOfCopies, "PCT")
        Else
            clsPrint1.MakePrintingFile(strPrinterComputerName, strOutFile, strPrinterName, dblPurchaseMemoSerialNumber, "B", iNoOfCopies, "POT")
        End If

        Dim intInd As Integer = 0
        FileClose(intInFileNumber)
        ClearAllVariables()
        Exit Sub
ErrHandeler:
        ' Abort clears the module state and leaves; any other answer closes the format file and
        ' resumes at the statement after the error.
        If DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", "New Purchase Ticket" & vbCrLf & Err.Number & " - " & Err.Description, MessageBoxType.fusAbortRetryIgnore) = fusMessageBoxResult.fusAbort Then
            ClearAllVariables()
            Exit Sub
        End If
        FileClose(intInFileNumber)
        Resume Next
    End Sub

    ''' <summary>
    ''' Prints customer labels from the parallel arrays strCustomerCode and lngQty. Rows are packed
    ''' with the same column-fill logic as NewLabelPrint, using customer fields, and waste labels
    ''' carry card number "000000". lngQty is changed in place by copy multiplication and by
    ''' borrowing.
    ''' </summary>
    Public Sub NewCustomerTicket(ByVal strConString As String, ByVal StationName As String, ByVal strCustomerCode() As String, ByVal lngQty() As Integer)

        Dim i As Integer = 0
        Dim lngQ As Long = 0
        Dim lngA, lngNumberOfPage, lngRemainder, lngTmp, lngWasteHolded, lngVval As Long
        Dim K, j As Long

        Dim strTempArray() As String
        Dim strTempCodes() As String
        Dim strNormalLABELClosing As String = ""
        Dim strNormalLABEL As String = ""

        lngA = 0 : lngNumberOfPage = 0 : lngRemainder = 0 : lngTmp = 0 : lngWasteHolded = 0 : lngVval = 0 : lngQ = 0

        On Error GoTo ErrHandeler

        InitFusionPrinterVariables(strConString, StationName, FusionPrinterType.FusionBarcode, 0, "")

        If Trim(strPrinterComputerName) = "" Then
            strPrinterComputerName = StationName
        End If

        If strPrinterPortName <> "NPRNT" Then
            intOutFileNumber = 5
        Else
            Exit Sub
        End If

        InitiaLizeBarcodeCommands(5, Barcode_Format.Barcode_CRM)

        If lngLabelsCopyQty <= 0 Then
            lngLabelsCopyQty = 1
        End If
        ' The copy multiplication changes the caller's lngQty array.
        SetLabelQuantity(lngLabelsCopyQty, lngQty)

        'Write Initialize command to file
        strOutFile = strPrinterInitialize

        Dim strCustomerData As String

        While i <= UBound(strCustomerCode)
            lngQ = lngQty(i)
            lngA = Int(lngQ / iColumns)
            lngRemainder = lngQ Mod iColumns

            ' Customer values are loaded from CustomerDetail for each code before its templates
            ' are filled; an unknown code yields empty fields rather than an error.
            SetBarcodeVariableValuesForCustomerTicket(strConString, StationName, strCustomerCode(i)) 'Just Pass the entity code For customer ticket

            'NORMAL LABEL

            If lngA > 0 Then
                ' Full rows of this customer are written once, with lngA as the repeat count.
                strTempArray = strArrLabels.Clone
                ReplaceValuesInArrayForCustomerTicket(strTempArray, 0, iColumns - 1)
                lngQ = lngA
                strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                strOutFile = strOutFile & strNormalLABEL
                SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                strOutFile = strOutFile & strNormalLABELClosing
                ' Last customer with a remainder: its row is finished here, with waste labels
                ' after its own columns, and lngRemainder is zeroed so the fill logic is skipped.
                If lngRemainder > 0 And i = UBound(strCustomerCode) Then
                    strTempArray = strArrLabels.Clone
                    ReplaceValuesInArrayForCustomerTicket(strTempArray, 0, lngRemainder - 1)
                    ReplaceValuesInArrayForCustomerTicket(strTempArray, lngRemainder, iColumns - 1, "Waste Label")
                    lngQ = 1
                    strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                    strOutFile = strOutFile & strNormalLABEL
                    SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                    strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                    strOutFile = strOutFile & strNormalLABELClosing
                    lngRemainder = 0
                End If
            End If

            ' Shared row: this customer fills columns 0 to lngRemainder-1, and the following
            ' customers fill the lngTmp empty columns.
            If lngRemainder > 0 Then
                '************************Establish New Process
                lngTmp = iColumns - lngRemainder
                lngWasteHolded = lngTmp
                strTempArray = strArrLabels.Clone
                K = 0 : j = lngRemainder - 1
                ReplaceValuesInArrayForCustomerTicket(strTempArray, K, j)
                While lngTmp > 0
                    i = i + 1
                    ' Past the last customer: the last customer is reloaded, the gap is filled
                    ' with waste labels, and the row prints once.
                    If i > UBound(strCustomerCode) Then
                        If lngTmp > 0 Then
                            K = j + 1 : j = K + lngTmp - 1


                            SetBarcodeVariableValuesForCustomerTicket(strConString, StationName, strCustomerCode(i - 1)) 'Just Pass the entity code For customer ticket

                            ReplaceValuesInArrayForCustomerTicket(strTempArray, K, j, "Waste Label")
                        End If
                        lngQ = 1
                        strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                        strOutFile = strOutFile & strNormalLABEL
                        SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                        strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                        strOutFile = strOutFile & strNormalLABELClosing
                        Exit While
                    Else

                        SetBarcodeVariableValuesForCustomerTicket(strConString, StationName, strCustomerCode(i)) 'Just Pass the entity code For customer ticket

                        ' Last customer: its count drops by the gap. A negative result means its
                        ' whole original count, lngQty(i) + lngVval, goes into the row and the
                        ' rest becomes waste. With iColumns 3, a gap of 2 and a last count of 1: K
                        ' = 1 and j = 1 + (-1) + 2 - 1 = 1, so column 2 becomes waste.
                        If i = UBound(strCustomerCode) Then
                            lngQty(i) = lngQty(i) - lngTmp
                            lngVval = lngTmp
                            lngTmp = lngTmp - lngQty(i)

                            If lngQty(i) > 0 Then
                                K = j + 1 : j = K + lngVval - 1
                                ReplaceValuesInArrayForCustomerTicket(strTempArray, K, j)
                                i = i - 1
                                lngQ = 1
                                strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                strOutFile = strOutFile & strNormalLABEL
                                SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                                strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                strOutFile = strOutFile & strNormalLABELClosing
                                Exit While
                            ElseIf lngQty(i) = 0 Then
                                K = j + 1 : j = K + lngVval - 1
                                ReplaceValuesInArrayForCustomerTicket(strTempArray, K, j)
                                lngQ = 1
                                strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                strOutFile = strOutFile & strNormalLABEL
                                SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                                strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                strOutFile = strOutFile & strNormalLABELClosing
                                Exit While
                            Else
                                K = j + 1 : j = K + lngQty(i) + lngVval - 1

                                ReplaceValuesInArrayForCustomerTicket(strTempArray, K, j)
                                ReplaceValuesInArrayForCustomerTicket(strTempArray, j + 1, iColumns - 1, "Waste Label")
                                lngQ = 1
                                strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                strOutFile = strOutFile & strNormalLABEL
                                SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                                strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                strOutFile = strOutFile & strNormalLABELClosing
                                Exit While
                            End If
                        Else
                            ' Middle customer: same borrowing as in NewLabelPrint. If it covers
                            ' the gap, i steps back so its remaining count is printed next.
                            If i < UBound(strCustomerCode) Then
                                Dim intTemp As Integer
                                intTemp = lngQty(i)
                                lngQty(i) = lngQty(i) - lngTmp
                                lngVval = lngTmp
                                If lngQty(i) > 0 Then
                                    lngTmp = 0
                                Else
                                    lngTmp = lngTmp - intTemp
                                End If

                                If lngQty(i) > 0 Then
                                    K = j + 1 : j = K + lngVval - 1
                                    ReplaceValuesInArrayForCustomerTicket(strTempArray, K, j)
                                    i = i - 1
                                    lngQ = 1
                                    strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                    strOutFile = strOutFile & strNormalLABEL
                                    SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                                    strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                    strOutFile = strOutFile & strNormalLABELClosing
                                    Exit While
                                ElseIf lngQty(i) = 0 Then
                                    K = j + 1 : j = K + lngVval - 1
                                    ReplaceValuesInArrayForCustomerTicket(strTempArray, K, j)
                                    lngQ = 1
                                    strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                    strOutFile = strOutFile & strNormalLABEL
                                    SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                                    strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                    strOutFile = strOutFile & strNormalLABELClosing
                                    Exit While
                                Else
                                    K = j + 1 : j = K + intTemp - 1

                                    ReplaceValuesInArrayForCustomerTicket(strTempArray, K, j)
                                    If j >= iColumns - 1 Then
                                        lngQ = 1
                                        strNormalLABEL = Replace(strLabelInitialize, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                        strOutFile = strOutFile & strNormalLABEL
                                        SendDataFromArrayIntoFile(strTempArray, 0, iColumns - 1)
                                        strNormalLABELClosing = Replace(strLabelClosing, strLabelPrintQty, PadCharacter(lngQ, 4, "0", FillDirection.FillAtLeft))
                                        strOutFile = strOutFile & strNormalLABELClosing
                                        i = i + 1
                                        SetBarcodeVariableValuesForCustomerTicket(strConString, StationName, strCustomerCode(i)) 'Just Pass the entity code For customer ticket
                                        K = 0 : j = 0
                                        Exit While
                                    End If
                                End If
                            Else
                                Exit While
                            End If
                        End If
                    End If
                End While
            End If
            i = i + 1
        End While
        strOutFile = strOutFile & strPrinterClosing


        'CUSTOMER TICKET
        Dim clsPrint1 As New Printing
        ' The job is handed off with the serial argument 10, and with "B" followed by the last
        ' customer code in place of the plain "B" used by the other routines.
        clsPrint1.MakePrintingFile(strPrinterComputerName, strOutFile, strPrinterName, 10, "B" & strCustomerCode(UBound(strCustomerCode)), iNoOfCopies, "Cu")
        Dim intInd As Integer = 0
        FileClose(intInFileNumber)
        ClearAllVariables()
        Exit Sub
ErrHandeler:
        ' Abort clears the module state and leaves; any other answer closes the format file and
        ' resumes after the failing statement.
        If DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", "New Customer Ticket" & vbCrLf & Err.Number & " - " & Err.Description, MessageBoxType.fusAbortRetryIgnore) = fusMessageBoxResult.fusAbort Then
            ClearAllVariables()
            Exit Sub
        End If
        FileClose(intInFileNumber)
        Resume Next
    End Sub

    ''' <summary>
    ''' Loads one customer by CustomerID, with apostrophes in the code doubled. City, state and
    ''' country names of "[NONE]" come back empty. The name is Salutation and CustomerName joined by
    ''' a space, so an empty salutation leaves a leading space.
    ''' </summary>
    Private Sub SetBarcodeVariableValuesForCustomerTicket(ByVal strConString As String, ByVal Stationname As String, ByVal strCu_Code As String)
        Dim ds As DataSet = Nothing
        Dim strQuery As String = ""

        Dim dblCustomerAge As Double

        dblCustomerAge = 0
        strQuery = "Select Salutation As Title, CustomerName As CName, (Case When CityName<>'[NONE]' Then CityName Else '' End) As CCityName, (Case When StateName<>'[NONE]' Then StateName Else '' End) As CStateName, (Case When CountryName<>'[NONE]' Then CountryName Else '' End) As CCountryName, Pincode As CCityPincode, CardID As CardNo, CardTypeName As CardType, Convert(nVarchar,CardIssueDate,106) As EntryDate, OpeningPoint As OpeningPts, EarnedPoint As EarnedPts, RedeemedPoint As RedeemedPts, BalancePoint As ClosingPts, DiscountPercent As DiscountPer, (Case When BirthDate<>'1900-01-01 00:00:00' Then DateDiff(Year,BirthDate, GetDate()) Else '' End) As CAge, Mobile As CMobile, CompanyName As CCompany, Phone As CPhoneO, '' As CPhoneR, '' CPhoneF, Email As CEmail, (Case When BirthDate<>'1900-01-01 00:00:00' Then BirthDate Else '' End) As CBDay, (Case When AnniversaryDate<>'1900-01-01 00:00:00' Then AnniversaryDate Else '' End) As CADay, Address1 As CAddress1, Address2 As CAddress2, Address3 As CAddress3, CityName As CCity, Pincode As CPincode, StateName As CState, CountryName As CCountry, Remarks As CRemarks, CustomerID As EntityCode From CustomerDetail Where CustomerID='" & Replace(strCu_Code, "'", "''") & "'"
        ds = clsDataAccess.ExecuteDataSet(strConString, strQuery)

        Dim tbTemp As DataTable
        tbTemp = ds.Tables(0)

        If tbTemp.Rows.Count > 0 Then
            strCUSTOMER_CARDNUMBER = tbTemp.Rows(0).Item("CardNo")
            strCUSTOMER_NAME = CStr(tbTemp.Rows(0).Item("Title")) & " " & CStr(tbTemp.Rows(0).Item("CName"))
            strCUSTOMER_CITY = tbTemp.Rows(0).Item("CCityName")
            strCUSTOMER_PINCODE = tbTemp.Rows(0).Item("CCityPincode")
            strCUSTOMER_STATE = tbTemp.Rows(0).Item("CStateName")
            strCUSTOMER_COUNTRY = tbTemp.Rows(0).Item("CCountryName")
            strCUSTOMER_DOB = Format(tbTemp.Rows(0).Item("CBDay"), strDateFormat)
            strCUSTOMER_AD = Format(tbTemp.Rows(0).Item("CADay"), strDateFormat)
            strCUSTOMER_ADDRESS1 = tbTemp.Rows(0).Item("CAddress1")
            strCUSTOMER_ADDRESS2 = tbTemp.Rows(0).Item("CAddress2")
            strCUSTOMER_ADDRESS3 = tbTemp.Rows(0).Item("CAddress3")
            strCUSTOMER_PHONE_O = tbTemp.Rows(0).Item("CPhoneO")
            strCUSTOMER_MOBILE = tbTemp.Rows(0).Item("CMobile")
            strCUSTOMER_OTHERINFO = tbTemp.Rows(0).Item("CRemarks")
            strCUSTOMER_EMAIL = tbTemp.Rows(0).Item("CEmail")
        Else
            strCUSTOMER_CARDNUMBER = ""
            strCUSTOMER_NAME = ""
            strCUSTOMER_CITY = ""
            strCUSTOMER_PINCODE = ""
            strCUSTOMER_STATE = ""
            strCUSTOMER_COUNTRY = ""
            strCUSTOMER_DOB = ""
            strCUSTOMER_AD = ""
            strCUSTOMER_ADDRESS1 = ""
            strCUSTOMER_ADDRESS2 = ""
            strCUSTOMER_ADDRESS3 = ""
            strCUSTOMER_PHONE_O = ""
            strCUSTOMER_MOBILE = ""
            strCUSTOMER_OTHERINFO = ""
            strCUSTOMER_EMAIL = ""
        End If
        tbTemp = Nothing
        ds = Nothing

    End Sub

    ''' <summary>
    ''' Replaces customer tokens in columns lngIndex1 to lngIndex2. A non-empty strPname first turns
    ''' the customer fields into a waste label: card number "000000", name strPname, and every other
    ''' field empty.
    ''' </summary>
    Private Sub ReplaceValuesInArrayForCustomerTicket(ByRef strArray() As String, ByVal lngIndex1 As Long, ByVal lngIndex2 As Long, Optional ByVal strPname As String = "")

        Dim j As Integer = 0
        If Len(strPname) > 0 Then
            strCUSTOMER_CARDNUMBER = "000000"
            strCUSTOMER_NAME = strPname
            strCUSTOMER_DOB = ""
            strCUSTOMER_AD = ""
            strCUSTOMER_ADDRESS1 = ""
            strCUSTOMER_ADDRESS2 = ""
            strCUSTOMER_ADDRESS3 = ""
            strCUSTOMER_ADDRESS4 = ""
            strCUSTOMER_PHONE_O = ""
            strCUSTOMER_MOBILE = ""
            strCUSTOMER_OTHERINFO = ""
            strCUSTOMER_EMAIL = ""
            strCUSTOMER_CITY = ""
            strCUSTOMER_PINCODE = ""
            strCUSTOMER_STATE = ""
            strCUSTOMER_COUNTRY = ""
        End If
        For j = lngIndex1 To lngIndex2
            strArray(j) = Replace(strArray(j), strCustomerCardNumber, strCUSTOMER_CARDNUMBER)
            strArray(j) = Replace(strArray(j), strCustomerName, strCUSTOMER_NAME)
            strArray(j) = Replace(strArray(j), strCustomerDOB, strCUSTOMER_DOB)
            strArray(j) = Replace(strArray(j), strCustomerAddress1, strCUSTOMER_ADDRESS1)
            strArray(j) = Replace(strArray(j), strCustomerAddress2, strCUSTOMER_ADDRESS2)
            strArray(j) = Replace(strArray(j), strCustomerAddress3, strCUSTOMER_ADDRESS3)
            strArray(j) = Replace(strArray(j), strCustomerAddress4, strCUSTOMER_ADDRESS4)
            strArray(j) = Replace(strArray(j), strCustomerPhoneO, strCUSTOMER_PHONE_O)
            strArray(j) = Replace(strArray(j), strCustomerMobile, strCUSTOMER_MOBILE)
            strArray(j) = Replace(strArray(j), strCustomerOtherInfo, strCUSTOMER_OTHERINFO)
            strArray(j) = Replace(strArray(j), strCustomerEmail, strCUSTOMER_EMAIL)
            strArray(j) = Replace(strArray(j), strCustomerCity, strCUSTOMER_CITY)
            strArray(j) = Replace(strArray(j), strCustomerPinCode, strCUSTOMER_PINCODE)
            strArray(j) = Replace(strArray(j), strCustomerState, strCUSTOMER_STATE)
            strArray(j) = Replace(strArray(j), strCustomerCountry, strCUSTOMER_COUNTRY)
        Next

    End Sub

End Module
