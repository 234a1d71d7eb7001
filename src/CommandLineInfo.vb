''' <summary>Values that the calling program sets from its command line.</summary>
Public Class CommandLineInfo
    ''' <summary>"0" = handled property (B_取扱物件); anything else = disused (B_不要物件).</summary>
    Public Shared Property StockClassification As String
    ''' <summary>公開 of a new video image record.</summary>
    Public Shared Property MoviePublic As Integer
    ''' <summary>画像公開 of a new video image record.</summary>
    Public Shared Property MovieMember As Integer
End Class
