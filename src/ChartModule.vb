''' <summary>
''' Holds one shared Chart and one shared ChartArray that the whole assembly can reach.
''' </summary>
Module ChartModule
  Friend Chart1 As New Chart
  Friend ChartArray1 As New ChartArray

End Module
