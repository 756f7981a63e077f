''' <summary>
''' Checks the shared helpers that the printing code builds text and SQL with against exact strings,
''' so spacing inside those strings is part of each result. The helpers cover option lookup in an
''' &lt;Options&gt; string, padding, tilde lists, number formats and CONVERT fragments, date and
''' location WHERE clauses, and GZip compression. The digit counts set on Printing are Shared, so
''' they stay set for later tests in the same process.
''' </summary>
Public Class MdlStandardTests

    <Fact>
    Public Sub GetOptionDataReadsTheOptionByItsNumber()
        Dim opts = "<Options><OptID708>115</OptID708><OptID984 UserData=""Two"">2</OptID984><OptID660>1</OptID660></Options>"
        ' Options are found by element number: PrintDecimalPlaceQty reads OptID708 and
        ' PrintDecimalPlaceAmt reads OptID984.
        Assert.Equal("115", GetOptionData(opts, OptionID.PrintDecimalPlaceQty))
        Assert.Equal("2", GetOptionData(opts, OptionID.PrintDecimalPlaceAmt))
        ' True returns the UserData attribute; the next check shows that an element without one
        ' falls back to its text.
        Assert.Equal("Two", GetOptionData(opts, OptionID.PrintDecimalPlaceAmt, True))
        Assert.Equal("1", GetOptionData(opts, OptionID.PrintMemoTime, True))
        ' An absent option, or an empty options string, gives an empty string.
        Assert.Equal("", GetOptionData(opts, OptionID.PrintKOT))
        Assert.Equal("", GetOptionData("", OptionID.PrintKOT))
    End Sub

    <Fact>
    Public Sub PadCharacterFillsToTheWidthOnTheChosenSide()
        Assert.Equal("   ab", PadCharacter("ab", 5))
        Assert.Equal("ab***", PadCharacter("ab", 5, "*", FillDirection.FillAtRight))
        ' Centring ab in 5 leaves 3 fill characters; the odd one goes right by default and left
        ' when FillAtLeft is the second direction.
        Assert.Equal("-ab--", PadCharacter("ab", 5, "-", FillDirection.FillAtCenter))
        Assert.Equal("--ab-", PadCharacter("ab", 5, "-", FillDirection.FillAtCenter, FillDirection.FillAtLeft))
        Assert.Equal("x1", PadCharacter("1", 2, "x"))
        ' Text longer than the width is returned whole.
        Assert.Equal("toolong", PadCharacter("toolong", 4))
    End Sub

    <Fact>
    Public Sub FindCodeAtPositionSplitsTildeLists()
        Dim tag = "37~12~Bill.repx~Design~"
        Assert.Equal("37", FindCodeAtPosition(tag, "~", 1))
        Assert.Equal("Bill.repx", FindCodeAtPosition(tag, "~", 3))
        Assert.Equal("Design", FindCodeAtPosition(tag, "~", 4))
        ' Positions start at 1; a position past the last piece, or text with no delimiter at all,
        ' gives an empty string.
        Assert.Equal("", FindCodeAtPosition(tag, "~", 5))
        Assert.Equal("", FindCodeAtPosition("", "~", 1))
        Assert.Equal("", FindCodeAtPosition("37", "~", 1))
    End Sub

    <Fact>
    Public Sub DataFormatsFollowTheDigitSettings()
        Assert.Equal("##0", GetDataFormat(0))
        Assert.Equal("###0.000", GetDataFormat(3))
        Assert.Equal("", GetDataFormat(5))
        Printing.MainDigitAfterDecimalQty = 3
        Printing.MainDigitAfterDecimalRateANDAmount = 2
        Printing.MainDigitAfterDecimalPercent = 1
        ' Q takes the quantity digits, R and A the rate and amount digits, P the percent digits,
        ' and any other letter 0. The alias defaults to the column name, and False leaves out the
        ' AS part.
        Assert.Equal("CONVERT(Decimal(18, 3), Qty) AS Qty ", GetDataFormat4Query("Q", "Qty"))
        Assert.Equal("CONVERT(Decimal(18, 2), CD.Rate) AS Rate ", GetDataFormat4Query("R", "CD.Rate", "Rate"))
        Assert.Equal("CONVERT(Decimal(18, 2), Amt) ", GetDataFormat4Query("A", "Amt", "", False))
        Assert.Equal("CONVERT(Decimal(18, 1), Disc) AS D ", GetDataFormat4Query("P", "Disc", "D"))
        Assert.Equal("CONVERT(Decimal(18, 0), X) AS X ", GetDataFormat4Query("Z", "X"))
    End Sub

    <Fact>
    Public Sub CreateDateWhereCondQuotesOneDateAndTakesARangeAsGiven()
        Dim day = "CONVERT(DATETIME, CONVERT(VARCHAR, S.VoucherDate, 111), 102)"
        ' The column goes through VARCHAR style 111 and back, which drops its time; a single date
        ' is quoted with inner quotes doubled, and equality is the default operator.
        Assert.Equal(day & " = " & " CONVERT(DateTime, '01/02/2024', 102) ", CreateDateWhereCond("S.VoucherDate", "01/02/2024"))
        Assert.Equal(day & " <= " & " CONVERT(DateTime, '01/02/2024 23:59', 102) ",
                     CreateDateWhereCond("S.VoucherDate", "01/02/2024 23:59", "", Operators.LessThanEquals))
        Assert.Equal(day & " <> " & " CONVERT(DateTime, '0''1', 102) ", CreateDateWhereCond("S.VoucherDate", "0'1", "", Operators.NotEquals))
        ' With a second date the helper writes BETWEEN and takes both values as passed, so the
        ' caller supplies their quotes.
        Assert.Equal(day & " BETWEEN CONVERT(DateTime, '01/01/2024 08:00', 102) AND CONVERT(DateTime, '01/31/2024', 102) ",
                     CreateDateWhereCond("S.VoucherDate", "'01/01/2024 08:00'", "'01/31/2024'"))
    End Sub

    <Fact>
    Public Sub CreateLocationWhereConditionCoversOneManyAndAll()
        Assert.Equal("(L.LocationID = 4)", CreateLocationWhereCondition("L.LocationID", "4"))
        Assert.Equal("(L.LocationID = 4 OR L.LocationID = 7)", CreateLocationWhereCondition("L.LocationID", "4~7~"))
        ' 0, and -1 through the integer overload, give the always-true ( 1 = 1 ) for all
        ' locations.
        Assert.Equal("( 1 = 1 )", CreateLocationWhereCondition("L.LocationID", "0"))
        Assert.Equal("(L.LocationID = 9)", CreateLocationWhereCondition("L.LocationID", 9))
        Assert.Equal("( 1 = 1 )", CreateLocationWhereCondition("L.LocationID", -1))
    End Sub

    <Fact>
    Public Sub CompressedDataRoundTrips()
        Dim text = "UPDATE KOTData SET Copies = 2 WHERE PrinterName = N'Kitchen'"
        Using z As New GZipStream(New MemoryStream(CompressData(text)), CompressionMode.Decompress), r As New StreamReader(z)
            Assert.Equal(text, r.ReadToEnd())
        End Using

        Dim ds As New DataSet
        Dim t = ds.Tables.Add("KOTData")
        t.Columns.Add("PrinterName", GetType(String))
        t.Columns.Add("Copies", GetType(Integer))
        t.Rows.Add("Kitchen", 2)
        Dim ms As New MemoryStream
        Using z As New GZipStream(ms, CompressionMode.Compress)
            Call New BinaryFormatter().Serialize(z, ds)
        End Using
        ' The Using block closes the GZip stream before ToArray, which writes its last block;
        ' DeCompressDataSet undoes the GZip plus BinaryFormatter pair.
        Dim back = Printing.DeCompressDataSet(ms.ToArray())
        Assert.Equal("Kitchen", back.Tables("KOTData").Rows(0)("PrinterName"))
        Assert.Equal(2, back.Tables("KOTData").Rows(0)("Copies"))
    End Sub

End Class
