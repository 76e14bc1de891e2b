Imports System.Globalization
Imports System.Net
Imports System.Xml.Linq
Imports Xunit

''' <summary>
''' The page's jobs, through the test site as a browser uses it.
''' </summary>
Public Class SiteTests
    ''' <summary>
    ''' D is 10 March 2026 in the dd/MM/yyyy form of the page's date boxes. It gives the 10032026 in
    ''' the expected file names.
    ''' </summary>
    Private Const D As String = "10/03/2026"

    <Fact>
    Public Sub SignInGate_SendsToSignInThenBackToThePage()
        Dim browser As New Browser()
        Dim response = browser.Get(Browser.Page)
        ' Browser does not follow redirects, so the 302 itself is checked. Case is ignored because
        ' HttpUtility.UrlEncode, which the page uses, writes lower-case escapes such as %2f, while
        ' WebUtility.UrlEncode writes %2F.
        Assert.Equal(HttpStatusCode.Found, response.StatusCode)
        Assert.Equal("/Login.aspx?ReturnUrl=" & WebUtility.UrlEncode(Browser.Page), response.Headers.Location.OriginalString, ignoreCase:=True)

        response = browser.Post(response.Headers.Location.OriginalString, New Dictionary(Of String, String) From {{"HoCode", "HOPEN"}})
        Assert.Equal(HttpStatusCode.Found, response.StatusCode)
        ' EndsWith accepts the Location whether it is the bare path or also carries the scheme and
        ' host.
        Assert.EndsWith(Browser.Page, response.Headers.Location.OriginalString)

        response = browser.Get(Browser.Page)
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        ' Now that the session cookie is held, the page opens with OPCash chosen in the type list.
        Assert.Contains("<option selected=""selected"" value=""OPCash"">", browser.Html)
        Assert.Contains("id=""txtFrmDate""", browser.Html)
    End Sub

    <Fact>
    Public Sub Open_ListsYesterdaysOPCashOfTheDefaultRangeAndTheNewestCompanyFirst()
        Dim browser As New Browser()
        browser.SignIn("HOPEN")
        Dim yesterday As String = Date.Today.AddDays(-1).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
        ' The default range runs from two days before today to yesterday, both written as
        ' dd/MM/yyyy.
        Assert.Equal(Date.Today.AddDays(-2).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture), browser.InputValue("txtFrmDate"))
        Assert.Equal(yesterday, browser.InputValue("txtToDate"))
        Assert.Equal({"New Books", "Old Books"}, browser.Companies().Select(Function(c) c.Value))
        ' HOPEN has a single row in that range, and its narration ends with yesterday's date.
        Assert.Equal({"OPY"}, browser.Rows("hiduniqueslno"))
        Assert.Equal({"OP Y1-Y9 " & yesterday}, browser.Rows("hidNarration"))
    End Sub

    ''' <summary>
    ''' OP Cash is listed with Show Data, every other type by choosing it in the type list, which
    ''' posts the update panel back.
    ''' </summary>
    <Theory>
    <InlineData("OPCash", 4, "OP B101-B180 10/03/2026")>
    <InlineData("OPCredit", 2, "R3 MRN000012345 Asha Star")>
    <InlineData("OPCollection", 2, "R4 A1")>
    <InlineData("IPCash", 2, "R5 IP12 Ravi 10/03/2026")>
    <InlineData("IPCredit", 2, "R6 Mala Star")>
    <InlineData("AdvReceipt", 13, "R7 Anu POS1 AXIS")>
    <InlineData("Pharmacy", 0, Nothing)>
    Public Sub List_ShowsTheRowsOfTheTypeWithTheirNarrationFilled(ByVal type As String, ByVal count As Integer, ByVal narration As String)
        Dim browser As New Browser()
        browser.SignIn("HTYPES")
        ' OPCash is listed by btnSearch and every other type by the type list's own postback. Both
        ' are partial postbacks, so the answer is an UpdatePanel delta.
        browser.PostBack(If(type = "OPCash", "btnSearch", "ddlXMLFileType"), type, D, D, inPanel:=True)
        Assert.Contains("|updatePanel|UpdatePanel1|", browser.Html)
        ' hidSlno appears once per listed row. Pharmacy lists none, so its narration is not
        ' checked.
        Assert.Equal(count, browser.Rows("hidSlno").Count)
        If count > 0 Then Assert.Equal(narration, browser.Rows("hidNarration")(0))
    End Sub

    ''' <summary>
    ''' Each voucher is written as "type: entry; entry", each entry as its ledger and signed
    ''' amount with its bank allocations, bill allocations and own narration.
    ''' </summary>
    <Theory>
    <InlineData("OPCash", "Receipt: Cash -1500; OP Consultation 1500 [bill R1 1500] | Receipt: HDFC Bank -800 [bank Cheque/DD HDFC CHQ1 20260309 -800]; OP Consultation 800 [bill R2 800]")>
    <InlineData("OPCredit", "Journal: Star Health -2000; OP Revenue 2000 [bill N000012345 2000]")>
    <InlineData("OPCollection", "Receipt: HDFC Bank -700 [bank Cheque/DD HDFC NEFT9 -700]; Star Health 700 [bill OCL1 700] (R4 A2)")>
    <InlineData("IPCash", "Receipt: Cash -5000; IP Revenue 5000 [bill IP12 5000]")>
    <InlineData("IPCredit", "Journal: Star Health -9000 [bank Cheque/DD ICICI CHQ7 20260308 -9000]; IP Revenue 9000 [bill IP13 9000]")>
    <InlineData("AdvReceipt", "Receipt: Card Settlement -800 [bank Others AXIS T1 -800]; Patient Advance 500 [bill P1 500]; Patient Advance 300 [bill P2 300] | Receipt: Cash -1000; Patient Advance 1000 [bill P3 1000] | Receipt: Cash -100; Patient Advance 100 [bill P5 100]; Cash -200; Patient Advance 200 [bill P5 200] | Payment: Patient Advance -200; Cash 200 [bill P4 200] | Payment: Cash 150 [bill P6 150]; Patient Advance -150")>
    Public Sub Generate_DownloadsTheListedRowsAsTallyVouchers(ByVal type As String, ByVal vouchers As String)
        Dim browser As New Browser()
        browser.SignIn("HTYPES")
        browser.PostBack(If(type = "OPCash", "btnSearch", "ddlXMLFileType"), type, D, D, inPanel:=True)
        ' This is a full postback carrying the hidden fields that Read kept from the delta. The
        ' answer body is the XML file, which is read into Html and parsed without a declaration.
        Dim response = browser.PostBack("btnXMLGenerate", type, D, D)

        ' The file name is the type, then the date as ddMMyyyy, then _Voucher.xml.
        Assert.Equal("attachment; filename=" & type & "_10032026_Voucher.xml", String.Join(",", response.Content.Headers.GetValues("content-disposition")))
        Dim xml As XElement = XElement.Parse(browser.Html)
        ' PostBack chose the first listed company, whose name must appear as SVCURRENTCOMPANY.
        Assert.Equal("Type Books", xml.Descendants("SVCURRENTCOMPANY").Single().Value)
        ' Each VOUCHER is rendered as its VCHTYPE, a colon, and its entries as Entry renders them,
        ' joined by semicolons. Vouchers are joined by " | ".
        Assert.Equal(vouchers, String.Join(" | ", xml.Descendants("VOUCHER").Select(
            Function(v) v.Attribute("VCHTYPE").Value & ": " & String.Join("; ", v.Elements("ALLLEDGERENTRIES.LIST").Select(AddressOf Entry)))))
    End Sub

    <Fact>
    Public Sub Generate_WithNothingListed_WarnsAndSendsNoFile()
        Dim browser As New Browser()
        browser.SignIn("HEMPTY")
        Dim response = browser.PostBack("btnXMLGenerate", "OPCash", D, D)
        ' With nothing listed, the page answers with HTML, not a file, and shows CreateVoucher's
        ' empty-list message as a warning.
        Assert.Equal("text/html", response.Content.Headers.ContentType.MediaType)
        Assert.Contains("ShowError('Warning','There are no vouchers to export for the listed rows.');", browser.Html)
    End Sub

    <Fact>
    Public Sub Generate_AfterTheNewTypeFailedToList_SendsNoFileOfTheOldTypesRows()
        Dim browser As New Browser()
        browser.SignIn("HFAIL")
        ' One OPCash row is listed first, then switching to OPCredit lists none. Generating must
        ' then answer with HTML rather than a file built from that earlier OPCash row.
        browser.PostBack("btnSearch", "OPCash", D, D, inPanel:=True)
        Assert.Equal(1, browser.Rows("hidSlno").Count)
        browser.PostBack("ddlXMLFileType", "OPCredit", D, D, inPanel:=True)
        Assert.Empty(browser.Rows("hidSlno"))
        Dim response = browser.PostBack("btnXMLGenerate", "OPCredit", D, D)
        Assert.Equal("text/html", response.Content.Headers.ContentType.MediaType)
    End Sub

    ''' <summary>
    ''' Renders an entry as its ledger and amount. Each bank allocation follows in brackets: its
    ''' fields other than NAME and AMOUNT in written order (TRANSACTIONTYPE, BANKNAME,
    ''' INSTRUMENTNUMBER, and INSTRUMENTDATE when present), then its amount. Each bill's NAME and
    ''' amount come next, and any narration of the entry's own comes last, in parentheses.
    ''' </summary>
    Private Shared Function Entry(ByVal e As XElement) As String
        Dim text As String = e.Element("LEDGERNAME").Value & " " & Amount(e)
        For Each bank As XElement In e.Elements("BANKALLOCATIONS.LIST")
            text &= " [bank " & String.Join(" ", bank.Elements().Where(Function(x) x.Name <> "NAME" AndAlso x.Name <> "AMOUNT").Select(Function(x) x.Value)) & " " & Amount(bank) & "]"
        Next
        For Each bill As XElement In e.Elements("BILLALLOCATIONS.LIST")
            ' Every bill allocation must carry BILLTYPE New Ref.
            Assert.Equal("New Ref", bill.Element("BILLTYPE").Value)
            text &= " [bill " & bill.Element("NAME").Value & " " & Amount(bill) & "]"
        Next
        If e.Element("NARRATION") IsNot Nothing Then text &= " (" & e.Element("NARRATION").Value & ")"
        Return text
    End Function

    Private Shared Function Amount(ByVal e As XElement) As String
        ' Normalizes the written amount so the expected strings ignore its scale: "-1500.00"
        ' becomes "-1500" and "12.50" becomes "12.5".
        Return Decimal.Parse(e.Element("AMOUNT").Value, CultureInfo.InvariantCulture).ToString("0.##", CultureInfo.InvariantCulture)
    End Function
End Class
