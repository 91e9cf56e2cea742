''' <summary>
''' Plain data holder pairing a Method object with a warning string.
''' </summary>
Public Class Messages
    Public Property method As Method
    Public Property warning As String
End Class
