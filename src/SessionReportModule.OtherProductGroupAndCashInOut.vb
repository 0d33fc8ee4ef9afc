' Appends lines to a back-office report list for four session-report sections: other-product
' sales, product-group summaries by department, a custom group summary keyed by sale mode, and
' cash in/out. Each routine formats text, price and amount strings with StringFormat_Price or
' StringFormat_Amount and passes them to InsertDataIntoBackOfficeReportList with a line type, so
' the list order is the printed order. Several routines read module-level tables and settings
' (dtSummarySessionOther, dtTelralixCustomSummary, _sessionFormat) rather than parameters. They
' also overwrite DBNull cells in those tables with 0 or empty text. Totals leave through ByRef
' parameters: grandSummaryPrice accumulates other-product sales, and dclTotalCashInOut is reset
' and then set to the cash movement sum.
Imports MySql.Data.MySqlClient

Imports POSMySQL.POSControl
Imports POSDBSQLFront.DBSql
Imports POSBackOfficeReportFromFront.clsUtilDataForBackOffice
Imports pRoMiSeProgramProperty.ProgramPropertyFunction

Partial Module SessionReportModule
    ''' <summary>
    ''' Writes the other-products section from dtSummarySessionOther and adds its sales to
    ''' grandSummaryPrice, which is not reset here, so the caller's running total keeps growing.
    ''' With PrintOtherProductDetail off, each row becomes one line labelled by sale mode. With it
    ''' on, rows are grouped by consecutive SaleMode: each group gets a header, one line per
    ''' product, and a discount and total line. Nothing is written when the table is empty, not even
    ''' the heading.
    ''' </summary>
    Private Sub InsertSessionOtherProductDetail(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByRef grandSummaryPrice As Decimal, ByRef reportList As List(Of FrontReportForBackOffice_Data))

        If dtSummarySessionOther.Rows.Count > 0 Then
            Dim dclSummaryAmount As Decimal
            Dim dclDiscount As Decimal

            Dim lastSaleMode As Integer
            Dim isSummaryLastModeLine As Boolean

            Dim sText As String
            Dim sPriceText As String
            Dim sAmountText As String

            sText = GetLanguageText(LANG_SESSION_MAIN, 9, "สรุปยอดขายของอื่น ๆ (นอกรายการ)")
            InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, sText, "", "", True)

            If _sessionFormat.PrintOtherProductDetail = False Then
                'ไม่ต้องการแสดงรายการของอื่น ๆ แบบละเอียดให้มองเห็น ให้แสดงแบบสรุป

                For i As Integer = 0 To dtSummarySessionOther.Rows.Count - 1
                    ' Null cells are overwritten in the shared table itself, so any later reader
                    ' of dtSummarySessionOther sees 0 here too.
                    If IsDBNull(dtSummarySessionOther.Rows(i)("TotalAmount")) = True Then dtSummarySessionOther.Rows(i)("TotalAmount") = 0
                    If IsDBNull(dtSummarySessionOther.Rows(i)("TotalSalePrice")) = True Then dtSummarySessionOther.Rows(i)("TotalSalePrice") = 0
                    If IsDBNull(dtSummarySessionOther.Rows(i)("SalePrice")) = True Then dtSummarySessionOther.Rows(i)("SalePrice") = 0

                    ' In this form each row stands for one sale mode, so the label is the
                    ' sale-mode text plus the "other" word rather than a product name.
                    sText = ReturnSaleModeText(dtSummarySessionOther.Rows(i)("SaleMode"), False)
                    sText &= " " & GetLanguageText(LANG_SESSION_MAIN, 14, "อื่น ๆ")

                    sPriceText = Format(dtSummarySessionOther.Rows(i)("TotalSalePrice"), StringFormat_Price)
                    sAmountText = Format(dtSummarySessionOther.Rows(i)("TotalAmount"), StringFormat_Amount)
                    InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, sText, sPriceText, sAmountText, False)

                    ' Discount is TotalSalePrice minus SalePrice; e.g. 120 and 100 give a discount
                    ' line of 20, while equal values print no discount line.
                    dclDiscount = CDec(dtSummarySessionOther.Rows(i)("TotalSalePrice") - dtSummarySessionOther.Rows(i)("SalePrice"))
                    If dclDiscount <> 0 Then
                        sText = GetLanguageText(LANG_SESSION_MAIN, 149, "Discount")
                        sPriceText = Format(dclDiscount, StringFormat_Price)
                        InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, sText, sPriceText, "", False)
                    End If

                    ' The undiscounted TotalSalePrice is what goes into the caller's total, not
                    ' SalePrice.
                    grandSummaryPrice += dtSummarySessionOther.Rows(i)("TotalSalePrice")
                Next
            Else

                ' กำหนดค่า Mode ของ Sum แต่ละ Group
                lastSaleMode = -100

                ' lastSaleMode was set to -100 above so the first row differs from it and gets a
                ' header, as long as no row's SaleMode is -100.
                dclSummaryAmount = 0
                dclDiscount = 0
                Dim dclGrandSummaryPrice As Decimal = 0
                isSummaryLastModeLine = False

                ' The loop runs one step past the last row (i = Rows.Count) so the final group's
                ' discount and total lines are still written; that extra pass only flushes and
                ' then leaves at the Exit For below.
                For i As Integer = 0 To dtSummarySessionOther.Rows.Count
                    ' At i = 0 there is no finished group yet, so no total is printed; a group
                    ' closes when SaleMode changes or the end is reached. Rows must be ordered by
                    ' SaleMode, or a mode that reappears gets a second header and total.
                    If i = 0 Then

                        isSummaryLastModeLine = False
                    ElseIf (i = dtSummarySessionOther.Rows.Count) Then

                        isSummaryLastModeLine = True
                    ElseIf lastSaleMode <> dtSummarySessionOther.Rows(i).Item("SaleMode") Then

                        isSummaryLastModeLine = True
                    Else
                        isSummaryLastModeLine = False
                    End If

                    If isSummaryLastModeLine Then

                        'Print Group Summary each sale mode
                        If dclDiscount <> 0 Then
                            sText = GetLanguageText(LANG_SESSION_MAIN, 149, "Discount")
                            sPriceText = Format(dclDiscount, StringFormat_Price)
                            InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, sText, sPriceText, "", False)
                        End If
                        sText = GetLanguageText(LANG_SESSION_MAIN, 86, "Total : ")
                        sAmountText = Format(dclSummaryAmount, StringFormat_Amount)
                        ' The printed total is the group's TotalSalePrice sum less its discount,
                        ' which equals the sum of SalePrice: rows of 50/50 and 70/60 give a
                        ' discount of 10 and a total of 110.
                        sPriceText = Format(dclGrandSummaryPrice - dclDiscount, StringFormat_Price)
                        InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, sText, sPriceText, sAmountText, False)

                        ' The caller's total gets the pre-discount sum (120 in that example),
                        ' matching the non-detailed branch.
                        grandSummaryPrice += dclGrandSummaryPrice

                        dclDiscount = 0
                        dclGrandSummaryPrice = 0
                        dclSummaryAmount = 0
                    End If

                    ' On the flush pass there is no row i to read, so the loop stops before
                    ' touching Rows(i).
                    If i = dtSummarySessionOther.Rows.Count Then Exit For

                    If lastSaleMode <> dtSummarySessionOther.Rows(i).Item("SaleMode") Then

                        sText = ReturnSaleModeText(dtSummarySessionOther.Rows(i).Item("SaleMode"), False)
                        sText &= " " & GetLanguageText(LANG_SESSION_MAIN, 14, "อื่น ๆ")

                        InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, sText, "", "", False)

                        dclDiscount = 0
                        dclGrandSummaryPrice = 0
                        dclSummaryAmount = 0

                        lastSaleMode = dtSummarySessionOther.Rows(i).Item("SaleMode")
                    End If

                    If IsDBNull(dtSummarySessionOther.Rows(i)("TotalAmount")) = True Then dtSummarySessionOther.Rows(i)("TotalAmount") = 0
                    If IsDBNull(dtSummarySessionOther.Rows(i)("TotalSalePrice")) = True Then dtSummarySessionOther.Rows(i)("TotalSalePrice") = 0
                    If IsDBNull(dtSummarySessionOther.Rows(i)("SalePrice")) = True Then dtSummarySessionOther.Rows(i)("SalePrice") = 0
                    ' Only this branch needs ProductName, because its lines show products instead
                    ' of sale-mode labels.
                    If IsDBNull(dtSummarySessionOther.Rows(i)("ProductName")) = True Then dtSummarySessionOther.Rows(i)("ProductName") = ""

                    'print Product Price ของอื่น ๆ
                    sText = dtSummarySessionOther.Rows(i)("ProductName")

                    sPriceText = Format(dtSummarySessionOther.Rows(i)("TotalSalePrice"), StringFormat_Price)
                    sAmountText = Format(dtSummarySessionOther.Rows(i)("TotalAmount"), StringFormat_Amount)
                    InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, sText, sPriceText, sAmountText, False)

                    ' Sums are taken after the null replacement above, so DBNull never reaches
                    ' this arithmetic and an empty cell counts as 0.
                    dclDiscount += dtSummarySessionOther.Rows(i)("TotalSalePrice") - dtSummarySessionOther.Rows(i)("SalePrice")
                    dclGrandSummaryPrice += dtSummarySessionOther.Rows(i)("TotalSalePrice")
                    dclSummaryAmount += dtSummarySessionOther.Rows(i)("TotalAmount")
                Next
            End If

            ' A blank line closes the section in both forms.
            InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False)

        End If

    End Sub

    ''' <summary>
    ''' Writes one group line, then each of its departments followed by that department's products,
    ''' then products tied to the group directly. Nesting is shown by "-" and "--" prefixes.
    ''' saleModeColumnName and saleModeID narrow each lookup to one sale mode. With isForRedeem
    ''' those filters are dropped, and the count is printed in the price column, formatted as an
    ''' amount, with the amount column left blank.
    ''' </summary>
    Private Sub InsertSessionSummaryByDeptGroup(ByVal saleModeColumnName As String, ByVal saleModeID As Integer, ByVal rGroupSummary As DataRow, ByVal dtSummaryDept As DataTable, ByVal dtSummaryProduct As DataTable, ByVal dtSummaryProductFromGroup As DataTable, ByVal isForRedeem As Boolean, ByRef reportList As List(Of FrontReportForBackOffice_Data))
        Dim sText As String
        Dim sPriceText As String
        Dim sAmountText As String

        sText = rGroupSummary("GroupName")
        If isForRedeem = False Then
            sAmountText = Format(rGroupSummary("TotalAmount"), StringFormat_Amount)
            sPriceText = Format(rGroupSummary("TotalSalePrice"), StringFormat_Price)
        Else
            sAmountText = ""
            sPriceText = Format(rGroupSummary("TotalAmount"), StringFormat_Amount)
        End If
        InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, sText, sPriceText, sAmountText, False, False, True, False)

        ' An empty department table skips the department and product lines, but the group-level
        ' product list below still runs.
        If dtSummaryDept.Rows.Count > 0 Then
            Dim rDept() As DataRow

            If isForRedeem = False Then
                ' The IDs are concatenated unquoted into a DataTable.Select expression, so GroupID
                ' and saleModeID must be numeric, and saleModeColumnName must name a column
                ' present in each table filtered.
                rDept = dtSummaryDept.Select("GroupID = " & rGroupSummary("GroupID") & " AND " & saleModeColumnName & " = " & saleModeID)
            Else
                rDept = dtSummaryDept.Select("GroupID = " & rGroupSummary("GroupID"))
            End If

            For l As Integer = 0 To rDept.Length - 1
                Dim rProduct() As DataRow

                sText = "-" & rDept(l)("DeptName")
                If isForRedeem = False Then
                    sPriceText = Format(rDept(l)("TotalSalePrice"), StringFormat_Price)
                    sAmountText = Format(rDept(l)("TotalAmount"), StringFormat_Amount)
                Else
                    sAmountText = ""
                    sPriceText = Format(rDept(l)("TotalAmount"), StringFormat_Amount)
                End If
                InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, sText, sPriceText, sAmountText, False)

                If isForRedeem = False Then
                    ' Products are matched to the department by DeptID and, outside redeem, by the
                    ' same sale-mode filter as the department.
                    rProduct = dtSummaryProduct.Select("DeptID = " & rDept(l)("DeptID") & " AND " & saleModeColumnName & " = " & saleModeID)
                Else
                    rProduct = dtSummaryProduct.Select("DeptID = " & rDept(l)("DeptID"))
                End If

                For m As Integer = 0 To rProduct.Length - 1
                    sText = "--" & rProduct(m)("ProductName")
                    If isForRedeem = False Then
                        ' "**" marks rows whose ProductSetType is negative; both markers are added
                        ' only outside redeem mode.
                        If rProduct(m)("ProductSetType") < 0 Then
                            sText = sText & "**"
                        End If
                        If rProduct(m)("OrderStatusID") = 5 Then
                            'ProductPromotion
                            sText = sText & "(p)"
                        End If

                        sPriceText = Format(rProduct(m)("TotalSalePrice"), StringFormat_Price)
                        sAmountText = Format(rProduct(m)("TotalAmount"), StringFormat_Amount)
                    Else
                        sAmountText = ""
                        sPriceText = Format(rProduct(m)("TotalAmount"), StringFormat_Amount)

                    End If
                    InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, sText, sPriceText, sAmountText, False)
                Next
            Next
        End If

        ' This second list uses a single "-" prefix, placing these products at department level
        ' directly under the group line.
        If dtSummaryProductFromGroup.Rows.Count > 0 Then
            Dim rProduct() As DataRow

            If isForRedeem = False Then
                rProduct = dtSummaryProductFromGroup.Select("GroupID = " & rGroupSummary("GroupID") & " AND " & saleModeColumnName & " = " & saleModeID)
            Else
                rProduct = dtSummaryProductFromGroup.Select("GroupID = " & rGroupSummary("GroupID"))
            End If

            For m As Integer = 0 To rProduct.Length - 1
                sText = "-" & rProduct(m)("ProductName")
                If isForRedeem = False Then

                    If rProduct(m)("ProductSetType") < 0 Then
                        sText = sText & "**"
                    End If
                    If rProduct(m)("OrderStatusID") = 5 Then
                        'ProductPromotion
                        sText = sText & "(p)"
                    End If
                    sPriceText = Format(rProduct(m)("TotalSalePrice"), StringFormat_Price)
                    sAmountText = Format(rProduct(m)("TotalAmount"), StringFormat_Amount)
                Else
                    sAmountText = ""
                    sPriceText = Format(rProduct(m)("TotalAmount"), StringFormat_Amount)

                End If
                InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, sText, sPriceText, sAmountText, False)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Prints dtTelralixCustomSummary with a sale mode header each time SaleMode changes from the
    ''' row before. The rows must be sorted by SaleMode for each header to appear only once.
    ''' </summary>
    Private Sub InsertSessionSummaryGroupForTelralix(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByRef reportList As List(Of FrontReportForBackOffice_Data))

        ' An empty table writes nothing, not even the heading.
        If dtTelralixCustomSummary.Rows.Count = 0 Then Exit Sub

        Dim sText As String
        Dim sPriceText As String
        Dim sAmountText As String

        Dim lastSaleMode As Integer

        sText = GetLanguageText(LANG_SESSION_MAIN, 91, "สรุปสินค้าตามกลุ่ม")
        InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, sText, "", "", False)

        ' Starting at -1 makes the first row print a header unless its SaleMode is itself -1.
        lastSaleMode = -1
        For l As Integer = 0 To dtTelralixCustomSummary.Rows.Count - 1
            'Telralix's group don't have SaleMode column, using SaleMode filed for store SalePath Type

            If lastSaleMode <> dtTelralixCustomSummary.Rows(l).Item("SaleMode") Then
                sText = ReturnSaleModeText(dtTelralixCustomSummary.Rows(l).Item("SaleMode"), False)
                InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, sText, "", "", False)
            End If

            ' Nulls are replaced in the module-level table itself before formatting.
            If IsDBNull(dtTelralixCustomSummary.Rows(l)("TotalAmount")) = True Then dtTelralixCustomSummary.Rows(l)("TotalAmount") = 0
            If IsDBNull(dtTelralixCustomSummary.Rows(l)("TotalSalePrice")) = True Then dtTelralixCustomSummary.Rows(l)("TotalSalePrice") = 0

            sText = dtTelralixCustomSummary.Rows(l)("DisplayName")
            sAmountText = Format(dtTelralixCustomSummary.Rows(l)("TotalAmount"), StringFormat_Amount)
            sPriceText = Format(dtTelralixCustomSummary.Rows(l)("TotalSalePrice"), StringFormat_Price)
            InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, sText, sPriceText, sAmountText, False)

            ' The mode is recorded after the row is printed, so the comparison at the top of the
            ' loop always sees the previous row's mode.
            lastSaleMode = CInt(dtTelralixCustomSummary.Rows(l).Item("SaleMode"))

        Next l

        ' A blank line separates this section from whatever is appended next.
        InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False)
    End Sub

    ''' <summary>
    ''' Writes the cash in/out section from dtSessionCashInOut and returns its money total through
    ''' dclTotalCashInOut. That total is zeroed first, so an empty table yields 0 and no lines.
    ''' Program property 74 picks between one summary line and a line per movement; both forms
    ''' compute the same grand total.
    ''' </summary>
    Private Sub InsertCashInOutInSession(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal dtSessionCashInOut As DataTable, ByRef dclTotalCashInOut As Decimal, ByRef reportList As List(Of FrontReportForBackOffice_Data))

        dclTotalCashInOut = 0

        Dim dclTotalCashinBill As Decimal
        Dim sText As String
        Dim sAmountText As String
        Dim sPriceText As String

        If dtSessionCashInOut.Rows.Count > 0 Then
            'Cash In/Out in Session

            Dim dclSubTotalCashInOut As Decimal

            ' The section opens with a blank line, then the heading, only when there are rows.
            InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False)

            sText = GetLanguageText(LANG_SESSION_MAIN, 106, "Cash In/Out")
            InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, sText, "", "", False)

            ' The setting is read with 0 as its fallback; matching SESSIONFORM_NOTPRINTREPORT
            ' selects the summary form, and any other value selects the itemised form.
            If GetProgramPropertyValue(POSProgramPropertyList, 74, 0) = SESSIONFORM_NOTPRINTREPORT Then
                'Print Cash In/Out แบบสรุป

                dclTotalCashinBill = 0

                For l As Integer = 0 To dtSessionCashInOut.Rows.Count - 1
                    If IsDBNull(dtSessionCashInOut.Rows(l)("CashMovement")) = True Then dtSessionCashInOut.Rows(l)("CashMovement") = 0
                    If IsDBNull(dtSessionCashInOut.Rows(l)("CashOutPrice")) = True Then dtSessionCashInOut.Rows(l)("CashOutPrice") = 0
                    If IsDBNull(dtSessionCashInOut.Rows(l)("CashOutAmount")) = True Then dtSessionCashInOut.Rows(l)("CashOutAmount") = 0

                    ' Each row contributes CashMovement times CashOutPrice, so the sign of
                    ' CashMovement sets the direction: e.g. -1 with a price of 200 subtracts 200.
                    dclTotalCashInOut += dtSessionCashInOut.Rows(l)("CashMovement") * dtSessionCashInOut.Rows(l)("CashOutPrice")
                    ' The amount column sums CashOutAmount, a figure kept apart from the money
                    ' total.
                    dclTotalCashinBill += dtSessionCashInOut.Rows(l)("CashOutAmount")
                Next l

                sText = GetLanguageText(LANG_SESSION_MAIN, 107, "Cash In/Out ทั้งหมด")
                sAmountText = Format(dclTotalCashinBill, StringFormat_Amount)
                sPriceText = Format(dclTotalCashInOut, StringFormat_Price)
                InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, sText, sPriceText, sAmountText, False)

            Else
                'Print Cash In/Out แบบรายการละเอียด
                For l As Integer = 0 To dtSessionCashInOut.Rows.Count - 1
                    'ProductName

                    If Not IsDBNull(dtSessionCashInOut.Rows(l)("ProductName")) Then
                        sText = dtSessionCashInOut.Rows(l)("ProductName")
                    Else
                        sText = ""
                    End If
                    ' Rows of CashOutType 5 get their CashOutDateTime appended in
                    ' StringFormat_Time when it is present.
                    If dtSessionCashInOut.Rows(l)("CashOutType") = 5 Then
                        'Cash Out เป็นการขายของอื่น ๆ
                        If Not IsDBNull(dtSessionCashInOut.Rows(l)("CashOutDateTime")) Then
                            sText &= " (" & Format(dtSessionCashInOut.Rows(l)("CashOutDateTime"), StringFormat_Time) & ")"
                        End If
                    End If

                    If IsDBNull(dtSessionCashInOut.Rows(l)("CashMovement")) = True Then dtSessionCashInOut.Rows(l)("CashMovement") = 0
                    If IsDBNull(dtSessionCashInOut.Rows(l)("CashOutPrice")) = True Then dtSessionCashInOut.Rows(l)("CashOutPrice") = 0

                    ' This uses the same product as the summary form, so both forms give the same
                    ' dclTotalCashInOut for the same rows.
                    dclSubTotalCashInOut = dtSessionCashInOut.Rows(l)("CashMovement") * dtSessionCashInOut.Rows(l)("CashOutPrice")

                    sPriceText = Format(dclSubTotalCashInOut, StringFormat_Price)
                    InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, sText, sPriceText, "", False)

                    dclTotalCashInOut += dclSubTotalCashInOut

                Next l

                sText = GetLanguageText(LANG_SESSION_MAIN, 107, "Cash In/Out ทั้งหมด")
                sPriceText = Format(dclTotalCashInOut, StringFormat_Price)
                ' The itemised form closes with a two-column total and no count, unlike the
                ' three-column summary line.
                InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, sText, sPriceText, "", False)
            End If
        End If

    End Sub

End Module
