' Runs the library's jobs as the calling program does:
' dotnet run --project example -- <database file> <stock classification> <stock number> <movie public> <movie member>
Module Program
    Sub Main(args As String())
        DBWrapper.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & args(0)
        CommandLineInfo.StockClassification = args(1)
        Dim stockNumber As Long = CLng(args(2))
        CommandLineInfo.MoviePublic = CInt(args(3))
        CommandLineInfo.MovieMember = CInt(args(4))

        ' Adds the video image record when the property has none, else deletes it.
        Dim image As New DBImage
        Dim info As MstImageInfo = image.GetImageInfo(stockNumber)
        If info.AddFlag Then
            image.AddImage(info)
            Console.WriteLine("added")
        Else
            image.DeleteImage(stockNumber)
            Console.WriteLine("deleted")
        End If
        image.DBClose()

        Dim stock As New DBStock
        Dim placeholders As List(Of FixedInfo)
        If CommandLineInfo.StockClassification = "0" Then
            placeholders = stock.GetStockInfo(stockNumber)
        Else
            placeholders = stock.GetDisusedStockInfo(stockNumber)
        End If
        For Each placeholder As FixedInfo In placeholders
            Console.WriteLine(placeholder.FixedKey & vbTab & placeholder.FixedValue)
        Next
        stock.DBClose()
    End Sub
End Module
