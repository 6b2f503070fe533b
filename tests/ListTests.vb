Imports System.Globalization

''' <summary>The data list and its time graph: nations, Italy, regions and provinces.</summary>
Public Class ListTests
    Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    ' One line and one graph sample a day, each with the day's value of the chosen row.
    Private Shared Sub CheckNationList(header() As String, kind As String, voice As String, value As Func(Of Integer, Long))
        ' World headers start with four columns (province, nation, latitude, longitude), so day
        ' column j becomes list line and graph sample j - 4. Each line begins with the yyyy-MM-dd
        ' date and holds two spaces, the voice, two spaces, the kind, a colon and the value
        ' right-aligned in 8 characters, e.g. "  Canada  Confirmed:    1234".
        Dim lines = Ui.ListLines()
        Assert.Equal(header.Length - 4, lines.Length)
        Assert.Equal(header.Length - 4, DataArray1.GetNumEntries)
        For j = 4 To header.Length - 1
            Dim day As Date = Date.ParseExact(header(j), "M/d/yy", Inv)
            Assert.StartsWith(day.ToString("yyyy-MM-dd"), lines(j - 4))
            Assert.Contains("  " & voice & "  " & kind & ":" & value(j).ToString.PadLeft(8), lines(j - 4))
            Assert.Equal(CSng(value(j)), DataArray1.GetElement(j - 4).V1)
            Assert.Equal(day, DataArray1.GetElement(j - 4).Time)
        Next
    End Sub

    ''' <summary>
    ''' Every data row gives one line and one sample, in file order. The line starts with the date
    ''' part of the data column and holds the voice, one space, the type, a colon and the raw cell
    ''' padded to 7, e.g. "Deceduti:    123".
    ''' </summary>
    Private Shared Sub CheckItalyList(rows As List(Of String()), voice As String, type As String, column As String)
        Dim col = Array.IndexOf(rows(0), column)
        Dim lines = Ui.ListLines()
        Assert.Equal(rows.Count - 1, lines.Length)
        Assert.Equal(rows.Count - 1, DataArray1.GetNumEntries)
        For i = 1 To rows.Count - 1
            Assert.StartsWith(rows(i)(0).Substring(0, 10), lines(i - 1))
            Assert.Contains("  " & voice & " " & type & ":" & rows(i)(col).PadLeft(7), lines(i - 1))
            Assert.Equal(CSng(rows(i)(col)), DataArray1.GetElement(i - 1).V1)
        Next
    End Sub

    <Fact>
    Sub NationsListANationAsTheSumOfItsStatesAndEachStateAlone()
        Ui.Run(Sub()
                   Dim f = Ui.Form
                   ' Unchecked, the list shows formatted lines instead of the downloaded file, as
                   ' OriginalDataShowsTheDownloadedFile checks.
                   f.chk_OriginalData.Checked = False
                   f.cmb_DataOrigin.SelectedIndex = 0
                   For Each kind In {"Confirmed", "Deaths", "Recovered"}
                       Dim rows = Ui.Csv(kind.ToLower & "_global.csv")
                       Dim states = rows.Where(Function(r) r(1) = "Canada").ToList
                       f.cmb_DataType.Text = kind
                       f.cmb_Regions.Text = "Canada"
                       ' The province box offers the nation itself first, then its states in
                       ' alphabetical order; choosing the nation lists the sum of its states day
                       ' by day.
                       Assert.Equal({"Canada"}.Concat(states.Select(Function(r) r(0)).OrderBy(Function(s) s)), f.cmb_Province.Items.Cast(Of String))
                       f.cmb_Province.Text = "Canada"
                       CheckNationList(rows(0), kind, "Canada", Function(j) states.Sum(Function(r) CLng(r(j))))
                       Assert.Equal("Nations - Canada", f.gbox_Graph.Text)
                       f.cmb_Province.Text = "Ontario"
                       Dim ontario = states.First(Function(r) r(0) = "Ontario")
                       CheckNationList(rows(0), kind, "Canada  Ontario", Function(j) CLng(ontario(j)))
                       Assert.Equal("Nations - Canada - Ontario", f.gbox_Graph.Text)
                   Next
                   ' A nation with a single row has no province to choose.
                   Dim italy = Ui.Csv("recovered_global.csv").First(Function(r) r(1) = "Italy")
                   f.cmb_Regions.Text = "Italy"
                   Assert.False(f.cmb_Province.Enabled)
                   CheckNationList(Ui.Csv("recovered_global.csv")(0), "Recovered", "Italy", Function(j) CLng(italy(j)))
               End Sub)
    End Sub

    <Fact>
    Sub ItaliaOffersTheNationalColumnsAndListsTheChosenOne()
        Dim rows = Ui.Csv("andamento-nazionale.csv")
        Dim header = rows(0)
        Dim first = Array.IndexOf(header, "ricoverati_con_sintomi"), last = Array.IndexOf(header, "totale_casi")
        ' The expected types are the header's columns from ricoverati_con_sintomi to totale_casi,
        ' less the two change columns, with the first letter raised and underscores turned into
        ' spaces: totale_casi becomes "Totale casi".
        Dim expected = header.Skip(first).Take(last - first + 1).
            Where(Function(c) c <> "nuovi_positivi" AndAlso c <> "variazione_totale_positivi").
            Select(Function(c) Char.ToUpper(c(0)) & c.Substring(1).Replace("_", " "))
        Ui.Run(Sub()
                   Dim f = Ui.Form
                   f.chk_OriginalData.Checked = False
                   ' Origin 4 is Italia in the origin list that LoadTests checks; 5 is Regioni and
                   ' 6 is Province.
                   f.cmb_DataOrigin.SelectedIndex = 4
                   Assert.Equal(expected, f.cmb_DataType.Items.Cast(Of String))
                   Assert.Contains("Totale casi", expected)
                   f.cmb_DataType.Text = "Deceduti"
                   CheckItalyList(rows, "Italia", "Deceduti", "deceduti")
                   Assert.Equal("Italia", f.gbox_Graph.Text)
               End Sub)
    End Sub

    <Fact>
    Sub RegioniListsTheRegionsAndShowsOnlyTheChosenOne()
        Dim rows = Ui.Csv("dpc-covid19-ita-regioni.csv")
        ' Region codes are zero-padded two-digit strings, so ordering them as text gives numeric
        ' order; with chk_Sorted off, the form must list the regions in that order.
        Dim regions = rows.Skip(1).Select(Function(r) Tuple.Create(r(2), r(3))).Distinct.OrderBy(Function(t) t.Item1).Select(Function(t) t.Item2)
        Ui.Run(Sub()
                   Dim f = Ui.Form
                   f.chk_OriginalData.Checked = False
                   f.chk_Sorted.Checked = False
                   f.cmb_DataOrigin.SelectedIndex = 5
                   Assert.Equal(regions, f.cmb_Regions.Items.Cast(Of String))
                   f.cmb_Regions.Text = "Lombardia"
                   f.cmb_DataType.Text = "Totale casi"
                   ' The index test keeps the header row, so CheckItalyList can still find the
                   ' column by name.
                   CheckItalyList(rows.Where(Function(r, i) i = 0 OrElse r(3) = "Lombardia").ToList, "Lombardia", "Totale casi", "totale_casi")
                   Assert.Equal("Italia - Regioni - Lombardia", f.gbox_Graph.Text)
               End Sub)
    End Sub

    <Fact>
    Sub ProvinceListsTheRegionsProvincesAndShowsTheChosenOne()
        Dim rows = Ui.Csv("dpc-covid19-ita-province.csv")
        ' The provinces of Toscana, ordered by their zero-padded three-digit codes.
        Dim provinces = rows.Skip(1).Where(Function(r) r(3) = "Toscana").Select(Function(r) Tuple.Create(r(4), r(5))).Distinct.
            OrderBy(Function(t) t.Item1).Select(Function(t) t.Item2)
        Ui.Run(Sub()
                   Dim f = Ui.Form
                   f.chk_OriginalData.Checked = False
                   f.cmb_DataOrigin.SelectedIndex = 6
                   f.cmb_Regions.Text = "Toscana"
                   Assert.Equal(provinces, f.cmb_Province.Items.Cast(Of String))
                   f.cmb_Province.Text = "Pisa"
                   ' Of the province file's columns, only totale_casi may be offered as a type.
                   Assert.Equal({"Totale casi"}, f.cmb_DataType.Items.Cast(Of String))
                   CheckItalyList(rows.Where(Function(r, i) i = 0 OrElse r(5) = "Pisa").ToList, "Toscana  Pisa", "Totale casi", "totale_casi")
                   Assert.Equal("Italia - Province - Pisa", f.gbox_Graph.Text)
               End Sub)
    End Sub

    <Fact>
    Sub OriginalDataShowsTheDownloadedFile()
        ' The file's body as served, found in Ui.Files by the end of its path.
        Dim raw = Ui.Files.First(Function(p) p.Key.EndsWith("deaths_global.csv")).Value
        Ui.Run(Sub()
                   Dim f = Ui.Form
                   f.cmb_DataOrigin.SelectedIndex = 0
                   f.cmb_DataType.Text = "Deaths"
                   f.chk_OriginalData.Checked = True
                   ' With the box checked, the text must be the downloaded file itself, compared
                   ' without its trailing line-feed characters.
                   Assert.Equal(raw.TrimEnd(vbLf(0)), f.txt_DataList.Text)
                   f.chk_OriginalData.Checked = False
                   ' 2020-01-22 is the first day column of the world files used here.
                   Assert.StartsWith("2020-01-22", Ui.ListLines()(0))
               End Sub)
    End Sub

    <Fact>
    Sub NationListIsLargestFirstOrAlphabetical()
        Dim rows = Ui.Csv("confirmed_global.csv")
        ' Nation totals on the last day, summed over all of each nation's rows, with commas in
        ' names turned into spaces as the form's box must list them.
        Dim totals = rows.Skip(1).GroupBy(Function(r) r(1).Replace(",", " ")).
            ToDictionary(Function(g) g.Key, Function(g) g.Sum(Function(r) CLng(r(r.Length - 1))))
        Ui.Run(Sub()
                   Dim f = Ui.Form
                   f.chk_Sorted.Checked = False
                   f.cmb_DataOrigin.SelectedIndex = 0
                   f.cmb_DataType.Text = "Confirmed"
                   ' Unsorted, nations come largest first; the sorted box gives alphabetical
                   ' order, and unchecking it must bring the largest-first order back.
                   Assert.Equal(totals.OrderByDescending(Function(t) t.Value).Select(Function(t) t.Key), f.cmb_Regions.Items.Cast(Of String))
                   f.chk_Sorted.Checked = True
                   Assert.Equal(totals.Keys.OrderBy(Function(n) n), f.cmb_Regions.Items.Cast(Of String))
                   f.chk_Sorted.Checked = False
                   Assert.Equal(totals.OrderByDescending(Function(t) t.Value).Select(Function(t) t.Key), f.cmb_Regions.Items.Cast(Of String))
               End Sub)
    End Sub
End Class
