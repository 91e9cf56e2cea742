''' <summary>
''' Plain data holder with an ID, URLs, layer text and a name dictionary that starts sized for three
''' entries but can grow; it has no logic of its own.
''' </summary>
Class IdentifyInfo
    Friend ID As String
    Friend IdentNames As New Dictionary(Of String, String)(3)
    Friend URL As String
    Friend Layers As String
    Friend IconURL As String
End Class
