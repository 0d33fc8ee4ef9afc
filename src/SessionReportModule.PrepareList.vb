Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports POSTypeClass
Imports pRoMiSeUtil
Imports pRoMiSeProgramProperty
Partial Module SessionReportModule

    ''' <summary>
    ''' Fills sessionReportList with the printable lines of a shift, daily or end-of-day report,
    ''' reading the module-level tables (dtSessionDetail, dtSummarySession, dtSessionShop,
    ''' dtSessionDiscountDetail, dtSessionTransSummary and the rest), which must already be loaded.
    ''' The list passed in is replaced, not appended to. Several tables are read at row 0 without a
    ''' count check, so whenever dtSessionDetail has rows, dtSessionDiscountDetail,
    ''' dtSessionTransSummary and dtCurrentCustomerInSession must each hold at least one row.
    ''' </summary>
    Friend Sub PrepareSessionListForThisSession(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal viewByStaff As Data_StaffDetail, ByVal sessionStaff As Data_StaffDetail, ByVal viewAccountType As ViewReceiptAccountType, ByVal displayType As DisplaySessionType, ByVal saleStockOnlyType As DisplaySaleAndStockOnlyType, ByRef sessionReportList As List(Of FrontReportForBackOffice_Data))
        ' The display type is mapped once to a session form constant. That value later decides
        ' whether the Telralix group summary is added and where the stock-only summary sits
        ' relative to the drawer section. It is also passed to the promotion-discount and question
        ' sections.
        Dim sessionForm As Integer = SessionFormForDisplay(displayType)
        ' The parameter is ByRef, so the caller's variable is pointed at this new list. Any list
        ' the caller passed in is dropped, and the caller gets this list back even on the early
        ' exit.
        sessionReportList = New List(Of FrontReportForBackOffice_Data)
        ' With no session rows, the list is left empty with no header or footer.
        If dtSessionDetail.Rows.Count = 0 Then GoTo EndOfSub

        ' Header and receipt-number lines are inserted first, and every later section appends
        ' after them. The order of calls in this method is therefore the order of lines on the
        ' printed report.
        Call InsertSessionHeaderAndReceiptNumberIntoList(dbUtil, conn, viewByStaff, sessionStaff, viewAccountType, displayType, saleStockOnlyType, sessionReportList)

        ' Both loop counters are Short, so any loop here can index at most 32767 rows. j serves
        ' the redeem loop, the sale-mode property loop and the inner cash in/out loop, while i
        ' drives the outer loops.
        Dim i, j As Short
        ' -100 marks "nothing seen yet" for both sale mode and shop, so it must never be a real
        ' ShopID or SaleMode value.
        Dim saleMode As Integer = -100
        ' Holds the ShopID of the group being built. A change in ShopID between consecutive rows
        ' triggers the flush of the previous shop and the printing of the new shop header.
        Dim previousShopID As Integer = -100
        ' Holds one SessionSummary per sale mode of the current shop, in the order the sale modes
        ' appear. After the loop it holds only the entries of the last shop, and that array is
        ' what InsertSessionStockOnlySummary receives further down.
        Dim summarySale() As SessionSummary = {}
        ' Reused as a scratch string for shop headers, sale-mode headers and later the redeem
        ' summary title.
        Dim displayString As String = ""
        ' Grouping works on consecutive rows only, so dtSummarySession must be ordered by ShopID
        ' and then SaleMode. Unsorted rows would repeat shop or sale-mode headers and split their
        ' sums.
        For i = 0 To dtSummarySession.Rows.Count - 1
            ' A new shop closes the last sale mode of the previous shop using the computed
            ' item-code setting, then prints the new shop header. Example: rows for shop 1 mode 1,
            ' shop 1 mode 2 and shop 2 mode 1 flush shop 1 when the third row is read.
            If previousShopID <> dtSummarySession.Rows(i)("ShopID") Then
                ' The first row has nothing before it, so no flush happens while previousShopID
                ' still holds the -100 marker.
                If previousShopID <> -100 Then
                    Dim printItemCode As Boolean
                    ' printItemCode decides how the last sale-mode summary of the shop is printed
                    ' and whether a product-group summary for the whole shop follows it. Example:
                    ' under DisplayByEachSaleModeAndPrintGroupForAllSaleMode, a shop whose
                    ' summarySale holds two entries gets False, and one with a single entry gets
                    ' True.
                    Select Case _sessionFormat.DisplaySessionProductType
                        Case SessionFormat_Data.DisplaySessionProduct.DisplayByEachSaleModeAndPrintGroupForAllSaleMode
                            ' With product display on, a shop with more than one sale mode prints
                            ' its summary without item codes and then adds a product-group summary
                            ' across all its sale modes. A shop with a single sale mode keeps item
                            ' codes and gets no group summary.
                            If summarySale.Length > 1 Then
                                printItemCode = False
                            Else
                                printItemCode = True
                            End If
                        ' Under this setting every shop gets the product-group summary, whatever
                        ' its number of sale modes.
                        Case SessionFormat_Data.DisplaySessionProduct.DisplayByGroupAllSaleMode
                            printItemCode = False
                        ' Any other product display setting prints item codes and never adds the
                        ' group summary.
                        Case Else
                            printItemCode = True
                    End Select
                    ' saleMode still holds the previous shop's last sale mode here, because it is
                    ' reset only after this flush. The whole summarySale array of that shop is
                    ' passed with it.
                    Call InsertSaleModeSummary(dbUtil, conn, saleMode, summarySale, printItemCode, "", sessionReportList)
                    If printItemCode = False Then
                        ' The full dtSummarySession table is passed along with the shop ID, and
                        ' the callee picks that shop's rows across all of its sale modes.
                        Call InsertProductGroupSummaryForAllSaleMode(dbUtil, conn, previousShopID, dtSummarySession, sessionReportList)
                    End If
                End If
                ' The shop header is the code and name joined by a colon. For example, ShopCode 01
                ' and ShopName Main give "01:Main".
                displayString = dtSummarySession.Rows(i)("ShopCode") & ":" & dtSummarySession.Rows(i)("ShopName")
                Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, displayString, "", "", True)
                ' This must be set before the sale-mode check below, which compares only against
                ' the current row.
                previousShopID = dtSummarySession.Rows(i)("ShopID")
                ' Resetting saleMode to the marker makes the sale-mode branch below open a new
                ' entry for the first row of the new shop. This happens even when that row has the
                ' same SaleMode as the previous shop's last row. It also stops that branch from
                ' closing a sale mode that was already flushed above.
                saleMode = -100
                ' Empties the per-shop array, so that summarySale.Length counts only the sale
                ' modes of the current shop when printItemCode is chosen.
                ReDim summarySale(-1)
            End If

            ' Consecutive rows with the same SaleMode inside one shop skip this branch and add
            ' into the same entry below.
            If saleMode <> dtSummarySession.Rows(i)("SaleMode") Then
                ' Skips the close for the first sale mode of each shop, because saleMode was reset
                ' to the marker.
                If saleMode <> -100 Then
                    ' Closing a sale mode inside a shop always passes False. Only the last sale
                    ' mode of a shop, flushed on a shop change or after the loop, uses the
                    ' computed printItemCode.
                    Call InsertSaleModeSummary(dbUtil, conn, saleMode, summarySale, False, "", sessionReportList)
                    ' A blank line separates one sale mode's summary from the next sale-mode
                    ' header within the same shop. No blank line is added here after a shop's last
                    ' sale mode.
                    Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False)
                End If

                ' Grows the array by one and keeps the old entries. Example: with two entries,
                ' Length goes from 2 to 3, and the new slot is index 2, which is the Length - 1
                ' used on the next lines.
                ReDim Preserve summarySale(summarySale.Length)
                ' The sums below always write to the last entry, so the new entry must exist
                ' before any row of this sale mode is added.
                summarySale(summarySale.Length - 1) = New SessionSummary
                saleMode = dtSummarySession.Rows(i)("SaleMode")
                summarySale(summarySale.Length - 1).SaleMode = saleMode
                ' ReturnSaleModeText is called with False here, and the same call labels the
                ' per-sale-mode bill-detail lines near the end.
                displayString = ReturnSaleModeText(saleMode, False)
                ' A sale mode with no display text gets no header line, but its amounts are still
                ' summed.
                If displayString <> "" Then
                    Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, displayString, "", "", True)
                End If
            End If
            ' TotalAmount, TotalSalePrice and TotalDiscount are read without null checks. Example:
            ' two rows of the same sale mode with TotalSalePrice 120 and 80 leave SummaryPrice at
            ' 200.
            summarySale(summarySale.Length - 1).SummaryAmount += dtSummarySession.Rows(i)("TotalAmount")
            summarySale(summarySale.Length - 1).SummaryPrice += dtSummarySession.Rows(i)("TotalSalePrice")
            summarySale(summarySale.Length - 1).SummaryDiscount += dtSummarySession.Rows(i)("TotalDiscount")

            ' Adds the department and product detail that belongs to this summary row, keyed by
            ' its SaleMode.
            Call InsertSessionSummaryByDeptGroup("SaleMode", dtSummarySession.Rows(i)("SaleMode"), dtSummarySession.Rows(i), dtSessionDept, dtSessionProduct, dtSessionProductFromGroup, False, sessionReportList)
        Next

        ' Flushes the last shop after the loop. This block repeats the shop-change logic inside
        ' the loop, so the two must be changed together.
        If previousShopID <> -100 Then
            Dim printItemCode As Boolean
            Select Case _sessionFormat.DisplaySessionProductType
                Case SessionFormat_Data.DisplaySessionProduct.DisplayByEachSaleModeAndPrintGroupForAllSaleMode
                    If summarySale.Length > 1 Then
                        printItemCode = False
                    Else
                        printItemCode = True
                    End If
                Case SessionFormat_Data.DisplaySessionProduct.DisplayByGroupAllSaleMode
                    printItemCode = False
                Case Else
                    printItemCode = True
            End Select
            ' Nothing resets saleMode or summarySale after the last row, so they still hold that
            ' shop's final sale mode and all of its entries. When dtSummarySession is empty,
            ' previousShopID keeps the marker and this flush never runs.
            Call InsertSaleModeSummary(dbUtil, conn, saleMode, summarySale, printItemCode, "", sessionReportList)
            If printItemCode = False Then
                Call InsertProductGroupSummaryForAllSaleMode(dbUtil, conn, previousShopID, dtSummarySession, sessionReportList)
            End If
        End If

        ' This blank line separates the sale summaries from the shop totals. It is left out
        ' together with those totals when the summary is suppressed.
        If Not _sessionFormat.SkipPrintPaymentAndSummaryType = SessionFormat_Data.SkipPrintPaymentType.NotPrintPaymentDetailAndShopSummary Then
            Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False)
        End If
        ' A Decimal set to Nothing starts at 0. totalSale is handed to
        ' InsertSessionOtherProductDetail first, and the shop totals below are added to whatever
        ' it holds after that call.
        Dim totalSale As Decimal = Nothing

        If dtSummarySessionOther.Rows.Count > 0 Then
            ' Called only when dtSummarySessionOther has rows. Otherwise totalSale stays 0 until
            ' the shop totals are added.
            Call InsertSessionOtherProductDetail(dbUtil, conn, totalSale, sessionReportList)
        End If

        ' Only the Telralix session form gets the extra group summary, placed after the sale
        ' summaries and before the shop totals.
        If sessionForm = SESSIONFORM_TELRALIX Then
            Call InsertSessionSummaryGroupForTelralix(dbUtil, conn, sessionReportList)
        End If

        Dim dataDisplayType As String
        ' The title depends only on displayType. EndDay and EndTerminalDay get their own texts,
        ' and CloseSession, AllSessionInOneDay and every other type fall through to the Shift
        ' Close text. Each text comes from GetLanguageText, with the English wording passed as the
        ' last argument.
        Select Case displayType
            Case DisplaySessionType.EndDay
                dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 15, "Daily Summary")
            Case DisplaySessionType.EndTerminalDay
                dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 16, "End Day")
            Case Else
                dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 17, "Shift Close")
        End Select

        If Not _sessionFormat.SkipPrintPaymentAndSummaryType = SessionFormat_Data.SkipPrintPaymentType.NotPrintPaymentDetailAndShopSummary Then
            ' CloseSession puts the title in the third column, and the other types put it in the
            ' first.
            If displayType = DisplaySessionType.CloseSession Then
                ' The two branches differ only in which column carries the title. The line type
                ' and the last flag are the same.
                Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_AccrossPage, "", "", dataDisplayType, True)
            Else
                Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_AccrossPage, dataDisplayType, "", "", True)
            End If
        End If
        Dim dataAmount As String

        ' Adds one line per row of dtSessionShop, with the shop code and name on the left and the
        ' formatted TotalSalePrice on the right.
        For i = 0 To dtSessionShop.Rows.Count - 1
            If Not _sessionFormat.SkipPrintPaymentAndSummaryType = SessionFormat_Data.SkipPrintPaymentType.NotPrintPaymentDetailAndShopSummary Then
                dataDisplayType = dtSessionShop.Rows(i)("ShopCode") & ":" & dtSessionShop.Rows(i)("ShopName")
                dataAmount = Format(dtSessionShop.Rows(i)("TotalSalePrice"), StringFormat_Price)
                ' TotalSalePrice is formatted here and added to totalSale below without a null
                ' check.
                Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
            End If
            ' Shop totals go into totalSale even when the shop lines are suppressed, so Total Sale
            ' stays the same whichever print setting is chosen.
            totalSale += dtSessionShop.Rows(i)("TotalSalePrice")
        Next

        If dtSummarySessionOther.Rows.Count > 0 Then
            Dim addPriceOther As Decimal = Nothing
            For i = 0 To dtSummarySessionOther.Rows.Count - 1
                ' Null prices are skipped. This sum is only printed here and is not added to
                ' totalSale.
                If Not IsDBNull(dtSummarySessionOther.Rows(i)("TotalSalePrice")) Then
                    addPriceOther += dtSummarySessionOther.Rows(i)("TotalSalePrice")
                End If
            Next
            ' Only a positive sum is printed, so a zero or negative total of other products adds
            ' no line. Example: rows of 40, null and 15 print 55.
            If addPriceOther > 0 Then
                If Not _sessionFormat.SkipPrintPaymentAndSummaryType = SessionFormat_Data.SkipPrintPaymentType.NotPrintPaymentDetailAndShopSummary Then
                    dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 18, "อื่น ๆ (นอกรายการ)")
                    dataAmount = Format(addPriceOther, StringFormat_Price)
                    Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
                End If
            End If
        End If

        ' Each discount column counts only when it is non-null and greater than zero. Zero and
        ' negative values change neither totalSale nor the Discount line. Example: shop sales 1000
        ' and 200 with a voucher discount of 50 give Sub Total 1150.
        Dim totalDiscount As Decimal = Nothing
        ' Only row 0 of dtSessionDiscountDetail is read, so any further rows are ignored. Each
        ' discount is subtracted from totalSale and added to totalDiscount in the same step, which
        ' keeps the Discount line equal to what Sub Total lost.
        If Not IsDBNull(dtSessionDiscountDetail.Rows(0)("PricePromotionDiscount")) Then
            If dtSessionDiscountDetail.Rows(0)("PricePromotionDiscount") > 0 Then
                totalSale += -dtSessionDiscountDetail.Rows(0)("PricePromotionDiscount")
                totalDiscount += dtSessionDiscountDetail.Rows(0)("PricePromotionDiscount")
            End If
        End If
        If Not IsDBNull(dtSessionDiscountDetail.Rows(0)("VoucherDiscount")) Then
            If dtSessionDiscountDetail.Rows(0)("VoucherDiscount") > 0 Then
                totalSale += -dtSessionDiscountDetail.Rows(0)("VoucherDiscount")
                totalDiscount += dtSessionDiscountDetail.Rows(0)("VoucherDiscount")
            End If
        End If
        If Not IsDBNull(dtSessionDiscountDetail.Rows(0)("MemberDiscount")) Then
            If dtSessionDiscountDetail.Rows(0)("MemberDiscount") > 0 Then
                totalSale += -dtSessionDiscountDetail.Rows(0)("MemberDiscount")
                totalDiscount += dtSessionDiscountDetail.Rows(0)("MemberDiscount")
            End If
        End If
        If Not IsDBNull(dtSessionDiscountDetail.Rows(0)("StaffDiscount")) Then
            If dtSessionDiscountDetail.Rows(0)("StaffDiscount") > 0 Then
                totalSale += -dtSessionDiscountDetail.Rows(0)("StaffDiscount")
                totalDiscount += dtSessionDiscountDetail.Rows(0)("StaffDiscount")
            End If
        End If
        If Not IsDBNull(dtSessionDiscountDetail.Rows(0)("CouponDiscount")) Then
            If dtSessionDiscountDetail.Rows(0)("CouponDiscount") > 0 Then
                totalSale += -dtSessionDiscountDetail.Rows(0)("CouponDiscount")
                totalDiscount += dtSessionDiscountDetail.Rows(0)("CouponDiscount")
            End If
        End If

        ' Three columns from two tables are combined here: OtherPercentDiscount,
        ' EachProductOtherDiscount and OtherAmountDiscount. If OtherPercentDiscount is null, the
        ' variable stays 0 and the other two are still added.
        Dim OtherTransactionPercentDiscount As Decimal = Nothing
        ' Example: OtherPercentDiscount 20, EachProductOtherDiscount 5 and OtherAmountDiscount 10
        ' combine to 35. That 35 is taken from totalSale and added to the Discount line.
        If Not IsDBNull(dtSessionDiscountDetail.Rows(0)("OtherPercentDiscount")) Then
            If dtSessionDiscountDetail.Rows(0)("OtherPercentDiscount") > 0 Then
                OtherTransactionPercentDiscount = dtSessionDiscountDetail.Rows(0)("OtherPercentDiscount")
            Else
                ' A zero or negative percent discount leaves the combined value at 0 before the
                ' other two parts are added.
                OtherTransactionPercentDiscount = 0
            End If
        End If

        If Not IsDBNull(dtSessionDiscountDetail.Rows(0)("EachProductOtherDiscount")) Then
            If dtSessionDiscountDetail.Rows(0)("EachProductOtherDiscount") > 0 Then
                OtherTransactionPercentDiscount += dtSessionDiscountDetail.Rows(0)("EachProductOtherDiscount")
            End If
        End If

        ' OtherAmountDiscount comes from row 0 of dtSessionTransSummary, not from the
        ' discount-detail table.
        If Not IsDBNull(dtSessionTransSummary.Rows(0)("OtherAmountDiscount")) Then
            If dtSessionTransSummary.Rows(0)("OtherAmountDiscount") > 0 Then
                OtherTransactionPercentDiscount += dtSessionTransSummary.Rows(0)("OtherAmountDiscount")
            End If
        End If

        If OtherTransactionPercentDiscount > 0 Then
            totalSale += -OtherTransactionPercentDiscount
        End If

        ' Each part was added only when positive, so this value is never negative. The unguarded
        ' add therefore matches the guarded subtraction above.
        totalDiscount += OtherTransactionPercentDiscount

        ' Discount and Sub Total are printed as a pair. Sub Total is totalSale as it stands now:
        ' any amount left by the other-product call, plus shop totals, minus every positive
        ' discount. Service charge, other income and VAT adjustments are applied after this.
        If Not _sessionFormat.SkipPrintPaymentAndSummaryType = SessionFormat_Data.SkipPrintPaymentType.NotPrintPaymentDetailAndShopSummary Then
            dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 149, "Discount")
            dataAmount = Format(totalDiscount, StringFormat_Price)
            Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)

            dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 134, "Sub Total")
            dataAmount = Format(totalSale, StringFormat_Price)
            Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
        End If
        ' serviceCharge starts at 0 and stays 0 when the column is null.
        Dim serviceCharge As Decimal = Nothing
        Dim dataCount As String
        ' otherExcludeVAT holds three different values in turn: the Exclude VAT amount, then the
        ' exempt VAT, then Sale Before VAT. Each use assigns it before reading it.
        Dim otherExcludeVAT As Decimal

        ' When DisplayReceiptVATableType is 2, service charge and other income are shown without
        ' their VAT. Service-charge VAT, ExcludeVAT and other-income VAT are then shown together
        ' on one Exclude VAT line. Example: service 100, income 30, service VAT 7, ExcludeVAT 0
        ' and income VAT 2.10 give lines of 100, 30 and 9.10, and add 139.10 to totalSale.
        If POSShopProperty("DisplayReceiptVATableType") = 2 Then
            If Not IsDBNull(dtSessionTransSummary.Rows(0)("ServiceCharge")) Then serviceCharge = dtSessionTransSummary.Rows(0)("ServiceCharge")
            ' A zero or negative service charge is neither printed nor added to totalSale.
            If serviceCharge > 0 Then
                If Not _sessionFormat.SkipPrintPaymentAndSummaryType = SessionFormat_Data.SkipPrintPaymentType.NotPrintPaymentDetailAndShopSummary Then
                    dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 25, "Service charge")
                    dataAmount = Format(serviceCharge, StringFormat_Price)
                    Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
                End If
                totalSale += serviceCharge
            End If
            Dim otherIncome As Decimal = Nothing
            Dim otherIncomeVAT As Decimal = Nothing

            ' Each income row prints three columns: the name, the income without VAT and
            ' IncomeCount formatted as an amount. The call takes the amount before the count.
            For i = 0 To dtSessionOtherIncome.Rows.Count - 1
                ' Writes "" back into the shared DataTable row, so later readers of
                ' dtSessionOtherIncome also see an empty name instead of DBNull.
                If IsDBNull(dtSessionOtherIncome.Rows(i)("DisplayName")) Then dtSessionOtherIncome.Rows(i)("DisplayName") = ""
                If Not _sessionFormat.SkipPrintPaymentAndSummaryType = SessionFormat_Data.SkipPrintPaymentType.NotPrintPaymentDetailAndShopSummary Then
                    dataDisplayType = dtSessionOtherIncome.Rows(i)("DisplayName")
                    dataCount = Format(dtSessionOtherIncome.Rows(i)("IncomeCount"), StringFormat_Amount)
                    dataAmount = Format(dtSessionOtherIncome.Rows(i)("Income"), StringFormat_Price)
                    Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, dataDisplayType, dataAmount, dataCount, False)
                End If
                ' Income and IncomeVAT are added without a null check, so these columns must be
                ' non-null for every row.
                otherIncome += dtSessionOtherIncome.Rows(i)("Income")
                otherIncomeVAT += dtSessionOtherIncome.Rows(i)("IncomeVAT")
            Next
            ' Only the income without VAT is added here. Its VAT goes into the combined Exclude
            ' VAT line below.
            totalSale += otherIncome

            otherExcludeVAT = Nothing
            ' ServiceChargeVAT sets the value here, so the ExcludeVAT and income VAT are added on
            ' top of it rather than on top of an earlier total.
            If Not IsDBNull(dtSessionTransSummary.Rows(0)("ServiceChargeVAT")) Then otherExcludeVAT = dtSessionTransSummary.Rows(0)("ServiceChargeVAT")
            If Not IsDBNull(dtSessionTransSummary.Rows(0)("ExcludeVAT")) Then otherExcludeVAT += dtSessionTransSummary.Rows(0)("ExcludeVAT")
            otherExcludeVAT += otherIncomeVAT

            ' Only a positive combined value is printed and added. If a negative ExcludeVAT
            ' outweighs the other two parts, the whole combined amount is dropped.
            If otherExcludeVAT > 0 Then
                If Not _sessionFormat.SkipPrintPaymentAndSummaryType = SessionFormat_Data.SkipPrintPaymentType.NotPrintPaymentDetailAndShopSummary Then
                    dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 26, "Exclude VAT")
                    dataAmount = Format(otherExcludeVAT, StringFormat_Price)
                    Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
                End If
                totalSale += otherExcludeVAT
            End If
        Else
            ' For every other VAT display type, the service-charge line includes its VAT. Example:
            ' service 100 and VAT 7 print 107 and add 107 to totalSale.
            If Not IsDBNull(dtSessionTransSummary.Rows(0)("ServiceCharge")) Then serviceCharge = dtSessionTransSummary.Rows(0)("ServiceCharge")
            If Not IsDBNull(dtSessionTransSummary.Rows(0)("ServiceChargeVAT")) Then serviceCharge += dtSessionTransSummary.Rows(0)("ServiceChargeVAT")
            If serviceCharge > 0 Then
                If Not _sessionFormat.SkipPrintPaymentAndSummaryType = SessionFormat_Data.SkipPrintPaymentType.NotPrintPaymentDetailAndShopSummary Then
                    dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 25, "Service charge")
                    dataAmount = Format(serviceCharge, StringFormat_Price)
                    Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
                End If
                totalSale += serviceCharge
            End If
            Dim otherIncome As Decimal = Nothing
            Dim otherIncomeVAT As Decimal = Nothing

            For i = 0 To dtSessionOtherIncome.Rows.Count - 1
                If IsDBNull(dtSessionOtherIncome.Rows(i)("DisplayName")) Then dtSessionOtherIncome.Rows(i)("DisplayName") = ""
                If Not _sessionFormat.SkipPrintPaymentAndSummaryType = SessionFormat_Data.SkipPrintPaymentType.NotPrintPaymentDetailAndShopSummary Then
                    dataDisplayType = dtSessionOtherIncome.Rows(i)("DisplayName")
                    dataCount = Format(dtSessionOtherIncome.Rows(i)("IncomeCount"), StringFormat_Amount)
                    ' Each income line here shows income plus its VAT. Example: Income 30 and
                    ' IncomeVAT 2.10 print 32.10 on that row.
                    dataAmount = Format(dtSessionOtherIncome.Rows(i)("Income") + dtSessionOtherIncome.Rows(i)("IncomeVAT"), StringFormat_Price)
                    Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, dataDisplayType, dataAmount, dataCount, False)
                End If
                otherIncome += dtSessionOtherIncome.Rows(i)("Income")
                otherIncomeVAT += dtSessionOtherIncome.Rows(i)("IncomeVAT")
            Next

            ' Income and its VAT both go into totalSale here, so no part of them is left for an
            ' Exclude VAT line.
            totalSale += (otherIncome + otherIncomeVAT)

            ' In this branch ExcludeVAT stands alone and counts only when positive. A null, zero
            ' or negative value prints nothing and leaves totalSale unchanged.
            If Not IsDBNull(dtSessionTransSummary.Rows(0)("ExcludeVAT")) Then
                If dtSessionTransSummary.Rows(0)("ExcludeVAT") > 0 Then
                    otherExcludeVAT = dtSessionTransSummary.Rows(0)("ExcludeVAT")
                    If Not _sessionFormat.SkipPrintPaymentAndSummaryType = SessionFormat_Data.SkipPrintPaymentType.NotPrintPaymentDetailAndShopSummary Then
                        dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 26, "Exclude VAT")
                        dataAmount = Format(otherExcludeVAT, StringFormat_Price)
                        Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
                    End If
                    totalSale += otherExcludeVAT
                End If
            End If
        End If

        ' Replaces DBNull with 0 in the shared row, and later code relies on that. Exempt VAT is
        ' printed negated and subtracted, so 25 exempt prints -25 and lowers Total Sale by 25.
        If IsDBNull(dtSessionTransSummary.Rows(0)("TransactionExemptVAT")) Then dtSessionTransSummary.Rows(0)("TransactionExemptVAT") = 0
        ' This is read after the null replacement above, so the value is never DBNull here.
        otherExcludeVAT = dtSessionTransSummary.Rows(0)("TransactionExemptVAT")

        ' Any non-zero value counts. A negative exempt amount therefore prints a positive figure
        ' and raises Total Sale.
        If Not otherExcludeVAT = 0 Then
            If Not _sessionFormat.SkipPrintPaymentAndSummaryType = SessionFormat_Data.SkipPrintPaymentType.NotPrintPaymentDetailAndShopSummary Then
                dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 152, "Exempt VAT")
                dataAmount = Format(-otherExcludeVAT, StringFormat_Price)
                Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
            End If
            totalSale += -otherExcludeVAT
        End If

        ' The blank line and Total Sale are printed even when payment detail and the shop summary
        ' are suppressed.
        Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False)

        ' Total Sale shows the running totalSale at this point. After this, totalSale changes only
        ' in the earlier-shift section.
        dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 27, "Total Sale")
        dataAmount = Format(totalSale, StringFormat_Price)
        Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)

        Dim totalPayPrice As Decimal = Nothing
        ' totalPayPrice sums TotalPayPrice over every payment-type row without a null check, and
        ' stays 0 for an empty table. Deposit and outstanding-payment tables are summed
        ' separately.
        For i = 0 To dtSessionPayType.Rows.Count - 1
            totalPayPrice += dtSessionPayType.Rows(i)("TotalPayPrice")
        Next

        ' Exact Decimal comparison. Any gap between what was paid and the computed total is
        ' printed as a rounding line, followed by the paid total. Example: computed 1289.10 and
        ' paid 1289.25 print 0.15 and 1289.25.
        If Not totalSale = totalPayPrice Then
            dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 28, "ยอดจากการปัดเศษ")
            ' The rounding amount is paid minus computed, so it is negative when less was paid.
            ' Example: computed 500.00 and paid 499.75 print -0.25 and then 499.75.
            dataAmount = Format(totalPayPrice - totalSale, StringFormat_Price)
            Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
            dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 29, "ยอดรวมทั้งหมด")
            dataAmount = Format(totalPayPrice, StringFormat_Price)
            Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
        End If

        ' The VAT breakdown prints only while program property 77 is 0. Sale Before VAT is VATable
        ' minus VAT, so 1070 and 70 give 1000.
        If GetProgramPropertyValue(POSProgramPropertyList, 77, 0) = 0 Then
            ' Writes 0 over DBNull in the shared row, so the subtraction below and any later
            ' reader get numbers.
            If IsDBNull(dtSessionTransSummary.Rows(0)("TransactionVAT")) Then dtSessionTransSummary.Rows(0)("TransactionVAT") = 0
            If IsDBNull(dtSessionTransSummary.Rows(0)("TransactionVATable")) Then dtSessionTransSummary.Rows(0)("TransactionVATable") = 0

            otherExcludeVAT = dtSessionTransSummary.Rows(0)("TransactionVATable") - dtSessionTransSummary.Rows(0)("TransactionVAT")
            dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 30, "Sale Before VAT")
            dataAmount = Format(otherExcludeVAT, StringFormat_Price)
            Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)

            dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 31, "Total VAT")
            ' Total VAT prints the stored TransactionVAT, which is 0 if the column was null.
            dataAmount = Format(dtSessionTransSummary.Rows(0)("TransactionVAT"), StringFormat_Price)
            Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
        End If

        ' Deposit and outstanding-payment receipts are printed separately and are never added to
        ' totalSale or totalPayPrice.
        Dim payByDeposit As Decimal = Nothing
        For i = 0 To dtSessionDepositTransaction.Rows.Count - 1
            payByDeposit += dtSessionDepositTransaction.Rows(i)("TotalPayPrice")
        Next

        ' Any non-zero deposit sum is printed, negative included, after a blank line.
        If Not payByDeposit = 0 Then
            Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False)

            dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 32, "รับเงินจากการมัดจำ")
            dataAmount = Format(payByDeposit, StringFormat_Price)
            Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
        End If

        Dim payByOldCredit As Decimal = Nothing
        For i = 0 To dtSessionPayByCM.Rows.Count - 1
            payByOldCredit += dtSessionPayByCM.Rows(i)("TotalPayPrice")
        Next

        ' The same rule as the deposit total applies: any non-zero sum is printed after a blank
        ' line.
        If Not payByOldCredit = 0 Then
            Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False)

            dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 33, "รับเงินจากการจ่ายเงินที่ค้างชำระ")
            dataAmount = Format(payByOldCredit, StringFormat_Price)
            Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
        End If

        Dim cashOutInPeriod As Decimal = Nothing
        ' cashOutInPeriod is handed to InsertCashInOutInSession first. Previous-session cash
        ' in/out is added to it further down.
        If POSHasCashOutFeature Then
            ' Runs only with the cash-out feature on. Otherwise cashOutInPeriod stays 0 until
            ' earlier-shift cash in/out is added.
            Call InsertCashInOutInSession(dbUtil, conn, dtSessionCashOut, cashOutInPeriod, sessionReportList)
        End If

        ' Promotion discounts are inserted whatever the skip setting is, after the cash in/out
        ' section and before the payment lists.
        Call InsertDiscountByPromotionInList(dbUtil, conn, sessionForm, sessionReportList)
        ' This section requires SkipPrintPaymentType.Print exactly. The earlier sections only
        ' excluded NotPrintPaymentDetailAndShopSummary, so other skip values keep the summary but
        ' drop the payment lists.
        If _sessionFormat.SkipPrintPaymentAndSummaryType = SessionFormat_Data.SkipPrintPaymentType.Print Then
            Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False)
            dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 36, "วิธีการจ่ายเงิน")
            ' The payment-method header passes True as the last argument, as the other section
            ' headers in this method do.
            Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, dataDisplayType, "", "", True)

            ' Iterates the same rows that were summed into totalPayPrice, so the listed payments
            ' add up to that total.
            For i = 0 To dtSessionPayType.Rows.Count - 1
                ' Two type IDs get fixed labels. Every other type uses its PayTypeName column.
                Select Case dtSessionPayType.Rows(i)("TypeID")
                    Case 1004
                        dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 37, "ยอดจากมัดจำครั้งก่อน")
                    Case 1100
                        dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 38, "จ่ายด้วย") & " PTT Blue Card"
                    Case Else
                        dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 38, "จ่ายด้วย") & " " & dtSessionPayType.Rows(i)("PayTypeName")
                End Select

                dataAmount = Format(dtSessionPayType.Rows(i)("TotalPayPrice"), StringFormat_Price)
                ' With NoReceiptPerPayment set, a third column shows the NoOfPay count next to the
                ' amount.
                If _sessionFormat.NoReceiptPerPayment = False Then
                    Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
                Else
                    dataCount = Format(dtSessionPayType.Rows(i)("NoOfPay"), StringFormat_Amount)
                    Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, dataDisplayType, dataAmount, dataCount, False)
                End If

                ' Cash detail by paid staff needs both TypeID 1 and the format flag. TypeID 2
                ' always gets credit-card detail.
                If (dtSessionPayType.Rows(i)("TypeID") = 1) And (_sessionFormat.PrintPayByCashDetailByPaidStaff = True) Then
                    ' Cash detail by paid staff is inserted directly under the cash payment line,
                    ' before its payment notes.
                    Call InsertPayByCashByPaidStaff(dbUtil, conn, sessionReportList)
                End If
                If dtSessionPayType.Rows(i)("TypeID") = 2 Then
                    ' Credit-card detail follows the TypeID 2 line in the same position.
                    Call InsertPayByCreditCardDetail(dbUtil, conn, sessionReportList)
                End If

                ' Every payment type, including the two with fixed labels, gets its payment notes
                ' right after its own line and any cash or card detail.
                Call InsertPaymentNoteInSession(dbUtil, conn, dtSessionPayType.Rows(i)("TypeID"), sessionReportList)
            Next

            ' Deposit payments get their own header and list, still inside the Print-only block.
            If dtSessionDepositTransaction.Rows.Count > 0 Then
                dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 39, "เงินที่มาจากการมัดจำ")
                Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, dataDisplayType, "", "", True)
                For i = 0 To dtSessionDepositTransaction.Rows.Count - 1
                    dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 38, "จ่ายด้วย") & " " & dtSessionDepositTransaction.Rows(i)("PayTypeName")
                    dataAmount = Format(dtSessionDepositTransaction.Rows(i)("TotalPayPrice"), StringFormat_Price)
                    If _sessionFormat.NoReceiptPerPayment = False Then
                        Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
                    Else
                        dataCount = Format(dtSessionDepositTransaction.Rows(i)("NoOfPay"), StringFormat_Amount)
                        Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, dataDisplayType, dataAmount, dataCount, False)
                    End If
                Next
            End If
        End If

        ' The outstanding-payment list uses the same Print-only condition and the same two- or
        ' three-column layout as the deposit list.
        If _sessionFormat.SkipPrintPaymentAndSummaryType = SessionFormat_Data.SkipPrintPaymentType.Print Then
            If dtSessionPayByCM.Rows.Count > 0 Then
                dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 42, "วิธีการจ่ายเงินที่ค้างชำระ")
                Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, dataDisplayType, "", "", True)
                For i = 0 To dtSessionPayByCM.Rows.Count - 1
                    dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 38, "จ่ายด้วย") & " " & dtSessionPayByCM.Rows(i)("PayTypeName")
                    dataAmount = Format(dtSessionPayByCM.Rows(i)("TotalPayPrice"), StringFormat_Price)
                    If _sessionFormat.NoReceiptPerPayment = False Then
                        Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
                    Else
                        dataCount = Format(dtSessionPayByCM.Rows(i)("NoOfPay"), StringFormat_Amount)
                        Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, dataDisplayType, dataAmount, dataCount, False)
                    End If
                Next
            End If
        End If
        ' Currency exchange is added only when that feature is on, whatever the skip setting.
        If POSExchangeCurrncyFeature Then
            Call InsertCurrencyExchangeInSession(dbUtil, conn, sessionReportList)
        End If

        ' When dtStockOnlyDetail has rows, the stock-only summary appears exactly once. For the
        ' Meldemex form it comes here, before the drawer section; for any other form it comes
        ' after the void section. It receives summarySale, which by now holds only the last shop's
        ' sale modes.
        If dtStockOnlyDetail.Rows.Count > 0 And sessionForm = SESSIONFORM_MELDEMEX Then
            Call InsertSessionStockOnlySummary(dbUtil, conn, summarySale, sessionReportList)
        End If

        ' These three flags are set by the Select below. They control the drawer section and the
        ' earlier-shift section further down.
        Dim printDiffAmountTypeData As PrintDiffAmountType
        Dim printCashDetail As Boolean
        Dim calculateShortOverData As Boolean
        ' EndDay and EndTerminalDay never print previous-shift detail, and their drawer section
        ' depends on PrintCashInDrawerForEndDay. AllSessionInOneDay and CloseSession use the configured
        ' diff type. Any other type always prints the diff amount. For all non-end-day types,
        ' previous-shift detail prints only while program property 19 is 0.
        Select Case displayType
            Case DisplaySessionType.EndDay, DisplaySessionType.EndTerminalDay
                ' Example: EndDay with NotPrint turns off diff printing and skips the whole drawer
                ' section. Any other value uses the configured diff type and runs the drawer
                ' section.
                If _sessionFormat.PrintCashInDrawerForEndDay = SessionFormat_Data.PrintCashInDrawerForEndDayType.NotPrint Then
                    printDiffAmountTypeData = PrintDiffAmountType.NoPrintDiffAmount
                    calculateShortOverData = False
                Else
                    printDiffAmountTypeData = GetSessionPrintDiffAmountType()
                    calculateShortOverData = True
                End If
                printCashDetail = False
            Case DisplaySessionType.AllSessionInOneDay, DisplaySessionType.CloseSession
                printDiffAmountTypeData = GetSessionPrintDiffAmountType()
                If GetProgramPropertyValue(POSProgramPropertyList, 19, 0) = 0 Then
                    printCashDetail = True
                Else
                    printCashDetail = False
                End If
                calculateShortOverData = True
            Case Else
                printDiffAmountTypeData = PrintDiffAmountType.PrintDiffAmount
                If GetProgramPropertyValue(POSProgramPropertyList, 19, 0) = 0 Then
                    printCashDetail = True
                Else
                    printCashDetail = False
                End If
                calculateShortOverData = True
        End Select

        ' When this is False, no drawer block is printed for any computer, whatever
        ' cashInDrawerDetailList holds.
        If calculateShortOverData Then
            Dim totalCash As Decimal
            ' One drawer block is printed per entry of cashInDrawerDetailList, labelled with its
            ' computer name.
            For Each cashDetail As CashInDrawerInSession_Data In cashInDrawerDetailList
                Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False)
                dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 43, "สรุปเงินในลิ้นชัก")
                If cashInDrawerDetailList.Count > 0 Then
                    dataDisplayType &= " : " & cashDetail.ComputerName
                End If
                Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, "", "", False)

                ' The opening amount is printed only when positive. The cash line below always
                ' prints, even at zero.
                If cashDetail.OpenAmount > 0 Then
                    dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 44, "เงินเริ่มต้นตอนเปิดรอบ")
                    dataAmount = Format(cashDetail.OpenAmount, StringFormat_Price)
                    Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
                End If

                dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 45, "เงินสด")
                dataAmount = Format(cashDetail.PayByCash, StringFormat_Price)
                Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)

                ' The deposit-cash line appears once for each configured sale-mode row equal to 4,
                ' even when CashFromDeposit is zero.
                For j = 0 To POSShopSaleModeProperty.Rows.Count - 1
                    Select Case POSShopSaleModeProperty.Rows(j)("SaleMode")
                        Case 4
                            dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 46, "เงินสดจากการมัดจำ")
                            dataAmount = Format(cashDetail.CashFromDeposit, StringFormat_Price)
                            Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
                    End Select
                Next

                If Not cashDetail.CashFromCreditMoney = 0 Then
                    dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 47, "เงินสดจากการจ่ายค้างชำระ")
                    dataAmount = Format(cashDetail.CashFromCreditMoney, StringFormat_Price)
                    Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
                End If
                ' The cash in/out line needs the feature flag and at least one row in this
                ' session's cash-out table. The same condition gates the cash summary block
                ' further down.
                If POSHasCashOutFeature And dtSessionCashOut.Rows.Count > 0 Then
                    dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 48, "Cash In/Out")
                    dataAmount = Format(cashDetail.CashInOutAmount, StringFormat_Price)
                    Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
                End If
                dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 49, "เงินทั้งหมดในลิ้นชัก")
                ' TotalCashInDrawer is printed as stored on the drawer entry and is not recomputed
                ' from the lines above.
                dataAmount = Format(cashDetail.TotalCashInDrawer, StringFormat_Price)
                Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)

                ' The close amount prints whenever diff printing is on. Short/Over is added when
                ' it is non-zero, or always in PrintDiffAmountAndAlwaysPrintShortOver mode.
                If Not printDiffAmountTypeData = PrintDiffAmountType.NoPrintDiffAmount Then
                    dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 50, "จำนวนเงินตอนปิดรอบ")
                    dataAmount = Format(cashDetail.CloseAmount, StringFormat_Price)
                    Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
                    ' Example: a ShortOverAmount of 0 prints no Short/Over line under
                    ' PrintDiffAmount, but prints 0.00 under
                    ' PrintDiffAmountAndAlwaysPrintShortOver.
                    If (Not cashDetail.ShortOverAmount = 0) Or printDiffAmountTypeData = PrintDiffAmountType.PrintDiffAmountAndAlwaysPrintShortOver Then
                        dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 51, "Short/Over")
                        dataAmount = Format(cashDetail.ShortOverAmount, StringFormat_Price)
                        Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
                    End If
                End If

                ' The cash summary total is PayByCash plus CashFromCreditMoney plus
                ' CashInOutAmount, leaving out OpenAmount and CashFromDeposit. Example: 500, 100
                ' and -50 give 550.
                If POSHasCashOutFeature And dtSessionCashOut.Rows.Count > 0 Then
                    Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False)
                    ' totalCash is reset for each drawer, so every block's total covers only that
                    ' computer.
                    totalCash = 0
                    dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 52, "สรุปยอดเงินสด")
                    Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, "", "", False)

                    dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 53, "เงินสด")
                    dataAmount = Format(cashDetail.PayByCash, StringFormat_Price)
                    Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
                    totalCash += cashDetail.PayByCash

                    If Not cashDetail.CashFromCreditMoney = 0 Then
                        dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 54, "เงินสดจากการจ่ายค้างชำระ")
                        dataAmount = Format(cashDetail.CashFromCreditMoney, StringFormat_Price)
                        Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
                        totalCash += cashDetail.CashFromCreditMoney
                    End If

                    dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 55, "Cash In/Out")
                    dataAmount = Format(cashDetail.CashInOutAmount, StringFormat_Price)
                    Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
                    ' CashInOutAmount is added with its sign, so a negative value lowers the cash
                    ' total.
                    totalCash += cashDetail.CashInOutAmount

                    dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 56, "ยอดเงินสดทั้งหมด")
                    dataAmount = Format(totalCash, StringFormat_Price)
                    Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", True)
                End If
            Next
        End If
        ' Transaction and customer averages, and then void details, follow the drawer section for
        ' every display type.
        Call InsertTransactionAndCustomerAverage(dbUtil, conn, displayType, sessionReportList)

        Call InsertVoidTransactionDetailAndVoidOrderHistory(dbUtil, conn, sessionReportList)

        If dtStockOnlyDetail.Rows.Count > 0 And sessionForm <> SESSIONFORM_MELDEMEX Then
            Call InsertSessionStockOnlySummary(dbUtil, conn, summarySale, sessionReportList)
        End If

        ' The redeem section, including its title and blank line, is skipped entirely when there
        ' are no redeem summary rows.
        If Not dtSessionRedeemSummary.Rows.Count = 0 Then
            displayString = GetLanguageText(LANG_SESSION_MAIN, 136, "สรุปการแลกแต้ม")

            Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False)
            Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, displayString, "", "", True)

            For j = 0 To dtSessionRedeemSummary.Rows.Count - 1
                ' Redeemed items without a voucher or coupon are listed by product name, or broken
                ' down by department and group, depending on PrintStockOnlyInSession. Voucher and
                ' coupon redemptions are listed by group name. Both show a count formatted as an
                ' amount, not a price.
                Select Case dtSessionRedeemSummary.Rows(j)("IsCreateVoucherCoupon")
                    Case 0
                        If POSShopProperty("PrintStockOnlyInSession") = STOCKONLYINSESSSION_DISPLAYALLPRODUCT Then
                            dataDisplayType = dtSessionRedeemSummary.Rows(j)("ProductName")
                            dataCount = ""
                            dataAmount = Format(dtSessionRedeemSummary.Rows(j)("TotalAmount"), StringFormat_Amount)
                            Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, dataDisplayType, dataAmount, dataCount, False)
                        Else
                            ' Passes True where the sale summary passes False. It uses the redeem
                            ' department, product and product-from-group tables, keyed by GroupID.
                            Call InsertSessionSummaryByDeptGroup("GroupID", dtSessionRedeemSummary.Rows(j)("GroupID"), dtSessionRedeemSummary.Rows(j), dtSessionRedeemDept, dtSessionRedeemProduct, dtSessionRedeemProductFromGroup, True, sessionReportList)
                        End If
                    ' Rows with any IsCreateVoucherCoupon value other than 0 or 1 print nothing.
                    Case 1
                        dataDisplayType = dtSessionRedeemSummary.Rows(j)("GroupName")
                        dataCount = ""
                        dataAmount = Format(dtSessionRedeemSummary.Rows(j)("TotalAmount"), StringFormat_Amount)
                        Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, dataDisplayType, dataAmount, dataCount, False)
                End Select
            Next
        End If

        If dtSessionNumberOfBillDetail.Rows.Count > 0 Then
            ' A single bill-detail row prints one total. Several rows print a header and then one
            ' line per sale mode.
            If dtSessionNumberOfBillDetail.Rows.Count = 1 Then
                dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 59, "จำนวนใบลองบิลทั้งหมด")
                Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, Format(dtSessionNumberOfBillDetail.Rows(0)("TotalBillDetail"), StringFormat_Amount), "", False)
            Else
                dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 59, "จำนวนใบลองบิลทั้งหมด")
                Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, dataDisplayType, "", "", True)
                For i = 0 To dtSessionNumberOfBillDetail.Rows.Count - 1
                    ' Each line uses the same text lookup as the sale-mode headers above, with
                    ' TotalBillDetail formatted as an amount.
                    dataDisplayType = ReturnSaleModeText(dtSessionNumberOfBillDetail.Rows(i)("SaleMode"), False)
                    Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, Format(dtSessionNumberOfBillDetail.Rows(i)("TotalBillDetail"), StringFormat_Amount), "", False)
                Next
            End If
        End If

        ' Question data is added only when the question table has rows, and the call receives the
        ' session form.
        If Not dtSessionQuestionDetail.Rows.Count = 0 Then
            Call InsertQuestionDataInList(dbUtil, conn, sessionForm, sessionReportList)
        End If

        ' From here on, totalSale and totalPayPrice are extended with earlier shifts of the day,
        ' and payByOldCredit is reused to hold each shift's SalePrice plus AdditionalPrice.
        If printCashDetail Then
            ' Example: two earlier shifts whose SalePrice plus AdditionalPrice are 1000 and 800,
            ' with a current totalSale of 1289.10, print a day total of 3089.10 after the second
            ' shift.
            For i = 0 To dtSummaryPreviousSession.Rows.Count - 1
                ' The section header is printed only before the first earlier shift, so it never
                ' appears when dtSummaryPreviousSession is empty.
                If i = 0 Then
                    Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False)
                    dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 60, "ยอดขายของกะอื่นในวันนี้")
                    Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, dataDisplayType, "", "", True)
                End If
                payByOldCredit = dtSummaryPreviousSession.Rows(i)("SalePrice") + dtSummaryPreviousSession.Rows(i)("AdditionalPrice")
                totalSale += payByOldCredit
                ' totalPayPrice gains each earlier shift's PaymentPrice, so the later rounding
                ' check compares day-level totals.
                totalPayPrice += dtSummaryPreviousSession.Rows(i)("PaymentPrice")

                ' A shift with no close time is shown as open from its start time. A closed shift
                ' shows both times, each formatted with StringFormat_Time in the current culture.
                If Not IsDBNull(dtSummaryPreviousSession.Rows(i)("CloseSessionDateTime")) Then
                    dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 61, "กะระหว่าง") & " " & FormatDateTimeForDisplay(dtSummaryPreviousSession.Rows(i)("OpenSessionDateTime"), StringFormat_Time, CurrentCultureString) & " " & GetLanguageText(LANG_SESSION_MAIN, 62, "ถึง") & " " & FormatDateTimeForDisplay(dtSummaryPreviousSession.Rows(i)("CloseSessionDateTime"), StringFormat_Time, CurrentCultureString)
                Else
                    dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 63, "กะตั้งแต่") & " " & FormatDateTimeForDisplay(dtSummaryPreviousSession.Rows(i)("OpenSessionDateTime"), StringFormat_Time, CurrentCultureString)
                End If
                Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, dataDisplayType, "", "", False)

                dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 64, "ยอดขายรวมกับเงินเริ่มต้น")
                ' The shift line shows SalePrice plus AdditionalPrice. Example: 950 and 50 print
                ' 1000.
                dataAmount = Format(payByOldCredit, StringFormat_Price)
                Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)

                If POSHasCashOutFeature Then
                    For j = 0 To dtPreviousSessionCashOut.Rows.Count - 1
                        ' Cash in/out is matched on both SessionID and ComputerID, and only the
                        ' first match per shift is used.
                        If dtPreviousSessionCashOut.Rows(j)("SessionID") = dtSummaryPreviousSession.Rows(i)("SessionID") And dtPreviousSessionCashOut.Rows(j)("ComputerID") = dtSummaryPreviousSession.Rows(i)("SessionComputerID") Then
                            ' Adds to whatever cashOutInPeriod holds after the earlier
                            ' InsertCashInOutInSession call, so the day figure builds on that
                            ' value plus every matched earlier shift.
                            cashOutInPeriod += dtPreviousSessionCashOut.Rows(j)("TotalCashInOut")
                            dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 67, "Cash In/Out")
                            dataAmount = Format(dtPreviousSessionCashOut.Rows(j)("TotalCashInOut"), StringFormat_Price)
                            Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
                            Exit For
                        End If
                    Next
                End If

                ' Day totals print once, after the last earlier shift. Nothing is printed when
                ' dtSummaryPreviousSession is empty.
                If i = dtSummaryPreviousSession.Rows.Count - 1 Then
                    ' Two blank lines set the day totals apart from the last shift block.
                    Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False)
                    Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False)

                    dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 68, "ยอดรวมของกะทั้งหมดของวันนี้")
                    dataAmount = Format(totalSale, StringFormat_Price)
                    Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)

                    ' Example: a day totalSale of 3089.10 and day payments of 3089.00 print a
                    ' rounding line of -0.10 and then 3089.00.
                    If Not totalSale = totalPayPrice Then
                        dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 69, "ยอดรวมจากการปัดเศษ")
                        dataAmount = Format(totalPayPrice - totalSale, StringFormat_Price)
                        Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
                        dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 70, "ยอดรวมทั้งหมด")
                        dataAmount = Format(totalPayPrice, StringFormat_Price)
                        Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
                    End If
                    ' Printed only when the feature is on and the day's cash in/out is non-zero.
                    If POSHasCashOutFeature And Not cashOutInPeriod = 0 Then
                        dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 73, "Cash In/Out ทั้งหมดของวันนี้")
                        dataAmount = Format(cashOutInPeriod, StringFormat_Price)
                        Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
                    End If
                End If
            Next
        End If

        Dim displayCustomerCount As Boolean = False
        If Not dtSessionDetail.Rows.Count = 0 Then
            ' Only CloseSession always shows open customers and tables. EndDay shows them only on
            ' the session's own date, and every other type never does.
            Select Case displayType
                Case DisplaySessionType.CloseSession
                    displayCustomerCount = True
                Case DisplaySessionType.EndDay
                    ' For EndDay, open customers and tables are shown only when the session date
                    ' is today by the local clock.
                    If Now.Date = dtSessionDetail.Rows(0)("SessionDate") Then
                        displayCustomerCount = True
                    End If
            End Select
        End If

        If displayCustomerCount Then
            Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False)
            dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 74, "จำนวนลูกค้าที่ยังใช้บริการอยู่")
            ' A DBNull count prints "-" instead of a number.
            If Not IsDBNull(dtCurrentCustomerInSession.Rows(0)("TotalCurrentCustomer")) Then
                ' The count is assigned as it is, with no number format, unlike the price lines.
                dataAmount = dtCurrentCustomerInSession.Rows(0)("TotalCurrentCustomer")
            Else
                dataAmount = "-"
            End If

            Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)

            dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 135, "จำนวนโต๊ะที่ยังใช้บริการอยู่")
            If Not IsDBNull(dtCurrentCustomerInSession.Rows(0)("TotalTransaction")) Then
                dataAmount = dtCurrentCustomerInSession.Rows(0)("TotalTransaction")
            Else
                dataAmount = "-"
            End If
            Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)

            ' dclTotalPriceForUnFinishTransaction is a module-level value read here. Both lines
            ' below appear only when it is non-zero.
            If Not dclTotalPriceForUnFinishTransaction = 0 Then
                Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False)
                dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 132, "ยอดรายการที่ยังไม่เก็บเงิน")
                dataAmount = Format(dclTotalPriceForUnFinishTransaction, StringFormat_Price)
                Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)

                dataDisplayType = GetLanguageText(LANG_SESSION_MAIN, 133, "ยอดรวมที่น่าจะได้")
                ' When previous-shift detail ran, totalPayPrice already includes earlier shifts,
                ' so this expected total covers the whole day.
                dataAmount = Format(totalPayPrice + dclTotalPriceForUnFinishTransaction, StringFormat_Price)
                Call InsertDataIntoBackOfficeReportList(sessionReportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, dataDisplayType, dataAmount, "", False)
            End If
        End If

        ' The footer follows every section for all display types, so anything added after it
        ' appears below the footer.
        Call InsertSessionFooterIntoList(dbUtil, conn, displayType, sessionReportList)

        ' The terminal end-day note is added only when each terminal has its own database.
        If POSUseDatabaseForEachTerminal Then
            Call InsertNoteForNotEndDayInTerminalEndDayIntoList(dbUtil, conn, displayType, sessionReportList)
        End If
' Target of the GoTo near the top. Jumping here bypasses every section, the footer and the
' terminal note.
EndOfSub:
    End Sub
End Module
