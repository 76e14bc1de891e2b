' Lists one kind of hospital billing entry for a date range and turns the listed rows into
' accounting vouchers that are sent to the browser as an XML file. FillRepeater loads the rows
' through FAInterfaceBLL, fills each row's NARRATION from a stored template, binds them to
' RptVoucerDetailsNew and keeps the table in ViewState under "_LedgerDetails".
' btnXMLGenerate_ServerClick reads that table back and groups its rows into TallySDK Voucher
' objects with debit and credit items. It hands the list to TallyInterface, and DownloadXml writes
' out the resulting XML. Generation therefore depends on a listing having run first; page load,
' Search and a change of type each run one.
Imports Cylaza.Mediware.CAS.Core
Imports System.Web.UI
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.TallySDK
Imports System.Web.UI.WebControls
Imports System.Configuration

Partial Class FAInterface_TallyXMLGenerator
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared helper for the session check, client scripts, date conversion and logging. Several
    ''' handlers declare a local GenFunction with the same name, which hides this field inside them.
    ''' </summary>
    Dim _genFn As New GenFunction
    ''' <summary>
    ''' Set on every request in Page_Load from the first hospital record's HospitalDecimal,
    ''' converted with Convert.ToDecimal.
    ''' </summary>
    Dim decimalCount As Decimal
    ''' <summary>
    ''' All data for this page is read through this instance: companies, narration templates,
    ''' settings and the rows for each voucher type. ASP.NET creates a new page object for each
    ''' request, so one instance serves only one request.
    ''' </summary>
    Dim _FAInterfaceBLL As New Cylaza.Mediware.CAS.Domain.FAInterfaceBLL
    ''' <summary>
    ''' Runs on every request, first load and postback alike. The hospital lookup and the session
    ''' check come before the postback test, so they run ahead of any button or list handler of the
    ''' same request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        Dim hosdto As New Cylaza.Mediware.CAS.Core.HospitalDto
        Dim _hospBll As New Cylaza.Mediware.CAS.Domain.HospitalBLL
        Dim criteria As New Cylaza.Mediware.CAS.Core.Criteria
        ' Retrieve is called with a new Criteria and the first record is taken. This sits outside
        ' the Try, so an empty result or a failed call raises an error that this handler does not
        ' catch.
        hosdto = _hospBll.Retrieve(criteria)(0)
        decimalCount = Convert.ToDecimal(hosdto.HospitalDecimal)

        ' Every request passes through CheckSession before any data is loaded; FillTallyCompanies
        ' and FillRepeater both read Session("HoCode") afterwards.
        _genFn.CheckSession()

        If Page.IsPostBack = False Then
            Try


                ' Defaults the range to the day before yesterday through yesterday.
                ' InvariantCulture keeps the separator a literal slash whatever the server
                ' culture, so the text matches the dd/MM/yyyy pattern that FillRepeater and
                ' btnXMLGenerate_ServerClick pass to ConvertToDate.
                txtFrmDate.Value = (Date.Now.AddDays(-2)).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                txtToDate.Value = (Date.Now.AddDays(-1)).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                ' Companies are bound before the first listing, so the company list is ready even
                ' when the user generates without searching first.
                FillTallyCompanies()
                DivContentList.Visible = True
                ' The first listing uses the default XML type and the default dates, and it also
                ' stores the table in ViewState, so Generate can work on the initial data straight
                ' away.
                FillRepeater(False)

            Catch ex As Exception
                ' This local helper hides the field of the same name; only the error script below
                ' uses it.
                Dim _genFn As New GenFunction
                ' Errors from the date defaults or the Visible assignment end here and show a
                ' generic error box. FillTallyCompanies and FillRepeater catch their own errors,
                ' so failures inside them do not reach this Catch.
                _genFn.RunScript(Me, "ShowError('Error','Something Wrong Happened ! ');", True)

            End Try
        Else
            ' On each postback the client functions FrDate and ToDate are passed to RunScript
            ' again, so they run once more after the returned page loads; this happens before any
            ' button or list handler of the request.
            _genFn.RunScript(Me, "FrDate();ToDate();", True)

        End If

    End Sub

    ''' <summary>
    ''' Binds the company list for the current session's HoCode, highest TC_ID first. Any failure
    ''' leaves the list unbound and shows nothing to the user. btnXMLGenerate_ServerClick later
    ''' reads the selected item's text as the company name.
    ''' </summary>
    Private Sub FillTallyCompanies()
        Try
            Dim dt As New DataTable
            ' Companies are filtered by the HoCode held in session.
            dt = _FAInterfaceBLL.GetTallyCompanies(Session("HoCode"))
            ' CopyToDataTable throws on an empty row set, so the sort runs only when there are
            ' rows; an empty table is bound as it is and the list stays empty.
            If dt.Rows.Count > 0 Then
                ' Select with an empty filter keeps all rows and sorts them by TC_ID descending.
                ' Example: ids 3, 7 and 5 are listed as 7, 5, 3, so 7 is shown first.
                dt = dt.Select("", "[TC_ID] desc").CopyToDataTable
            End If
            With cmbTallyCompany
                ' The value is TC_ID and the shown text is TCC_COMPANYNAME; generation uses the
                ' text, not the id.
                .DataValueField = "TC_ID"
                .DataTextField = "TCC_COMPANYNAME"
                .DataSource = dt
                .DataBind()
            End With

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Loads the rows for the selected XML type and date range, builds each row's NARRATION from
    ''' the type's template, shows them in RptVoucerDetailsNew and stores the same table in
    ''' ViewState for btnXMLGenerate_ServerClick. Each of the eight types has its own BLL call and
    ''' its own set of placeholders. A type outside those eight leaves both lists empty and does not
    ''' touch ViewState. Any error is logged and clears the stored table.
    ''' </summary>
    Public Sub FillRepeater(ByVal typ As Boolean, Optional ByVal all As String = "", Optional ByVal strKeywd As String = Nothing)
        Try
            Dim dtVoucerDetail As DataTable
            Dim FrmDate, ToDate As DateTime
            Dim FrmDtxt, ToDtxt, ReportType, NarrationTemp, NarrationFinal As String
            Dim dtTemp As DataTable
            Dim rptFDate As String
            Dim rptFDate1 As String
            Dim rptFDate2 As String
            Dim rptFDate3 As String
            Dim rptFDate4 As String
            Dim rptFDate5 As String
            Dim rptFDate6 As String
            Dim rptFDate7 As String


            dtVoucerDetail = New DataTable

            ' The selected value decides both which narration template is fetched and which branch
            ' below loads the rows.
            ReportType = ddlXMLFileType.SelectedValue
            FrmDtxt = txtFrmDate.Value
            ToDtxt = txtToDate.Value
            ' Both text boxes hold dd/MM/yyyy text, as set in Page_Load or typed by the user;
            ' ConvertToDate receives the variable to fill together with the pattern.
            _genFn.ConvertToDate(FrmDtxt, FrmDate, "dd/MM/yyyy")
            _genFn.ConvertToDate(ToDtxt, ToDate, "dd/MM/yyyy")

            NarrationTemp = ""
            ' The template is the first row's TNC_NARRATION for this type; with no row or a null
            ' value the template is empty, and so is every NARRATION built from it.
            dtTemp = _FAInterfaceBLL.GetTallyNarrations(ReportType)
            If dtTemp.Rows.Count > 0 Then
                NarrationTemp = If(Not IsDBNull(dtTemp.Rows(0)("TNC_NARRATION")), dtTemp.Rows(0)("TNC_NARRATION"), "")

            End If

            ' Both lists are emptied before the branch, so a failed load or an unknown type does
            ' not leave the previous type's rows on screen.
            RptVoucherDetails.DataSource = Nothing
            RptVoucherDetails.DataBind()
            RptVoucerDetailsNew.DataSource = Nothing
            RptVoucerDetailsNew.DataBind()

            If ReportType = "OPCash" Then

                dtVoucerDetail.Clear()
                ' These are the rows that btnXMLGenerate_ServerClick later groups by UNIQUEID,
                ' BILDATE and REFNO, one voucher per group.
                dtVoucerDetail = _FAInterfaceBLL.GetOPConsolidateCashBills(FrmDate, ToDate, ReportType, Session("HoCode"))

                ' NARRATION is added as a new writable column to hold the filled template. The
                ' table from the BLL must not already have a column of that name, or Add throws
                ' and the Catch clears the stored table.
                dtVoucerDetail.Columns.Add("NARRATION")
                dtVoucerDetail.Columns("NARRATION").ReadOnly = False

                ' NarrationFinal starts each row as a copy of the template; Replace returns new
                ' strings, so the template itself stays unchanged.
                NarrationFinal = String.Copy(NarrationTemp)
                For Each Row As DataRow In dtVoucerDetail.Rows

                    ' Placeholders are filled from the row. Example: the template "Cash bills
                    ' <FRMBILL> to <TOBILL>" with FRMBIL 1001 and TOBIL 1050 gives "Cash bills
                    ' 1001 to 1050", and a null bill number becomes an empty string. <BILLDATE>
                    ' takes BILDATE written as dd/MM/yyyy.
                    rptFDate = _genFn.GetDateString(Row("BILDATE"), "dd/MM/yyyy")
                    NarrationFinal = NarrationFinal.Replace("<BILLDATE>", rptFDate)
                    NarrationFinal = NarrationFinal.Replace("<FRMBILL>", If(Not IsDBNull(Row("FRMBIL")), Row("FRMBIL"), ""))
                    NarrationFinal = NarrationFinal.Replace("<TOBILL>", If(Not IsDBNull(Row("TOBIL")), Row("TOBIL"), ""))

                    Row("NARRATION") = NarrationFinal
                    ' The working text is reset after each row because, once filled, it has no
                    ' placeholders left; without the reset every later row would repeat the first
                    ' row's values.
                    NarrationFinal = String.Copy(NarrationTemp)

                Next

                ' RptVoucherDetails is hidden and RptVoucerDetailsNew shows the rows, the same way
                ' for all eight types.
                RptVoucherDetails.Visible = False
                RptVoucerDetailsNew.Visible = True
                RptVoucerDetailsNew.DataSource = dtVoucerDetail
                RptVoucerDetailsNew.DataBind()
                ' The table with its NARRATION column is kept in ViewState, so the Generate
                ' postback builds vouchers from exactly the rows that were listed. It travels with
                ' the page, so the page grows with the number of rows.
                Me.ViewState("_LedgerDetails") = dtVoucerDetail

            ElseIf ReportType = "CautionAdvance" Then

                dtVoucerDetail.Clear()
                ' CautionAdvance uses the same three placeholders and the same null handling as
                ' OPCash; only the BLL call differs.
                dtVoucerDetail = _FAInterfaceBLL.GetCautionDepositConsolidated(FrmDate, ToDate, ReportType, Session("HoCode"))

                dtVoucerDetail.Columns.Add("NARRATION")
                dtVoucerDetail.Columns("NARRATION").ReadOnly = False

                NarrationFinal = String.Copy(NarrationTemp)
                For Each Row As DataRow In dtVoucerDetail.Rows

                    rptFDate1 = _genFn.GetDateString(Row("BILDATE"), "dd/MM/yyyy")
                    NarrationFinal = NarrationFinal.Replace("<BILLDATE>", rptFDate1)
                    NarrationFinal = NarrationFinal.Replace("<FRMBILL>", If(Not IsDBNull(Row("FRMBIL")), Row("FRMBIL"), ""))
                    NarrationFinal = NarrationFinal.Replace("<TOBILL>", If(Not IsDBNull(Row("TOBIL")), Row("TOBIL"), ""))

                    Row("NARRATION") = NarrationFinal
                    NarrationFinal = String.Copy(NarrationTemp)

                Next

                RptVoucherDetails.Visible = False
                RptVoucerDetailsNew.Visible = True
                RptVoucerDetailsNew.DataSource = dtVoucerDetail
                RptVoucerDetailsNew.DataBind()
                Me.ViewState("_LedgerDetails") = dtVoucerDetail

            ElseIf ReportType = "AdvReceipt" Then

                dtVoucerDetail.Clear()
                ' AdvReceipt rows feed both the swipe-machine vouchers and the other-receipt
                ' vouchers in btnXMLGenerate_ServerClick, which read SWIPEMACHINENAME, TYP,
                ' PATIENTID, DEBIT and CREDIT from this table.
                dtVoucerDetail = _FAInterfaceBLL.GetAdvanceReceipts(FrmDate, ToDate, ReportType, Session("HoCode"))

                dtVoucerDetail.Columns.Add("NARRATION")
                dtVoucerDetail.Columns("NARRATION").ReadOnly = False

                NarrationFinal = String.Copy(NarrationTemp)
                For Each Row As DataRow In dtVoucerDetail.Rows
                    rptFDate2 = _genFn.GetDateString(Row("BILDATE"), "dd/MM/yyyy")
                    NarrationFinal = NarrationFinal.Replace("<BILLDATE>", rptFDate2)

                    ' Each row must have REFNO, PATIENTID and PATIENTNAME, because CStr of a null
                    ' cell throws; one such row drops the whole listing and logs the error. The
                    ' three fields that follow are null-safe.
                    NarrationFinal = NarrationFinal.Replace("<REFNO>", CStr(Row("REFNO")))
                    NarrationFinal = NarrationFinal.Replace("<PATIENTID>", CStr(Row("PATIENTID")))
                    NarrationFinal = NarrationFinal.Replace("<PATIENTNAME>", CStr(Row("PATIENTNAME")))

                    ' Customer, bank and swipe machine may be null; a null value is replaced
                    ' before the conversion to text, so <INSCUSTOMER>, <BANKNAME> and
                    ' <SWIPEMACHINE> simply drop out of the narration when missing.
                    NarrationFinal = NarrationFinal.Replace("<INSCUSTOMER>", Convert.ToString(If(IsDBNull(Row("CUSTOMERNAME")), "", Row("CUSTOMERNAME"))))
                    NarrationFinal = NarrationFinal.Replace("<BANKNAME>", Convert.ToString(If(IsDBNull(Row("BNAME")), "", Row("BNAME"))))
                    NarrationFinal = NarrationFinal.Replace("<SWIPEMACHINE>", Convert.ToString(If(IsDBNull(Row("SWIPEMACHINENAME")), "", Row("SWIPEMACHINENAME"))))

                    Row("NARRATION") = NarrationFinal
                    NarrationFinal = String.Copy(NarrationTemp)
                Next

                RptVoucherDetails.Visible = False
                RptVoucerDetailsNew.Visible = True
                RptVoucerDetailsNew.DataSource = dtVoucerDetail
                RptVoucerDetailsNew.DataBind()
                Me.ViewState("_LedgerDetails") = dtVoucerDetail

            ElseIf ReportType = "IPCash" Then
                dtVoucerDetail.Clear()
                ' IPCash uses the AdvReceipt placeholder set, except that REFNO is null-safe here;
                ' PATIENTID and PATIENTNAME must still be present.
                dtVoucerDetail = _FAInterfaceBLL.GetIPCashBillToBill(FrmDate, ToDate, ReportType, Session("HoCode"))

                dtVoucerDetail.Columns.Add("NARRATION")
                dtVoucerDetail.Columns("NARRATION").ReadOnly = False

                NarrationFinal = String.Copy(NarrationTemp)

                For Each Row As DataRow In dtVoucerDetail.Rows

                    rptFDate3 = _genFn.GetDateString(Row("BILDATE"), "dd/MM/yyyy")
                    NarrationFinal = NarrationFinal.Replace("<BILLDATE>", rptFDate3)

                    NarrationFinal = NarrationFinal.Replace("<REFNO>", Convert.ToString(If(IsDBNull(Row("REFNO")), "", Row("REFNO"))))
                    NarrationFinal = NarrationFinal.Replace("<PATIENTID>", CStr(Row("PATIENTID")))
                    NarrationFinal = NarrationFinal.Replace("<PATIENTNAME>", CStr(Row("PATIENTNAME")))

                    NarrationFinal = NarrationFinal.Replace("<INSCUSTOMER>", Convert.ToString(If(IsDBNull(Row("CUSTOMERNAME")), "", Row("CUSTOMERNAME"))))
                    NarrationFinal = NarrationFinal.Replace("<BANKNAME>", Convert.ToString(If(IsDBNull(Row("BNAME")), "", Row("BNAME"))))
                    NarrationFinal = NarrationFinal.Replace("<SWIPEMACHINE>", Convert.ToString(If(IsDBNull(Row("SWIPEMACHINENAME")), "", Row("SWIPEMACHINENAME"))))

                    Row("NARRATION") = NarrationFinal
                    NarrationFinal = String.Copy(NarrationTemp)

                Next

                RptVoucherDetails.Visible = False
                RptVoucerDetailsNew.Visible = True
                RptVoucerDetailsNew.DataSource = dtVoucerDetail
                RptVoucerDetailsNew.DataBind()
                Me.ViewState("_LedgerDetails") = dtVoucerDetail

            ElseIf ReportType = "OPCredit" Then
                dtVoucerDetail.Clear()
                ' OPCredit fills the same placeholders with the same null rules as AdvReceipt:
                ' REFNO, PATIENTID and PATIENTNAME are required.
                dtVoucerDetail = _FAInterfaceBLL.GetOPCreditBilltoBill(FrmDate, ToDate, ReportType, Session("HoCode"))

                dtVoucerDetail.Columns.Add("NARRATION")
                dtVoucerDetail.Columns("NARRATION").ReadOnly = False

                NarrationFinal = String.Copy(NarrationTemp)

                For Each Row As DataRow In dtVoucerDetail.Rows

                    rptFDate4 = _genFn.GetDateString(Row("BILDATE"), "dd/MM/yyyy")
                    NarrationFinal = NarrationFinal.Replace("<BILLDATE>", rptFDate4)

                    NarrationFinal = NarrationFinal.Replace("<REFNO>", CStr(Row("REFNO")))
                    NarrationFinal = NarrationFinal.Replace("<PATIENTID>", CStr(Row("PATIENTID")))
                    NarrationFinal = NarrationFinal.Replace("<PATIENTNAME>", CStr(Row("PATIENTNAME")))

                    NarrationFinal = NarrationFinal.Replace("<INSCUSTOMER>", Convert.ToString(If(IsDBNull(Row("CUSTOMERNAME")), "", Row("CUSTOMERNAME"))))
                    NarrationFinal = NarrationFinal.Replace("<BANKNAME>", Convert.ToString(If(IsDBNull(Row("BNAME")), "", Row("BNAME"))))
                    NarrationFinal = NarrationFinal.Replace("<SWIPEMACHINE>", Convert.ToString(If(IsDBNull(Row("SWIPEMACHINENAME")), "", Row("SWIPEMACHINENAME"))))

                    Row("NARRATION") = NarrationFinal
                    NarrationFinal = String.Copy(NarrationTemp)

                Next

                RptVoucherDetails.Visible = False
                RptVoucerDetailsNew.Visible = True
                RptVoucerDetailsNew.DataSource = dtVoucerDetail
                RptVoucerDetailsNew.DataBind()
                Me.ViewState("_LedgerDetails") = dtVoucerDetail

            ElseIf ReportType = "IPCredit" Then
                dtVoucerDetail.Clear()
                ' IPCredit follows OPCredit exactly, with its own BLL call.
                dtVoucerDetail = _FAInterfaceBLL.GetIPCreditBilltoBill(FrmDate, ToDate, ReportType, Session("HoCode"))

                dtVoucerDetail.Columns.Add("NARRATION")
                dtVoucerDetail.Columns("NARRATION").ReadOnly = False

                NarrationFinal = String.Copy(NarrationTemp)

                For Each Row As DataRow In dtVoucerDetail.Rows

                    rptFDate5 = _genFn.GetDateString(Row("BILDATE"), "dd/MM/yyyy")
                    NarrationFinal = NarrationFinal.Replace("<BILLDATE>", rptFDate5)

                    NarrationFinal = NarrationFinal.Replace("<REFNO>", CStr(Row("REFNO")))
                    NarrationFinal = NarrationFinal.Replace("<PATIENTID>", CStr(Row("PATIENTID")))
                    NarrationFinal = NarrationFinal.Replace("<PATIENTNAME>", CStr(Row("PATIENTNAME")))

                    NarrationFinal = NarrationFinal.Replace("<INSCUSTOMER>", Convert.ToString(If(IsDBNull(Row("CUSTOMERNAME")), "", Row("CUSTOMERNAME"))))
                    NarrationFinal = NarrationFinal.Replace("<BANKNAME>", Convert.ToString(If(IsDBNull(Row("BNAME")), "", Row("BNAME"))))
                    NarrationFinal = NarrationFinal.Replace("<SWIPEMACHINE>", Convert.ToString(If(IsDBNull(Row("SWIPEMACHINENAME")), "", Row("SWIPEMACHINENAME"))))

                    Row("NARRATION") = NarrationFinal
                    NarrationFinal = String.Copy(NarrationTemp)

                Next

                RptVoucherDetails.Visible = False
                RptVoucerDetailsNew.Visible = True
                RptVoucerDetailsNew.DataSource = dtVoucerDetail
                RptVoucerDetailsNew.DataBind()
                Me.ViewState("_LedgerDetails") = dtVoucerDetail

            ElseIf ReportType = "OPCollection" Then
                dtVoucerDetail.Clear()
                ' OPCollection also fills <ACTBILLNO>, and only REFNO is required, since the
                ' patient fields are null-safe here. Each row's narration takes that row's own
                ' bill and patient values, so rows of one receipt can end with different
                ' narrations; generation uses that difference to give items their own narration.
                dtVoucerDetail = _FAInterfaceBLL.GetOPCreditCollectionBtB(FrmDate, ToDate, ReportType, Session("HoCode"))

                dtVoucerDetail.Columns.Add("NARRATION")
                dtVoucerDetail.Columns("NARRATION").ReadOnly = False

                NarrationFinal = String.Copy(NarrationTemp)

                For Each Row As DataRow In dtVoucerDetail.Rows
                    rptFDate6 = _genFn.GetDateString(Row("BILDATE"), "dd/MM/yyyy")
                    NarrationFinal = NarrationFinal.Replace("<BILLDATE>", rptFDate6)

                    NarrationFinal = NarrationFinal.Replace("<REFNO>", CStr(Row("REFNO")))

                    NarrationFinal = NarrationFinal.Replace("<INSCUSTOMER>", Convert.ToString(If(IsDBNull(Row("CUSTOMERNAME")), "", Row("CUSTOMERNAME"))))
                    NarrationFinal = NarrationFinal.Replace("<BANKNAME>", Convert.ToString(If(IsDBNull(Row("BNAME")), "", Row("BNAME"))))
                    NarrationFinal = NarrationFinal.Replace("<PATIENTID>", Convert.ToString(If(IsDBNull(Row("PATIENTID")), "", Row("PATIENTID"))))
                    NarrationFinal = NarrationFinal.Replace("<PATIENTNAME>", Convert.ToString(If(IsDBNull(Row("PATIENTNAME")), "", Row("PATIENTNAME"))))
                    NarrationFinal = NarrationFinal.Replace("<ACTBILLNO>", Convert.ToString(If(IsDBNull(Row("ACTBILLNO")), "", Row("ACTBILLNO"))))

                    Row("NARRATION") = NarrationFinal
                    NarrationFinal = String.Copy(NarrationTemp)

                Next

                RptVoucherDetails.Visible = False
                RptVoucerDetailsNew.Visible = True
                RptVoucerDetailsNew.DataSource = dtVoucerDetail
                RptVoucerDetailsNew.DataBind()
                Me.ViewState("_LedgerDetails") = dtVoucerDetail

            ElseIf ReportType = "IPCollection" Then
                dtVoucerDetail.Clear()
                ' IPCollection uses the OPCollection placeholders and null rules with its own BLL
                ' call.
                dtVoucerDetail = _FAInterfaceBLL.GetIPCreditCollectionBtB(FrmDate, ToDate, ReportType, Session("HoCode"))

                dtVoucerDetail.Columns.Add("NARRATION")
                dtVoucerDetail.Columns("NARRATION").ReadOnly = False

                NarrationFinal = String.Copy(NarrationTemp)

                For Each Row As DataRow In dtVoucerDetail.Rows
                    rptFDate7 = _genFn.GetDateString(Row("BILDATE"), "dd/MM/yyyy")
                    NarrationFinal = NarrationFinal.Replace("<BILLDATE>", rptFDate7)

                    NarrationFinal = NarrationFinal.Replace("<REFNO>", CStr(Row("REFNO")))

                    NarrationFinal = NarrationFinal.Replace("<INSCUSTOMER>", Convert.ToString(If(IsDBNull(Row("CUSTOMERNAME")), "", Row("CUSTOMERNAME"))))
                    NarrationFinal = NarrationFinal.Replace("<BANKNAME>", Convert.ToString(If(IsDBNull(Row("BNAME")), "", Row("BNAME"))))
                    NarrationFinal = NarrationFinal.Replace("<PATIENTID>", Convert.ToString(If(IsDBNull(Row("PATIENTID")), "", Row("PATIENTID"))))
                    NarrationFinal = NarrationFinal.Replace("<PATIENTNAME>", Convert.ToString(If(IsDBNull(Row("PATIENTNAME")), "", Row("PATIENTNAME"))))
                    NarrationFinal = NarrationFinal.Replace("<ACTBILLNO>", Convert.ToString(If(IsDBNull(Row("ACTBILLNO")), "", Row("ACTBILLNO"))))

                    Row("NARRATION") = NarrationFinal
                    NarrationFinal = String.Copy(NarrationTemp)

                Next

                RptVoucherDetails.Visible = False
                RptVoucerDetailsNew.Visible = True
                RptVoucerDetailsNew.DataSource = dtVoucerDetail
                RptVoucerDetailsNew.DataBind()
                Me.ViewState("_LedgerDetails") = dtVoucerDetail


            End If

        Catch ex As Exception
            Dim _genFn As New GenFunction
            ' Errors are only logged, and the user sees an empty list without a message. The kept
            ' table is dropped, so generation never exports the previous type's rows.
            Me.ViewState("_LedgerDetails") = Nothing
            ' The log entry names this method, the message and the requested URL, and passes the
            ' exception itself.
            _genFn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Search reloads the listing with the current type and dates and replaces the table kept in
    ''' ViewState; a new date range reaches generation only this way or through a type change.
    ''' </summary>
    Protected Sub btnSearch_ServerClick(sender As Object, e As System.EventArgs) Handles btnSearch.ServerClick
        Try
            FillRepeater(True)
        Catch ex As Exception
            Dim _genFn As New GenFunction
            _genFn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try


    End Sub

    ''' <summary>
    ''' Builds vouchers from the table that the last listing kept in ViewState, branching on the
    ''' type currently selected, and sends the SDK's XML as a download. Settings are read first: the
    ''' patient-id length, the voucher type name and the five ledger names from GetTallySettings.
    ''' One branch per type then groups rows into vouchers. A successful response ends the request
    ''' through DownloadXml; a failed one shows its friendly message. The stored rows decide what is
    ''' exported, and the from-date only names the file.
    ''' </summary>
    Protected Sub btnXMLGenerate_ServerClick(sender As Object, e As System.EventArgs) Handles btnXMLGenerate.ServerClick

        Dim _genFn As New GenFunction
        Dim VoucherList As New List(Of Cylaza.Mediware.TallySDK.Voucher)
        Dim tallyInterface As New Cylaza.Mediware.TallySDK.TallyInterface
        ' This call runs as the handler starts, before the Try, so a failure here is not logged by
        ' the handler's Catch.
        Dim companyResponse As List(Of String) = tallyInterface.GetAllCompanies()
        Dim response As VoucherResponse
        Dim replacementLeadingCount As Integer
        Dim filename As String
        Dim strFrmDate, strToDate As String
        Dim dtTemp As DataTable
        Dim dr() As DataRow
        Dim FrmDate, ToDate As DateTime
        Dim CashAccount, AdvanceAccount, WriteOffAccount, CautionDepositAccount, DiscountAccount As String
        Dim TallyVocherTypeName As String


        Try

            tallyInterface.AuthenticationID = "YOUR_TALLY_AUTHENTICATION_ID"
            tallyInterface.WebServiceUrl = ""

            ' The company is passed by its shown name, trimmed, not by TC_ID. With no company in
            ' the list SelectedItem is Nothing, and the resulting error is only logged, with no
            ' message to the user.
            tallyInterface.CompanyName = Me.cmbTallyCompany.SelectedItem.Text.Trim
            ' With GenerateXMlonly set, the response's TallyXMLstring is what gets written to the
            ' download further down.
            tallyInterface.GenerateXMlonly = True

            ' Credit bill references keep only this many characters from the right of PATIENTID:
            ' ten, unless the TallyPatientIDCharactersFromRight setting exists. Val reads the
            ' setting's leading number, so "6" gives 6, and Right("HOSP00012345", 6) gives
            ' "012345". An id shorter than the count is kept whole, and a non-numeric setting
            ' gives 0.
            replacementLeadingCount = 10
            If IsNothing(ConfigurationManager.AppSettings("TallyPatientIDCharactersFromRight")) Then
                'value missing or key doesn't exist
                replacementLeadingCount = 10
            Else
                replacementLeadingCount = Val(ConfigurationManager.AppSettings("TallyPatientIDCharactersFromRight"))
            End If

            TallyVocherTypeName = "Receipt"

            ' A TallyVocherTypeName setting, when present, replaces the "Receipt" default;
            ' IsNothing catches only a missing key, so a key with an empty value is kept as it is.
            TallyVocherTypeName = ConfigurationManager.AppSettings("TallyVocherTypeName")
            If IsNothing(TallyVocherTypeName) Then
                'value missing or key doesn't exist
                TallyVocherTypeName = "Receipt"
            End If


            ' Each settings row maps a TSC_PARAMID to a ledger name in CACC_DESC. Debit lines on
            ' any of the five ledgers found here get no bank allocation; a parameter with no row
            ' leaves its name blank.
            dtTemp = _FAInterfaceBLL.GetTallySettings()

            CashAccount = ""
            AdvanceAccount = ""
            CautionDepositAccount = ""
            DiscountAccount = ""
            WriteOffAccount = ""

            If dtTemp.Rows.Count > 0 Then
                ' If a parameter appears in more than one row, only the first one is used.
                dr = dtTemp.Select("[TSC_PARAMID]='TALLY_CASH'", "")
                If dr.Count > 0 Then CashAccount = dr(0)("CACC_DESC")

                dr = dtTemp.Select("[TSC_PARAMID]='TALLY_ADVANCE'", "")
                If dr.Count > 0 Then AdvanceAccount = dr(0)("CACC_DESC")

                dr = dtTemp.Select("[TSC_PARAMID]='TALLY_DISCOUNT'", "")
                If dr.Count > 0 Then DiscountAccount = dr(0)("CACC_DESC")

                dr = dtTemp.Select("[TSC_PARAMID]='TALLY_CAUTIONDEPOSIT'", "")
                If dr.Count > 0 Then CautionDepositAccount = dr(0)("CACC_DESC")

                dr = dtTemp.Select("[TSC_PARAMID]='TALLY_WRITEOFF'", "")
                If dr.Count > 0 Then WriteOffAccount = dr(0)("CACC_DESC")
            End If


            ' OPCash makes one voucher per distinct UNIQUEID, BILDATE and REFNO, with one item per
            ' row of that UNIQUEID. CautionAdvance, IPCash, OPCredit, IPCredit and the two
            ' collection types follow this shape, with the changes noted in their branches.
            If Me.ddlXMLFileType.SelectedValue = "OPCash" Then

                ' This is the table stored by FillRepeater for the same type. If no listing has
                ' run in this page's life, or the last one failed, ViewState holds nothing for
                ' this key.
                Dim dtInput As DataTable = ViewState("_LedgerDetails")
                Dim dvInput As DataView
                Dim dtInputUnique As DataTable
                Dim drVoucherMaster, drVoucherData As DataRow
                Dim objVoucher As Cylaza.Mediware.TallySDK.Voucher
                Dim objVoucherItem As Cylaza.Mediware.TallySDK.VoucherItem
                Dim strVDate As String
                Dim dblDebitAmount, dblCreditAmount As Decimal
                Dim strNarration, strAccountName As Object
                Dim CashAllocation As Cylaza.Mediware.TallySDK.VoucherBankAllocation
                Dim BillReference As Cylaza.Mediware.TallySDK.VoucherBillReference
                Dim VDate As DateTime

                dvInput = New DataView(dtInput)
                ' ToTable(True, ...) keeps one row per distinct combination of the three columns.
                ' Example: rows (U1, d, R1), (U1, d, R1) and (U2, d, null) give two masters, U1
                ' and U2.
                dtInputUnique = dvInput.ToTable(True, "UNIQUEID", "BILDATE", "REFNO")

                For Each drVoucherMaster In dtInputUnique.Rows
                    objVoucher = New Cylaza.Mediware.TallySDK.Voucher
                    dblDebitAmount = 0
                    dblCreditAmount = 0

                    ' BILDATE is written as dd/MM/yyyy and parsed back, so the voucher date
                    ' carries the bill's day without its time of day.
                    strVDate = _genFn.GetDateString(drVoucherMaster("BILDATE"), "dd/MM/yyyy")
                    _genFn.ConvertToDate(strVDate, VDate, "dd/MM/yyyy")
                    ' Narration and first ledger come from the first row of this UNIQUEID. The
                    ' Select always finds a row, because the master row was taken from the same
                    ' table.
                    strNarration = dtInput.Select("[UNIQUEID]='" & drVoucherMaster("UNIQUEID") & "'", "").FirstOrDefault.Item("NARRATION")
                    strAccountName = dtInput.Select("[UNIQUEID]='" & drVoucherMaster("UNIQUEID") & "'", "").FirstOrDefault.Item("ACCOUNTNAME")

                    With objVoucher
                        ' A null REFNO falls back to UNIQUEID, both for RemoteId and for
                        ' ReferenceNumber.
                        .RemoteId = If(IsDBNull(drVoucherMaster("REFNO")), drVoucherMaster("UNIQUEID"), drVoucherMaster("REFNO"))
                        .VoucherDate = VDate

                        ' Both branches set Cash, so every OPCash voucher has the Cash type
                        ' whatever the first row's ledger.
                        If strAccountName = CashAccount Then
                            .VoucherType = Cylaza.Mediware.TallySDK.VoucherTypes.Cash
                        Else
                            .VoucherType = Cylaza.Mediware.TallySDK.VoucherTypes.Cash
                        End If

                        .Narration = If(Not IsDBNull(strNarration), strNarration, "")
                        .ReferenceNumber = If(IsDBNull(drVoucherMaster("REFNO")), drVoucherMaster("UNIQUEID"), drVoucherMaster("REFNO"))

                    End With

                    ' The lines are all rows with this UNIQUEID, whatever their BILDATE or REFNO,
                    ' in table order.
                    For Each drVoucherData In dtInput.Select("[UNIQUEID]='" & drVoucherMaster("UNIQUEID") & "'", "")
                        objVoucherItem = New Cylaza.Mediware.TallySDK.VoucherItem

                        ' Val reads each amount as a number, so a text cell such as "250.50" gives
                        ' 250.5; an amount of zero or less adds no debit or credit details.
                        dblDebitAmount = Val(drVoucherData("DEBIT"))
                        dblCreditAmount = Val(drVoucherData("CREDIT"))

                        '----------------Debit
                        If dblDebitAmount > 0 Then
                            With objVoucherItem
                                .AmountType = Cylaza.Mediware.TallySDK.AmountType.Debit
                                .Amount = dblDebitAmount
                                .LedgerName = drVoucherData("ACCOUNTNAME")
                                ' A debit gets a bank allocation only when its ledger is none of
                                ' the five configured ones. And is used rather than AndAlso, so
                                ' every comparison is evaluated, with the same result.
                                If drVoucherData("ACCOUNTNAME") <> CashAccount And drVoucherData("ACCOUNTNAME") <> AdvanceAccount And drVoucherData("ACCOUNTNAME") <> CautionDepositAccount And drVoucherData("ACCOUNTNAME") <> DiscountAccount And drVoucherData("ACCOUNTNAME") <> WriteOffAccount Then

                                    With .BankAllocationList
                                        CashAllocation = New Cylaza.Mediware.TallySDK.VoucherBankAllocation
                                        With CashAllocation
                                            ' The allocation name is the current time as
                                            ' ddMMyyyyhhmmss followed by the next Rnd value, a
                                            ' fraction such as 0.7055475, so two allocations made
                                            ' in the same second still get different names unless
                                            ' Rnd repeats.
                                            .BankAllocationName = DateTime.Now.ToString("ddMMyyyyhhmmss") & Rnd(1500)
                                            .BankName = If(Not IsDBNull(drVoucherData("BNAME")), drVoucherData("BNAME"), "")
                                            .TransactionType = "Cheque/DD"
                                            .InstrumentNo = If(Not IsDBNull(drVoucherData("INSTRUMENTNO")), drVoucherData("INSTRUMENTNO"), "")
                                            ' A null instrument date is passed as Nothing, while a
                                            ' null bank name or instrument number becomes an empty
                                            ' string.
                                            .InstrumentDate = If(Not IsDBNull(drVoucherData("INSTRUMENTDATE")), drVoucherData("INSTRUMENTDATE"), Nothing)
                                            .Amount = dblDebitAmount
                                        End With
                                        .Add(CashAllocation)
                                    End With

                                End If
                            End With
                        End If

                        '--------------Credit
                        If dblCreditAmount > 0 Then
                            ' A row with both amounts above zero ends as a credit item: this block
                            ' runs after the debit one and overwrites type, amount and ledger,
                            ' while any bank allocation added above stays on the item.
                            With objVoucherItem
                                .AmountType = Cylaza.Mediware.TallySDK.AmountType.Credit
                                .Amount = dblCreditAmount
                                .LedgerName = drVoucherData("ACCOUNTNAME")
                                With .BillReferenceList
                                    BillReference = New Cylaza.Mediware.TallySDK.VoucherBillReference
                                    With BillReference
                                        .ReferenceType = Cylaza.Mediware.TallySDK.BillReferenceType.New_Reference
                                        ' The bill reference follows the voucher's own reference
                                        ' rule for this row: REFNO, or UNIQUEID when REFNO is
                                        ' null.
                                        .BillReference = If(IsDBNull(drVoucherData("REFNO")), drVoucherData("UNIQUEID"), drVoucherData("REFNO"))
                                        .Amount = dblCreditAmount
                                    End With
                                    .Add(BillReference)
                                End With

                            End With
                        End If

                        ' Every row of the UNIQUEID adds one item here, whichever of the blocks
                        ' above ran.
                        objVoucher.VoucherItems.Add(objVoucherItem)

                    Next

                    ' The voucher is added after all its rows, so VoucherList holds vouchers in
                    ' the order of the distinct masters.
                    VoucherList.Add(objVoucher)

                Next

            ElseIf Me.ddlXMLFileType.SelectedValue = "CautionAdvance" Then

                ' CautionAdvance builds vouchers exactly as OPCash does, from its own stored rows.
                Dim dtInput As DataTable = ViewState("_LedgerDetails")
                Dim dvInput As DataView
                Dim dtInputUnique As DataTable
                Dim drVoucherMaster, drVoucherData As DataRow
                Dim objVoucher As Cylaza.Mediware.TallySDK.Voucher
                Dim objVoucherItem As Cylaza.Mediware.TallySDK.VoucherItem
                Dim strVDate As String
                Dim dblDebitAmount, dblCreditAmount As Decimal
                Dim strNarration, strAccountName As Object
                Dim CashAllocation As Cylaza.Mediware.TallySDK.VoucherBankAllocation
                Dim BillReference As Cylaza.Mediware.TallySDK.VoucherBillReference
                Dim VDate As DateTime

                dvInput = New DataView(dtInput)
                dtInputUnique = dvInput.ToTable(True, "UNIQUEID", "BILDATE", "REFNO")

                For Each drVoucherMaster In dtInputUnique.Rows
                    objVoucher = New Cylaza.Mediware.TallySDK.Voucher
                    dblDebitAmount = 0
                    dblCreditAmount = 0

                    strVDate = _genFn.GetDateString(drVoucherMaster("BILDATE"), "dd/MM/yyyy")
                    _genFn.ConvertToDate(strVDate, VDate, "dd/MM/yyyy")
                    strNarration = dtInput.Select("[UNIQUEID]='" & drVoucherMaster("UNIQUEID") & "'", "").FirstOrDefault.Item("NARRATION")
                    strAccountName = dtInput.Select("[UNIQUEID]='" & drVoucherMaster("UNIQUEID") & "'", "").FirstOrDefault.Item("ACCOUNTNAME")

                    With objVoucher
                        .RemoteId = If(IsDBNull(drVoucherMaster("REFNO")), drVoucherMaster("UNIQUEID"), drVoucherMaster("REFNO"))
                        .VoucherDate = VDate

                        If strAccountName = CashAccount Then
                            .VoucherType = Cylaza.Mediware.TallySDK.VoucherTypes.Cash
                        Else
                            .VoucherType = Cylaza.Mediware.TallySDK.VoucherTypes.Cash
                        End If

                        .Narration = If(Not IsDBNull(strNarration), strNarration, "")
                        .ReferenceNumber = If(IsDBNull(drVoucherMaster("REFNO")), drVoucherMaster("UNIQUEID"), drVoucherMaster("REFNO"))

                    End With

                    For Each drVoucherData In dtInput.Select("[UNIQUEID]='" & drVoucherMaster("UNIQUEID") & "'", "")
                        objVoucherItem = New Cylaza.Mediware.TallySDK.VoucherItem

                        dblDebitAmount = Val(drVoucherData("DEBIT"))
                        dblCreditAmount = Val(drVoucherData("CREDIT"))

                        '----------------Debit
                        If dblDebitAmount > 0 Then
                            With objVoucherItem
                                .AmountType = Cylaza.Mediware.TallySDK.AmountType.Debit
                                .Amount = dblDebitAmount
                                .LedgerName = drVoucherData("ACCOUNTNAME")
                                If drVoucherData("ACCOUNTNAME") <> CashAccount And drVoucherData("ACCOUNTNAME") <> AdvanceAccount And drVoucherData("ACCOUNTNAME") <> CautionDepositAccount And drVoucherData("ACCOUNTNAME") <> DiscountAccount And drVoucherData("ACCOUNTNAME") <> WriteOffAccount Then

                                    With .BankAllocationList
                                        CashAllocation = New Cylaza.Mediware.TallySDK.VoucherBankAllocation
                                        With CashAllocation
                                            .BankAllocationName = DateTime.Now.ToString("ddMMyyyyhhmmss") & Rnd(1500)
                                            .BankName = If(Not IsDBNull(drVoucherData("BNAME")), drVoucherData("BNAME"), "")
                                            .TransactionType = "Cheque/DD"
                                            .InstrumentNo = If(Not IsDBNull(drVoucherData("INSTRUMENTNO")), drVoucherData("INSTRUMENTNO"), "")
                                            .InstrumentDate = If(Not IsDBNull(drVoucherData("INSTRUMENTDATE")), drVoucherData("INSTRUMENTDATE"), Nothing)
                                            .Amount = dblDebitAmount
                                        End With
                                        .Add(CashAllocation)
                                    End With

                                End If
                            End With
                        End If

                        '--------------Credit
                        If dblCreditAmount > 0 Then
                            With objVoucherItem
                                .AmountType = Cylaza.Mediware.TallySDK.AmountType.Credit
                                .Amount = dblCreditAmount
                                .LedgerName = drVoucherData("ACCOUNTNAME")
                                With .BillReferenceList
                                    BillReference = New Cylaza.Mediware.TallySDK.VoucherBillReference
                                    With BillReference
                                        .ReferenceType = Cylaza.Mediware.TallySDK.BillReferenceType.New_Reference
                                        .BillReference = If(IsDBNull(drVoucherData("REFNO")), drVoucherData("UNIQUEID"), drVoucherData("REFNO"))
                                        .Amount = dblCreditAmount
                                    End With
                                    .Add(BillReference)
                                End With

                            End With
                        End If

                        objVoucher.VoucherItems.Add(objVoucherItem)

                    Next

                    VoucherList.Add(objVoucher)

                Next

            ElseIf Me.ddlXMLFileType.SelectedValue = "AdvReceipt" Then
                ' AdvReceipt builds two sets: first one voucher per swipe machine, BILDATE and
                ' TYP, then one voucher per other receipt that has a debit. All lookups in both
                ' sets run against the stored table through filter strings.
                Dim dtInput As DataTable = ViewState("_LedgerDetails")
                Dim dv, dv1 As DataView
                Dim dt, dt1 As DataTable
                Dim drOther As DataRow()
                Dim drCB() As DataRow
                Dim drVoucherMaster, drVoucherData As DataRow
                Dim objVoucher As Cylaza.Mediware.TallySDK.Voucher
                Dim objVoucherItem As Cylaza.Mediware.TallySDK.VoucherItem
                Dim strVDate As String
                Dim dblDebitAmount, dblCreditAmount As Decimal
                Dim dblTotalCreditAmount As Double
                Dim strNarration As Object
                Dim CashAllocation As Cylaza.Mediware.TallySDK.VoucherBankAllocation
                Dim BillReference As Cylaza.Mediware.TallySDK.VoucherBillReference
                Dim VDate As DateTime

                dv1 = New DataView(dtInput)
                ' The distinct set is built over all rows, so rows without a machine give masters
                ' too; the next Select keeps only those with a machine, sorted by machine name.
                dt1 = dv1.ToTable(True, "SWIPEMACHINENAME", "BILDATE", "TYP")

                dblTotalCreditAmount = 0
                '------------------------Insert each swipemachine as seperate voucher------------------------

                drCB = dt1.Select("[SWIPEMACHINENAME] IS NOT NULL ", "[SWIPEMACHINENAME] ASC")
                Dim dtCB As New DataTable
                ' CopyToDataTable throws on no rows, so dtCB stays an empty table when no receipt
                ' used a machine, and the loop below then does nothing.
                If drCB.Count > 0 Then dtCB = drCB.CopyToDataTable

                For Each drVoucherMaster In dtCB.Select()
                    objVoucher = New Cylaza.Mediware.TallySDK.Voucher
                    dblDebitAmount = 0
                    dblCreditAmount = 0

                    strVDate = _genFn.GetDateString(drVoucherMaster("BILDATE"), "dd/MM/yyyy")
                    _genFn.ConvertToDate(strVDate, VDate, "dd/MM/yyyy")
                    ' The narration comes from the first row with this machine and date; TYP is
                    ' not part of the filter.
                    strNarration = dtInput.Select("[SWIPEMACHINENAME]='" & drVoucherMaster("SWIPEMACHINENAME") & "' AND [BILDATE]='" & drVoucherMaster("BILDATE") & "'", "").FirstOrDefault.Item("NARRATION")

                    With objVoucher
                        ' RemoteId and ReferenceNumber are each built from the clock and Rnd on
                        ' their own, so they need not be equal, and neither comes from a row.
                        .RemoteId = DateTime.Now.ToString("ddMMyyyyhhmmss") & Rnd(1500)
                        .VoucherDate = VDate

                        ' A master whose TYP is "REF" becomes a Payment voucher; any other becomes
                        ' a Cash voucher.
                        If drVoucherMaster("TYP") = "REF" Then
                            .VoucherType = Cylaza.Mediware.TallySDK.VoucherTypes.Payment
                        Else
                            .VoucherType = Cylaza.Mediware.TallySDK.VoucherTypes.Cash
                        End If

                        .Narration = If(Not IsDBNull(strNarration), strNarration, "")
                        .ReferenceNumber = DateTime.Now.ToString("ddMMyyyyhhmmss") & Rnd(1500)

                    End With

                    '--------------Debit--------------
                    objVoucherItem = New Cylaza.Mediware.TallySDK.VoucherItem()

                    ' The debit line is the total DEBIT of all rows with this machine and date, of
                    ' any TYP. Example: receipts A1 with 500 and A2 with 300 on one machine and
                    ' day give a single debit of 800 to the first row's ACCOUNTNAME.
                    Dim creditBank As Object = dtInput.Compute("SUM(DEBIT)", "[SWIPEMACHINENAME]='" & drVoucherMaster("SWIPEMACHINENAME") & "' AND [BILDATE]='" & drVoucherMaster("BILDATE") & "'")
                    ' Ledger, bank name and instrument details all come from the first matching
                    ' row, so the allocation carries that row's bank details only.
                    Dim creditAccount As Object = dtInput.Select("[SWIPEMACHINENAME]='" & drVoucherMaster("SWIPEMACHINENAME") & "' AND [BILDATE]='" & drVoucherMaster("BILDATE") & "'", "").FirstOrDefault.Item("ACCOUNTNAME")
                    Dim BankName As Object = dtInput.Select("[SWIPEMACHINENAME]='" & drVoucherMaster("SWIPEMACHINENAME") & "' AND [BILDATE]='" & drVoucherMaster("BILDATE") & "'", "").FirstOrDefault.Item("BNAME")
                    Dim InstrumentNo As Object = dtInput.Select("[SWIPEMACHINENAME]='" & drVoucherMaster("SWIPEMACHINENAME") & "' AND [BILDATE]='" & drVoucherMaster("BILDATE") & "'", "").FirstOrDefault.Item("INSTRUMENTNO")
                    Dim InstrumentDate As Object = dtInput.Select("[SWIPEMACHINENAME]='" & drVoucherMaster("SWIPEMACHINENAME") & "' AND [BILDATE]='" & drVoucherMaster("BILDATE") & "'", "").FirstOrDefault.Item("INSTRUMENTDATE")

                    With objVoucherItem
                        .AmountType = Cylaza.Mediware.TallySDK.AmountType.Debit
                        .Amount = creditBank
                        .LedgerName = creditAccount
                        If creditAccount <> CashAccount And creditAccount <> AdvanceAccount And creditAccount <> CautionDepositAccount And creditAccount <> DiscountAccount And creditAccount <> WriteOffAccount Then

                            With .BankAllocationList
                                CashAllocation = New Cylaza.Mediware.TallySDK.VoucherBankAllocation
                                With CashAllocation
                                    .BankAllocationName = DateTime.Now.ToString("ddMMyyyyhhmmss") & Rnd(1500)
                                    ' The machine's allocation uses the transaction type "Others",
                                    ' while every per-row allocation elsewhere uses "Cheque/DD".
                                    .TransactionType = "Others"
                                    .BankName = If(Not IsDBNull(BankName), BankName, "")
                                    .InstrumentNo = If(Not IsDBNull(InstrumentNo), InstrumentNo, "")
                                    .InstrumentDate = If(Not IsDBNull(InstrumentDate), InstrumentDate, Nothing)
                                    .Amount = creditBank
                                End With
                                .Add(CashAllocation)
                            End With

                        End If
                    End With
                    objVoucher.VoucherItems.Add(objVoucherItem)

                    '--------------Credit--------------

                    Dim drDebit As DataRow()
                    ' Receipts that have a debit with this machine and date are collected by
                    ' UNIQUEID, one entry per debit row; a repeated id only repeats a value inside
                    ' the IN list.
                    drDebit = dtInput.Select("[SWIPEMACHINENAME]='" & drVoucherMaster("SWIPEMACHINENAME") & "' AND [BILDATE]='" & drVoucherMaster("BILDATE") & "' AND DEBIT >0 ", "")
                    Dim strUniqueID1 As String = ""
                    For Each Row As DataRow In drDebit
                        strUniqueID1 &= Row("UNIQUEID") & ","
                    Next

                    ' This turns the collected ids into the body of an IN list. Example:
                    ' "A1,A2,A3," becomes "A1,A2,A3", then "A1','A2','A3", and the quotes of the
                    ' filter below make it ('A1','A2','A3'). If no debit rows were collected, the list
                    ' is (''), which matches only an empty UNIQUEID.
                    strUniqueID1 = strUniqueID1.TrimEnd(",")
                    strUniqueID1 = strUniqueID1.Replace(",", "','")

                    ' The credit rows are those of the collected receipts with CREDIT above zero,
                    ' whatever their machine or date.
                    Dim drCreditData = dtInput.Select("[UNIQUEID] IN ('" & strUniqueID1 & "') AND CREDIT > 0", "")
                    For Each drVoucherData In drCreditData
                        objVoucherItem = New Cylaza.Mediware.TallySDK.VoucherItem

                        ' The credit takes the receipt's DEBIT on this machine and date, not its
                        ' own CREDIT. In the example, A1's credit row gets 500 and A2's gets 300,
                        ' so the credits add up to the 800 debit when each receipt has one credit
                        ' row. The lookup always finds a row, since each listed id came from a
                        ' debit row with this machine and date.
                        Dim objGet = dtInput.Select("[SWIPEMACHINENAME]='" & drVoucherMaster("SWIPEMACHINENAME") & "' AND [UNIQUEID]='" & drVoucherData("UNIQUEID") & "' AND [BILDATE]='" & drVoucherMaster("BILDATE") & "'", "")(0)("DEBIT")
                        dblCreditAmount = CDec(objGet)

                        If dblCreditAmount > 0 Then
                            With objVoucherItem
                                .AmountType = Cylaza.Mediware.TallySDK.AmountType.Credit
                                .Amount = dblCreditAmount
                                .LedgerName = drVoucherData("ACCOUNTNAME")
                                With .BillReferenceList
                                    BillReference = New Cylaza.Mediware.TallySDK.VoucherBillReference
                                    With BillReference
                                        .ReferenceType = Cylaza.Mediware.TallySDK.BillReferenceType.New_Reference
                                        ' The reference is the rightmost replacementLeadingCount
                                        ' characters of the credit row's PATIENTID, as traced
                                        ' where that count is read.
                                        .BillReference = Right(drVoucherData("PATIENTID"), replacementLeadingCount)
                                        .Amount = dblCreditAmount
                                    End With
                                    .Add(BillReference)
                                End With
                            End With
                            objVoucher.VoucherItems.Add(objVoucherItem)
                        End If

                    Next
                    ' The machine voucher is added once its debit and all its credits are in.
                    VoucherList.Add(objVoucher)
                Next

                '------------------------Other Receipts------------------------

                drOther = dtInput.Select("[SWIPEMACHINENAME] IS NULL AND DEBIT >0 ", "")
                ' AdvUnique gathers the ids of receipts with a debit and no machine, each id once
                ' because of the distinct view below.
                Dim AdvUnique As String = ""

                Dim dtUniqueAdv As New DataTable
                ' The same CopyToDataTable guard as for machines: with no such rows the table
                ' stays empty.
                If drOther.Count > 0 Then dtUniqueAdv = drOther.CopyToDataTable

                dv = New DataView(dtUniqueAdv)
                dt = dv.ToTable(True, "UNIQUEID")

                For Each Row As DataRow In dt.Select()
                    AdvUnique &= Row("UNIQUEID") & ","
                Next

                AdvUnique = AdvUnique.TrimEnd(",")
                ' The IN list is built the same way as for the swipe-machine credits, from the
                ' receipts that have a debit and no machine.
                AdvUnique = AdvUnique.Replace(",", "','")

                ' alCreditUnique remembers the voucher keys already used in this call, so further
                ' debit rows of the same receipt and ledger, or of the same refund, do not start
                ' another voucher.
                Dim alCreditUnique As New ArrayList

                ' A debit row without a machine starts a voucher, ordered by TYP, unless an
                ' earlier row already took the same rows: those of its receipt on its ledger, or
                ' all rows of a refund. A receipt with debits on two ledgers yields two vouchers.
                For Each drVoucherMaster In dtInput.Select("[SWIPEMACHINENAME] IS NULL AND [UNIQUEID] IN ('" & AdvUnique & "') AND DEBIT >0", "TYP ASC")
                    ' Example: receipt R5 with debit rows on the cash ledger and on a card ledger
                    ' gives the keys "R5|cash" and "R5|card", so two vouchers; refund R6 with two
                    ' debit rows gives "R6|" both times, so one voucher.
                    Dim strVoucherKey As String = drVoucherMaster("UNIQUEID") & "|" & If(drVoucherMaster("TYP") = "REF", "", drVoucherMaster("ACCOUNTNAME"))
                    If alCreditUnique.Contains(strVoucherKey) Then Continue For
                    alCreditUnique.Add(strVoucherKey)

                    objVoucher = New Cylaza.Mediware.TallySDK.Voucher
                    dblDebitAmount = 0
                    dblCreditAmount = 0

                    strVDate = _genFn.GetDateString(drVoucherMaster("BILDATE"), "dd/MM/yyyy")
                    _genFn.ConvertToDate(strVDate, VDate, "dd/MM/yyyy")
                    ' Narration and ledger come from the master row itself, not from the first row
                    ' of the receipt.
                    strNarration = drVoucherMaster("NARRATION")
                    Dim strSAccountName = drVoucherMaster("ACCOUNTNAME")

                    With objVoucher
                        ' REFNO is used as it is here, with no fallback to UNIQUEID.
                        .RemoteId = drVoucherMaster("REFNO")
                        .VoucherDate = VDate

                        ' A master on the cash ledger gives a Cash voucher; otherwise TYP "REF"
                        ' gives Payment and anything else Cash.
                        If strSAccountName = CashAccount Then
                            .VoucherType = Cylaza.Mediware.TallySDK.VoucherTypes.Cash
                        Else
                            If drVoucherMaster("TYP") = "REF" Then
                                .VoucherType = Cylaza.Mediware.TallySDK.VoucherTypes.Payment
                            Else
                                .VoucherType = Cylaza.Mediware.TallySDK.VoucherTypes.Cash
                            End If

                        End If

                        .Narration = If(Not IsDBNull(strNarration), strNarration, "")
                        .ReferenceNumber = drVoucherMaster("REFNO")

                    End With

                    ' Each credit line takes its own row's amount, set in the loops below, so
                    ' amounts never carry over between lines or receipts.
                    dblTotalCreditAmount = 0
                    ' A receipt that is not a refund takes only its rows on the master's ledger; a
                    ' refund takes all its rows without a machine, on any ledger.
                    If drVoucherMaster("TYP") <> "REF" Then

                        ' Rows are read in TYP order, and each one adds a debit item and a
                        ' matching credit item.
                        For Each drVoucherData In dtInput.Select("[SWIPEMACHINENAME] IS NULL AND [UNIQUEID]='" & drVoucherMaster("UNIQUEID") & "' AND [ACCOUNTNAME] = '" & strSAccountName & "' ", "[TYP] ASC")
                            dblDebitAmount = Val(drVoucherData("DEBIT"))
                            dblCreditAmount = Val(drVoucherData("CREDIT"))

                            ' Each debit is matched by a credit of the same amount to the advance
                            ' ledger. Example: debits of 100 and 200 give credits of 100 and 200.
                            dblTotalCreditAmount = dblDebitAmount

                            '--------------Debit--------------
                            If dblDebitAmount > 0 Then
                                objVoucherItem = New Cylaza.Mediware.TallySDK.VoucherItem
                                With objVoucherItem
                                    .AmountType = Cylaza.Mediware.TallySDK.AmountType.Debit
                                    .Amount = dblDebitAmount
                                    .LedgerName = drVoucherData("ACCOUNTNAME")
                                    If drVoucherData("ACCOUNTNAME") <> CashAccount And drVoucherData("ACCOUNTNAME") <> AdvanceAccount And drVoucherData("ACCOUNTNAME") <> CautionDepositAccount And drVoucherData("ACCOUNTNAME") <> DiscountAccount And drVoucherData("ACCOUNTNAME") <> WriteOffAccount Then

                                        With .BankAllocationList
                                            CashAllocation = New Cylaza.Mediware.TallySDK.VoucherBankAllocation
                                            With CashAllocation
                                                .BankAllocationName = DateTime.Now.ToString("ddMMyyyyhhmmss") & Rnd(1500)
                                                .BankName = If(Not IsDBNull(drVoucherData("BNAME")), drVoucherData("BNAME"), "")
                                                .TransactionType = "Cheque/DD"
                                                .InstrumentNo = If(Not IsDBNull(drVoucherData("INSTRUMENTNO")), drVoucherData("INSTRUMENTNO"), "")
                                                .InstrumentDate = If(Not IsDBNull(drVoucherData("INSTRUMENTDATE")), drVoucherData("INSTRUMENTDATE"), Nothing)
                                                .Amount = dblDebitAmount
                                            End With
                                            .Add(CashAllocation)
                                        End With

                                    End If
                                End With
                                objVoucher.VoucherItems.Add(objVoucherItem)
                            End If

                            '--------------Credit--------------
                            If dblTotalCreditAmount > 0 Then
                                objVoucherItem = New Cylaza.Mediware.TallySDK.VoucherItem
                                With objVoucherItem
                                    .AmountType = Cylaza.Mediware.TallySDK.AmountType.Credit
                                    .Amount = dblTotalCreditAmount
                                    If drVoucherMaster("TYP") = "REF" Then
                                        .LedgerName = drVoucherData("ACCOUNTNAME")
                                    Else
                                        ' Inside this branch the master is never a refund, so the
                                        ' credit always goes to the configured advance ledger.
                                        .LedgerName = AdvanceAccount
                                    End If

                                    With .BillReferenceList
                                        BillReference = New Cylaza.Mediware.TallySDK.VoucherBillReference
                                        With BillReference
                                            .ReferenceType = Cylaza.Mediware.TallySDK.BillReferenceType.New_Reference
                                            .BillReference = Right(drVoucherData("PATIENTID"), replacementLeadingCount)
                                            .Amount = dblTotalCreditAmount
                                        End With
                                        .Add(BillReference)
                                    End With
                                End With
                                objVoucher.VoucherItems.Add(objVoucherItem)

                            End If

                        Next
                    Else

                        ' A refund's debit row adds a debit item and its credit row adds a credit
                        ' item on the row's own ledger, because the master here is a refund.
                        For Each drVoucherData In dtInput.Select("[SWIPEMACHINENAME] IS NULL AND [UNIQUEID]='" & drVoucherMaster("UNIQUEID") & "' ", "[TYP] ASC")
                            dblDebitAmount = Val(drVoucherData("DEBIT"))
                            dblCreditAmount = Val(drVoucherData("CREDIT"))

                            ' A refund's credit line takes the row's own credit, whatever the order
                            ' of its rows.
                            dblTotalCreditAmount = dblCreditAmount

                            '--------------Debit--------------
                            If dblDebitAmount > 0 Then
                                objVoucherItem = New Cylaza.Mediware.TallySDK.VoucherItem
                                With objVoucherItem
                                    .AmountType = Cylaza.Mediware.TallySDK.AmountType.Debit
                                    .Amount = dblDebitAmount
                                    .LedgerName = drVoucherData("ACCOUNTNAME")
                                    If drVoucherData("ACCOUNTNAME") <> CashAccount And drVoucherData("ACCOUNTNAME") <> AdvanceAccount And drVoucherData("ACCOUNTNAME") <> CautionDepositAccount And drVoucherData("ACCOUNTNAME") <> DiscountAccount And drVoucherData("ACCOUNTNAME") <> WriteOffAccount Then

                                        With .BankAllocationList
                                            CashAllocation = New Cylaza.Mediware.TallySDK.VoucherBankAllocation
                                            With CashAllocation
                                                .BankAllocationName = DateTime.Now.ToString("ddMMyyyyhhmmss") & Rnd(1500)
                                                .BankName = If(Not IsDBNull(drVoucherData("BNAME")), drVoucherData("BNAME"), "")
                                                .TransactionType = "Cheque/DD"
                                                .InstrumentNo = If(Not IsDBNull(drVoucherData("INSTRUMENTNO")), drVoucherData("INSTRUMENTNO"), "")
                                                .InstrumentDate = If(Not IsDBNull(drVoucherData("INSTRUMENTDATE")), drVoucherData("INSTRUMENTDATE"), Nothing)
                                                .Amount = dblDebitAmount
                                            End With
                                            .Add(CashAllocation)
                                        End With

                                    End If


                                End With

                                objVoucher.VoucherItems.Add(objVoucherItem)
                            End If

                            '--------------Credit--------------
                            If dblCreditAmount > 0 Then
                                objVoucherItem = New Cylaza.Mediware.TallySDK.VoucherItem
                                With objVoucherItem
                                    .AmountType = Cylaza.Mediware.TallySDK.AmountType.Credit
                                    .Amount = dblTotalCreditAmount
                                    If drVoucherMaster("TYP") = "REF" Then
                                        .LedgerName = drVoucherData("ACCOUNTNAME")
                                    Else
                                        .LedgerName = AdvanceAccount
                                    End If

                                    With .BillReferenceList
                                        BillReference = New Cylaza.Mediware.TallySDK.VoucherBillReference
                                        With BillReference
                                            .ReferenceType = Cylaza.Mediware.TallySDK.BillReferenceType.New_Reference
                                            .BillReference = Right(drVoucherData("PATIENTID"), replacementLeadingCount)
                                            .Amount = dblTotalCreditAmount
                                        End With
                                        .Add(BillReference)
                                    End With

                                End With
                                objVoucher.VoucherItems.Add(objVoucherItem)


                            End If

                        Next

                    End If

                    ' Each receipt or refund voucher is added after its rows, in the TYP order of
                    ' the masters.
                    VoucherList.Add(objVoucher)

                Next

            ElseIf Me.ddlXMLFileType.SelectedValue = "IPCash" Then
                ' IPCash groups rows and builds items as OPCash does; only the credit's bill
                ' reference differs, as noted at that line.
                Dim dtInput As DataTable = ViewState("_LedgerDetails")
                Dim dvInput As DataView
                Dim dtInputUnique As DataTable
                Dim drVoucherMaster, drVoucherData As DataRow
                Dim objVoucher As Cylaza.Mediware.TallySDK.Voucher
                Dim objVoucherItem As Cylaza.Mediware.TallySDK.VoucherItem
                Dim strVDate As String
                Dim dblDebitAmount, dblCreditAmount As Decimal
                Dim strNarration, strAccountName As Object
                Dim CashAllocation As Cylaza.Mediware.TallySDK.VoucherBankAllocation
                Dim BillReference As Cylaza.Mediware.TallySDK.VoucherBillReference
                Dim VDate As DateTime

                dvInput = New DataView(dtInput)
                dtInputUnique = dvInput.ToTable(True, "UNIQUEID", "BILDATE", "REFNO")

                For Each drVoucherMaster In dtInputUnique.Rows
                    objVoucher = New Cylaza.Mediware.TallySDK.Voucher
                    dblDebitAmount = 0
                    dblCreditAmount = 0

                    strVDate = _genFn.GetDateString(drVoucherMaster("BILDATE"), "dd/MM/yyyy")
                    _genFn.ConvertToDate(strVDate, VDate, "dd/MM/yyyy")
                    strNarration = dtInput.Select("[UNIQUEID]='" & drVoucherMaster("UNIQUEID") & "'", "").FirstOrDefault.Item("NARRATION")
                    strAccountName = dtInput.Select("[UNIQUEID]='" & drVoucherMaster("UNIQUEID") & "'", "").FirstOrDefault.Item("ACCOUNTNAME")

                    With objVoucher
                        .RemoteId = If(IsDBNull(drVoucherMaster("REFNO")), drVoucherMaster("UNIQUEID"), drVoucherMaster("REFNO"))
                        .VoucherDate = VDate

                        If strAccountName = CashAccount Then
                            .VoucherType = Cylaza.Mediware.TallySDK.VoucherTypes.Cash
                        Else
                            .VoucherType = Cylaza.Mediware.TallySDK.VoucherTypes.Cash
                        End If

                        .Narration = If(Not IsDBNull(strNarration), strNarration, "")
                        .ReferenceNumber = If(IsDBNull(drVoucherMaster("REFNO")), drVoucherMaster("UNIQUEID"), drVoucherMaster("REFNO"))

                    End With

                    For Each drVoucherData In dtInput.Select("[UNIQUEID]='" & drVoucherMaster("UNIQUEID") & "'", "")
                        objVoucherItem = New Cylaza.Mediware.TallySDK.VoucherItem

                        dblDebitAmount = Val(drVoucherData("DEBIT"))
                        dblCreditAmount = Val(drVoucherData("CREDIT"))

                        '----------------Debit
                        If dblDebitAmount > 0 Then
                            With objVoucherItem
                                .AmountType = Cylaza.Mediware.TallySDK.AmountType.Debit
                                .Amount = dblDebitAmount
                                .LedgerName = drVoucherData("ACCOUNTNAME")
                                If drVoucherData("ACCOUNTNAME") <> CashAccount And drVoucherData("ACCOUNTNAME") <> AdvanceAccount And drVoucherData("ACCOUNTNAME") <> CautionDepositAccount And drVoucherData("ACCOUNTNAME") <> DiscountAccount And drVoucherData("ACCOUNTNAME") <> WriteOffAccount Then

                                    With .BankAllocationList
                                        CashAllocation = New Cylaza.Mediware.TallySDK.VoucherBankAllocation
                                        With CashAllocation
                                            .BankAllocationName = DateTime.Now.ToString("ddMMyyyyhhmmss") & Rnd(1500)
                                            .BankName = If(Not IsDBNull(drVoucherData("BNAME")), drVoucherData("BNAME"), "")
                                            .TransactionType = "Cheque/DD"
                                            .InstrumentNo = If(Not IsDBNull(drVoucherData("INSTRUMENTNO")), drVoucherData("INSTRUMENTNO"), "")
                                            .InstrumentDate = If(Not IsDBNull(drVoucherData("INSTRUMENTDATE")), drVoucherData("INSTRUMENTDATE"), Nothing)
                                            .Amount = dblDebitAmount
                                        End With
                                        .Add(CashAllocation)
                                    End With

                                End If
                            End With
                        End If

                        '--------------Credit
                        If dblCreditAmount > 0 Then
                            With objVoucherItem
                                .AmountType = Cylaza.Mediware.TallySDK.AmountType.Credit
                                .Amount = dblCreditAmount
                                .LedgerName = drVoucherData("ACCOUNTNAME")
                                With .BillReferenceList
                                    BillReference = New Cylaza.Mediware.TallySDK.VoucherBillReference
                                    With BillReference
                                        .ReferenceType = Cylaza.Mediware.TallySDK.BillReferenceType.New_Reference
                                        ' A null PATIENTID falls back to the full UNIQUEID.
                                        ' Otherwise the id is trimmed as in AdvReceipt.
                                        .BillReference = If(IsDBNull(drVoucherData("PATIENTID")), drVoucherData("UNIQUEID"), Right(drVoucherData("PATIENTID"), replacementLeadingCount))
                                        .Amount = dblCreditAmount
                                    End With
                                    .Add(BillReference)
                                End With

                            End With
                        End If

                        objVoucher.VoucherItems.Add(objVoucherItem)

                    Next

                    VoucherList.Add(objVoucher)

                Next

            ElseIf Me.ddlXMLFileType.SelectedValue = "OPCredit" Then
                ' OPCredit follows the OPCash grouping but makes every voucher a Journal, and a
                ' debit gets a bank allocation only when its row also has a bank name.
                Dim dtInput As DataTable = ViewState("_LedgerDetails")
                Dim dvInput As DataView
                Dim dtInputUnique As DataTable
                Dim drVoucherMaster, drVoucherData As DataRow
                Dim objVoucher As Cylaza.Mediware.TallySDK.Voucher
                Dim objVoucherItem As Cylaza.Mediware.TallySDK.VoucherItem
                Dim strVDate As String
                Dim dblDebitAmount, dblCreditAmount As Decimal
                Dim strNarration, strAccountName As Object
                Dim CashAllocation As Cylaza.Mediware.TallySDK.VoucherBankAllocation
                Dim BillReference As Cylaza.Mediware.TallySDK.VoucherBillReference
                Dim VDate As DateTime

                dvInput = New DataView(dtInput)
                dtInputUnique = dvInput.ToTable(True, "UNIQUEID", "BILDATE", "REFNO")

                For Each drVoucherMaster In dtInputUnique.Rows
                    objVoucher = New Cylaza.Mediware.TallySDK.Voucher
                    dblDebitAmount = 0
                    dblCreditAmount = 0

                    strVDate = _genFn.GetDateString(drVoucherMaster("BILDATE"), "dd/MM/yyyy")
                    _genFn.ConvertToDate(strVDate, VDate, "dd/MM/yyyy")
                    strNarration = dtInput.Select("[UNIQUEID]='" & drVoucherMaster("UNIQUEID") & "'", "").FirstOrDefault.Item("NARRATION")
                    strAccountName = dtInput.Select("[UNIQUEID]='" & drVoucherMaster("UNIQUEID") & "'", "").FirstOrDefault.Item("ACCOUNTNAME")

                    With objVoucher
                        .RemoteId = If(IsDBNull(drVoucherMaster("REFNO")), drVoucherMaster("UNIQUEID"), drVoucherMaster("REFNO"))
                        .VoucherDate = VDate
                        .VoucherType = Cylaza.Mediware.TallySDK.VoucherTypes.Journal
                        .Narration = If(Not IsDBNull(strNarration), strNarration, "")
                        .ReferenceNumber = If(IsDBNull(drVoucherMaster("REFNO")), drVoucherMaster("UNIQUEID"), drVoucherMaster("REFNO"))

                    End With

                    For Each drVoucherData In dtInput.Select("[UNIQUEID]='" & drVoucherMaster("UNIQUEID") & "'", "")
                        objVoucherItem = New Cylaza.Mediware.TallySDK.VoucherItem

                        dblDebitAmount = Val(drVoucherData("DEBIT"))
                        dblCreditAmount = Val(drVoucherData("CREDIT"))

                        '----------------Debit
                        If dblDebitAmount > 0 Then
                            With objVoucherItem
                                .AmountType = Cylaza.Mediware.TallySDK.AmountType.Debit
                                .Amount = dblDebitAmount
                                .LedgerName = drVoucherData("ACCOUNTNAME")
                                ' Because of AndAlso, a null BNAME skips the allocation even for a
                                ' ledger outside the five configured ones.
                                If drVoucherData("ACCOUNTNAME") <> CashAccount And drVoucherData("ACCOUNTNAME") <> AdvanceAccount And drVoucherData("ACCOUNTNAME") <> CautionDepositAccount And drVoucherData("ACCOUNTNAME") <> DiscountAccount And drVoucherData("ACCOUNTNAME") <> WriteOffAccount AndAlso Not IsDBNull(drVoucherData("BNAME")) Then

                                    With .BankAllocationList
                                        CashAllocation = New Cylaza.Mediware.TallySDK.VoucherBankAllocation
                                        With CashAllocation
                                            .BankAllocationName = DateTime.Now.ToString("ddMMyyyyhhmmss") & Rnd(1500)
                                            .BankName = If(Not IsDBNull(drVoucherData("BNAME")), drVoucherData("BNAME"), "")
                                            .TransactionType = "Cheque/DD"
                                            .InstrumentNo = If(Not IsDBNull(drVoucherData("INSTRUMENTNO")), drVoucherData("INSTRUMENTNO"), "")
                                            .InstrumentDate = If(Not IsDBNull(drVoucherData("INSTRUMENTDATE")), drVoucherData("INSTRUMENTDATE"), Nothing)
                                            .Amount = dblDebitAmount
                                        End With
                                        .Add(CashAllocation)
                                    End With

                                End If
                            End With
                        End If

                        '--------------Credit
                        If dblCreditAmount > 0 Then
                            With objVoucherItem
                                .AmountType = Cylaza.Mediware.TallySDK.AmountType.Credit
                                .Amount = dblCreditAmount
                                .LedgerName = drVoucherData("ACCOUNTNAME")
                                With .BillReferenceList
                                    BillReference = New Cylaza.Mediware.TallySDK.VoucherBillReference
                                    With BillReference
                                        .ReferenceType = Cylaza.Mediware.TallySDK.BillReferenceType.New_Reference
                                        ' As in IPCash, a null PATIENTID gives the full UNIQUEID,
                                        ' and any other value is trimmed from the right.
                                        .BillReference = If(IsDBNull(drVoucherData("PATIENTID")), drVoucherData("UNIQUEID"), Right(drVoucherData("PATIENTID"), replacementLeadingCount))
                                        .Amount = dblCreditAmount
                                    End With
                                    .Add(BillReference)
                                End With

                            End With
                        End If

                        objVoucher.VoucherItems.Add(objVoucherItem)

                    Next

                    VoucherList.Add(objVoucher)

                Next

            ElseIf Me.ddlXMLFileType.SelectedValue = "IPCredit" Then
                ' IPCredit builds vouchers exactly as OPCredit does; it reads no first ledger,
                ' because the type here is always Journal.
                Dim dtInput As DataTable = ViewState("_LedgerDetails")
                Dim dvInput As DataView
                Dim dtInputUnique As DataTable
                Dim drVoucherMaster, drVoucherData As DataRow
                Dim objVoucher As Cylaza.Mediware.TallySDK.Voucher
                Dim objVoucherItem As Cylaza.Mediware.TallySDK.VoucherItem
                Dim strVDate As String
                Dim dblDebitAmount, dblCreditAmount As Decimal
                Dim strNarration As Object
                Dim CashAllocation As Cylaza.Mediware.TallySDK.VoucherBankAllocation
                Dim BillReference As Cylaza.Mediware.TallySDK.VoucherBillReference
                Dim VDate As DateTime

                dvInput = New DataView(dtInput)
                dtInputUnique = dvInput.ToTable(True, "UNIQUEID", "BILDATE", "REFNO")

                For Each drVoucherMaster In dtInputUnique.Rows
                    objVoucher = New Cylaza.Mediware.TallySDK.Voucher
                    dblDebitAmount = 0
                    dblCreditAmount = 0

                    strVDate = _genFn.GetDateString(drVoucherMaster("BILDATE"), "dd/MM/yyyy")
                    _genFn.ConvertToDate(strVDate, VDate, "dd/MM/yyyy")
                    strNarration = dtInput.Select("[UNIQUEID]='" & drVoucherMaster("UNIQUEID") & "'", "").FirstOrDefault.Item("NARRATION")

                    With objVoucher
                        .RemoteId = If(IsDBNull(drVoucherMaster("REFNO")), drVoucherMaster("UNIQUEID"), drVoucherMaster("REFNO"))
                        .VoucherDate = VDate
                        .VoucherType = Cylaza.Mediware.TallySDK.VoucherTypes.Journal
                        .Narration = If(Not IsDBNull(strNarration), strNarration, "")
                        .ReferenceNumber = If(IsDBNull(drVoucherMaster("REFNO")), drVoucherMaster("UNIQUEID"), drVoucherMaster("REFNO"))

                    End With

                    For Each drVoucherData In dtInput.Select("[UNIQUEID]='" & drVoucherMaster("UNIQUEID") & "'", "")
                        objVoucherItem = New Cylaza.Mediware.TallySDK.VoucherItem

                        dblDebitAmount = Val(drVoucherData("DEBIT"))
                        dblCreditAmount = Val(drVoucherData("CREDIT"))

                        '----------------Debit
                        If dblDebitAmount > 0 Then
                            With objVoucherItem
                                .AmountType = Cylaza.Mediware.TallySDK.AmountType.Debit
                                .Amount = dblDebitAmount
                                .LedgerName = drVoucherData("ACCOUNTNAME")
                                If drVoucherData("ACCOUNTNAME") <> CashAccount And drVoucherData("ACCOUNTNAME") <> AdvanceAccount And drVoucherData("ACCOUNTNAME") <> CautionDepositAccount And drVoucherData("ACCOUNTNAME") <> DiscountAccount And drVoucherData("ACCOUNTNAME") <> WriteOffAccount AndAlso Not IsDBNull(drVoucherData("BNAME")) Then

                                    With .BankAllocationList
                                        CashAllocation = New Cylaza.Mediware.TallySDK.VoucherBankAllocation
                                        With CashAllocation
                                            .BankAllocationName = DateTime.Now.ToString("ddMMyyyyhhmmss") & Rnd(1500)
                                            .BankName = If(Not IsDBNull(drVoucherData("BNAME")), drVoucherData("BNAME"), "")
                                            .TransactionType = "Cheque/DD"
                                            .InstrumentNo = If(Not IsDBNull(drVoucherData("INSTRUMENTNO")), drVoucherData("INSTRUMENTNO"), "")
                                            .InstrumentDate = If(Not IsDBNull(drVoucherData("INSTRUMENTDATE")), drVoucherData("INSTRUMENTDATE"), Nothing)
                                            .Amount = dblDebitAmount
                                        End With
                                        .Add(CashAllocation)
                                    End With

                                End If
                            End With
                        End If

                        '--------------Credit
                        If dblCreditAmount > 0 Then
                            With objVoucherItem
                                .AmountType = Cylaza.Mediware.TallySDK.AmountType.Credit
                                .Amount = dblCreditAmount
                                .LedgerName = drVoucherData("ACCOUNTNAME")
                                With .BillReferenceList
                                    BillReference = New Cylaza.Mediware.TallySDK.VoucherBillReference
                                    With BillReference
                                        .ReferenceType = Cylaza.Mediware.TallySDK.BillReferenceType.New_Reference
                                        .BillReference = If(IsDBNull(drVoucherData("PATIENTID")), drVoucherData("UNIQUEID"), Right(drVoucherData("PATIENTID"), replacementLeadingCount))
                                        .Amount = dblCreditAmount
                                    End With
                                    .Add(BillReference)
                                End With

                            End With
                        End If

                        objVoucher.VoucherItems.Add(objVoucherItem)

                    Next

                    VoucherList.Add(objVoucher)

                Next

            ElseIf Me.ddlXMLFileType.SelectedValue = "OPCollection" Then
                ' OPCollection keeps the OPCash grouping and Cash vouchers, adds the BNAME
                ' condition used by OPCredit, and lets items carry their own narration.
                Dim dtInput As DataTable = ViewState("_LedgerDetails")
                Dim dvInput As DataView
                Dim dtInputUnique As DataTable
                Dim drVoucherMaster, drVoucherData As DataRow
                Dim objVoucher As Cylaza.Mediware.TallySDK.Voucher
                Dim objVoucherItem As Cylaza.Mediware.TallySDK.VoucherItem
                Dim strVDate As String
                Dim dblDebitAmount, dblCreditAmount As Decimal
                Dim strNarration, strAccountName As Object
                Dim CashAllocation As Cylaza.Mediware.TallySDK.VoucherBankAllocation
                Dim BillReference As Cylaza.Mediware.TallySDK.VoucherBillReference
                Dim VDate As DateTime

                dvInput = New DataView(dtInput)
                dtInputUnique = dvInput.ToTable(True, "UNIQUEID", "BILDATE", "REFNO")

                For Each drVoucherMaster In dtInputUnique.Rows
                    objVoucher = New Cylaza.Mediware.TallySDK.Voucher
                    dblDebitAmount = 0
                    dblCreditAmount = 0

                    strVDate = _genFn.GetDateString(drVoucherMaster("BILDATE"), "dd/MM/yyyy")
                    _genFn.ConvertToDate(strVDate, VDate, "dd/MM/yyyy")
                    strNarration = dtInput.Select("[UNIQUEID]='" & drVoucherMaster("UNIQUEID") & "'", "").FirstOrDefault.Item("NARRATION")
                    strAccountName = dtInput.Select("[UNIQUEID]='" & drVoucherMaster("UNIQUEID") & "'", "").FirstOrDefault.Item("ACCOUNTNAME")

                    With objVoucher
                        .RemoteId = If(IsDBNull(drVoucherMaster("REFNO")), drVoucherMaster("UNIQUEID"), drVoucherMaster("REFNO"))
                        .VoucherDate = VDate

                        If strAccountName = CashAccount Then
                            .VoucherType = Cylaza.Mediware.TallySDK.VoucherTypes.Cash
                        Else
                            .VoucherType = Cylaza.Mediware.TallySDK.VoucherTypes.Cash
                        End If

                        .Narration = If(Not IsDBNull(strNarration), strNarration, "")
                        .ReferenceNumber = If(IsDBNull(drVoucherMaster("REFNO")), drVoucherMaster("UNIQUEID"), drVoucherMaster("REFNO"))

                    End With

                    For Each drVoucherData In dtInput.Select("[UNIQUEID]='" & drVoucherMaster("UNIQUEID") & "'", "")
                        objVoucherItem = New Cylaza.Mediware.TallySDK.VoucherItem

                        dblDebitAmount = Val(drVoucherData("DEBIT"))
                        dblCreditAmount = Val(drVoucherData("CREDIT"))
                        'Debit Narration will contains Account Preference but Only First Debit Part needs to added with other parts
                        Dim objDRNarration As Object = If(Not IsDBNull(drVoucherData("NARRATION")), drVoucherData("NARRATION"), "")

                        '----------------Debit
                        If dblDebitAmount > 0 Then
                            With objVoucherItem
                                .AmountType = Cylaza.Mediware.TallySDK.AmountType.Debit
                                .Amount = dblDebitAmount
                                .LedgerName = drVoucherData("ACCOUNTNAME")
                                ' Example: the voucher narration comes from the receipt's first
                                ' row, so that row's items get no narration of their own, while a
                                ' later row whose ACTBILLNO or patient values gave a different
                                ' text carries that text on its item.
                                If Not objDRNarration.Equals(strNarration) Then
                                    .Narration = objDRNarration
                                End If
                                If drVoucherData("ACCOUNTNAME") <> CashAccount And drVoucherData("ACCOUNTNAME") <> AdvanceAccount And drVoucherData("ACCOUNTNAME") <> CautionDepositAccount And drVoucherData("ACCOUNTNAME") <> DiscountAccount And drVoucherData("ACCOUNTNAME") <> WriteOffAccount AndAlso Not IsDBNull(drVoucherData("BNAME")) Then

                                    With .BankAllocationList
                                        CashAllocation = New Cylaza.Mediware.TallySDK.VoucherBankAllocation
                                        With CashAllocation
                                            .BankAllocationName = DateTime.Now.ToString("ddMMyyyyhhmmss") & Rnd(1500)
                                            .BankName = If(Not IsDBNull(drVoucherData("BNAME")), drVoucherData("BNAME"), "")
                                            .TransactionType = "Cheque/DD"
                                            .InstrumentNo = If(Not IsDBNull(drVoucherData("INSTRUMENTNO")), drVoucherData("INSTRUMENTNO"), "")
                                            .InstrumentDate = If(Not IsDBNull(drVoucherData("INSTRUMENTDATE")), drVoucherData("INSTRUMENTDATE"), Nothing)
                                            .Amount = dblDebitAmount
                                        End With
                                        .Add(CashAllocation)
                                    End With

                                End If
                            End With
                        End If

                        '--------------Credit
                        If dblCreditAmount > 0 Then
                            With objVoucherItem
                                .AmountType = Cylaza.Mediware.TallySDK.AmountType.Credit
                                .Amount = dblCreditAmount
                                .LedgerName = drVoucherData("ACCOUNTNAME")
                                ' The credit block applies the same narration rule as the debit
                                ' block, so a row with both amounts keeps the one narration of its
                                ' row.
                                If Not objDRNarration.Equals(strNarration) Then
                                    .Narration = objDRNarration
                                End If

                                With .BillReferenceList
                                    BillReference = New Cylaza.Mediware.TallySDK.VoucherBillReference
                                    With BillReference
                                        .ReferenceType = Cylaza.Mediware.TallySDK.BillReferenceType.New_Reference
                                        .BillReference = If(IsDBNull(drVoucherData("PATIENTID")), drVoucherData("UNIQUEID"), Right(drVoucherData("PATIENTID"), replacementLeadingCount))
                                        .Amount = dblCreditAmount
                                    End With
                                    .Add(BillReference)
                                End With

                            End With
                        End If

                        objVoucher.VoucherItems.Add(objVoucherItem)

                    Next

                    VoucherList.Add(objVoucher)

                Next

            ElseIf Me.ddlXMLFileType.SelectedValue = "IPCollection" Then
                ' IPCollection repeats OPCollection with its own stored rows.
                Dim dtInput As DataTable = ViewState("_LedgerDetails")
                Dim dvInput As DataView
                Dim dtInputUnique As DataTable
                Dim drVoucherMaster, drVoucherData As DataRow
                Dim objVoucher As Cylaza.Mediware.TallySDK.Voucher
                Dim objVoucherItem As Cylaza.Mediware.TallySDK.VoucherItem
                Dim strVDate As String
                Dim dblDebitAmount, dblCreditAmount As Decimal
                Dim strNarration, strAccountName As Object
                Dim CashAllocation As Cylaza.Mediware.TallySDK.VoucherBankAllocation
                Dim BillReference As Cylaza.Mediware.TallySDK.VoucherBillReference
                Dim VDate As DateTime

                dvInput = New DataView(dtInput)
                dtInputUnique = dvInput.ToTable(True, "UNIQUEID", "BILDATE", "REFNO")

                For Each drVoucherMaster In dtInputUnique.Rows
                    objVoucher = New Cylaza.Mediware.TallySDK.Voucher
                    dblDebitAmount = 0
                    dblCreditAmount = 0

                    strVDate = _genFn.GetDateString(drVoucherMaster("BILDATE"), "dd/MM/yyyy")
                    _genFn.ConvertToDate(strVDate, VDate, "dd/MM/yyyy")
                    strNarration = dtInput.Select("[UNIQUEID]='" & drVoucherMaster("UNIQUEID") & "'", "").FirstOrDefault.Item("NARRATION")
                    strAccountName = dtInput.Select("[UNIQUEID]='" & drVoucherMaster("UNIQUEID") & "'", "").FirstOrDefault.Item("ACCOUNTNAME")

                    With objVoucher
                        .RemoteId = If(IsDBNull(drVoucherMaster("REFNO")), drVoucherMaster("UNIQUEID"), drVoucherMaster("REFNO"))
                        .VoucherDate = VDate

                        If strAccountName = CashAccount Then
                            .VoucherType = Cylaza.Mediware.TallySDK.VoucherTypes.Cash
                        Else
                            .VoucherType = Cylaza.Mediware.TallySDK.VoucherTypes.Cash
                        End If

                        .Narration = If(Not IsDBNull(strNarration), strNarration, "")
                        .ReferenceNumber = If(IsDBNull(drVoucherMaster("REFNO")), drVoucherMaster("UNIQUEID"), drVoucherMaster("REFNO"))

                    End With

                    For Each drVoucherData In dtInput.Select("[UNIQUEID]='" & drVoucherMaster("UNIQUEID") & "'", "")
                        objVoucherItem = New Cylaza.Mediware.TallySDK.VoucherItem

                        dblDebitAmount = Val(drVoucherData("DEBIT"))
                        dblCreditAmount = Val(drVoucherData("CREDIT"))

                        Dim objDRNarration As Object = If(Not IsDBNull(drVoucherData("NARRATION")), drVoucherData("NARRATION"), "")

                        '----------------Debit
                        If dblDebitAmount > 0 Then
                            With objVoucherItem
                                .AmountType = Cylaza.Mediware.TallySDK.AmountType.Debit
                                .Amount = dblDebitAmount
                                .LedgerName = drVoucherData("ACCOUNTNAME")
                                ' This follows the same rule as in OPCollection.
                                If Not objDRNarration.Equals(strNarration) Then
                                    .Narration = objDRNarration
                                End If
                                If drVoucherData("ACCOUNTNAME") <> CashAccount And drVoucherData("ACCOUNTNAME") <> AdvanceAccount And drVoucherData("ACCOUNTNAME") <> CautionDepositAccount And drVoucherData("ACCOUNTNAME") <> DiscountAccount And drVoucherData("ACCOUNTNAME") <> WriteOffAccount AndAlso Not IsDBNull(drVoucherData("BNAME")) Then

                                    With .BankAllocationList
                                        CashAllocation = New Cylaza.Mediware.TallySDK.VoucherBankAllocation
                                        With CashAllocation
                                            .BankAllocationName = DateTime.Now.ToString("ddMMyyyyhhmmss") & Rnd(1500)
                                            .BankName = If(Not IsDBNull(drVoucherData("BNAME")), drVoucherData("BNAME"), "")
                                            .TransactionType = "Cheque/DD"
                                            .InstrumentNo = If(Not IsDBNull(drVoucherData("INSTRUMENTNO")), drVoucherData("INSTRUMENTNO"), "")
                                            .InstrumentDate = If(Not IsDBNull(drVoucherData("INSTRUMENTDATE")), drVoucherData("INSTRUMENTDATE"), Nothing)
                                            .Amount = dblDebitAmount
                                        End With
                                        .Add(CashAllocation)
                                    End With

                                End If
                            End With
                        End If

                        '--------------Credit
                        If dblCreditAmount > 0 Then
                            With objVoucherItem
                                .AmountType = Cylaza.Mediware.TallySDK.AmountType.Credit
                                .Amount = dblCreditAmount
                                .LedgerName = drVoucherData("ACCOUNTNAME")
                                If Not objDRNarration.Equals(strNarration) Then
                                    .Narration = objDRNarration
                                End If
                                With .BillReferenceList
                                    BillReference = New Cylaza.Mediware.TallySDK.VoucherBillReference
                                    With BillReference
                                        .ReferenceType = Cylaza.Mediware.TallySDK.BillReferenceType.New_Reference
                                        .BillReference = If(IsDBNull(drVoucherData("PATIENTID")), drVoucherData("UNIQUEID"), Right(drVoucherData("PATIENTID"), replacementLeadingCount))
                                        .Amount = dblCreditAmount
                                    End With
                                    .Add(BillReference)
                                End With

                            End With
                        End If

                        objVoucher.VoucherItems.Add(objVoucherItem)

                    Next

                    VoucherList.Add(objVoucher)

                Next

            End If

            ' The whole list, empty when no rows were stored, goes to CreateVoucher in one call;
            ' the response's Status then decides between download and warning.
            response = New VoucherResponse
            response = tallyInterface.CreateVoucher(VoucherList)

            strFrmDate = txtFrmDate.Value
            strToDate = txtToDate.Value
            _genFn.ConvertToDate(strFrmDate, FrmDate, "dd/MM/yyyy")
            _genFn.ConvertToDate(strToDate, ToDate, "dd/MM/yyyy")
            ' The file name is the type, the from-date as ddMMyyyy and "_Voucher.xml", such as
            ' OPCash_ followed by eight date digits and _Voucher.xml. The to-date does not appear
            ' in the name.
            filename = ddlXMLFileType.SelectedValue & "_" & _genFn.GetDateString(FrmDate, "ddMMyyyy") & "_Voucher.xml"

            'Dont remove, we are checking Whether xml is generated or not
            If response.Status = True Then
                ' DownloadXml ends the response, so on success no later line of this handler runs.
                DownloadXml(response.TallyXMLstring, filename)
            Else
                'Display details on error message 
                Dim ErrorMessageFriendly As String = response.FriendlyErrorMessage
                ' The friendly message is placed, as it is, between the single quotes of the
                ' ShowError call.
                _genFn.RunScript(Me, "ShowError('Warning','" + ErrorMessageFriendly + "');", True)

            End If

        Catch ex As System.Threading.ThreadAbortException
            ' This is Response.End ending the request after a download, not an error.
        Catch ex As Exception
            ' Every other failure, including a missing stored table, is logged here, and the user
            ' gets neither a file nor a message.
            _genFn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Replaces the page output with the given XML as a file attachment and ends the request. The
    ''' ThreadAbortException that Response.End raises reaches btnXMLGenerate_ServerClick, whose
    ''' dedicated Catch ignores it.
    ''' </summary>
    Protected Sub DownloadXml(xmlData As String, xmlFileName As String)
        ' Clear drops whatever page output is already buffered, so the file holds only the XML.
        Response.Clear()
        ' The attachment disposition makes the browser save the response under xmlFileName instead
        ' of showing it.
        Response.AddHeader("content-disposition", String.Format("attachment; filename={0}", xmlFileName))
        ' A generic binary content type, so the browser treats the XML as a file to download.
        Response.ContentType = "application/octet-stream"
        Response.Write(xmlData)
        ' Mono at times lets the page run on and render after Response.End, so the file is sent
        ' now and nothing written after it is.
        Response.Flush()
        Response.SuppressContent = True
        Response.[End]()
    End Sub

    ''' <summary>
    ''' Changing the type reloads the listing for the new type, so after a successful reload the
    ''' table kept in ViewState matches the selected type.
    ''' </summary>
    Protected Sub ddlXMLFileType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlXMLFileType.SelectedIndexChanged
        Try
            FillRepeater(True)
        Catch ex As Exception
            _genFn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
End Class
