''' <summary>
''' Lists the rows where the zone views grid and the saved zone views settings differ: Reset
''' (Yes) takes the saved settings, Keep (No) keeps the grid.
''' </summary>
Public Class zoneViewsDiff
End Class
