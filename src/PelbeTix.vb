' Writes a plain-text wholesale invoice for one bill to a .txt file, laid out in fixed columns and
' centred on a 137-column width. The caller sets the store, bill date, series, number and output
' folder through the IBillPrint properties, then calls CreatePrint. CreatePrint reads the bill
' header and lines through BillPrintHelper, and the store and customer details through stored
' procedures; all of them arrive as XML strings. It writes the file top to bottom in one pass:
' store banner, customer block, item table, totals and signature lines, then a tear-off
' acknowledgement section. It returns "1" on success, or an error message tagged with the stage
' that failed.
Imports System
Imports System.IO
Imports System.Xml
Imports Fennoren.Web.Help
Imports System.Data.Common
Imports Fennoren.Web.Util4BillPrint
Imports Fennoren.Shopaid.Interfaces

''' <summary>
''' Every property is a plain pass-through to its Print_ field. Only CreatePrint does any work, and
''' it reads the store, date, series, number and FilePath values, so these must be set before it is
''' called.
''' </summary>
Public Class PelbeTix : Implements Fennoren.Shopaid.Interfaces.IBillPrint

    Private Print_StoreCode As Int32
    Private Print_TerminalNumber As Int32
    ''' <summary>
    ''' Only the date part reaches the query, formatted as yyyy-MM-dd, so any time of day is
    ''' dropped.
    ''' </summary>
    Private Print_TransactionDate As DateTime
    Private Print_TransactionNumber As Int32
    Private Print_TransactionSeries As String
    Private Print_Type As String
    ''' <summary>
    ''' Holds the output folder when CreatePrint starts. Once both bill lookups return records, it
    ''' is replaced with the full file name, so the caller can read the written file's path back
    ''' through FilePath.
    ''' </summary>
    Private Print_FilePath As String
    Private Print_Mode As String
    ''' <summary>
    ''' Result of the last CreatePrint call: "1" after a complete write, otherwise the exception
    ''' message followed by its stage.
    ''' </summary>
    Private PrintResult As String
    ''' <summary>
    ''' Opened at the start of each CreatePrint call and closed in its Finally block. Because it is
    ''' a field, overlapping calls on the same instance would share it.
    ''' </summary>
    Private Con As DbConnection
    Private ParentFolderName As String
    ''' <summary>
    ''' Query parameters for the bill header and detail lookups; rebuilt on each call and emptied in
    ''' Finally.
    ''' </summary>
    Private ParamTable As Hashtable

    ''' <summary>
    ''' Set to the output folder before CreatePrint; afterwards it returns the full path of the
    ''' created .txt file.
    ''' </summary>
    Public Property FilePath() As String Implements Fennoren.Shopaid.Interfaces.IBillPrint.FilePath
        Get
            Return Print_FilePath
        End Get
        Set(ByVal value As String)
            Print_FilePath = value
        End Set
    End Property

    Public Property Mode() As String Implements Fennoren.Shopaid.Interfaces.IBillPrint.Mode
        Get
            Return Print_Mode
        End Get
        Set(ByVal value As String)
            Print_Mode = value
        End Set
    End Property

    Public Property StoreCode() As Integer Implements Fennoren.Shopaid.Interfaces.IBillPrint.StoreCode
        Get
            Return Print_StoreCode
        End Get
        Set(ByVal value As Integer)
            Print_StoreCode = value
        End Set
    End Property

    Public Property TerminalNumber() As Integer Implements Fennoren.Shopaid.Interfaces.IBillPrint.TerminalNumber
        Get
            Return Print_TerminalNumber
        End Get
        Set(ByVal value As Integer)
            Print_TerminalNumber = value
        End Set
    End Property

    Public Property TransactionDate() As Date Implements Fennoren.Shopaid.Interfaces.IBillPrint.TransactionDate
        Get
            Return Print_TransactionDate
        End Get
        Set(ByVal value As Date)
            Print_TransactionDate = value
        End Set
    End Property

    Public Property TransactionNumber() As Integer Implements Fennoren.Shopaid.Interfaces.IBillPrint.TransactionNumber
        Get
            Return Print_TransactionNumber
        End Get
        Set(ByVal value As Integer)
            Print_TransactionNumber = value
        End Set
    End Property

    Public Property TransactionSeries() As String Implements Fennoren.Shopaid.Interfaces.IBillPrint.TransactionSeries
        Get
            Return Print_TransactionSeries
        End Get
        Set(ByVal value As String)
            Print_TransactionSeries = value
        End Set
    End Property

    Public Property Type() As String Implements Fennoren.Shopaid.Interfaces.IBillPrint.Type
        Get
            Return Print_Type
        End Get
        Set(ByVal value As String)
            Print_Type = value
        End Set
    End Property

    ''' <summary>
    ''' Fetches all the data first, then writes the file only when neither the header nor the detail
    ''' lookup returns the "No Record Found" marker. A missing XML marker, a missing attribute or an
    ''' unparsable number all end in the Catch block, so they surface as the returned string rather
    ''' than as an exception. Before each part, errorState is set to name the stage, so the message
    ''' shows where the run stopped.
    ''' </summary>
    Public Function CreatePrint() As Object Implements Fennoren.Shopaid.Interfaces.IBillPrint.CreatePrint

        Dim errorState As String = Nothing
        Dim header, detail As String
        Dim xmlBillHeaderDoc, xmlbillDetailsDoc As Xml.XmlDocument
        ' Separator written above and below the item table and between the footer sections.
        Dim FullLine As String = "----------------------------------------------------------------------------------------------------------------------------------------"
        Dim SaleNodeList As XmlNodeList
        Dim oneNode, HeaderNode As XmlNode
        ' Centring width: each centred line is padded on the left to half of 137 plus half its own
        ' length.
        Dim totalWidth As Integer = 137
        Dim fs As FileStream = Nothing
        Dim sw As StreamWriter = Nothing
        Dim printstr As String
        ' Running sum of each product's TransAmount. It feeds the grand total, the amount in words
        ' and the acknowledgement's net value.
        Dim grandTotal As Double = 0
        Dim reportPrecision As String
        Dim quantityPrecision As String
        Dim storeXml, customerXml As String
        Dim xmlStoreDoc, xmlCustomerDoc As XmlDocument
        Dim storeNode, customerNode As XmlNode
        ' Store name plus store address, kept to head the acknowledgement section at the bottom.
        Dim firstmarginTitle As String

        Try
            ' errorState stays OpeningConnection through the header and detail fetches as well,
            ' because it next changes at the store lookup.
            errorState = "OpeningConnection"
            Con = Helper.GetConnection()
            Con.Open()

            '------------Params Add
            ParamTable = New Hashtable
            ParamTable.Add("BDate", Print_TransactionDate.ToString("yyyy-MM-dd"))
            ParamTable.Add("BNumber", Print_TransactionNumber)
            ParamTable.Add("BSeries", Print_TransactionSeries)
            ParamTable.Add("SCode", Print_StoreCode)
            '--------------------------------
            header = BillPrintHelper.GetBillCopyHeader4Print(Con, ParamTable, 2)
            ' Both strings are compared with "No Record Found" further down; any other value is
            ' later parsed as XML.
            detail = BillPrintHelper.GetBillCopyDetail4Print(Con, ParamTable, 2)
            '-----------------------Store Details
            errorState = "Store Details"
            ' The store details come back as an XML string. The substring test below is the only
            ' check before parsing, and if the marker is missing the whole print is aborted.
            storeXml = Helper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", Print_StoreCode)
            ' Quantity precision comes from a store option and is turned into a Format pattern. It
            ' is kept separate from the money precision, which is taken from the store record.
            quantityPrecision = Helper.GetPrecision4FormatFnc(Helper.GetOptionValue4ParamKey("Precision4Quantity", Print_StoreCode, Con, Nothing))
            If storeXml.Contains("<StoreDetails>") Then
                xmlStoreDoc = New Xml.XmlDocument
                xmlStoreDoc.LoadXml(storeXml)
            Else
                Throw New System.ApplicationException("Store Details not found exception - ssp_GetStoreDetails4PrintOut")
            End If

            ' If either lookup returns the no-record marker, no file is created and none of the
            ' printing below runs.
            If header <> "No Record Found" And detail <> "No Record Found" Then
                errorState = "Creating File"
                ' Builds the file name from the folder, series and number; for example, folder
                ' out, series A and number 15 give out\A15.txt. The name is stored back into the
                ' field, so FilePath now returns it.
                Print_FilePath = FilePath & "\" & Print_TransactionSeries & Print_TransactionNumber & ".txt"
                ' FileMode.Create replaces an existing file of the same name, so printing the same
                ' bill again overwrites the earlier copy.
                fs = New FileStream(FilePath, FileMode.Create, FileAccess.Write, FileShare.Write)
                sw = New StreamWriter(fs)

                storeNode = xmlStoreDoc.SelectSingleNode("//StoreDetails/Store")

                ' The banner uses the first non-empty value among StoreBrandName, SetUpName and
                ' StoreName. The centring pad is a Double converted to Integer with banker's
                ' rounding: for a 20-character name, 68.5 + 10 = 78.5 rounds to 78, which gives 58
                ' leading spaces.
                If Not (storeNode.Attributes("StoreBrandName") Is Nothing OrElse storeNode.Attributes("StoreBrandName").Value = "") Then
                    printstr = storeNode.Attributes("StoreBrandName").Value
                    sw.WriteLine(printstr.PadLeft((totalWidth / 2) + (printstr.Length / 2)))
                ElseIf Not (storeNode.Attributes("SetUpName") Is Nothing OrElse storeNode.Attributes("SetUpName").Value = "") Then
                    printstr = storeNode.Attributes("SetUpName").Value
                    sw.WriteLine(printstr.PadLeft((totalWidth / 2) + (printstr.Length / 2)))
                Else
                    printstr = storeNode.Attributes("StoreName").Value
                    sw.WriteLine(printstr.PadLeft((totalWidth / 2) + (printstr.Length / 2)))
                End If

                ' Keeps the banner text for the acknowledgement heading; the address is appended
                ' after eight spaces further down.
                firstmarginTitle = printstr

                printstr = ""

                ' Each address part ends with a comma and the city with a space, so a full record
                ' reads like Line1,Line2,Line3,City Pincode. A missing part simply drops out.
                If Not (storeNode.Attributes("Address1") Is Nothing OrElse storeNode.Attributes("Address1").Value = "") Then
                    printstr &= storeNode.Attributes("Address1").Value & ","
                End If
                If Not (storeNode.Attributes("Address2") Is Nothing OrElse storeNode.Attributes("Address2").Value = "") Then
                    printstr &= storeNode.Attributes("Address2").Value & ","
                End If
                If Not (storeNode.Attributes("Address3") Is Nothing OrElse storeNode.Attributes("Address3").Value = "") Then
                    printstr &= storeNode.Attributes("Address3").Value & ","
                End If
                If Not (storeNode.Attributes("CityName") Is Nothing OrElse storeNode.Attributes("CityName").Value = "") Then
                    printstr &= storeNode.Attributes("CityName").Value & " "
                End If
                If Not (storeNode.Attributes("Pincode") Is Nothing OrElse storeNode.Attributes("Pincode").Value = "") Then
                    printstr &= storeNode.Attributes("Pincode").Value
                End If

                ' OrElse stops at the first true test, so the comparison with 0 only sees a
                ' non-empty value. That comparison converts the string to a number, so a value of
                ' 0 falls back to two decimals, just as a missing or empty one does.
                If Not (storeNode.Attributes("Precision") Is Nothing OrElse storeNode.Attributes("Precision").Value = "" OrElse storeNode.Attributes("Precision").Value = 0) Then
                    reportPrecision = Helper.GetPrecision4FormatFnc(storeNode.Attributes("Precision").Value)
                Else
                    reportPrecision = Helper.GetPrecision4FormatFnc(2)
                End If

                firstmarginTitle += "        " & printstr

                ' Centred address line, padded the same way as the banner.
                sw.WriteLine(printstr.PadLeft((totalWidth / 2) + (printstr.Length / 2)))

                printstr = ""

                ' The landline is preferred over the mobile number, and only one of them is
                ' printed. TIN and CST follow, each prefixed with its label.
                If Not (storeNode.Attributes("LandLine") Is Nothing OrElse storeNode.Attributes("LandLine").Value = "") Then
                    printstr &= "Ph:" & storeNode.Attributes("LandLine").Value & ","
                ElseIf Not (storeNode.Attributes("Mobile") Is Nothing OrElse storeNode.Attributes("Mobile").Value = "") Then
                    printstr &= "Ph:" & storeNode.Attributes("Mobile").Value & ","
                End If
                If Not (storeNode.Attributes("TINNumber") Is Nothing OrElse storeNode.Attributes("TINNumber").Value = "") Then
                    printstr &= "TIN:" & storeNode.Attributes("TINNumber").Value & ","
                End If
                If Not (storeNode.Attributes("CSTNumber") Is Nothing OrElse storeNode.Attributes("CSTNumber").Value = "") Then
                    printstr &= "CST:" & storeNode.Attributes("CSTNumber").Value
                End If
                sw.WriteLine(printstr.PadLeft((totalWidth / 2) + (printstr.Length / 2)))

                printstr = "FORM 8(WHOLESALE INVOICE)"

                sw.WriteLine(printstr.PadLeft((totalWidth / 2) + (printstr.Length / 2)))
                '-----------------------------Print Header Information
                errorState = "Print Header Information"
                ' The header must contain a BillHeader element. Its attributes supply the customer
                ' code, the bill date and the customer address for both the invoice and the
                ' acknowledgement.
                If header.Contains("<BillHeader") Then
                    xmlBillHeaderDoc = New Xml.XmlDocument
                    xmlBillHeaderDoc.LoadXml(header)
                Else
                    Throw New System.ApplicationException("Bill Header Not found exception  ")
                End If
                HeaderNode = xmlBillHeaderDoc.SelectSingleNode("//BillInfo/BillHeader")
                errorState = "GEt Customer Details 4 CST,Tin"
                ' The customer lookup is keyed on the header's CustomerCode and is used only for
                ' the customer's CST and TIN numbers.
                customerXml = Helper.GetResult4StoredProcedure("ssp_GetCustomerDetails4PrintOut", HeaderNode.Attributes("CustomerCode").Value)
                If customerXml.Contains("<CustomerDetails>") Then
                    xmlCustomerDoc = New Xml.XmlDocument
                    xmlCustomerDoc.LoadXml(customerXml)
                Else
                    Throw New System.ApplicationException("Customer Details not found exception - ssp_GetCustomerDetails4PrintOut")
                End If
                customerNode = xmlCustomerDoc.SelectSingleNode("//CustomerDetails/Customer")
                ' The bill number is padded to 20 columns and followed by 95 spaces, so Date :
                ' starts at column 116 whenever the label fits in 20 characters.
                printstr = "Bill No : " & Print_TransactionSeries & Print_TransactionNumber
                printstr = printstr.PadRight(20)
                printstr &= "".PadLeft(95) & "Date :" & HeaderNode.Attributes("BillDate").Value

                sw.WriteLine(printstr)

                ' From here on, the header variable is reused as a text buffer for the customer
                ' block; the header XML has already been parsed.
                header = ""

                ' Continuation lines are indented 26 spaces, the length of "Customer Name &
                ' Address : ", so each address part lines up under the name. The address is
                ' printed only when a customer name is present.
                If Not (HeaderNode.Attributes("CustomerName") Is Nothing OrElse HeaderNode.Attributes("CustomerName").Value = "") Then

                    header = "Customer Name & Address : " & HeaderNode.Attributes("CustomerName").Value

                    If Not (HeaderNode.Attributes("Address1") Is Nothing OrElse HeaderNode.Attributes("Address1").Value = "") Then
                        header &= vbNewLine & "                          " & HeaderNode.Attributes("Address1").Value
                    End If
                    If Not (HeaderNode.Attributes("Address2") Is Nothing OrElse HeaderNode.Attributes("Address2").Value = "") Then
                        header &= "," & vbNewLine & "                          " & HeaderNode.Attributes("Address2").Value
                    End If
                    If Not (HeaderNode.Attributes("Address3") Is Nothing OrElse HeaderNode.Attributes("Address3").Value = "") Then
                        header &= "," & vbNewLine & "                          " & HeaderNode.Attributes("Address3").Value
                    End If
                    If Not (HeaderNode.Attributes("CACityName") Is Nothing OrElse HeaderNode.Attributes("CACityName").Value = "") Then
                        header &= "," & vbNewLine & "                          " & HeaderNode.Attributes("CACityName").Value & " "
                    End If
                    If Not (HeaderNode.Attributes("CAPincode") Is Nothing OrElse HeaderNode.Attributes("CAPincode").Value = "") Then
                        header &= "-" & HeaderNode.Attributes("CAPincode").Value
                    End If
                End If
                ' Phone and mobile sit outside the name check and are cut to 10 characters, so
                ' they print even for a bill with no customer name.
                If Not (HeaderNode.Attributes("CAPhone") Is Nothing OrElse HeaderNode.Attributes("CAPhone").Value = "") Then
                    header &= vbNewLine & "                          PH :" & Left(HeaderNode.Attributes("CAPhone").Value, 10)
                End If
                If Not (HeaderNode.Attributes("CAMobile") Is Nothing OrElse HeaderNode.Attributes("CAMobile").Value = "") Then
                    header &= ",Mob :" & Left(HeaderNode.Attributes("CAMobile").Value, 10)
                End If
                sw.WriteLine(header)

                header = ""

                ' Writes one line with both numbers, one with just the number that exists, or an
                ' empty line when the customer record has neither.
                If Not (customerNode.Attributes("CSTNumber") Is Nothing OrElse customerNode.Attributes("CSTNumber").Value = "") And Not (customerNode.Attributes("TINNumber") Is Nothing OrElse customerNode.Attributes("TINNumber").Value = "") Then
                    header = "                          CSTNo: " & customerNode.Attributes("CSTNumber").Value + ",TinNo :" + customerNode.Attributes("TINNumber").Value
                ElseIf Not (customerNode.Attributes("CSTNumber") Is Nothing OrElse customerNode.Attributes("CSTNumber").Value = "") Then
                    header = "                          CSTNo: " & customerNode.Attributes("CSTNumber").Value
                ElseIf Not (customerNode.Attributes("TINNumber") Is Nothing OrElse customerNode.Attributes("TINNumber").Value = "") Then
                    header &= "                          TinNo :" + customerNode.Attributes("TINNumber").Value
                End If
                sw.WriteLine(header)
                sw.WriteLine()
                sw.WriteLine(FullLine)

                ' The headings total 135 characters. The product rows below are 136 characters and
                ' use their own widths for the tax columns.
                printstr = "Sno".PadRight(4)
                printstr &= "Code".PadRight(30)
                printstr &= "Item Name".PadRight(27)
                printstr &= "Unit Price".PadLeft(11)
                printstr &= "Qty".PadLeft(10)
                printstr &= "Desc".PadLeft(6)
                printstr &= "Amount".PadLeft(11)
                printstr &= "Tax %".PadLeft(6)
                printstr &= "Out Put Tax".PadLeft(18)
                printstr &= "Total".PadLeft(12)

                sw.WriteLine(printstr)
                sw.WriteLine(FullLine)

                '--------------------------------Printing Bill Details-----------------------------

                errorState = "Printing Bill Details"

                ' The detail XML must contain a Product marker. If it does not, an exception is
                ' thrown after the banner and customer block are already written, and that partial
                ' file stays on disk.
                If detail.Contains("<Product") Then
                    xmlbillDetailsDoc = New Xml.XmlDocument
                    xmlbillDetailsDoc.LoadXml(detail)
                Else
                    Throw New System.ApplicationException("Bill Detail Not found exception  ")
                End If

                SaleNodeList = xmlbillDetailsDoc.SelectNodes("//BillInfo/Product")

                ' Most fields are cut to one less than their column width with Left and then
                ' padded, so neighbouring columns keep a space between them; for example, a
                ' 35-character product code is cut to 29 and padded to 30. Numbers are parsed with
                ' CDbl and formatted with the store precision before the cut; quantity uses its
                ' own precision.
                For Each oneNode In SaleNodeList

                    printstr = oneNode.Attributes("SNo").Value.PadRight(4)
                    printstr &= Left(oneNode.Attributes("AlternateProductCodes").Value, 29).PadRight(30)
                    printstr &= Left(oneNode.Attributes("ProductFullName").Value, 26).PadRight(27)
                    printstr &= Left(Format(CDbl(oneNode.Attributes("Price").Value), reportPrecision), 10).PadLeft(11)
                    printstr &= Left(Format(CDbl(oneNode.Attributes("Quantity").Value), quantityPrecision), 9).PadLeft(10)
                    printstr &= Left(oneNode.Attributes("UnitDescription").Value, 5).PadLeft(6)
                    printstr &= Left(Format(CDbl(oneNode.Attributes("GrossAmount").Value), reportPrecision), 10).PadLeft(11) & " "
                    ' Tax is printed as stored, left-aligned in 16 columns after the space that
                    ' follows Amount.
                    printstr &= Left(oneNode.Attributes("Tax").Value, 15).PadRight(16)
                    printstr &= Left(Format(CDbl(oneNode.Attributes("TaxAmount").Value), reportPrecision), 7).PadLeft(7)
                    printstr &= Left(Format(CDbl(oneNode.Attributes("TransAmount").Value), reportPrecision), 12).PadLeft(13)

                    ' Adds the raw TransAmount string converted to Double, not the formatted
                    ' value, so the grand total is the unrounded sum of the rows.
                    grandTotal += oneNode.Attributes("TransAmount").Value
                    sw.WriteLine(printstr)

                Next
                sw.WriteLine(FullLine)
                ' Cut to 109 and padded to 110. With "Grand Total:" (12) and the 14-wide
                ' amount, the line is 110 + 12 + 14 = 136 columns, as wide as FullLine.
                printstr = Left("In Words:" & Helper.AmountInWords(grandTotal), totalWidth - 28).PadRight(totalWidth - 27)
                ' The grand total is formatted with the store precision and right-aligned in 14
                ' columns.
                printstr &= "Grand Total:" & Format(grandTotal, reportPrecision).PadLeft(14)
                sw.WriteLine(printstr)
                sw.WriteLine(FullLine)
                ' Pads to 110 characters so the signature labels start at column 111, under the
                ' Grand Total label.
                printstr = "Cashier".PadRight(totalWidth - 27) & "For Jalnolor Impex Pvt Ltd"
                sw.WriteLine(printstr)
                sw.WriteLine()
                sw.WriteLine()
                printstr = " ".PadRight(totalWidth - 27) & "Authorised Signatory"
                sw.WriteLine(printstr)
                sw.WriteLine("Decalaration (To be furnished by the seller)")
                sw.WriteLine("Certified that all the particulars shown in the above tax invoice are true and correct and that my/Our registration under KVAT Act 2003 ")
                sw.WriteLine("is valid as on the date of this bill")
                ' Chr(27) is the ESC control character. The line is wrapped in the printer control
                ' sequences ESC G before the text and ESC H after it, and these bytes go into the
                ' file as written.
                sw.WriteLine(Chr(27) & "GALL DISPUTES ARE SUBJECT TO CALICUT JURISDICTION ONLY" & Chr(27) & "H")
                sw.WriteLine()
                sw.WriteLine(FullLine)
                sw.WriteLine("(Acknowledgement Part)")
                sw.WriteLine(FullLine)
                ' The acknowledgement heading reuses the banner and store address, cut to 132
                ' characters.
                sw.WriteLine(Left(firstmarginTitle, totalWidth - 5))
                ' Each dash rule is (137 / 2) - 15 = 53.5 characters, which banker's rounding
                ' turns into 54.
                sw.WriteLine("".PadLeft((totalWidth / 2) - 15, "-"))
                sw.WriteLine()
                sw.WriteLine("".PadLeft((totalWidth / 2) - 15, "-"))
                ' The right-hand labels start at column 69, because the left part is padded to 137
                ' / 2 = 68.5, which rounds to 68.
                printstr = "To,".PadRight(totalWidth / 2) & "Inv No          : " & Print_TransactionSeries & Print_TransactionNumber
                sw.WriteLine(printstr)
                ' Each acknowledgement row pairs one customer field on the left, prefixed by two
                ' spaces and cut to 40 characters, with one label on the right. When the field is
                ' missing, the left side stays blank but the label still prints.
                If Not (HeaderNode.Attributes("CustomerName") Is Nothing OrElse HeaderNode.Attributes("CustomerName").Value = "") Then
                    printstr = Left("  " & HeaderNode.Attributes("CustomerName").Value & ",", 40).PadRight(totalWidth / 2) & "Date            : " & HeaderNode.Attributes("BillDate").Value
                Else
                    printstr = " ".PadRight(totalWidth / 2) & "Date            : " & HeaderNode.Attributes("BillDate").Value
                End If
                sw.WriteLine(printstr)
                If Not (HeaderNode.Attributes("Address1") Is Nothing OrElse HeaderNode.Attributes("Address1").Value = "") Then
                    printstr = Left("  " & HeaderNode.Attributes("Address1").Value & ",", 40).PadRight(totalWidth / 2) & "Net Value       : " & Format(grandTotal, reportPrecision)
                Else
                    printstr = "".PadRight(totalWidth / 2) & "Net Value       : " & Format(grandTotal, reportPrecision)
                End If
                sw.WriteLine(printstr)
                If Not (HeaderNode.Attributes("Address2") Is Nothing OrElse HeaderNode.Attributes("Address2").Value = "") Then
                    printstr = Left("  " & HeaderNode.Attributes("Address2").Value & ",", 40).PadRight(totalWidth / 2) & "Goods Received in Good Condition by : "
                Else
                    printstr = "".PadRight(totalWidth / 2) & "Goods Received in Good Condition by : "
                End If
                sw.WriteLine(printstr)
                If Not (HeaderNode.Attributes("Address3") Is Nothing OrElse HeaderNode.Attributes("Address3").Value = "") Then
                    printstr = Left("  " & HeaderNode.Attributes("Address3").Value & ",", 40).PadRight(totalWidth / 2) & "Payment details : "
                Else
                    printstr = "".PadRight(totalWidth / 2) & "Payment details : "
                End If
                sw.WriteLine(printstr)
                ' City and pincode share one line, joined by " - ". When there is no city, the
                ' pincode is not shown here even if it is present.
                If Not (HeaderNode.Attributes("CACityName") Is Nothing OrElse HeaderNode.Attributes("CACityName").Value = "") Then
                    If Not (HeaderNode.Attributes("CAPincode") Is Nothing OrElse HeaderNode.Attributes("CAPincode").Value = "") Then
                        printstr = Left("  " & HeaderNode.Attributes("CACityName").Value & " - " & HeaderNode.Attributes("CAPincode").Value, 40).PadRight(totalWidth / 2) & "Signature       : "
                    Else
                        printstr = Left("  " & HeaderNode.Attributes("CACityName").Value & ",", 40).PadRight(totalWidth / 2) & "Signature       : "
                    End If

                Else
                    printstr = "".PadRight(totalWidth / 2) & "Signature       : "
                End If
                sw.WriteLine(printstr)
                sw.WriteLine("".PadLeft((totalWidth / 2) - 15, "-"))
                sw.WriteLine(FullLine)
                ' Only a run that reaches this point reports success with "1".
                PrintResult = "1"
            End If

        Catch ex As Exception
            ' The message names the last stage entered; for example, an unparsable Quantity value
            ' ends with Error State :Printing Bill Details.
            PrintResult = ex.Message & " Error State :" & errorState
        Finally
            ' Closing the writer first flushes its buffered text into the stream before the stream
            ' is closed.
            If Not sw Is Nothing Then sw.Close()
            If Not fs Is Nothing Then
                fs.Close()
            End If
            ' The connection is closed on both success and failure; ParamTable is emptied but
            ' kept.
            If Not Con Is Nothing Then
                Con.Close()
            End If
            If Not ParamTable Is Nothing Then
                ParamTable.Clear()
            End If
        End Try
        Return PrintResult

    End Function
End Class
