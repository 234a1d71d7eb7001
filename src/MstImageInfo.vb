''' <summary>One row of 画像マスタ, with AddFlag True when it is not stored yet.</summary>
Public Class MstImageInfo
    Public Property StockNumber As Long             '物件番号
    Public Property SortNumber As Integer           '表示順
    Public Property ImageType As Integer            '種類
    Public Property WebState As Integer             '公開
    Public Property MemberState As Integer          '画像公開
    Public Property Comment As String               'コメント
    Public Property SimpleComment As String         '簡易コメント
    Public Property AddFlag As Boolean
End Class
