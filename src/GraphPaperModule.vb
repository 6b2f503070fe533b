' Holds shared graph settings, the shared sample buffer and a helper that formats times. DataArray
' is a fixed-capacity array of samples, each with three values and a time. RedimDataArrayMax
' replaces DataArray1 with an empty buffer, AddElement appends at the write index, and the index
' and count setters and GetElement clamp their input to the array bounds.
Option Strict On

Module GraphPaperModule
  '==========================================================================
  'GRAPH VARIABLES
  '==========================================================================

  Friend DataArray1 As DataArray
  Friend TimeGraphRefreshFlag As Boolean = True

  'Globals
  Friend MaxHours As Integer = 24                 'Maximum Number of hours to display

  'Row Data
  Friend RowTimeMS As Integer = 100               'how many milliseconds does a row represent

  Friend ScaleMax As Single = 400000              'maximum value to expect
  Friend ScaleMin As Single = 1               'Minimum value to expect

  'Scroll
  Friend ScaleHorizontal As Single = 0.2          'The time in hours to plot for the graph
  Friend DeltaSamples As Single = 30                 'How many samples from the end of the number of samples that should be presented to the user and plotted
  Friend GraphPaper1 As New GraphPaper

  Friend Sub RedimDataArrayMax(ByVal n As Integer)
    ' Replaces the buffer, so all earlier samples and counters are dropped.
    DataArray1 = New DataArray(n)
  End Sub

  Friend Sub LimitDeltaSamples()
    ' Keeps DeltaSamples within 0 to entries - 1; with no entries, m is -1 and the result is 0.
    Dim m As Single = DataArray1.GetNumEntries - 1
    If DeltaSamples > m Then DeltaSamples = m
    If DeltaSamples < 0 Then DeltaSamples = 0
  End Sub

  Friend Function MillisecToHourMinAndSec(ByVal millisec As Single) As String
    Dim tStr As String
    If millisec >= 60 * 60 * 1000 Then
      Dim interval1 As TimeSpan = TimeSpan.FromMilliseconds(millisec)
      ' Floor of TotalHours keeps counting hours past a day; for example, 3,723,000 ms gives "1h
      ' 2m 3s".
      tStr = Math.Floor(interval1.TotalHours).ToString & "h " & interval1.Minutes.ToString & "m " & interval1.Seconds.ToString & "s"
    ElseIf millisec >= 60 * 1000 Then
      Dim interval1 As TimeSpan = TimeSpan.FromMilliseconds(millisec)
      ' For example, 90,000 ms gives "1m 30s".
      tStr = Math.Floor(interval1.TotalMinutes).ToString & "m " & interval1.Seconds.ToString & "s"
    Else
      ' Below a minute the value is rounded to whole seconds, e.g. 4,200 ms gives "4 Sec".
      tStr = (millisec / 1000).ToString("0", GCI) & " Sec"
    End If

    Return tStr
  End Function

End Module

  Public Class DataArray
    Private m_ArrayMaxLength As Integer
    Private m_WriteIndex As Integer
    Private m_DataArray() As DataSample
    Private m_NumEntries As Integer

    '--- CONSTRUCTOR ---
    Friend Sub New(ByVal ArrayMaxLength As Integer)
      m_ArrayMaxLength = ArrayMaxLength
      ' An upper bound of length - 1 gives exactly ArrayMaxLength slots.
      ReDim m_DataArray(m_ArrayMaxLength - 1)
      Flush()
    End Sub

    '--- RESETS ---
    Friend Sub Flush()
      ' Resets only the counters; stored samples remain in the array until they are overwritten.
      m_WriteIndex = 0
      m_NumEntries = 0
    End Sub

    'INDEXES  ---------------------------------------------------------------

    Friend Function GetWriteIndex() As Integer
      Return m_WriteIndex
    End Function

    Friend Sub SetWriteIndex(ByVal WriteIndex As Integer)
      If WriteIndex < 0 Then WriteIndex = 0
      If WriteIndex > m_ArrayMaxLength - 1 Then WriteIndex = m_ArrayMaxLength - 1
      m_WriteIndex = WriteIndex
    End Sub

    Friend Sub SetNumEntries(ByVal n As Integer)
      If n < 0 Then n = 0
      ' Caps the count at length - 1, one below the cap that AddElement applies.
      If n > m_ArrayMaxLength - 1 Then n = m_ArrayMaxLength - 1
      m_NumEntries = n
    End Sub

    Friend Function GetNumEntries() As Integer
      Return m_NumEntries
    End Function

    'BUFFER ------------------------------------------------------------------
    Friend Function GetBuffer() As DataSample()
      ' Returns the internal array itself, so writes through it change the stored samples.
      Return m_DataArray
    End Function

    'ADD ---  INCREMENT -----------------------------------------------------
    Friend Sub AddElement(ByVal V1 As Double, ByVal V2 As Double, ByVal V3 As Double, ByVal Time As Date)
      Dim Data As New DataSample(CSng(V1), CSng(V2), CSng(V3), Time)
      m_DataArray(m_WriteIndex) = Data
      m_WriteIndex += 1
      ' The write index stops at the last slot, so once the buffer is full each new sample
      ' overwrites that slot; with length 3, writes go to slots 0, 1, 2, 2, 2.
      If m_WriteIndex > m_ArrayMaxLength - 1 Then m_WriteIndex = m_ArrayMaxLength - 1
      m_NumEntries += 1
      If m_NumEntries > m_ArrayMaxLength Then m_NumEntries = m_ArrayMaxLength
    End Sub

    'GET ---  SET ---------------------------------------------------------

    Friend Sub FillWithInvalidData()
      ' Fills every slot with -999 values and Date.MinValue as a marker and leaves the counters
      ' unchanged.
      Dim data As New DataSample(-999, -999, -999, Date.MinValue)
      For i = 0 To m_ArrayMaxLength - 1
        m_DataArray(i) = data
      Next
    End Sub

    Friend Function GetElement(ByVal Index As Integer) As DataSample
      If Index < 0 Then Index = 0
      ' Out-of-range indexes return the first or the last slot instead of failing.
      If Index > m_ArrayMaxLength - 1 Then Index = m_ArrayMaxLength - 1
      Return m_DataArray(Index)
    End Function

    Friend Structure DataSample
      Public V1 As Single
      Public V2 As Single
      Public V3 As Single
      Public Time As Date
      Public Sub New(ByVal _v1 As Single, ByVal _v2 As Single, ByVal _v3 As Single, ByVal _time As Date)
        V1 = _v1
        V2 = _v2
        V3 = _v3
        Time = _time
      End Sub
    End Structure

  End Class
