''' <summary>
''' How long the service took to answer, as it reports it.
''' </summary>
Public Class ResponseTime
    Public Property value As Double
    Public Property units As String
End Class
