' Stand-in for the point-of-sale host's interface assembly: the contract through which the
' host loads a bill-print plug-in, sets the bill's keys and target folder and calls CreatePrint.

Public Interface IBillPrint
    Property FilePath() As String
    Property Mode() As String
    Property StoreCode() As Integer
    Property TerminalNumber() As Integer
    Property TransactionDate() As Date
    Property TransactionNumber() As Integer
    Property TransactionSeries() As String
    Property Type() As String
    Function CreatePrint() As Object
End Interface
