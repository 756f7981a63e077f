Imports System.Security.AccessControl
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO.Compression

Partial Public Class Printing

#Region "Varibles"


#End Region

#Region "Form Variables"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Lets the binary formatter build only a data set and the types that its serialized form holds.
    ''' </summary>
    Private Class DataSetBinder
        Inherits SerializationBinder
        ''' <summary>
        ''' The formatter asks BindToType for every type it meets in the stream, and only the exact
        ''' types in this array are let through. A name that Type.GetType cannot resolve gives
        ''' Nothing, which is not in the array, so it is refused the same way as any other type.
        ''' </summary>
        Private Shared ReadOnly Allowed As Type() = {GetType(DataSet), GetType(System.Data.SerializationFormat), GetType(SchemaSerializationMode), GetType(PropertyCollection), GetType(Version), GetType(ArrayList), GetType(BitArray), GetType(Hashtable)}
        ''' <summary>
        ''' The type is resolved from the type name and assembly name that the stream carries. A
        ''' refusal throws SerializationException with the type name as its message, which stops the
        ''' whole Deserialize call.
        ''' </summary>
        Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
            Dim t As Type = Type.GetType(typeName & ", " & assemblyName)
            If Array.IndexOf(Allowed, t) < 0 Then Throw New SerializationException(typeName)
            Return t
        End Function
    End Class

    ''' <summary>
    ''' The bytes must be a GZip stream that wraps a binary-formatted DataSet. A Nothing array fails
    ''' when the MemoryStream is constructed, before anything is decompressed.
    ''' </summary>
    Public Shared Function DeCompressDataSet(ByVal byteArray() As Byte) As DataSet
        Dim dsTemp As DataSet
        Dim msDeCompressedStream As MemoryStream
        Dim bf As IFormatter
        Using msCompressedStream As New MemoryStream(byteArray)
            Using GZipSt As New GZipStream(msCompressedStream, CompressionMode.Decompress)
                msDeCompressedStream = New MemoryStream
                ' The whole decompressed payload is copied into memory first. CopyTo leaves the
                ' position at the end of that stream.
                GZipSt.CopyTo(msDeCompressedStream)
                bf = New BinaryFormatter() With {.Binder = New DataSetBinder()}
                ' Without this rewind, Deserialize would start reading at the end of the stream
                ' and fail.
                msDeCompressedStream.Position = 0
                ' The Object result is converted to DataSet by late binding. A root object that
                ' the binder allows but that is not a DataSet fails here with a cast error.
                dsTemp = bf.Deserialize(msDeCompressedStream)
            End Using
        End Using
        Return dsTemp
    End Function

    ''' <summary>
    ''' Turns rows queued by MakePrintingFile (the KOTData path) back into the same .dxt and .txt
    ''' files that MakePrintingFile writes directly. The result is True only when every row
    ''' succeeds: row 0 sets True, any failing row sets False, and later rows never set it back to
    ''' True. Nothing, no tables or no rows all return False.
    ''' </summary>
    Public Function MakePrintingFileLocal(ByVal ReturnData As Byte()) As Boolean

        'Program to create the file to "Print" by "Printing Program"

        Dim ds As DataSet
        If ReturnData IsNot Nothing Then
            ds = DeCompressDataSet(ReturnData)
            If ds.Tables.Count > 0 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    For RCount As Integer = 0 To ds.Tables(0).Rows.Count - 1
                        ' These column reads sit outside the Try, so a DBNull or a missing column
                        ' throws out of the method instead of being logged. The column names must
                        ' match those that PrintKOT creates.
                        Dim strStationName = CType(ds.Tables(0).Rows(RCount)("StationName"), String)
                        Dim strFileWrite = CType(ds.Tables(0).Rows(RCount)("printData"), String)
                        Dim strPrinterName = CType(ds.Tables(0).Rows(RCount)("PrinterName"), String)
                        Dim iKOTNumber = CType(ds.Tables(0).Rows(RCount)("KotNumber"), Integer)
                        Dim strPrintCase = CType(ds.Tables(0).Rows(RCount)("PrintCase"), String)
                        Dim iCopies = CType(ds.Tables(0).Rows(RCount)("Copies"), Integer)
                        Dim strTransaction = CType(ds.Tables(0).Rows(RCount)("Transaction"), String)
                        Dim strDateTime = CType(ds.Tables(0).Rows(RCount)("DateTime"), String)
                        Dim iNoOfCopies = CType(ds.Tables(0).Rows(RCount)("NoOfCopies"), Integer)
                        Dim strFileName As String
                        Dim fs As FileStream
                        Dim sw As StreamWriter
                        Dim fssec As FileSecurity
                        ' The same rule, full control for Everyone, is attached to the folder and
                        ' to each file created below.
                        Dim ds1 As FileSystemAccessRule = New FileSystemAccessRule("Everyone", FileSystemRights.FullControl, AccessControlType.Allow)
                        Try
                            ''Checks for directory existence and if not exists, will create the directory
                            If Not My.Computer.FileSystem.DirectoryExists(ServerLocation + "FR6" + strStationName) Then
                                ' ServerLocation is joined directly to "FR6" and the station name,
                                ' so it must end with a path separator. For example, station "K1"
                                ' gives the folder ServerLocation + "FR6K1".
                                Dim diFolder As New System.Security.AccessControl.DirectorySecurity
                                diFolder.AddAccessRule(ds1)
                                IO.Directory.CreateDirectory(ServerLocation + "FR6" + strStationName, diFolder)
                            End If
                            ''Checks for directory existence and if not exists, will create the directory

                            strFileName = ServerLocation.ToString + "FR6" + strStationName + "\" + strPrinterName + "." + strPrintCase + CStr(iKOTNumber) + strTransaction + "." + CStr(iNoOfCopies) + ".dxt"

                            'Open Date file
                            If System.IO.File.Exists(strFileName) Then
                                ' The streams open with FileMode.Append, so an old file with the
                                ' same name is removed first. Otherwise the new text would be
                                ' added after the old content.
                                System.IO.File.Delete(strFileName)
                            End If

                            ' The .dxt file holds only the date and time text. When that text is
                            ' empty, no .dxt file is left, because any old one was deleted above.
                            If strDateTime <> "" Then
                                ' Open a file stream for buffered writing
                                fssec = New FileSecurity
                                fssec.AddAccessRule(ds1)
                                ' FileMode.Append creates the file when it is absent. The
                                ' FileSecurity is applied only when the file is created.
                                fs = New FileStream(strFileName, FileMode.Append, _
                                  FileSystemRights.WriteData, FileShare.ReadWrite, _
                                  8196, FileOptions.RandomAccess, fssec)
                                ' Create a stream writer on the underlying Filestream
                                sw = New StreamWriter(fs)

                                sw.BaseStream.Seek(0, SeekOrigin.End)
                                sw.WriteLine(strDateTime)
                                sw.Flush()
                                ' When finished, displose the stream writer (msut close filestream object also)
                                sw.Close()
                            End If

                            'Create File Name
                            strFileName = ServerLocation.ToString + "FR6" + strStationName + "\" + strPrinterName + "." + strPrintCase + CStr(iKOTNumber) + strTransaction + "." + CStr(iNoOfCopies) & ".txt"
                            ' Printer "P1", print case "K", KOT 12, transaction "" and copy number
                            ' 2 give "P1.K122.2.txt", next to "P1.K122.2.dxt".
                            If System.IO.File.Exists(strFileName) Then
                                System.IO.File.Delete(strFileName)
                            End If

                            ' Open a file stream for buffered Writing
                            fssec = New FileSecurity
                            fssec.AddAccessRule(ds1)
                            fs = New FileStream(strFileName, FileMode.Append, _
                              FileSystemRights.WriteData, FileShare.ReadWrite, _
                              8196, FileOptions.RandomAccess, fssec)

                            ' Create a stream writer on the underlying Filestream
                            sw = New StreamWriter(fs)

                            ' Move to the end of the file
                            sw.BaseStream.Seek(0, SeekOrigin.End)

                            ' Write the notepad data
                            sw.WriteLine(strFileWrite)
                            sw.Flush()
                            ' When finished, displose the stream writer
                            ' (this must also close and dispose the Filestream
                            ' object)
                            sw.Close()

                            ' Only the first row can set True. See the method comment for how the
                            ' final result is formed.
                            If RCount = 0 Then MakePrintingFileLocal = True
                        Catch ex As Exception
                            ' The error is logged at Message level, and the loop goes on with the
                            ' next row.
                            log4net1.logger.Log(ex.Message, LogType.Message)
                            MakePrintingFileLocal = False
                        End Try
                    Next
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Has three outcomes. StringData returns the text with no output. A supplied KOTData table
    ''' gets one row per copy. Otherwise .dxt and .txt files are written per copy under the station
    ''' folder. The number of copies comes from the iNoOfCopies field that SetDeviceVariable fills;
    ''' the iCopies argument is only stored in the Copies column.
    ''' </summary>
    Public Function MakePrintingFile(ByVal strStationName As String, ByVal strFileWrite As String, ByVal strPrinterName As String, ByVal iKOTNumber As Integer, Optional ByVal strPrintCase As String = "", Optional ByVal iCopies As Integer = 0, Optional ByVal strTransaction As String = "", Optional ByVal strDateTime As String = "", Optional ByRef KOTData As DataTable = Nothing, Optional ByVal iReturnType As Integer = WebServicePrintResultType.Null, Optional ByRef strReturnString As String = "") As Boolean

        'Program to create the file to "Print" by "Printing Program"
        If iReturnType = WebServicePrintResultType.StringData Then
            ' Returns before the copy loop, so nothing is written and no row is added.
            strReturnString = strFileWrite
            Return True
        End If
        Dim iCopyCount As Integer
        Dim ds As FileSystemAccessRule = New FileSystemAccessRule("Everyone", FileSystemRights.FullControl, AccessControlType.Allow)
        Try
            ' A value of 0 is written back to the shared field as 1, so later calls also see 1. A
            ' negative value skips the loop, and the method returns True without writing anything.
            If iNoOfCopies = 0 Then iNoOfCopies = 1
            ' Each copy gets its own number in the file name. For example, two copies give
            ' ".1.txt" and ".2.txt".
            For iCopyCount = 1 To iNoOfCopies
                Dim strFileName As String
                Dim strRightFileName As String
                Dim fs As FileStream
                Dim sw As StreamWriter
                Dim fssec As FileSecurity

                ' The NoOfCopies column holds the copy index, not the total. MakePrintingFileLocal
                ' puts that index into the file name, so its files match the ones written below.
                If KOTData IsNot Nothing Then
                    Dim row As DataRow = KOTData.NewRow
                    row("printData") = strFileWrite
                    row("StationName") = strStationName
                    row("PrinterName") = strPrinterName
                    row("KotNumber") = iKOTNumber
                    row("PrintCase") = strPrintCase
                    row("Copies") = iCopies
                    row("Transaction") = strTransaction
                    row("DateTime") = strDateTime
                    row("NoOfCopies") = iCopyCount
                    KOTData.Rows.Add(row)
                    MakePrintingFile = True
                Else
                    ''Checks for directory existence and if not exists, will create the directory
                    If Not My.Computer.FileSystem.DirectoryExists(ServerLocation + "FR6" + strStationName) Then
                        Dim diFolder As New System.Security.AccessControl.DirectorySecurity
                        diFolder.AddAccessRule(ds)
                        IO.Directory.CreateDirectory(ServerLocation + "FR6" + strStationName, diFolder)
                    End If
                    ''Checks for directory existence and if not exists, will create the directory

                    strFileName = ServerLocation.ToString + "FR6" + strStationName + "\" + strPrinterName + "." + strPrintCase + CStr(iKOTNumber) + strTransaction + "." + CStr(iCopyCount) + ".dxt"

                    'Open Date file
                    If System.IO.File.Exists(strFileName) Then
                        System.IO.File.Delete(strFileName)
                    End If

                    ' The .dxt date file is written only when date text is given.
                    If strDateTime <> "" Then
                        ' Open a file stream for buffered writing
                        fssec = New FileSecurity
                        fssec.AddAccessRule(ds)
                        fs = New FileStream(strFileName, FileMode.Append, _
                          FileSystemRights.WriteData, FileShare.ReadWrite, _
                          8196, FileOptions.RandomAccess, fssec)
                        ' Create a stream writer on the underlying Filestream
                        sw = New StreamWriter(fs)

                        sw.BaseStream.Seek(0, SeekOrigin.End)
                        sw.WriteLine(strDateTime)
                        sw.Flush()
                        ' When finished, displose the stream writer (msut close filestream object also)
                        sw.Close()
                    End If

                    'Create File Name
                    strFileName = CStr(ServerLocation.ToString + "FR6" + strStationName + "\" + strPrinterName + "." + strPrintCase + CStr(iKOTNumber) + strTransaction + "." + CStr(iCopyCount) & ".txt" & IIf(iDeviceType = PrintDeviceType.PrintTypeHTML, "html", ""))
                    ' For HTML devices the text first goes to a ".txthtml" name, and
                    ' strRightFileName is the final ".txt" name. For example, "P1.K122.1.txthtml"
                    ' is converted and saved as "P1.K122.1.txt".
                    strRightFileName = ServerLocation.ToString + "FR6" + strStationName + "\" + strPrinterName + "." + strPrintCase + CStr(iKOTNumber) + strTransaction + "." + CStr(iCopyCount) + ".txt"

                    ' As in MakePrintingFileLocal, an existing file is removed because the stream
                    ' appends.
                    If System.IO.File.Exists(strFileName) Then
                        System.IO.File.Delete(strFileName)
                    End If
                    ' Open a file stream for buffered Writing
                    fssec = New FileSecurity
                    fssec.AddAccessRule(ds)
                    fs = New FileStream(strFileName, FileMode.Append, _
                      FileSystemRights.WriteData, FileShare.ReadWrite, _
                      8196, FileOptions.RandomAccess, fssec)

                    ' Create a stream writer on the underlying Filestream
                    sw = New StreamWriter(fs)

                    ' Move to the end of the file
                    sw.BaseStream.Seek(0, SeekOrigin.End)

                    ' Write the notepad data
                    sw.WriteLine(strFileWrite)
                    sw.Flush()
                    ' When finished, displose the stream writer
                    ' (this must also close and dispose the Filestream
                    ' object)
                    sw.Close()
                    ' The HTML step runs only after the writer is closed, so the converter reads
                    ' the complete intermediate file.
                    If (Me.iDeviceType = PrintDeviceType.PrintTypeHTML) Then
                        Dim html As HtmlPrintUtils = New HtmlPrintUtils
                        If (iReturnType = WebServicePrintResultType.HTML) Then
                            ' For the HTML return type the converted markup is returned and not
                            ' saved. Each copy overwrites strReturnString, so the last copy's
                            ' result remains.
                            strReturnString = html.ConvertHtml(strFileName, strHTMLCSSStyle)
                        Else
                            ' Otherwise the converted output is saved under the ".txt" name.
                            html.ConvertAndSaveHtml(strFileName, strRightFileName, strHTMLCSSStyle)
                        End If
                        ' The intermediate ".txthtml" file is removed. A failed delete is ignored
                        ' and leaves the file in place.
                        Try
                            System.IO.File.Delete(strFileName)
                        Catch ex As Exception
                        End Try
                    End If

                End If
            Next

            ' An exception in any copy returns False, and files from earlier copies stay on disk.
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds a fixed test text and sends it through MakePrintingFile with print case "T" and KOT
    ''' number 0. With no transaction text, the files are named like DeviceName + ".T0.1.txt", and
    ''' the copy count comes from the iNoOfCopies field.
    ''' </summary>
    Public Sub PrintTestPage(ByVal StationName As String, ByVal DeviceName As String, ByVal ModuleName As String, ByVal OPOSType As Integer, Optional ByVal iReturnType As Integer = WebServicePrintResultType.Null, Optional ByRef strReturnString As String = "")

        Dim strWrite As String = ""

        strWrite = "SyveRio : Test Page" & vbNewLine & vbNewLine
        strWrite = strWrite & "Dear Customer," & vbNewLine & vbNewLine
        strWrite = strWrite & "Check " & ModuleName & DeviceName & " on " & StationName & vbNewLine & vbNewLine
        strWrite = strWrite & "Thank you very much for using FusionERP 8." & vbNewLine
        strWrite = strWrite & "Your printer is working properly." & vbNewLine & vbNewLine & vbNewLine & vbNewLine
        ' Only for OPOS type 212 are the comma-separated codes turned into characters by
        ' ChangeToAsciiCharacter and appended after the blank lines.
        If OPOSType = 212 Then
            strWrite = strWrite & ChangeToAsciiCharacter("29,86,66,0,", ",", True) ''Code For Cutting Paper
        End If

        'Writes the Printing File
        Me.MakePrintingFile(StationName, strWrite, DeviceName, 0, "T", 0, "", "", Nothing, iReturnType, strReturnString)

    End Sub

    Public Sub OpenTestCashDrawer(ByVal StationName As String, ByVal DeviceName As String)

        ' "[None]" or an empty name means no drawer is configured, so nothing happens.
        If (DeviceName = "[None]" Or DeviceName = "") Then
            Exit Sub
        End If
        ' The name is stored in the shared field before InitializeCashDrawer runs.
        strTempCashDrawerName = DeviceName
        Me.InitializeCashDrawer()
        Try
            ' Open and Claim run only when the device is not already claimed. Open runs only from
            ' the Closed state. Claim waits up to 100 milliseconds.
            If CashDrawer.Claimed = False Then
                If CashDrawer.State = Microsoft.PointOfService.ControlState.Closed Then CashDrawer.Open()
                CashDrawer.Claim(100)
            End If
            ' The device is enabled only around OpenDrawer. It stays open and claimed afterwards.
            CashDrawer.DeviceEnabled = True
            CashDrawer.OpenDrawer()
            CashDrawer.DeviceEnabled = False
        Catch ex As Exception
            ' A failure to set DeviceEnabled is logged at Message level and any other failure at
            ' Errors level. Nothing is rethrown.
            If (ex.Message.Contains("Failed to set property DeviceEnabled")) Then
                log4net1.logger.Log(My.Resources.clsPrint.ErrorCashDrawer + " " + ex.Message, LogType.Message)
            Else
                log4net1.logger.Log(My.Resources.clsPrint.ErrorCashDrawer + " " + ex.Message, LogType.Errors)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Has four ends. An attachment export returns a file path in AttachmentFilePath. Fast print
    ''' prints with saved printer settings. Direct print shows the print dialog. Otherwise the
    ''' preview form opens modally.
    ''' </summary>
    Public Sub ShowPrintPreview(ByVal dsPreview As DataSet, ByVal strFile As String, ByVal iDesignTag As Integer, ByVal IsCheck As Boolean, Optional ByVal iAttachmentType As EmailAttachmentType = EmailAttachmentType.None, Optional ByVal bFastPrint As Boolean = False, Optional ByVal bDirectPrint As Boolean = False)

        ' Each call replaces the shared XRPreview, which ShowDesigner and the preview form use
        ' later.
        XRPreview = New DevExpress.XtraReports.UI.XtraReport
        Dim defaultAppPath As String
        Dim strAttachmentPath As String
        Dim myGuid As Guid
        Dim wDialog As DevExpress.Utils.WaitDialogForm
        ' With IsCheck False the layout is loaded before the data source is set. With IsCheck True
        ' the data source is set first, then the layout is loaded.
        If (IsCheck) = False Then

            'Binding The Data Source
            XRPreview.LoadLayout(strFile)
            XRPreview.DataSource = dsPreview

            ' Any attachment type other than None exports a file and returns before the preview
            ' form. A value not matched in the Select leaves the path without an extension and
            ' exports nothing, but still stores the path.
            If iAttachmentType = EmailAttachmentType.None Then
                wDialog = New DevExpress.Utils.WaitDialogForm("Please Wait")

                'Binding the report controller to runtime report
                frmPrint.PrintControl1.PrintingSystem = XRPreview.PrintingSystem

                XRPreview.CreateDocument(False)
                wDialog.Close()
            Else
                defaultAppPath = My.Application.Info.DirectoryPath
                Dim strFolderPath As String = "\TempList\"
                ' The GUID name keeps exports in TempList from overwriting each other.
                myGuid = Guid.NewGuid()
                strAttachmentPath = defaultAppPath + strFolderPath + myGuid.ToString
                Select Case iAttachmentType
                    Case EmailAttachmentType.CSV
                        strAttachmentPath += ".csv"
                        XRPreview.ExportToCsv(strAttachmentPath)
                    Case EmailAttachmentType.Excel
                        strAttachmentPath += ".xls"
                        XRPreview.ExportToXls(strAttachmentPath)
                    Case EmailAttachmentType.Image
                        strAttachmentPath += ".gif"
                        XRPreview.ExportToImage(strAttachmentPath, Imaging.ImageFormat.Gif)
                    Case EmailAttachmentType.MHT
                        strAttachmentPath += ".mht"
                        XRPreview.ExportToMht(strAttachmentPath)
                    Case EmailAttachmentType.PDF
                        strAttachmentPath += ".pdf"
                        XRPreview.ExportToPdf(strAttachmentPath)
                    Case EmailAttachmentType.RTF
                        strAttachmentPath += ".rtf"
                        XRPreview.ExportToRtf(strAttachmentPath)
                    Case EmailAttachmentType.Text
                        strAttachmentPath += ".txt"
                        XRPreview.ExportToText(strAttachmentPath)
                End Select
                ' The caller reads the exported file's path from this field.
                AttachmentFilePath = strAttachmentPath
                Return
            End If


        Else
            XRPreview.DataSource = dsPreview
            XRPreview.LoadLayout(strFile)
            wDialog = New DevExpress.Utils.WaitDialogForm("Please Wait")
            'Binding the report controller to runtime report
            frmPrint.PrintControl1.PrintingSystem = XRPreview.PrintingSystem

            XRPreview.CreateDocument(False)
            wDialog.Close()
        End If


        XRPreview.ExportOptions.PrintPreview.ShowOptionsBeforeExport = True
        XRPreview.ExportOptions.SetOptionVisibility(CType(268435456, DevExpress.XtraPrinting.ExportOptionKind), True)
        ' The Finally disposes the print tool on every path, including the one that goes on to
        ' show frmPrint. The preview form uses the printing system that was bound earlier.
        Dim reporttool As New DevExpress.XtraReports.UI.ReportPrintTool(XRPreview)
        Try
            If bFastPrint Then
                ' The relative file name is resolved against the current directory. Settings are
                ' loaded only if the file exists and are saved after printing, so the next fast
                ' print reuses them.
                If fsoFile.FileExists("RPS.ran") Then
                    reporttool.LoadPrinterSettings("RPS.ran")
                End If
                reporttool.PrintingSystem.ShowPrintStatusDialog = False
                reporttool.Print()
                reporttool.SavePrinterSettings("RPS.ran")
                Return
            ElseIf bDirectPrint Then
                reporttool.PrintDialog()
                Return
            End If
        Finally
            If reporttool IsNot Nothing Then DirectCast(reporttool, IDisposable).Dispose()
        End Try

        With frmPrint
            .PrintBarManager1.MainMenu.Visible = False
            .PrintBarManager1.ForceLinkCreate()

            ' A new button is created on every call, and its image is the last image in the bar
            ' manager's collection.
            Dim designButton1 As DevExpress.XtraBars.BarLargeButtonItem = New DevExpress.XtraBars.BarLargeButtonItem(.PrintBarManager1, "Change")
            designButton1.ImageIndex = DirectCast(designButton1.Images, DevExpress.Utils.ImageCollection).Images.Count - 1
            designButton1.Caption = ""
            designButton1.Description = "Change"
            designButton1.CaptionAlignment = DevExpress.XtraBars.BarItemCaptionAlignment.Bottom
            designButton1.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.Standard

            ''Display the text in a tooltip
            Dim tooltiptext1 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
            tooltiptext1.Items.AddTitle("Change")
            tooltiptext1.Items.Add("Modify document design")
            designButton1.SuperTip = tooltiptext1
            designButton1.CaptionAlignment = DevExpress.XtraBars.BarItemCaptionAlignment.Right
            designButton1.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph

            ' These shared fields hold the arguments, because Edit_Preview takes no parameters and
            ' must reopen the designer with the same data and layout.
            GLOBAL_dsTemp = dsPreview
            GLOBAL_strFileName = strFile
            GLOBAL_iTag = iDesignTag
            GLOBAL_IsCheck = IsCheck
            ' The click handler is attached to this call's new button.
            AddHandler designButton1.ItemClick, AddressOf Edit_Preview

            ' The check compares the first link's caption with the new button's caption, which is
            ' empty here. Otherwise the button is inserted beside an existing command button, that
            ' link is removed again, and the button is inserted at index 0 so it ends up first.
            If .PrintBarManager1.PreviewBar.ItemLinks(0).Caption = designButton1.Caption Then
            Else
                .PrintBarManager1.PreviewBar.ItemLinks.Insert(.PrintBarManager1.GetBarItemByCommand(CType(32, DevExpress.XtraPrinting.PrintingSystemCommand)).Links(0), designButton1)
                .PrintBarManager1.PreviewBar.ItemLinks.Remove(designButton1.Links(0))
                .PrintBarManager1.PreviewBar.ItemLinks.Insert(0, designButton1)
            End If

            ' The borderless form fills the area given by the WindowTop, WindowWidth and
            ' WindowHeight fields.
            .FormBorderStyle = Windows.Forms.FormBorderStyle.None
            .StartPosition = Windows.Forms.FormStartPosition.Manual
            .Location = New Point(0, WindowTop)
            .Size = New Size(WindowWidth, WindowHeight)

            ' A wait dialog still on screen is closed before the modal form opens.
            If wDialog IsNot Nothing Then
                If wDialog.Visible Then
                    wDialog.Close()
                End If
            End If
            ' ShowDialog blocks until the preview form closes.
            .ShowDialog()
        End With
    End Sub

    ''' <summary>
    ''' Closes any open preview forms first and replaces XRPreview before it checks the data. So an
    ''' empty first table still leaves the forms closed and the new report loaded. A data set with
    ''' no tables throws at the row check.
    ''' </summary>
    Public Sub ShowDesigner(ByVal dsDesigner As DataSet, ByVal strFile As String, ByVal iDesignTag As Integer)
        If (frmPrev.Visible = True) Then
            frmPrev.Close()
        End If
        If (frmPrint.Visible = True) Then
            frmPrint.Close()
        End If
        XRPreview = New DevExpress.XtraReports.UI.XtraReport

        'Binding the report controller to runtime report
        If strFile <> "" Then XRPreview.LoadLayout(strFile)
        If dsDesigner.Tables(0).Rows.Count < 1 Then
            Exit Sub
        Else
            ' The wait dialog covers only setting the data source and designer options, and is
            ' closed before the designer opens.
            Dim WaitDialog As New DevExpress.Utils.WaitDialogForm("Please Wait")

            XRPreview.DataSource = dsDesigner

            XRPreview.DesignerOptions.ShowDesignerHints = True
            XRPreview.DesignerOptions.ShowExportWarnings = True
            XRPreview.DesignerOptions.ShowPrintingWarnings = True

            WaitDialog.Close()
            ' A new designer form is created on each call and hosted as an MDI child that fills
            ' frmDesign.
            Dim designform As New DevExpress.XtraReports.UserDesigner.XRDesignFormEx
            With frmDesign
                .IsMdiContainer = True
                .ShowInTaskbar = False
                .FormBorderStyle = Windows.Forms.FormBorderStyle.None
                .StartPosition = Windows.Forms.FormStartPosition.Manual
                .Location = New Point(0, WindowTop)
                .Size = New Size(WindowWidth, WindowHeight)

                With designform
                    'Hiding the File Menu of the Design Bar Manager
                    DirectCast(.DesignBarManager, DevExpress.XtraBars.BarManager).MainMenu.Visible = False
                    'Binding Datasource to Run time Report
                    .OpenReport(XRPreview)
                    ' Giving the panel the layout file name lets a save from the designer write
                    ' back to that file.
                    If strFile <> "" Then
                        'Saving the report with filename
                        .DesignPanel.FileName = strFile
                    End If
                    DirectCast(designform, DevExpress.XtraEditors.XtraForm).LookAndFeel.SetFlatStyle()

                    .MdiParent = frmDesign
                    .Dock = DockStyle.Fill
                    .FormBorderStyle = Windows.Forms.FormBorderStyle.None
                    .Show()
                End With

                ' frmDesign is shown modally, so this call returns only after the designer closes.
                .ShowDialog()
            End With

        End If

    End Sub


    ''' <summary>
    ''' Handles the preview's design button and ignores the click arguments. It uses the shared
    ''' fields that ShowPrintPreview set.
    ''' </summary>
    Private Sub Edit_Preview()
        Me.ShowDesigner(GLOBAL_dsTemp, GLOBAL_strFileName, GLOBAL_iTag)
    End Sub

    ''' <summary>
    ''' Shows a message box first, then opens, claims (100 ms timeout) and enables the LineDisplay
    ''' device named "BCD". The blink rate key must already be in LD_HashTable.
    ''' </summary>
    Public Sub LoadPoleDisplay()
        MsgBox("Hi! This is Testing")
        Me.POSEx = New Microsoft.PointOfService.PosExplorer
        Me.Display = Me.POSEx.GetDevice("LineDisplay", "BCD")
        Me.POSDisplay = Me.POSEx.CreateInstance(Me.Display)
        Me.POSDisplay.Open()
        Me.POSDisplay.Claim(100)
        Me.POSDisplay.DeviceEnabled = True
        Me.POSDisplay.BlinkRate = Me.LD_HashTable.Item(Printing.LDKey.iCDBlinkRate)
        Me.POSDisplay.ClearText()
    End Sub

    ''' <summary>
    ''' Escape sets mCloseAllowed to False, then closes the first MDI child, the designer added by
    ''' ShowDesigner, and then frmDesign itself. With no child present, MdiChildren(0) throws.
    ''' </summary>
    Private Sub frmDesign_KeyUp(sender As Object, e As KeyEventArgs) Handles frmDesign.KeyUp

        Dim code = e.KeyCode
        Select Case code
            Case Keys.Escape
                mCloseAllowed = False
                frmDesign.MdiChildren(0).Close()
                frmDesign.Close()

        End Select

    End Sub

    Private Sub frmDesign_FormClosing(sender As Object, e As FormClosingEventArgs) Handles frmDesign.FormClosing
    End Sub

    ''' <summary>
    ''' KeyPreview sends key presses to frmDesign before the focused designer controls, so the
    ''' Escape handler above can fire.
    ''' </summary>
    Private Sub frmDesign_Load(sender As Object, e As EventArgs) Handles frmDesign.Load
        Me.frmDesign.KeyPreview = True
    End Sub


#End Region


End Class
