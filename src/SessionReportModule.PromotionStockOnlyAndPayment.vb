' Adds sections to a back-office session report: discount totals by promotion, answer counts per
' question, stock-only summaries by document type, currency exchange lines, credit card payments
' and cash payments by paid staff. Each routine reads a module-level DataTable that it expects to
' be already loaded. It turns each row into label, price and quantity text using the shared
' StringFormat_Price and StringFormat_Amount formats, and passes that text to
' UtilModule.InsertDataIntoBackOfficeReportList together with the caller's reportList. Several
' sections are switched off by _sessionFormat flags or are skipped when their table has no rows.
Option Explicit On
Imports System.Math
Imports MySql.Data.MySqlClient
Imports POSLanguage
Imports POSBackOfficeReportFromFront.SessionReportGlobal
Imports POSBackOfficeReportFromFront.clsUtilDataForBackOffice

Partial Module SessionReportModule

    ''' <summary>
    ''' Prints the promotion discount summary. It writes a blank line and a bold header, then one
    ''' three-column line per row of dtSessionDiscountByPromotion, then a total line of the summed
    ''' counts and discounts.
    ''' </summary>
    Friend Sub InsertDiscountByPromotionInList(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal conn As MySqlConnection, ByVal sessionForm As Integer, ByRef reportList As List(Of FrontReportForBackOffice_Data))
        ' The session format flag can suppress the whole section, header included.
        If _sessionFormat.SkipPrintDiscountSummaryByPromotionName = True Then Exit Sub

        ' With no rows, nothing is printed, not even the header or the total line.
        If dtSessionDiscountByPromotion.Rows.Count <= 0 Then
        Else
            Call UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine)
            Dim lineText As String = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, LanguageEnum.DiscountType, "สรุปส่วนลดตามโปรโมชั่น")
            Call UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, lineText, , , True)

            Dim discountByPromotionPrice As Decimal = 0
            Dim discountByPromotionQty As Decimal = 0
            Dim pQty, pAmount As String
            For i As Integer = 0 To dtSessionDiscountByPromotion.Rows.Count - 1
                ' A PriceGroupID of 0 marks the non-promotion "other discount" row. Its label
                ' comes from the language text, and a non-zero OtherPercentDiscount is appended as
                ' the formatted number followed by " %".
                If dtSessionDiscountByPromotion.Rows(i)("PriceGroupID") = 0 Then
                    lineText = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, LanguageEnum.OtherDiscount, "ส่วนลดอื่น ๆ ")
                    If dtSessionDiscountByPromotion.Rows(i)("OtherPercentDiscount") <> 0 Then
                        lineText = lineText & Format(dtSessionDiscountByPromotion.Rows(i)("OtherPercentDiscount"), StringFormat_Amount) & " %"
                    End If
                ElseIf Not IsDBNull(dtSessionDiscountByPromotion.Rows(i)("PromotionName")) Then
                    lineText = dtSessionDiscountByPromotion.Rows(i)("PromotionName")
                Else
                    ' A promotion row with no name still prints, with an empty label, and still
                    ' adds to the totals.
                    lineText = ""
                End If

                ' A DBNull count is written back into the shared table as 0. This lets the
                ' comparison and the running sum below work, and later readers of the table see 0
                ' instead of DBNull.
                If IsDBNull(dtSessionDiscountByPromotion.Rows(i)("PromotionCount")) Then dtSessionDiscountByPromotion.Rows(i)("PromotionCount") = 0
                If dtSessionDiscountByPromotion.Rows(i)("PromotionCount") = 0 Then
                    ' A zero count leaves the quantity column blank on this row, while the total
                    ' line always shows a formatted quantity.
                    pQty = ""
                Else pQty = Format(dtSessionDiscountByPromotion.Rows(i)("PromotionCount"), StringFormat_Amount)
                End If
                ' DBNull discounts are replaced with 0 in the shared table, for the same reason as
                ' the counts.
                If IsDBNull(dtSessionDiscountByPromotion.Rows(i)("PromotionDiscount")) Then dtSessionDiscountByPromotion.Rows(i)("PromotionDiscount") = 0
                If dtSessionDiscountByPromotion.Rows(i)("PromotionDiscount") = 0 Then
                    ' In the SESSIONFORM_MELDEMEX layout a zero discount shows "-"; every other
                    ' layout shows the formatted zero.
                    If sessionForm = SESSIONFORM_MELDEMEX Then
                        pAmount = "-"
                    Else
                        pAmount = Format(dtSessionDiscountByPromotion.Rows(i)("PromotionDiscount"), StringFormat_Price)
                    End If
                Else
                    pAmount = Format(dtSessionDiscountByPromotion.Rows(i)("PromotionDiscount"), StringFormat_Price)
                End If
                ' Totals add the raw values. For example, rows with counts 2 and 0 and discounts
                ' 50 and 0 give a total count of 2 and a total discount of 50.
                discountByPromotionQty += dtSessionDiscountByPromotion.Rows(i)("PromotionCount")
                discountByPromotionPrice += dtSessionDiscountByPromotion.Rows(i)("PromotionDiscount")
                ' Arguments go in the order label, price, quantity, the same order used by the
                ' total line below.
                Call UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, lineText, pAmount, pQty)
            Next
            'TotalDisc
            lineText = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, LanguageEnum.TotalDiscount, "Total Discount") & " "
            pQty = Format(discountByPromotionQty, StringFormat_Amount)
            pAmount = Format(discountByPromotionPrice, StringFormat_Price)
            Call UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, lineText, pAmount, pQty)

        End If

    End Sub

    ''' <summary>
    ''' Prints answer counts grouped by question, with a blank line and a bold QDDName header before
    ''' each group and an indented option line for each row. A header is printed whenever QDDID
    ''' changes from the previous row. If rows for one QDDID are not adjacent, the same header
    ''' therefore appears more than once.
    ''' </summary>
    Friend Sub InsertQuestionDataInList(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal conn As MySqlConnection, ByVal sessionForm As Integer, ByRef reportList As List(Of FrontReportForBackOffice_Data))
        If _sessionFormat.PrintQuestionDataInSession = False Then Exit Sub
        If dtSessionQuestionDetail.Rows.Count > 0 Then
            ' Starting at -1 makes the first row open a group, unless a real QDDID is -1.
            Dim lastQDDID As Integer = -1
            Dim pLineText, pAmount, pQty As String
            For i As Integer = 0 To dtSessionQuestionDetail.Rows.Count - 1
                If lastQDDID <> dtSessionQuestionDetail.Rows(i).Item("QDDID") Then
                    'first time
                    Call UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine)
                    pLineText = dtSessionQuestionDetail.Rows(i).Item("QDDName")
                    Call UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, pLineText, , , True)
                    lastQDDID = dtSessionQuestionDetail.Rows(i).Item("QDDID")
                End If
                ' The two-space indent places each option under its question header.
                pLineText = "  " & dtSessionQuestionDetail.Rows(i).Item("OptionName")
                pAmount = ""
                pQty = Format(dtSessionQuestionDetail.Rows(i).Item("NoQuestion"), StringFormat_Amount)
                ' This left-right call passes the label, then the quantity, then an empty amount.
                ' The three-column calls elsewhere pass the price before the quantity.
                Call UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, pLineText, pQty, pAmount)
            Next
        End If
    End Sub

    ''' <summary>
    ''' For each document type in dtStockOnlyDetail, it prints a bold heading and the matching
    ''' summary rows. It then prints an optional "other" line and a total produced by
    ''' InsertSaleModeSummary. Amounts and sale prices for each type are summed into a new entry of
    ''' saleModeSummary, and that array is handed to InsertSaleModeSummary.
    ''' </summary>
    Private Sub InsertSessionStockOnlySummary(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal conn As MySqlConnection, ByVal saleModeSummary() As SessionSummary, ByRef reportList As List(Of FrontReportForBackOffice_Data))
        Dim pAmount, pPrice, lineText As String
        Dim foundRow() As DataRow
        Dim i As Integer
        ' Without stock-only document types, the section is not printed at all.
        If dtStockOnlyDetail.Rows.Count = 0 Then Exit Sub


        lineText = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, LanguageEnum.SummaryStockOnlyPage, "สรุป Stock Only")
        Call UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine)
        Call UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, lineText, , , True)
        ' The array is reset to empty and then grows by one entry for each document type.
        ReDim saleModeSummary(-1)
        For sm As Integer = 0 To dtStockOnlyDetail.Rows.Count - 1
            lineText = dtStockOnlyDetail.Rows(sm).Item("DisplayName") & " : "
            Call UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, lineText, , , True)

            ' ReDim Preserve to the current Length adds one slot, so the newest entry is at Length
            ' - 1. For example, on the second type the length becomes 2 and index 1 is filled.
            ReDim Preserve saleModeSummary(saleModeSummary.Length)
            saleModeSummary(saleModeSummary.Length - 1) = New SessionSummary
            saleModeSummary(saleModeSummary.Length - 1).SaleMode = dtStockOnlyDetail.Rows(sm).Item("DocType")

            ' The filter expression is built by concatenating the DocType value, so that value
            ' must format as a literal that DataTable.Select can parse.
            foundRow = dtSessionStockOnlySummary.Select("DocType = " & dtStockOnlyDetail.Rows(sm).Item("DocType"))
            For i = 0 To foundRow.Length - 1
                With saleModeSummary(saleModeSummary.Length - 1)
                    .SummaryAmount += foundRow(i).Item("TotalAmount")
                    .SummaryPrice += foundRow(i).Item("TotalSalePrice")
                End With
                ' The shop property chooses the layout. It either prints each product row
                ' directly, or delegates the row to InsertSessionSummaryByDeptGroup with the
                ' stock-only department and product tables. Totals are accumulated in both cases.
                If POSShopProperty("PrintStockOnlyInSession") = STOCKONLYINSESSSION_DISPLAYALLPRODUCT Then
                    lineText = foundRow(i).Item("ProductName")
                    pAmount = Format(foundRow(i).Item("TotalAmount"), StringFormat_Amount)
                    pPrice = Format(foundRow(i).Item("TotalSalePrice"), StringFormat_Price)
                    Call UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, lineText, pPrice, pAmount)
                Else
                    Call InsertSessionSummaryByDeptGroup("DocType", dtStockOnlyDetail.Rows(sm).Item("DocType"), foundRow(i), dtSessionStockOnlyDept _
                    , dtSessionStockOnlyProduct, dtSessionStockOnlyProductFromGroup, False, reportList)
                End If
            Next
            'อื่น ๆ
            If dtSessionStockOnlySummaryOther.Rows.Count > 0 Then
                ' Only the first matching "other" row is printed and added to this type's totals.
                foundRow = dtSessionStockOnlySummaryOther.Select("DocType = " & dtStockOnlyDetail.Rows(sm).Item("DocType"))
                If foundRow.Length <> 0 Then
                    lineText = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, LanguageEnum.OtherTotal, "อื่น ๆ")
                    pPrice = Format(foundRow(0).Item("TotalSalePrice"), StringFormat_Price)
                    pAmount = Format(foundRow(0).Item("TotalAmount"), StringFormat_Amount)
                    Call UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, lineText, pPrice, pAmount)
                    With saleModeSummary(saleModeSummary.Length - 1)
                        .SummaryAmount += foundRow(0).Item("TotalAmount")
                        .SummaryPrice += foundRow(0).Item("TotalSalePrice")
                    End With
                End If
            End If
            ' The total line's label is "Total " followed by the type's DisplayName. The DocType
            ' is passed along with the accumulated array.
            Call InsertSaleModeSummary(dbUtil, conn, dtStockOnlyDetail.Rows(sm).Item("DocType"), saleModeSummary, False, "Total " & dtStockOnlyDetail.Rows(sm).Item("DisplayName"), reportList)
        Next

    End Sub

    
    ''' <summary>
    ''' Prints one line for each currency received. The line shows the foreign amount, the currency
    ''' name, the main-currency ratio and the exchange rate, followed by the amount converted to the
    ''' main currency.
    ''' </summary>
    Friend Sub InsertCurrencyExchangeInSession(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal conn As MySqlConnection, ByRef reportList As List(Of FrontReportForBackOffice_Data))
        ' An empty exchange table prints nothing, not even the header.
        If dtSessionCurrencyExchange.Rows.Count = 0 Then Exit Sub

        Call UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine)
        Dim lineText As String = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, LanguageEnum.CurrencyDetail, "Currency Detail")
        Call UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, lineText, , , True)

        For i As Integer = 0 To dtSessionCurrencyExchange.Rows.Count - 1
            ' A missing currency name is written back into the shared table as an empty string
            ' before it is concatenated into the line.
            If IsDBNull(dtSessionCurrencyExchange.Rows(i).Item("CurrencyName")) Then
                dtSessionCurrencyExchange.Rows(i).Item("CurrencyName") = ""
            End If
            ' The layout is "amount name (ratio : rate)". Both the ratio and the rate use the
            ' price format.
            lineText = Format(dtSessionCurrencyExchange.Rows(i).Item("TotalCurrencyPrice"), StringFormat_Price) & " " & dtSessionCurrencyExchange.Rows(i).Item("CurrencyName") & " (" & Format(dtSessionCurrencyExchange.Rows(i).Item("MainCurrencyRatio"), StringFormat_Price) & " : " & Format((dtSessionCurrencyExchange.Rows(i).Item("ExchangeRate")), StringFormat_Price) & ")"
            ' The conversion is delegated to ConvertCurrencyToMainCurrency, which receives the
            ' foreign total, the exchange rate and the main-currency ratio in that order.
            Dim mainExchange As Decimal = ConvertCurrencyToMainCurrency _
                                            (dtSessionCurrencyExchange.Rows(i).Item("TotalCurrencyPrice"), dtSessionCurrencyExchange.Rows(i).Item("ExchangeRate") _
                                             , dtSessionCurrencyExchange.Rows(i).Item("MainCurrencyRatio"))

            Dim pAmount As String = " = " & Format(mainExchange, StringFormat_Price)
            Call UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, lineText, pAmount, , False)
        Next

    End Sub

    ''' <summary>
    ''' Prints one line per credit card row, showing the card type and bank name with the card count
    ''' and total. It then prints a subtotal per card type. Groups start whenever CCTypeID differs
    ''' from the previous row, so a type whose rows are not adjacent gets more than one subtotal
    ''' entry.
    ''' </summary>
    Private Sub InsertPayByCreditCardDetail(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal conn As MySqlConnection, ByRef reportList As List(Of FrontReportForBackOffice_Data))
        Dim lineText, pAmount, pPrice As String
        Dim creditCardSumList As New ArrayList
        ' This first instance is only a placeholder, because the row at index 0 always starts a
        ' new group.
        Dim found As New CreditcardSummary_Data
        Dim newLine As Boolean
        For i As Integer = 0 To dtSessionPayByCreditCardDetail.Rows.Count - 1
            If i = 0 Then
                newLine = True
            ElseIf found.CreditCardType <> dtSessionPayByCreditCardDetail.Rows(i).Item("CCTypeID") Then
                newLine = True
            Else
                newLine = False
            End If
            If newLine = True Then
                found = New CreditcardSummary_Data
                found.CreditCardType = dtSessionPayByCreditCardDetail.Rows(i).Item("CCTypeID")
                If Not IsDBNull(dtSessionPayByCreditCardDetail.Rows(i).Item("CreditCardType")) Then
                    found.CreditCardTypeName = dtSessionPayByCreditCardDetail.Rows(i).Item("CreditCardType")
                Else
                    ' A group with no type name is labelled with the not-specified text.
                    found.CreditCardTypeName = POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, LanguageEnum.NotSpecified, "ไม่ระบุ")
                End If
                found.TotalAmount = 0
                found.TotalPrice = 0
                creditCardSumList.Add(found)
            End If
            lineText = ""
            If Not IsDBNull(dtSessionPayByCreditCardDetail.Rows(i).Item("CreditCardType")) Then
                lineText = CStr(dtSessionPayByCreditCardDetail.Rows(i).Item("CreditCardType"))
            End If
            If Not IsDBNull(dtSessionPayByCreditCardDetail.Rows(i).Item("BankName")) Then
                lineText = lineText & " " & CStr(dtSessionPayByCreditCardDetail.Rows(i).Item("BankName"))
            End If
            ' Trim covers rows that have only a bank name (leading space) or neither part. For
            ' example, a null type with bank "B" prints " - B", and two nulls print the
            ' not-specified text.
            If Trim(lineText) <> "" Then
                lineText = " - " & Trim(lineText)
            Else
                lineText = " - " & POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, LanguageEnum.NotSpecified, "ไม่ระบุ")
            End If

            pAmount = Format(dtSessionPayByCreditCardDetail.Rows(i).Item("NoCard"), StringFormat_Amount)
            pPrice = Format(dtSessionPayByCreditCardDetail.Rows(i).Item("TotalPrice"), StringFormat_Price)
            Call UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, lineText, pPrice, pAmount)

            ' The row's total and card count are added to the current group entry after the detail
            ' line is printed.
            With found
                .TotalPrice += dtSessionPayByCreditCardDetail.Rows(i).Item("TotalPrice")
                .TotalAmount += dtSessionPayByCreditCardDetail.Rows(i).Item("NoCard")
            End With
        Next
        ' The per-type summary block appears only when at least one row was read.
        If creditCardSumList.Count > 0 Then
            lineText = " " & POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, LanguageEnum.SummaryCreditByType, "สรุปเครดิตการ์ดตามประเภท")
            Call UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, lineText)
            ' The loop reuses found as its iteration variable, one entry per group in the order
            ' the groups first appeared.
            For Each found In creditCardSumList
                lineText = "  - " & found.CreditCardTypeName
                pAmount = Format(found.TotalAmount, StringFormat_Amount)
                pPrice = Format(found.TotalPrice, StringFormat_Price)
                Call UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, lineText, pPrice, pAmount)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Prints cash payments per paid staff member, one three-column line per row with the receipt
    ''' count and total price. The section is skipped when its format flag is off or its table is
    ''' empty.
    ''' </summary>
    Private Sub InsertPayByCashByPaidStaff(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal conn As MySqlConnection, ByRef reportList As List(Of FrontReportForBackOffice_Data))
        If _sessionFormat.PrintPayByCashDetailByPaidStaff = False Then Exit Sub
        If dtSessionPayByCashDetailByPaidStaff.Rows.Count = 0 Then Exit Sub

        Dim lineText, pAmount, pPrice As String
        For i As Integer = 0 To dtSessionPayByCashDetailByPaidStaff.Rows.Count - 1
            lineText = ""
            ' The label joins the staff code and first name and skips whichever is DBNull.
            If Not IsDBNull(dtSessionPayByCashDetailByPaidStaff.Rows(i).Item("StaffCode")) Then
                lineText = CStr(dtSessionPayByCashDetailByPaidStaff.Rows(i).Item("StaffCode"))
            End If
            If Not IsDBNull(dtSessionPayByCashDetailByPaidStaff.Rows(i).Item("StaffFirstName")) Then
                lineText = lineText & " " & CStr(dtSessionPayByCashDetailByPaidStaff.Rows(i).Item("StaffFirstName"))
            End If
            ' As in the credit card detail, Trim removes the leading space left when there is no
            ' code. An empty result falls back to the not-specified text.
            If Trim(lineText) <> "" Then
                lineText = " - " & Trim(lineText)
            Else
                lineText = " - " & POSLanguageFunction.GetLanguageText(LANG_SESSION_MAIN, LanguageEnum.NotSpecified, "ไม่ระบุ")
            End If

            pAmount = Format(dtSessionPayByCashDetailByPaidStaff.Rows(i).Item("NoReceipt"), StringFormat_Amount)
            pPrice = Format(dtSessionPayByCashDetailByPaidStaff.Rows(i).Item("TotalPrice"), StringFormat_Price)
            Call UtilModule.InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, lineText, pPrice, pAmount)
        Next
    End Sub


End Module
