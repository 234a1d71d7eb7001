''' <summary>
''' Tests DBImage against a fresh SQLite file from TestDatabase, which also points DBWrapper at it.
''' The constructor resets the shared CommandLineInfo values that earlier tests may have changed.
''' Each test seeds property 10 and its 画像マスタ rows with db.Run, drives GetImageInfo, AddImage or
''' DeleteImage, and closes the DBImage before the assertions. It then reads the tables back through
''' a separate connection.
''' </summary>
Public Class DBImageTests
    Private ReadOnly db As New TestDatabase

    Public Sub New()
        CommandLineInfo.StockClassification = "0"
        CommandLineInfo.MoviePublic = 1
        CommandLineInfo.MovieMember = 0
    End Sub

    Private Sub AddProperty(table As String, code As String, mode As Integer)
        db.Run("INSERT INTO " & table & " (物件番号, 画像有無コード, 画像公開方式) VALUES (@p0, @p1, @p2)", 10, code, mode)
    End Sub

    Private Sub AddStoredImage(type As Integer, member As Integer)
        db.Run("INSERT INTO 画像マスタ (物件番号, 種類, 画像公開) VALUES (@p0, @p1, @p2)", 10, type, member)
    End Sub

    ''' <summary>画像有無コード|画像公開方式 of property 10.</summary>
    Private Function PropertyFields(table As String) As String
        ' SQLite's || operator joins the two fields with a bar, so one string compare checks both,
        ' e.g. "00000000001|3".
        Return CStr(db.Run("SELECT 画像有無コード || '|' || 画像公開方式 FROM " & table & " WHERE 物件番号 = @p0", 10))
    End Function

    <Fact>
    Public Sub GetImageInfo_PrefillsANewRecordOrReadsTheStoredOne()
        Dim image As New DBImage
        Dim info As MstImageInfo = image.GetImageInfo(10)
        ' With no 画像マスタ row, the record comes back prefilled: sort 1, type 5, the shared public
        ' and member values, and empty comments.
        Assert.Equal(New Object() {10L, 1, 5, 1, 0, "", ""},
                     New Object() {info.StockNumber, info.SortNumber, info.ImageType, info.WebState, info.MemberState, info.Comment, info.SimpleComment})
        Assert.True(info.AddFlag)

        db.Run("INSERT INTO 画像マスタ (物件番号, 種類, 表示順, 公開, 画像公開, コメント, 簡易コメント) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)", 10, 5, 2, 0, 1, "動画", "簡易")
        ' After a type 5 row is stored, the same call reads it back and AddFlag turns False.
        info = image.GetImageInfo(10)
        Assert.Equal(New Object() {10L, 2, 5, 0, 1, "動画", "簡易"},
                     New Object() {info.StockNumber, info.SortNumber, info.ImageType, info.WebState, info.MemberState, info.Comment, info.SimpleComment})
        Assert.False(info.AddFlag)
        image.DBClose()
    End Sub

    <Fact>
    Public Sub AddImage_StoresTheRecordAsTypedAndCountsType5InThePublicationMode()
        AddProperty("B_取扱物件", "00000000000", 2)
        AddStoredImage(1, 1)
        Dim image As New DBImage
        Dim info As MstImageInfo = image.GetImageInfo(10)
        ' The apostrophe checks that a single quote reaches コメント unchanged.
        info.Comment = "it's"

        Assert.True(image.AddImage(info))
        image.DBClose()

        Assert.Equal("1|1|0|it's", CStr(db.Run("SELECT 表示順 || '|' || 公開 || '|' || 画像公開 || '|' || コメント FROM 画像マスタ WHERE 種類 = 5")))
        ' Adding the type 5 row sets the last character of 画像有無コード to 1 and moves 画像公開方式 from 2 to
        ' 3.
        Assert.Equal("00000000001|3", PropertyFields("B_取扱物件"))
    End Sub

    <Fact>
    Public Sub DeleteImage_RemovesEveryType5RowAndLeavesType5OutOfThePublicationMode()
        AddProperty("B_取扱物件", "00000000001", 3)
        AddStoredImage(1, 1)
        AddStoredImage(5, 0)
        AddStoredImage(5, 0)
        Dim image As New DBImage

        Assert.True(image.DeleteImage(10))
        image.DBClose()

        Assert.Equal(1L, CLng(db.Run("SELECT COUNT(*) FROM 画像マスタ")))
        ' Both type 5 rows go while the type 1 row stays, and the property fields return to the
        ' values seen before an add.
        Assert.Equal("00000000000|2", PropertyFields("B_取扱物件"))
    End Sub

    <Fact>
    Public Sub AddImage_WritesTheDisusedPropertyWhenTheClassificationIsNot0()
        ' Any classification other than "0" selects B_不要物件, so B_取扱物件 must stay as it was.
        CommandLineInfo.StockClassification = "1"
        AddProperty("B_取扱物件", "00000000000", 0)
        AddProperty("B_不要物件", "00000000000", 0)
        Dim image As New DBImage

        image.AddImage(image.GetImageInfo(10))
        image.DBClose()

        Assert.Equal("00000000001|1", PropertyFields("B_不要物件"))
        Assert.Equal("00000000000|0", PropertyFields("B_取扱物件"))
    End Sub

    <Fact>
    Public Sub AddImage_RollsBackTheInsertWhenThePropertyUpdateFails()
        ' Without this table the property update fails after the insert, and the empty 画像マスタ count
        ' shows the insert was undone.
        db.Run("DROP TABLE B_取扱物件")
        Dim image As New DBImage

        Assert.ThrowsAny(Of Exception)(Function() image.AddImage(image.GetImageInfo(10)))
        image.DBClose()

        Assert.Equal(0L, CLng(db.Run("SELECT COUNT(*) FROM 画像マスタ")))
    End Sub
End Class
