''' <summary>
''' How the service sampled the line: the method name and the distance between samples.
''' </summary>
Public Class Method
    Public Property name As String
    Public Property [step] As Double
End Class
