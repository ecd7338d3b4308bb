Imports System.IO
Imports Fennoren.Bill.Transaction
Imports Fennoren.Web.Help
Imports Xunit

''' <summary>
''' The bill print run as the host runs it, against the database that db/start.sh loads with
''' db/sample.sql and tests/data.sql.
''' </summary>
Public Class PelbeTixTests
    Implements IDisposable

    ' The print joins folder and file name with a backslash, so here the file lands beside
    ' the folder, named "<folder>\<series><number>.txt"; the folder itself need not exist.
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "bill-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly bill As New PelbeTix With {.TransactionDate = New Date(2026, 12, 1), .FilePath = folder}
    Private result As String

    Private Sub Print(ByVal storeCode As Integer, ByVal series As String, ByVal number As Integer)
        bill.StoreCode = storeCode
        bill.TransactionSeries = series
        bill.TransactionNumber = number
        result = bill.CreatePrint()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If File.Exists(bill.FilePath) Then File.Delete(bill.FilePath)
    End Sub

    <Fact>
    Public Sub PrintsTheSampleWholesaleBill()
        Print(1, "WS", 15)
        Assert.Equal("1", result)
        Assert.Equal(folder & "\WS15.txt", bill.FilePath)
        Dim lines() As String = File.ReadAllLines(bill.FilePath)
        Assert.Equal(New String(" "c, 57) & "Jalnolor Wholesale Mart", lines(0))
        Assert.Equal("Bill No : WS15" & New String(" "c, 101) & "Date :01/12/2026", lines(4))
        Assert.Equal({
            "1   RC-5KG/BASMATI                Basmati Rice 5 Kg               450.00    10.000   Bag    4500.00 5.00             225.00      4725.00",
            "2   SG-1KG                        Sugar 1 Kg                       42.50    25.500    Kg    1083.75 5.00              54.19      1137.94",
            "3   CO-1L/SUNFLOWER               Sunflower Oil 1 Litre           135.00    12.000   Ltr    1620.00 12.50            202.50      1822.50"},
            lines.Skip(15).Take(3))
        Assert.Equal("In Words:Rupees Seven Thousand Six Hundred Eighty Five and Forty Four Paise Only".PadRight(110) &
            "Grand Total:       7685.44", lines(19))
        Assert.Contains("  Door 5/112,".PadRight(68) & "Net Value       : 7685.44", lines)
    End Sub

    <Fact>
    Public Sub MissingStoreFailsAtStoreDetailsWithoutAFile()
        Print(99, "WS", 15)
        Assert.Equal("Store Details not found exception - ssp_GetStoreDetails4PrintOut Error State :Store Details", result)
        Assert.Equal(folder, bill.FilePath)
        Assert.False(File.Exists(folder & "\WS15.txt"))
    End Sub

    <Theory>
    <InlineData("WS", 16)>
    <InlineData("RT", 15)>
    Public Sub BillNotFoundWritesNoFile(ByVal series As String, ByVal number As Integer)
        ' WS16 does not exist; RT15 is a retail bill, which the wholesale print does not select.
        Print(1, series, number)
        Assert.Null(result)
        Assert.Equal(folder, bill.FilePath)
        Assert.False(File.Exists(folder & "\" & series & number & ".txt"))
    End Sub

    <Theory>
    <InlineData(2, "Jalnolor Setup Two", "42.50")>
    <InlineData(3, "Jalnolor Store Three", "42.500")>
    Public Sub StoreTitleAndPrecisionFallBack(ByVal storeCode As Integer, ByVal title As String, ByVal price As String)
        ' Store 2 has no brand name and a zero precision, which falls back to 2 places; store 3
        ' has neither brand nor setup name and a precision of 3.
        Print(storeCode, "WS", 15)
        Dim lines() As String = File.ReadAllLines(bill.FilePath)
        Assert.Equal(title, lines(0).Trim())
        Assert.Equal(price, lines(15).Substring(61, 11).Trim())
    End Sub

    <Theory>
    <InlineData(0.0, "Rupees Zero Only")>
    <InlineData(100000.0, "Rupees One Lakh Only")>
    <InlineData(2.675, "Rupees Two and Sixty Eight Paise Only")>
    <InlineData(123456719.15, "Rupees Twelve Crore Thirty Four Lakh Fifty Six Thousand Seven Hundred Nineteen and Fifteen Paise Only")>
    Public Sub AmountInWordsGroupsTheIndianWay(ByVal amount As Double, ByVal words As String)
        Assert.Equal(words, Helper.AmountInWords(amount))
    End Sub

End Class
