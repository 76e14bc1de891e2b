Imports System.Globalization
Imports System.IO
Imports System.Xml

Namespace Cylaza.Mediware.TallySDK

    ''' <summary>
    ''' Status is True only on CreateVoucher's success path, which also fills TallyXMLstring. Each
    ''' failure sets FriendlyErrorMessage and leaves the XML Nothing.
    ''' </summary>
    Public Class VoucherResponse
        Public Property Status As Boolean
        Public Property TallyXMLstring As String
        Public Property FriendlyErrorMessage As String
    End Class

    ''' <summary>
    ''' Turns vouchers into Tally's XML import envelope for one company. No Tally server is
    ''' contacted from here: the XML is only generated.
    ''' </summary>
    Public Class TallyInterface
        Public Property AuthenticationID As String
        Public Property WebServiceUrl As String
        ''' <summary>
        ''' Copied into the SVCURRENTCOMPANY of every envelope that CreateVoucher writes.
        ''' </summary>
        Public Property CompanyName As String
        ''' <summary>
        ''' CreateVoucher produces XML only when this is True. When it is False, CreateVoucher
        ''' returns the no-server message, whatever the vouchers are.
        ''' </summary>
        Public Property GenerateXMlonly As Boolean

        ''' <summary>
        ''' The companies known to the Tally server: none, as no server is reached.
        ''' </summary>
        Public Function GetAllCompanies() As List(Of String)
            Return New List(Of String)
        End Function

        ''' <summary>
        ''' The checks run in this order, so with GenerateXMlonly False even an empty list gets the
        ''' no-server message. A list that is Nothing throws at vouchers.Count.
        ''' </summary>
        Public Function CreateVoucher(ByVal vouchers As List(Of Voucher)) As VoucherResponse
            If Not GenerateXMlonly Then
                Return New VoucherResponse With {.FriendlyErrorMessage = "No Tally server is set. Only XML generation is available."}
            End If
            If vouchers.Count = 0 Then
                Return New VoucherResponse With {.FriendlyErrorMessage = "There are no vouchers to export for the listed rows."}
            End If

            ' The XML is built in memory. OmitXmlDeclaration keeps out the declaration, which
            ' would otherwise name utf-16, the StringWriter's encoding.
            Dim text As New StringWriter(CultureInfo.InvariantCulture)
            Using xml As XmlWriter = XmlWriter.Create(text, New XmlWriterSettings With {.Indent = True, .OmitXmlDeclaration = True})
                ' The nesting written below is ENVELOPE holding HEADER with TALLYREQUEST, then
                ' BODY, IMPORTDATA, and REQUESTDESC with REPORTNAME and STATICVARIABLES.
                ' REQUESTDATA follows, with one TALLYMESSAGE per voucher in list order.
                xml.WriteStartElement("ENVELOPE")
                xml.WriteStartElement("HEADER")
                xml.WriteElementString("TALLYREQUEST", "Import Data")
                xml.WriteEndElement()
                xml.WriteStartElement("BODY")
                xml.WriteStartElement("IMPORTDATA")
                xml.WriteStartElement("REQUESTDESC")
                xml.WriteElementString("REPORTNAME", "Vouchers")
                xml.WriteStartElement("STATICVARIABLES")
                xml.WriteElementString("SVCURRENTCOMPANY", CompanyName)
                xml.WriteEndElement()
                xml.WriteEndElement()
                xml.WriteStartElement("REQUESTDATA")
                For Each voucher As Voucher In vouchers
                    WriteVoucher(xml, voucher)
                Next
                ' These four calls close REQUESTDATA, IMPORTDATA, BODY and ENVELOPE. The Using
                ' then disposes the writer, which flushes it into text before ToString reads the
                ' result.
                xml.WriteEndElement()
                xml.WriteEndElement()
                xml.WriteEndElement()
                xml.WriteEndElement()
            End Using
            Return New VoucherResponse With {.Status = True, .TallyXMLstring = text.ToString()}
        End Function

        Private Shared Sub WriteVoucher(ByVal xml As XmlWriter, ByVal voucher As Voucher)
            ' Cash is written as Receipt and the other members by their own names, so renaming a
            ' VoucherTypes member changes the VCHTYPE and VOUCHERTYPENAME that are written.
            Dim typeName As String = If(voucher.VoucherType = VoucherTypes.Cash, "Receipt", voucher.VoucherType.ToString())
            xml.WriteStartElement("TALLYMESSAGE")
            xml.WriteStartElement("VOUCHER")
            xml.WriteAttributeString("REMOTEID", voucher.RemoteId)
            xml.WriteAttributeString("VCHTYPE", typeName)
            xml.WriteAttributeString("ACTION", "Create")
            ' DATE is written as yyyyMMdd, so 10 March 2026 becomes 20260310.
            xml.WriteElementString("DATE", TallyDate(voucher.VoucherDate))
            xml.WriteElementString("VOUCHERTYPENAME", typeName)
            xml.WriteElementString("REFERENCE", voucher.ReferenceNumber)
            ' The voucher's NARRATION element is written for every voucher, unlike the per-entry
            ' narration below.
            xml.WriteElementString("NARRATION", voucher.Narration)
            For Each item As VoucherItem In voucher.VoucherItems
                ' Tally takes a debit as a deemed-positive entry with a negative amount.
                Dim debit As Boolean = item.AmountType = AmountType.Debit
                xml.WriteStartElement("ALLLEDGERENTRIES.LIST")
                xml.WriteElementString("LEDGERNAME", item.LedgerName)
                ' A debit of 1500 becomes ISDEEMEDPOSITIVE Yes with AMOUNT -1500; a credit of 1500
                ' becomes No with 1500.
                xml.WriteElementString("ISDEEMEDPOSITIVE", If(debit, "Yes", "No"))
                xml.WriteElementString("AMOUNT", TallyAmount(item.Amount, debit))
                If Not String.IsNullOrEmpty(item.Narration) Then xml.WriteElementString("NARRATION", item.Narration)
                For Each allocation As VoucherBankAllocation In item.BankAllocationList
                    xml.WriteStartElement("BANKALLOCATIONS.LIST")
                    xml.WriteElementString("NAME", allocation.BankAllocationName)
                    xml.WriteElementString("TRANSACTIONTYPE", allocation.TransactionType)
                    xml.WriteElementString("BANKNAME", allocation.BankName)
                    xml.WriteElementString("INSTRUMENTNUMBER", allocation.InstrumentNo)
                    ' INSTRUMENTDATE is left out when the allocation has no date.
                    If allocation.InstrumentDate.HasValue Then xml.WriteElementString("INSTRUMENTDATE", TallyDate(allocation.InstrumentDate.Value))
                    ' Bank and bill allocations take the sign from their own entry's AmountType,
                    ' so an allocation under a debit entry is negated too.
                    xml.WriteElementString("AMOUNT", TallyAmount(allocation.Amount, debit))
                    xml.WriteEndElement()
                Next
                For Each reference As VoucherBillReference In item.BillReferenceList
                    xml.WriteStartElement("BILLALLOCATIONS.LIST")
                    xml.WriteElementString("NAME", reference.BillReference)
                    ' Every bill allocation is written with BILLTYPE "New Ref".
                    xml.WriteElementString("BILLTYPE", "New Ref")
                    xml.WriteElementString("AMOUNT", TallyAmount(reference.Amount, debit))
                    xml.WriteEndElement()
                Next
                ' Closes ALLLEDGERENTRIES.LIST; the two calls after the loop close VOUCHER and
                ' TALLYMESSAGE.
                xml.WriteEndElement()
            Next
            xml.WriteEndElement()
            xml.WriteEndElement()
        End Sub

        Private Shared Function TallyDate(ByVal value As Date) As String
            Return value.ToString("yyyyMMdd", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Invariant culture gives a dot as the decimal separator, and Decimal keeps its scale. A
        ''' debit of 1500.00 is therefore written "-1500.00", and a credit of 12.5 as "12.5".
        ''' </summary>
        Private Shared Function TallyAmount(ByVal amount As Decimal, ByVal debit As Boolean) As String
            Return If(debit, -amount, amount).ToString(CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
