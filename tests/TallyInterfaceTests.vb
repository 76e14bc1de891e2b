Imports System.Xml.Linq
Imports Cylaza.Mediware.TallySDK
Imports Xunit

Public Class TallyInterfaceTests

    <Fact>
    Public Sub CreateVoucher_SignsEntriesAndWritesTheirAllocations()
        ' The debit is 250.5, split over two bank allocations of 200 and 50.5, and it exactly
        ' balances the credit entry below.
        Dim debit As New VoucherItem With {.AmountType = AmountType.Debit, .Amount = 250.5D, .LedgerName = "Bank & Co"}
        debit.BankAllocationList.Add(New VoucherBankAllocation With {.BankAllocationName = "B1", .BankName = "HDFC", .TransactionType = "Cheque/DD", .InstrumentNo = "9", .InstrumentDate = New Date(2026, 3, 9), .Amount = 200D})
        ' This allocation sets no InstrumentDate, so the XML is expected to carry no
        ' INSTRUMENTDATE value for it.
        debit.BankAllocationList.Add(New VoucherBankAllocation With {.BankAllocationName = "B2", .BankName = "HDFC", .TransactionType = "Cheque/DD", .InstrumentNo = "10", .Amount = 50.5D})
        Dim credit As New VoucherItem With {.AmountType = AmountType.Credit, .Amount = 250.5D, .LedgerName = "Revenue"}
        credit.BillReferenceList.Add(New VoucherBillReference With {.ReferenceType = BillReferenceType.New_Reference, .BillReference = "R1", .Amount = 250.5D})
        ' The narration holds markup characters (<, &, quote) so that parsing it back checks they
        ' were escaped in the XML and survive intact.
        Dim voucher As New Voucher With {.RemoteId = "R1", .VoucherDate = New Date(2026, 3, 10), .VoucherType = VoucherTypes.Journal, .Narration = "Bills <1> & 'two'", .ReferenceNumber = "R1"}
        voucher.VoucherItems.Add(debit)
        voucher.VoucherItems.Add(credit)

        ' The test parses the XML text from TallyXMLstring.
        Dim response = New TallyInterface With {.CompanyName = "Books", .GenerateXMlonly = True}.CreateVoucher(New List(Of Voucher) From {voucher})

        Assert.True(response.Status)
        Dim xml As XElement = XElement.Parse(response.TallyXMLstring)
        Dim v As XElement = xml.Element("BODY").Element("IMPORTDATA").Element("REQUESTDATA").Element("TALLYMESSAGE").Element("VOUCHER")
        Assert.Equal("Journal", v.Attribute("VCHTYPE").Value)
        Assert.Equal("20260310", v.Element("DATE").Value)
        Assert.Equal("Bills <1> & 'two'", v.Element("NARRATION").Value)
        Dim entries = v.Elements("ALLLEDGERENTRIES.LIST").ToList()
        ' Debits are written negated with ISDEEMEDPOSITIVE Yes, so 250.5 becomes -250.5; credits
        ' keep their sign and get No.
        Assert.Equal({"Bank & Co", "Yes", "-250.5"}, {entries(0).Element("LEDGERNAME").Value, entries(0).Element("ISDEEMEDPOSITIVE").Value, entries(0).Element("AMOUNT").Value})
        ' Allocation amounts take their entry's sign. CStr on an absent element gives Nothing,
        ' which concatenates as empty, so the undated allocation reads "|-50.5".
        Assert.Equal({"20260309|-200", "|-50.5"}, entries(0).Elements("BANKALLOCATIONS.LIST").Select(Function(b) CStr(b.Element("INSTRUMENTDATE")) & "|" & b.Element("AMOUNT").Value))
        Assert.Equal({"Revenue", "No", "250.5"}, {entries(1).Element("LEDGERNAME").Value, entries(1).Element("ISDEEMEDPOSITIVE").Value, entries(1).Element("AMOUNT").Value})
        ' Elements() keeps document order, so the join checks each child's value and also the
        ' order reference, type, amount; New_Reference is written as "New Ref".
        Assert.Equal("R1 New Ref 250.5", String.Join(" ", entries(1).Element("BILLALLOCATIONS.LIST").Elements().Select(Function(e) e.Value)))
    End Sub

    <Fact>
    Public Sub CreateVoucher_WithNoXmlToWrite_FailsWithAMessageForAScriptString()
        Dim generate = New TallyInterface With {.GenerateXMlonly = True}.CreateVoucher(New List(Of Voucher))
        ' A default Voucher has no items or settings, so this covers the failing path where
        ' GenerateXMlonly is off.
        Dim send = New TallyInterface().CreateVoucher(New List(Of Voucher) From {New Voucher()})
        For Each response In {generate, send}
            Assert.False(response.Status)
            Assert.NotEmpty(response.FriendlyErrorMessage)
            ' The message must not contain a single quote, so it can be placed in a quoted script
            ' string.
            Assert.DoesNotContain("'", response.FriendlyErrorMessage)
        Next
    End Sub

End Class
