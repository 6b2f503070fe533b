' Draws up to three sample channels from DataArray1 as lines on a logarithmic vertical scale into
' the image of PB_TimeGraph, with a time axis below and labels for the sample at the center. The
' mouse-drag and mouse-wheel handlers change ScaleMax and ScaleMin (vertical range),
' ScaleHorizontal (samples per pixel) and DeltaSamples (how far back from the newest sample the
' center sits); UpdateTimeGraph then reads all of these to redraw. SetHorizontalScale records a
' width and scale pair so that ResizeEvent can keep the same time span visible when the box
' changes size. hpix and wpix are set only by UpdateTimeGraph, so ValueToLogY, LogYToValue and the
' mouse zones depend on a prior redraw.
Imports System.Globalization

Public Class GraphPaper

    Friend PB_TimeGraph As PictureBox
    Friend LanguageIsEnglish As Boolean = True

    ' ===============================================
    '
    '             INITIALIZE STUFF
    '
    ' ===============================================

    ' ----COLORS-----
    Dim BackColor As Color = Color.FromArgb(250, 240, 210)
    ''' <summary>
    ''' Pen_Scale1 draws labelled grid lines, Pen_Scale2 the unlabelled line at 5 times a power of
    ''' ten, and Pen_Scale3 the other unlabelled whole multiples.
    ''' </summary>
    Dim Pen_Scale1 As Pen = New Pen(Color.FromArgb(150, 120, 120))               ' 10 exp
    Dim Pen_Scale2 As Pen = New Pen(Color.FromArgb(200, 200, 200))               ' 5 exp
    Dim Pen_Scale3 As Pen = New Pen(Color.FromArgb(220, 220, 220))               ' x2 and x5

    Dim Pen_CenterDivision As Pen = New Pen(Color.FromArgb(255, 255, 255, 100), 11) ' White division in the center
    Dim Pen_Years As Pen = New Pen(Color.FromArgb(180, 100, 100), 5)     ' Brustered red
    Dim Pen_Months As Pen = New Pen(Color.FromArgb(120, 180, 120), 3)     ' New green
    Dim Pen_Days As Pen = New Pen(Color.FromArgb(150, 150, 220))     ' Light blue
    Dim Pen_TimeGap As Pen = New Pen(Color.FromArgb(150, 150, 150), 20) ' Gray for times without samples

    Dim Pen_Trace1 As Pen = New Pen(Color.FromArgb(60, 60, 180), 4)
    Dim Pen_Trace2 As Pen = New Pen(Color.FromArgb(0, 150, 0), 4)
    Dim Pen_Trace3 As Pen = New Pen(Color.FromArgb(150, 0, 0), 4)

    Dim Brush_Trace1 As Brush = New SolidBrush(Color.FromArgb(40, 40, 180))
    Dim Brush_Trace2 As Brush = New SolidBrush(Color.FromArgb(0, 120, 0))
    Dim Brush_Trace3 As Brush = New SolidBrush(Color.FromArgb(150, 40, 40))

    Dim Brush_Text As Brush = New SolidBrush(Color.FromArgb(50, 50, 50))
    Dim Brush_HilightBack As Brush = New SolidBrush(Color.FromArgb(150, 255, 255, 120))
    Dim Brush_HilightText As Brush = New SolidBrush(Color.FromArgb(60, 60, 60))

    ' ----FONTS-----
    Dim Font_Text As Font = New Font("Arial", 10, FontStyle.Bold)
    Dim Font_Scale As Font = New Font("Arial", 9, FontStyle.Bold)
    Dim Font_Labels As Font = New Font("Arial", 10, FontStyle.Bold)

    ' ----SCALING VARIABLES FROM PIXELS TO INDEXES-----
    Dim ResizeScale_InitialWidth As Integer
    Dim ResizeScale_InitialScale As Single

    ' ----BORDERS AND DRAWING VARIABLES-----
    Dim hpix As Integer             ' Total height of graph paper in pixels
    Dim wpix As Integer             ' Total width of graph paper in pixels
    Dim BorderLeft As Integer = 36  ' Left border, for vertical scale divisions and numbers
    Dim BorderUp As Integer = 4     ' Upper border, small
    Dim BorderDown As Integer = 20  ' Lower border, for time

    ' ===============================================
    '
    '             MOUSE EVENT
    '
    ' ===============================================


    Friend Sub UpdateWithMousePressed(ByVal DeltaX As Integer, ByVal DeltaY As Integer, ByVal mouseX As Integer, ByVal mouseY As Integer)
        ' The left border is the vertical-scale zone: dragging in its upper half stretches
        ' ScaleMax and in its lower half ScaleMin, by 3% per pixel of DeltaY, so DeltaY 10
        ' multiplies the value by 1.3.
        If mouseX < BorderLeft Then
            If mouseY < PB_TimeGraph.ClientSize.Height * 0.5 Then
                ScaleMax *= (1.0F + (DeltaY * 0.03F))
                ' Keeping at least a 4x range stops Log(ScaleMin / ScaleMax) in ValueToLogY from
                ' reaching zero, while the 200000000 ceiling bounds the decade loop in
                ' UpdateTimeGraph.
                If ScaleMax < ScaleMin * 4.0 Then ScaleMax = ScaleMin * 4.0
                If ScaleMax > 200000000.0 Then ScaleMax = 200000000.0
            Else
                ScaleMin *= (1.0F + (DeltaY * 0.03F))
                If ScaleMin > 100.0 Then ScaleMin = 100.0
                If ScaleMin < 0.01 Then ScaleMin = 0.01
                ' Snaps ScaleMin to 10, 1 or 0.1 when it is within 5% of it, so the bottom edge
                ' lands on a labelled decade; 1.03 becomes 1.0.
                If Math.Abs(ScaleMin - 10) < 0.5 Then ScaleMin = 10.0
                If Math.Abs(ScaleMin - 1) < 0.05 Then ScaleMin = 1.0
                If Math.Abs(ScaleMin - 0.1) < 0.005 Then ScaleMin = 0.1
                ' Raising ScaleMin can push ScaleMax up to keep the 4x minimum range.
                If ScaleMax < ScaleMin * 4.0 Then ScaleMax = ScaleMin * 4.0
            End If

        ElseIf mouseY > hpix - BorderDown Then
            Dim NewScale As Single = ScaleHorizontal
            ' Dragging right by 10 pixels lowers the samples per pixel by 10%, zooming in; the
            ' result is clamped to 0.02..2000 before the resize baseline is recorded.
            NewScale *= (1.0F - (DeltaX * 0.01F))
            If NewScale < 0.02 Then NewScale = 0.02
            If NewScale > 2000.0 Then NewScale = 2000.0
            SetHorizontalScale(NewScale)
        Else
            ' Panning moves the center by the number of samples under the dragged pixels: DeltaX
            ' 10 at 3 samples per pixel moves 30 samples further back, after which the row shown
            ' in Form1 follows.
            DeltaSamples += DeltaX * ScaleHorizontal
            LimitDeltaSamples()
            Form1.SetListRow(DeltaSamples)
        End If
    End Sub

    ' ===============================================
    '
    '             MOUSE WHEEL
    '
    ' ===============================================

    ' --------------------------
    ' UPDATE SCALES WITH MOUSE
    ' --------------------------
    Friend Sub UpdateScalesWithMouseWheel(ByVal mouseX As Integer, ByVal mouseY As Integer, ByVal delta As Integer)
        ' Each unit of delta shrinks or grows the range by 50% vertically or 30% horizontally:
        ' delta 1 halves ScaleMax, delta -1 multiplies it by 1.5. The wheel keeps a 6x minimum
        ' range where dragging keeps 4x.
        If mouseX < BorderLeft Then
            ScaleMax *= (1.0F - (delta * 0.5F))
            If ScaleMax < ScaleMin * 6 Then ScaleMax = ScaleMin * 6
            If ScaleMax > 200000000 Then ScaleMax = 200000000
        Else
            Dim NewScale As Single = ScaleHorizontal
            NewScale *= (1.0F - (delta * 0.3F))
            If NewScale < 0.02 Then NewScale = 0.02
            If NewScale > 2000 Then NewScale = 2000
            SetHorizontalScale(NewScale)
            LimitDeltaSamples()
        End If
    End Sub

    ' -------------------------------
    ' SHOW A POINT WITH ITS TIME
    ' -------------------------------
    Friend Sub ShowTimePoint(ByVal time As Date)
        ' Scans in index order for the first sample whose time is at or after the given time; if
        ' none matches, nothing changes.
        For i = 0 To DataArray1.GetNumEntries - 1
            Dim S1 As DataArray.DataSample = DataArray1.GetElement(i)
            If S1.Time.Subtract(time).TotalMilliseconds >= 0 Then
                ' Turns the index into an offset from the newest sample so that sample is drawn at
                ' the center: with 100 entries a match at 90 gives DeltaSamples 9.
                DeltaSamples = DataArray1.GetNumEntries - i - 1
                TimeGraphRefreshFlag = True
                Exit For
            End If
        Next
    End Sub

    '--------------------------------------------------------------------
    'SET HORIZONTAL SCALE (sets the basis for scaling during resizes
    '--------------------------------------------------------------------
    Friend Sub SetHorizontalScale(ByVal hscale As Single)

        ScaleHorizontal = hscale
        ' Each explicit scale change resets the baseline that ResizeEvent scales from.
        ResizeScale_InitialScale = ScaleHorizontal

        ' Before the first image exists the client width stands in for the image width.
        If PB_TimeGraph.Image Is Nothing Then
            ResizeScale_InitialWidth = PB_TimeGraph.ClientSize.Width - BorderLeft
        Else
            ResizeScale_InitialWidth = PB_TimeGraph.Image.Width - BorderLeft
        End If
    End Sub

    '--------------------------------------------------------------------
    'KEEP THE SAME SCALE WITH NEW SIZE
    '--------------------------------------------------------------------
    Friend Sub ResizeEvent()
        ' The first redraw runs InitPictureboxImage before the new image width is read; the second
        ' draws with the recomputed scale.
        If PB_TimeGraph.Image Is Nothing Then Exit Sub
        UpdateTimeGraph()
        'displayed time interval duplicated or halved when width is halved or duplicated
        ScaleHorizontal = ResizeScale_InitialScale * ResizeScale_InitialWidth / (PB_TimeGraph.Image.Width - BorderLeft)
        UpdateTimeGraph()
    End Sub

    '--------------------------------------------------------------------------------
    'SET HORIZONTAL SCALE FOR PLOTTING 
    '--------------------------------------------------------------------------------
    Friend Sub ScaleHorizontal_SetToBuffer(ByVal NumEntries As Integer)
        ' Fits all entries into the width minus 80 pixels: 1000 entries with wpix 580 give 2
        ' samples per pixel. With no entries and wpix 80 the division is 0/0, hence the NaN check;
        ' a zero or negative divisor for other counts lands in the two clamps.
        Dim Scale As Single = NumEntries / (wpix - 80)
        If Single.IsNaN(Scale) Then Scale = 5000
        If Scale > 5000 Then Scale = 5000
        If Scale < 0.01 Then Scale = 0.01
        ' Centers the view on the middle entry.
        DeltaSamples = NumEntries \ 2
        SetHorizontalScale(Scale)
    End Sub

    '--------------------------------------------------------------------------------
    'SET HORIZONTAL SCALE FOR PLOTTING LAST SECONDS
    '--------------------------------------------------------------------------------
    Friend Sub ScaleHorizontal_SetToLastSeconds()
        SetHorizontalScale(0.5)
        DeltaSamples = 0
    End Sub

    ' =================================================================
    ' Convert a Value into a Logaritmic-Y coordinate, for display
    ' =================================================================
    Friend Function ValueToLogY(ByVal value As Double) As Single
        ' -999 is returned for values with no logarithm, placing them far above the image.
        If value <= 0 Then Return -999

        Dim hht As Integer = hpix - BorderUp - BorderDown
        ' ScaleMin maps to the bottom line and ScaleMax to BorderUp. With ScaleMin 1, ScaleMax 100
        ' and a 100-pixel plot, value 10 gives 1 - 0.5, so Y = 4 + 50 = 54.
        Return CType(BorderUp + hht * (1 - Math.Log(ScaleMin / value) / Math.Log(ScaleMin / ScaleMax)), Single)
    End Function

    '====================================================================
    ' Convert a Y coordinate into a Value with log scale, for display
    ' ------------------------------------------------
    Public Function LogYToValue(ByVal Y As Double) As Double
        Dim hht As Double = hpix - BorderDown - BorderUp
        ' Inverse of ValueToLogY as a geometric blend: Y at BorderUp gives ScaleMax, Y at hpix -
        ' BorderDown gives ScaleMin.
        Return Math.E ^ (((hpix - BorderDown - Y) * Math.Log(ScaleMax) + (Y - BorderUp) * Math.Log(ScaleMin)) / hht)
    End Function
    '------------------------------------------------

    Friend Sub UpdateTimeGraph()
        ' The last drawn sample index, -1 until the first sample of this redraw is drawn.
        Dim LastIndex As Integer = -1
        Dim Index As Integer
        Dim SampleIndex As Integer
        Dim SamplePos As Single
        Dim CurrentTime As Date = Date.MinValue
        Dim Y1 As Single
        Dim Y2 As Single
        Dim Y3 As Single
        Dim DataSample As DataArray.DataSample
        Dim Line1 As String = ""
        Dim Line2 As String = ""
        Dim Line3 As String = ""
        Dim Line4 As String = ""

        ' A hidden box is not redrawn, so hpix and wpix keep their previous values.
        If Not PB_TimeGraph.Visible Then Exit Sub

        InitPictureboxImage(PB_TimeGraph)
        If PB_TimeGraph.Image Is Nothing Then Exit Sub

        Dim LabelledTraces As Integer = 2
        hpix = PB_TimeGraph.Image.Height
        wpix = PB_TimeGraph.Image.Width

        ' The center division and the center sample sit halfway across the area right of the left
        ' border.
        Dim GraphLeft As Single = CInt(BorderLeft + (wpix - BorderLeft) / 2)

        If hpix < 1 Or wpix < 1 Then Exit Sub
        Dim g = Graphics.FromImage(PB_TimeGraph.Image)
        g.Clear(BackColor)

        ' ==================================================================
        ' draw VERTICAL SCALES - time and logarimtic amplitudes
        ' ------------------------------------------------------------------

        If ScaleMin >= ScaleMax Then
            g.DrawString(" INVALID PARAMS", Font_Scale, Brushes.Black, 24, 24)
            g.Dispose()
            Exit Sub
        End If

        If (DataArray1 Is Nothing) Then
            g.DrawString(" FILE NOT FOUND", Font_Scale, Brushes.Black, 24, 24)
            g.Dispose()
            PB_TimeGraph.Refresh()
            Exit Sub
        End If

        DataSample = Nothing
        Dim DeltaIndex As Integer = 2 ' skip the first pixels after the left border

        ' ---SAMPLE IN THE CENTER AND FIRST SAMPLE POSITION---
        Index = CInt(DataArray1.GetNumEntries - 1 - DeltaSamples)
        DataSample = DataArray1.GetElement(Index)
        ' Starts from the sample position of the first plotted pixel, found by stepping back
        ' ScaleHorizontal samples per pixel from the center, then rounds it to a whole number of
        ' pixel steps.
        SamplePos = Index - ScaleHorizontal * (GraphLeft - BorderLeft - DeltaIndex)
        SamplePos = CInt(SamplePos / ScaleHorizontal) * ScaleHorizontal

        ' ---DRAW VERTICAL SCALE---
        g.DrawLine(Pen_CenterDivision, GraphLeft - 1, 18, GraphLeft - 1, hpix - BorderDown) ' center division

        Dim ValueAtScale As Single
        Dim yScale As Single
        ' Starts at the power of ten at or below ScaleMin. Example: ScaleMin 4 and ScaleMin 3 both
        ' start at 1. Lines below the plot are filtered by the bottom check.
        ValueAtScale = CType(10.0 ^ Math.Floor(Math.Log10(ScaleMin)), Single)
        Do While ValueAtScale <= ScaleMax
            Dim mult As Single = 1
            Do
                ' Rounds to three decimals so products such as 0.1 times 3 label as 0.3 and not
                ' with float noise.
                Dim ValueAtPixel = CSng(Math.Round(1000 * ValueAtScale * mult) / 1000)
                yScale = ValueToLogY(ValueAtPixel)
                If yScale <= hpix - BorderDown Then
                    ' And binds tighter than Or: whole decades are always labelled, 2x and 5x also
                    ' when the range is under five times the height in pixels (hpix 400, range 100
                    ' qualifies), and every half step when the range is under 2% of the height.
                    If mult = 1 Or ScaleMax / ScaleMin < hpix * 5 And (mult = 2 Or mult = 5) Or ScaleMax / ScaleMin < hpix * 0.02 Then
                        g.DrawLine(Pen_Scale1, BorderLeft, yScale, wpix + 1, yScale)
                        Dim str As String
                        ' Values above 999999 show in millions and above 999 in thousands, with no
                        ' decimals.
                        If ValueAtPixel > 999999 Then
                            str = (ValueAtPixel / 1000000).ToString("0") & "M"
                        ElseIf ValueAtPixel > 999 Then
                            str = (ValueAtPixel / 1000).ToString("0") & "k"
                        Else
                            str = ValueAtPixel.ToString(GCI)
                        End If
                        ' Labels too close to the top edge are skipped but their line is still
                        ' drawn.
                        If yScale > BorderUp + 2 Then
                            Dim w As Single = g.MeasureString(str, Font_Scale).Width
                            g.DrawString(str, Font_Scale, Brushes.Black, BorderLeft - 2 - w, yScale - 8)
                        End If
                    Else
                        ' Within 1..9, only mult 5 passes Mod 5 = 0; other whole multiples get the
                        ' faintest line and half steps get none.
                        If mult Mod 5 = 0 Then
                            g.DrawLine(Pen_Scale2, BorderLeft, yScale, wpix + 1, yScale)
                        ElseIf mult = CInt(mult) Then
                            g.DrawLine(Pen_Scale3, BorderLeft, yScale, wpix + 1, yScale)
                        End If
                    End If
                End If
                ' Each decade steps mult by 0.5 from 1 to 9 and stops at the first value reaching
                ' ScaleMax.
                If ValueAtPixel >= ScaleMax Then Exit Do
                mult += 0.5
            Loop While mult <= 9.0
            ValueAtScale *= 10
        Loop
        ' -----------------------

        g.DrawLine(Pen_Scale1, BorderLeft + 2, BorderUp, BorderLeft + 2, hpix - BorderDown)
        g.DrawLine(Pen_Scale1, BorderLeft, hpix - BorderDown, wpix + 1, hpix - BorderDown)

        ' ==================================================================
        ' draw TRACES
        '---------------------------------------------------------------------

        g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality   ' Smooth

        ' === PLOT TRACE VARIABLES ===
        Dim DrawPrevIndex As Integer = -1   ' no previous point yet
        Dim DrawPrevY1 As Single = 0    ' last drawn Y coordinate for the V1 channel
        Dim DrawPrevY2 As Single = 0    ' last drawn Y coordinate for the V2 channel
        Dim DrawPrevY3 As Single = 0    ' last drawn Y coordinate for the V3 channel
        Dim SavePrevV1 As Single = 0
        Dim SavePrevV2 As Single = 0
        Dim SavePrevV3 As Single = 0

        Dim x1 As Integer = BorderLeft + DeltaIndex  ' skip left lines

        ' Runs past the right edge by 1/ScaleHorizontal pixels.
        For xSample = x1 To wpix + CInt(1 / ScaleHorizontal)   'sample loop horizontal
            Dim Value1 As Single
            Dim Value2 As Single
            Dim Value3 As Single

            ' --------------------------------------
            ' Seek the sample to put in the X pixel
            ' --------------------------------------
            SamplePos += ScaleHorizontal
            ' Pixels before the first sample are skipped; pixels past the newest sample reuse the
            ' last one, which the LastIndex check below then skips drawing.
            SampleIndex = CInt(SamplePos - 0.5)
            If SampleIndex < 0 Then Continue For
            If SampleIndex > DataArray1.GetNumEntries - 1 Then
                SampleIndex = DataArray1.GetNumEntries - 1
            End If

            Dim Sample As DataArray.DataSample = DataArray1.GetElement(SampleIndex)

            Value1 = Sample.V1                              ' get sample value CH1 from sample array 
            Value2 = Sample.V2                              ' get sample value CH2 from sample array 
            Value3 = Sample.V3                              ' get sample value CH3 from sample array 

            ' Any visited sample with a positive V3 turns on the third label at the end.
            If Value3 > 0 Then LabelledTraces = 3

            If Value1 < ScaleMin Then Value1 = ScaleMin         ' non visualized here
            If Value2 < ScaleMin Then Value2 = ScaleMin
            If Value3 < ScaleMin Then Value3 = ScaleMin

            ' --------------------------------------
            ' Check time changes and draw time divisions
            ' --------------------------------------

            Dim TickTop As Single = hpix - BorderDown - 10
            Dim LabelPos As Single = hpix - BorderDown + 4
            ' A Date compared with Nothing is compared with Date.MinValue, so no tick is drawn at
            ' the first visited pixel. Above 1 sample per pixel only years are marked, between
            ' 0.05 and 1 months plus day groups, and below that every day.
            If CurrentTime > Nothing Then
                If ScaleHorizontal > 1 Then
                    If Sample.Time.Year <> CurrentTime.Year Then
                        g.DrawLine(Pen_Years, xSample, TickTop, xSample, hpix - BorderDown)
                        ' The "yyy" format writes the year with at least three digits.
                        g.DrawString(Sample.Time.ToString("yyy"), Font_Scale, Brush_Text, xSample - 9, LabelPos)
                    End If
                ElseIf ScaleHorizontal > 0.05 Then
                    If Sample.Time.Month <> CurrentTime.Month Then
                        g.DrawLine(Pen_Months, xSample, TickTop, xSample, hpix - BorderDown)
                        g.DrawString(Sample.Time.ToString("MMM"), Font_Scale, Brush_Text, xSample - 7, LabelPos)
                    End If

                    If ScaleHorizontal < 0.15 Then
                        If Sample.Time.Day <> 1 Then
                            ' Marks days 5, 10, 15 and so on when the day crosses a group of five;
                            ' day 1 is left to the month tick.
                            If Sample.Time.Day \ 5 <> CurrentTime.Day \ 5 Then
                                g.DrawLine(Pen_Days, xSample, TickTop, xSample, hpix - BorderDown)
                                g.DrawString(Sample.Time.Day.ToString.PadLeft(2), Font_Scale, Brush_Text, xSample - 8, LabelPos)
                            End If
                        End If
                    ElseIf ScaleHorizontal < 0.3 Then
                        ' Groups of ten here; days 1 and 30 are skipped.
                        If Sample.Time.Day <> 1 And Sample.Time.Day <> 30 Then
                            If Sample.Time.Day \ 10 <> CurrentTime.Day \ 10 Then
                                g.DrawLine(Pen_Days, xSample, TickTop, xSample, hpix - BorderDown)
                                g.DrawString(Sample.Time.Day.ToString.PadLeft(2), Font_Scale, Brush_Text, xSample - 8, LabelPos)
                            End If
                        End If
                    End If
                Else
                    If Sample.Time.Day <> CurrentTime.Day Then
                        g.DrawLine(Pen_Days, xSample, TickTop, xSample, hpix - BorderDown)
                        g.DrawString(Sample.Time.Day.ToString.PadLeft(2), Font_Scale, Brush_Text, xSample - 8, LabelPos)
                    End If
                End If
            End If
            ' Updated for every visited pixel, before the repeat check, so ticks compare against
            ' the previous pixel even when it shows the same sample.
            CurrentTime = Sample.Time

            ' --------------------------------------
            ' Draw the samples
            ' --------------------------------------

            ' If the sample is the same as the last one, don't draw it again
            If SampleIndex = LastIndex Then Continue For
            LastIndex = SampleIndex

            ' --- CHANGE TO LOG SCALE, SKIP THIS SAMPLE IF LOG VALUE ISN"T POSSIBLE---
            If Value1 = -999 Or Value2 = -999 Or Value3 = -999 Then Continue For

            Y1 = ValueToLogY(Value1)
            Y2 = ValueToLogY(Value2)
            Y3 = ValueToLogY(Value3)

            ' ========================================================================
            ' - plot the TRACES
            ' ------------------------------------------------------------------------

            If DrawPrevIndex >= 0 Then
                If DrawPrevY1 < 9999 Then
                    ' A segment is skipped only when both ends were clamped to ScaleMin, so runs
                    ' at or below the floor are not drawn along the bottom line.
                    If Value1 > ScaleMin Or SavePrevV1 > ScaleMin Then
                        g.DrawLine(Pen_Trace1, DrawPrevIndex, DrawPrevY1, xSample, Y1)
                    End If
                End If

                If DrawPrevY2 < 9999 Then
                    If Value2 > ScaleMin Or SavePrevV2 > ScaleMin Then
                        g.DrawLine(Pen_Trace2, DrawPrevIndex, DrawPrevY2, xSample, Y2)
                    End If
                End If


                If DrawPrevY3 < 9999 Then
                    If Value3 > ScaleMin Or SavePrevV3 > ScaleMin Then
                        g.DrawLine(Pen_Trace3, DrawPrevIndex, DrawPrevY3, xSample, Y3)
                    End If
                End If
            End If
            ' Holds the X pixel of the last drawn point, not a sample index.
            DrawPrevIndex = xSample

            ' --- SAVE VALUES TO DRAW THE NEXT TRACE HERE---
            DrawPrevY1 = Y1
            DrawPrevY2 = Y2
            DrawPrevY3 = Y3
            SavePrevV1 = Value1
            SavePrevV2 = Value2
            SavePrevV3 = Value3

        Next   ' next horizonal sample --------------------------------------

        ' ========================================================================
        ' < write parameters of the sample in the center
        ' ------------------------------------------------------------------------

        ' ---TIME---

        If LanguageIsEnglish Then
            ' Dates use a fixed culture per language, so month names do not follow the system
            ' setting.
            Line1 = DataSample.Time.ToString("dd MMMM yyyy", CultureInfo.CreateSpecificCulture("en-US"))
            Line2 = Form1.SelectedDataType & " "
            Line3 = "Medium increment "
            Line4 = "Deaths over total "
        Else
            Line1 = DataSample.Time.ToString("dd MMMM yyyy", CultureInfo.CreateSpecificCulture("it-IT"))
            Line2 = Form1.SelectedDataType & " "
            Line3 = "Incremento medio "
            Line4 = "Decessi su totale "
        End If

        ' The date is centered on the center division; V1 goes at the top left, V2 at the top
        ' right and V3 on a second row at the right only when a positive V3 was seen.
        DrawHilightedString(g, Line1, Brush_HilightText, GraphLeft, 0, HorizontalAlignment.Center)
        DrawHilightedString(g, Line2 & DataSample.V1.ToString("0", GCI), Brush_Trace1, BorderLeft + 8, 4)
        DrawHilightedString(g, Line3 & DataSample.V2.ToString("0", GCI), Brush_Trace2, wpix + 2, 4, HorizontalAlignment.Right)
        If LabelledTraces = 3 Then
            DrawHilightedString(g, Line4 & DataSample.V3.ToString("0.0", GCI) & "%", Brush_Trace3, wpix + 6, 22, HorizontalAlignment.Right)
        End If

        g.Dispose()
        ' Invalidate asks for a later repaint, whereas the file-not-found path repaints at once
        ' with Refresh.
        PB_TimeGraph.Invalidate()
    End Sub

    ''' <summary>
    ''' Draws a label over a translucent box sized from the measured text, with x taken as the left
    ''' edge, center or right edge according to align.
    ''' </summary>
    Private Sub DrawHilightedString(ByVal g As Graphics, ByVal str As String, ByVal br As Brush, _
                                    ByVal x As Single, ByVal y As Single, _
                                    Optional ByVal align As HorizontalAlignment = HorizontalAlignment.Left)
        '
        ' Draw a string on the graphics with a colored rectangle of transparency behind it
        '
        Dim s As SizeF = g.MeasureString(str, Font_Labels, 999)
        ' Left needs no shift; Center and Right move x left by half or all of the measured width.
        Select Case align
            Case HorizontalAlignment.Left
            Case HorizontalAlignment.Center
                x -= s.Width / 2.0
            Case HorizontalAlignment.Right
                x -= s.Width
        End Select
        ' The box extends 6 pixels left of the text and 2 above it, and 4 pixels taller than the
        ' measured height.
        g.FillRectangle(Brush_HilightBack, x - 6, y - 2, s.Width + 6, s.Height + 4)
        g.DrawString(str, Font_Labels, br, x, y)
    End Sub

End Class
