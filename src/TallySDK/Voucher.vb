Namespace Cylaza.Mediware.TallySDK

    ''' <summary>
    ''' Cash is exported with the voucher type name Receipt; Payment and Journal keep their own
    ''' names.
    ''' </summary>
    Public Enum VoucherTypes
        Cash
        Payment
        Journal
    End Enum

    Public Class Voucher
        Public Property RemoteId As String
        Public Property VoucherDate As Date
        Public Property VoucherType As VoucherTypes
        Public Property Narration As String
        Public Property ReferenceNumber As String
        ''' <summary>
        ''' Starts as an empty list.
        ''' </summary>
        Public Property VoucherItems As New List(Of VoucherItem)
    End Class

End Namespace
