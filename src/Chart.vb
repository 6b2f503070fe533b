' Draws a scatter chart of regions into the image of a PictureBox and tracks which region the
' mouse selects. UpdateChart reads the image size into hpix and wpix. Unless the lock-scales box
' on Form1 is checked, it lets the X and Y scale routines recompute the shared axis limits. It
' then plots each item of ChartModule.ChartArray1.ChartList through ValueToX and ValueToY, which
' use linear or logarithmic mapping according to Xlog and Ylog. MouseMove and MouseDown hit-test
' with GetItemByXY, which uses the same conversions and the last drawn size, then update
' SelectedRegion, LockedRegion and ArmedRegion and redraw so that items of other regions are
' dimmed.
Option Strict On

Imports System.Math
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Public Class Chart

  '----- ABS ------------------------------------------------------------------
  Friend PB_ChartGraph As PictureBox

  '----- COLORS ---------------------------------------------------------------
  Private BackColor As Color = Color.FromArgb(250, 240, 210)
  ''' <summary>
  ''' Fills only the plot area inside the borders, over the BackColor that clears the whole image.
  ''' </summary>
  Private Brush_Back As Brush = New SolidBrush(Color.FromArgb(240, 240, 220))
  Private Pen_Scale1 As New Pen(Color.FromArgb(150, 120, 120))
  Private Pen_Scale1b As New Pen(Color.FromArgb(150, 160, 160))
  Private Pen_Scale2 As New Pen(Color.FromArgb(200, 200, 200))
  Private Pen_Scale3 As New Pen(Color.FromArgb(220, 220, 220))
  Private Brush_Text As Brush = New SolidBrush(Color.FromArgb(50, 50, 150))

  Private Brush_Names As Brush = New SolidBrush(Color.FromArgb(80, 80, 80))
  ''' <summary>
  ''' Alpha-80 text brush used for names of items outside the selected region.
  ''' </summary>
  Private Brush_NamesLight As Brush = New SolidBrush(Color.FromArgb(80, 80, 80, 80))
  Private Brush_Dots As Brush = New SolidBrush(Color.FromArgb(180, 0, 0))
  ''' <summary>
  ''' Alpha-40 dot brush used for current dots outside the selected region.
  ''' </summary>
  Private Brush_DotsLight As Brush = New SolidBrush(Color.FromArgb(40, 180, 0, 0))

  Private Font_Text As New Font("Arial", 12, FontStyle.Bold)
  Private Font_Scale As New Font("Arial", 9, FontStyle.Bold)
  Private Font_Date As New Font("Arial", 14, FontStyle.Bold)
  Private Font_Captions As New Font("Arial", 11, FontStyle.Bold)
  Private Brush_Captions As Brush = New SolidBrush(Color.FromArgb(50, 50, 50))

  '----- SETTINGS -------------------------------------------------------------
  Friend DayCaption As String
  Friend Ycaption As String
  ''' <summary>
  ''' Axis limits in data units; when scales are unlocked, the scale routines overwrite the maxima
  ''' on each redraw, and on log axes the minima too.
  ''' </summary>
  Friend Ymin As Double = 0
  Friend Ymax As Double = 20
  ''' <summary>
  ''' The linear scale routines always recompute Xstep and Ystep from the range, so these starting
  ''' values are replaced on the first draw.
  ''' </summary>
  Friend Ystep As Double = 5
  ''' <summary>
  ''' Suffix appended to every Y tick label; Xpercent does the same for X.
  ''' </summary>
  Friend Ypercent As String = "%"
  Friend Xcaption As String
  Friend Xmin As Double = 0
  Friend Xmax As Double = 10
  Friend Xstep As Double = 5
  Friend Xpercent As String = ""

  Friend Ylog As Boolean
  Friend Xlog As Boolean

  '----- BORDERS --------------------------------------------------------------
  Private hpix As Integer           'pixels image height
  Private wpix As Integer           'pixels image width
  ''' <summary>
  ''' Fixed pixel margins; the plot area is the image minus these, e.g. a 400x300 image gives
  ''' 336x252.
  ''' </summary>
  Private BorderLeft As Integer = 56
  Private BorderRight As Integer = 8
  Private BorderUp As Integer = 8
  Private BorderDown As Integer = 40

  '----- SELECT ---------------------------------------------------------------
  Friend SelectedRegion As String = ""
  ''' <summary>
  ''' Set by a click, so the selection survives the mouse leaving all regions.
  ''' </summary>
  Friend LockedRegion As Boolean
  ''' <summary>
  ''' Lets hovering select a region; it is cleared after a hover selection and set again only once
  ''' the mouse is over empty space.
  ''' </summary>
  Private ArmedRegion As Boolean


  '=======================================================================
  ' Y  Linear/Log  Translations
  '=======================================================================
  Private Function ValueToY(ByVal value As Double) As Single
    If Ylog Then Return ValueToLogY(value) Else Return ValueToLinY(value)
  End Function

  '=======================================================================
  ' X  Linear/Log  Translations
  '=======================================================================
  Private Function ValueToX(ByVal value As Double) As Single
    If Xlog Then Return ValueToLogX(value) Else Return ValueToLinX(value)
  End Function

  Private Function YToValue(ByVal Y As Single) As Double
    If Ylog Then Return LogYToValue(Y) Else Return LinYToValue(Y)
  End Function
  Private Function XToValue(ByVal X As Single) As Double
    If Xlog Then Return LogXToValue(X) Else Return LinXToValue(X)
  End Function

  '=======================================================================
  ' LIN  Y  Value to Pixels and Pixels to Value
  '=======================================================================
  Private Function ValueToLinY(ByVal value As Double) As Single
    Dim Height As Integer = hpix - BorderUp - BorderDown
    value = (value - Ymin) / (Ymax - Ymin)
    ' Pixel Y grows downward, so Ymin maps to hpix - BorderDown and Ymax to BorderUp; e.g. hpix
    ' 300, range 0..20, value 5 gives 0.25 and 300 - 40 - 63 = 197.
    Return CSng(hpix - BorderDown - value * Height)
  End Function
  Private Function LinYToValue(ByVal Y As Double) As Double
    Dim Height As Integer = hpix - BorderUp - BorderDown
    ' Inverse of ValueToLinY: Y = BorderUp gives Ymax, Y = hpix - BorderDown gives Ymin, and
    ' values are linear in between.
    Return (Ymax * (hpix - BorderDown - Y) + Ymin * (Y - BorderUp)) / Height
  End Function

  '=======================================================================
  ' LIN  X  Value to Pixels and Pixels to Value
  '=======================================================================
  Private Function ValueToLinX(ByVal value As Double) As Single
    Dim Width As Integer = wpix - BorderLeft - BorderRight
    value = (value - Xmin) / (Xmax - Xmin)
    ' For example, wpix 400 gives Width 336; with range 0..10, value 5 maps to 56 + 0.5 * 336 =
    ' 224.
    ValueToLinX = CSng(BorderLeft + value * Width)
  End Function
  Private Function LinXToValue(ByVal X As Double) As Double
    Dim Width As Integer = wpix - BorderLeft - BorderRight
    ' Inverse of ValueToLinX: X = BorderLeft gives Xmin and X = wpix - BorderRight gives Xmax.
    LinXToValue = (Xmax * (X - BorderLeft) + Xmin * (wpix - BorderRight - X)) / Width
  End Function

  '=======================================================================
  ' LOG  Y  Value to Pixels and Pixels to Value
  '=======================================================================
  Private Function ValueToLogY(ByVal value As Double) As Single
    ' Raises the shared Ymin itself to 0.001 so that the logarithms below are defined.
    If Ymin < 0.001 Then Ymin = 0.001
    Dim h As Integer
    If value <= 0 Then
      ' Nonpositive values have no logarithm, so they are sent to -999, far outside the image.
      Return -999
    Else
      h = hpix - BorderUp - BorderDown
      ' Value Ymax gives a log ratio of 1 and lands at BorderUp; value Ymin gives 0 and lands at
      ' the bottom edge; with range 1..100, value 10 gives a ratio of 0.5 and lands midway.
      Return CSng(BorderUp + h * (1 - Log(Ymin / value) / Log(Ymin / Ymax)))
    End If
  End Function
  Private Function LogYToValue(ByVal Y As Double) As Double
    Dim h As Integer = hpix - BorderUp - BorderDown
    ' Interpolates linearly between Log(Ymax) at the top and Log(Ymin) at the bottom, then
    ' exponentiates, which inverts ValueToLogY.
    Return E ^ ((((hpix - BorderDown - Y) * Log(Ymax)) + ((Y - BorderUp) * Log(Ymin))) / h)
  End Function

  '=======================================================================
  ' LOG  X  Value to Pixels and Pixels to Value
  '=======================================================================
  Private Function ValueToLogX(ByVal value As Double) As Single
    ' Raises the shared Xmin itself to 0.001 so that the logarithms below are defined.
    If Xmin < 0.001 Then Xmin = 0.001
    If value <= 0 Then
      Return -999
    Else
      Dim w As Integer = wpix - BorderLeft - BorderRight
      ' Value Xmin gives BorderLeft and value Xmax gives BorderLeft + w; e.g. range 1..100, value
      ' 10 lands at the middle of the width.
      Return CSng(BorderLeft + w * (Log(Xmin / value) / Log(Xmin / Xmax)))
    End If
  End Function
  Private Function LogXToValue(ByVal X As Double) As Double
    Dim w As Integer = wpix - BorderLeft - BorderRight
    ' Inverse of ValueToLogX: logarithmic interpolation from Xmin at the left edge to Xmax at the
    ' right edge.
    Return E ^ ((((X - BorderLeft) * Log(Xmax)) + ((wpix - BorderRight - X) * Log(Xmin))) / w)
  End Function

  '======================================================================
  ' SELECT or LOCK REGION
  '======================================================================
  Friend Sub DeselectRegion()
    ' Clearing the lock and arming the hover lets the next region under the mouse be selected at
    ' once.
    SelectedRegion = ""
    LockedRegion = False
    ArmedRegion = True
  End Sub

  Friend Sub MouseMove(ByVal e As MouseEventArgs)
    Dim newReg As String = GetItemByXY(e.X, e.Y).RegionName
    ' MOUSE IS IN THE MIDDLE OF A REGION
    If newReg <> "" Then
      ' Only an armed hover selects, so after a hover selection, moving straight onto a
      ' neighbouring region keeps the first one until the mouse crosses empty space.
      If ArmedRegion Then
        LockedRegion = False
        ArmedRegion = False
        SelectedRegion = newReg
        UpdateChart()
      End If

      'MOUSE IS OUTSIDE ANY REGION
    ElseIf LockedRegion = False Then
      If SelectedRegion <> "" Then
        SelectedRegion = ""
        UpdateChart()
      End If
      ArmedRegion = True
    End If
  End Sub

  Friend Sub MouseDown(ByVal e As MouseEventArgs)
    Dim newReg As String = GetItemByXY(e.X, e.Y).RegionName
    ' A click on empty space leaves the selection and the lock unchanged.
    If newReg = "" Then
      ' DO NOTHING
    ElseIf LockedRegion And newReg = SelectedRegion Then
      LockedRegion = False
      SelectedRegion = ""
      UpdateChart()
    Else
      LockedRegion = True
      SelectedRegion = newReg
      UpdateChart()
    End If
  End Sub

  '=======================================================================
  ' GET ITEM BY X Y
  '=======================================================================
  Friend Function GetItemByXY(ByVal x As Single, ByVal y As Single) As ChartArray.Item
    Dim dx, dy As Single
    ' Starting at infinity means the first candidate within range always becomes the best.
    Dim mindx As Single = Single.PositiveInfinity
    Dim mindy As Single = Single.PositiveInfinity
    Dim bestItem As New ChartArray.Item
    For Each it As ChartArray.Item In ChartModule.ChartArray1.ChartList
      ' Only current-day items can be picked; trail dots with a nonzero TraceDay are ignored.
      If it.TraceDay = 0 Then
        dx = Abs(x - ValueToX(it.ValueX))
        dy = Abs(y - ValueToY(it.ValueY))
        ' A candidate must lie within 10 pixels on both axes, and it replaces the current best
        ' only if it is closer on both axes at once.
        If dx < 10 And dy < 10 AndAlso dx < mindx And dy < mindy Then
          mindx = dx : mindy = dy : bestItem = it
        End If
      End If
    Next
    ' When nothing is within range, a newly created default Item is returned.
    Return bestItem
  End Function

  '=======================================================================
  ' CREATE CHART GRAPH IMAGE
  '=======================================================================
  Friend Sub UpdateChart()
    ' Nothing is drawn while the box is hidden, which saves work.
    If PB_ChartGraph.Visible = False Then Exit Sub
    '=== Prepare the page image ===
    Module_Utils.InitPictureboxImage(PB_ChartGraph)
    If PB_ChartGraph.Image Is Nothing Then Exit Sub

    '=== Use a graphic to draw in the image page ===
    Dim g As Graphics = Graphics.FromImage(PB_ChartGraph.Image)

    '=== Clear with background color
    g.Clear(BackColor)

    '=== Antialiasing ===
    g.SmoothingMode = SmoothingMode.AntiAlias
    g.TextRenderingHint = TextRenderingHint.AntiAliasGridFit

    '=== Coordinates conversions ===
    hpix = PB_ChartGraph.Image.Height
    wpix = PB_ChartGraph.Image.Width
    Dim Height As Integer = hpix - BorderUp - BorderDown
    Dim Width As Integer = wpix - BorderLeft - BorderRight
    ' The Graphics object is disposed on this early exit as well.
    If hpix < 1 Or wpix < 1 Then g.Dispose() : Exit Sub

    '=== Borders ===
    g.FillRectangle(Brush_Back, BorderLeft, BorderUp, Width, Height)
    ' Outlines the plot area one pixel outside the fill.
    g.DrawRectangle(Pen_Scale1, BorderLeft - 1, BorderUp - 1, Width + 2, Height + 2) ' exterior

    '=== Scale ======================================================
    If Xlog Then DrawScaleX_LOG(g) Else DrawScaleX_LIN(g)
    If Ylog Then DrawScaleY_LOG(g) Else DrawScaleY_LIN(g)

    '=== Captions ====================================================
    Dim X, Y As Single
    ' Places the date caption near the top right of the plot area, 120 pixels in from the right
    ' border.
    g.DrawString(DayCaption, Font_Date, Brush_Captions, wpix - BorderRight - 120, BorderUp + 4)
    g.DrawString(Xcaption, Font_Captions, Brush_Captions, BorderLeft + Width / 2.0F - 140, hpix - 18)
    ' After a -90 degree rotation, a point (x, y) is drawn at device (y, -x), so the Y caption
    ' starts near x = 2, y = hpix/2 + 120 and reads upward.
    g.RotateTransform(-90)
    g.DrawString(Ycaption, Font_Captions, Brush_Captions, -hpix / 2.0F - 120, 2)
    g.ResetTransform()

    '=== Data  =====================================================
    For Each item As ChartArray.Item In ChartModule.ChartArray1.ChartList
      ' Requiring both values above 0.001 keeps items out of the log mapping's -999 case and hides
      ' zero values.
      If item.ValueX > 0.001 And item.ValueY > 0.001 Then
        Dim b As Integer = item.TraceDay * 6
        ' TraceDay is 0 or less, so older trails get lighter, 6 steps per day.
        Dim traceBrush As New SolidBrush(Color.FromArgb(255, 120 - b, 80 - b))
        Dim brushTraces As Brush = traceBrush
        Dim brushNames As Brush = Brush_Names
        Dim brushDots As Brush = Brush_Dots
        ' With a selection active, items of every other region use the translucent brushes and
        ' gray trails.
        If SelectedRegion <> "" AndAlso item.RegionName <> SelectedRegion Then
          brushNames = Brush_NamesLight
          brushDots = Brush_DotsLight
          brushTraces = Brushes.LightGray
        End If
        X = ValueToX(item.ValueX)
        Y = ValueToY(item.ValueY)
        ' Current-day items get a 9-pixel dot centred on the point with the region name to its
        ' right; older trail points get a 7-pixel dot.
        If item.TraceDay = 0 Then
          g.FillEllipse(brushDots, X - 4, Y - 4, 9, 9)
          g.DrawString(item.RegionName, Font_Text, brushNames, X + 7, Y - 8)
        Else
          g.FillEllipse(brushTraces, X - 3, Y - 3, 7, 7)
        End If
        ' Disposed for each item; brushTraces may instead point to the shared Brushes.LightGray,
        ' which is not disposed here.
        traceBrush.Dispose()
      End If
    Next
    g.Dispose()

    ' The image was changed in place, so the box must be invalidated to repaint it.
    PB_ChartGraph.Invalidate()
  End Sub

  '=============================================================================
  ' DRAW SCALE  LIN
  '=============================================================================
  '--- SCALE X ---------------------------------------------------------
  Private Sub DrawScaleX_LIN(ByVal g As Graphics)
    ' Auto-scaling changes only Xmax on a linear axis and uses only current-day items with both
    ' values above 0.001.
    If Form1.chk_LockScales.Checked = False Then
      Xmax = -Integer.MaxValue
      For Each item As ChartArray.Item In ChartModule.ChartArray1.ChartList
        If item.ValueX > 0.001 And item.ValueY > 0.001 And _
          item.TraceDay = 0 AndAlso item.ValueX > Xmax Then
          Xmax = item.ValueX
        End If
      Next
      ' Adds 16% headroom; for example, a largest value of 50 becomes 58, and 105 is the ceiling.
      Xmax *= 1.16
      If Xmax > 105 Then Xmax = 105
    End If

    ' Picks the first step in the ladder that gives at most 20 intervals; range 0..58 ends at step
    ' 5, because 58/1 > 20 but 58/5 = 11.6.
    Xstep = 0.01
    If (Xmax - Xmin) / Xstep > 20 Then Xstep = 0.05
    If (Xmax - Xmin) / Xstep > 20 Then Xstep = 0.1
    If (Xmax - Xmin) / Xstep > 20 Then Xstep = 0.5
    If (Xmax - Xmin) / Xstep > 20 Then Xstep = 1
    If (Xmax - Xmin) / Xstep > 20 Then Xstep = 5
    If (Xmax - Xmin) / Xstep > 20 Then Xstep = 10
    If (Xmax - Xmin) / Xstep > 20 Then Xstep = 50

    Dim X As Single
    For V As Double = Xmin To Xmax Step Xstep
      X = ValueToX(V)
      g.DrawLine(Pen_Scale2, X, BorderUp, X, hpix - BorderDown)
      ' Each label is moved 9 pixels left of its grid line and placed just below the plot area.
      g.DrawString(V.ToString(GCI) & Xpercent, Font_Scale, Brush_Text, X - 9, hpix - BorderDown + 2)
    Next
  End Sub


  '--- SCALE Y ---------------------------------------------------------
  Private Sub DrawScaleY_LIN(ByVal g As Graphics)
    ' Same auto-scaling as the X axis, but with 8% headroom.
    If Form1.chk_LockScales.Checked = False Then
      Ymax = -Integer.MaxValue
      For Each item As ChartArray.Item In ChartModule.ChartArray1.ChartList
        If item.ValueX > 0.001 And item.ValueY > 0.001 And _
          item.TraceDay = 0 AndAlso item.ValueY > Ymax Then
          Ymax = item.ValueY
        End If
      Next
      Ymax *= 1.08
      If Ymax > 105 Then Ymax = 105
    End If

    ' Same ladder as the X axis but allows up to 30 intervals; range 0..21.6 gives step 1, because
    ' 21.6/0.5 = 43.2 > 30.
    Ystep = 0.01
    If (Ymax - Ymin) / Ystep > 30 Then Ystep = 0.05
    If (Ymax - Ymin) / Ystep > 30 Then Ystep = 0.1
    If (Ymax - Ymin) / Ystep > 30 Then Ystep = 0.5
    If (Ymax - Ymin) / Ystep > 30 Then Ystep = 1
    If (Ymax - Ymin) / Ystep > 30 Then Ystep = 5
    If (Ymax - Ymin) / Ystep > 30 Then Ystep = 10
    If (Ymax - Ymin) / Ystep > 30 Then Ystep = 50

    Dim Y As Single
    For V As Double = Ymin To Ymax Step Ystep
      Y = ValueToY(V)
      g.DrawLine(Pen_Scale2, BorderLeft, Y, wpix - BorderRight, Y)
      ' PadLeft(4) right-aligns short labels inside the fixed 40-pixel column left of the plot.
      g.DrawString(V.ToString(GCI).PadLeft(4) & Ypercent, Font_Scale, Brush_Text, BorderLeft - 40, Y - 5)
    Next
  End Sub


  '=============================================================================
  ' DRAW SCALE  LOG
  '=============================================================================
  '--- SCALE X ---------------------------------------------------------
  Private Sub DrawScaleX_LOG(ByVal g As Graphics)
    ' On a log axis, both limits come from the current-day items, because the minimum sets where
    ' the decades start.
    If Form1.chk_LockScales.Checked = False Then
      Xmax = -Integer.MaxValue
      Xmin = Integer.MaxValue
      For Each item As ChartArray.Item In ChartModule.ChartArray1.ChartList
        If item.ValueX > 0.001 And item.ValueY > 0.001 And item.TraceDay = 0 Then
          If item.ValueX > Xmax Then Xmax = item.ValueX
          If item.ValueX < Xmin Then Xmin = item.ValueX
        End If
      Next
      ' Widens narrow ranges to at least a factor of 2; for example, 10..15 becomes 9.2..17.4,
      ' ratio 1.89, and then 4.6..34.8.
      Xmax *= 1.16
      Xmin *= 0.92
      If Xmax / Xmin < 2 Then
        Xmax *= 2
        Xmin *= 0.5
      End If
      If Xmax > 10000 Then Xmax = 10000
    End If

    Dim F As Single
    ' Starts at the power of ten at or below Xmin. For example, Xmin 0.3 or 0.5 gives K = 0.1,
    ' and lines below Xmin are skipped by the bounds test.
    Dim K As Single = CSng(10 ^ Floor(Log10(Xmin)))
    ' Walks the decades K = 0.1, 1, 10, and so on, with multipliers J from 1 to 9 in half steps
    ' within each decade.
    While K <= Xmax
      For J As Single = 1 To 9 Step 0.5
        Dim V As Single = CSng(Round(1000.0F * K * J) / 1000)     'to eliminate 5.733*e-9
        Dim X As Single = ValueToLogX(V)
        ' Ticks outside the plot area, such as those below Xmin in the first decade, are skipped.
        If X >= BorderLeft And X <= wpix - BorderRight Then
          ' Decade starts are always labelled, 2 and 5 are labelled when the range spans less than
          ' a factor of 100, and every half step is labelled below a factor of 5.
          If J = 1 Or (Xmax / Xmin < 100 And (J = 2 Or J = 5)) Or Xmax / Xmin < 5 Then
            g.DrawLine(Pen_Scale1b, X, BorderUp, X, hpix - BorderDown + 1)
            Dim Str As String
            ' Large values are shortened, e.g. 20000 becomes "20k" and 2000000 becomes "2M".
            If V > 999999 Then
              Str = (V / 1000000).ToString("0") & "M"
            ElseIf V > 999 Then
              Str = (V / 1000).ToString("0") & "k"
            Else
              Str = V.ToString(GCI)
            End If
            Str &= Xpercent
            If X > BorderRight + 2 Then
              F = g.MeasureString(Str, Font_Scale).Width
              g.DrawString(Str, Font_Scale, Brush_Text, X - (F / 2), hpix - BorderDown + 2)
            End If
          Else
            ' Unlabelled ticks draw a darker line at J = 5, a faint line at other whole J, and
            ' nothing at half steps.
            If J Mod 5 = 0.0 Then
              g.DrawLine(Pen_Scale2, X, BorderUp, X, hpix - BorderDown + 1)
            ElseIf CInt(J) = J Then
              g.DrawLine(Pen_Scale3, X, BorderUp, X, hpix - BorderDown + 1)
            End If
          End If
        End If
        ' Stops at the first tick at or beyond Xmax; because J never exceeds 9, K * 10 then also
        ' exceeds Xmax, so the While loop ends too.
        If V >= Xmax Then Exit For
      Next J
      K *= 10
    End While
  End Sub

  '--- SCALE Y ---------------------------------------------------------
  Private Sub DrawScaleY_LOG(ByVal g As Graphics)
    ' Same as the X log scale, but ranges narrower than a factor of 4 are widened.
    If Form1.chk_LockScales.Checked = False Then
      Ymax = -Integer.MaxValue
      Ymin = Integer.MaxValue
      For Each item As ChartArray.Item In ChartModule.ChartArray1.ChartList
        If item.ValueX > 0.001 And item.ValueY > 0.001 And item.TraceDay = 0 Then
          If item.ValueY > Ymax Then Ymax = item.ValueY
          If item.ValueY < Ymin Then Ymin = item.ValueY
        End If
      Next
      Ymax *= 1.08
      Ymin *= 0.92
      If Ymax / Ymin < 4 Then
        Ymax *= 2
        Ymin *= 0.5
      End If
      If Ymax > 10000 Then Ymax = 10000
    End If
    Dim F As Single
    Dim K As Single = CSng(10 ^ Floor(Log10(Ymin)))
    While K <= Ymax
      For J As Single = 1 To 9 Step 0.5
        Dim V As Single = CSng(Round(1000.0F * K * J) / 1000)  'to eliminate 5.733*e-9
        Dim Y As Single = ValueToLogY(V)
        If Y >= BorderUp And Y <= hpix - BorderDown Then
          If J = 1 Or (Ymax / Ymin < 100 And (J = 2 Or J = 5)) Or Ymax / Ymin < 5 Then
            g.DrawLine(Pen_Scale1b, BorderLeft, Y, wpix - BorderRight, Y)
            Dim Str As String
            If V > 999999 Then
              Str = (V / 1000000).ToString("0") & "M"
            ElseIf V > 999 Then
              Str = (V / 1000).ToString("0") & "k"
            Else
              Str = V.ToString(GCI)
            End If
            Str &= Ypercent
            ' Skips labels within 2 pixels of the top edge of the plot.
            If Y > BorderUp + 2 Then
              F = g.MeasureString(Str, Font_Scale).Width
              ' Right-aligns the label so it ends 2 pixels left of the plot, raised 8 pixels to
              ' centre it on the line.
              g.DrawString(Str, Font_Scale, Brush_Text, BorderLeft - 2 - F, Y - 8)
            End If
          Else
            If J Mod 5 = 0.0 Then
              g.DrawLine(Pen_Scale2, BorderLeft, Y, wpix - BorderRight, Y)
            ElseIf CInt(J) = J Then
              g.DrawLine(Pen_Scale3, BorderLeft, Y, wpix - BorderRight, Y)
            End If
          End If
        End If
        ' Ends the Y decade walk the same way as on the X axis.
        If V >= Ymax Then Exit For
      Next J
      K *= 10
    End While
  End Sub


End Class
