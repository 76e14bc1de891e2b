Imports Cylaza.Mediware.CAS.Domain
Imports Xunit

Public Class LedgerTests

    <Fact>
    Public Sub Listing_KeepsTheTypeAndHospitalWithBothEndsOfTheRange()
        TestData.Seed()
        ' Exactly FIRST then LAST is expected for 10 to 11 March, type OPCash and hospital HBLL,
        ' so rows on both end days must count.
        Dim rows As DataTable = New FAInterfaceBLL().GetOPConsolidateCashBills(New Date(2026, 3, 10), New Date(2026, 3, 11), "OPCash", "HBLL")
        Assert.Equal({"FIRST", "LAST"}, rows.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("UNIQUEID"))))
    End Sub

End Class
