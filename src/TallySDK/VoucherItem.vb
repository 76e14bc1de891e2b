Namespace Cylaza.Mediware.TallySDK

    ''' <summary>
    ''' Debit entries are exported as deemed-positive with the amount negated; Credit entries keep
    ''' the sign given.
    ''' </summary>
    Public Enum AmountType
        Debit
        Credit
    End Enum

    ''' <summary>
    ''' One ledger entry of a voucher. Narration is the entry's own, left empty when it is the
    ''' voucher's.
    ''' </summary>
    Public Class VoucherItem
        Public Property AmountType As AmountType
        Public Property Amount As Decimal
        Public Property LedgerName As String
        Public Property Narration As String
        ''' <summary>
        ''' Both lists start empty and WriteVoucher iterates them with no check, so setting either
        ''' to Nothing makes the export throw.
        ''' </summary>
        Public Property BankAllocationList As New List(Of VoucherBankAllocation)
        Public Property BillReferenceList As New List(Of VoucherBillReference)
    End Class

    Public Class VoucherBankAllocation
        Public Property BankAllocationName As String
        Public Property BankName As String
        Public Property TransactionType As String
        Public Property InstrumentNo As String
        ''' <summary>
        ''' Nothing leaves INSTRUMENTDATE out of the written allocation.
        ''' </summary>
        Public Property InstrumentDate As Date?
        Public Property Amount As Decimal
    End Class

    Public Enum BillReferenceType
        New_Reference
    End Enum

    Public Class VoucherBillReference
        Public Property ReferenceType As BillReferenceType
        Public Property BillReference As String
        ''' <summary>
        ''' Written as the AMOUNT of a BILLALLOCATIONS.LIST entry, with BillReference as its NAME,
        ''' signed by the owning item's AmountType.
        ''' </summary>
        Public Property Amount As Decimal
    End Class

End Namespace
