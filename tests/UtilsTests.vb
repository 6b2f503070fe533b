''' <summary>Settings, population, downloads and the text rules the jobs rest on.</summary>
Public Class UtilsTests
    <Fact>
    Sub SettingsComeBackAfterSaveAndLoad()
        ' Every test shares Form1's default instance and the module-level DataServer, so this one
        ' changes them only on the form's thread and restores them in the Finally block.
        Ui.Run(Sub()
                   Dim f = Ui.Form
                   ' The kept values are taken first so that the Finally block can put the form
                   ' and DataServer back as the other tests expect them.
                   Dim kept = {f.SelectedDataOrigin, f.SelectedRegion, f.SelectedProvincia, f.SelectedDataType, f.DisabledNations, f.DisabledItalianRegions, DataServer}
                   Try
                       f.SelectedDataOrigin = Form1.DataOrigin.Province
                       f.SelectedRegion = "Toscana" : f.SelectedProvincia = "Pisa" : f.SelectedDataType = "Totale casi"
                       f.DisabledNations = New List(Of String) From {"US", "Korea  South"}
                       f.DisabledItalianRegions = New List(Of String) From {"Molise"}
                       Save_INI()
                       ' Each setting is moved off its saved value before loading, so each
                       ' assertion below can only pass if Load_INI read it back from the file.
                       f.SelectedDataOrigin = Form1.DataOrigin.Nations
                       f.SelectedRegion = "" : f.SelectedProvincia = "" : f.SelectedDataType = ""
                       f.DisabledNations = New List(Of String) : f.DisabledItalianRegions = New List(Of String)
                       DataServer = ""
                       Load_INI()
                       Assert.Equal(Form1.DataOrigin.Province, f.SelectedDataOrigin)
                       Assert.Equal({"Toscana", "Pisa", "Totale casi"}, {f.SelectedRegion, f.SelectedProvincia, f.SelectedDataType})
                       Assert.Equal({"US", "Korea  South"}, f.DisabledNations)
                       Assert.Equal({"Molise"}, f.DisabledItalianRegions)
                       Assert.Equal(Ui.Address, DataServer)
                       ' A key missing from the file, or the file itself, leaves the value as it is.
                       IO.File.WriteAllLines(Ui.IniFile, {"SelectedRegion=Lazio", "noise"})
                       ' The file now has one known key and one line without an equals sign; only
                       ' SelectedRegion changes, and the malformed line is passed over.
                       Load_INI()
                       Assert.Equal({"Lazio", "Pisa"}, {f.SelectedRegion, f.SelectedProvincia})
                       IO.File.Delete(Ui.IniFile)
                       ' With no file at all, Load_INI keeps "Lazio" from the previous load.
                       Load_INI()
                       Assert.Equal("Lazio", f.SelectedRegion)
                   Finally
                       ' The file is removed so that no later test finds settings beside the
                       ' program.
                       IO.File.Delete(Ui.IniFile)
                       f.SelectedDataOrigin = kept(0) : f.SelectedRegion = kept(1) : f.SelectedProvincia = kept(2) : f.SelectedDataType = kept(3)
                       f.DisabledNations = kept(4) : f.DisabledItalianRegions = kept(5) : DataServer = kept(6)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Sub PopulationFileOverridesTheBuiltInTable()
        Dim file = Application.StartupPath & "\Population.txt"
        Try
            ' Lines are trimmed and matched without regard to case, and a later line for the same
            ' nation wins: " peru ,7" replaces "Peru,5". Lines with one field or three fields, and
            ' blank lines, leave the built-in value in place.
            IO.File.WriteAllLines(file, {"ITALY, 1000", "Spain", "France,1,2", "", "Peru,5", " peru ,7"})
            LoadPopulationData()
            Assert.Equal(1000.0F, Abitanti("Italy"))
            Assert.Equal(7.0F, Abitanti("Peru"))
            Assert.Equal(46_736_776.0F, Abitanti("spain"))
            Assert.Equal(65_129_728.0F, Abitanti("France"))
        Finally
            IO.File.Delete(file)
            LoadPopulationData()
        End Try
        Assert.Equal(60_100_076.0F, Abitanti("Italy"))
    End Sub

    <Fact>
    Sub DownloadAsksTheDataServerAndGivesEmptyTextOnFailure()
        Dim path = "/pcm-dpc/COVID-19/master/dati-regioni/dpc-covid19-ita-regioni.csv"
        Try
            DataServer = Ui.Address
            ' The URL's host is replaced by DataServer and its path kept, so the server's file for
            ' that path comes back unchanged.
            Assert.Equal(Ui.Files(path), DownloadStringFromURL("https://raw.githubusercontent.com" & path))
            Assert.Equal("", DownloadStringFromURL("https://raw.githubusercontent.com/missing.csv"))
            ' FreePort gives a port where nothing listens, so the request fails and the result is
            ' empty text.
            DataServer = "http://127.0.0.1:" & Ui.FreePort()
            Assert.Equal("", DownloadStringFromURL("https://raw.githubusercontent.com" & path))
        Finally
            DataServer = Ui.Address
        End Try
    End Sub

    <Fact>
    Sub CommasInsideQuotesBecomeSpacesAndTheQuotesGo()
        Assert.Equal("a,b c,d", ReplaceCommaInsideQuotes("a,""b,c"",d"))
        ' A quote with no closing quote turns every comma after it into a space.
        Assert.Equal("a,b c d", ReplaceCommaInsideQuotes("a,""b,c,d"))
    End Sub

    <Fact>
    Sub ColumnIsFoundByItsHeaderNameAndMissingGivesMinusOne()
        Assert.Equal({0, 2, -1}, {FindIndex("data,stato,deceduti", "data"), FindIndex("data,stato,deceduti", "deceduti"), FindIndex("data,stato", "deceduti")})
    End Sub

    <Fact>
    Sub LinesSortByTheirSecondFieldAsText()
        ' A blank line, as after the last line of a file, goes last.
        Dim lines = {"x,9", "", "y,10", "z,b", "w,a"}
        SortLinesArray_ByField_1(lines)
        ' The second fields are compared as text, so "10" sorts before "9", and digits sort before
        ' letters.
        Assert.Equal({"y,10", "x,9", "w,a", "z,b", ""}, lines)
    End Sub

    <Fact>
    Sub WheelDeltasAddUpToWholeClicks()
        Ui.Run(Sub()
                   Dim f = Ui.Form
                   ' The results follow a running sum cut into clicks of 120: 60 then 60 make one
                   ' click; 250 makes two and leaves 10; 10 minus 130 makes minus one; minus 60 is
                   ' held back.
                   Assert.Equal({0, 1, 2, -1, 0}, {f.CorrectMicrometricMouse(60), f.CorrectMicrometricMouse(60),
                                                  f.CorrectMicrometricMouse(250), f.CorrectMicrometricMouse(-130), f.CorrectMicrometricMouse(-60)})
                   ' Adding 60 brings the held remainder back to zero for the next test.
                   f.CorrectMicrometricMouse(60)
               End Sub)
    End Sub

    <Fact>
    Sub ScrollToLineSelectsOneLineAndIgnoresLinesOutside()
        Ui.Run(Sub()
                   Using box As New TextBox With {.Multiline = True, .Text = "abc" & vbCrLf & "defgh"}
                       box.CreateControl()
                       TextBox_ScrollToLine(box, 2, 999)
                       Assert.Equal({5, 5}, {box.SelectionStart, box.SelectionLength})
                       TextBox_ScrollToLine(box, 3, 1)
                       TextBox_ScrollToLine(box, 0, 1)
                       Assert.Equal({5, 5}, {box.SelectionStart, box.SelectionLength})
                   End Using
               End Sub)
    End Sub

    <Fact>
    Sub SampleBufferKeepsItsSizeAndReadsEdgesOutside()
        Dim buffer As New DataArray(3)
        For v = 1 To 4
            buffer.AddElement(v, 0, 0, Date.MinValue)
        Next
        Assert.Equal(3, buffer.GetNumEntries)
        ' After the fourth add, the entries read 1, 2, 4. An index below zero reads the first
        ' entry, and one past the end reads the last.
        Assert.Equal({1.0F, 2.0F, 4.0F, 1.0F, 4.0F}, {buffer.GetElement(0).V1, buffer.GetElement(1).V1, buffer.GetElement(2).V1,
                                                     buffer.GetElement(-5).V1, buffer.GetElement(99).V1})
    End Sub
End Class
