''' <summary>HTML receipts from OPOS-coded text, and their barcode images.</summary>
Public Class HtmlReceiptTests
    Implements IDisposable
    ''' <summary>
    ''' ESC, the character that begins each OPOS "ESC|…" style code in Receipt.
    ''' </summary>
    Private Shared ReadOnly Esc As String = ChrW(27)
    ''' <summary>
    ''' A folder per test instance, ending in a separator because file paths are concatenated onto
    ''' it.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "html" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar

    ''' <summary>A bill as the printing code spools it for an OPOS printer: styled lines, a barcode line, a cut, a second slip.</summary>
    Private Shared ReadOnly Receipt As String = String.Join(vbCrLf, {
        Esc & "|cA" & Esc & "|bC" & "CAFE ROMA",
        Esc & "|N" & Esc & "|lA" & "Tea x2  40.00",
        "----------",
        Esc & "|bC" & "TOTAL" & Esc & "|2C" & "40.00",
        ChrW(&H1D) & "w" & ChrW(2) & ChrW(&H1D) & "k" & ChrW(73) & "{A" & "B0042",
        Esc & "|fP",
        "Token 7"})

    Public Sub New()
        Directory.CreateDirectory(dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>
    ''' Checks that the bytes are a PNG, then reads the barcode with ZXing. AutoRotate lets the
    ''' upright Code 39 image decode as well. Returns format and text joined by a colon, e.g.
    ''' "CODE_128:B0042".
    ''' </summary>
    Private Shared Function Decode(png As Byte()) As String
        Using bmp As New Bitmap(New MemoryStream(png))
            Assert.Equal(Imaging.ImageFormat.Png, bmp.RawFormat)
            Dim result = New ZXing.BarcodeReader With {.AutoRotate = True, .Options = New ZXing.Common.DecodingOptions With {.TryHarder = True}}.Decode(bmp)
            Return result.BarcodeFormat.ToString() & ":" & result.Text
        End Using
    End Function

    <Fact>
    Public Sub OposReceiptBecomesHtmlDocumentsWithTheirBarcode()
        Dim opos = dir & "bill.txt"
        ' Written to a file because ConvertHtml and ConvertAndSaveHtml take a path, not text.
        File.WriteAllText(opos, Receipt)
        Dim utils As New HtmlPrintUtils
        ' ConvertHtml joins its documents with "&&". The cut in Receipt splits it into the bill
        ' and a second slip holding "Token 7".
        Dim docs = utils.ConvertHtml(opos).Split({"&&"}, StringSplitOptions.None)
        Assert.Equal(2, docs.Length)
        ' Each style code becomes CSS classes. The centre and bold codes give the heading, the
        ' dashed line becomes a section separator, and TOTAL with the double-width amount becomes
        ' a two-cell table row with the amount right-aligned. The barcode data is also printed as
        ' normal text.
        For Each part In {"<span class=""text-center text-bold"" >CAFE ROMA</span>", "<span class=""text-left text-normal"" >Tea x2  40.00</span>",
                          "section-separator"" >----------</span>", "<td class=""text-left text-bold"" >TOTAL</td><td style=""text-align:right;"" class=""text-left text-double-width"" >40.00</td>",
                          "<span class=""text-normal"" >B0042</span>"}
            Assert.Contains(part, docs(0))
        Next
        Assert.Contains(">Token 7</span>", docs(1))
        Assert.All(docs, Sub(d) Assert.EndsWith("</html>", d))
        ' The barcode image is embedded as a base64 data URI. The group takes everything up to the
        ' closing quote.
        Dim png = Regex.Match(docs(0), "base64,([^""]+)").Groups(1).Value
        ' The barcode line of Receipt becomes a Code 128 image carrying B0042.
        Assert.Equal("CODE_128:B0042", Decode(Convert.FromBase64String(png)))

        ' Saved as one file per slip.
        utils.ConvertAndSaveHtml(opos, dir & "bill.html")
        ' ConvertAndSaveHtml adds "_doc_N" before the extension, one file per slip, with the same
        ' content ConvertHtml returned.
        Assert.Equal(docs, {File.ReadAllText(dir & "bill_doc_0.html"), File.ReadAllText(dir & "bill_doc_1.html")})

        ' The barcode files a label or receipt embeds: Code 39 and Code 128, across and turned upright.
        Dim code39 = BarcodeUtils.GetBarcodeFile("TEA-42", BarcodeUtils.BarcodeType.Code39, BarcodeUtils.BarcodeOriantation.Vartical)
        ' No orientation is given, so this one is drawn across.
        Dim code128 = BarcodeUtils.GetBarcodeFile("Tea 42", BarcodeUtils.BarcodeType.Code128)
        Assert.Equal({"CODE_39:TEA-42", "CODE_128:Tea 42"}, {Decode(File.ReadAllBytes(code39)), Decode(File.ReadAllBytes(code128))})
        Using upright As Image = Image.FromFile(code39)
            ' The vertical option gives an image 110 wide and 420 high, taller than wide.
            Assert.Equal(New Size(110, 420), upright.Size)
        End Using
        ' Only the PNG is written: no empty file is left beside it.
        Assert.False(File.Exists(code128.Substring(0, code128.Length - 4)))
        ' Data outside the code's character set gives no file.
        Assert.Equal("", BarcodeUtils.GetBarcodeFile("TEA €", BarcodeUtils.BarcodeType.Code39))
    End Sub

    <Fact>
    Public Sub HtmlPrinterSpoolsEachSlipAsHtmlOrReturnsIt()
        Dim opos = "INSERT INTO OPOSMaster (OPOSID, OPOSName, OPOSType, DriverType, DevicePort, PNoOfCols, NoOfColsCondense, NumberOfCopy, PNoOfLinesBeforePrint, PNoOfLinesAfterPrint, " &
            "PCutPaperAfterPrint, OpenDrawer, PrintLogo, LDDisplayMode, LDBlinkRate, LDNoOfLine, LDNoOfCharacter, HTMLCSSStyle, StandardNormal, StandardBold, CondenseNormal, CondenseBold, " &
            "DblWidthNormal, DblWidthBold, CenterAlign, LeftAlign, CutCommand, BuzzerCommand, CashDrawerCommand, BarcodeCommand) VALUES "
        ' WebPrn carries the CSS 'body{width:58mm}' in HTMLCSSStyle, and station WebPOS uses it as
        ' its bill printer.
        TestDb.Exec("DELETE FROM OPOSMaster WHERE OPOSID = 1301; DELETE FROM StationMaster WHERE StationID = 1301; " &
            opos & "(1301, 'WebPrn', 1, 213, 0, 40, 0, 1, 0, 0, 0, 58, 0, '', 0, 2, 20, 'body{width:58mm}', '', '', '', '', '', '', '', '', '', '', '', ''); " &
            "INSERT INTO StationMaster (StationID, StationName, BillPrinter, CashDrawer, BCPrinterID, LocalKOT) VALUES (1301, 'WebPOS', 1301, 0, 0, 0)")
        ' ServerLocation is shared, so each test points it at its own folder.
        Printing.ServerLocation = dir
        Dim pos As New Printing
        pos.SetVariables(TestDb.ConnectionString, "WebPOS", "<Options />", "<Options />")

        ' The receipt is spooled as two .txt files holding HTML, one per slip, named after printer
        ' WebPrn, job B42 and copy 1.
        Assert.True(pos.MakePrintingFile("WebPOS", Receipt, "WebPrn", 42, "B"))
        ' Paths relative to the folder with forward slashes, sorted so the comparison does not
        ' depend on the file system's order.
        Dim files = Directory.GetFiles(dir, "*", SearchOption.AllDirectories).Select(Function(f) f.Substring(dir.Length).Replace("\", "/")).OrderBy(Function(f) f).ToArray()
        Assert.Equal({"FR6WebPOS/WebPrn.B42.1_doc_0.txt", "FR6WebPOS/WebPrn.B42.1_doc_1.txt"}, files)
        Dim slip = File.ReadAllText(dir & files(0))
        ' The printer row's HTMLCSSStyle is placed inline in a style element.
        Assert.Contains("<style>body{width:58mm}</style>", slip)
        Assert.Contains(">CAFE ROMA</span>", slip)

        Dim html As String = ""
        ' With the HTML return type, the documents come back in strReturnString, joined by "&&".
        Assert.True(pos.MakePrintingFile("WebPOS", Receipt, "WebPrn", 43, "B", iReturnType:=WebServicePrintResultType.HTML, strReturnString:=html))
        Assert.Equal(slip & "&&" & File.ReadAllText(dir & files(1)), html)
        ' Still two files: the returned job 43 spooled nothing.
        Assert.Equal(2, Directory.GetFiles(dir, "*", SearchOption.AllDirectories).Length)
    End Sub

    <Fact>
    Public Sub PrintingToAPrinterThatIsNotInstalledFailsAtOnce()
        Dim opos = dir & "bill.txt"
        File.WriteAllText(opos, Receipt)
        Dim utils As New HtmlPrintUtils
        ' A printer that does not exist gives False straight away, with no exception.
        Assert.False(utils.ConvertAndPrint(opos, True, "NoSuchPrinter"))
        File.WriteAllText(dir & "bill.html", utils.ConvertHtml(opos))
        ' Printing a saved HTML file fails the same way.
        Assert.False(utils.PrintHtmlFile(dir & "bill.html", True, "NoSuchPrinter"))
    End Sub
End Class
