''' <summary>
''' Plain data holder for a provider string and three URL strings.
''' </summary>
Public Class License
    Public Property provider As String
    Public Property urlLicense As String
    Public Property urlBase As String
    Public Property imageUrl As String
End Class
