' Downloads six public CSV time series (three world-wide, three Italian), keeps each as raw text
' and as an array of lines, and shows them either as a day-by-day text list with a time graph or
' as a scatter chart of countries or regions over recent days. Startup runs LoadRawData, then
' LoadData to fill the selection combos for the chosen DataOrigin, then DecodeData to render, and
' each combo change repeats LoadData and DecodeData. Mouse and wheel handlers only move the chart
' day or the graph scales and set TimeGraphRefreshFlag, which the timer turns into one redraw per
' tick. EventsAreEnabled is cleared around programmatic combo changes so the SelectedIndexChanged
' handlers do not re-enter the loading code.
Imports System.IO


Public Class Form1


#Region "Vars"

    ' Url preconfigurati
    Dim urlGlobalConfirmed As String = "https://raw.githubusercontent.com/CSSEGISandData/COVID-19/master/csse_covid_19_data/csse_covid_19_time_series/time_series_covid19_confirmed_global.csv"
    Dim urlGlobalDeaths As String = "https://raw.githubusercontent.com/CSSEGISandData/COVID-19/master/csse_covid_19_data/csse_covid_19_time_series/time_series_covid19_deaths_global.csv"
    Dim urlGlobalRecovered As String = "https://raw.githubusercontent.com/CSSEGISandData/COVID-19/master/csse_covid_19_data/csse_covid_19_time_series/time_series_covid19_recovered_global.csv"
    Dim urlItalia As String = "https://raw.githubusercontent.com/pcm-dpc/COVID-19/master/dati-andamento-nazionale/dpc-covid19-ita-andamento-nazionale.csv"
    Dim urlItaliaRegioni As String = "https://raw.githubusercontent.com/pcm-dpc/COVID-19/master/dati-regioni/dpc-covid19-ita-regioni.csv"
    Dim urlItaliaProvince As String = "https://raw.githubusercontent.com/pcm-dpc/COVID-19/master/dati-province/dpc-covid19-ita-province.csv"

    ''' <summary>
    ''' Raw downloaded text, kept whole so the original-data checkbox can show a file unchanged in
    ''' the list box.
    ''' </summary>
    Dim StrRawDataConfirmed As String    ' DataText before being decoded
    Dim StrRawDataDeaths As String
    Dim StrRawDataRecovered As String
    Dim StrRawDataItalia As String
    Dim StrRawDataRegioni As String
    Dim StrRawDataProvince As String


    ''' <summary>
    ''' The same texts split on CRLF, so element 0 is the CSV header and each later element one
    ''' record; the world arrays are later sorted and extended with per-country total rows.
    ''' </summary>
    Dim LinesGlobalConfirmed() As String
    Dim LinesGlobalDeaths() As String
    Dim LinesGlobalRecovered() As String

    ''' <summary>
    ''' Country total rows of the confirmed and deaths series, each prefixed with its latest count
    ''' padded to 11 digits and ordered largest first; the world chart takes its top entries from
    ''' here.
    ''' </summary>
    Dim NationLinesConfirmedSorted As List(Of String)
    Dim NationLinesDeathsSorted As List(Of String)

    Dim LinesItalia() As String
    Dim LinesRegioni() As String
    Dim LinesProvince() As String

    ' Selected values in comboboxes
    Friend SelectedDataOrigin As DataOrigin
    Friend SelectedRegion As String
    Friend SelectedProvincia As String
    Friend SelectedDataType As String

    ''' <summary>
    ''' start* hold the press point, which is also used to find the chart item under a right click;
    ''' old* hold the previous move point for computing drag deltas.
    ''' </summary>
    Dim oldx As Integer
    Dim oldy As Integer
    Dim startx As Integer
    Dim starty As Integer
    Dim LeftButtonPressed As Boolean


    ''' <summary>
    ''' Names left out of the charts; filled from the context menu and emptied by the enable-all
    ''' item.
    ''' </summary>
    Friend DisabledNations As New List(Of String)
    Friend DisabledItalianRegions As New List(Of String)

    ' Current day in the chart
    Dim SelectedRegName As String = ""
    ''' <summary>
    ''' Days back from the newest data, kept at or below 0 and fractional so small drags accumulate;
    ''' ChartDayInteger is the rounded offset that the chart decoders read.
    ''' </summary>
    Dim ChartDay As Single = 0
    Dim ChartDayInteger As Integer = 0

    Dim AlphabeticOrder As Boolean = False

    ''' <summary>
    ''' Inclusive header-column range offered as data types for the Italian sources, clamped to the
    ''' header length in DecodeDataTypes.
    ''' </summary>
    Dim FirstDataType As Integer
    Dim LastDataType As Integer
    Dim Index_Data As Integer
    ''' <summary>
    ''' Column positions in the regional file, found from its header in DecodeChartItaly and read by
    ''' FillChartITA.
    ''' </summary>
    Dim Index_DenomRegione As Integer
    Dim Index_Deceduti As Integer
    Dim Index_TotaleCasi As Integer


#End Region


#Region " Form "

    ''' <summary>
    ''' Items follow the enum's declaration order with underscores turned into spaces, so a combo
    ''' index equals the enum value and the handlers can cast SelectedIndex straight back to
    ''' DataOrigin.
    ''' </summary>
    Friend Sub Combo_InitFromEnum(combo As ComboBox, enumType As Type)
        combo.Items.Clear()
        For Each itm As String In [Enum].GetNames(enumType)
            combo.Items.Add(itm.Replace("_", " "))
        Next
    End Sub


    ''' <summary>
    ''' The order is relied on: values below Italia are treated as world sources in LoadData and
    ''' DecodeData, and the combo maps index to value by position. Nations, Italia, Regioni and
    ''' Province give the list-plus-time-graph view, the others give charts.
    ''' </summary>
    Friend Enum DataOrigin
        Nations
        Confirmed_and_Deaths
        Confirmed_and_Incr
        Deaths_and_Increments
        Italia
        Regioni
        Province
        Casi_e_Decessi
        Casi_e_Incrementi
        Decessi_e_Incrementi
    End Enum


    ''' <summary>
    ''' Order matters: combos and INI settings are set before LoadRawData downloads the files,
    ''' LoadData needs those lines to fill the combos, and rendering happens after the controls are
    ''' shown. EventsAreEnabled is set last so handlers fired during setup are ignored.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load

        SplitContainer1.Visible = False
        HideControls()


        ' INIT ProgressBar
        ProgressBar1.Left = cmb_DataOrigin.Left
        ' Until the data is ready the progress bar sits where the origin combo will be, and Label1
        ' fills the rest of the form with a bilingual wait message.
        ProgressBar1.Top = cmb_DataOrigin.Top
        ProgressBar1.Width = Me.ClientSize.Width - 24
        Label1.Parent = Me
        Label1.Left = 8
        Label1.Top = ProgressBar1.Bottom + 8
        Label1.Width = Me.ClientSize.Width - 16
        Label1.Height = Me.ClientSize.Height - ProgressBar1.Bottom - 20
        Label1.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom

        Label1.Text = "ITA" & vbCrLf
        Label1.Text &= "Lettura dei file di dati." & vbCrLf
        Label1.Text &= "Attendere alcuni secondi." & vbCrLf
        Label1.Text &= vbCrLf
        Label1.Text &= "ENG" & vbCrLf
        Label1.Text &= "Reading data files." & vbCrLf
        Label1.Text &= "Please wait some seconds." & vbCrLf

        Me.Text = AppTitleAndVersion(False)
        Call SetSecurityControlType()
        Combo_InitFromEnum(cmb_DataOrigin, GetType(Form1.DataOrigin))
        Load_INI()

        ' Sizes the sample storage before any decoder adds elements to DataArray1.
        Call RedimDataArrayMax(10000)
        GraphPaper1.PB_TimeGraph = pbox_Graph
        GraphPaper1.SetHorizontalScale(ScaleHorizontal)
        Chart1.PB_ChartGraph = pbox_Graph

        ' Refresh paints the wait message before the blocking downloads start.
        Me.Refresh()
        Me.Opacity = 1
        Call LoadRawData()
        Call LoadData()
        Call LoadPopulationData()

        ProgressBar1.Hide()
        Label1.Hide()
        Call ShowHideControls()
        SplitContainer1.Visible = True
        DecodeData(True)

        ' A 30 ms tick polls TimeGraphRefreshFlag, so a burst of mouse events leads to one redraw
        ' per tick rather than one per event.
        Timer1.Interval = 30
        Timer1.Start()
        EventsAreEnabled = True


    End Sub

    ''' <summary>
    ''' Only the time graph reacts here; chart redraws after a resize come from gbox_Graph_Resize
    ''' setting the refresh flag.
    ''' </summary>
    Private Sub Form1_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If Not EventsAreEnabled Then Exit Sub
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub
        If DataTypeIsChart() Then Exit Sub
        GraphPaper1.ResizeEvent()
    End Sub

    ''' <summary>
    ''' Focusing the hovered control lets the mouse wheel act on it without a click first.
    ''' </summary>
    Private Sub cmb_DataOrigin_MouseEnter(sender As Object, e As EventArgs) Handles cmb_DataOrigin.MouseEnter
        cmb_DataOrigin.Focus()
    End Sub

    Private Sub cmb_DataType_MouseEnter(sender As Object, e As EventArgs) Handles cmb_DataType.MouseEnter
        cmb_DataType.Focus()
    End Sub

    Private Sub cmb_Province_MouseEnter(sender As Object, e As EventArgs) Handles cmb_Province.MouseEnter
        cmb_Province.Focus()
    End Sub

    Private Sub cmb_Regions_MouseEnter(sender As Object, e As EventArgs) Handles cmb_Regions.MouseEnter
        cmb_Regions.Focus()
    End Sub

    Private Sub txt_DataList_MouseEnter(sender As Object, e As EventArgs) Handles txt_DataList.MouseEnter
        txt_DataList.Focus()
    End Sub

    Private Sub pbox_Graph_MouseEnter(sender As Object, e As EventArgs) Handles pbox_Graph.MouseEnter
        pbox_Graph.Focus()
    End Sub

    ''' <summary>
    ''' In chart mode the wheel moves the chart day, otherwise it zooms the time graph around the
    ''' pointer; both paths only mark for redraw and the timer does the painting.
    ''' </summary>
    Private Sub pbox_Graph_MouseWheel(sender As Object, e As MouseEventArgs) Handles pbox_Graph.MouseWheel
        If DataTypeIsChart() Then
            ChangeChartDay(CorrectMicrometricMouse(e.Delta))
        Else
            GraphPaper1.UpdateScalesWithMouseWheel(e.X, e.Y, CorrectMicrometricMouse(e.Delta))
        End If
        TimeGraphRefreshFlag = True
    End Sub

    ' -----------------------------------------------------------------------------
    ' Correct micrometric mouse
    ' After the driver development of many different micrometric mousewheel
    '   to the current "Logitech" ... the standard is to have a delta of 120 at each click
    '   so, if the delta is < 120 we don't do anything and wait that it arrive to 120
    ' -----------------------------------------------------------------------------
    Friend Function CorrectMicrometricMouse(Delta As Integer) As Integer
        ' ------------------------------------------------------------ mouse wheel corrections
        Static Remaining As Integer = 0         ' More precise then click 
        ' Remaining is Static, so it keeps accumulating across calls from every handler. Below 120
        ' in magnitude 0 is returned; at 120 or more the whole clicks are returned and the
        ' remainder dropped. Example: deltas 40, 40, 50 give 0, 0, then 130 \ 120 = 1 with 10
        ' discarded; a single -240 gives -2.
        Remaining += Delta
        Dim Corrected As Integer
        If Math.Abs(Remaining) < 120 Then
            Corrected = 0
        Else
            Corrected = Remaining \ 120
            Remaining = 0
        End If
        Return Corrected
    End Function

    ''' <summary>
    ''' Stores the press point for dragging and for MenuStrip1_Opening, which looks up the chart
    ''' item at that point. In chart mode a right press opens the context menu and any other button
    ''' is passed to Chart1.
    ''' </summary>
    Private Sub pbox_Graph_MouseDown(sender As Object, e As MouseEventArgs) Handles pbox_Graph.MouseDown
        startx = e.X
        starty = e.Y
        oldx = e.X
        oldy = e.Y
        ' LeftButtonPressed gates dragging in MouseMove and is cleared again on MouseUp.
        If e.Button = MouseButtons.Left Then LeftButtonPressed = True

        If DataTypeIsChart() Then
            If e.Button = MouseButtons.Right Then
                MenuStrip1.Show(pbox_Graph, New Point(e.X, e.Y))
            Else
                Chart1.MouseDown(e)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A left drag turns horizontal motion into a day change in chart mode, 10 pixels per day with
    ''' Shift multiplying by 100, Ctrl by 10 and both by 1000, or pans the time graph otherwise.
    ''' Without a left drag, chart mode passes the move to Chart1.
    ''' </summary>
    Private Sub pbox_Graph_MouseMove(sender As Object, e As MouseEventArgs) Handles pbox_Graph.MouseMove
        If e.Button = MouseButtons.Left Then
            If LeftButtonPressed Then
                Dim DeltaX As Integer = e.X - oldx
                Dim DeltaY As Integer = e.Y - oldy
                If My.Computer.Keyboard.ShiftKeyDown Then DeltaX *= 100
                If My.Computer.Keyboard.CtrlKeyDown Then DeltaX *= 10

                If DataTypeIsChart() Then
                    ChangeChartDay(DeltaX * 0.1F)
                Else
                    GraphPaper1.UpdateWithMousePressed(DeltaX, DeltaY, startx, starty)
                End If
                ' Updating old* after each move makes the next delta relative to this event rather
                ' than to the press point.
                oldx = e.X
                oldy = e.Y
                TimeGraphRefreshFlag = True
            End If
        Else
            If DataTypeIsChart() Then Chart1.MouseMove(e)
        End If
    End Sub

    Private Sub pbox_Graph_MouseUp(sender As Object, e As MouseEventArgs) Handles pbox_Graph.MouseUp
        LeftButtonPressed = False
    End Sub

    ''' <summary>
    ''' Disables the name chosen when the menu opened and rebuilds with scales reset.
    ''' DataOriginIsChartNations picks the list, so the Italian chart origins use
    ''' DisabledItalianRegions.
    ''' </summary>
    Private Sub MenuStrip1_HideSelectedNation_Click(sender As Object, e As EventArgs) Handles MenuStrip1_HideSelectedNation.Click

        ' No item was found under the click, so there is nothing to disable.
        If SelectedRegName = "" Then Exit Sub
        If DataOriginIsChartNations() Then
            DisabledNations.Add(SelectedRegName)
        Else
            DisabledItalianRegions.Add(SelectedRegName)
        End If
        Chart1.DeselectRegion()
        DecodeData(True)

    End Sub

    Private Sub MenuStrip1_ShowAllNations_Click(sender As Object, e As EventArgs) Handles MenuStrip1_ShowAllNations.Click
        If DataOriginIsChartNations() Then
            DisabledNations.Clear()
        Else
            DisabledItalianRegions.Clear()
        End If
        DecodeData(True)
    End Sub

    ''' <summary>
    ''' A region locked in the chart takes priority, otherwise the item under the right-click point
    ''' saved in MouseDown is used. Menu texts switch language with the origin, and enable-all is
    ''' enabled only when some name is disabled.
    ''' </summary>
    Private Sub MenuStrip1_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MenuStrip1.Opening
        If Chart1.LockedRegion Then
            SelectedRegName = Chart1.SelectedRegion
        Else
            Dim i As ChartArray.Item = Chart1.GetItemByXY(startx, starty)
            SelectedRegName = i.RegionName
        End If
        MenuStrip1_HideSelectedNation.Enabled = Not (SelectedRegName = "")

        If DataOriginIsChartNations() Then
            MenuStrip1_HideSelectedNation.Text = "Disable the selected nation"
            MenuStrip1_ShowAllNations.Text = "Enable all the nations"
            MenuStrip1_ShowAllNations.Enabled = DisabledNations.Count > 0
        Else
            MenuStrip1_HideSelectedNation.Text = "Disabilita la regione selezionata"
            MenuStrip1_ShowAllNations.Text = "Abilita tutte le regioni"
            MenuStrip1_ShowAllNations.Enabled = DisabledItalianRegions.Count > 0
        End If

    End Sub

    ''' <summary>
    ''' Changing how many countries are drawn unlocks the scales and redraws the chart with its
    ''' scales reset.
    ''' </summary>
    Private Sub numeric_NumNations_ValueChanged(sender As Object, e As EventArgs) Handles numeric_NumNations.ValueChanged
        If Not EventsAreEnabled Then Exit Sub
        chk_LockScales.Checked = False
        Call DecodeChartNations(True)
    End Sub

#End Region


#Region " ChartDay "

    ''' <summary>
    ''' Adds fractional drag or wheel amounts but never moves past 0, so the view cannot go beyond
    ''' the newest data; CInt rounds to the nearest day, so a ChartDay of -2.6 gives -3. False keeps
    ''' the current chart scales.
    ''' </summary>
    Private Sub ChangeChartDay(Delta As Single)
        ChartDay += Delta
        If ChartDay > 0 Then ChartDay = 0
        ChartDayInteger = CInt(ChartDay)
        DecodeData(False)
    End Sub


#End Region


#Region "TextBox e civetta"

    ''' <summary>
    ''' Reloads the combos with the new Sorted setting and puts back the region text so the current
    ''' selection survives.
    ''' </summary>
    Private Sub chk_Sorted_CheckedChanged(sender As Object, e As EventArgs) Handles chk_Sorted.CheckedChanged
        If Not EventsAreEnabled Then Exit Sub
        Dim CurText As String = cmb_Regions.Text
        Call LoadData()
        cmb_Regions.Text = CurText
    End Sub

    ''' <summary>
    ''' Arrow keys and clicks move the time graph to the date found at the start of the current list
    ''' line.
    ''' </summary>
    Private Sub txt_DataList_KeyDownUp(sender As Object, e As KeyEventArgs) Handles txt_DataList.KeyUp, txt_DataList.KeyDown
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            Dim row As Integer = txt_DataList.GetLineFromCharIndex(txt_DataList.SelectionStart)
            DecodeDateAndMoveGraphPaper(row)
        End If
    End Sub

    Private Sub txt_DataList_Click(sender As Object, e As EventArgs) Handles txt_DataList.Click
        Dim row As Integer = txt_DataList.GetLineFromCharIndex(txt_DataList.SelectionStart)
        DecodeDateAndMoveGraphPaper(row)
    End Sub

    ''' <summary>
    ''' Lines past the end are ignored, and a line without a readable date parses to the default
    ''' Date and is skipped.
    ''' </summary>
    Private Sub DecodeDateAndMoveGraphPaper(nline As Integer)
        If nline >= txt_DataList.Lines.Length Then Exit Sub
        Dim s As String = txt_DataList.Lines(nline)
        Dim d As Date = ParseDateFromString(s)
        If d <> Nothing Then GraphPaper1.ShowTimePoint(d)
    End Sub

    ''' <summary>
    ''' Dashes become slashes and only the first ten characters are kept, so both decoded list lines
    ''' and date-time stamps reduce to the exact yyyy/MM/dd pattern. On failure TryParseExact leaves
    ''' D at its default value, which the caller tests.
    ''' </summary>
    Private Function ParseDateFromString(s As String) As Date
        s = s.Replace("-", "/")
        s = s.Trim()
        s = Strings.Left(s, 10)
        Dim D As Date
        Date.TryParseExact(s, "yyyy/MM/dd", Nothing, Globalization.DateTimeStyles.None, D)
        Return D
    End Function

#End Region


#Region "LoadRawData"

    ''' <summary>
    ''' Maps a sample offset counted back from the newest sample to a list line. Example: 100 lines
    ''' and DeltaSamples 5 give row 94.
    ''' </summary>
    Friend Sub SetListRow(DeltaSamples As Single)
        ' if we are showing the original data we don't need to scroll the list box
        If chk_OriginalData.Checked Then Exit Sub
        Dim row As Integer = CInt(txt_DataList.Lines.Length - DeltaSamples - 1)
        TextBox_ScrollToLine(txt_DataList, row, 999)
    End Sub


    ''' <summary>
    ''' Downloads the six files, then splits them and sorts and totals the three world series. An
    ''' empty result from any download counts as a failed round and all six are fetched again.
    ''' </summary>
    Private Sub LoadRawData()

        ProgressBar1.Parent = Me

        ' ----------------------------------------------- Scarica dati
        For retrynumber As Integer = 1 To 5
            ' After four failed rounds the user is asked; Yes sets the counter to 1, which
            ' Continue For advances to 2, so three more rounds run before the next question. No
            ' leaves the loop with whatever text was obtained.
            If retrynumber = 5 Then
                ProgressBar1.Value = 0
                If MessageBox.Show("Could not load all the data files, retry ?", "Message from EldaDor", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
                    retrynumber = 1
                    Continue For
                End If
                Exit For
            End If
            ProgressBar1.Value = 0
            StrRawDataConfirmed = DownloadStringFromURL(urlGlobalConfirmed) : ProgressBar1.Value = 20
            StrRawDataDeaths = DownloadStringFromURL(urlGlobalDeaths) : ProgressBar1.Value = 40
            StrRawDataRecovered = DownloadStringFromURL(urlGlobalRecovered) : ProgressBar1.Value = 50
            StrRawDataItalia = DownloadStringFromURL(urlItalia) : ProgressBar1.Value = 60
            StrRawDataRegioni = DownloadStringFromURL(urlItaliaRegioni) : ProgressBar1.Value = 70
            StrRawDataProvince = DownloadStringFromURL(urlItaliaProvince) : ProgressBar1.Value = 90
            ' The empty ElseIf branches mean the chain reaches Else, and leaves the loop, only
            ' when none of the six texts is empty.
            If StrRawDataConfirmed = "" Then
            ElseIf StrRawDataDeaths = "" Then
            ElseIf StrRawDataRecovered = "" Then
            ElseIf StrRawDataItalia = "" Then
            ElseIf StrRawDataRegioni = "" Then
            ElseIf StrRawDataProvince = "" Then
            Else
                Exit For
            End If
        Next

        ' ----------------------------------------------- Interpreta dati
        LinesGlobalConfirmed = Split(StrRawDataConfirmed, vbCrLf)
        ' Splitting on CRLF puts the header at index 0 of every array, which all later code
        ' assumes.
        LinesGlobalDeaths = Split(StrRawDataDeaths, vbCrLf)
        LinesGlobalRecovered = Split(StrRawDataRecovered, vbCrLf) : ProgressBar1.Value = 93
        LinesItalia = Split(StrRawDataItalia, vbCrLf)
        LinesRegioni = Split(StrRawDataRegioni, vbCrLf)
        LinesProvince = Split(StrRawDataProvince, vbCrLf) : ProgressBar1.Value = 97

        ' ----------------------------------------------- Ridimensiona, Opzionalmente somma righe con ugual nome (Regioni diverse)
        SortNationLines(LinesGlobalConfirmed)
        ' Sorting groups rows by country so SumNationData can total consecutive rows; the total
        ' rows it appends are what the country lists and charts read.
        SumNationData(LinesGlobalConfirmed)

        SortNationLines(LinesGlobalDeaths)
        SumNationData(LinesGlobalDeaths)

        SortNationLines(LinesGlobalRecovered)
        SumNationData(LinesGlobalRecovered)

        ' Built after totalling, because only rows whose first two fields are equal, the appended
        ' totals, are kept.
        NationLinesConfirmedSorted = GetNationLinesSorted(LinesGlobalConfirmed)
        NationLinesDeathsSorted = GetNationLinesSorted(LinesGlobalDeaths)

        ' ----------------------------------------------- Fine
        ProgressBar1.Value = 100


    End Sub

#End Region


#Region "Compatta text data"

    ''' <summary>
    ''' Consumes the flag set by the handlers and redraws only the active view.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        If Not TimeGraphRefreshFlag Then Exit Sub
        TimeGraphRefreshFlag = False
        If DataTypeIsChart() Then
            Chart1.UpdateChart()
        Else
            GraphPaper1.UpdateTimeGraph()
        End If
    End Sub

    Private Sub chk_LockScales_CheckedChanged(sender As Object, e As EventArgs) Handles chk_LockScales.CheckedChanged
        TimeGraphRefreshFlag = True
    End Sub


    ''' <summary>
    ''' Settings are written back when the form closes.
    ''' </summary>
    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Save_INI()
    End Sub

    Private Sub gbox_Graph_Resize(sender As Object, e As EventArgs) Handles gbox_Graph.Resize
        If Not EventsAreEnabled Then Exit Sub
        TimeGraphRefreshFlag = True
    End Sub

    ''' <summary>
    ''' Switching between raw and decoded text reloads the combos, which may put raw text into the
    ''' list, and then redraws.
    ''' </summary>
    Private Sub chk_OriginalData_CheckedChanged(sender As Object, e As EventArgs) Handles chk_OriginalData.CheckedChanged
        If Not EventsAreEnabled Then Exit Sub
        ShowHideControls()
        LoadData()
        DecodeData()
    End Sub


    ''' <summary>
    ''' Combos stay hidden during loading; ShowHideControls later reveals those that fit the current
    ''' view.
    ''' </summary>
    Private Sub HideControls()
        cmb_DataOrigin.Visible = False
        cmb_Regions.Visible = False
        cmb_Province.Visible = False
        cmb_DataType.Visible = False
    End Sub

    ''' <summary>
    ''' Chart origins hide the region, province and type combos and show the scale lock; only world
    ''' charts get the country count box, placed just right of the origin combo. List origins show
    ''' the combos and hide the chart controls.
    ''' </summary>
    Private Sub ShowHideControls()
        cmb_DataOrigin.Visible = True
        If DataTypeIsChart() Then
            If DataOriginIsChartNations() Then
                numeric_NumNations.Parent = Me
                lbl_NumNations.Parent = Me
                lbl_NumNations.ForeColor = Color.FromArgb(80, 80, 80)
                lbl_NumNations.Top = cmb_DataType.Top + 4
                numeric_NumNations.Top = cmb_DataType.Top
                lbl_NumNations.Left = cmb_DataOrigin.Right + 22
                numeric_NumNations.Left = lbl_NumNations.Right + 2
                lbl_NumNations.Visible = True
                numeric_NumNations.Visible = True
            Else
                lbl_NumNations.Visible = False
                numeric_NumNations.Visible = False
            End If
            cmb_Regions.Visible = False
            cmb_Province.Visible = False
            cmb_DataType.Visible = False
            chk_LockScales.Visible = True
        Else
            lbl_NumNations.Visible = False
            numeric_NumNations.Visible = False
            cmb_Regions.Visible = True
            cmb_Province.Visible = True
            cmb_DataType.Visible = True
            chk_LockScales.Visible = False
        End If
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' True just for the three world chart origins; the Italian chart origins return False.
    ''' </summary>
    Private Function DataOriginIsChartNations() As Boolean
        If SelectedDataOrigin = DataOrigin.Confirmed_and_Deaths Or SelectedDataOrigin = DataOrigin.Confirmed_and_Incr Or SelectedDataOrigin = DataOrigin.Deaths_and_Increments Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' A new origin unlocks the scales and resets the chart day and selection before loading and
    ''' drawing.
    ''' </summary>
    Private Sub cmb_DataOrigin_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmb_DataOrigin.SelectedIndexChanged
        If Not EventsAreEnabled Then Exit Sub
        chk_LockScales.Checked = False
        ' The cast relies on the combo listing the enum names by position.
        SelectedDataOrigin = DirectCast(cmb_DataOrigin.SelectedIndex, DataOrigin)
        LoadData()
        ChartDay = 0
        ChartDayInteger = 0
        Chart1.DeselectRegion()
        DecodeData()
        ShowHideControls()
    End Sub


    ''' <summary>
    ''' For list views a new region refills the sub-region or province combo before redrawing;
    ''' charts ignore this combo.
    ''' </summary>
    Private Sub cmb_Regions_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmb_Regions.SelectedIndexChanged
        If Not EventsAreEnabled Then Exit Sub
        SelectedRegion = cmb_Regions.Text
        If Not DataTypeIsChart() Then
            If SelectedDataOrigin = Form1.DataOrigin.Nations Then
                Select Case SelectedDataType
                    Case "Confirmed" : DecodeNationSecondNames(LinesGlobalConfirmed)
                    Case "Deaths" : DecodeNationSecondNames(LinesGlobalDeaths)
                    Case "Recovered" : DecodeNationSecondNames(LinesGlobalRecovered)
                End Select
            Else
                DecodeProvinceNames()
            End If
        End If
        DecodeData()
    End Sub

    Private Sub cmb_Province_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmb_Province.SelectedIndexChanged
        If Not EventsAreEnabled Then Exit Sub
        SelectedProvincia = cmb_Province.Text
        DecodeData()
    End Sub

    ''' <summary>
    ''' The type decides which series or columns fill the combos, so LoadData runs before
    ''' DecodeData.
    ''' </summary>
    Private Sub cmb_DataType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmb_DataType.SelectedIndexChanged
        If Not EventsAreEnabled Then Exit Sub
        SelectedDataType = cmb_DataType.Text
        LoadData()
        DecodeData()
    End Sub

    ''' <summary>
    ''' Clicking a group box title gives the space to that panel, a large distance for the list and
    ''' 0 for the graph; chart mode keeps the list collapsed and skips this.
    ''' </summary>
    Private Sub gbox_DataList_Click(sender As Object, e As EventArgs) Handles gbox_DataList.Click
        If DataTypeIsChart() Then Exit Sub
        SplitContainer1.SplitterDistance = 9999
    End Sub

    Private Sub gbox_Graph_Click(sender As Object, e As EventArgs) Handles gbox_Graph.Click
        If DataTypeIsChart() Then Exit Sub
        SplitContainer1.SplitterDistance = 0
    End Sub

#End Region


#Region " Carica opzioni "


    ''' <summary>
    ''' Syncs the origin combo with SelectedDataOrigin, then fills the region, province and type
    ''' combos for list views. Chart origins load nothing here because the chart decoders read the
    ''' line arrays directly.
    ''' </summary>
    Private Sub LoadData()

        EventsAreEnabled = False
        ' Setting Text selects the matching item; when nothing matches the text stays empty and
        ' the default origin is chosen.
        cmb_DataOrigin.Text = SelectedDataOrigin.ToString.Replace("_", " ")
        If cmb_DataOrigin.Text = "" Then
            ' The combo lists the origins in the enum order.
            cmb_DataOrigin.SelectedIndex = DataOrigin.Confirmed_and_Incr
            SelectedDataOrigin = DirectCast(cmb_DataOrigin.SelectedIndex, DataOrigin)
        End If
        ' Sorted is applied before the lists are filled so items are inserted in the chosen order.
        cmb_Regions.Sorted = chk_Sorted.Checked  ' cmb.Sorted disturba quando aggiunge/togliee
        EventsAreEnabled = True

        ' The empty first branch is for chart origins, which need no combos.
        If DataTypeIsChart() Then
        ElseIf SelectedDataOrigin < DataOrigin.Italia Then
            Call LoadDataWorld()
        Else
            Call LoadDataItaly()
        End If
    End Sub


#Region " Carica originale"

    ''' <summary>
    ''' The three world types are fixed; the current SelectedDataType is kept when it is one of
    ''' them, otherwise the first item is taken. The chosen type decides which series supplies the
    ''' country and sub-region names.
    ''' </summary>
    Private Sub LoadDataWorld()

        ' ---------------------------------------------------- Carica DataType
        cmb_DataType.Items.Clear()
        cmb_DataType.Items.Add("Confirmed")
        cmb_DataType.Items.Add("Deaths")
        cmb_DataType.Items.Add("Recovered")

        EventsAreEnabled = False
        cmb_DataType.Text = SelectedDataType
        If cmb_DataType.Text = "" AndAlso cmb_DataType.Items.Count > 0 Then
            cmb_DataType.SelectedIndex = 0
            SelectedDataType = cmb_DataType.Text
        End If
        EventsAreEnabled = True

        ' ---------------------------------------------------- Text originale
        If chk_OriginalData.Checked Then
            ' In raw mode the list shows the downloaded file itself and the decoders leave its
            ' text alone.
            Select Case SelectedDataType
                Case "Confirmed" : txt_DataList.Text = StrRawDataConfirmed
                Case "Deaths" : txt_DataList.Text = StrRawDataDeaths
                Case "Recovered" : txt_DataList.Text = StrRawDataRecovered
            End Select
        End If

        ' ---------------------------------------------------- Carica regioni
        cmb_Regions.Enabled = True
        cmb_Province.Enabled = True
        Select Case SelectedDataType
            Case "Confirmed"
                DecodeNationNames(LinesGlobalConfirmed)
                DecodeNationSecondNames(LinesGlobalConfirmed)
            Case "Deaths"
                DecodeNationNames(LinesGlobalDeaths)
                DecodeNationSecondNames(LinesGlobalDeaths)
            Case "Recovered"
                DecodeNationNames(LinesGlobalRecovered)
                DecodeNationSecondNames(LinesGlobalRecovered)
        End Select

    End Sub

    ''' <summary>
    ''' ByRef because the line texts are rewritten by ReplaceCommaInsideQuotes before sorting. The
    ''' header is swapped out during the sort and put back, so element 0 is still the header
    ''' afterwards.
    ''' </summary>
    Private Sub SortNationLines(ByRef lines() As String)
        For i As Integer = 0 To lines.Length - 1
            lines(i) = ReplaceCommaInsideQuotes(lines(i))
        Next
        Dim first As String = lines(0)
        lines(0) = "AAAAAAAAAAAA,AAAAAAAAAAAA,AAAAAAAAAAAA" ' Metto in testa la prima riga perché non deve essere ordinata
        Call SortLinesArray_ByField_1(lines)
        lines(0) = first
    End Sub


    ''' <summary>
    ''' Totals each run of consecutive rows that share the field-1 name, which the earlier sort
    ''' produces. A run is totalled when its first row's field 0 differs from the name, which
    ''' includes an empty field 0. Columns from index 4 are summed and one row
    ''' name,name,lat,long,sums is appended with the first row's coordinates. Example: rows
    ''' P,X,..,..,3,5 and Q,X,..,..,1,2 append X,X,..,..,4,7.
    ''' </summary>
    Private Sub SumNationData(ByRef lines() As String)

        Dim CurLine() As String = {}
        Dim NextLine() As String = {}
        ' NLast is fixed before any row is appended, so the new total rows are not visited by this
        ' loop.
        Dim NLast As Integer = lines.Length - 1

        For i As Integer = 1 To NLast
            lines(i) = ReplaceCommaInsideQuotes(lines(i))
            CurLine = lines(i).Split(",")

            ' Rows of three fields or fewer, such as an empty trailing line, are left as they are.
            If CurLine.Length > 3 Then
                Dim CurName As String = CurLine(1)
                Dim PrimoName As String = CurLine(0)
                Dim PrimoLatit As String = CurLine(2)
                Dim PrimoLongit As String = CurLine(3)

                If CurName <> PrimoName Then
                    Dim SumData() As Integer = New Integer(CurLine.Length) {}
                    For j As Integer = i To lines.Length - 1
                        NextLine = lines(j).Split(",")
                        If NextLine.Length > 3 Then
                            If CurName = NextLine(1) Then
                                For ii As Integer = 4 To NextLine.Length - 1
                                    ' Val reads a leading number and gives 0 for text it cannot
                                    ' read, so blank cells add nothing to the sum.
                                    SumData(ii) += CInt(Val(NextLine(ii)))
                                Next
                            Else
                                ' Jumps ahead: after Next adds one, i lands on the first row of
                                ' the next name.
                                i = j - 1
                                Exit For
                            End If
                        End If
                    Next

                    Dim Stotal As String = CurName & "," & CurName & "," & PrimoLatit & "," & PrimoLongit
                    For k As Integer = 4 To CurLine.Length - 1
                        Stotal &= "," & SumData(k).ToString
                    Next

                    ' Grows the array by one element per total; since the parameter is ByRef the
                    ' caller sees the longer array.
                    ReDim Preserve lines(lines.Length)
                    lines(lines.Length - 1) = Stotal
                End If


            End If
        Next

    End Sub


    ''' <summary>
    ''' Lists only total rows, those whose field 0 equals field 1. By default each name gets an
    ''' 11-digit prefix of its last column's value, so sorting then reversing orders names by
    ''' largest latest count; the prefix is stripped before display.
    ''' </summary>
    Private Sub DecodeNationNames(ByRef lines() As String)

        ' --------------------------------------------------- Ricava solo le righe che hanno il valore reale
        Dim nwordcur() As String
        Dim Stotal As String
        Dim NameProp As New List(Of String)

        For i As Integer = 1 To lines.Length - 1
            nwordcur = lines(i).Split(",")
            If nwordcur.Length > 1 AndAlso (nwordcur(0) = nwordcur(1)) Then
                If AlphabeticOrder Then
                    Stotal = nwordcur(1)
                Else
                    ' Example: a last value of 1234 gives "00000001234  Name"; the zero padding
                    ' makes string order match numeric order.
                    Dim v As Double = Math.Abs(Val(nwordcur(nwordcur.Length - 1)))
                    Stotal = v.ToString("00000000000") & "  " & nwordcur(1)
                End If
                ' Contains keeps duplicate texts out of the list.
                If Not NameProp.Contains(Stotal) Then NameProp.Add(Stotal)
            End If
        Next
        NameProp.Sort()
        If Not AlphabeticOrder Then NameProp.Reverse()

        ' --------------------------------------------------- Carica regioni
        cmb_Regions.Items.Clear()
        For Each s As String In NameProp
            ' 13 is the 11 digits plus the two spaces; an entry whose padded count does not start
            ' with "00" is added unchanged.
            If s.StartsWith("00") Then
                cmb_Regions.Items.Add(s.Substring(13))
            Else
                cmb_Regions.Items.Add(s)
            End If
        Next

        ' Events are off so assigning Text does not run cmb_Regions_SelectedIndexChanged; if the
        ' saved region is absent, the first item is taken.
        EventsAreEnabled = False
        cmb_Regions.Text = SelectedRegion
        If cmb_Regions.Text = "" AndAlso cmb_Regions.Items.Count > 0 Then
            cmb_Regions.SelectedIndex = 0
        End If
        SelectedRegion = cmb_Regions.Text
        EventsAreEnabled = True
    End Sub


    ''' <summary>
    ''' Collects field 0 of every row whose field 1 is the selected region, skipping an empty field
    ''' 0. The total row is tagged with "AAAAAAAA" before sorting and the tag removed for display,
    ''' so it appears under the plain region name.
    ''' </summary>
    Private Sub DecodeNationSecondNames(ByRef lines() As String)

        Dim nwordcur() As String
        Dim VoicePrimary As String
        Dim NameProp As New List(Of String)

        For i As Integer = 1 To lines.Length - 1
            ' Because lines is ByRef, this rewrite changes the stored array as well.
            lines(i) = ReplaceCommaInsideQuotes(lines(i))
            nwordcur = lines(i).Split(",")
            VoicePrimary = nwordcur(0)
            If nwordcur.Length > 1 AndAlso VoicePrimary <> "" Then
                If nwordcur(1) = SelectedRegion Then
                    If nwordcur(0) = nwordcur(1) Then VoicePrimary = "AAAAAAAA" & VoicePrimary
                    If Not NameProp.Contains(VoicePrimary) Then NameProp.Add(VoicePrimary)
                End If
            End If
        Next
        ' A single name means the region has only its own row: the province combo is emptied and
        ' disabled and SelectedProvincia is set to the region, which makes GetGlobalLine pick that
        ' row.
        If NameProp.Count = 1 Then
            SelectedProvincia = SelectedRegion
            cmb_Province.Items.Clear()
            cmb_Province.Enabled = False
        Else
            NameProp.Sort()

            cmb_Province.Enabled = True
            cmb_Province.Items.Clear()
            For Each s As String In NameProp
                cmb_Province.Items.Add(s.Replace("AAAAAAAA", ""))
            Next

            EventsAreEnabled = False
            cmb_Province.Text = SelectedProvincia
            If cmb_Province.Text = "" AndAlso cmb_Province.Items.Count > 0 Then
                cmb_Province.SelectedIndex = 0
            End If
            SelectedProvincia = cmb_Province.Text
            EventsAreEnabled = True
        End If

    End Sub

#End Region


#Region "Carica specifiche Italia"

    ''' <summary>
    ''' Italia has no region or province choice, Regioni needs a region and Province needs both.
    ''' Each branch also sets the header-column range offered as data types; for Province only
    ''' column 9 is offered.
    ''' </summary>
    Private Sub LoadDataItaly()

        '  ------------------------------------------------------------ Text originale
        If chk_OriginalData.Checked Then
            Select Case SelectedDataOrigin
                Case DataOrigin.Italia : txt_DataList.Text = StrRawDataItalia
                Case DataOrigin.Regioni : txt_DataList.Text = StrRawDataRegioni
                Case DataOrigin.Province : txt_DataList.Text = StrRawDataProvince
            End Select
        End If

        '  ------------------------------------------------------------ Regioni / Province
        Select Case SelectedDataOrigin
            Case DataOrigin.Italia

                ' ----------------------------------------------------
                cmb_Regions.Enabled = False
                cmb_Province.Enabled = False
                cmb_Regions.Items.Clear()
                cmb_Province.Items.Clear()
                ' Clearing both selections makes DecodeDataItaly accept every row of the national
                ' file.
                SelectedRegion = ""
                SelectedProvincia = ""

                FirstDataType = 2
                LastDataType = 13
                DecodeDataTypes()

            Case DataOrigin.Regioni

                ' ----------------------------------------------------
                cmb_Regions.Enabled = True
                cmb_Province.Enabled = False
                cmb_Province.Items.Clear()
                SelectedProvincia = ""
                DecodeRegionNames()

                FirstDataType = 6
                LastDataType = 17
                DecodeDataTypes()

            Case DataOrigin.Province

                ' ----------------------------------------------------
                cmb_Regions.Enabled = True
                cmb_Province.Enabled = True
                DecodeRegionNames()
                DecodeProvinceNames()

                FirstDataType = 9
                LastDataType = 9
                DecodeDataTypes()

        End Select

    End Sub


    ''' <summary>
    ''' Keys are "code name", so sorting orders regions by field 2; Substring(3) removes a
    ''' two-character code and its space, so "03 Name" shows as "Name". Only rows with more than 10
    ''' fields are read.
    ''' </summary>
    Private Sub DecodeRegionNames()
        If SelectedDataOrigin <> DataOrigin.Regioni And SelectedDataOrigin <> DataOrigin.Province Then Exit Sub

        Dim NameProp As New List(Of String)
        For i As Integer = 1 To LinesRegioni.Length - 1
            Dim s() As String = LinesRegioni(i).Split(",")
            If s.Length > 10 Then
                ' Salta la prima parola che contiene la Data
                ' La seconda è il codice ISO della Regione (Italia = 02)
                ' La terza parola è il n° della Regione (Italia = 15)
                ' La quarta parola è il Name della Regione
                Dim Stotal As String = s(2) & " " & s(3)
                If Not NameProp.Contains(Stotal) Then NameProp.Add(Stotal)
            End If
        Next
        NameProp.Sort()

        cmb_Regions.Items.Clear()

        For Each s As String In NameProp
            cmb_Regions.Items.Add(s.Substring(3))
        Next

        EventsAreEnabled = False
        cmb_Regions.Text = SelectedRegion
        If cmb_Regions.Text = "" AndAlso cmb_Regions.Items.Count > 0 Then
            cmb_Regions.SelectedIndex = 0
        End If
        SelectedRegion = cmb_Regions.Text
        EventsAreEnabled = True

    End Sub

    ''' <summary>
    ''' Lists the provinces whose field 3 equals the selected region, keyed by fields 4 and 5 and
    ''' sorted; Substring(4) assumes field 4 is three characters long before the space.
    ''' </summary>
    Private Sub DecodeProvinceNames()
        If SelectedDataOrigin <> DataOrigin.Province Then Exit Sub

        Dim NameProp As New List(Of String)
        For i As Integer = 1 To LinesProvince.Length - 1
            Dim s() As String = LinesProvince(i).Split(",")
            If s.Length > 10 Then
                ' Salta le prime tre parole che contengono raccontano della Regione
                ' La quarta parola è il codice ISO della Provincia
                ' La quinta parola è il n° della Provincia
                ' La sesta parola è il Name della Provincia
                If s(3) = SelectedRegion Then
                    Dim Stotal As String = s(4) & " " & s(5)
                    If Not NameProp.Contains(Stotal) Then NameProp.Add(Stotal)
                End If
            End If
        Next
        NameProp.Sort()

        cmb_Province.Items.Clear()

        For Each s As String In NameProp
            cmb_Province.Items.Add(s.Substring(4))
        Next

        EventsAreEnabled = False
        cmb_Province.Text = SelectedProvincia
        If cmb_Province.Text = "" AndAlso cmb_Province.Items.Count > 0 Then
            cmb_Province.SelectedIndex = 0
        End If
        SelectedProvincia = cmb_Province.Text
        EventsAreEnabled = True

    End Sub


    ''' <summary>
    ''' Turns header names in the FirstDataType..LastDataType range into display names, skipping two
    ''' names. The clamps keep the range inside the header, so LastDataType 17 with a 15-field
    ''' header becomes 14. When the saved type is absent, "Totale casi" is tried, then the first
    ''' item.
    ''' </summary>
    Private Sub DecodeDataTypes()
        Dim stotal As String
        Dim s() As String = {""}
        Select Case SelectedDataOrigin
            Case DataOrigin.Italia : s = LinesItalia(0).Split(",")
            Case DataOrigin.Regioni : s = LinesRegioni(0).Split(",")
            Case DataOrigin.Province : s = LinesProvince(0).Split(",")
        End Select

        If FirstDataType < 0 Then FirstDataType = 0
        If FirstDataType > s.Length - 1 Then FirstDataType = s.Length - 1

        If LastDataType < FirstDataType Then LastDataType = FirstDataType
        If LastDataType > s.Length - 1 Then LastDataType = s.Length - 1

        Dim DataTypeNames As New List(Of String)
        For i As Integer = FirstDataType To LastDataType
            stotal = s(i)
            ' These two columns are never offered as data types.
            If stotal = "nuovi_positivi" Then Continue For
            If stotal = "variazione_totale_positivi" Then Continue For
            stotal = UpperCaseInitial(stotal)
            If Not DataTypeNames.Contains(stotal) Then DataTypeNames.Add(stotal)
        Next

        ' ---------------------------------------------------- Carica DataType
        cmb_DataType.Items.Clear()
        For Each stotal In DataTypeNames
            cmb_DataType.Items.Add(stotal)
        Next

        EventsAreEnabled = False
        cmb_DataType.Text = SelectedDataType
        If cmb_DataType.Text = "" Then
            cmb_DataType.Text = "Totale casi"
        End If

        If cmb_DataType.Text = "" AndAlso cmb_DataType.Items.Count > 0 Then
            cmb_DataType.SelectedIndex = 0
        End If
        SelectedDataType = cmb_DataType.Text
        EventsAreEnabled = True
    End Sub

#End Region


#End Region


#Region "Decodifica Dati"

    ''' <summary>
    ''' Any value not listed falls through to the Function's default result, False.
    ''' </summary>
    Private Function DataTypeIsChart() As Boolean
        Select Case SelectedDataOrigin
            Case Form1.DataOrigin.Nations : Return False
            Case Form1.DataOrigin.Italia : Return False
            Case Form1.DataOrigin.Regioni : Return False
            Case Form1.DataOrigin.Province : Return False

            Case Form1.DataOrigin.Confirmed_and_Deaths : Return True
            Case Form1.DataOrigin.Confirmed_and_Incr : Return True
            Case Form1.DataOrigin.Deaths_and_Increments : Return True
            Case Form1.DataOrigin.Casi_e_Decessi : Return True
            Case Form1.DataOrigin.Casi_e_Incrementi : Return True
            Case Form1.DataOrigin.Decessi_e_Incrementi : Return True
        End Select
    End Function

    ''' <summary>
    ''' Does nothing until a data type has been chosen. Chart views collapse the list panel and list
    ''' views reopen it, and each branch needs at least a header and one more line in the arrays it
    ''' reads. InitChartScales matters only for charts, where True resets axes, trace count and day.
    ''' </summary>
    Private Sub DecodeData(Optional InitChartScales As Boolean = True)
        If SelectedDataType Is Nothing Then Exit Sub
        If DataTypeIsChart() Then
            SplitContainer1.Panel1Collapsed = True
            Me.Refresh()
            If SelectedDataOrigin < DataOrigin.Italia Then
                If LinesGlobalConfirmed Is Nothing OrElse LinesGlobalConfirmed.Length < 2 Then Exit Sub
                If LinesGlobalDeaths Is Nothing OrElse LinesGlobalDeaths.Length < 2 Then Exit Sub
                If LinesGlobalRecovered Is Nothing OrElse LinesGlobalRecovered.Length < 2 Then Exit Sub
                DecodeChartNations(InitChartScales)
            Else
                If LinesItalia Is Nothing Or LinesRegioni Is Nothing Or LinesProvince Is Nothing Then Exit Sub
                If LinesItalia.Length < 2 Or LinesRegioni.Length < 2 Or LinesProvince.Length < 2 Then Exit Sub
                DecodeChartItaly(InitChartScales)
            End If
            Me.Refresh()
        Else
            SplitContainer1.Panel1Collapsed = False
            Me.Refresh()
            If SelectedDataOrigin = DataOrigin.Nations Then
                If LinesGlobalConfirmed Is Nothing OrElse LinesGlobalConfirmed.Length < 2 Then Exit Sub
                If LinesGlobalDeaths Is Nothing OrElse LinesGlobalDeaths.Length < 2 Then Exit Sub
                If LinesGlobalRecovered Is Nothing OrElse LinesGlobalRecovered.Length < 2 Then Exit Sub
                DecodeDataNations()
            Else
                If LinesItalia Is Nothing Or LinesRegioni Is Nothing Or LinesProvince Is Nothing Then Exit Sub
                If LinesItalia.Length < 2 Or LinesRegioni.Length < 2 Or LinesProvince.Length < 2 Then Exit Sub
                DecodeDataItaly()
            End If
            Me.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Titles are English for world origins and Italian for Italian ones; the Nations title shows
    ''' the sub-region only when it differs from the region.
    ''' </summary>
    Private Sub ShowGraphicTitle()
        Select Case SelectedDataOrigin
            Case DataOrigin.Nations
                chk_Sorted.Visible = True
                chk_Sorted.Text = "Nation list sorted"
                chk_OriginalData.Text = "Original data"
                gbox_DataList.Text = "Data list"

                If SelectedProvincia <> "" And SelectedProvincia <> SelectedRegion Then
                    gbox_Graph.Text = "Nations - " & SelectedRegion & " - " & SelectedProvincia
                Else
                    gbox_Graph.Text = "Nations - " & SelectedRegion
                End If

            Case DataOrigin.Confirmed_and_Deaths
                chk_Sorted.Visible = False
                gbox_Graph.Text = "Nations - Confirmed and deaths"
            Case DataOrigin.Confirmed_and_Incr
                chk_Sorted.Visible = False
                gbox_Graph.Text = "Nations - Confirmed and increments"
            Case DataOrigin.Deaths_and_Increments
                chk_Sorted.Visible = False
                gbox_Graph.Text = "Nations - Deaths and increments"

            Case DataOrigin.Italia
                chk_Sorted.Visible = False
                chk_OriginalData.Text = "Dati originali"
                gbox_DataList.Text = "Lista dati"
                gbox_Graph.Text = "Italia"
            Case DataOrigin.Regioni
                chk_Sorted.Visible = True
                chk_Sorted.Text = "Regioni in ordine alfabetico"
                chk_OriginalData.Text = "Dati originali"
                gbox_DataList.Text = "Lista dati"
                gbox_Graph.Text = "Italia - Regioni - " & SelectedRegion
            Case DataOrigin.Province
                chk_Sorted.Visible = True
                chk_Sorted.Text = "Province in ordine alfabetico"
                chk_OriginalData.Text = "Dati originali"
                gbox_DataList.Text = "Lista dati"
                gbox_Graph.Text = "Italia - Province - " & SelectedProvincia

            Case DataOrigin.Casi_e_Decessi
                chk_Sorted.Visible = False
                gbox_Graph.Text = "Italia - Casi e decessi"
            Case DataOrigin.Casi_e_Incrementi
                chk_Sorted.Visible = False
                gbox_Graph.Text = "Italia - Casi e incrementi"
            Case DataOrigin.Decessi_e_Incrementi
                chk_Sorted.Visible = False
                gbox_Graph.Text = "Italia - Decessi e incrementi"
        End Select
    End Sub

    ''' <summary>
    ''' Builds one list line and one graph sample per date column, from index 4, of the selected
    ''' country or sub-region row. The value comes from the row of the selected type and the deaths
    ''' ratio from the matching deaths and confirmed rows, so column i must be the same date in
    ''' every row.
    ''' </summary>
    Private Sub DecodeDataNations()
        Dim oldsample As Double
        Dim oldvar As Double
        Dim d As String
        Dim DeltaSample As Double
        Dim VariationPercent As String
        Dim sv As String
        Dim SmoothedDeltaSample As Double = Double.MaxValue

        ' ----------------------------------------------------- Init
        ShowGraphicTitle()
        ' In raw mode the list keeps the file text and only the graph samples are rebuilt.
        If chk_OriginalData.Checked = False Then txt_DataList.Text = ""
        DataArray1.Flush()

        ' ----------------------------------------------------- Rileva regione e provincia
        Dim StrVoice As String

        ' The same region and province filter is applied to each series, so the three rows
        ' describe the same place.
        Dim GlobalLineConfirmed As String = GetGlobalLine(LinesGlobalConfirmed)
        Dim GlobalLineDeaths As String = GetGlobalLine(LinesGlobalDeaths)
        Dim GlobalLineRecovered As String = GetGlobalLine(LinesGlobalRecovered)

        Dim nLinesConf() As String = GlobalLineConfirmed.Split(",")
        Dim nLinesDeath() As String = GlobalLineDeaths.Split(",")
        Dim nLinesRecov() As String = GlobalLineRecovered.Split(",")

        ' ----------------------------------------------------- Elenca variabili
        Dim nwordcur() As String = {"", ""}
        Select Case SelectedDataType
            Case "Confirmed" : nwordcur = nLinesConf
            Case "Deaths" : nwordcur = nLinesDeath
            Case "Recovered" : nwordcur = nLinesRecov
        End Select

        ' ----------------------------------------------------- Legge titolo
        If SelectedProvincia <> "" And nwordcur(1) <> nwordcur(0) Then
            ' With a sub-region selected that differs from the country, the label shows both
            ' names.
            StrVoice = nwordcur(1) & "  " & nwordcur(0)
        Else
            StrVoice = nwordcur(1)
        End If

        ' ----------------------------------------------------- Update RowsLabel e ListBox
        Dim sumMorti As Double
        Dim sumTotale As Double
        Dim Perc As Double
        Dim varPerc As Double

        For i As Integer = 4 To nwordcur.Length - 1
            ' The confirmed file's header gives the date of column i for every type.
            d = LinesGlobalConfirmed(0).Split(",")(i)
            Dim dt As Date = ConvertToDate(d)

            ' ------------------------------------------------ Line caption
            ' Decodifica Totale e variazione RispettoAlGiornoPrima
            sumTotale = Val(nwordcur(i))
            ' oldsample starts at 0, so the first delta equals the first total.
            DeltaSample = (sumTotale - oldsample)
            sv = DeltaSample.ToString("+0;-0", GCI)

            ' Decodifica Percentuale RispettoAGiornoPrima
            If DeltaSample <> 0 And oldvar <> 0 Then
                ' Change of today's increase against yesterday's: +250 after +200 gives 100 ×
                ' (250/200 − 1) = +25%. Skipped when either value is 0, which avoids dividing by
                ' zero.
                varPerc = 100 * ((DeltaSample / oldvar) - 1)
                VariationPercent = "(" & varPerc.ToString("+0;-0", GCI) & "%)"
            Else
                VariationPercent = ""
            End If
            ' Kept for the next column's delta and ratio.
            oldsample = sumTotale : oldvar = DeltaSample

            ' ------------------------------------------------ DataList
            sumMorti = Val(nLinesDeath(i))
            Dim DeathsPercentText As String = ""
            ' Double division, so zero confirmed cases give NaN or Infinity instead of an
            ' exception.
            Perc = (sumMorti * 100) / Val(nLinesConf(i))
            DeathsPercentText &= "   Deaths versus total cases: " & Perc.ToString("0.0", GCI) & "%"

            If Not chk_OriginalData.Checked Then
                txt_DataList.Text &= dt.ToString("yyyy-MM-dd") & " " & DayFromDateString_ENG(d) & "  " _
                                  & StrVoice & "  " _
                                  & SelectedDataType & ":" & sumTotale.ToString("0").PadLeft(8) _
                                  & "    Variation:" & sv.PadLeft(8) & VariationPercent.PadLeft(9) & DeathsPercentText & vbCrLf
            End If

            ' ----------------------------------------------------- GraphPaper
            If SmoothedDeltaSample = Double.MaxValue Then SmoothedDeltaSample = DeltaSample
            ' Exponential smoothing with weight 1/3, seeded with the first delta through the
            ' MaxValue marker. Example: smoothed 90 and delta 120 give 90 + 30/3 = 100.
            SmoothedDeltaSample = SmoothedDeltaSample + (DeltaSample - SmoothedDeltaSample) / 3
            DataArray1.AddElement(sumTotale, SmoothedDeltaSample, Perc, dt)
        Next

        ' ----------------------------------------------------- Completa visualizzazione
        Try

            ' Rimuove ultimo vbCrLf per evitare riga in più nella textbox
            txt_DataList.Text = RemoveLastLineFeed(txt_DataList.Text)

            ' If any step in this block throws, the Catch runs End, which stops the whole
            ' application.
            Me.Show()
            ' A caret position past the end puts the caret on the last line, so ScrollToCaret
            ' shows the newest date.
            txt_DataList.SelectionStart = 999999
            txt_DataList.ScrollToCaret()
            ' English graph labels here; DecodeDataItaly sets False.
            GraphPaper1.LanguageIsEnglish = True
            GraphPaper1.UpdateTimeGraph()
            pbox_Graph.Refresh()

        Catch
            End ' Interrotto dall'utente (quasi sempre)
        End Try


    End Sub

    ''' <summary>
    ''' Returns the first data row whose field 1 is the selected region and field 0 the selected
    ''' province, where an empty selection matches anything. Rows with fewer than three fields are
    ''' skipped and no match returns "".
    ''' </summary>
    Private Function GetGlobalLine(lines() As String) As String
        Dim nwordcur() As String
        For i As Integer = 1 To lines.Length - 1
            nwordcur = lines(i).Split(",")
            If nwordcur.Length < 3 Then Continue For
            If SelectedRegion <> "" AndAlso nwordcur(1) <> SelectedRegion Then Continue For
            If SelectedProvincia <> "" AndAlso nwordcur(0) <> SelectedProvincia Then Continue For
            Return lines(i)
        Next
        Return ""
    End Function

    ''' <summary>
    ''' The parts are month, day and a two-digit year, which gets a "20" prefix. The string needs
    ''' three slash-separated parts, otherwise the zero components reach the Date constructor, which
    ''' rejects them.
    ''' </summary>
    Private Function ConvertToDate(ByVal datestring As String) As Date
        Dim y, m, d As Integer
        Dim s() As String = datestring.Split("/")
        If s.Length = 3 Then
            y = CInt(Val("20" & s(2)))
            m = CInt(Val(s(0)))
            d = CInt(Val(s(1)))
        End If
        Return New Date(y, m, d)
    End Function

    Private Function DayFromDateString_ENG(ByVal d As String) As String
        Select Case ConvertToDate(d).DayOfWeek
            Case DayOfWeek.Monday : Return "Mon"
            Case DayOfWeek.Tuesday : Return "Tue"
            Case DayOfWeek.Wednesday : Return "Wed"
            Case DayOfWeek.Thursday : Return "Thu"
            Case DayOfWeek.Friday : Return "Fri"
            Case DayOfWeek.Saturday : Return "Sat"
            Case DayOfWeek.Sunday : Return "Sun"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Same output as DecodeDataNations but for the Italian files: rows are filtered by region name
    ''' in field 3 and province name in field 5, and the value comes from the header column named
    ''' after the selected type.
    ''' </summary>
    Private Sub DecodeDataItaly()
        Dim oldsample As Double
        Dim oldvar As Double
        Dim d As String
        Dim DeltaSample As Double
        Dim VariationPercent As String
        Dim sv As String
        Dim SmoothedDeltaSample As Double = Double.MaxValue

        ' ----------------------------------------------------- Init
        Dim lines() As String = {""}

        ShowGraphicTitle()
        Select Case SelectedDataOrigin
            Case DataOrigin.Italia
                lines = LinesItalia
            Case DataOrigin.Regioni
                lines = LinesRegioni
                ' No region chosen yet, so nothing is drawn.
                If SelectedRegion = "" Then Exit Sub
            Case DataOrigin.Province
                lines = LinesProvince
                If SelectedProvincia = "" Then Exit Sub
        End Select

        ' ----------------------------------------------------- Trova colonne giuste
        Dim TotaleCasiIndex As Integer
        Dim DataTypeIndex As Integer
        Dim DecedutiIndex As Integer
        ' Columns are looked up by header name, so the code does not depend on fixed positions in
        ' the Italian files.
        TotaleCasiIndex = FindIndex(lines(0), "totale_casi")
        DecedutiIndex = FindIndex(lines(0), "deceduti")
        ' The display text maps back to the header name by changing spaces to underscores and
        ' lowering case.
        DataTypeIndex = FindIndex(lines(0), SelectedDataType.Replace(" ", "_").ToLower)

        ' ----------------------------------------------------- Init
        If chk_OriginalData.Checked = False Then txt_DataList.Text = ""
        DataArray1.Flush()

        ' ----------------------------------------------------- Rileva regione e provincia
        Dim StrVoice As String


        '   ------------------------------------------------------------ Legge Prima
        Dim nwordcur() As String
        For i As Integer = 1 To lines.Length - 1
            nwordcur = lines(i).Split(",")

            If nwordcur.Length < 5 Then Continue For
            ' Rows too short for the chosen column are skipped.
            If nwordcur.Length < DataTypeIndex Then Continue For

            If SelectedRegion <> "" AndAlso nwordcur(3) <> SelectedRegion Then Continue For
            If SelectedProvincia <> "" AndAlso nwordcur(5) <> SelectedProvincia Then Continue For

            ' ----------------------------------------------------- Data
            d = Strings.Left(nwordcur(0), 10)

            ' ----------------------------------------------------- Legge titolo
            If SelectedProvincia <> "" Then
                StrVoice = nwordcur(3) & "  " & nwordcur(5)
            ElseIf SelectedRegion <> "" Then
                StrVoice = nwordcur(3)
            Else
                StrVoice = "Italia"
            End If

            ' ----------------------------------------------------- Update RowsLabel e ListBox
            Dim sumMorti As Double
            Dim sumTotale As Double
            Dim Perc As Double
            Dim varPerc As Double

            ' Decodifica Totale e variazione RispettoAlGiornoPrima
            sumTotale = Val(nwordcur(DataTypeIndex))
            DeltaSample = (sumTotale - oldsample)
            sv = DeltaSample.ToString("+0;-0", GCI)

            ' Decodifica Percentuale RispettoAGiornoPrima
            If DeltaSample <> 0 And oldvar <> 0 Then
                varPerc = 100 * ((DeltaSample / oldvar) - 1)
                VariationPercent = "(" & varPerc.ToString("+0;-0", GCI) & "%)"
            Else
                VariationPercent = ""
            End If
            oldsample = sumTotale : oldvar = DeltaSample

            ' ------------------------------------------------ DataList
            Dim DeathsPercentText As String = ""
            ' Province rows skip the deaths ratio, so their list lines carry no percentage.
            If SelectedDataOrigin <> DataOrigin.Province Then
                sumMorti = Val(nwordcur(DecedutiIndex))
                Perc = (sumMorti * 100) / Val(nwordcur(TotaleCasiIndex))
                DeathsPercentText &= "   Decessi su totale casi: " & Perc.ToString("0.0", GCI) & "%"
            End If

            If Not chk_OriginalData.Checked Then
                txt_DataList.Text &= d & " " & DayFromDateString_ITA(d) & "  " _
                                  & StrVoice & " " _
                                  & SelectedDataType & ":" & sumTotale.ToString("0").PadLeft(7) _
                                  & "   Variazione:" & sv.PadLeft(8) & VariationPercent.PadLeft(9) & DeathsPercentText & vbCrLf
            End If

            ' ----------------------------------------------------- GraphPaper
            If SmoothedDeltaSample = Double.MaxValue Then SmoothedDeltaSample = DeltaSample
            ' Same 1/3 smoothing as the world list, restarted for each call.
            SmoothedDeltaSample = SmoothedDeltaSample + (DeltaSample - SmoothedDeltaSample) / 3

            ' d holds only the first ten characters of field 0, the date part that Date.Parse and
            ' DayFromDateString_ITA read.
            DataArray1.AddElement(sumTotale, SmoothedDeltaSample, Perc, Date.Parse(d))

        Next

        ' ----------------------------------------------------- Completa visualizzazione

        ' Rimuove ultimo vbCrLf per evitare riga in più nella textbox
        txt_DataList.Text = RemoveLastLineFeed(txt_DataList.Text)

        Me.Show()       ' questa alla fine per evitare flash iniziale

        txt_DataList.SelectionStart = 999999
        txt_DataList.ScrollToCaret()
        GraphPaper1.LanguageIsEnglish = False
        GraphPaper1.UpdateTimeGraph()
        pbox_Graph.Refresh()

    End Sub

    ''' <summary>
    ''' Italian short weekday names for a date string read with Date.Parse.
    ''' </summary>
    Private Function DayFromDateString_ITA(ByVal d As String) As String
        Select Case Date.Parse(d).DayOfWeek
            Case DayOfWeek.Monday : Return "Lun"
            Case DayOfWeek.Tuesday : Return "Mar"
            Case DayOfWeek.Wednesday : Return "Mer"
            Case DayOfWeek.Thursday : Return "Gio"
            Case DayOfWeek.Friday : Return "Ven"
            Case DayOfWeek.Saturday : Return "Sab"
            Case DayOfWeek.Sunday : Return "Dom"
        End Select
        Return ""
    End Function
#End Region


#Region "Chart"

    ''' <summary>
    ''' Draws numCountries + 1 traces, one per day ending at ChartDay, each holding the top
    ''' countries for that day. numCountries is Static and set only when scales are initialised, so
    ''' later calls with False reuse it.
    ''' </summary>
    Private Sub DecodeChartNations(InitChartScales As Boolean)
        Static numCountries As Integer

        If InitChartScales Then
            Call ShowGraphicTitle()
            chk_LockScales.Text = "Lock scale"
            ' Keeps the lock checkbox right-aligned inside the graph group box.
            chk_LockScales.Left = gbox_Graph.ClientSize.Width - chk_LockScales.Width - 12
            Select Case SelectedDataOrigin
                Case DataOrigin.Confirmed_and_Deaths
                    Chart1.Ylog = False
                    Chart1.Ymin = 0 : Chart1.Ymax = 20
                    Chart1.Ypercent = "%"
                    Chart1.Ycaption = "Deaths percentual over total cases"
                    Chart1.Xlog = False
                    Chart1.Xmin = 0 : Chart1.Xmax = 6
                    Chart1.Xstep = 1
                    Chart1.Xpercent = ""
                    Chart1.Xcaption = "Cases for every thousand inhabitants"
                    numCountries = 15

                Case DataOrigin.Confirmed_and_Incr
                    Chart1.Ylog = True
                    Chart1.Ymin = 0 : Chart1.Ymax = 35
                    Chart1.Ypercent = "%"
                    Chart1.Ycaption = "Percentage increase in the last week"
                    Chart1.Xlog = False
                    Chart1.Xmin = 0 : Chart1.Xmax = 6
                    Chart1.Xstep = 1
                    Chart1.Xpercent = ""
                    Chart1.Xcaption = "Cases for every thousand inhabitants"
                    numCountries = 15

                Case DataOrigin.Deaths_and_Increments
                    Chart1.Ylog = True
                    Chart1.Ymin = 0 : Chart1.Ymax = 35
                    Chart1.Ystep = 5
                    Chart1.Ypercent = "%"
                    Chart1.Ycaption = "Percentage increase in the last week"
                    Chart1.Xlog = False
                    Chart1.Xmin = 0 : Chart1.Xmax = 20
                    Chart1.Xpercent = "%"
                    Chart1.Xcaption = "Deaths percentual over total cases"
                    numCountries = 15

            End Select
            ' A new scale set starts at the newest day.
            ChartDay = 0
            ChartDayInteger = 0
        End If

        ' The header's last field is the newest date; the caption shows it shifted by the offset.
        Dim d As String = LinesGlobalConfirmed(0)
        Dim s() As String = d.Split(","c)
        ' Clamps the offset using the header's field count. For example, with 300 fields the
        ' offset cannot go below -273, so the oldest trace day still has its week before. Data
        ' rows are indexed from their own end, so they must have as many fields as the header.
        If ChartDayInteger < -s.Length + 27 Then ChartDayInteger = -s.Length + 27 : ChartDay = ChartDayInteger
        d = s(s.Length - 1)
        ' ConvertToDate reads the month/day/two-digit-year header format.
        Dim da As Date = ConvertToDate(d).AddDays(ChartDayInteger)
        Chart1.DayCaption = da.ToString("dd MMM yyyy")
        ChartArray1.ClearAll()
        ' FillChartWORLD reads ChartDayInteger as its column offset, so it is moved for each trace
        ' and ends back at DayTemp when i reaches 0. With offset -3 and 15 countries, traces cover
        ' offsets -18 to -3.
        Dim DayTemp As Integer = ChartDayInteger
        For i As Integer = -numCountries To 0
            ChartDayInteger = DayTemp + i
            Call FillChartWORLD(i)
        Next
        Chart1.UpdateChart()
        pbox_Graph.Refresh()

    End Sub

    ''' <summary>
    ''' For each of the first numeric_NumNations entries of the sorted list, adds one point at the
    ''' current ChartDayInteger. Disabled names still use a slot, so fewer points appear. Columns
    ''' are counted from the row end: offset 0 is the last column and the weekly base is seven
    ''' columns earlier.
    ''' </summary>
    Private Sub FillChartWORLD(ByVal TraceDay As Integer)

        Dim nwordcur() As String
        Dim conferma As Single
        Dim confPrecedente As Single
        Dim confPerThousand As Single
        Dim NationDeathLine As String
        Dim VoicePrimary As String
        Dim PercMorti As Single
        Dim IncrementoInPercento As Single

        ' The sorted list must hold at least as many entries as the count box allows.
        For i As Integer = 0 To CInt(numeric_NumNations.Value) - 1

            ' ------------------------------------------------------ Cerca Voice corrente
            nwordcur = NationLinesConfirmedSorted(i).Split(",")
            ' Field 0 carries the sort prefix, but field 1 is still the name and counting from the
            ' row end is unaffected.
            VoicePrimary = nwordcur(1)
            If DisabledNations.Contains(VoicePrimary) Then Continue For

            conferma = Val(nwordcur(nwordcur.Length - 1 + ChartDayInteger))
            ' Scaled per thousand of the value Abitanti returns for the name, matching the axis
            ' caption.
            confPerThousand = 1000 * conferma / Abitanti(nwordcur(1))
            ' The same row seven columns earlier, the base for weekly growth.
            confPrecedente = Val(nwordcur(nwordcur.Length - 8 + ChartDayInteger))

            NationDeathLine = GetNationLineByName(NationLinesDeathsSorted, nwordcur(1))
            nwordcur = NationDeathLine.Split(",")
            ' Deaths as a share of cases at the same column, taken from the deaths row with the
            ' same name.
            PercMorti = (100 * Val(nwordcur(nwordcur.Length - 1 + ChartDayInteger))) / conferma

            Select Case SelectedDataOrigin

                Case DataOrigin.Confirmed_and_Deaths
                    ChartArray1.AddItem(VoicePrimary, confPerThousand, PercMorti, TraceDay)

                Case DataOrigin.Confirmed_and_Incr
                    ' Weekly growth: 1100 now against 1000 seven columns before gives 100 × (1.1 −
                    ' 1) = 10%.
                    IncrementoInPercento = 100 * ((conferma / confPrecedente) - 1)
                    ChartArray1.AddItem(VoicePrimary, confPerThousand, IncrementoInPercento, TraceDay)

                Case DataOrigin.Deaths_and_Increments
                    IncrementoInPercento = 100 * ((conferma / confPrecedente) - 1)
                    ChartArray1.AddItem(VoicePrimary, PercMorti, IncrementoInPercento, TraceDay)
            End Select

        Next

    End Sub


    ''' <summary>
    ''' Keeps each total row, prefixed with its latest value padded to 11 digits, and sorts then
    ''' reverses so the largest latest count comes first. The prefix stays in the returned strings.
    ''' </summary>
    Private Function GetNationLinesSorted(ByRef lines() As String) As List(Of String)
        Dim NameProp As New List(Of String)
        Dim nwordcur() As String
        Dim Stotal As String
        For i As Integer = 1 To lines.Length - 1
            nwordcur = lines(i).Split(",")
            If nwordcur.Length > 1 AndAlso (nwordcur(0) = nwordcur(1)) Then
                Stotal = Math.Abs(Val(nwordcur(nwordcur.Length - 1))).ToString("00000000000") & "  " & lines(i)
                If Not NameProp.Contains(Stotal) Then NameProp.Add(Stotal)
            End If
        Next

        NameProp.Sort()
        NameProp.Reverse()

        Return NameProp
    End Function


    ''' <summary>
    ''' Linear search on field 1, which ignores the sort prefix in field 0; returns "" when the name
    ''' is absent.
    ''' </summary>
    Private Function GetNationLineByName(ByRef lines As List(Of String), NationName As String) As String
        Dim nwordcur() As String
        For i As Integer = 0 To lines.Count - 1
            nwordcur = lines(i).Split(",")
            If nwordcur.Length > 1 AndAlso (NationName = nwordcur(1)) Then Return lines(i)
        Next
        Return ""
    End Function


    ''' <summary>
    ''' The regional file has no date columns: each day is a block of 21 rows in file order, so a
    ''' day offset becomes a row offset of 21. numRegioni is Static like numCountries, so 21 gives
    ''' 22 traces and 8 gives 9.
    ''' </summary>
    Private Sub DecodeChartItaly(InitChartScales As Boolean)
        Static numRegioni As Integer

        If InitChartScales Then
            Call ShowGraphicTitle()
            chk_LockScales.Text = "Blocca la scala"
            chk_LockScales.Left = gbox_Graph.ClientSize.Width - chk_LockScales.Width - 12
            Select Case SelectedDataOrigin
                Case DataOrigin.Casi_e_Decessi
                    Chart1.Ylog = False
                    Chart1.Ymin = 0 : Chart1.Ymax = 20
                    Chart1.Ypercent = "%"
                    Chart1.Ycaption = "Percentuale di decessi sul totale dei casi"
                    Chart1.Xlog = False
                    Chart1.Xmin = 0 : Chart1.Xmax = 10
                    Chart1.Xstep = 1
                    Chart1.Xpercent = ""
                    Chart1.Xcaption = "Casi per ogni mille abitanti"
                    numRegioni = 21

                Case DataOrigin.Casi_e_Incrementi
                    Chart1.Ylog = True
                    Chart1.Ymin = 0 : Chart1.Ymax = 15
                    Chart1.Ypercent = "%"
                    Chart1.Ycaption = "Incremento percentuale nell'ultima settimana"
                    Chart1.Xmin = 0
                    Chart1.Xlog = False
                    Chart1.Xmax = 10
                    Chart1.Xstep = 1
                    Chart1.Xpercent = ""
                    Chart1.Xcaption = "Casi per ogni mille abitanti"
                    numRegioni = 8

                Case DataOrigin.Decessi_e_Incrementi
                    Chart1.Ylog = True
                    Chart1.Ymin = 0 : Chart1.Ymax = 16
                    Chart1.Ystep = 5
                    Chart1.Ypercent = "%"
                    Chart1.Ycaption = "Incremento percentuale nell'ultima settimana"
                    Chart1.Xlog = False
                    Chart1.Xmin = 0 : Chart1.Xmax = 20
                    Chart1.Xpercent = "%"
                    Chart1.Xcaption = "Percentuale di decessi sul totale dei casi"
                    numRegioni = 8

            End Select
            ChartDay = 0
            ChartDayInteger = 0
        End If

        ' Keeps eight days of history: 4201 lines give 4201 \ 21 = 200, so the lowest offset is
        ' -192.
        If ChartDayInteger < -(LinesRegioni.Length \ 21) + 8 Then ChartDayInteger = -(LinesRegioni.Length \ 21) + 8 : ChartDay = ChartDayInteger
        ' Positions come from the header so FillChartITA can read the columns by name.
        Index_Data = FindIndex(LinesRegioni(0), "data")
        Index_DenomRegione = FindIndex(LinesRegioni(0), "denominazione_regione")
        Index_Deceduti = FindIndex(LinesRegioni(0), "deceduti")
        Index_TotaleCasi = FindIndex(LinesRegioni(0), "totale_casi")
        ' The second-to-last element supplies the newest date, leaving out the last element of the
        ' split.
        Dim d As String = LinesRegioni(LinesRegioni.Length - 2)
        Dim s() As String = d.Split(","c)
        d = s(Index_Data)
        ' The time part is dropped before parsing, and the caption shows the date of the current
        ' offset.
        Dim da As Date = Date.Parse(Strings.Left(d, 10)).AddDays(ChartDayInteger)
        Chart1.DayCaption = da.ToString("dd MMM yyyy")
        ChartArray1.ClearAll()
        Dim DayTemp As Integer = ChartDayInteger
        ' Same trace loop as the world chart; ChartDayInteger returns to DayTemp when i reaches 0.
        For i As Integer = -numRegioni To 0
            ChartDayInteger = DayTemp + i
            Call FillChartITA(i)
        Next
        Chart1.UpdateChart()
        pbox_Graph.Refresh()
    End Sub

    Private Sub FillChartITA(ByVal TraceDay As Integer)

        Dim nwordcur() As String
        ' End of the day's block: with 4201 lines and offset -1, i = 4179 and rows 4158 to 4178
        ' are read.
        Dim i As Integer = (LinesRegioni.Length - 1) + (ChartDayInteger * 21)

        ' Below 21 there is no full block, so nothing is added.
        If i < 21 Then Exit Sub

        Dim ii As Integer
        Dim Name As String
        Dim conferma As Single
        Dim confPerThousand As Single
        Dim confPrecedente As Single
        Dim PercMorti As Single
        Dim IncrementoInPercento As Single

        For k As Integer = i - 21 To i - 1

            ' Rows of 10 characters or fewer are skipped.
            If LinesRegioni(k).Length <= 10 Then Continue For

            nwordcur = LinesRegioni(k).Split(",")

            Name = nwordcur(Index_DenomRegione)
            If DisabledItalianRegions.Contains(Name) Then Continue For
            conferma = Val(nwordcur(Index_TotaleCasi))
            ' Per thousand of the value Abitanti returns for the region name, as in the world
            ' chart.
            confPerThousand = 1000 * conferma / Abitanti(nwordcur(Index_DenomRegione))
            PercMorti = (100 * Val(nwordcur(Index_Deceduti))) / conferma

            ' 147 is 7 × 21, the same position seven blocks, one week, earlier; a point is added
            ' only when that row index is positive.
            ii = k - 147
            If ii > 0 Then

                nwordcur = LinesRegioni(ii).Split(","c)
                confPrecedente = Val(nwordcur(Index_TotaleCasi))

                Select Case SelectedDataOrigin

                    Case Form1.DataOrigin.Casi_e_Decessi
                        ' nwordcur now holds the week-earlier row; with a steady 21-row stride it
                        ' names the same region.
                        ChartArray1.AddItem(nwordcur(Index_DenomRegione), confPerThousand, PercMorti, TraceDay)

                    Case Form1.DataOrigin.Casi_e_Incrementi
                        IncrementoInPercento = 100 * ((conferma / confPrecedente) - 1)
                        ChartArray1.AddItem(nwordcur(Index_DenomRegione), confPerThousand, IncrementoInPercento, TraceDay)

                    Case Form1.DataOrigin.Decessi_e_Incrementi
                        IncrementoInPercento = 100 * ((conferma / confPrecedente) - 1)
                        ChartArray1.AddItem(nwordcur(Index_DenomRegione), PercMorti, IncrementoInPercento, TraceDay)

                End Select

            End If
        Next

    End Sub

#End Region


End Class
