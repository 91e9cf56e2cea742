''' <summary>
''' Plain data holder for four strings naming altimetry data and units.
''' </summary>
Public Class Metadata
    Public Property altimetryData As String
    Public Property altimetryDataUrl As String
    Public Property altimetryUnits As String
    Public Property distanceUnits As String
End Class
