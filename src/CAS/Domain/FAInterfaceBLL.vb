Imports Npgsql
Imports NpgsqlTypes

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Reads the Tally interface's settings and the accounting rows that are exported to Tally.
    ''' </summary>
    Public Class FAInterfaceBLL

        ''' <summary>
        ''' Lists the TALLYCOMPANY rows of one HO_CODE in TC_ID order. The code is passed as the
        ''' hocode parameter, not put into the SQL text, and Fill returns the columns as TC_ID and
        ''' TCC_COMPANYNAME.
        ''' </summary>
        Public Function GetTallyCompanies(ByVal hoCode As String) As DataTable
            Return Fill("TallyCompanies", "SELECT TC_ID, TCC_COMPANYNAME FROM TALLYCOMPANY WHERE HO_CODE = @hocode ORDER BY TC_ID", New NpgsqlParameter("hocode", hoCode))
        End Function

        ''' <summary>
        ''' Selects only TNC_NARRATION for one TNC_TYPE, in TNC_ID order. An unknown type gives an
        ''' empty table, not Nothing.
        ''' </summary>
        Public Function GetTallyNarrations(ByVal type As String) As DataTable
            Return Fill("TallyNarrations", "SELECT TNC_NARRATION FROM TALLYNARRATION WHERE TNC_TYPE = @type ORDER BY TNC_ID", New NpgsqlParameter("type", type))
        End Function

        ''' <summary>
        ''' Reads every TALLYSETTING row with no filter and no ORDER BY, so callers must not rely on
        ''' the row order.
        ''' </summary>
        Public Function GetTallySettings() As DataTable
            Return Fill("TallySettings", "SELECT TSC_PARAMID, CACC_DESC FROM TALLYSETTING")
        End Function

        ''' <summary>
        ''' Like each of the seven Get methods after it, this only passes its arguments to
        ''' GetLedgerRows. The type string, not the method called, picks the VOUCHERTYPE rows, so
        ''' any of these methods called with "OPCash" returns the same table.
        ''' </summary>
        Public Function GetOPConsolidateCashBills(ByVal fromDate As Date, ByVal toDate As Date, ByVal type As String, ByVal hoCode As String) As DataTable
            Return GetLedgerRows(fromDate, toDate, type, hoCode)
        End Function

        Public Function GetCautionDepositConsolidated(ByVal fromDate As Date, ByVal toDate As Date, ByVal type As String, ByVal hoCode As String) As DataTable
            Return GetLedgerRows(fromDate, toDate, type, hoCode)
        End Function

        Public Function GetAdvanceReceipts(ByVal fromDate As Date, ByVal toDate As Date, ByVal type As String, ByVal hoCode As String) As DataTable
            Return GetLedgerRows(fromDate, toDate, type, hoCode)
        End Function

        Public Function GetIPCashBillToBill(ByVal fromDate As Date, ByVal toDate As Date, ByVal type As String, ByVal hoCode As String) As DataTable
            Return GetLedgerRows(fromDate, toDate, type, hoCode)
        End Function

        Public Function GetOPCreditBilltoBill(ByVal fromDate As Date, ByVal toDate As Date, ByVal type As String, ByVal hoCode As String) As DataTable
            Return GetLedgerRows(fromDate, toDate, type, hoCode)
        End Function

        Public Function GetIPCreditBilltoBill(ByVal fromDate As Date, ByVal toDate As Date, ByVal type As String, ByVal hoCode As String) As DataTable
            Return GetLedgerRows(fromDate, toDate, type, hoCode)
        End Function

        Public Function GetOPCreditCollectionBtB(ByVal fromDate As Date, ByVal toDate As Date, ByVal type As String, ByVal hoCode As String) As DataTable
            Return GetLedgerRows(fromDate, toDate, type, hoCode)
        End Function

        Public Function GetIPCreditCollectionBtB(ByVal fromDate As Date, ByVal toDate As Date, ByVal type As String, ByVal hoCode As String) As DataTable
            Return GetLedgerRows(fromDate, toDate, type, hoCode)
        End Function

        ''' <summary>
        ''' The hospital's rows of one voucher type whose bill date lies in the range, both days
        ''' included, in the order they were entered.
        ''' </summary>
        Private Function GetLedgerRows(ByVal fromDate As Date, ByVal toDate As Date, ByVal type As String, ByVal hoCode As String) As DataTable
            ' Both dates are cut to .Date and sent as NpgsqlDbType.Date, so BETWEEN covers both
            ' end days in full: 10 to 11 March returns rows dated 11 March even if toDate was 11
            ' March 18:30. A fromDate after toDate matches nothing. ORDER BY BILDATE, ID sorts by
            ' ID within a day, although ID is not among the returned columns.
            Return Fill("LedgerDetails",
                "SELECT UNIQUEID, BILDATE, REFNO, TYP, ACCOUNTNAME, DEBIT, CREDIT, BNAME, INSTRUMENTNO, INSTRUMENTDATE, PATIENTID, PATIENTNAME, " &
                "CUSTOMERNAME, SWIPEMACHINENAME, FRMBIL, TOBIL, ACTBILLNO FROM TALLYLEDGERROW " &
                "WHERE VOUCHERTYPE = @type AND HO_CODE = @hocode AND BILDATE BETWEEN @fromdate AND @todate ORDER BY BILDATE, ID",
                New NpgsqlParameter("type", type), New NpgsqlParameter("hocode", hoCode),
                New NpgsqlParameter("fromdate", NpgsqlDbType.Date) With {.Value = fromDate.Date},
                New NpgsqlParameter("todate", NpgsqlDbType.Date) With {.Value = toDate.Date})
        End Function

    End Class

End Namespace
