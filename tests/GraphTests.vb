''' <summary>The time graph and the data list moving together, and the graph's scale rules.</summary>
Public Class GraphTests
    <Fact>
    Sub ChoosingALineCentresTheGraphAndDraggingTheGraphMovesTheLine()
        Ui.Run(Sub()
                   Dim f = Ui.Form
                   f.chk_OriginalData.Checked = False
                   f.cmb_DataOrigin.SelectedIndex = 0
                   f.cmb_Regions.Text = "Japan"
                   Dim lines = Ui.ListLines()
                   Dim n = lines.Length
                   f.txt_DataList.SelectionStart = f.txt_DataList.GetFirstCharIndexFromLine(10)
                   Ui.Raise(f.txt_DataList, "OnClick", EventArgs.Empty)
                   ' The line that the text box gives for the caret (Mono counts it from 1).
                   Dim row = f.txt_DataList.GetLineFromCharIndex(f.txt_DataList.SelectionStart)
                   Assert.Equal(n - row - 1, DeltaSamples)
                   Assert.StartsWith(DataArray1.GetElement(row).Time.ToString("yyyy-MM-dd"), lines(row))
                   ' A drag in the middle of the graph moves the day shown and the list's selection with it.
                   GraphPaper1.SetHorizontalScale(0.5)
                   GraphPaper1.UpdateWithMousePressed(20, 0, 300, 60)
                   Assert.Equal(n - row + 9, DeltaSamples)
                   Dim selected = Array.IndexOf(lines, f.txt_DataList.SelectedText)
                   GraphPaper1.UpdateWithMousePressed(-10, 0, 300, 60)
                   Assert.Equal(n - row + 4, DeltaSamples)
                   Assert.Equal(selected + 5, Array.IndexOf(lines, f.txt_DataList.SelectedText))
                   GraphPaper1.UpdateWithMousePressed(-1000, 0, 300, 60)
                   Assert.Equal(0, DeltaSamples)
                   GraphPaper1.UpdateWithMousePressed(1000, 0, 300, 60)
                   Assert.Equal(n - 1, DeltaSamples)
                   GraphPaper1.SetHorizontalScale(0.2)
               End Sub)
    End Sub

    <Fact>
    Sub ScalesKeepTheirRatioAndTheFloorSnapsToDecades()
        Ui.Run(Sub()
                   Dim f = Ui.Form
                   f.cmb_DataOrigin.SelectedIndex = 0
                   Dim low = f.pbox_Graph.ClientSize.Height - 30
                   ' Dragging the top of the value strip down: ScaleMax stays at least 4 times ScaleMin.
                   ScaleMin = 10 : ScaleMax = 1000
                   GraphPaper1.UpdateWithMousePressed(0, -100, 5, 10)
                   Assert.Equal(40.0F, ScaleMax)
                   ' Dragging the bottom: near 10, 1 or 0.1 ScaleMin snaps there; raising it raises ScaleMax too.
                   For Each near In {({9.7F, 10.0F}), ({1.03F, 1.0F}), ({0.098F, 0.1F})}
                       ScaleMin = near(0) : ScaleMax = 1000
                       GraphPaper1.UpdateWithMousePressed(0, 0, 5, low)
                       Assert.Equal(near(1), ScaleMin)
                   Next
                   ScaleMin = 50 : ScaleMax = 100
                   GraphPaper1.UpdateWithMousePressed(0, 0, 5, low)
                   Assert.Equal(200.0F, ScaleMax)
                   ' The wheel keeps ScaleMax at least 6 times ScaleMin.
                   ScaleMin = 1 : ScaleMax = 7
                   GraphPaper1.UpdateScalesWithMouseWheel(5, 10, 1)
                   Assert.Equal(6.0F, ScaleMax)
                   ScaleMin = 1 : ScaleMax = 400000
               End Sub)
    End Sub
End Class
