' Stand-in for the ComponentOne FlexGrid control (C1.Win.C1FlexGrid) as the grid printing code uses it:
' a grid of cell values that saves and loads itself as comma text and prints its cells through PrintDocument.
Namespace C1.Win.C1FlexGrid

    Public Enum BorderStyleEnum
        None
        Flat
    End Enum

    Public Enum AllowMergingEnum
        None
        Free
        Spill
    End Enum

    Public Enum HighLightEnum
        Always
        WithFocus
        Never
    End Enum

    Public Enum TextAlignEnum
        LeftCenter
        CenterCenter
        RightCenter
    End Enum

    Public Enum FileFormatEnum
        TextComma
    End Enum

    <Flags>
    Public Enum FileFlags
        None = 0
        AsDisplayed = 1
    End Enum

    <Flags>
    Public Enum PrintGridFlags
        None = 0
        ShowPreviewDialog = 1
        ShowPrintDialog = 2
    End Enum

    Public Class C1FlexGrid
        Inherits Control

        ''' <summary>
        ''' A new collection starts empty with no fixed items, whereas a new C1FlexGrid starts with
        ''' fixed and scrollable rows and columns already in place.
        ''' </summary>
        Public ReadOnly Property Rows As New RowCollection
        Public ReadOnly Property Cols As New ColumnCollection
        Public ReadOnly Property Styles As New CellStyleCollection
        Public Property AllowMerging As AllowMergingEnum
        ''' <summary>
        ''' HighLight, TopRow and LeftCol are only stored and nothing here reads them, so setting
        ''' TopRow or LeftCol does not scroll as it does in the real grid.
        ''' </summary>
        Public Property HighLight As HighLightEnum
        Public Property TopRow As Integer
        Public Property LeftCol As Integer
        ''' <summary>The comma text carries values only; the fixed row count a file was saved with comes back with it.</summary>
        Private ReadOnly savedFixedRows As New Dictionary(Of String, Integer)

        Default Public Property Item(row As Integer, col As Integer) As Object
            Get
                Dim value As Object = Nothing
                Rows(row).Values.TryGetValue(col, value)
                Return value
            End Get
            Set(value As Object)
                Rows(row).Values(col) = value
            End Set
        End Property

        ''' <summary>Inserts a row at index, its cells filled from the tab-separated text.</summary>
        Public Sub AddItem(text As String, index As Integer)
            Dim row As New Row
            Dim values = text.Split(ControlChars.Tab)
            For c = 0 To values.Length - 1
                If values(c) <> "" Then row.Values(c) = values(c)
            Next
            Rows.Insert(index, row)
        End Sub

        Public Function GetCellRange(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer) As CellRange
            Return New CellRange(Me, row1, col1, row2, col2)
        End Function

        ''' <summary>
        ''' The format and flags arguments are ignored: the stub always writes raw cell values as
        ''' comma text, while the real grid's AsDisplayed flag saves cells as formatted for display.
        ''' </summary>
        Public Sub SaveGrid(fileName As String, format As FileFormatEnum, flags As FileFlags)
            Dim lines As New List(Of String)
            For r = 0 To Rows.Count - 1
                Dim fields As New List(Of String)
                For c = 0 To Cols.Count - 1
                    Dim value = Convert.ToString(Me(r, c))
                    fields.Add(If(value.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0, """" & value.Replace("""", """""") & """", value))
                Next
                lines.Add(String.Join(",", fields))
            Next
            File.WriteAllLines(fileName, lines)
            savedFixedRows(Path.GetFullPath(fileName)) = Rows.Fixed
        End Sub

        ''' <summary>
        ''' The format and flags arguments are ignored here as well, so AsDisplayed changes nothing
        ''' when loading.
        ''' </summary>
        Public Sub LoadGrid(fileName As String, format As FileFormatEnum, flags As FileFlags)
            Rows.Clear()
            Using parser As New Microsoft.VisualBasic.FileIO.TextFieldParser(fileName)
                parser.SetDelimiters(",")
                parser.HasFieldsEnclosedInQuotes = True
                While Not parser.EndOfData
                    Dim fields = parser.ReadFields()
                    If fields.Length > Cols.Count Then Cols.Count = fields.Length
                    Dim row As New Row
                    For c = 0 To fields.Length - 1
                        If fields(c) <> "" Then row.Values(c) = fields(c)
                    Next
                    Rows.Insert(Rows.Count, row)
                End While
            End Using
            Dim fixedRows As Integer
            If savedFixedRows.TryGetValue(Path.GetFullPath(fileName), fixedRows) Then Rows.Fixed = fixedRows
            Rows.Fixed = Math.Min(Rows.Fixed, Rows.Count)
        End Sub

        ''' <summary>The cells of the last print, a line per printed row with a tab between cells, so a run can be read.</summary>
        Public ReadOnly Property PrintedText As String
            Get
                Return printed.ToString()
            End Get
        End Property
        Private ReadOnly printed As New System.Text.StringBuilder

        ''' <summary>Prints the visible cells, row by row; cells of a merging row that hold the same value print as one,
        ''' and in a merging column a value equal to the one above prints blank.</summary>
        Public Sub PrintGrid(docName As String, flags As PrintGridFlags, header As String, footer As String)
            Dim nextRow = 0
            Using doc As New GridDocument With {.DocumentName = docName}
                AddHandler doc.BeginPrint,
                    Sub(s, e)
                        nextRow = 0
                        printed.Clear()
                    End Sub
                AddHandler doc.PrintPage,
                    Sub(s, e)
                        Dim lineHeight = Font.GetHeight(e.Graphics) + 4
                        Dim y As Single = e.MarginBounds.Top
                        If header <> "" Then e.Graphics.DrawString(header, Font, Brushes.Black, e.MarginBounds.Left, y) : y += lineHeight
                        While nextRow < Rows.Count AndAlso y + lineHeight <= e.MarginBounds.Bottom
                            If Rows(nextRow).Visible Then PrintRow(e.Graphics, nextRow, e.MarginBounds.Left, y, lineHeight) : y += lineHeight
                            nextRow += 1
                        End While
                        If footer <> "" Then e.Graphics.DrawString(footer, Font, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
                        e.HasMorePages = nextRow < Rows.Count
                    End Sub
                If (flags And PrintGridFlags.ShowPreviewDialog) <> 0 Then
                    doc.ShowPreview()
                ElseIf (flags And PrintGridFlags.ShowPrintDialog) <> 0 Then
                    Using dialog As New PrintDialog With {.Document = doc}
                        If dialog.ShowDialog() = DialogResult.OK Then doc.Print()
                    End Using
                Else
                    doc.Print()
                End If
            End Using
        End Sub

        Private Sub PrintRow(g As Graphics, r As Integer, x As Single, y As Single, height As Single)
            Dim c = 0
            Dim cells As New List(Of String)
            While c < Cols.Count
                If Not Cols(c).Visible Then c += 1 : Continue While
                Dim last = c
                Dim width As Single = Cols(c).Width
                While Rows(r).AllowMerging AndAlso last + 1 < Cols.Count AndAlso Cols(last + 1).Visible AndAlso Object.Equals(Me(r, last + 1), Me(r, c))
                    last += 1
                    width += Cols(last).Width
                End While
                Dim style As CellStyle = Nothing
                If Not Rows(r).CellStyles.TryGetValue(c, style) Then style = If(r < Rows.Fixed, Styles.Fixed, Styles.Normal)
                Dim text = Convert.ToString(Me(r, c))
                If AllowMerging <> AllowMergingEnum.None AndAlso Cols(c).AllowMerging AndAlso r > Rows.Fixed AndAlso Object.Equals(Me(r - 1, c), Me(r, c)) Then text = ""
                cells.Add(text)
                Dim bounds As New RectangleF(x, y, width, height)
                Using format As New StringFormat With {.LineAlignment = StringAlignment.Center}
                    format.Alignment = If(style.TextAlign = TextAlignEnum.CenterCenter, StringAlignment.Center, If(style.TextAlign = TextAlignEnum.RightCenter, StringAlignment.Far, StringAlignment.Near))
                    g.DrawString(text, Font, Brushes.Black, bounds, format)
                End Using
                If Styles.Normal.Border.Style <> BorderStyleEnum.None Then g.DrawRectangle(Pens.Gray, x, y, width, height)
                x += width
                c = last + 1
            End While
            printed.AppendLine(String.Join(vbTab, cells))
        End Sub

        ''' <summary>A print document whose preview draws its pages on page-sized images itself and shows them,
        ''' so a preview needs no printer (Mono's own preview asks the printer for its paper).</summary>
        Private Class GridDocument
            Inherits PrintDocument

            Public Sub ShowPreview()
                Dim pages As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoScroll = True, .FlowDirection = FlowDirection.TopDown, .WrapContents = False}
                Dim e As PrintPageEventArgs
                OnBeginPrint(New PrintEventArgs)
                Do
                    Dim page As New Bitmap(850, 1100)
                    Using g = Graphics.FromImage(page)
                        g.Clear(Color.White)
                        e = New PrintPageEventArgs(g, New Rectangle(100, 100, 650, 900), New Rectangle(0, 0, 850, 1100), Nothing)
                        OnPrintPage(e)
                    End Using
                    pages.Controls.Add(New PictureBox With {.Image = page, .SizeMode = PictureBoxSizeMode.AutoSize})
                Loop While e.HasMorePages
                OnEndPrint(New PrintEventArgs)
                Using preview As New Form With {.Text = "Print preview", .Size = New Size(900, 700)}
                    preview.Controls.Add(pages)
                    preview.ShowDialog()
                End Using
            End Sub
        End Class
    End Class

    Public Class Row
        Public Property AllowMerging As Boolean
        Public Property Visible As Boolean = True
        Friend ReadOnly Values As New Dictionary(Of Integer, Object)
        Friend ReadOnly CellStyles As New Dictionary(Of Integer, CellStyle)
    End Class

    Public Class Column
        Public Property AllowMerging As Boolean
        Public Property Visible As Boolean = True
        Public Property Width As Integer = 80
    End Class

    ''' <summary>Rows or columns: the first Fixed are the grid's fixed ones; setting Count adds or drops items at the end.</summary>
    Public Class ItemCollection(Of T As New)
        Protected ReadOnly items As New List(Of T)
        Public Property Fixed As Integer

        Default Public ReadOnly Property Item(index As Integer) As T
            Get
                Return items(index)
            End Get
        End Property

        Public Property Count As Integer
            Get
                Return items.Count
            End Get
            Set(value As Integer)
                While items.Count < value : items.Add(New T) : End While
                If items.Count > value Then items.RemoveRange(value, items.Count - value)
            End Set
        End Property
    End Class

    Public Class RowCollection
        Inherits ItemCollection(Of Row)

        Friend Sub Insert(index As Integer, row As Row)
            items.Insert(index, row)
        End Sub

        Friend Sub Clear()
            items.Clear()
        End Sub
    End Class

    Public Class ColumnCollection
        Inherits ItemCollection(Of Column)
    End Class

    Public Class CellRange
        Private ReadOnly grid As C1FlexGrid
        Private ReadOnly row1, col1, row2, col2 As Integer

        Friend Sub New(grid As C1FlexGrid, row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer)
            Me.grid = grid
            Me.row1 = row1 : Me.col1 = col1 : Me.row2 = row2 : Me.col2 = col2
        End Sub

        ''' <summary>Setting the data sets every cell of the range.</summary>
        Public Property Data As Object
            Get
                Return grid(row1, col1)
            End Get
            Set(value As Object)
                For r = row1 To row2
                    For c = col1 To col2
                        grid(r, c) = value
                    Next
                Next
            End Set
        End Property

        ''' <summary>A style given to every cell of the range.</summary>
        Public ReadOnly Property Style As CellStyle
            Get
                ' Reading Style here makes a new style and gives it to every cell of the range, as
                ' the real CellRange.StyleNew does; the real Style getter only returns a style
                ' already assigned, or null if none is.
                Dim result As New CellStyle
                For r = row1 To row2
                    For c = col1 To col2
                        grid.Rows(r).CellStyles(c) = result
                    Next
                Next
                Return result
            End Get
        End Property
    End Class

    Public Class CellStyleCollection
        Public ReadOnly Property Normal As New CellStyle
        Public ReadOnly Property Fixed As New CellStyle
    End Class

    Public Class CellStyle
        Public ReadOnly Property Border As New CellBorder
        Public Property TextAlign As TextAlignEnum
    End Class

    Public Class CellBorder
        Public Property Style As BorderStyleEnum = BorderStyleEnum.Flat
    End Class

End Namespace
