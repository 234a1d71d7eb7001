''' <summary>A template placeholder and the text that replaces it.</summary>
Public Class FixedInfo
    Public Property FixedKey As String
    Public Property FixedValue As String
End Class
