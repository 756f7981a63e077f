' Converts an OPOS receipt print file into HTML for printing in a browser. GetHtml reads the file
' line by line and passes each line to ParseLine, which walks its characters. Escape sequences
' become alignment and font state, text becomes styled spans, separator lines become full-width
' spans, and a barcode line becomes an embedded Code 128 PNG. Alignment and font live in fields,
' so a setting carries over to later lines until changed or until a new document begins. A cut
' command closes the current document with HTML_Base_End plus "&&", and GetHtml opens a fresh
' document on the next line.
Imports System.IO
Imports System.Text

Public Class Opos2Html

    ''' <summary>
    ''' Every command starts with this character. ParseLine's skip counts match the lengths of these
    ''' constants: 4 for the alignment, bold, double-width and cut commands, and 3 for refresh and
    ''' condensed.
    ''' </summary>
    Private Const OPOS_ESC As String = Chr(&H1B)
    Private Const OPOS_LeftAlign As String = Chr(&H1B) & "|lA"
    Private Const OPOS_RightAlign As String = Chr(&H1B) & "|rA"
    Private Const OPOS_CenterAlign As String = Chr(&H1B) & "|cA"
    Private Const OPOS_RefreshCommand As String = Chr(&H1B) & "|N"
    Private Const OPOS_FontBold As String = Chr(&H1B) & "|bC"
    Private Const OPOS_FontDblWidth As String = Chr(&H1B) & "|2C"
    Private Const OPOS_CutCommand As String = Chr(&H1B) & "|fP"
    Private Const CondensedtCommand As String = Chr(&H1B) & "!" & Chr(&H3)
    ''' <summary>
    ''' Recognised only at the very start of a line, not in mid-line.
    ''' </summary>
    Private Const OPOS_BarcodeCommand As String = Chr(&H1D) & "w" & Chr(&H2)

    ''' <summary>
    ''' A line segment beginning with any of these becomes a section-separator span, but only when
    ''' no text precedes it on the line.
    ''' </summary>
    Private Const SECTION_SEPARATOR1 As String = "---"
    Private Const SECTION_SEPARATOR2 As String = "==="
    Private Const SECTION_SEPARATOR3 As String = "***"
    Private Const SECTION_SEPARATOR_CSS As String = "section-separator"

    ''' <summary>
    ''' This is the default stylesheet; a non-blank css passed to New replaces it whole. It is a
    ''' field rather than a constant so the constructor can assign it.
    ''' </summary>
    Private CSS = "*{margin: 0px;padding: 0px;}" +
                  "body{width: 80mm; font-family: Lucida Sans Typewriter;}" +
                  "div{white-space:nowrap;overflow:visible;width:100%}" +
                  "span{unicode-bidi:bidi-override}" +
                  ".border-bottom{border-bottom-style:dashed;border-bottom-width:1px;border-bottom-color:#000;padding-bottom:5px}" +
                  ".section-separator{width:100%;font-size: 18px;white-space:nowrap;overflow:hidden}" +
                  ".text-center{text-align:center}" +
                  ".text-left{text-align:left}" +
                  ".text-right{text-align:right}" +
                  ".text-bold{font-size:12px;font-weight:bold;}" +
                  ".text-normal{font-size:12px;font-weight:normal; }" +
                  ".text-double-width{font-size:23px;font-weight:bold}" +
                  "@media print{.padder{font-size:5px;padding-top:60px}}"

    ''' <summary>
    ''' The &lt;#CSS&gt; placeholder is filled with CSS each time a document starts. The outer div
    ''' opened here is closed by HTML_Base_End.
    ''' </summary>
    Const HTML_Base_Start As String = "<!DOCTYPE HTML>" +
                                      "<html><head><meta charset='UTF-8' />" +
                                      "<title></title>" +
                                      "<style><#CSS></style>" +
                                      "</head>" +
                                      "<body><div>"

    ''' <summary>
    ''' Closes a document with a centred padder block, then closes the outer div, body and html
    ''' opened by HTML_Base_Start.
    ''' </summary>
    Dim HTML_Base_End = "<div class=""text-center padder"" ><br /><br />_</div></div></body></html>"

    Public Enum Alignment
        Left
        Right
        Center
    End Enum

    Public Enum Font
        Normal
        Bold
        DoubleWidth
    End Enum


    ''' <summary>
    ''' This state is shared across lines and reset by GetHtml only when a new document starts after
    ''' a cut.
    ''' </summary>
    Private CurrentAlignment As Alignment = Opos2Html.Alignment.Left
    Private CurrentFont As Font = Opos2Html.Font.Normal

    ''' <summary>
    ''' Wraps the pending text in a span carrying the current alignment and font classes, then
    ''' empties printSegment through ByRef so the caller starts a new segment. On a mixed-size line
    ''' in double-width font, "&amp;nbsp;" padding turns back into spaces and is trimmed, so the
    ''' cell holds only its text.
    ''' </summary>
    Private Function GetSpan(ByRef printSegment As String, bHasMultisize As Boolean) As String
        'fallback
        Dim bShouldPushRight As Boolean = False
        If (CurrentFont = Opos2Html.Font.DoubleWidth And bHasMultisize) Then
            bShouldPushRight = True
            printSegment = printSegment.Replace("&nbsp;", " ").Trim()
        End If

        Dim res As String = "<span class="""
        res += GetCssClass(CurrentAlignment) + " "
        res += GetCssClass(CurrentFont)
        res += """ >" + printSegment + "</span>"
        printSegment = ""
        Return res
    End Function

    Public Sub New(Optional css As String = "")
        If Not String.IsNullOrWhiteSpace(css) Then
            Me.CSS = css
        End If
    End Sub

    ''' <summary>
    ''' True only when the line has a double-width command together with a bold, refresh or
    ''' condensed command. For example, ESC|2C "TOTAL" ESC|N "12.00" gives True.
    ''' </summary>
    Private Function HasMultipleFontSize(line As String) As Boolean
        Return line.Contains(OPOS_FontDblWidth) _
               And (line.Contains(OPOS_FontBold) Or line.Contains(OPOS_RefreshCommand) Or line.Contains(CondensedtCommand))
    End Function

    ''' <summary>
    ''' Returns one div per line, or a table inside a div for mixed sizes. HTML_Base_End and
    ''' "&amp;&amp;" are appended when a cut command appeared anywhere in the line.
    ''' </summary>
    Private Function ParseLine(line As String) As String
        Dim needExtraLineSeparator As Boolean = False
        Dim OposCommnadText As String = ""
        Dim printSegment As String = ""
        Dim isNewSegment As Boolean = True

        Dim needCut As Boolean = False

        Dim bHasMultisize = HasMultipleFontSize(line)

        Dim LineSpans As New System.Text.StringBuilder
        Dim index As Integer = 0
        While (index < line.Length)
            If (Asc(line.Chars(index))).Equals(Asc(OPOS_ESC)) Then

                ' Flushes pending text before the command changes state, so text before the
                ' command keeps the old style.
                If (printSegment.Length > 0) Then
                    LineSpans.Append(GetSpan(printSegment, bHasMultisize))
                End If

                OposCommnadText = line.Substring(index)

                If (OposCommnadText.StartsWith(OPOS_LeftAlign)) Then
                    index += 4
                    CurrentAlignment = Opos2Html.Alignment.Left
                ElseIf (OposCommnadText.StartsWith(OPOS_RightAlign)) Then
                    index += 4
                    CurrentAlignment = Opos2Html.Alignment.Right
                ElseIf (OposCommnadText.StartsWith(OPOS_CenterAlign)) Then
                    index += 4
                    CurrentAlignment = Opos2Html.Alignment.Center
                ElseIf (OposCommnadText.StartsWith(OPOS_RefreshCommand)) Then
                    index += 3
                    CurrentFont = Opos2Html.Font.Normal
                ElseIf (OposCommnadText.StartsWith(OPOS_FontBold)) Then
                    index += 4
                    CurrentFont = Opos2Html.Font.Bold
                ElseIf (OposCommnadText.StartsWith(OPOS_FontDblWidth)) Then
                    index += 4
                    CurrentFont = Opos2Html.Font.DoubleWidth
                ElseIf (OposCommnadText.StartsWith(OPOS_CutCommand)) Then
                    index += 4
                    needCut = True
                ElseIf (OposCommnadText.StartsWith(CondensedtCommand)) Then
                    index += 3
                    'No extra opration, just dont print this or we will have an empty span
                Else
                    index += 1
                End If
            Else
                ' Tests the whole line, not the current position. The prefix does not begin with
                ' the escape character, so a barcode line reaches this branch at index 0.
                If line.StartsWith(OPOS_BarcodeCommand) Then
                    ' The barcode data is whatever follows "{A" when present, otherwise everything
                    ' after the prefix.
                    index = line.IndexOf("{A")
                    If index >= 0 Then
                        OposCommnadText = line.Substring(index + 2)
                    Else
                        OposCommnadText = line.Substring(OPOS_BarcodeCommand.Length)
                    End If
                    index += OposCommnadText.Length
                    ' Returns at once, so nothing else on a barcode line is parsed. The value
                    ' appears below the image as a normal-font span.
                    Return "<div class=""text-center "" ><br /><img src=""data:image/png;base64," + Convert.ToBase64String(BarcodeUtils.getBarCode128Horizontal(OposCommnadText.Trim())) + """ max-width=""100%"" height=""90px"" style=""margin-bottom:5px"" /><br><span class=""" + GetCssClass(Opos2Html.Font.Normal) + """ >" + OposCommnadText + "</span> </div>" & IIf(needCut, HTML_Base_End & "&&", "")
                End If

                OposCommnadText = line.Substring(index)
                ' Applies only when no text is pending. It takes the rest of the line, so any
                ' escape sequences after the separator become encoded text inside the span.
                If (printSegment.Length = 0 And (OposCommnadText.StartsWith(SECTION_SEPARATOR1) Or OposCommnadText.StartsWith(SECTION_SEPARATOR2) Or OposCommnadText.StartsWith(SECTION_SEPARATOR3))) Then
                    index += OposCommnadText.Length
                    LineSpans.Append("<span class=""" + GetCssClass(CurrentAlignment) + " " + GetCssClass(CurrentFont) + " section-separator" + """ >" + GetHtmlEncoded(OposCommnadText) + "</span>")
                    printSegment = ""
                    ' Marks the line's div with the section-separator class as well.
                    needExtraLineSeparator = True

                Else
                    ' Inside a run of three or more spaces, a space with spaces on both sides goes
                    ' through GetHtmlEncoded. A space next to any non-space stays literal, and the
                    ' first and last characters are always encoded. For "A   B", positions 1 and 3
                    ' stay literal and position 2 is encoded.
                    If (line.Chars(index) = " " And line.Length > index + 1 And index <> 0) Then
                        If (line.Chars(index + 1) = " " And line.Chars(index - 1) = " ") Then
                            printSegment += GetHtmlEncoded(line.Chars(index).ToString)
                        Else
                            printSegment += line.Chars(index)
                        End If
                    Else
                        'HTML 'escaping'
                        printSegment += GetHtmlEncoded(line.Chars(index).ToString)
                    End If
                    index += 1
                End If
            End If
        End While

        ' Flushes text left after the last command.
        If (printSegment.Length > 0) Then
            LineSpans.Append(GetSpan(printSegment, bHasMultisize))
        End If
        printSegment = LineSpans.ToString()

        ' The table layout is used only when the line actually produced more than one span.
        bHasMultisize = bHasMultisize And (AllIndexesOf(printSegment, "<span").Count > 1)
        If (bHasMultisize) Then
            'primitive multi-td:
            printSegment = ReplaceLastOccurrence(printSegment.Replace("<span", "<td").Replace("</span>", "</td>"),
                                                 "<td", "<td style=""text-align:right;""")
            Return "<div class=""" + GetCssClass(CurrentAlignment) + " " _
                    + IIf(needExtraLineSeparator, SECTION_SEPARATOR_CSS, "") _
                    + " " + IIf(bHasMultisize, "has-right", "") + """ ><table width=""100%""><tr>" + printSegment + "</tr></table></div>" _
                    & IIf(needCut, HTML_Base_End & "&&", "")
        Else
            Return "<div class=""" + GetCssClass(CurrentAlignment) + " " + IIf(needExtraLineSeparator, SECTION_SEPARATOR_CSS, "") + """ >" + printSegment + "</div>" & IIf(needCut, HTML_Base_End & "&&", "")
        End If
    End Function

    ''' <summary>
    ''' Joins the documents with "&amp;&amp;". A missing file yields a single empty document rather
    ''' than an error.
    ''' </summary>
    Public Function GetHtml(OposFilePath As String) As String
        Dim html As String = HTML_Base_Start.Replace("<#CSS>", CSS)
        Dim line As String
        Dim scrubbedLine As String
        If File.Exists(OposFilePath) Then
            Using sr As StreamReader = New StreamReader(OposFilePath)
                'while the stream has more data
                While sr.Peek() <> -1
                    line = sr.ReadLine()
                    ' Strips trailing spaces before parsing, so they never become encoded padding.
                    scrubbedLine = line.TrimEnd(" "c)
                    ' After a cut, the next line opens a new document and resets alignment and
                    ' font to their defaults.
                    If html.EndsWith("&&") And scrubbedLine <> vbCrLf Then
                        html += HTML_Base_Start.Replace("<#CSS>", CSS)
                        CurrentAlignment = Opos2Html.Alignment.Left
                        CurrentFont = Opos2Html.Font.Normal
                    End If
                    If (scrubbedLine.Trim() <> vbCrLf) Then
                        html += ParseLine(scrubbedLine)
                    End If
                End While
            End Using
        End If

        ' If the file ended with a cut, the last document is already closed and ends with "&&".
        ' Otherwise the final document is closed here.
        If Not html.EndsWith("&&") Then html &= HTML_Base_End
        Return html
    End Function

End Class
