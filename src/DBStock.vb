' Loads one property row together with its cost, road and agent lookup columns and turns it into a
' list of placeholder pairs. GetStockInfo reads from B_取扱物件 and its Q_取扱物件 queries, and
' GetDisusedStockInfo runs the same query shape against B_不要物件 and its Q_不要物件 queries. Each result
' column becomes a FixedInfo whose key is the column name wrapped as [[ %name% ]] and whose value
' is the first row's text. The DataTable is disposed in a Finally block, and errors are logged and
' rethrown.
Imports System.Data.OleDb
Imports System.Text

Public Class DBStock
    Inherits DBWrapper

    Public Sub New(Optional conn As OleDbConnection = Nothing, Optional tran As OleDbTransaction = Nothing)
        MyBase.New(conn, tran)
    End Sub

    Public Sub DBClose()
        MyBase.AllClose()
    End Sub

    ''' <summary>
    ''' Builds placeholder pairs for a property in B_取扱物件; the list has one entry per selected
    ''' column, in column order.
    ''' </summary>
    Public Function GetStockInfo(ByVal stockNumber As Long) As List(Of FixedInfo)
        Dim dt As DataTable = Nothing
        Dim result As New List(Of FixedInfo)
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT")
        sql.AppendLine("  B_取扱物件.*,")
        sql.AppendLine("  Q_取扱物件諸費用1.諸費用名1,")
        sql.AppendLine("  Q_取扱物件諸費用1.諸費用額1,")
        sql.AppendLine("  Q_取扱物件諸費用2.諸費用名2,")
        sql.AppendLine("  Q_取扱物件諸費用2.諸費用額2,")
        sql.AppendLine("  Q_取扱物件諸費用3.諸費用名3,")
        sql.AppendLine("  Q_取扱物件諸費用3.諸費用額3,")
        sql.AppendLine("  Q_取扱物件諸費用4.諸費用名4,")
        sql.AppendLine("  Q_取扱物件諸費用4.諸費用額4,")
        sql.AppendLine("  Q_元付業者.元付業者名,")
        sql.AppendLine("  Q_元付業者.元付業者Tel,")
        sql.AppendLine("  Q_元付業者.元付業者Fax,")
        sql.AppendLine("  Q_元付業者.元付業者Email,")
        sql.AppendLine("  Q_元付業者.元付業者URL,")
        sql.AppendLine("  Q_元付業者.元付業者携帯電話,")
        sql.AppendLine("  Q_客付業者.客付業者名,")
        sql.AppendLine("  Q_客付業者.客付業者Tel,")
        sql.AppendLine("  Q_客付業者.客付業者Fax,")
        sql.AppendLine("  Q_客付業者.客付業者Email,")
        sql.AppendLine("  Q_客付業者.客付業者URL,")
        sql.AppendLine("  Q_客付業者.客付業者携帯電話,")
        sql.AppendLine("  Q_取扱物件接道1.接道種別1, Q_取扱物件接道1.位置指定1, Q_取扱物件接道1.接道方向1, Q_取扱物件接道1.幅員1, Q_取扱物件接道1.接面1,")
        sql.AppendLine("  Q_取扱物件接道2.接道種別2, Q_取扱物件接道2.位置指定2, Q_取扱物件接道2.接道方向2, Q_取扱物件接道2.幅員2, Q_取扱物件接道2.接面2,")
        sql.AppendLine("  Q_取扱物件接道3.接道種別3, Q_取扱物件接道3.位置指定3, Q_取扱物件接道3.接道方向3, Q_取扱物件接道3.幅員3, Q_取扱物件接道3.接面3,")
        sql.AppendLine("  Q_取扱物件接道4.接道種別4, Q_取扱物件接道4.位置指定4, Q_取扱物件接道4.接道方向4, Q_取扱物件接道4.幅員4, Q_取扱物件接道4.接面4")
        sql.AppendLine("FROM")
        ' Access SQL requires each additional JOIN to wrap the joins before it in parentheses, so
        ' the nine opening brackets match the first nine JOIN clauses and the last JOIN closes
        ' none.
        sql.AppendLine("   (((((((((B_取扱物件 ")
        sql.AppendLine("     LEFT JOIN Q_取扱物件諸費用1 ON B_取扱物件.物件番号 = Q_取扱物件諸費用1.諸費用物件番号1) ")
        sql.AppendLine("		LEFT JOIN Q_取扱物件諸費用2 ON B_取扱物件.物件番号 = Q_取扱物件諸費用2.諸費用物件番号2)")
        sql.AppendLine("		LEFT JOIN Q_取扱物件諸費用3 ON B_取扱物件.物件番号 = Q_取扱物件諸費用3.諸費用物件番号3)")
        sql.AppendLine("		LEFT JOIN Q_取扱物件諸費用4 ON B_取扱物件.物件番号 = Q_取扱物件諸費用4.諸費用物件番号4)")
        sql.AppendLine("		LEFT JOIN Q_取扱物件接道1 ON B_取扱物件.物件番号 = Q_取扱物件接道1.接道物件番号1)")
        sql.AppendLine("		LEFT JOIN Q_取扱物件接道2 ON B_取扱物件.物件番号 = Q_取扱物件接道2.接道物件番号2)")
        sql.AppendLine("		LEFT JOIN Q_取扱物件接道3 ON B_取扱物件.物件番号 = Q_取扱物件接道3.接道物件番号3)")
        sql.AppendLine("		LEFT JOIN Q_取扱物件接道4 ON B_取扱物件.物件番号 = Q_取扱物件接道4.接道物件番号4)")
        ' LEFT JOINs keep the property row when a cost, road or agent row is missing; those
        ' columns then come back as DBNull.
        sql.AppendLine("		LEFT JOIN Q_元付業者 ON B_取扱物件.元付業者No = Q_元付業者.元付業者番号)")
        sql.AppendLine("		LEFT JOIN Q_客付業者 ON B_取扱物件.客付業者No = Q_客付業者.客付業者番号")
        sql.AppendLine("WHERE")
        sql.AppendLine("  B_取扱物件.物件番号 =" & stockNumber)

        Try
            dt = MyBase.AdapterFill(sql.ToString)

            ' Columns, not rows, are iterated: the table is expected to hold one row, and only row
            ' 0 is read.
            For Each col As DataColumn In dt.Columns
                Dim info As New FixedInfo

                ' Example: column 物件番号 becomes the key "[[ %物件番号% ]]".
                info.FixedKey = "[[ %" & col.ColumnName & "% ]]"
                ' With no matching property, Rows(0) throws and the error is logged and rethrown;
                ' DBNull values become empty strings through ToString.
                info.FixedValue = dt.Rows(0).Item(col.ColumnName).ToString

                result.Add(info)
            Next

            Return result

        Catch ex As Exception
            Logger.LogWrite(ex.Message, Logger.MessageType.Err, ex)
            Throw ex
        Finally
            ' Runs on both paths, so the DataTable is released even when Rows(0) throws.
            If dt IsNot Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Mirrors GetStockInfo against B_不要物件 and its Q_不要物件 queries; the keys use the same [[ %name%
    ''' ]] format, so both lists fill the same placeholders.
    ''' </summary>
    Public Function GetDisusedStockInfo(ByVal stockNumber As Long) As List(Of FixedInfo)
        Dim dt As DataTable = Nothing
        Dim result As New List(Of FixedInfo)
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT")
        sql.AppendLine("  B_不要物件.*,")
        sql.AppendLine("  Q_不要物件諸費用1.諸費用名1,")
        sql.AppendLine("  Q_不要物件諸費用1.諸費用額1,")
        sql.AppendLine("  Q_不要物件諸費用2.諸費用名2,")
        sql.AppendLine("  Q_不要物件諸費用2.諸費用額2,")
        sql.AppendLine("  Q_不要物件諸費用3.諸費用名3,")
        sql.AppendLine("  Q_不要物件諸費用3.諸費用額3,")
        sql.AppendLine("  Q_不要物件諸費用4.諸費用名4,")
        sql.AppendLine("  Q_不要物件諸費用4.諸費用額4,")
        sql.AppendLine("  Q_元付業者.元付業者名,")
        sql.AppendLine("  Q_元付業者.元付業者Tel,")
        sql.AppendLine("  Q_元付業者.元付業者Fax,")
        sql.AppendLine("  Q_元付業者.元付業者Email,")
        sql.AppendLine("  Q_元付業者.元付業者URL,")
        sql.AppendLine("  Q_元付業者.元付業者携帯電話,")
        sql.AppendLine("  Q_客付業者.客付業者名,")
        sql.AppendLine("  Q_客付業者.客付業者Tel,")
        sql.AppendLine("  Q_客付業者.客付業者Fax,")
        sql.AppendLine("  Q_客付業者.客付業者Email,")
        sql.AppendLine("  Q_客付業者.客付業者URL,")
        sql.AppendLine("  Q_客付業者.客付業者携帯電話,")
        sql.AppendLine("  Q_不要物件接道1.接道種別1, Q_不要物件接道1.位置指定1, Q_不要物件接道1.接道方向1, Q_不要物件接道1.幅員1, Q_不要物件接道1.接面1,")
        sql.AppendLine("  Q_不要物件接道2.接道種別2, Q_不要物件接道2.位置指定2, Q_不要物件接道2.接道方向2, Q_不要物件接道2.幅員2, Q_不要物件接道2.接面2,")
        sql.AppendLine("  Q_不要物件接道3.接道種別3, Q_不要物件接道3.位置指定3, Q_不要物件接道3.接道方向3, Q_不要物件接道3.幅員3, Q_不要物件接道3.接面3,")
        sql.AppendLine("  Q_不要物件接道4.接道種別4, Q_不要物件接道4.位置指定4, Q_不要物件接道4.接道方向4, Q_不要物件接道4.幅員4, Q_不要物件接道4.接面4")
        sql.AppendLine("FROM")
        sql.AppendLine("   (((((((((B_不要物件 ")
        sql.AppendLine("     LEFT JOIN Q_不要物件諸費用1 ON B_不要物件.物件番号 = Q_不要物件諸費用1.諸費用物件番号1) ")
        sql.AppendLine("		LEFT JOIN Q_不要物件諸費用2 ON B_不要物件.物件番号 = Q_不要物件諸費用2.諸費用物件番号2)")
        sql.AppendLine("		LEFT JOIN Q_不要物件諸費用3 ON B_不要物件.物件番号 = Q_不要物件諸費用3.諸費用物件番号3)")
        sql.AppendLine("		LEFT JOIN Q_不要物件諸費用4 ON B_不要物件.物件番号 = Q_不要物件諸費用4.諸費用物件番号4)")
        sql.AppendLine("		LEFT JOIN Q_不要物件接道1 ON B_不要物件.物件番号 = Q_不要物件接道1.接道物件番号1)")
        sql.AppendLine("		LEFT JOIN Q_不要物件接道2 ON B_不要物件.物件番号 = Q_不要物件接道2.接道物件番号2)")
        sql.AppendLine("		LEFT JOIN Q_不要物件接道3 ON B_不要物件.物件番号 = Q_不要物件接道3.接道物件番号3)")
        sql.AppendLine("		LEFT JOIN Q_不要物件接道4 ON B_不要物件.物件番号 = Q_不要物件接道4.接道物件番号4)")
        sql.AppendLine("		LEFT JOIN Q_元付業者 ON B_不要物件.元付業者No = Q_元付業者.元付業者番号)")
        sql.AppendLine("		LEFT JOIN Q_客付業者 ON B_不要物件.客付業者No = Q_客付業者.客付業者番号")
        sql.AppendLine("WHERE")
        sql.AppendLine("  B_不要物件.物件番号 =" & stockNumber)

        Try
            dt = MyBase.AdapterFill(sql.ToString)
            For Each col As DataColumn In dt.Columns

                Dim info As New FixedInfo

                ' The value comes from row 0 only; an unknown property number makes Rows(0) throw,
                ' as in GetStockInfo.
                info.FixedKey = "[[ %" & col.ColumnName & "% ]]"
                info.FixedValue = dt.Rows(0).Item(col.ColumnName).ToString

                result.Add(info)
            Next

            Return result

        Catch ex As Exception
            Logger.LogWrite(ex.Message, Logger.MessageType.Err, ex)
            Throw ex
        Finally
            If dt IsNot Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Function

End Class
