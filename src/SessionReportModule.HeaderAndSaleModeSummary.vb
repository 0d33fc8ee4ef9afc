' Builds the front-office session report as a list of print lines that is passed by reference from
' method to method and appended to in order. The header method writes the receipt header text,
' then a title block chosen by display type, then the operator, print date and receipt-number
' ranges. It reads shared tables in SessionReportGlobal, and some of them must already hold rows.
' The sale-mode method prints one sale mode's line and an optional grand total. The product-group
' method merges group totals across sale modes and adds them only when more than one sale mode is
' present.
Imports System.Data.SqlClient
Imports POSTypeClass
Imports POSTypeClass.MySystemConfig
Imports POSTypeClass.ProgramProperty
Imports pRoMiSeUtil.pRoMiSeUtil
Imports System.Data.OleDb
Imports POSTypeClass.POSConstant
Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient
Imports pRoMiSeProgramProperty.ProgramPropertyFunction
Imports POSDBSQLFront.POSUtilSQL

Partial Module SessionReportModule
    ''' <summary>
    ''' Appends header lines to reportList in a fixed order: receipt header text, title block,
    ''' operator and print date, then receipt-number ranges and a blank line. The EndDay and
    ''' AllSessionInOneDay titles cover the whole date range and shop. Every other display type gets
    ''' the single-session title with computer, open and close times, and staff.
    ''' SessionReportGlobal.dtSessionDetail must have at least one row for those branches, because
    ''' they read Rows(0) directly.
    ''' </summary>
    Private Sub InsertSessionHeaderAndReceiptNumberIntoList(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, _
                                            ByVal viewByStaff As Data_StaffDetail, ByVal sessionStaff As Data_StaffDetail, _
                                            ByVal viewReceiptAccount As ViewReceiptAccountType, ByVal displayType As SessionReportGlobal.DisplaySessionType, _
                                            ByVal saleStockOnlyType As DisplaySaleAndStockOnlyType, ByRef reportList As List(Of FrontReportForBackOffice_Data))
        '//print Header
        Dim dtHeader As DataTable
        ' End-of-day and all-sessions-in-one-day views request one header/footer set from the
        ' database, and every other display type requests another.
        Select Case displayType
            Case SessionReportGlobal.DisplaySessionType.EndDay, SessionReportGlobal.DisplaySessionType.AllSessionInOneDay
                dtHeader = POSDBSQLFront.POSUtilSQL.GetReceiptHeaderOrFooter(dbUtil, conn, clsUtilDataForBackOffice.POSShopID, 8)
            Case Else
                dtHeader = POSDBSQLFront.POSUtilSQL.GetReceiptHeaderOrFooter(dbUtil, conn, clsUtilDataForBackOffice.POSShopID, 9)
        End Select
        ' The blank separator line is added only when header rows came back, so an empty header
        ' table adds no lines at all.
        If dtHeader.Rows.Count > 0 Then
            For cnt1 As Integer = 0 To dtHeader.Rows.Count - 1
                ' A DBNull TextInLine is overwritten in the table with an empty string, so the
                ' String conversion below cannot fail and the line prints blank.
                If IsDBNull(dtHeader.Rows(cnt1)("TextInLine")) = True Then dtHeader.Rows(cnt1)("TextInLine") = ""
                InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintCenter, "", "", CType(dtHeader.Rows(cnt1)("TextInLine"), String), False, True, False, False)
            Next
            InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False, True, False, False)
        End If

        '//Print Receipt Number Range and Session Staff
        Dim textHead As String
        Select Case displayType
            Case SessionReportGlobal.DisplaySessionType.EndDay, SessionReportGlobal.DisplaySessionType.AllSessionInOneDay
                ' AllSessionInOneDay titles depend first on the sale/stock filter. Only an
                ' unlisted filter value falls through to the account-based title used for end day.
                If displayType = SessionReportGlobal.DisplaySessionType.AllSessionInOneDay Then
                    Select Case saleStockOnlyType
                        Case DisplaySaleAndStockOnlyType.CombineSaleAndStockOnlyTransaction
                            textHead = GetLanguageText(LANG_SESSION_DISPLAYALLSESSION, 14, "Consolidate Sale & Non Sale")
                        Case DisplaySaleAndStockOnlyType.OnlySaleTransaction
                            textHead = GetLanguageText(LANG_SESSION_DISPLAYALLSESSION, 15, "Consolidate Sale")
                        Case DisplaySaleAndStockOnlyType.OnlyStockOnlyTransaction
                            textHead = GetLanguageText(LANG_SESSION_DISPLAYALLSESSION, 16, "Consolidate Non Sale")
                        Case Else
                            ' AccountA, AccountB and any other account each use their own language
                            ' key, even though the default texts are the same.
                            Select Case viewReceiptAccount
                                Case ViewReceiptAccountType.AccountA
                                    textHead = GetLanguageText(LANG_SESSION_MAIN, 137, "สรุปการขายประจำวัน") & " "
                                Case ViewReceiptAccountType.AccountB
                                    textHead = GetLanguageText(LANG_SESSION_MAIN, 138, "สรุปการขายประจำวัน") & " "
                                Case Else
                                    textHead = GetLanguageText(LANG_SESSION_MAIN, 94, "สรุปการขายประจำวัน") & " "
                            End Select
                    End Select
                Else
                    ' EndDay titles are chosen only by receipt account, with a separate language
                    ' key for A, B and any other value.
                    Select Case viewReceiptAccount
                        Case ViewReceiptAccountType.AccountA
                            textHead = GetLanguageText(LANG_SESSION_MAIN, 95, "End Day") & " "
                        Case ViewReceiptAccountType.AccountB
                            textHead = GetLanguageText(LANG_SESSION_MAIN, 141, "End Day") & " "
                        Case Else
                            textHead = GetLanguageText(LANG_SESSION_MAIN, 142, "End Day") & " "
                    End Select
                End If

                InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintCenter, "", "", textHead, False, True, False, False)

                ' The date line starts with the first session row's date. With one row, or with
                ' first and last rows on the same date, it stays a single date.
                textHead = FormatDateTimeForDisplay(CType(SessionReportGlobal.dtSessionDetail.Rows(0)("SessionDate"), Date), clsUtilDataForBackOffice.StringFormat_Date, clsUtilDataForBackOffice.CurrentCultureString)
                ' When the last row's date differs, a range is printed; for example, first row on
                ' the 1st and last row on the 3rd gives "<1st> - <3rd>" in the configured date
                ' format.
                If SessionReportGlobal.dtSessionDetail.Rows(0)("SessionDate") <> SessionReportGlobal.dtSessionDetail.Rows(SessionReportGlobal.dtSessionDetail.Rows.Count - 1)("SessionDate") Then
                    textHead &= " - " & FormatDateTimeForDisplay(CType(SessionReportGlobal.dtSessionDetail.Rows(SessionReportGlobal.dtSessionDetail.Rows.Count - 1)("SessionDate"), Date), clsUtilDataForBackOffice.StringFormat_Date, clsUtilDataForBackOffice.CurrentCultureString)
                End If

                InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintCenter, "", "", textHead, False, True, False, False)

                textHead = GetLanguageText(LANG_SESSION_MAIN, 96, "ของร้าน") & SessionReportGlobal.dtSessionDetail.Rows(0)("ProductLevelName")
                InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintCenter, "", "", textHead, False, True, False, False)

                ' The terminal line is printed only when each terminal has its own database and no
                ' per-terminal end-day rows were loaded.
                If clsUtilDataForBackOffice.POSUseDatabaseForEachTerminal = True And SessionReportGlobal.dtSessionTerminalEndDay.Rows.Count = 0 Then
                    ' A DBNull registration number is replaced with an empty string in the
                    ' computer property itself, so the comparison below works and the computer
                    ' name is used as the fallback.
                    If IsDBNull(clsUtilDataForBackOffice.POSComputerProperty("RegistrationNumber")) = True Then clsUtilDataForBackOffice.POSComputerProperty("RegistrationNumber") = ""
                    If clsUtilDataForBackOffice.POSComputerProperty("RegistrationNumber") <> "" Then
                        textHead = CType(clsUtilDataForBackOffice.POSComputerProperty("RegistrationNumber"), String)
                    Else
                        textHead = CType(clsUtilDataForBackOffice.POSComputerProperty("ComputerName"), String)
                    End If
                    textHead = GetLanguageText(LANG_SESSION_MAIN, 98, "ของเครื่อง") & " " & textHead
                    InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintCenter, "", "", textHead, False, True, False, False)
                End If

            ' Every other display type is treated as a single session, and all values come from
            ' the first dtSessionDetail row.
            Case Else
                Select Case viewReceiptAccount
                    Case ViewReceiptAccountType.AccountA
                        textHead = GetLanguageText(LANG_SESSION_MAIN, 139, "Shift Close") & " "
                    Case ViewReceiptAccountType.AccountB
                        textHead = GetLanguageText(LANG_SESSION_MAIN, 140, "Shift Close") & " "
                    Case Else
                        textHead = GetLanguageText(LANG_SESSION_MAIN, 97, "Shift Close") & " "
                End Select

                InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintCenter, "", "", textHead, False, True, False, False)

                textHead = FormatDateTimeForDisplay(CType(SessionReportGlobal.dtSessionDetail.Rows(0)("SessionDate"), Date), clsUtilDataForBackOffice.StringFormat_Date, clsUtilDataForBackOffice.CurrentCultureString)
                InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintCenter, "", "", textHead, False, True, False, False)

                ' For the session's own computer, the registration number comes from the loaded
                ' computer property. For another computer it is read from the database. In both
                ' cases the line is left out when there is no number, with no computer-name
                ' fallback.
                If SessionReportGlobal.dtSessionDetail.Rows(0)("ComputerID") = clsUtilDataForBackOffice.POSComputerID Then
                    If IsDBNull(clsUtilDataForBackOffice.POSComputerProperty("RegistrationNumber")) = False Then
                        If clsUtilDataForBackOffice.POSComputerProperty("RegistrationNumber") <> "" Then
                            textHead = GetLanguageText(LANG_SESSION_MAIN, 98, "ของเครื่อง") & " " & clsUtilDataForBackOffice.POSComputerProperty("RegistrationNumber")
                            InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintCenter, "", "", textHead, False, True, False, False)
                        End If
                    End If
                Else
                    '//get registration number of that computer
                    Dim computerRegis As String = SessionReportSQL.GetComputerRegistrationNumber(dbUtil, conn, CType(SessionReportGlobal.dtSessionDetail.Rows(0)("ComputerID"), Integer))
                    If computerRegis <> "" Then
                        textHead = GetLanguageText(LANG_SESSION_MAIN, 98, "ของเครื่อง") & " " & computerRegis
                        InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintCenter, "", "", textHead, False, True, False, False)
                    End If
                End If

                ' The time range runs from the open time to the close time. For a session that is
                ' not closed yet, it runs to the local clock's current time.
                textHead = GetLanguageText(LANG_SESSION_MAIN, 99, "ระหว่างเวลา") & " " & FormatDateTimeForDisplay(CType(SessionReportGlobal.dtSessionDetail.Rows(0)("OpenSessionDateTime"), Date), clsUtilDataForBackOffice.StringFormat_Time, clsUtilDataForBackOffice.CurrentCultureString)
                If IsDBNull(SessionReportGlobal.dtSessionDetail.Rows(0)("CloseSessionDateTime")) = False Then
                    textHead &= " " & GetLanguageText(LANG_SESSION_MAIN, 62, "ถึง") & " " & FormatDateTimeForDisplay(CType(SessionReportGlobal.dtSessionDetail.Rows(0)("CloseSessionDateTime"), Date), clsUtilDataForBackOffice.StringFormat_Time, clsUtilDataForBackOffice.CurrentCultureString)
                Else
                    textHead &= " " & GetLanguageText(LANG_SESSION_MAIN, 62, "ถึง") & " " & FormatDateTimeForDisplay(Now, clsUtilDataForBackOffice.StringFormat_Time, clsUtilDataForBackOffice.CurrentCultureString)
                End If

                InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintCenter, "", "", textHead, False, True, False, False)

                ' The staff code is appended in brackets unless IsSessionNotPrintStaffCode says
                ' otherwise. The Print By line below uses bolNotPrintStaffCodeInSession instead,
                ' so the two lines can differ.
                textHead = GetLanguageText(LANG_SESSION_MAIN, 100, "ของคุณ") & sessionStaff.szStaffFirstName
                If IsSessionNotPrintStaffCode() = False Then textHead &= " (" & sessionStaff.szStaffCode & ")"
                InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintCenter, "", "", textHead, False, True, False, False)

                ' The shop name line closes the single-session title block, as it does for the
                ' end-day block above.
                textHead = GetLanguageText(LANG_SESSION_MAIN, 96, "ของร้าน") & SessionReportGlobal.dtSessionDetail.Rows(0)("ProductLevelName")
                InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintCenter, "", "", textHead, False, True, False, False)

        End Select

        '//print user(operator) for print and date
        If GetProgramPropertyValue(clsUtilDataForBackOffice.POSProgramPropertyList, 77, 0) = 0 Then
            ' When property 74 equals SESSIONFORM_NOTPRINTREPORT, Print By shows the session's
            ' staff and no print date is added. Otherwise it shows the viewing staff and the
            ' server time.
            If GetProgramPropertyValue(clsUtilDataForBackOffice.POSProgramPropertyList, 74, 0) = SESSIONFORM_NOTPRINTREPORT Then
                If SessionReportGlobal.bolNotPrintStaffCodeInSession = False Then
                    textHead = sessionStaff.szStaffCode & " " & sessionStaff.szStaffFirstName
                Else
                    textHead = sessionStaff.szStaffFirstName
                End If
                textHead = GetLanguageText(LANG_SESSION_MAIN, 101, "Print By    :") & " " & textHead
                InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, textHead, "", "", False)
            Else
                If SessionReportGlobal.bolNotPrintStaffCodeInSession = False Then
                    textHead = viewByStaff.szStaffCode & " " & viewByStaff.szStaffFirstName
                Else
                    textHead = viewByStaff.szStaffFirstName
                End If
                textHead = GetLanguageText(LANG_SESSION_MAIN, 101, "Print By    :") & " " & textHead
                InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, textHead, "", "", False)

                ' The print date comes from the database server's clock rather than the local
                ' machine's.
                Dim currentDateTime As Date = GetServerCurrentDateTime(dbUtil, conn)
                textHead = GetLanguageText(LANG_SESSION_MAIN, 102, "Print Date :") & " " & FormatDateTimeForDisplay(currentDateTime, clsUtilDataForBackOffice.StringFormat_PrintReceiptDateTime, clsUtilDataForBackOffice.CurrentCultureString)
                InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, textHead, "", "", False)
            End If

            '//print session receipt number range
            If SessionReportGlobal.dtSessionMaxMinReceiptNumber.Rows.Count > 0 Then
                textHead = GetLanguageText(LANG_SESSION_MAIN, 103, "Receipt No. :") & " "
                InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, textHead, "", "", True)  '//as a header
                For cnt1 As Integer = 0 To SessionReportGlobal.dtSessionMaxMinReceiptNumber.Rows.Count - 1
                    ' DBNull header text becomes an empty string and DBNull receipt IDs become 0
                    ' in the shared table before formatting. ReceiptYear and ReceiptMonth are
                    ' converted without such a check.
                    If IsDBNull(SessionReportGlobal.dtSessionMaxMinReceiptNumber.Rows(cnt1)("DocumentTypeHeader")) = True Then SessionReportGlobal.dtSessionMaxMinReceiptNumber.Rows(cnt1)("DocumentTypeHeader") = ""
                    If IsDBNull(SessionReportGlobal.dtSessionMaxMinReceiptNumber.Rows(cnt1)("MinReceiptID")) = True Then SessionReportGlobal.dtSessionMaxMinReceiptNumber.Rows(cnt1)("MinReceiptID") = 0
                    If IsDBNull(SessionReportGlobal.dtSessionMaxMinReceiptNumber.Rows(cnt1)("MaxReceiptID")) = True Then SessionReportGlobal.dtSessionMaxMinReceiptNumber.Rows(cnt1)("MaxReceiptID") = 0
                    ' GetReceiptHeader builds the displayed number from the document header, the
                    ' shop's receipt reset type, year, month and ID, so ranges reset per period
                    ' print their period.
                    textHead = " " & pRoMiSeUtil.pRoMiSeUtil.GetReceiptHeader(CType(SessionReportGlobal.dtSessionMaxMinReceiptNumber.Rows(cnt1)("DocumentTypeHeader"), String), clsUtilDataForBackOffice.POSResetReceiptType, CInt(SessionReportGlobal.dtSessionMaxMinReceiptNumber.Rows(cnt1)("ReceiptYear")), CInt(SessionReportGlobal.dtSessionMaxMinReceiptNumber.Rows(cnt1)("ReceiptMonth")), CStr(SessionReportGlobal.dtSessionMaxMinReceiptNumber.Rows(cnt1)("MinReceiptID"))) & " - "  '//min receipt
                    InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, textHead, "", "", False)
                    textHead = " " & pRoMiSeUtil.pRoMiSeUtil.GetReceiptHeader(CType(SessionReportGlobal.dtSessionMaxMinReceiptNumber.Rows(cnt1)("DocumentTypeHeader"), String), clsUtilDataForBackOffice.POSResetReceiptType, CInt(SessionReportGlobal.dtSessionMaxMinReceiptNumber.Rows(cnt1)("ReceiptYear")), CInt(SessionReportGlobal.dtSessionMaxMinReceiptNumber.Rows(cnt1)("ReceiptMonth")), CStr(SessionReportGlobal.dtSessionMaxMinReceiptNumber.Rows(cnt1)("MaxReceiptID")))  '//max receipt
                    InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, textHead, "", "", False)
                Next
            End If

            InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False)
        End If
    End Sub

    ''' <summary>
    ''' Prints the line for currentSaleMode if the array holds an entry for it, then optionally a
    ''' grand total over every entry in the array. A value of -100 suppresses the per-mode line, so
    ''' a caller can request only the total.
    ''' </summary>
    Private Sub InsertSaleModeSummary(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal currentSaleMode As Integer, ByVal saleModeSummary() As SessionSummary, _
                                      ByVal isIncludeTotalSummary As Boolean, ByVal stockOnlyName As String, ByRef reportList As List(Of FrontReportForBackOffice_Data))
        ' This is a linear search for the first entry whose SaleMode matches, and -1 means no
        ' entry was found.
        Dim saleModeIndex As Integer = -1
        For cnt1 As Integer = 0 To saleModeSummary.Length - 1
            If currentSaleMode = saleModeSummary(cnt1).SaleMode Then
                saleModeIndex = cnt1
                Exit For
            End If
        Next

        '//print each sale mode
        If saleModeIndex <> -1 And currentSaleMode <> -100 Then
            ' A mode whose amount and price are both zero prints nothing, even if it has a
            ' discount.
            If saleModeSummary(saleModeIndex).SummaryAmount <> 0D Or saleModeSummary(saleModeIndex).SummaryPrice <> 0D Then
                Dim textLeft, textAmount, textPrice As String
                Dim sumPrice As Decimal = saleModeSummary(saleModeIndex).SummaryPrice
                ' With a discount, Sub Total and Discount lines come first and the mode line shows
                ' the net price. For example, price 100 and discount 10 print 100, then 10, then
                ' 90 on the mode line.
                If saleModeSummary(saleModeIndex).SummaryDiscount <> 0D Then
                    textLeft = GetLanguageText(LANG_SESSION_MAIN, 134, "Sub Total")
                    textPrice = Format$(sumPrice, clsUtilDataForBackOffice.StringFormat_Price)
                    InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, textLeft, textPrice, "", False)

                    textLeft = GetLanguageText(LANG_SESSION_MAIN, 149, "Discount")
                    textPrice = Format$(saleModeSummary(saleModeIndex).SummaryDiscount, clsUtilDataForBackOffice.StringFormat_Price)
                    InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, textLeft, textPrice, "", False)

                    sumPrice = sumPrice - saleModeSummary(saleModeIndex).SummaryDiscount
                End If
                ' A non-empty stockOnlyName replaces the sale-mode label, so stock-only sections
                ' can reuse this layout.
                If stockOnlyName <> "" Then
                    textLeft = stockOnlyName
                Else
                    textLeft = ReturnSaleModeText(currentSaleMode, True)
                End If
                ' The three-column line holds the label, the net price and the quantity, each
                ' formatted with the shop's configured price and amount formats.
                textAmount = Format$(saleModeSummary(saleModeIndex).SummaryAmount, clsUtilDataForBackOffice.StringFormat_Amount)
                textPrice = Format$(sumPrice, clsUtilDataForBackOffice.StringFormat_Price)
                InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, textLeft, textPrice, textAmount, False)
            End If
        End If

        ' The grand total sums every array entry regardless of currentSaleMode or the -100 value.
        ' It is printed after a blank line, using the same Sub Total and Discount logic as above.
        If isIncludeTotalSummary = True Then
            Dim TempSummary As New SessionSummary
            For cnt As Integer = 0 To saleModeSummary.Length - 1
                With TempSummary
                    .SummaryAmount += saleModeSummary(cnt).SummaryAmount
                    .SummaryPrice += saleModeSummary(cnt).SummaryPrice
                    .SummaryDiscount += saleModeSummary(cnt).SummaryDiscount
                End With
            Next
            ' When the summed amount and price are both zero, the total block, including its blank
            ' line, is skipped entirely.
            If TempSummary.SummaryAmount <> 0D Or TempSummary.SummaryPrice <> 0D Then
                Dim textLeft, textAmount, textPrice As String
                InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False)

                Dim sumPrice As Decimal = TempSummary.SummaryPrice
                If TempSummary.SummaryDiscount <> 0D Then
                    textLeft = GetLanguageText(LANG_SESSION_MAIN, 134, "Sub Total")
                    textPrice = Format$(sumPrice, clsUtilDataForBackOffice.StringFormat_Price)
                    InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, textLeft, textPrice, "", False)

                    textLeft = GetLanguageText(LANG_SESSION_MAIN, 149, "Discount")
                    textPrice = Format$(TempSummary.SummaryDiscount, clsUtilDataForBackOffice.StringFormat_Price)
                    InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, textLeft, textPrice, "", False)
                    sumPrice = sumPrice - TempSummary.SummaryDiscount
                End If
                textLeft = GetLanguageText(LANG_SESSION_MAIN, 75, "Sale Total : ")
                textAmount = Format$(TempSummary.SummaryAmount, clsUtilDataForBackOffice.StringFormat_Amount)
                textPrice = Format$(sumPrice, clsUtilDataForBackOffice.StringFormat_Price)
                ' The final True argument matches the one used for the Receipt No. heading line
                ' above.
                InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, textLeft, textPrice, textAmount, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Merges product-group totals across all sale modes for one shop and prints one line per group
    ''' plus a sale total. Nothing is added when the shop's rows cover at most one sale mode.
    ''' </summary>
    Private Sub InsertProductGroupSummaryForAllSaleMode(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal currentShopID As Integer, _
                                                        ByVal dtGroupSummary As DataTable, ByRef reportList As List(Of FrontReportForBackOffice_Data))
        Dim groupSummaryList As New List(Of SessionProductGroupSummary)
        ' Only rows for currentShopID are used, and they keep the order in which dtGroupSummary
        ' holds them.
        Dim rowGroupSum() As DataRow = dtGroupSummary.Select("ShopID = " & currentShopID)
        '//get all sale mode for sum all to show the total
        Dim tempSaleMode As Integer = -100, totalSaleMode As Integer
        ' The loop counts changes of SaleMode between consecutive rows. The result can exceed the
        ' number of distinct modes, but it is 1 or less only when all rows share one mode or there
        ' are no rows, and that is the only test made.
        For cnt As Integer = 0 To rowGroupSum.Length - 1
            If tempSaleMode <> rowGroupSum(cnt)("SaleMode") Then
                tempSaleMode = rowGroupSum(cnt)("SaleMode")
                totalSaleMode += 1
            End If
        Next
        ' With a single sale mode, the merged group section would only repeat the per-mode
        ' figures, so it is skipped.
        If totalSaleMode <= 1 Then      ' no need to do because have only 1 sale mode
            '  ' nothing
        Else
            '//Insert product group temp vao trong list
            For cnt As Integer = 0 To rowGroupSum.Length - 1
                ' Each row is passed with its GroupID, so the printed lines are the groups that
                ' groupSummaryList holds after every sale mode's rows have gone through
                ' UpdateProductGroupSummaryInList.
                SessionProductGroupSummary.UpdateProductGroupSummaryInList(groupSummaryList, CInt(rowGroupSum(cnt)("GroupID")), CStr(rowGroupSum(cnt)("GroupName")), CDec(rowGroupSum(cnt)("TotalAmount")), CDec(rowGroupSum(cnt)("TotalSalePrice")))
            Next

            '//add product group summary into list
            InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine, "", "", "", False)
            Dim textLeft As String
            ' A heading line follows the blank line, and then come the groups in the order
            ' groupSummaryList holds them.
            textLeft = GetLanguageText(LANG_SESSION_MAIN, 143, "สรุปการขาย")
            InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, textLeft, "", "", False)

            Dim tempSummary As New SessionSummary
            For Each group As SessionProductGroupSummary In groupSummaryList
                textLeft = group.ProductGroupName
                Dim textAmount As String = Format$(group.SummaryAmount, clsUtilDataForBackOffice.StringFormat_Amount)
                Dim textPrice As String = Format$(group.SummaryPrice, clsUtilDataForBackOffice.StringFormat_Price)
                InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, textLeft, textPrice, textAmount, False)

                ' The total is summed from groupSummaryList, not from the raw rows, so it matches the
                ' group lines printed above it.
                With tempSummary
                    .SummaryAmount += group.SummaryAmount
                    .SummaryPrice += group.SummaryPrice
                End With
            Next
            ' The Sale Total line is left out when both sums are zero, but the group lines above
            ' it are still printed.
            If tempSummary.SummaryAmount <> 0D Or tempSummary.SummaryPrice <> 0D Then
                textLeft = GetLanguageText(LANG_SESSION_MAIN, 75, "Sale Total : ")
                Dim textAmount As String = Format$(tempSummary.SummaryAmount, clsUtilDataForBackOffice.StringFormat_Amount)
                Dim textPrice As String = Format$(tempSummary.SummaryPrice, clsUtilDataForBackOffice.StringFormat_Price)
                InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column, textLeft, textPrice, textAmount, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Maps a sale mode number to its label. isSummaryText picks the "Total" labels (keys 86 to 90,
    ''' with mode 0 as the general total) or the plain labels (keys 10 to 13). Any other mode
    ''' returns an empty string.
    ''' </summary>
    Private Function ReturnSaleModeText(ByVal saleMode As Integer, ByVal isSummaryText As Boolean) As String
        ' The summary branch returns in every case, so it never reaches the plain labels below.
        ' For example, mode 2 with isSummaryText True gives the "Total Take Away : " text.
        If isSummaryText = True Then
            Select Case saleMode
                Case 0
                    Return GetLanguageText(LANG_SESSION_MAIN, 86, "Total : ")
                Case 1
                    Return GetLanguageText(LANG_SESSION_MAIN, 87, "Total Dine In : ")
                Case 2
                    Return GetLanguageText(LANG_SESSION_MAIN, 88, "Total Take Away : ")
                Case 3
                    Return GetLanguageText(LANG_SESSION_MAIN, 89, "Total Delivery : ")
                Case 4
                    Return GetLanguageText(LANG_SESSION_MAIN, 90, "มัดจำทั้งหมด : ")
                Case Else
                    Return ""
            End Select
        End If
        ' Plain labels have no entry for mode 0, so mode 0 returns an empty string here.
        Select Case saleMode
            Case 1
                Return GetLanguageText(LANG_SESSION_MAIN, 10, "Dine In : ")
            Case 2
                Return GetLanguageText(LANG_SESSION_MAIN, 11, "Take Away")
            Case 3
                Return GetLanguageText(LANG_SESSION_MAIN, 12, "Delivery")
            Case 4
                Return GetLanguageText(LANG_SESSION_MAIN, 13, "มัดจำ")
            Case Else
                Return ""
        End Select
    End Function

End Module
