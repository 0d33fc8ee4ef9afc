' Loads the data tables a session report needs for one computer and then totals the cash in
' drawer. The sub first turns the display type, account type and sale/stock-only choice into flags
' and comma-separated status lists. It then prepares order detail with SQLTempOrderDetailInSession
' and reads the headline summaries: sale, other product, stock-only, redeem and cash out. If all
' of these are empty, it resets the shared report tables to empty DataTables; otherwise it fills
' the detailed tables from the same status lists. Both paths end with
' SetAndGetTotalCashInDrawerDetail, DropSessionTempTable and the staff-code flag, in that order,
' and results go into shared fields rather than a return value.
Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient
Imports POSTypeClass
Imports pRoMiSeUtil.pRoMiSeUtil
Imports pRoMiSeProgramProperty
Imports POSMySQL

Partial Module SessionReportModule
    ''' <summary>
    ''' sessionID, computerID and the two dates appear only in SQLTempOrderDetailInSession, the
    ''' previous-session lookups, the terminal end-day query and the void history. Every other query
    ''' is keyed by POSComputerID and the status lists built below, and
    ''' specificOnlyReceiptWithPayType goes only to SQLTempOrderDetailInSession.
    ''' </summary>
    Friend Sub SetSessionDetailIntoDataTableAndCashInDrawer(ByVal dbUtil As CDBUtil, _
                                                            ByVal conn As MySqlConnection, _
                                                            ByVal sessionID As Integer, _
                                                            ByVal computerID As Integer, _
                                                            ByVal sessionStartDate As String, _
                                                            ByVal sessionEndDate As String, _
                                                            ByVal viewAccountType As ViewReceiptAccountType, _
                                                            ByVal displayType As SessionReportGlobal.DisplaySessionType, _
                                                            ByVal viewSaleAndStockOnlyType As DisplaySaleAndStockOnlyType, _
                                                            ByVal specificOnlyReceiptWithPayType As String)
        ' Set from the first row of the other-product sale summary and read only in the emptiness
        ' test that decides whether the detail tables are loaded.
        Dim showSessionSummary As Boolean
        Dim showDiscountDetailByPromotion As Boolean
        Dim isCloneTransaction As Boolean
        ' SessionFormForDisplay maps the display type to a SessionFormatType value; the result
        ' drives the promotion flag here, the cash-out status list, the Telralix tables and the
        ' cash-in-drawer total.
        Dim sessionFormatTypeInForm As Integer = SessionFormForDisplay(displayType)

        ' Format types not listed here, such as TelralixTelecomHasSale, keep the Boolean default
        ' of False. Only SaleAndStockModeInPrintSession enables the promotion discount detail.
        Select Case sessionFormatTypeInForm
            Case SessionReportGlobal.SessionFormatType.SessionModeStockOnly, _
                 SessionReportGlobal.SessionFormatType.SessionModeSaleAndStock
                showDiscountDetailByPromotion = False
            Case SessionReportGlobal.SessionFormatType.SaleAndStockModeInPrintSession
                ' This flag becomes the last argument of GetDiscountSummaryByPromotion when the
                ' detail tables are loaded.
                showDiscountDetailByPromotion = True
            Case SessionReportGlobal.SessionFormatType.SessionModelHasOnlySaleWithoutStock, SessionReportGlobal.SessionFormatType.NormalMode, SessionReportGlobal.SessionFormatType.HasOnlySaleModeWithStockInPrintSession
                showDiscountDetailByPromotion = False
        End Select

        ' Cleared on every call. It only becomes True for AccountB when
        ' POS2ReceiptAccountType is 2.
        isCloneTransaction = False

        ' Passed only to SQLTempOrderDetailInSession, together with isCloneTransaction; the
        ' summary queries take their own status lists instead.
        Dim strViewSummaryReceiptStatus As String
        Select Case viewAccountType
            Case ViewReceiptAccountType.AccountB
                strViewSummaryReceiptStatus = "4"

                ' POS2ReceiptAccountType is read from shared state; for AccountA or any other
                ' account type the clone flag stays False whatever its value.
                If POS2ReceiptAccountType = 2 Then 'If clone then show clone
                    isCloneTransaction = True
                End If

            Case ViewReceiptAccountType.AccountA
                strViewSummaryReceiptStatus = "8"
            Case Else
                ' Any account type other than A or B passes an empty string to the order detail
                ' preparation.
                strViewSummaryReceiptStatus = ""
        End Select

        ' Used by the department, product and product-from-group sale summaries; their stock-only
        ' counterparts pass GROUPSUMMARYSESSION_FOROTHERRECEIPT instead.
        Dim groupSummaryType As Integer

        ' DisplayByGroupAllSaleMode sums over all sale modes in both the group summary type and
        ' viewSaleSummaryBy. Every other product display type sums by sale mode. Both values are
        ' passed on to the summary queries unchanged.
        If _sessionFormat.DisplaySessionProductType = SessionFormat_Data.DisplaySessionProduct.DisplayByGroupAllSaleMode Then
            groupSummaryType = GROUPSUMMARYSESSION_FORALLSALEMODE
        Else
            groupSummaryType = GROUPSUMMARYSESSION_FOREACHSALEMODE
        End If

        ' True whenever PrintStockOnlyInSession differs from STOCKONLYINSESSSION_NOTDISPLAY; it
        ' gates the stock-only summary, the stock-only payment detail and the stock-only dept and
        ' product tables.
        Dim hasStockOnlySummary As Boolean
        Try
            If POSShopProperty("PrintStockOnlyInSession") <> STOCKONLYINSESSSION_NOTDISPLAY Then
                hasStockOnlySummary = True
            Else
                hasStockOnlySummary = False
            End If
        Catch ex As Exception
            ' Any exception while reading or comparing the property turns the stock-only summaries
            ' off rather than ending the load.
            hasStockOnlySummary = False
        End Try

        Dim statusForSaleInSession As String
        Dim statusForStockOutInSession As String
        Dim viewCashOutStatus As String
        ' Each status is a comma-separated list that goes straight into the queries. For example,
        ' CombineSaleAndStockOnlyTransaction gives sale "2, 11" and stock-out "5, 8, 12, 13".
        ' viewCashOutStatus is the status list for the stock-only summaries, not for the cash out
        ' query, which builds its own list.
        Select Case viewSaleAndStockOnlyType
            ' The combined type's sale and stock-out lists are exactly the union of the lists of
            ' the two single types below.
            Case DisplaySaleAndStockOnlyType.CombineSaleAndStockOnlyTransaction
                viewCashOutStatus = "- 99"
                statusForSaleInSession = "2, 11"
                statusForStockOutInSession = "5, 8, 12, 13"
            Case DisplaySaleAndStockOnlyType.OnlySaleTransaction
                viewCashOutStatus = "-99"
                statusForSaleInSession = "2"
                statusForStockOutInSession = "5, 8"
            Case DisplaySaleAndStockOnlyType.OnlyStockOnlyTransaction
                viewCashOutStatus = "-99"
                statusForSaleInSession = "11"
                statusForStockOutInSession = "12, 13"
            Case Else
                ' This fallback is the only case that passes status 11 to the stock-only
                ' summaries; the three named types pass -99 there, written "- 99" for the combined
                ' type.
                viewCashOutStatus = "11"
                statusForSaleInSession = "2"
                statusForStockOutInSession = "5, 8"
        End Select

        ' Used for the deposit transaction summary and handed to SetAndGetTotalCashInDrawerDetail
        ' at the end; the other payment queries take statusForSaleInSession.
        Dim viewPaySummaryReceiptStatus As String = "1, 3, 2"
        'Viewstatus for summary of paytype
        '-----------------------------------------------------------------------!

        Dim viewPayDetailReceiptStatus As String = "1, 5"

        'View Sale Detail
        ' Create datatable of product detail in the selected session
        If _sessionFormat.NoDecimalDigitForCalculatePrice = 0 Then
            ' A zero digit count is replaced with 6 and written back into the shared
            ' _sessionFormat, so every query in this call, and later calls, receive 6 instead of
            ' 0.
            _sessionFormat.NoDecimalDigitForCalculatePrice = 6
        End If

        ' Runs before any summary query. The later calls get no session ID or dates, only
        ' POSComputerID and status lists, so they depend on what this call prepares for the
        ' session; DropSessionTempTable runs after all of them.
        SQLTempOrderDetailInSession(dbUtil, _
                                    conn, _
                                    dtOrderTransactionField, _
                                    sessionID, _
                                    computerID, _
                                    sessionStartDate, _
                                    sessionEndDate, _
                                    POSShopID, _
                                    POSComputerID, _
                                    hasStockOnlySummary, _
                                    POSHasRedeemPoint, _
                                    strViewSummaryReceiptStatus, _
                                    isCloneTransaction, _
                                    specificOnlyReceiptWithPayType, _
                                    _sessionFormat.NoDecimalDigitForCalculatePrice)


        Dim viewSaleSummaryBy As Integer
        If _sessionFormat.DisplaySessionProductType = SessionFormat_Data.DisplaySessionProduct.DisplayByGroupAllSaleMode Then
            viewSaleSummaryBy = SALESUMMARYSESSION_BYALLSALEMODE
        Else
            viewSaleSummaryBy = SALESUMMARYSESSION_BYSALEMODE
        End If


        ' The headline sale summary uses the sale status list and the "1, 5" pay-detail statuses;
        ' its row count is one of the six values in the emptiness test below.
        dtSummarySession = GetSaleSummaryInSession(dbUtil, _
                                                   conn, _
                                                   POSComputerID, _
                                                   statusForSaleInSession, _
                                                   viewPayDetailReceiptStatus, _
                                                   viewSaleSummaryBy, _
                                                   GetCurrentLangIDForProductGroupName())
        ' Other-product summary with the same filters; PrintOtherProductDetail is its last
        ' argument, and only its first row's RecordCount is read below.
        dtSummarySessionOther = GetSaleSummaryOtherProductInSession(dbUtil, _
                                                                    conn, _
                                                                    POSComputerID, _
                                                                    statusForSaleInSession, _
                                                                    viewPayDetailReceiptStatus, _
                                                                    viewSaleSummaryBy, _
                                                                    _sessionFormat.PrintOtherProductDetail)

        If hasStockOnlySummary = False Then
            ' Empty tables rather than Nothing let the Rows.Count checks and the emptiness test
            ' further down run when stock-only printing is off.
            dtSessionStockOnlySummary = New DataTable
            dtSessionStockOnlySummaryOther = New DataTable
        Else
            ' Only reached when the read in the Try above succeeded. Value 2 uses the all-product
            ' query. Every other non-zero value uses the sale summary query. Both sum by DocType.
            If POSShopProperty("PrintStockOnlyInSession") = STOCKONLYINSESSSION_DISPLAYALLPRODUCT Then
                ' The all-product variant takes both the group-name and product-name language IDs,
                ' and the stock-only list viewCashOutStatus rather than the sale list.
                dtSessionStockOnlySummary = GetSaleAllProductSummaryDisplayInSession(dbUtil, _
                                                                                     conn, _
                                                                                     POSComputerID, _
                                                                                     viewCashOutStatus, _
                                                                                     viewPayDetailReceiptStatus, _
                                                                                     GROUPSUMMARYSESSION_FOROTHERRECEIPT, _
                                                                                     GetCurrentLangIDForProductGroupName(), _
                                                                                     GetCurrentLangIDForProductName())
            Else
                ' Reuses the headline sale summary query, but with viewCashOutStatus in place of
                ' the sale status list and receipt grouping in place of viewSaleSummaryBy.
                dtSessionStockOnlySummary = GetSaleSummaryInSession(dbUtil, _
                                                                    conn, _
                                                                    POSComputerID, _
                                                                    viewCashOutStatus, _
                                                                    viewPayDetailReceiptStatus, _
                                                                    SALESUMMARYSESSION_BYRECEIPT, _
                                                                    GetCurrentLangIDForProductGroupName())
            End If
            ' The other-product stock-only query always sums by DocType with False, whichever branch
            ' filled the main stock-only table.
            dtSessionStockOnlySummaryOther = GetSaleSummaryOtherProductInSession(dbUtil, _
                                                                                 conn, _
                                                                                 POSComputerID, _
                                                                                 viewCashOutStatus, _
                                                                                 viewPayDetailReceiptStatus, _
                                                                                 SALESUMMARYSESSION_BYRECEIPT, _
                                                                                 False)
        End If

        'Create summary flag of sale and stock only otherproduct
        If dtSummarySessionOther.Rows.Count = 0 Then
            showSessionSummary = False
        Else
            ' Only row 0 is examined, so the query is read as returning a single count row; a
            ' RecordCount of 0 and an empty table both give False.
            If dtSummarySessionOther.Rows(0)("RecordCount") = 0 Then
                showSessionSummary = False
            Else
                showSessionSummary = True
            End If
        End If
        Dim isStockOnlyHasOtherProduct As Boolean
        If dtSessionStockOnlySummaryOther.Rows.Count = 0 Then
            isStockOnlyHasOtherProduct = False
        Else
            ' Same test for the stock-only other-product table; when stock-only printing is off,
            ' that table is the empty DataTable created above, so the flag is False.
            If dtSessionStockOnlySummaryOther.Rows(0)("RecordCount") = 0 Then
                isStockOnlyHasOtherProduct = False
            Else
                isStockOnlyHasOtherProduct = True
            End If
        End If

        'Create data table for redeemSum
        If POSHasRedeemPoint = True Then
            ' Reads PrintStockOnlyInSession again to choose the redeem query's sixth argument:
            ' True only for the display-all-product value, False for every other value.
            If POSShopProperty("PrintStockOnlyInSession") = STOCKONLYINSESSSION_DISPLAYALLPRODUCT Then
                dtSessionRedeemSummary = GetRedeemSummaryInSession(dbUtil, _
                                                                   conn, _
                                                                   POSComputerID, _
                                                                   statusForSaleInSession, _
                                                                   False, _
                                                                   True, _
                                                                   GetCurrentLangIDForProductGroupName(), _
                                                                   GetCurrentLangIDForProductName())
            Else
                dtSessionRedeemSummary = GetRedeemSummaryInSession(dbUtil, _
                                                                   conn, _
                                                                   POSComputerID, _
                                                                   statusForSaleInSession, _
                                                                   False, _
                                                                   False, _
                                                                   GetCurrentLangIDForProductGroupName(), _
                                                                   GetCurrentLangIDForProductName())
            End If
        Else
            ' Without redeem points the table is empty, so its Rows.Count of 0 adds nothing to the
            ' emptiness test below.
            dtSessionRedeemSummary = New DataTable
        End If

        'Create data table for session cash out
        dtSessionCashOut = New DataTable
        ' dtSessionCashOut was reset to an empty table just above, so with the feature off it
        ' stays empty rather than keeping the previous call's rows.
        If POSHasCashOutFeature = True Then
            ' Base statuses are 4 and 3; status 5 is appended only in NormalMode for the current
            ' or complete session. For example, NormalMode with CurrentSession gives "4, 3, 5",
            ' while any other format or display type keeps "4, 3".
            Dim cashoutstatus As String = "4, 3"

            If sessionFormatTypeInForm = SessionReportGlobal.SessionFormatType.NormalMode Then
                Select Case displayType
                    Case SessionReportGlobal.DisplaySessionType.CurrentSession, SessionReportGlobal.DisplaySessionType.CompleteSession
                        cashoutstatus = cashoutstatus & ", 5"
                End Select
            End If

            ' Only a PrintCashOutInSeparateBlock value of 99 flips the fourth argument to True;
            ' the two calls are otherwise identical.
            If pRoMiSeProgramProperty.ProgramPropertyFunction.GetProgramPropertyValue(POSProgramPropertyList, CType(ProgramProperty.PrintCashOutInSeparateBlock, Integer), 0) = 99 Then
                dtSessionCashOut = GetCashInOutOrderDetailInSession(dbUtil, conn, POSComputerID, True, False, cashoutstatus, False, _sessionFormat.NoDecimalDigitForCalculatePrice)
            Else
                dtSessionCashOut = GetCashInOutOrderDetailInSession(dbUtil, conn, POSComputerID, False, False, cashoutstatus, False, _sessionFormat.NoDecimalDigitForCalculatePrice)
            End If
        End If

        ' Six results decide whether anything more is loaded: sale summary rows, the other-product
        ' count, stock-only summary rows, the stock-only other-product count, redeem rows and
        ' cash-out rows. If all are empty, the detail queries are skipped.
        If dtSummarySession.Rows.Count = 0 And showSessionSummary = False And _
            dtSessionStockOnlySummary.Rows.Count = 0 And _
            isStockOnlyHasOtherProduct = False And _
            dtSessionRedeemSummary.Rows.Count = 0 And _
            dtSessionCashOut.Rows.Count = 0 Then

            ' With nothing to report, each report table is replaced by an empty DataTable and the
            ' unfinished total is set to 0, so code reading these fields finds empty tables rather
            ' than rows from a previous call.
            ViewSessionDate = Nothing

            dtSessionDetail = New DataTable
            dtSessionDept = New DataTable
            dtSessionProduct = New DataTable
            dtSessionProductFromGroup = New DataTable
            dtSessionShop = New DataTable
            dtSessionTransSummary = New DataTable
            dtSessionVoidTransaction = New DataTable
            dtSessionVoidSalePrice = New DataTable
            dtSessionVoidOrderFromHistory = New DataTable
            dtSessionCloneTransactionDetail = New DataTable
            dtSessionDiscountDetail = New DataTable
            dtSessionDiscountByPromotion = New DataTable
            dtSessionPayType = New DataTable
            dtSessionPayByCashDetailByPaidStaff = New DataTable
            dtSessionPayByCreditCardDetail = New DataTable
            dtSessionPayByCM = New DataTable
            dtSessionAllPaymentNote = New DataTable
            dtSessionMaxMinReceiptNumber = New DataTable
            dtSessionDepositTransaction = New DataTable
            dtSessionCashOut = New DataTable
            dtSummaryPreviousSession = New DataTable
            dtPreviousSessionCashOut = New DataTable
            dtCurrentCustomerInSession = New DataTable
            dtSessionBankAccountInfo = New DataTable
            dtSessionNumberOfBillDetail = New DataTable
            dtSessionTransSummaryBySaleMode = New DataTable
            dtSessionTotalPaymentBySaleMode = New DataTable
            dtStockOnlyDetail = New DataTable
            dtSessionStockOnlyDept = New DataTable
            dtSessionStockOnlyProduct = New DataTable
            dtSessionStockOnlyProductFromGroup = New DataTable
            dtTelralixCustomSummary = New DataTable
            dtTelralixCustomStockOnlySummary = New DataTable
            dtSessionRedeemDept = New DataTable
            dtSessionRedeemProduct = New DataTable
            dtSessionRedeemProductFromGroup = New DataTable
            dtSessionCurrencyExchange = New DataTable
            dtSessionOtherIncome = New DataTable
            dclTotalPriceForUnFinishTransaction = 0
            dtSessionTerminalEndDay = New DataTable
            dtSessionQuestionDetail = New DataTable
        Else

            ' Loads the session header. SessionDate from its first row becomes ViewSessionDate for
            ' the promotion discount query, and is read again directly for the previous-session,
            ' customer and unfinished-transaction queries.
            dtSessionDetail = GetSelectSessionDetail(dbUtil, conn, POSComputerID)
            If dtSessionDetail.Rows.Count <> 0 Then
                ViewSessionDate = CType(dtSessionDetail.Rows(0)("SessionDate"), Date)
            Else
                ' No header row leaves ViewSessionDate as Nothing; the previous-session and
                ' unfinished-total blocks below check the same row count and fall back to empty
                ' tables and 0.
                ViewSessionDate = Nothing
            End If


            ' The department, product and product-without-department summaries share the sale
            ' status list, the pay-detail list and groupSummaryType, differing in which name
            ' language IDs they take.
            dtSessionDept = GetSaleDeptSummaryInSession(dbUtil, _
                                                        conn, _
                                                        POSComputerID, _
                                                        statusForSaleInSession, _
                                                        viewPayDetailReceiptStatus, _
                                                        groupSummaryType, _
                                                        GetCurrentLangIDForProductGroupName(), _
                                                        GetCurrentLangIDForProductDeptName)


            dtSessionProduct = GetSaleProductSummaryInSession(dbUtil, _
                                                              conn, _
                                                              POSComputerID, _
                                                              statusForSaleInSession, _
                                                              viewPayDetailReceiptStatus, _
                                                              groupSummaryType, _
                                                              GetCurrentLangIDForProductGroupName(), _
                                                              GetCurrentLangIDForProductDeptName(), _
                                                              GetCurrentLangIDForProductName)


            dtSessionProductFromGroup = GetSaleProductSummaryDeptNotDisplayInSession(dbUtil, _
                                                                                     conn, _
                                                                                     POSComputerID, _
                                                                                     statusForSaleInSession, _
                                                                                     viewPayDetailReceiptStatus, _
                                                                                     groupSummaryType, _
                                                                                     GetCurrentLangIDForProductGroupName(), _
                                                                                     GetCurrentLangIDForProductName)

            dtSessionShop = GetSaleShopSummaryInSession(dbUtil, conn, POSComputerID, statusForSaleInSession, viewPayDetailReceiptStatus)
            ' The same query runs twice, its last argument being the Boolean rendered as the
            ' string "False" or "True"; the True run fills the by-sale-mode table.
            dtSessionTransSummary = GetTransactionSummaryInSession(dbUtil, conn, POSComputerID, statusForSaleInSession, CStr(False))

            dtSessionTransSummaryBySaleMode = GetTransactionSummaryInSession(dbUtil, conn, POSComputerID, statusForSaleInSession, CStr(True))

            dtSessionTotalPaymentBySaleMode = GetPayDetailSumaryBySaleMode(dbUtil, conn, POSComputerID, statusForSaleInSession, _sessionFormat.NoDecimalDigitForCalculatePrice)

            ' FrontSystemType is read from the main property store and converted to Integer for
            ' each of the three calls that need it: the min/max receipt, void transaction and
            ' clone queries.
            dtSessionMaxMinReceiptNumber = GetTransactionMinMaxReceiptInSession(dbUtil, conn, _
                                                                                POSComputerID, _
                                                                                CType(POSMainProperty("FrontSystemType"), Integer), _
                                                                                statusForSaleInSession)
            ' Void transactions and void sale prices filter by statusForStockOutInSession, so
            ' OnlySaleTransaction gives them statuses 5 and 8 and the combined type gives 5, 8, 12
            ' and 13.
            dtSessionVoidTransaction = GetVoidTransactionDetailInSession(dbUtil, conn, POSComputerID, CType(POSMainProperty("FrontSystemType"), Integer), statusForStockOutInSession)

            dtSessionVoidSalePrice = GetVoidOrderSummaryInSession(dbUtil, conn, POSComputerID, statusForStockOutInSession)

            dtSessionDiscountDetail = GetDiscountDetailInSession(dbUtil, conn, POSComputerID, statusForSaleInSession, viewPayDetailReceiptStatus)

            ' ViewSessionDate, set from the header row above, is formatted for MySQL and passed
            ' with the shop ID and the promotion flag chosen at the top.
            dtSessionDiscountByPromotion = GetDiscountSummaryByPromotion(dbUtil, conn, POSComputerID, _
                                                                         statusForSaleInSession, _
                                                                         viewPayDetailReceiptStatus, _
                                                                         FormatDateForMySQL(ViewSessionDate), _
                                                                         POSShopID, _
                                                                         showDiscountDetailByPromotion)

            ' The payment type summary passes False as its fifth argument; the credit card,
            ' payment note, cash-by-staff and currency tables use the same sale status list and
            ' digit count.
            dtSessionPayType = GetPayDetailSummaryInSession(dbUtil, conn, POSComputerID, statusForSaleInSession, False, _sessionFormat.NoDecimalDigitForCalculatePrice)


            If _sessionFormat.PrintPayByCashDetailByPaidStaff = True Then
                dtSessionPayByCashDetailByPaidStaff = GetPayByCashDetailByPaidStaffInSession(dbUtil, conn, _
                                                                                             POSComputerID, _
                                                                                             statusForSaleInSession, _
                                                                                             _sessionFormat.NoDecimalDigitForCalculatePrice)
            Else
                dtSessionPayByCashDetailByPaidStaff = New DataTable
            End If


            dtSessionPayByCreditCardDetail = GetPayByCreditCardSummaryInSession(dbUtil, conn, POSComputerID, statusForSaleInSession, _sessionFormat.NoDecimalDigitForCalculatePrice)

            dtSessionAllPaymentNote = GetPaymentNoteDetailInSession(dbUtil, conn, POSComputerID, statusForSaleInSession, _sessionFormat.NoDecimalDigitForCalculatePrice)

            ' The credit-money summary takes no status list, only the False flag and the digit
            ' count.
            dtSessionPayByCM = GetPayByCreditMoneySummaryInSession(dbUtil, conn, POSComputerID, False, _sessionFormat.NoDecimalDigitForCalculatePrice)

            ' Deposits use the "1, 3, 2" pay-summary statuses instead of the sale status list.
            dtSessionDepositTransaction = GetDepositTransactionSummaryInSession(dbUtil, conn, POSComputerID, viewPaySummaryReceiptStatus, False, _sessionFormat.NoDecimalDigitForCalculatePrice)

            ' Currency exchange is queried only when POSExchangeCurrncyFeature is on; otherwise
            ' the table is empty.
            If POSExchangeCurrncyFeature = True Then
                dtSessionCurrencyExchange = GetCurrencyExchangeSummaryInSession(dbUtil, conn, _
                                                                                POSComputerID, _
                                                                                statusForSaleInSession, _
                                                                                _sessionFormat.NoDecimalDigitForCalculatePrice)
            Else
                dtSessionCurrencyExchange = New DataTable
            End If

            ' Terminal end-day detail needs both per-terminal databases and a current or complete
            ' session; apart from the order detail preparation, this is the only query that uses
            ' sessionStartDate and sessionEndDate.
            If POSUseDatabaseForEachTerminal = True Then

                Select Case displayType
                    Case SessionReportGlobal.DisplaySessionType.CurrentSession, SessionReportGlobal.DisplaySessionType.CompleteSession
                        dtSessionTerminalEndDay = GetSessionTerminalEndDayDetail(dbUtil, conn, POSShopID, sessionStartDate, sessionEndDate)
                    Case Else
                        dtSessionTerminalEndDay = New DataTable
                End Select
            Else
                dtSessionTerminalEndDay = New DataTable
            End If

            ' For the current or complete session, the void history is requested for computer -1;
            ' otherwise it uses the computerID parameter. POSComputerID is passed separately as
            ' the seventh argument.
            If _sessionFormat.PrintVoidOrderDetail = True Then
                Dim printComputerID As Integer
                Select Case displayType
                    Case SessionReportGlobal.DisplaySessionType.CurrentSession, SessionReportGlobal.DisplaySessionType.CompleteSession
                        printComputerID = -1
                    Case Else
                        printComputerID = computerID
                End Select
                dtSessionVoidOrderFromHistory = GetDeleteOrderSummaryInSession(dbUtil, conn, _
                                                                               True, _
                                                                               statusForSaleInSession, _
                                                                               statusForStockOutInSession, _
                                                                               POSShopID, _
                                                                               printComputerID, _
                                                                               POSComputerID, _
                                                                               _sessionFormat.NoDecimalDigitForCalculatePrice)
            Else
                dtSessionVoidOrderFromHistory = New DataTable
            End If

            ' Clone totals are loaded only for the ByNumberOfClone clone type; every other type
            ' gets an empty table.
            If POSCloneTransactionType = CloneTransactionType.ByNumberOfClone Then
                dtSessionCloneTransactionDetail = GetSessionTotalCloneAndDiffAmountReceipt(dbUtil, conn, POSComputerID, CType(POSMainProperty("FrontSystemType"), Integer), statusForSaleInSession, _sessionFormat.NoDecimalDigitForCalculatePrice)
            Else
                dtSessionCloneTransactionDetail = New DataTable
            End If

            'Create data table of last session detail
            If dtSessionDetail.Rows.Count <> 0 Then
                ' Previous-session sales and previous cash in/out take sessionID, computerID, the
                ' shop ID and the header's session date; the customer count takes only the date
                ' and shop ID.
                dtSummaryPreviousSession = GetPreviousSessionSaleDetail(dbUtil, conn, dtOrderTransactionField, sessionID, computerID, POSShopID, FormatDateForMySQL(CDate(dtSessionDetail.Rows(0)("SessionDate"))), False, _sessionFormat.NoDecimalDigitForCalculatePrice)
                dtCurrentCustomerInSession = GetTotalCurrentCustomer(dbUtil, conn, CDate(dtSessionDetail.Rows(0)("SessionDate")), POSShopID)

                If POSHasCashOutFeature = True Then
                    dtPreviousSessionCashOut = GetPreviousCashInOutSummary(dbUtil, conn, sessionID, computerID, POSShopID, FormatDateForMySQL(CDate(dtSessionDetail.Rows(0)("SessionDate"))), _sessionFormat.NoDecimalDigitForCalculatePrice)
                Else
                    dtPreviousSessionCashOut = New DataTable
                End If

            Else
                dtSummaryPreviousSession = New DataTable
                dtCurrentCustomerInSession = New DataTable
                ' Without a header row, the cash-out table loaded before the emptiness test is
                ' also cleared, so no cash-out rows are reported for this call.
                dtSessionCashOut = New DataTable
                dtPreviousSessionCashOut = New DataTable
            End If

            ' Starts empty; it is filled only when HasBankAccountFeature is 1 or 2 and the display
            ' type matches. Any other value leaves it empty.
            dtSessionBankAccountInfo = New DataTable
            If POSShopProperty("HasBankAccountFeature") <> 0 Then

                Dim hasBankAccountFeature As Object = POSShopProperty("HasBankAccountFeature")
                If hasBankAccountFeature = 1 Then
                    Select Case displayType
                        ' Value 1 accepts every display type whose enum value lies from
                        ' DisplayEndDayArchiveSession through CurrentSession, so the result
                        ' depends on the declared order of DisplaySessionType.
                        Case SessionReportGlobal.DisplaySessionType.DisplayEndDayArchiveSession To SessionReportGlobal.DisplaySessionType.CurrentSession
                            dtSessionBankAccountInfo = GetSessionBankAccountDetailFromSessionDetailTemp(dbUtil, conn, POSComputerID)
                    End Select
                ElseIf hasBankAccountFeature = 2 Then
                    Select Case displayType
                        ' Value 2 narrows this to the current and complete session only.
                        Case SessionReportGlobal.DisplaySessionType.CurrentSession, _
                             SessionReportGlobal.DisplaySessionType.CompleteSession
                            dtSessionBankAccountInfo = GetSessionBankAccountDetailFromSessionDetailTemp(dbUtil, conn, POSComputerID)
                    End Select
                End If
            End If

            ' The bill-count detail loads only when PrintNumberOfBillDetail equals 1.
            If pRoMiSeProgramProperty.ProgramPropertyFunction.GetProgramPropertyValue(POSProgramPropertyList, ProgramProperty.PrintNumberOfBillDetail, 0) = 1 Then
                dtSessionNumberOfBillDetail = GetNumberPrintBillDetailInSession(dbUtil, conn, POSComputerID)
            Else
                dtSessionNumberOfBillDetail = New DataTable
            End If

            If hasStockOnlySummary = True Then
                ' The stock-only payment detail needs stock-only printing on and either summary
                ' rows or a non-zero other-product count; otherwise it is empty.
                If dtSessionStockOnlySummary.Rows.Count <> 0 Or isStockOnlyHasOtherProduct = True Then

                    dtStockOnlyDetail = GetStockOnlyPaymentInSession(dbUtil, conn, POSComputerID)
                Else
                    dtStockOnlyDetail = New DataTable
                End If


                ' Reset first, so these tables stay empty when the summary has no rows or the
                ' setting is not the default one.
                dtSessionStockOnlyDept = New DataTable
                dtSessionStockOnlyProduct = New DataTable
                dtSessionStockOnlyProductFromGroup = New DataTable
                If dtSessionStockOnlySummary.Rows.Count <> 0 Then
                    ' Only the default-setting value of PrintStockOnlyInSession loads the dept and
                    ' product breakdowns; with the all-product value these three tables stay
                    ' empty.
                    If POSShopProperty("PrintStockOnlyInSession") = STOCKONLYINSESSSION_DISPLAYBYDEFAULTSETTING Then
                        ' These are the same three queries as the sale breakdown, but with
                        ' viewCashOutStatus and GROUPSUMMARYSESSION_FOROTHERRECEIPT in place of
                        ' the sale status list and groupSummaryType.
                        dtSessionStockOnlyDept = GetSaleDeptSummaryInSession(dbUtil, _
                                                                             conn, _
                                                                             POSComputerID, _
                                                                             viewCashOutStatus, _
                                                                             viewPayDetailReceiptStatus, _
                                                                             GROUPSUMMARYSESSION_FOROTHERRECEIPT, _
                                                                             GetCurrentLangIDForProductGroupName(), _
                                                                             GetCurrentLangIDForProductDeptName)


                        dtSessionStockOnlyProduct = GetSaleProductSummaryInSession(dbUtil, _
                                                                                   conn, _
                                                                                   POSComputerID, _
                                                                                   viewCashOutStatus, _
                                                                                   viewPayDetailReceiptStatus, _
                                                                                   GROUPSUMMARYSESSION_FOROTHERRECEIPT, _
                                                                                   GetCurrentLangIDForProductGroupName(), _
                                                                                   GetCurrentLangIDForProductDeptName(), _
                                                                                   GetCurrentLangIDForProductName)

                        dtSessionStockOnlyProductFromGroup = GetSaleProductSummaryDeptNotDisplayInSession(dbUtil, _
                                                                                                          conn, _
                                                                                                          POSComputerID, _
                                                                                                          viewCashOutStatus, _
                                                                                                          viewPayDetailReceiptStatus, _
                                                                                                          GROUPSUMMARYSESSION_FOROTHERRECEIPT, _
                                                                                                          GetCurrentLangIDForProductGroupName(), _
                                                                                                          GetCurrentLangIDForProductName)
                    End If
                End If
            Else
                dtStockOnlyDetail = New DataTable
                dtSessionStockOnlyDept = New DataTable
                dtSessionStockOnlyProduct = New DataTable
                dtSessionStockOnlyProductFromGroup = New DataTable
            End If

            'Create data table for redeemSum
            If POSHasRedeemPoint = True Then
                ' Redeem breakdowns follow the stock-only pattern: reset to empty, then filled
                ' only when the redeem summary has rows and PrintStockOnlyInSession is the
                ' default-setting value.
                dtSessionRedeemDept = New DataTable
                dtSessionRedeemProduct = New DataTable
                dtSessionRedeemProductFromGroup = New DataTable
                If dtSessionRedeemSummary.Rows.Count <> 0 Then

                    If POSShopProperty("PrintStockOnlyInSession") = STOCKONLYINSESSSION_DISPLAYBYDEFAULTSETTING Then
                        ' Redeem queries take the sale status list but no pay-detail statuses or
                        ' grouping type.
                        dtSessionRedeemDept = GetRedeemDeptSummaryInSession(dbUtil, conn, POSComputerID, statusForSaleInSession, GetCurrentLangIDForProductGroupName(), GetCurrentLangIDForProductDeptName)

                        dtSessionRedeemProduct = GetRedeemProductSummaryInSession(dbUtil, conn, POSComputerID, statusForSaleInSession, GetCurrentLangIDForProductGroupName(), GetCurrentLangIDForProductDeptName(), GetCurrentLangIDForProductName)

                        dtSessionRedeemProductFromGroup = GetRedeemProductSummaryDeptNotDisplayInSession(dbUtil, conn, POSComputerID, statusForSaleInSession, GetCurrentLangIDForProductGroupName(), GetCurrentLangIDForProductName)
                    End If
                End If

            Else
                dtSessionRedeemDept = New DataTable
                dtSessionRedeemProduct = New DataTable
                dtSessionRedeemProductFromGroup = New DataTable

            End If


            ' The stock-only Telralix table is reset on every load, while dtTelralixCustomSummary
            ' is set in both branches below.
            dtTelralixCustomStockOnlySummary = New DataTable
            If sessionFormatTypeInForm = SessionReportGlobal.SessionFormatType.TelralixTelecomHasSale Then

                ' Only the TelralixTelecomHasSale format reads the mapping-session summary. The
                ' last argument False gives the sale table and True the stock-only table, both
                ' with the sale status list.
                dtTelralixCustomSummary = GetSaleSummaryInSessionFromMappingSession(dbUtil, _
                                                                        conn, _
                                                                        POSComputerID, _
                                                                        statusForSaleInSession, _
                                                                        viewPayDetailReceiptStatus, _
                                                                        False)
                ' The stock-only version runs only when the stock-only summary has rows, so with
                ' stock-only printing off it stays empty.
                If dtSessionStockOnlySummary.Rows.Count > 0 Then

                    dtTelralixCustomStockOnlySummary = GetSaleSummaryInSessionFromMappingSession(dbUtil, _
                                                                          conn, _
                                                                          POSComputerID, _
                                                                          statusForSaleInSession, _
                                                                          viewPayDetailReceiptStatus, _
                                                                          True)
                End If
            Else
                dtTelralixCustomSummary = New DataTable
            End If

            ' Other income is loaded whenever the detail tables are loaded, with the
            ' dtOtherIncomeField definition and the False flag.
            dtSessionOtherIncome = GetOtherIncomeInSession(dbUtil, conn, _
                                                           dtOtherIncomeField, _
                                                           POSComputerID, _
                                                           statusForSaleInSession, _
                                                           False, _
                                                           _sessionFormat.NoDecimalDigitForCalculatePrice)

            ' Question data loads only when PrintQuestionDataInSession is set.
            If _sessionFormat.PrintQuestionDataInSession = True Then
                dtSessionQuestionDetail = GetQuestionDefineDataInSession(dbUtil, conn, POSComputerID, statusForSaleInSession)
            Else
                dtSessionQuestionDetail = New DataTable
            End If

            'Select Unfinish Total Price
            If dtSessionDetail.Rows.Count <> 0 Then
                Dim isDisplayUnFinishTransactionSummary As Boolean
                ' DisplayTodayType always includes the unfinished total, and CurrentSession
                ' includes it only when the session date is today. For example, a current session
                ' dated yesterday gives 0; other display types also give 0.
                Select Case displayType
                    Case SessionReportGlobal.DisplaySessionType.DisplayTodayType
                        isDisplayUnFinishTransactionSummary = True

                    Case SessionReportGlobal.DisplaySessionType.CurrentSession
                        ' The comparison is exact: Now.Date carries midnight, so a SessionDate
                        ' holding a non-midnight time does not match.
                        If Now.Date = dtSessionDetail.Rows(0)("SessionDate") Then
                            isDisplayUnFinishTransactionSummary = True
                        Else
                            isDisplayUnFinishTransactionSummary = False
                        End If
                    Case Else
                        isDisplayUnFinishTransactionSummary = False
                End Select

                If isDisplayUnFinishTransactionSummary = True Then
                    ' The unfinished total is looked up by session date and shop, not by computer.
                    dclTotalPriceForUnFinishTransaction = GetTotalPriceForUnFinishTransaction(dbUtil, conn, FormatDateForMySQL(CDate(dtSessionDetail.Rows(0)("SessionDate"))), _
                                                                                              POSShopID)
                Else
                    dclTotalPriceForUnFinishTransaction = 0
                End If
            Else
                dclTotalPriceForUnFinishTransaction = 0
            End If
        End If

        ' Runs on both paths after the tables above are set, with the format type, the sale status
        ' list and the pay-summary statuses; an empty session reaches it with the empty tables.
        SetAndGetTotalCashInDrawerDetail(dbUtil, _
                                         conn, _
                                         displayType, _
                                         sessionFormatTypeInForm, _
                                         statusForSaleInSession, _
                                         viewPaySummaryReceiptStatus)

        ' Called last among the database steps, after every query above and the cash-in-drawer
        ' total, with the computer ID and the redeem flag.
        DropSessionTempTable(dbUtil, conn, POSComputerID, POSHasRedeemPoint)


        ' Refreshed from IsSessionNotPrintStaffCode on every load, on both paths.
        bolNotPrintStaffCodeInSession = IsSessionNotPrintStaffCode()
    End Sub
End Module
