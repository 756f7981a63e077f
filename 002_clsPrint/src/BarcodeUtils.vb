' Renders a string as a Code 39 or Code 128 barcode PNG with ZXing's BarcodeWriter, either as a
' byte array or as a file in the temp folder. GetBarcodeFile picks one of four renderers by
' symbology and orientation, then writes that renderer's bytes to a randomly named .png. Each
' renderer builds its own writer with fixed pixel sizes. The vertical variants render a wide image
' and then turn it a quarter turn. No state is shared between calls.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports ZXing

Public Class BarcodeUtils

    Public Enum BarcodeType
        Code39
        Code128
    End Enum

    Public Enum BarcodeOriantation
        Horizontal
        Vartical
    End Enum

    ''' <summary>
    ''' Returns the full path of the written PNG, or an empty string when rendering or writing
    ''' throws, so callers must test for "" rather than catch. Any orientation other than Vartical
    ''' uses the horizontal renderer.
    ''' </summary>
    Public Shared Function GetBarcodeFile(barcodeData As String, type As BarcodeType, Optional oriantation As BarcodeOriantation = BarcodeOriantation.Horizontal) As String
        ' Combining the temp folder with a random name gives each call its own file name.
        Dim fName As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".png")
        Try
            Select Case type
                Case BarcodeType.Code128
                    Select Case oriantation
                        Case BarcodeOriantation.Vartical
                            File.WriteAllBytes(fName, getBarCode128Vertical(barcodeData))
                        Case Else
                            File.WriteAllBytes(fName, getBarCode128Horizontal(barcodeData))
                    End Select
                Case BarcodeType.Code39
                    Select Case oriantation
                        Case BarcodeOriantation.Vartical
                            File.WriteAllBytes(fName, getBarCode39Vertical(barcodeData))
                        Case Else
                            File.WriteAllBytes(fName, getBarCode39Horizontal(barcodeData))
                    End Select
                Case Else
                    ' A value outside the two symbologies throws here, and the Catch below turns
                    ' that into the "" result.
                    Throw New Exception()
            End Select
        Catch ex As Exception
            Return ""
        End Try
        Return fName
    End Function

    ''' <summary>
    ''' Draws Code 39 at 125 by 100 pixels. Unlike the Code 128 horizontal renderer, it does not set
    ''' PureBarcode.
    ''' </summary>
    Public Shared Function getBarCode39Horizontal(s As String) As Byte()
        Dim writer As New BarcodeWriter()
        Dim stream As New MemoryStream()
        writer.Format = BarcodeFormat.CODE_39
        writer.Options = New ZXing.Common.EncodingOptions()
        writer.Options.Width = 125
        writer.Options.Height = 100

        Dim result As Bitmap = writer.Write(s)

        result.Save(stream, ImageFormat.Png)
        Dim bFile As Byte() = CType(stream.GetBuffer(), Byte())

        Return bFile
    End Function

    Public Shared Function getBarCode39Vertical(s As String) As Byte()
        Dim writer As New BarcodeWriter()
        Dim stream As New MemoryStream()
        writer.Format = BarcodeFormat.CODE_39
        writer.Options = New ZXing.Common.EncodingOptions()
        ' The image is rendered 420 wide by 110 high, so after the quarter turn it is 110 wide by
        ' 420 high.
        writer.Options.Width = 420
        writer.Options.Height = 110

        Dim result As New Bitmap(writer.Write(s)) ' a copy: Mono's libgdiplus crashes rotating the bitmap as rendered

        ' Rotate90FlipNone turns the image clockwise, so the code reads from top to bottom.
        result.RotateFlip(System.Drawing.RotateFlipType.Rotate90FlipNone)

        result.Save(stream, ImageFormat.Png)
        Dim bFile As Byte() = CType(stream.GetBuffer(), Byte())

        Return bFile
    End Function

    ''' <summary>
    ''' Opos2Html uses this renderer to embed receipt barcodes.
    ''' </summary>
    Public Shared Function getBarCode128Horizontal(s As String) As Byte()
        Dim writer As New BarcodeWriter()
        Dim stream As New MemoryStream()
        writer.Format = BarcodeFormat.CODE_128
        writer.Options = New ZXing.Common.EncodingOptions()
        writer.Options.Width = 100
        writer.Options.Height = 80
        ' PureBarcode leaves out the text line under the bars. Opos2Html prints the value as its
        ' own span below the image instead.
        writer.Options.PureBarcode = True

        Dim result As Bitmap = writer.Write(s)

        result.Save(stream, ImageFormat.Png)
        Dim bFile As Byte() = CType(stream.GetBuffer(), Byte())

        Return bFile
    End Function

    Public Shared Function getBarCode128Vertical(s As String) As Byte()
        Dim writer As New BarcodeWriter()
        Dim stream As New MemoryStream()
        writer.Format = BarcodeFormat.CODE_128
        writer.Options = New ZXing.Common.EncodingOptions()
        writer.Options.Width = 420
        writer.Options.Height = 110

        Dim result As New Bitmap(writer.Write(s)) ' a copy: Mono's libgdiplus crashes rotating the bitmap as rendered

        result.RotateFlip(System.Drawing.RotateFlipType.Rotate90FlipNone)

        result.Save(stream, ImageFormat.Png)
        Dim bFile As Byte() = CType(stream.GetBuffer(), Byte())

        Return bFile
    End Function

End Class
