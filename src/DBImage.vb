' Reads, inserts and deletes the 種類=5 row of 画像マスタ for one property number, and keeps that
' property's 画像有無コード and 画像公開方式 columns in step with each change. AddImage and DeleteImage each
' open a transaction, change 画像マスタ, then call UpdateStockImageFields before committing.
' UpdateStockImageFields reads the current code from the stock table chosen by
' CommandLineInfo.StockClassification, sets character 11 of 画像有無コード, recomputes 画像公開方式 from the
' image rows now present, and writes both back. Every reader opened here is closed in a Finally
' block. Errors reach the caller after being logged, and the two write paths roll back before
' logging.
Imports System.Data.OleDb
Imports System.Text

Public Class DBImage
    Inherits DBWrapper

    Public Sub New(Optional conn As OleDbConnection = Nothing, Optional tran As OleDbTransaction = Nothing)
        MyBase.New(conn, tran)
    End Sub

    Public Sub DBClose()
        MyBase.AllClose()
    End Sub

    ''' <summary>
    ''' Returns the stored 種類=5 row with AddFlag False, or prefilled defaults with AddFlag True
    ''' when the property has none.
    ''' </summary>
    Public Function GetImageInfo(ByVal stockNumber As Long) As MstImageInfo
        Dim sql As New StringBuilder
        Dim imageInfo As New MstImageInfo

        ' The property number is a Long, so concatenating it cannot break the literal; only one
        ' 種類=5 row is read even if several exist.
        sql.AppendLine("SELECT * FROM 画像マスタ WHERE 物件番号=" & stockNumber & " AND 種類=5")
        Try
            MyBase.ExecuteReader(sql.ToString)

            ' No stored row means the caller is about to create one: defaults come from
            ' CommandLineInfo, and AddFlag True tells the caller to use AddImage rather than an
            ' update.
            If Not MyBase.Read() Then
                imageInfo.StockNumber = stockNumber
                imageInfo.SortNumber = 1
                imageInfo.ImageType = 5
                imageInfo.WebState = CommandLineInfo.MoviePublic
                imageInfo.MemberState = CommandLineInfo.MovieMember
                imageInfo.Comment = ""          'とりあえず
                imageInfo.SimpleComment = ""    'とりあえず
                imageInfo.AddFlag = True
            Else
                ' StockNumber is taken from the argument rather than the row; the other fields are
                ' read by column name, so renaming a column breaks only this branch.
                imageInfo.StockNumber = stockNumber
                imageInfo.SortNumber = MyBase.GetIntegerField("表示順")
                imageInfo.ImageType = MyBase.GetIntegerField("種類")
                imageInfo.WebState = MyBase.GetIntegerField("公開")
                imageInfo.MemberState = MyBase.GetIntegerField("画像公開")
                imageInfo.Comment = MyBase.GetStringField("コメント")
                imageInfo.SimpleComment = MyBase.GetStringField("簡易コメント")
            End If

            Return imageInfo
        Catch ex As Exception
            Logger.LogWrite(ex.Message, Logger.MessageType.Err, ex)
            Throw ex
        Finally
            ' The reader is closed on both the return and the throw paths, so a later
            ' ExecuteReader on this wrapper does not meet an open reader.
            MyBase.ReaderClose()
        End Try

    End Function

    ''' <summary>
    ''' Inserts one 画像マスタ row built from info, then refreshes the property's image columns inside
    ''' the same transaction; it returns True on success and rethrows on any failure, so False is
    ''' never returned.
    ''' </summary>
    Public Function AddImage(ByVal info As MstImageInfo) As Boolean
        Dim sql As New StringBuilder
        sql.AppendLine("INSERT ")
        sql.AppendLine("INTO 画像マスタ( ")
        sql.AppendLine("  物件番号, ")
        sql.AppendLine("  種類, ")
        sql.AppendLine("  表示順, ")
        sql.AppendLine("  公開, ")
        sql.AppendLine("  画像公開, ")
        sql.AppendLine("  コメント, ")
        sql.AppendLine("  簡易コメント")
        sql.AppendLine(") ")
        sql.AppendLine("VALUES ( ")
        sql.AppendLine("  " & info.StockNumber & ", ")      '物件番号
        sql.AppendLine("  " & info.ImageType & ", ")        '種類
        sql.AppendLine("  " & info.SortNumber & ", ")       '表示順
        sql.AppendLine("  " & info.WebState & ", ")         '公開
        sql.AppendLine("  " & info.MemberState & ", ")      '画像公開
        ' Single quotes are doubled so that text inside the SQL literal stays intact, e.g. a
        ' comment of it's becomes 'it''s'.
        sql.AppendLine("  '" & Replace(info.Comment, "'", "''") & "', ")        'コメント
        sql.AppendLine("  '" & Replace(info.SimpleComment, "'", "''") & "'")    '簡易コメント
        sql.AppendLine(")")
        Try
            MyBase.BeginTransaction()       '事前にトラン作成しておかないとセーブポイントが作成できない。

            MyBase.ExecuteNonQuery(sql.ToString)

            ' Runs after the INSERT and before the commit, so the public-code query counts the new
            ' row and both changes commit or roll back together.
            UpdateStockImageFields(info.StockNumber, False)

            MyBase.Comit()

            Return True
        Catch ex As Exception
            ' Undoes both the INSERT and any stock-table update already made, leaving 画像マスタ and
            ' the property columns unchanged.
            MyBase.RollBack()
            Logger.LogWrite(ex.Message, Logger.MessageType.Err, ex)
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Removes every 種類=5 row for the property, not only one, then refreshes the property's image
    ''' columns in the same transaction.
    ''' </summary>
    Public Function DeleteImage(ByVal stockNumber As Long) As Boolean
        Dim sql As New StringBuilder

        sql.AppendLine("DELETE FROM 画像マスタ WHERE 物件番号=" & stockNumber & " AND 種類=5")

        Try
            MyBase.BeginTransaction()       '事前にトラン作成しておかないとセーブポイントが作成できない。

            MyBase.ExecuteNonQuery(sql.ToString)

            ' isDelete True clears character 11 of the code and makes the public-code query skip
            ' 種類 5 rows.
            UpdateStockImageFields(stockNumber, True)

            MyBase.Comit()

            Return True
        Catch ex As Exception
            MyBase.RollBack()
            Logger.LogWrite(ex.Message, Logger.MessageType.Err, ex)
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Overwrites 画像有無コード and 画像公開方式 for one property; it is called only from inside AddImage or
    ''' DeleteImage, after their change and before Comit, and leaves logging and rollback to them.
    ''' </summary>
    Private Function UpdateStockImageFields(ByVal stockNumber As Long, ByVal isDelete As Boolean) As Boolean
        Dim sql As New StringBuilder
        ' Both values are computed before the UPDATE is built, so each lookup's reader is already
        ' closed when ExecuteNonQuery runs.
        Dim imgCode As String = GetImageCode(stockNumber, isDelete)
        Dim imgPublicCode As Integer = GetImagePublicCode(stockNumber, isDelete)

        ' Classification "0" writes B_取扱物件; any other value writes B_不要物件, the same choice
        ' GetImageCode makes.
        If CommandLineInfo.StockClassification = "0" Then
            sql.AppendLine("UPDATE B_取扱物件 ")
            sql.AppendLine("SET")
            sql.AppendLine("  画像有無コード = '" & imgCode & "',  ")
            sql.AppendLine("  画像公開方式 = " & imgPublicCode & "")
            sql.AppendLine("WHERE")
            sql.AppendLine("  物件番号 =" & stockNumber)
        Else
            sql.AppendLine("UPDATE B_不要物件 ")
            sql.AppendLine("SET")
            sql.AppendLine("  画像有無コード = '" & imgCode & "',  ")
            sql.AppendLine("  画像公開方式 = " & imgPublicCode & "")
            sql.AppendLine("WHERE")
            sql.AppendLine("  物件番号 =" & stockNumber)
        End If

        Try
            MyBase.ExecuteNonQuery(sql.ToString)

        Catch ex As Exception

            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the property's stored 画像有無コード with its eleventh character overwritten, or an empty
    ''' string when the property row does not exist.
    ''' </summary>
    Private Function GetImageCode(ByVal stockNumber As Long, ByVal isDelete As Boolean) As String
        Dim sql As New StringBuilder
        Dim result As String = String.Empty

        If CommandLineInfo.StockClassification = "0" Then
            sql.AppendLine("SELECT 画像有無コード FROM B_取扱物件 WHERE 物件番号 =" & stockNumber)
        Else
            sql.AppendLine("SELECT 画像有無コード FROM B_不要物件 WHERE 物件番号 =" & stockNumber)
        End If
        Try
            MyBase.ExecuteReader(sql.ToString)

            If MyBase.Read Then
                result = MyBase.GetStringField("画像有無コード")

                If isDelete Then
                    ' The Mid statement replaces exactly one character in place, e.g.
                    ' "0000000000100" becomes "0000000000000"; the stored code needs at least 11
                    ' characters.
                    Mid(result, 11, 1) = "0"
                Else
                    Mid(result, 11, 1) = "1"
                End If
            End If

            Return result
        Catch ex As Exception
            Logger.LogWrite(ex.Message, Logger.MessageType.Err, ex)
            Throw ex
        Finally
            MyBase.ReaderClose()
        End Try

    End Function

    ''' <summary>
    ''' Returns 0 to 3 as a sum of flags: 1 when any counted image has 画像公開 = 0, and 2 when any has
    ''' 画像公開 = 1.
    ''' </summary>
    Private Function GetImagePublicCode(ByVal stockNumber As Long, ByVal isDelete As Boolean) As Integer
        Dim sql As New StringBuilder
        Dim result As Integer

        If isDelete Then
            '削除時は一般画像<>通常、会員画像<>会員として公開されているかどうかをチェック （動画画像は除外）
            sql.AppendLine("SELECT")
            ' Example: one 種類 1 row with 画像公開 = 0 and one 種類 2 row with 画像公開 = 1 give 1 + 2 = 3;
            ' with no matching rows both IIFs give 0.
            sql.AppendLine("  IIF(COUNT(IMAGE1_GENELAL.ID) + COUNT(IMAGE2_GENELAL.ID) > 0,1,0) +")
            sql.AppendLine("  IIF(COUNT(IMAGE1_PUBLIC.ID) + COUNT(IMAGE2_PUBLIC.ID) > 0,2,0) AS 画像公開コード")
            sql.AppendLine("FROM")
            sql.AppendLine("  ((((画像マスタ")
            ' Each derived table holds the IDs of one 種類/画像公開 pair, and the LEFT JOIN on ID lets
            ' COUNT see only the rows in that pair.
            sql.AppendLine("   LEFT JOIN (SELECT ID FROM 画像マスタ WHERE 物件番号 = " & stockNumber & " AND 種類 = 1 AND 画像公開 = 0) AS IMAGE1_GENELAL")
            sql.AppendLine("    ON 画像マスタ.ID = IMAGE1_GENELAL.ID)")
            sql.AppendLine("   LEFT JOIN (SELECT ID FROM 画像マスタ WHERE 物件番号 = " & stockNumber & " AND 種類 = 2 AND 画像公開 = 0) AS IMAGE2_GENELAL")
            sql.AppendLine("    ON 画像マスタ.ID = IMAGE2_GENELAL.ID)")
            sql.AppendLine("   LEFT JOIN (SELECT ID FROM 画像マスタ WHERE 物件番号 = " & stockNumber & " AND 種類 = 1 AND 画像公開 = 1) AS IMAGE1_PUBLIC")
            sql.AppendLine("    ON 画像マスタ.ID = IMAGE1_PUBLIC.ID)")
            sql.AppendLine("   LEFT JOIN (SELECT ID FROM 画像マスタ WHERE 物件番号 = " & stockNumber & " AND 種類 = 2 AND 画像公開 = 1) AS IMAGE2_PUBLIC")
            sql.AppendLine("    ON 画像マスタ.ID = IMAGE2_PUBLIC.ID)")
            sql.AppendLine("WHERE")
            sql.AppendLine("  物件番号 = " & stockNumber & "")
            ' Grouping by the single property number yields at most one row; a property with no
            ' 画像マスタ rows yields none.
            sql.AppendLine("GROUP BY 物件番号")
        Else
            '追加時は一般画像<>通常、会員画像<>会員、動画画像<>会員として公開されているかどうかをチェック
            sql.AppendLine("SELECT")
            sql.AppendLine("  IIF(COUNT(IMAGE1_GENELAL.ID) + COUNT(IMAGE2_GENELAL.ID) + COUNT(IMAGE5_GENELAL.ID) > 0,1,0) +")
            sql.AppendLine("  IIF(COUNT(IMAGE1_PUBLIC.ID) + COUNT(IMAGE2_PUBLIC.ID) + COUNT(IMAGE5_PUBLIC.ID) > 0,2,0) AS 画像公開コード")
            sql.AppendLine("FROM")
            sql.AppendLine("  ((((((画像マスタ")
            sql.AppendLine("   LEFT JOIN (SELECT ID FROM 画像マスタ WHERE 物件番号 = " & stockNumber & " AND 種類 = 1 AND 画像公開 = 0) AS IMAGE1_GENELAL")
            sql.AppendLine("    ON 画像マスタ.ID = IMAGE1_GENELAL.ID)")
            sql.AppendLine("   LEFT JOIN (SELECT ID FROM 画像マスタ WHERE 物件番号 = " & stockNumber & " AND 種類 = 2 AND 画像公開 = 0) AS IMAGE2_GENELAL")
            sql.AppendLine("    ON 画像マスタ.ID = IMAGE2_GENELAL.ID)")
            sql.AppendLine("   LEFT JOIN (SELECT ID FROM 画像マスタ WHERE 物件番号 = " & stockNumber & " AND 種類 = 5 AND 画像公開 = 0) AS IMAGE5_GENELAL")
            sql.AppendLine("    ON 画像マスタ.ID = IMAGE5_GENELAL.ID)")
            sql.AppendLine("   LEFT JOIN (SELECT ID FROM 画像マスタ WHERE 物件番号 = " & stockNumber & " AND 種類 = 1 AND 画像公開 = 1) AS IMAGE1_PUBLIC")
            sql.AppendLine("    ON 画像マスタ.ID = IMAGE1_PUBLIC.ID)")
            sql.AppendLine("   LEFT JOIN (SELECT ID FROM 画像マスタ WHERE 物件番号 = " & stockNumber & " AND 種類 = 2 AND 画像公開 = 1) AS IMAGE2_PUBLIC")
            sql.AppendLine("    ON 画像マスタ.ID = IMAGE2_PUBLIC.ID)")
            sql.AppendLine("   LEFT JOIN (SELECT ID FROM 画像マスタ WHERE 物件番号 = " & stockNumber & " AND 種類 = 5 AND 画像公開 = 1) AS IMAGE5_PUBLIC")
            sql.AppendLine("    ON 画像マスタ.ID = IMAGE5_PUBLIC.ID)")
            sql.AppendLine("WHERE")
            sql.AppendLine("  物件番号 = " & stockNumber & "")
            sql.AppendLine("GROUP BY 物件番号")
        End If

        Try
            MyBase.ExecuteReader(sql.ToString)

            ' No row leaves result at the Integer default of 0, so a property without images is
            ' stored with 画像公開方式 0.
            If MyBase.Read Then
                result = MyBase.GetIntegerField("画像公開コード")
            End If

            Return result
        Catch ex As Exception
            Logger.LogWrite(ex.Message, Logger.MessageType.Err, ex)
            Throw ex
        Finally
            MyBase.ReaderClose()
        End Try
    End Function

End Class
