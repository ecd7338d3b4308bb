Imports Fennoren.Shopaid.Interfaces

''' <summary>
''' Does the host's part: sets the bill's keys and the target folder on a new PelbeTix, calls
''' CreatePrint and writes the result and FilePath.
''' Arguments: store code, date (yyyy-MM-dd), series, number, folder.
''' </summary>
Module Program

    Sub Main(ByVal args() As String)
        Dim print As IBillPrint = New Fennoren.Bill.Transaction.PelbeTix()
        print.StoreCode = args(0)
        print.TransactionDate = CDate(args(1))
        print.TransactionSeries = args(2)
        print.TransactionNumber = args(3)
        print.FilePath = args(4)
        Console.WriteLine("Result: " & print.CreatePrint())
        Console.WriteLine("FilePath: " & print.FilePath)
    End Sub

End Module
