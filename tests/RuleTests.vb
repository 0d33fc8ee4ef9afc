Imports POSTypeClass
Imports POSBackOfficeReportFromFront.Tests.TestDatabase

''' <summary>
''' The rules the reports rest on: the session format string, the language lookup and the
''' rounding codes.
''' </summary>
Public Class RuleTests
    <Fact>
    Public Sub FormatStringSplitsOnBarWhenItHasOneElseOnComma()
        ' The string holds a bar, so it splits into 1,2 then 0 then 2; the first field is the
        ' whole text 1,2, which is expected to give DisplayByEachSaleMode.
        Dim format As SessionFormat_Data = SessionFormat_Data.SetSessionFormatProperty("1,2|0|2")
        Assert.Equal(SessionFormat_Data.DisplaySessionProduct.DisplayByEachSaleMode, format.DisplaySessionProductType)
        Assert.Equal(SessionFormat_Data.PrintCashInDrawerForEndDayType.NotPrint, format.PrintCashInDrawerForEndDay)
        Assert.Equal(CalculateAveragePriceType.AverageBeforeVATAndServiceCharge, format.AveragePriceType)

        ' Without a bar the string splits on commas, so the first field is a plain 1, which gives
        ' the print-group option, and the second field is 2.
        format = SessionFormat_Data.SetSessionFormatProperty("1,2")
        Assert.Equal(SessionFormat_Data.DisplaySessionProduct.DisplayByEachSaleModeAndPrintGroupForAllSaleMode, format.DisplaySessionProductType)
        Assert.Equal(SessionFormat_Data.PrintCashInDrawerForEndDayType.PrintFromOpneAndCloseAmountByEachComputer, format.PrintCashInDrawerForEndDay)
    End Sub

    <Fact>
    Public Sub FormatStringCodesMapToTheirOptions()
        ' The string has sixteen fields: 99 in the fourth field is expected to give NoCalculate, 2
        ' in the fifteenth skips payment detail and shop summary, and 3 in the last sets three
        ' decimal digits.
        Dim format As SessionFormat_Data = SessionFormat_Data.SetSessionFormatProperty("2|1|1|99|1|1|1|1|1|1|1|1|1|1|2|3")
        Assert.Equal(SessionFormat_Data.DisplaySessionProduct.DisplayByGroupAllSaleMode, format.DisplaySessionProductType)
        Assert.Equal(SessionFormat_Data.PrintCashInDrawerForEndDayType.PrintFromSummaryOpenAndCloseAmount, format.PrintCashInDrawerForEndDay)
        Assert.Equal(CalculateAveragePriceType.AverageBeforeDiscount, format.AveragePriceType)
        Assert.Equal(CalculateAverageSaleModeType.NoCalculate, format.AverageSaleModeType)
        Assert.True(format.NoReceiptPerPayment)
        Assert.Equal(DisplayAverageType.OnlyPerBill, format.DisplayAverageView)
        Assert.Equal(SessionFormat_Data.InsertCloseSessionAmountType.FromCashInDrawer, format.InsertCloseSessionType)
        Assert.True(format.AlwaysPrintCloseSessionWhenEndDay And format.PrintVoidOrderDetail And format.PrintSaleByProductReportWhenEndDay And
                    format.PrintOtherProductDetail And format.PrintQuestionDataInSession And format.PrintPayByCashDetailByPaidStaff And
                    format.SkipPrintDiscountSummaryByPromotionName)
        Assert.Equal(SessionFormat_Data.SkipPrintPaymentType.NotPrintPaymentDetailAndShopSummary, format.SkipPrintPaymentAndSummaryType)
        Assert.Equal(3, format.NoDecimalDigitForCalculatePrice)

        ' A stored 2 is not NoCalculate, 2 for the average view is per customer, and flags are on
        ' for exactly 1 only.
        format = SessionFormat_Data.SetSessionFormatProperty("0|0|0|2|0|2|0|2")
        Assert.Equal(CalculateAverageSaleModeType.ByEachSaleMode, format.AverageSaleModeType)
        Assert.Equal(DisplayAverageType.OnlyPerCustomer, format.DisplayAverageView)
        Assert.False(format.AlwaysPrintCloseSessionWhenEndDay)
        ' This string has only eight fields, so no decimal-digit field is present and the expected
        ' count is 6.
        Assert.Equal(6, format.NoDecimalDigitForCalculatePrice)
    End Sub

    <Fact>
    Public Sub LanguageTextFallsBackToTheDefault()
        Try
            ' With an empty language table every lookup returns the default text that was passed
            ' in.
            POSLanguageFunction.dtPOSLanguage = New DataTable
            Assert.Equal("Total Sale", POSLanguageFunction.GetLanguageText(27, 27, "Total Sale"))

            ' A row is keyed by FormID and TextID stored as text, and Lang1 holds the text for
            ' language ID 1.
            Dim table As New DataTable
            table.Columns.Add("FormID")
            table.Columns.Add("TextID")
            table.Columns.Add("Lang1")
            table.Rows.Add("27", "27", "Grand Total")
            table.Rows.Add("27", "28", DBNull.Value)
            POSLanguageFunction.dtPOSLanguage = table
            POSLanguageFunction.POSLangID = 1
            Assert.Equal("Grand Total", POSLanguageFunction.GetLanguageText(27, 27, "Total Sale"))
            ' A DBNull text in a matching row gives the default, just as TextID 92 does with no
            ' row at all.
            Assert.Equal("Rounding", POSLanguageFunction.GetLanguageText(27, 28, "Rounding"))
            Assert.Equal("Void Bill", POSLanguageFunction.GetLanguageText(27, 92, "Void Bill"))
            ' The table has no column for language ID 2, so the default comes back even for a row
            ' that exists.
            POSLanguageFunction.POSLangID = 2
            Assert.Equal("Total Sale", POSLanguageFunction.GetLanguageText(27, 27, "Total Sale"))
        Finally
            ' The language table and the language ID are shared, so they are reset here so that
            ' they do not carry into later tests.
            ResetSharedState()
        End Try
    End Sub

    ''' <summary>
    ''' Codes 0 to 12 follow the RoundType order, and any code outside that range, such as 13 or -1,
    ''' gives DontRound.
    ''' </summary>
    <Theory>
    <InlineData(0, RoundType.DontRound), InlineData(1, RoundType.TwoDigit), InlineData(2, RoundType.TwoDigitHasFive),
     InlineData(3, RoundType.TwoDigitNoDigit), InlineData(4, RoundType.OneDigit), InlineData(5, RoundType.OneDigitHasFive),
     InlineData(6, RoundType.NoDigit), InlineData(7, RoundType.Digit0_5), InlineData(8, RoundType.Digit1_5),
     InlineData(9, RoundType.XDigit), InlineData(10, RoundType.HasFiveCeil), InlineData(11, RoundType.Start1Ceil),
     InlineData(12, RoundType.Start1Floor), InlineData(13, RoundType.DontRound), InlineData(-1, RoundType.DontRound)>
    Public Sub RoundingCodesMapToRoundType(ByVal code As Integer, ByVal expected As RoundType)
        Assert.Equal(expected, clsUtilDataForBackOffice.SetRoundingTypeVariable(code))
    End Sub
End Class

''' <summary>
''' The summary's grouping by shop and sale mode and its discount arithmetic, on one day of sales.
''' </summary>
Public Class SummaryRuleTests
    Inherits DayOfSalesTest

    Private Function SaleTotals() As List(Of String)
        ' The match is exact, so it takes only lines labelled with the colon and trailing space,
        ' in report order.
        Return lines.FindAll(Function(l) l.LeftText = "Sale Total : ").ConvertAll(Function(l) l.RightText)
    End Function

    <Fact>
    Public Sub EachShopClosesItsOwnSaleModes()
        ' Moving transaction 2 to a second shop splits the day: the Kiosk shows 160 before
        ' discount and 144 after it, and the main shop keeps 360 - 160 = 200.
        db.Execute("INSERT INTO ProductLevel (ProductLevelID, ProductLevelCode, ProductLevelName) VALUES (2, 'S02', 'Kiosk'); " &
                   "UPDATE OrderTransaction SET ShopID = 2 WHERE TransactionID = 2")
        Assert.True(BackOfficeReportFromFront.Session_EndDaySessionReportList_SaleOnly(db.DBUtil, db.Connection, 1, 1, 1, day, day, lines, resultText))
        Assert.Equal({"200.00", "144.00"}, SaleTotals())
        ' The Kiosk heading must follow Total Dine In, so the first shop's sale modes are closed
        ' before the next shop starts.
        Assert.True(IndexOfLine(lines, "S02:Kiosk") > IndexOfLine(lines, "Total Dine In"))
        Assert.Equal("160.00", AmountOf(lines, "S02:Kiosk"))
        Assert.Equal("200.00", AmountOf(lines, "S01:Main Shop"))
    End Sub

    <Fact>
    Public Sub GroupSummaryForAllSaleModesReplacesTheShopTotal()
        ' Program property 3 set to the text 1 for key 1 turns on the group summary for all sale
        ' modes.
        db.Execute("INSERT INTO ProgramPropertyValue (ProgramTypeID, PropertyID, KeyID, PropertyTextValue) VALUES (1, 3, 1, '1')")
        Assert.True(BackOfficeReportFromFront.Session_EndDaySessionReportList_SaleOnly(db.DBUtil, db.Connection, 1, 1, 1, day, day, lines, resultText))
        ' The test expects the group summary after the product lines, with one sale total of 360
        ' in place of a total for each sale mode.
        Assert.True(IndexOfLine(lines, "สรุปการขาย") > IndexOfLine(lines, "--Noodles"))
        Assert.Equal("360.00", lines.FindLast(Function(l) l.LeftText = "Food").RightText)
        Assert.Equal({"360.00"}, SaleTotals())
    End Sub

    <Fact>
    Public Sub DiscountCountsOnlyPositiveColumns()
        ' Expected discount 30 = 16 already present + 10 member + 4 other; the -5 staff discount
        ' is not counted, so the sub total is 360 - 30 = 330.
        db.Execute("UPDATE OrderDiscountDetail SET MemberDiscount = 10, StaffDiscount = -5 WHERE TransactionID = 1 AND OrderDetailID = 1; " &
                   "UPDATE OrderTransaction SET OtherAmountDiscount = 4 WHERE TransactionID = 1")
        Assert.True(BackOfficeReportFromFront.Session_EndDaySessionReportList_SaleOnly(db.DBUtil, db.Connection, 1, 1, 1, day, day, lines, resultText))
        Assert.Equal("30.00", lines.FindLast(Function(l) l.LeftText = "Discount").RightText)
        Assert.Equal("330.00", lines.FindLast(Function(l) l.LeftText = "Sub Total").RightText)
    End Sub
End Class
