''' <summary>
''' Plain data holder grouping license, metadata, timing, status code and message objects.
''' </summary>
Public Class Info
    Public Property license As License
    Public Property metadata As Metadata
    Public Property responseTime As ResponseTime
    Public Property statuscode As Integer
    Public Property messages As Messages
End Class
