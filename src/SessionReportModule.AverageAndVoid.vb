' Builds the average-sale, void and edit-bill sections of the session report. It reads summary
' DataTables held at module level and appends formatted lines to the caller's reportList through
' UtilModule.InsertDataIntoBackOfficeReportList. Both routines use _sessionFormat settings to
' choose what to print. Captions come from POSLanguageFunction.GetLanguageText, with the inline
' text as the default. The tables must already be filled when either routine runs. Both routines
' write back into those tables: DBNull cells become 0 or empty text, and the void routine
' recomputes a TransactionPrice column on each voided transaction. Lines are appended in call
' order, so where each section appears in the report follows the order the two methods are called.
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Partial Module SessionReportModule

#Region "Insert Transaction and Customer Average Part"

    ''' <summary>
    ''' Adds the sale summary and average lines to reportList, either once per sale mode or once for
    ''' the whole session, as _sessionFormat.AverageSaleModeType selects. NoCalculate adds nothing,
    ''' not even the blank separator line.
    ''' </summary>
    Private Sub InsertTransactionAndCustomerAverage(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal displayType As SessionReportGlobal.DisplaySessionType, ByRef reportList As List(Of FrontReportForBackOffice_Data))
        Dim sAverageString As String
        Dim sNumberOfRec As String
        Dim sAmount As String
        Dim PayPrice As Decimal
        Dim NumberOfRec As Decimal
        ' NumberOfRec is Decimal, so PayPrice / NumberOfRec below is a decimal division that keeps
        ' fractions of a currency unit instead of truncating.
        Dim AveragePrice As Decimal

        ' ByEachSaleMode prints one block per row of dtSessionTransSummaryBySaleMode.
        ' ByAllSaleMode prints a single block from the first row of dtSessionTransSummary.
        Select Case _sessionFormat.AverageSaleModeType
            Case SessionReportGlobal.CalculateAverageSaleModeType.ByEachSaleMode
                For i As Integer = 0 To dtSessionTransSummaryBySaleMode.Rows.Count - 1
                    ' Null receipt totals are replaced by 0 in the shared table itself, so the
                    ' arithmetic below never meets DBNull and any later reader of the table also
                    ' sees 0.
                    If IsDBNull(dtSessionTransSummaryBySaleMode.Rows(i)("ReceiptPayPrice")) Then
                        dtSessionTransSummaryBySaleMode.Rows(i)("ReceiptPayPrice") = 0
                    End If
                    If IsDBNull(dtSessionTransSummaryBySaleMode.Rows(i)("ReceiptSalePrice")) Then
                        dtSessionTransSummaryBySaleMode.Rows(i)("ReceiptSalePrice") = 0
                    End If
                    If IsDBNull(dtSessionTransSummaryBySaleMode.Rows(i)("ReceiptDiscount")) Then
                        dtSessionTransSummaryBySaleMode.Rows(i)("ReceiptDiscount") = 0
                    End If

                    ' The price type is applied to each sale-mode row in turn, so every block uses
                    ' the same rule to derive its PayPrice.
                    Select Case _sessionFormat.AveragePriceType
                        Case SessionReportGlobal.CalculateAveragePriceType.AverageBeforeDiscount
                            ' AverageBeforeDiscount takes ReceiptSalePrice plus ReceiptDiscount.
                            ' For example, 1,200 and 50 give 1,250.
                            PayPrice = dtSessionTransSummaryBySaleMode.Rows(i)("ReceiptSalePrice") + dtSessionTransSummaryBySaleMode.Rows(i)("ReceiptDiscount")
                        Case SessionReportGlobal.CalculateAveragePriceType.AverageBeforeVATAndServiceCharge
                            ' Subtracts excluded VAT, service charge, other income and the VAT on
                            ' both from the pay price. For example, a pay price of 1,177 with
                            ' ExcludeVAT 77, ServiceCharge 100 and the other three columns 0 gives
                            ' 1,000.
                            PayPrice = dtSessionTransSummaryBySaleMode.Rows(i)("ReceiptPayPrice") - (dtSessionTransSummaryBySaleMode.Rows(i)("ExcludeVAT") + dtSessionTransSummaryBySaleMode.Rows(i)("ServiceCharge") + dtSessionTransSummaryBySaleMode.Rows(i)("OtherIncome") + dtSessionTransSummaryBySaleMode.Rows(i)("ServiceChargeVAT") + dtSessionTransSummaryBySaleMode.Rows(i)("OtherIncomeVAT"))
                        Case Else
                            ' Any other price type, including AverageAfterDiscount, takes
                            ' ReceiptPayPrice as it stands.
                            PayPrice = dtSessionTransSummaryBySaleMode.Rows(i)("ReceiptPayPrice")
                    End Select
                    ' SaleMode values 1 to 4 pick the captions with IDs 76 to 79. Any other value
                    ' leaves the caption empty, but the block is still printed with its total and
                    ' averages.
                    Select Case dtSessionTransSummaryBySaleMode.Rows(i)("SaleMode")
                        Case 1
                            sAverageString = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, 76, "สรุป Dine In ") '"สรุป Dine In "
                        Case 2
                            sAverageString = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, 77, "สรุป Take Away") '"สรุป Take Away"
                        Case 3
                            sAverageString = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, 78, "สรุป Delivery") '"สรุป Delivery"
                        Case 4
                            sAverageString = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, 79, "สรุปมัดจำ") '"สรุปมัดจำ"
                        Case Else
                            sAverageString = ""
                    End Select
                    ' The header amount is the whole PayPrice for this sale mode, shown with the
                    ' shared price format before any division.
                    sAmount = Format(PayPrice, clsUtilDataForBackOffice.StringFormat_Price)

                    'Insert Blank Line
                    UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False)
                    UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, sAverageString, sAmount, "", True)

                    ' The receipt block and the customer block are two separate Select statements,
                    ' so DisplayAll falls into both. Both divide the same PayPrice.
                    Select Case _sessionFormat.DisplayAverageView
                        Case SessionReportGlobal.DisplayAverageType.DisplayAll, SessionReportGlobal.DisplayAverageType.OnlyPerBill
                            Select Case displayType
                                ' Whole-day and end-of-day reports use the "today" captions. Every
                                ' other display type uses the "this session" captions.
                                Case SessionReportGlobal.DisplaySessionType.AllSessionInOneDay, SessionReportGlobal.DisplaySessionType.EndDay
                                    sNumberOfRec = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, 80, "จำนวนใบเสร็จในวันนี้") '"จำนวนใบเสร็จในวันนี้"
                                Case Else
                                    sNumberOfRec = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, 81, "จำนวนใบเสร็จในรอบนี้") '"จำนวนใบเสร็จในรอบนี้"
                            End Select
                            ' A null TotalTransaction prints "-" in place of the count and forces
                            ' the average to 0. Otherwise the count is converted to text as it
                            ' stands, with no format string.
                            If Not IsDBNull(dtSessionTransSummaryBySaleMode.Rows(i)("TotalTransaction")) Then
                                NumberOfRec = dtSessionTransSummaryBySaleMode.Rows(i)("TotalTransaction")
                                sAmount = dtSessionTransSummaryBySaleMode.Rows(i)("TotalTransaction")
                            Else
                                NumberOfRec = 0
                                sAmount = "-"
                            End If
                            UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, sNumberOfRec, sAmount, "", True)
                            sAverageString = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, 82, "Avg. ต่อใบเสร็จ ") '"Avg. ต่อใบเสร็จ "
                            ' Zero receipts give an average of 0 rather than a division by zero.
                            ' With PayPrice 1,250 and 25 receipts, 1,250 / 25 gives 50, which is
                            ' then formatted with the price format.
                            If NumberOfRec <> 0 Then
                                AveragePrice = PayPrice / NumberOfRec
                            Else
                                AveragePrice = 0
                            End If
                            sAmount = Format(AveragePrice, clsUtilDataForBackOffice.StringFormat_Price)
                            UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, sAverageString, sAmount, "", False)
                    End Select
                    Select Case _sessionFormat.DisplayAverageView
                        Case SessionReportGlobal.DisplayAverageType.DisplayAll, SessionReportGlobal.DisplayAverageType.OnlyPerCustomer
                            Select Case displayType
                                Case SessionReportGlobal.DisplaySessionType.AllSessionInOneDay, SessionReportGlobal.DisplaySessionType.EndDay
                                    sNumberOfRec = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, 83, "จำนวนลูกค้าในวันนี้") '"จำนวนลูกค้าในวันนี้"
                                Case Else
                                    sNumberOfRec = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, 84, "จำนวนลูกค้าในรอบนี้") '"จำนวนลูกค้าในรอบนี้"
                            End Select
                            ' The customer count follows the same rule as the receipt count: null
                            ' shows "-" and yields an average of 0. It divides the same PayPrice,
                            ' so 1,250 over 40 customers gives 31.25.
                            If Not IsDBNull(dtSessionTransSummaryBySaleMode.Rows(i)("TotalCustomer")) Then
                                NumberOfRec = dtSessionTransSummaryBySaleMode.Rows(i)("TotalCustomer")
                                sAmount = dtSessionTransSummaryBySaleMode.Rows(i)("TotalCustomer")
                            Else
                                NumberOfRec = 0
                                sAmount = "-"
                            End If
                            UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, sNumberOfRec, sAmount, "", True)
                            sAverageString = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, 85, "Avg. ต่อลูกค้า ") '"Avg. ต่อลูกค้า "
                            If NumberOfRec <> 0 Then
                                AveragePrice = PayPrice / NumberOfRec
                            Else
                                AveragePrice = 0
                            End If
                            sAmount = Format(AveragePrice, clsUtilDataForBackOffice.StringFormat_Price)
                            UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, sAverageString, sAmount, "", False)
                    End Select
                Next

            ' Only Rows(0) is read here, so dtSessionTransSummary is expected to hold one
            ' session-wide row and must hold at least one row when this setting is chosen.
            Case SessionReportGlobal.CalculateAverageSaleModeType.ByAllSaleMode

                ' As in the per-mode loop, nulls are written back as 0 into the shared table
                ' before the totals are added.
                If IsDBNull(dtSessionTransSummary.Rows(0)("ReceiptPayPrice")) Then
                    dtSessionTransSummary.Rows(0)("ReceiptPayPrice") = 0
                End If
                If IsDBNull(dtSessionTransSummary.Rows(0)("ReceiptSalePrice")) Then
                    dtSessionTransSummary.Rows(0)("ReceiptSalePrice") = 0
                End If
                If IsDBNull(dtSessionTransSummary.Rows(0)("ReceiptDiscount")) Then
                    dtSessionTransSummary.Rows(0)("ReceiptDiscount") = 0
                End If
                ' Here AverageAfterDiscount takes ReceiptPayPrice. Every other price type,
                ' including AverageBeforeVATAndServiceCharge, takes ReceiptSalePrice plus ReceiptDiscount, and no
                ' VAT or service charge is subtracted.
                If _sessionFormat.AveragePriceType = SessionReportGlobal.CalculateAveragePriceType.AverageAfterDiscount Then
                    PayPrice = dtSessionTransSummary.Rows(0)("ReceiptPayPrice")
                Else
                    PayPrice = dtSessionTransSummary.Rows(0)("ReceiptSalePrice") + dtSessionTransSummary.Rows(0)("ReceiptDiscount")
                End If
                ' A single overall caption (ID 143) replaces the per-mode captions, because only
                ' one block is printed for the whole session.
                sAverageString = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, 143, "สรุปการขาย") '"สรุปการขาย"
                sAmount = Format(PayPrice, clsUtilDataForBackOffice.StringFormat_Price)

                'Insert Blank Line
                UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False)
                UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, sAverageString, sAmount, "", True)

                ' The receipt block and the customer block repeat the per-mode logic on Rows(0).
                ' DisplayAll prints both, and both divide the same PayPrice.
                Select Case _sessionFormat.DisplayAverageView
                    Case SessionReportGlobal.DisplayAverageType.DisplayAll, SessionReportGlobal.DisplayAverageType.OnlyPerBill
                        ' The same caption rule applies as in the per-mode loop: whole-day and
                        ' end-of-day displays use the "today" captions, and all others use the
                        ' "this session" captions.
                        Select Case displayType
                            Case SessionReportGlobal.DisplaySessionType.AllSessionInOneDay, SessionReportGlobal.DisplaySessionType.EndDay
                                sNumberOfRec = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, 80, "จำนวนใบเสร็จในวันนี้") '"จำนวนใบเสร็จในวันนี้"
                            Case Else
                                sNumberOfRec = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, 81, "จำนวนใบเสร็จในรอบนี้") '"จำนวนใบเสร็จในรอบนี้"
                        End Select
                        If Not IsDBNull(dtSessionTransSummary.Rows(0)("TotalTransaction")) Then
                            NumberOfRec = dtSessionTransSummary.Rows(0)("TotalTransaction")
                            sAmount = dtSessionTransSummary.Rows(0)("TotalTransaction")
                        Else
                            NumberOfRec = 0
                            sAmount = "-"
                        End If
                        UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, sNumberOfRec, sAmount, "", True)
                        sAverageString = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, 82, "Avg. ต่อใบเสร็จ ") '"Avg. ต่อใบเสร็จ "
                        If NumberOfRec <> 0 Then
                            AveragePrice = PayPrice / NumberOfRec
                        Else
                            AveragePrice = 0
                        End If
                        sAmount = Format(AveragePrice, clsUtilDataForBackOffice.StringFormat_Price)
                        UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, sAverageString, sAmount, "", False)
                End Select
                Select Case _sessionFormat.DisplayAverageView
                    Case SessionReportGlobal.DisplayAverageType.DisplayAll, SessionReportGlobal.DisplayAverageType.OnlyPerCustomer
                        Select Case displayType
                            Case SessionReportGlobal.DisplaySessionType.AllSessionInOneDay, SessionReportGlobal.DisplaySessionType.EndDay
                                sNumberOfRec = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, 83, "จำนวนลูกค้าในวันนี้") '"จำนวนลูกค้าในวันนี้"
                            Case Else
                                sNumberOfRec = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, 84, "จำนวนลูกค้าในรอบนี้") '"จำนวนลูกค้าในรอบนี้"
                        End Select
                        If Not IsDBNull(dtSessionTransSummary.Rows(0)("TotalCustomer")) Then
                            NumberOfRec = dtSessionTransSummary.Rows(0)("TotalCustomer")
                            sAmount = dtSessionTransSummary.Rows(0)("TotalCustomer")
                        Else
                            NumberOfRec = 0
                            sAmount = "-"
                        End If
                        UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, sNumberOfRec, sAmount, "", True)
                        sAverageString = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, 85, "Avg. ต่อลูกค้า ") '"Avg. ต่อลูกค้า "
                        If NumberOfRec <> 0 Then
                            AveragePrice = PayPrice / NumberOfRec
                        Else
                            AveragePrice = 0
                        End If
                        sAmount = Format(AveragePrice, clsUtilDataForBackOffice.StringFormat_Price)
                        UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, sAverageString, sAmount, "", False)
                End Select

            Case SessionReportGlobal.CalculateAverageSaleModeType.NoCalculate

                'do nothing

        End Select


    End Sub

#End Region

#Region "Insert Void Transaction Detail for Void Order and Void Bill Part"

    ''' <summary>
    ''' Writes the Void Order, Void Bill and Edit Bill sections in that order. Void Order prints
    ''' only when PrintVoidOrderDetail is set. Void Bill always prints, with a count of 0 and a
    ''' total of 0 when no voided transaction exists. Edit Bill prints only for the
    ''' ToCertainTransaction clone type and only when clone rows exist. The TransactionPrice column
    ''' of dtSessionVoidTransaction is recomputed here before it is printed.
    ''' </summary>
    Private Sub InsertVoidTransactionDetailAndVoidOrderHistory(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByRef reportList As List(Of FrontReportForBackOffice_Data))
        Dim sVoidMenu As String
        Dim sVoidAmount As String
        Dim sVoidPrice As String
        Dim PayPrice As Decimal
        Dim NumberOfRec As Integer

        '---Insert Detail for Void Order and Void Bill
        If _sessionFormat.PrintVoidOrderDetail Then

            ' Once PrintVoidOrderDetail is set, the Void Order header prints even when
            ' dtSessionVoidOrderFromHistory is empty, giving a header with no detail lines.
            UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False)
            sVoidMenu = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, 151, "Void Order") '"Void Order"
            UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, sVoidMenu, "", "", True)
            ' Each history row becomes one three-column line. Nulls are first written back as
            ' empty text or 0. Note the argument order: price goes in the second column and amount
            ' in the third.
            For i As Integer = 0 To dtSessionVoidOrderFromHistory.Rows.Count - 1
                If IsDBNull(dtSessionVoidOrderFromHistory.Rows(i)("Description")) Then
                    dtSessionVoidOrderFromHistory.Rows(i)("Description") = ""
                End If
                If IsDBNull(dtSessionVoidOrderFromHistory.Rows(i)("CancelAmount")) Then
                    dtSessionVoidOrderFromHistory.Rows(i)("CancelAmount") = 0
                End If
                If IsDBNull(dtSessionVoidOrderFromHistory.Rows(i)("CancelPrice")) Then
                    dtSessionVoidOrderFromHistory.Rows(i)("CancelPrice") = 0
                End If
                sVoidMenu = dtSessionVoidOrderFromHistory.Rows(i)("Description")
                sVoidAmount = Format(dtSessionVoidOrderFromHistory.Rows(i)("CancelAmount"), clsUtilDataForBackOffice.StringFormat_Amount)
                sVoidPrice = Format(dtSessionVoidOrderFromHistory.Rows(i)("CancelPrice"), clsUtilDataForBackOffice.StringFormat_Price)
                UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, sVoidMenu, sVoidPrice, sVoidAmount, False)
            Next
        End If

        ' The Void Bill section sits outside the PrintVoidOrderDetail check, so it appears in
        ' every report.
        UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False)
        sVoidMenu = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, 92, "Void Bill") '"Void Bill"
        UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, sVoidMenu, "", "", True)
        ' The Void After Paid count is the number of voided transaction rows, not a sum of any
        ' quantity column.
        NumberOfRec = dtSessionVoidTransaction.Rows.Count
        PayPrice = 0
        For i As Integer = 0 To dtSessionVoidTransaction.Rows.Count - 1
            ' TransactionPrice is reset to 0 before summing, so any earlier value in the column is
            ' discarded and a repeated call recomputes the same result from the other columns.
            dtSessionVoidTransaction.Rows(i)("TransactionPrice") = 0
            ' Every sale-price row is scanned for each voided transaction. A row matches only when
            ' both TransactionID and ComputerID agree, so equal IDs from different computers stay
            ' apart. A matching row with a null TotalSalePrice adds nothing.
            For j As Integer = 0 To dtSessionVoidSalePrice.Rows.Count - 1
                If dtSessionVoidTransaction.Rows(i)("TransactionID") = dtSessionVoidSalePrice.Rows(j)("TransactionID") _
                    And dtSessionVoidTransaction.Rows(i)("ComputerID") = dtSessionVoidSalePrice.Rows(j)("ComputerID") _
                    Then
                    If Not IsDBNull(dtSessionVoidSalePrice.Rows(j)("TotalSalePrice")) Then
                        dtSessionVoidTransaction.Rows(i)("TransactionPrice") += dtSessionVoidSalePrice.Rows(j)("TotalSalePrice")
                    End If
                End If
            Next
            ' Adds excluded VAT, service charge and its VAT, then subtracts the other discount.
            ' For example, matching sale rows of 300 and 200 give 500, and ExcludeVAT 35,
            ' ServiceCharge 50, ServiceChargeVAT 3.5 and OtherAmountDiscount 20 raise it to 568.5.
            dtSessionVoidTransaction.Rows(i)("TransactionPrice") += (dtSessionVoidTransaction.Rows(i)("ExcludeVAT") + dtSessionVoidTransaction.Rows(i)("ServiceCharge") + dtSessionVoidTransaction.Rows(i)("ServiceChargeVAT") - dtSessionVoidTransaction.Rows(i)("OtherAmountDiscount"))
            ' PayPrice accumulates the total across all voided transactions for the summary line
            ' printed after this loop.
            PayPrice += dtSessionVoidTransaction.Rows(i)("TransactionPrice")
        Next
        sVoidMenu = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, 93, "Void After Paid") '"Void After Paid"
        ' The summary line prints above the per-receipt lines but needs the count and total from
        ' the loop above, so that loop has to run first.
        sVoidAmount = Format(NumberOfRec, clsUtilDataForBackOffice.StringFormat_Amount)
        sVoidPrice = Format(PayPrice, clsUtilDataForBackOffice.StringFormat_Price)
        UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, sVoidMenu, sVoidPrice, sVoidAmount, False)
        ' Prints one line per voided receipt from the TransactionPrice computed in the first loop,
        ' so this loop must stay after it.
        For i As Integer = 0 To dtSessionVoidTransaction.Rows.Count - 1
            If IsDBNull(dtSessionVoidTransaction.Rows(i)("DocumentTypeHeader")) Then
                dtSessionVoidTransaction.Rows(i)("DocumentTypeHeader") = ""
            End If
            ' GetReceiptHeader builds the receipt label from the header text (blanked from null
            ' just above), the POSResetReceiptType setting, and the receipt year, month and ID.
            ' The "- " prefix marks it as a detail under the summary line.
            sVoidMenu = "- " & pRoMiSeUtil.pRoMiSeUtil.GetReceiptHeader(dtSessionVoidTransaction.Rows(i)("DocumentTypeHeader"), clsUtilDataForBackOffice.POSResetReceiptType, dtSessionVoidTransaction.Rows(i)("ReceiptYear"), dtSessionVoidTransaction.Rows(i)("ReceiptMonth"), dtSessionVoidTransaction.Rows(i)("ReceiptID"))
            sVoidPrice = Format(dtSessionVoidTransaction.Rows(i)("TransactionPrice"), clsUtilDataForBackOffice.StringFormat_Price)
            UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, sVoidMenu, sVoidPrice, "", False)
        Next

        'Insert Edit Transaction
        If clsUtilDataForBackOffice.POSCloneTransactionType = POSTypeClass.CloneTransactionType.ToCertainTransaction And (Not dtSessionCloneTransactionDetail.Rows.Count = 0) Then
            ' NumberOfRec is reused here and overwrites the void count, which has already been
            ' printed.
            NumberOfRec = dtSessionCloneTransactionDetail.Rows.Count
            Dim sEditMenu As String = ""
            Dim sEditAmount As String = ""
            Dim sEditPrice As String = ""
            Dim totalDiffAmt As Decimal = 0
            Dim totalEditPrice As Decimal = 0

            '---Find Edit Bill Amount and Price
            For i As Integer = 0 To dtSessionCloneTransactionDetail.Rows.Count - 1
                ' totalEditPrice sums the clone pay prices, and totalDiffAmt sums original minus
                ' clone for each row. For example, rows of 500→450 and 300→320 give an edit total
                ' of 770 and a difference of 50 + (-20) = 30.
                totalEditPrice += dtSessionCloneTransactionDetail.Rows(i)("CloneTotalPayPrice")
                totalDiffAmt += (dtSessionCloneTransactionDetail.Rows(i)("OriginalPayPrice") - dtSessionCloneTransactionDetail.Rows(i)("CloneTotalPayPrice"))
            Next

            '---Insert Header of Edit Bill
            If NumberOfRec <> 0 Then
                ' NumberOfRec is the row count already checked to be non-zero above, so this
                ' header block runs whenever the section does.
                UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False)
                ' These captions are literal text, not looked up through GetLanguageText, so they
                ' print the same under every language setting.
                sEditMenu = "Edit Bill"
                UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, sEditMenu, "", "", True)

                '---Sumary information of Edit Bill
                sEditMenu = "Edit Bill"
                sEditAmount = Format(NumberOfRec, clsUtilDataForBackOffice.StringFormat_Amount)
                sEditPrice = Format(totalEditPrice, clsUtilDataForBackOffice.StringFormat_Price)
                UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, sEditMenu, sEditPrice, sEditAmount, False)
                sEditMenu = "Diff Amount"
                sEditAmount = ""
                ' Diff Amount shows the summed original-minus-clone difference. It is positive
                ' when clones were cheaper overall and negative when they cost more.
                sEditPrice = Format(totalDiffAmt, clsUtilDataForBackOffice.StringFormat_Price)
                UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, sEditMenu, sEditPrice, "", False)
            End If

            ' Each clone row prints its receipt label and its clone pay price. Null
            ' DocumentTypeHeader cells are blanked first, as in the void loop.
            For i As Integer = 0 To dtSessionCloneTransactionDetail.Rows.Count - 1
                If IsDBNull(dtSessionCloneTransactionDetail.Rows(i)("DocumentTypeHeader")) Then
                    dtSessionCloneTransactionDetail.Rows(i)("DocumentTypeHeader") = ""
                End If
                sEditMenu = "- " & pRoMiSeUtil.pRoMiSeUtil.GetReceiptHeader(dtSessionCloneTransactionDetail.Rows(i)("DocumentTypeHeader"), clsUtilDataForBackOffice.POSResetReceiptType, dtSessionCloneTransactionDetail.Rows(i)("ReceiptYear"), dtSessionCloneTransactionDetail.Rows(i)("ReceiptMonth"), dtSessionCloneTransactionDetail.Rows(i)("ReceiptID"))
                sEditPrice = Format(dtSessionCloneTransactionDetail.Rows(i)("CloneTotalPayPrice"), clsUtilDataForBackOffice.StringFormat_Price)
                UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, sEditMenu, sEditPrice, "", False)
            Next
        End If

    End Sub

#End Region

End Module
