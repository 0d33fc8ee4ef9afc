Imports System.IO
Imports POSBackOfficeReportFromFront.Tests.TestDatabase

''' <summary>
''' The shop's rows and program properties that shape the report, and the language file.
''' </summary>
Public Class SettingsTests
    Inherits DayOfSalesTest

    ''' <summary>
    ''' Runs the report with all three settings in place: the void order detail, the stock-only
    ''' summary placed before the cash drawer summary, and a language file that renames a label.
    ''' </summary>
    <Fact>
    Public Sub FormatStringSessionFormAndLanguageFileTakeEffect()
        ' The language file is read from the folder that program type 2, property 9 names, so the
        ' folder path is stored in that row's text value.
        Dim folder As String = Directory.CreateTempSubdirectory().FullName
        File.WriteAllText(Path.Combine(folder, "LangModuleRes.xml"),
                          "<LangModuleRes><Text><FormID>27</FormID><TextID>27</TextID><Lang1>Grand Total</Lang1></Text></LangModuleRes>")
        ' Property 3 position 8 turns the void order detail on; property 74 = 7 prints the
        ' stock-only summary before the cash drawer.
        db.Execute("INSERT INTO ProgramPropertyValue (ProgramTypeID, PropertyID, KeyID, PropertyValue, PropertyTextValue) VALUES " &
                   "(1, 3, 1, 0, '0|0|0|0|0|0|0|0|1'), (1, 74, 1, 7, ''), (2, 9, 1, 0, '" & folder & "')")
        ' Finally removes the temporary folder even if the report throws; the asserts come after
        ' it because the lines are already built by then.
        Try
            Assert.True(BackOfficeReportFromFront.Session_EndDaySessionReportList(db.DBUtil, db.Connection, 1, 1, 1, day, day, lines, resultText))
        Finally
            Directory.Delete(folder, True)
        End Try
        Assert.NotNull(FindLine(lines, "Void Order"))
        Assert.True(IndexOfLine(lines, "สรุป Stock Only") < IndexOfLine(lines, "สรุปเงินในลิ้นชัก"))
        ' The language entry for form 27, text 27 relabels the sales total: the Dine In bill of
        ' 200 plus the Take Away bill of 160 less its 16 discount gives 344.00, and the voided and
        ' stock-only bills add nothing.
        Assert.Equal("344.00", AmountOf(lines, "Grand Total"))
        ' The old label must be gone, not just joined by the new one.
        Assert.Equal(-1, IndexOfLine(lines, "Total Sale"))
    End Sub

    <Fact>
    Public Sub MissingMainPropertyRowFallsBackToDefaults()
        ' With no Property rows left, the report must fall back to its defaults and still give the
        ' same 344.00 total.
        db.Execute("DELETE FROM Property")
        Assert.True(BackOfficeReportFromFront.Session_EndDaySessionReportList(db.DBUtil, db.Connection, 1, 1, 1, day, day, lines, resultText))
        Assert.Equal("344.00", AmountOf(lines, "Total Sale"))
    End Sub

    <Fact>
    Public Sub VoidOrdersAfterTheLastCloseCountWhileAnEarlierSessionIsOpen()
        ' Reopening session 1 leaves an earlier session open, and the 23:00 change on transaction
        ' 2 falls after the last close; the function only shows because its description row has
        ' DisplayInReport set.
        db.Execute("UPDATE Session SET CloseSessionDateTime = NULL WHERE SessionID = 1; " &
                   "INSERT INTO ProgramPropertyValue (ProgramTypeID, PropertyID, KeyID, PropertyTextValue) VALUES (1, 3, 1, '0|0|0|0|0|0|0|0|1'); " &
                   "INSERT INTO FrontFunctionDescription (FrontFunctionID, FrontFunctionGroupID, Description, DisplayInReport) VALUES (1, 1, 'Delete Order', 1); " &
                   "INSERT INTO HistoryOfChangeDetailSubmitOrder (TransactionID, ComputerID, ChangeComputerID, FrontFunctionID, ChangeDateTime, ProductPrice, ChangeAmount) " &
                   "VALUES (2, 1, 1, 1, '2026-12-14 23:00:00', 80, 1)")
        Assert.True(BackOfficeReportFromFront.Session_EndDaySessionReportList(db.DBUtil, db.Connection, 1, 1, 1, day, day, lines, resultText))
        ' Price 80 times change amount 1 gives 80.00 under the function's description.
        Assert.Equal("80.00", AmountOf(lines, "Delete Order"))
    End Sub

    <Fact>
    Public Sub ShopRowTurnsCashInOutOnAndAnotherShopReloadsIt()
        ' Only shop 1's level has the cash out feature; shop 2 gets its own terminal, session, 80
        ' sale and a 30 float, so each shop's report can be told apart.
        db.Execute("UPDATE ProductLevel SET HasCashOutFeature = 1 WHERE ProductLevelID = 1; " &
                   "INSERT INTO CashOutOrderTransaction (TransactionID, ComputerID, SessionID, ShopID, TransactionStatusID, CashMovement, TotalCashOutPrice) VALUES (1, 1, 1, 1, 2, 1, 100); " &
                   "INSERT INTO CashOutOrderDetail (TransactionID, ComputerID, OrderDetailID, ProductName, CashOutPrice, CashOutType, OrderStatusID) VALUES (1, 1, 1, 'Float', 100, 1, 1); " &
                   "INSERT INTO ProductLevel (ProductLevelID, ProductLevelCode, ProductLevelName) VALUES (2, 'S02', 'Kiosk'); " &
                   "INSERT INTO ComputerName (ComputerID, ComputerName) VALUES (2, 'POS 2'); " &
                   "INSERT INTO ComputerAccess (ComputerID, ProductLevelID) VALUES (2, 2); " &
                   "INSERT INTO Session (SessionID, ComputerID, ProductLevelID, SessionDate) VALUES (1, 2, 2, '2026-12-14'); " &
                   "INSERT INTO OrderTransaction (TransactionID, ComputerID, ShopID, SessionID, CloseComputerID, TransactionStatusID, SaleMode, DocType) VALUES (1, 2, 2, 1, 2, 2, 1, 1); " &
                   "INSERT INTO OrderDetail (TransactionID, ComputerID, OrderDetailID, ProductID, Amount, SaleMode, OrderStatusID) VALUES (1, 2, 1, 2, 1, 1, 1); " &
                   "INSERT INTO OrderDiscountDetail (TransactionID, ComputerID, OrderDetailID, TotalPrice, SalePrice) VALUES (1, 2, 1, 80, 80); " &
                   "INSERT INTO CashOutOrderTransaction (TransactionID, ComputerID, SessionID, ShopID, TransactionStatusID, CashMovement) VALUES (1, 2, 1, 2, 2, 1); " &
                   "INSERT INTO CashOutOrderDetail (TransactionID, ComputerID, OrderDetailID, ProductName, CashOutPrice, CashOutType, OrderStatusID) VALUES (1, 2, 1, 'Float', 30, 1, 1)")

        Assert.True(BackOfficeReportFromFront.Session_EndDaySessionReportList(db.DBUtil, db.Connection, 1, 1, 1, day, day, lines, resultText))
        ' Only shop 1's 100 float counts here, not shop 2's 30.
        Assert.Equal("100.00", AmountOf(lines, "Float"))
        Assert.Equal("100.00", AmountOf(lines, "Cash In/Out ทั้งหมด"))
        Assert.Equal("800.00", AmountOf(lines, "เงินทั้งหมดในลิ้นชัก"))

        ' The first argument switches to shop 2 on the same shared state, so the shop settings
        ' must be loaded again, not kept from the shop 1 run.
        Assert.True(BackOfficeReportFromFront.Session_EndDaySessionReportList(db.DBUtil, db.Connection, 2, 1, 1, day, day, lines, resultText))
        Assert.Equal("80.00", AmountOf(lines, "S02:Kiosk"))
        ' Shop 2's level leaves the cash out feature unset, so its 30 float yields no cash in/out
        ' lines, and the stock-only bill belongs to shop 1.
        Assert.Equal(-1, IndexOfLine(lines, "Cash In/Out"))
        Assert.Equal(-1, IndexOfLine(lines, "สรุป Stock Only"))
    End Sub
End Class
