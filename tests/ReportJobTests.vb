Imports POSBackOfficeReportFromFront.Tests.TestDatabase

''' <summary>
''' The four public report functions on one day of sales, as the back office calls them.
''' </summary>
Public Class ReportJobTests
    Inherits DayOfSalesTest

    <Fact>
    Public Sub SaleAndNonSaleArePrintedApart()
        ' The split report takes Date values for its range, and a True result must come with an
        ' empty result text.
        Assert.True(BackOfficeReportFromFront.Session_EndDaySessionReportList(db.DBUtil, db.Connection, 1, 1, 1, day, day, lines, resultText))
        Assert.Equal("", resultText)
        Assert.NotNull(FindLine(lines, "สรุปการขายประจำวัน"))
        ' Dine in 200 plus take away 144 gives the sale total of 344.
        Assert.Equal("200.00", AmountOf(lines, "Total Dine In"))
        Assert.Equal("144.00", AmountOf(lines, "Total Take Away"))
        Assert.Equal("344.00", AmountOf(lines, "Sale Total"))
        ' The shop line stands before the discount: 360 less the 16 discount below gives the 344
        ' sale total, which the last Sub Total line repeats.
        Assert.Equal("360.00", AmountOf(lines, "S01:Main Shop"))
        Assert.Equal("16.00", AmountOf(lines, "Discount"))
        Assert.Equal("344.00", lines.FindLast(Function(l) l.LeftText = "Sub Total").RightText)
        ' The two payment lines match the two sale-mode totals, 200 and 144.
        Assert.Equal("200.00", AmountOf(lines, "จ่ายด้วย Cash"))
        Assert.Equal("144.00", AmountOf(lines, "จ่ายด้วย Credit Card"))
        ' The 60 voided after payment is printed on its own line and is not part of the 344.
        Assert.Equal("60.00", AmountOf(lines, "Void After Paid"))
        ' The average of each sale mode is taken after the discount.
        Assert.Equal("144.00", AmountOf(lines, "สรุป Take Away"))
        ' The stock-only bill is left out of the sales and summed in its own section.
        Assert.True(IndexOfLine(lines, "--Rice Bag") > IndexOfLine(lines, "สรุป Stock Only"))
        ' Order matters here: the void bill section comes first, then the stock-only heading, then
        ' its product line.
        Assert.True(IndexOfLine(lines, "สรุป Stock Only") > IndexOfLine(lines, "Void Bill"))
        ' This 50 is the same amount that the combined report adds to dine in and pays with staff
        ' meal.
        Assert.Equal("50.00", AmountOf(lines, "Total Staff Meal"))
        ' A successful run still writes one ErrorDetail row holding the number of printed lines,
        ' so this exact message text must not change.
        Assert.Equal(1, db.Query("Select * From ErrorDetail Where ErrorMessage = 'BackOffice Report : SessionReport : Data In ResultList = " & lines.Count & "'").Rows.Count)
    End Sub

    <Fact>
    Public Sub CombinedReportCountsTheNonSaleBillWithTheSales()
        ' This variant takes its range as quoted SQL date literal text rather than Date values.
        Assert.True(BackOfficeReportFromFront.Session_EndDaySessionReportList_CombineSaleAndNonSale(db.DBUtil, db.Connection, 1, 1, 1, "'2026-12-14'", "'2026-12-14'", lines, resultText))
        Assert.NotNull(FindLine(lines, "Consolidate Sale & Non Sale"))
        ' The non-sale bill's 50 is counted with the sales: dine in 200 + 50 = 250, shop 360 + 50
        ' = 410 and total sale 344 + 50 = 394.
        Assert.Equal("250.00", AmountOf(lines, "Total Dine In"))
        Assert.Equal("410.00", AmountOf(lines, "S01:Main Shop"))
        Assert.Equal("394.00", AmountOf(lines, "Total Sale"))
        Assert.Equal("50.00", AmountOf(lines, "จ่ายด้วย Staff Meal"))
        ' With the non-sale bill already in the totals, the test expects no separate stock-only
        ' section.
        Assert.Equal(-1, IndexOfLine(lines, "สรุป Stock Only"))
    End Sub

    <Fact>
    Public Sub SaleOnlyReportLeavesOutTheNonSaleBill()
        Assert.True(BackOfficeReportFromFront.Session_EndDaySessionReportList_SaleOnly(db.DBUtil, db.Connection, 1, 1, 1, day, day, lines, resultText))
        Assert.NotNull(FindLine(lines, "Consolidate Sale"))
        ' The shop and sale figures match the split report, 360 and 344, but the stock-only
        ' product line and its heading are expected to be absent.
        Assert.Equal("360.00", AmountOf(lines, "S01:Main Shop"))
        Assert.Equal("344.00", AmountOf(lines, "Total Sale"))
        Assert.Equal(-1, IndexOfLine(lines, "--Rice Bag"))
        Assert.Equal(-1, IndexOfLine(lines, "สรุป Stock Only"))
    End Sub

    <Fact>
    Public Sub NonSaleOnlyReportHoldsOnlyTheNonSaleBill()
        Assert.True(BackOfficeReportFromFront.Session_EndDaySessionReportList_NonSaleOnly(db.DBUtil, db.Connection, 1, 1, 1, "'2026-12-14'", "'2026-12-14'", lines, resultText))
        Assert.NotNull(FindLine(lines, "Consolidate Non Sale"))
        ' Only the 50 non-sale bill remains, so the shop line and the product line of that bill
        ' both show 50.
        Assert.Equal("50.00", AmountOf(lines, "S01:Main Shop"))
        Assert.Equal("50.00", AmountOf(lines, "--Rice Bag"))
        ' Neither a product from the sales nor the cash payment line may appear in the non-sale
        ' report.
        Assert.Equal(-1, IndexOfLine(lines, "--Fried Rice"))
        Assert.Equal(-1, IndexOfLine(lines, "จ่ายด้วย Cash"))
    End Sub

    <Fact>
    Public Sub FailureGivesFalseAnEmptyListAndAnErrorRow()
        ' Dropping a table the report reads makes one of its queries fail partway through the run.
        db.Execute("DROP TABLE OrderDiscountDetail")
        ' On failure the list must be empty and not half filled, and the result text starts with
        ' the fixed prefix.
        Assert.False(BackOfficeReportFromFront.Session_EndDaySessionReportList(db.DBUtil, db.Connection, 1, 1, 1, day, day, lines, resultText))
        Assert.Empty(lines)
        Assert.StartsWith("Error At Create List For End Day Report : ", resultText)
        ' The server's error names the table, and the test lowercases the text so that the check
        ' does not depend on how the table name's case is reported.
        Assert.Contains("orderdiscountdetail", resultText.ToLowerInvariant())
        ' The same prefixed message is stored as exactly one ErrorDetail row.
        Assert.Equal(1, db.Query("Select * From ErrorDetail Where ErrorMessage LIKE 'Error At Create List For End Day Report : %'").Rows.Count)
    End Sub

    <Fact>
    Public Sub DayWithoutSessionGivesAnEmptyReport()
        ' A day with no session is not a failure: the result is True, with no lines and an empty
        ' result text.
        Assert.True(BackOfficeReportFromFront.Session_EndDaySessionReportList(db.DBUtil, db.Connection, 1, 1, 1, day.AddDays(1), day.AddDays(1), lines, resultText))
        Assert.Empty(lines)
        Assert.Equal("", resultText)
    End Sub
End Class
