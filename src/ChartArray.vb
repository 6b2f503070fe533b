''' <summary>
''' Collects chart points in a list that starts empty, so it is never Nothing; callers append points
''' one at a time and can empty the list in one call.
''' </summary>
Public Class ChartArray
  Friend ChartList As List(Of Item)
  Public Sub New()
    ChartList = New List(Of Item)
  End Sub
  Friend Sub AddItem(_RegionName As String, _ValueX As Single, _ValueY As Single, _TraceDay As Integer)
    ChartList.Add(New Item(_RegionName, _ValueX, _ValueY, _TraceDay))
  End Sub
  Friend Sub ClearAll()
    ChartList.Clear()
  End Sub

  ''' <summary>
  ''' Each point holds a region name, an X/Y pair and an integer day, and as a structure it is
  ''' stored by value in the list.
  ''' </summary>
  Friend Structure Item
    Public RegionName As String
    Public ValueX As Single
    Public ValueY As Single
    Public TraceDay As Integer
    Public Sub New(_RegionName As String, _ValueX As Single, _ValueY As Single, _TraceDay As Integer)
      RegionName = _RegionName
      ValueX = _ValueX
      ValueY = _ValueY
      TraceDay = _TraceDay
    End Sub
  End Structure
End Class
