''' <summary>Grid printing on the FlexGrid: grid lines, merged column and the printed selection under the company name.</summary>
Public Class GridPrintTests
    <Fact>
    Public Sub PrintSelectionPrintsTheGridUnderTheCompanyName()
        Dim grid As New C1.Win.C1FlexGrid.C1FlexGrid
        grid.Cols.Count = 4
        grid.Rows.Count = 1
        grid.Rows.Fixed = 1
        grid.AddItem(vbTab & "Item" & vbTab & "Group" & vbTab & "Qty", 0)
        grid.AddItem(vbTab & "Tea" & vbTab & "Drinks" & vbTab & "2", 1)
        grid.AddItem(vbTab & "Coffee" & vbTab & "Drinks" & vbTab & "3", 2)
        grid.Rows.Count = 3
        Dim pos As New Printing
        pos.GridLineSelection(grid)
        Assert.Equal(C1.Win.C1FlexGrid.BorderStyleEnum.None, grid.Styles.Normal.Border.Style)

        ' The user merges column 2 in the input box, then closes the preview.
        WhenShown(Function(f) f.Text = "Merge Column",
                  Sub(f)
                      f.Controls.OfType(Of TextBox).Single().Text = "2"
                      f.AcceptButton.PerformClick()
                  End Sub)
        pos.MergeColSelection(grid)
        Dim printed As String = Nothing
        WhenShown(Function(f) f.Text = "Print preview",
                  Sub(f)
                      printed = grid.PrintedText
                      f.Close()
                  End Sub)
        pos.PrintSelection(grid, " Cafe Roma ")

        Assert.Equal({vbTab & "Cafe Roma", vbTab & "Item" & vbTab & "Group" & vbTab & "Qty", vbTab & "Tea" & vbTab & "Drinks" & vbTab & "2", vbTab & "Coffee" & vbTab & vbTab & "3", ""},
                     printed.Split({vbCrLf, vbLf}, StringSplitOptions.None))
        ' The grid is reloaded as it was, without the heading row.
        Assert.Equal({3, 1}, {grid.Rows.Count, grid.Rows.Fixed})
        Assert.Equal({"Item", "Coffee"}, {grid(0, 1), grid(2, 1)})
    End Sub
End Class
