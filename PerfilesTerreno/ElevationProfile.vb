''' <summary>
''' Plain data holder pairing one distance value with one height value.
''' </summary>
Public Class ElevationProfile
    Public Property distance As Double
    Public Property height As Double
End Class
