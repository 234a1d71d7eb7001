''' <summary>
''' Tests DBStock's placeholder lists against a fresh SQLite file. Each test seeds property 10 in
''' the handled or disused tables, with vendor 7 and a first fee. It then checks the "[[ %column%
''' ]]" keys and their text.
''' </summary>
Public Class DBStockTests
    Private ReadOnly db As New TestDatabase

    Public Sub New()
        ' Vendor 7 is the row that AddProperty's 元付業者No refers to, and it supplies 元付業者名.
        db.Run("INSERT INTO Q_元付業者 (元付業者番号, 元付業者名) VALUES (@p0, @p1)", 7, "元付不動産")
    End Sub

    ''' <summary>Property 10 in B_{kind}物件, with vendor 7 and a first fee named fee.</summary>
    Private Sub AddProperty(kind As String, fee As String)
        db.Run("INSERT INTO B_" & kind & "物件 (物件番号, 画像有無コード, 元付業者No) VALUES (@p0, @p1, @p2)", 10, "00000000001", 7)
        db.Run("INSERT INTO Q_" & kind & "物件諸費用1 VALUES (@p0, @p1, @p2)", 10, fee, 50000)
    End Sub

    Private Shared Function ToDictionary(info As List(Of FixedInfo)) As Dictionary(Of String, String)
        ' ToDictionary throws on a repeated key, so this also checks that no placeholder key
        ' appears twice.
        Return info.ToDictionary(Function(f) f.FixedKey, Function(f) f.FixedValue)
    End Function

    <Fact>
    Public Sub GetStockInfo_GivesEveryColumnOfTheHandledPropertyAsAPlaceholder()
        AddProperty("取扱", "仲介手数料")
        Dim stock As New DBStock

        Dim placeholders As Dictionary(Of String, String) = ToDictionary(stock.GetStockInfo(10))
        stock.DBClose()

        Assert.Equal(45, placeholders.Count)
        Assert.Equal("10", placeholders("[[ %物件番号% ]]"))
        Assert.Equal("00000000001", placeholders("[[ %画像有無コード% ]]"))
        Assert.Equal("仲介手数料", placeholders("[[ %諸費用名1% ]]"))
        Assert.Equal("50000", placeholders("[[ %諸費用額1% ]]"))
        Assert.Equal("元付不動産", placeholders("[[ %元付業者名% ]]"))
        ' No 客付 vendor is seeded, so the empty text expected here comes from a NULL field.
        Assert.Equal("", placeholders("[[ %客付業者名% ]]"))
    End Sub

    <Fact>
    Public Sub GetDisusedStockInfo_ReadsTheDisusedPropertyTables()
        AddProperty("取扱", "仲介手数料")
        ' Both tables hold property 10 with different fee names, so 登記費用 shows which tables were
        ' read.
        AddProperty("不要", "登記費用")
        Dim stock As New DBStock

        Dim placeholders As Dictionary(Of String, String) = ToDictionary(stock.GetDisusedStockInfo(10))
        stock.DBClose()

        Assert.Equal(45, placeholders.Count)
        Assert.Equal("登記費用", placeholders("[[ %諸費用名1% ]]"))
        Assert.Equal("元付不動産", placeholders("[[ %元付業者名% ]]"))
    End Sub

    <Fact>
    Public Sub GetStockInfo_OfAnUnknownPropertyLogsAndRethrows()
        Dim log As String = Path.Combine(AppContext.BaseDirectory, "GoPano.log")
        ' Deleting the log first lets Single check that exactly one line was written.
        File.Delete(log)
        Dim stock As New DBStock

        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Function() stock.GetStockInfo(99))
        stock.DBClose()

        Dim line As String = File.ReadAllLines(log).Single
        ' EndsWith skips the timestamp at the start of the line.
        Assert.EndsWith(vbTab & "Err" & vbTab & ex.Message & vbTab & ex.GetType.FullName, line)
    End Sub
End Class
