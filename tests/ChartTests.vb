Imports System.Globalization

''' <summary>The scatter charts of nations and Italian regions, their day and their selection.</summary>
Public Class ChartTests
    Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    ' A nation's total on the day that lies back days before the latest.
    Private Shared Function Total(rows As List(Of String()), nation As String, back As Integer) As Double
        ' Skips the header and matches column 1 with commas turned into spaces, so a quoted name
        ' such as "Korea, South" still matches. Every row of the nation is summed, so a nation
        ' with states gets its total. back counts day columns from the right: 0 reads the last
        ' column and 7 the one a week earlier.
        Return rows.Skip(1).Where(Function(r) r(1).Replace(",", " ") = nation).Sum(Function(r) CLng(r(r.Length - 1 - back)))
    End Function

    Private Shared Sub Near(expected As Double, actual As Single)
        ' Chart values are Single, so they are checked within a relative 0.0001 plus an absolute
        ' 0.0001: an expected 250 accepts about 249.975 to 250.025.
        Assert.InRange(actual, expected - Math.Abs(expected) * 0.0001 - 0.0001, expected + Math.Abs(expected) * 0.0001 + 0.0001)
    End Sub

    Private Shared Function LastDay(header() As String) As Date
        Return Date.ParseExact(header.Last, "M/d/yy", Inv)
    End Function

    Private Shared Sub Wheel(delta As Integer)
        ' The event is raised at (200, 100) inside the graph; the tests below rely on a delta of
        ' -120 moving the day one back and on positive deltas moving it forward.
        Ui.Raise(Ui.Form.pbox_Graph, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 200, 100, delta))
    End Sub

    ' The world charts' points: X and Y of each nation on its day, from the two files.
    Private Shared Sub CheckWorldPoints(origin As Integer, conf As List(Of String()), deaths As List(Of String()), dayBack As Integer)
        ' TraceDay is zero or negative, so the column read lies dayBack - TraceDay from the
        ' latest: with dayBack 1, an item of TraceDay -3 uses the column four from the end. The
        ' weekly figure is percent growth over seven days, e.g. 1100 cases against 1000 a week
        ' earlier gives 10.
        For Each it In ChartArray1.ChartList
            Dim back = dayBack - it.TraceDay
            Dim c = Total(conf, it.RegionName, back)
            Dim perThousand = 1000 * c / Abitanti(it.RegionName)
            Dim deathsPercent = 100 * Total(deaths, it.RegionName, back) / c
            CheckPoint(origin, it, perThousand, deathsPercent, 100 * (c / Total(conf, it.RegionName, back + 7) - 1))
        Next
    End Sub

    ' Cases and deaths, cases and increments, deaths and increments: the same for nations (origins
    ' 1 to 3) and regions (7 to 9).
    Private Shared Sub CheckPoint(origin As Integer, it As ChartArray.Item, perThousand As Double, deathsPercent As Double, weekly As Double)
        ' (origin - 1) Mod 6 sends origins 1 and 7 to case 0, 2 and 8 to case 1, and 3 and 9 to
        ' case 2, so nations and Italian regions share one check per chart kind.
        Select Case (origin - 1) Mod 6
            Case 0 : Near(perThousand, it.ValueX) : Near(deathsPercent, it.ValueY)
            Case 1 : Near(perThousand, it.ValueX) : Near(weekly, it.ValueY)
            Case 2 : Near(deathsPercent, it.ValueX) : Near(weekly, it.ValueY)
        End Select
    End Sub

    <Fact>
    Sub WorldChartsPlotTheLargestNationsOverSixteenDays()
        Dim conf = Ui.Csv("confirmed_global.csv"), deaths = Ui.Csv("deaths_global.csv")
        Dim nations = conf.Skip(1).Select(Function(r) r(1).Replace(",", " ")).Distinct
        Dim largest = nations.OrderByDescending(Function(n) Total(conf, n, 0)).Take(10).ToList
        Ui.Run(Sub()
                   Dim f = Ui.Form
                   For Each origin In {1, 2, 3}
                       f.cmb_DataOrigin.SelectedIndex = origin
                       f.numeric_NumNations.Value = 10
                       ' Ten nations with sixteen points each, one per trace day from -15 to 0;
                       ' the current-day points must come in order of decreasing latest confirmed
                       ' total.
                       Assert.Equal(10 * 16, ChartArray1.ChartList.Count)
                       Assert.Equal(largest, ChartArray1.ChartList.Where(Function(i) i.TraceDay = 0).Select(Function(i) i.RegionName))
                       Assert.Equal(Enumerable.Range(-15, 16), ChartArray1.ChartList.Select(Function(i) i.TraceDay).Distinct.OrderBy(Function(d) d))
                       CheckWorldPoints(origin, conf, deaths, 0)
                   Next
                   ' A locked log scale from 4% to 100%: the lines between 4% and 10% get their labels too.
                   f.cmb_DataOrigin.SelectedIndex = 2
                   f.chk_LockScales.Checked = True
                   Chart1.Ymin = 4 : Chart1.Ymax = 100
                   Chart1.UpdateChart()
                   Dim img = CType(f.pbox_Graph.Image, Bitmap)
                   ' Row of the 5% line on a log axis from 4 to 100 that is drawn from pixel 8
                   ' down to 40 pixels above the bottom: 5 lies log(5/4)/log(25), about 0.069, of
                   ' the way up, so on a 448-pixel image y5 is 8 + 400 times 0.931, about 380.
                   Dim y5 = CInt(8 + (img.Height - 48) * (1 - Math.Log(4 / 5) / Math.Log(4 / 100)))
                   ' Any pixel in columns 34 to 53 and within 6 rows of that line that differs
                   ' from the colour 250, 240, 210 counts as a drawn label.
                   Dim labelled = From x In Enumerable.Range(34, 20), y In Enumerable.Range(y5 - 6, 13)
                                  Where img.GetPixel(x, y).ToArgb <> Color.FromArgb(250, 240, 210).ToArgb
                   Assert.NotEmpty(labelled)
                   f.chk_LockScales.Checked = False
               End Sub)
    End Sub

    <Fact>
    Sub ItalianChartsPlotTheTwentyOneRegionsEachDay()
        Dim rows = Ui.Csv("dpc-covid19-ita-regioni.csv")
        Dim h = rows(0)
        Dim casi = Array.IndexOf(h, "totale_casi"), morti = Array.IndexOf(h, "deceduti")
        ' Each day has 21 rows, one per region, in the same order. The last 21 rows are therefore
        ' the latest day, and the 21 rows starting 168 from the end fall seven days earlier: with
        ' N days, that start is row 21(N - 8) + 1, the first row of day N - 7.
        Dim lastDay = rows.Skip(rows.Count - 21).ToList, weekBefore = rows.Skip(rows.Count - 21 * 8).Take(21).ToList
        Ui.Run(Sub()
                   Dim f = Ui.Form
                   For Each origin In {7, 8, 9}
                       f.cmb_DataOrigin.SelectedIndex = origin
                       Dim items = ChartArray1.ChartList
                       Assert.NotEmpty(items)
                       Assert.All(items.GroupBy(Function(i) i.TraceDay), Sub(g) Assert.Equal(lastDay.Select(Function(r) r(3)), g.Select(Function(i) i.RegionName)))
                       For r = 0 To 20
                           ' ElementAt(r) pairs the r-th current-day item with the r-th region
                           ' row, which the order asserted just above makes valid.
                           Dim it = items.Where(Function(i) i.TraceDay = 0).ElementAt(r)
                           Dim c As Double = lastDay(r)(casi)
                           Dim perThousand = 1000 * c / Abitanti(lastDay(r)(3))
                           Dim deathsPercent = 100 * CDbl(lastDay(r)(morti)) / c
                           CheckPoint(origin, it, perThousand, deathsPercent, 100 * (c / CDbl(weekBefore(r)(casi)) - 1))
                       Next
                   Next
               End Sub)
    End Sub

    <Fact>
    Sub ChartDayMovesWithWheelAndDragWithinTheFile()
        Dim conf = Ui.Csv("confirmed_global.csv"), deaths = Ui.Csv("deaths_global.csv")
        Dim last = LastDay(conf(0)), first = Date.ParseExact(conf(0)(4), "M/d/yy", Inv)
        Dim regioni = Ui.Csv("dpc-covid19-ita-regioni.csv")
        Dim firstItaly = Date.Parse(regioni(1)(0).Substring(0, 10), Inv)
        Ui.Run(Sub()
                   Dim f = Ui.Form
                   ' Selecting origin 0 first makes origin 1 a fresh choice even if an earlier
                   ' test left it selected; the chart must then open on the file's last day.
                   f.cmb_DataOrigin.SelectedIndex = 0
                   f.cmb_DataOrigin.SelectedIndex = 1
                   Assert.Equal(last.ToString("dd MMM yyyy"), Chart1.DayCaption)
                   Wheel(-120)
                   Assert.Equal(last.AddDays(-1).ToString("dd MMM yyyy"), Chart1.DayCaption)
                   CheckWorldPoints(1, conf, deaths, 1)
                   ' A drag of 20 pixels to the left is two days back.
                   Ui.Raise(f.pbox_Graph, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 300, 100, 0))
                   Ui.Raise(f.pbox_Graph, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 280, 100, 0))
                   Ui.Raise(f.pbox_Graph, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 280, 100, 0))
                   Assert.Equal(last.AddDays(-3).ToString("dd MMM yyyy"), Chart1.DayCaption)
                   Wheel(120 * 10)
                   Assert.Equal(last.ToString("dd MMM yyyy"), Chart1.DayCaption)
                   ' Far back, every point still has its day and the week before it in the file.
                   Wheel(-120 * 1000)
                   Dim shown = Date.ParseExact(Chart1.DayCaption, "dd MMM yyyy", CultureInfo.CurrentCulture)
                   ' 15 + 7 = 22: the oldest trace point lies 15 days before the shown day, and
                   ' its weekly figure needs 7 more.
                   Assert.True(shown.AddDays(-15 - 7) >= first, Chart1.DayCaption)
                   CheckWorldPoints(1, conf, deaths, CInt((last - shown).TotalDays))
                   f.cmb_DataOrigin.SelectedIndex = 7
                   Wheel(-120 * 1000)
                   shown = Date.ParseExact(Chart1.DayCaption, "dd MMM yyyy", CultureInfo.CurrentCulture)
                   ' For regions only the 7 days of the weekly figure must remain before the shown
                   ' day, and all 21 regions must still appear at TraceDay 0.
                   Assert.True(shown.AddDays(-7) >= firstItaly, Chart1.DayCaption)
                   Assert.Equal(21, ChartArray1.ChartList.Where(Function(i) i.TraceDay = 0).Count)
               End Sub)
    End Sub

    ' Presses on the dot of the first current-day point, then hides it with the context menu's
    ' first item and brings all back with the second.
    Private Shared Sub PressHideAndShowAll(disabled As Func(Of List(Of String)))
        Dim f = Ui.Form
        Dim target = ChartArray1.ChartList.First(Function(i) i.TraceDay = 0).RegionName
        Dim spot As Point = Nothing
        ' Scans the graph in steps of 3 pixels, column by column, and keeps the first point where
        ' GetItemByXY reports the target.
        For x = 0 To f.pbox_Graph.ClientSize.Width Step 3
            For y = 0 To f.pbox_Graph.ClientSize.Height Step 3
                If spot = Nothing AndAlso Chart1.GetItemByXY(x, y).RegionName = target Then spot = New Point(x, y)
            Next
        Next
        Chart1.MouseDown(New MouseEventArgs(MouseButtons.Left, 1, spot.X, spot.Y, 0))
        Assert.True(Chart1.LockedRegion)
        Assert.Equal(target, Chart1.SelectedRegion)
        ' The menu is opened before each click so its items act as in use. Hiding must leave
        ' exactly the target in the disabled list and remove all its points.
        f.MenuStrip1.Show(f.pbox_Graph, New Point(5, 5))
        f.MenuStrip1_HideSelectedNation.PerformClick()
        f.MenuStrip1.Close()
        Assert.Equal({target}, disabled())
        Assert.DoesNotContain(target, ChartArray1.ChartList.Select(Function(i) i.RegionName))
        f.MenuStrip1.Show(f.pbox_Graph, New Point(5, 5))
        ' With one item hidden, the show-all item must be enabled; clicking it empties the
        ' disabled list and brings the target's points back.
        Assert.True(f.MenuStrip1_ShowAllNations.Enabled)
        f.MenuStrip1_ShowAllNations.PerformClick()
        f.MenuStrip1.Close()
        Assert.Empty(disabled())
        Assert.Contains(target, ChartArray1.ChartList.Select(Function(i) i.RegionName))
    End Sub

    <Fact>
    Sub PressingADotLocksItAndTheMenuHidesItOrShowsAllBack()
        Ui.Run(Sub()
                   Dim f = Ui.Form
                   f.cmb_DataOrigin.SelectedIndex = 1
                   PressHideAndShowAll(Function() f.DisabledNations)
                   f.cmb_DataOrigin.SelectedIndex = 7
                   PressHideAndShowAll(Function() f.DisabledItalianRegions)
               End Sub)
    End Sub
End Class
