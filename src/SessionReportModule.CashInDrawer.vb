' Computes the cash expected in the drawer for a session report and compares it with the counted
' close amount. It produces either one summary entry per computer or a single combined entry. Open
' and close amounts come from the module's session-detail table. Cash sales, deposit cash,
' credit-money cash and cash in/out come from the module's loaded session tables, or from
' per-computer queries filtered by ComputerID when several computers are reported separately.
' Those module tables and _sessionFormat must already hold the current session's data before
' SetAndGetTotalCashInDrawerDetail runs, and its results are left in cashInDrawerDetailList; a
' separate helper reads a program property that decides whether staff codes are left off session
' printouts.
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Partial Module SessionReportModule

#Region "Data Quick Reference"

    '0.Cash by Pay Type
    '1.Cash In/Out Order Detail
    '2.Credit Money Summary
    '3.Deposit Transaction summary
    '4.Product Setoff
    '5.Sale Order Summary by Product
    '6.Sale Order Summary by PosProduct
    '7.Total Cash in Drawer
    '8.Total Sale Amount by Staff
    '9.Product Combo Extra
    '10.Tips Summary

#End Region

#Region "Total Cash in Drawer"

    ''' <summary>
    ''' Rebuilds cashInDrawerDetailList from scratch on every call. Each entry first gets its open
    ''' and close amounts and four cash sources, then a final pass derives the totals, so totals are
    ''' valid only after the whole method has finished. transStatus and depositStatus are passed
    ''' only to the pay-detail and deposit queries, which run only in the multi-computer path.
    ''' </summary>
    Friend Sub SetAndGetTotalCashInDrawerDetail(ByVal dbUtil As CDBUtil, conn As MySqlConnection, displayType As SessionReportGlobal.DisplaySessionType, ByVal sessionForm As Integer, ByVal transStatus As String, ByVal depositStatus As String)
        Dim newSum As New CashInDrawerInSession_Data
        cashInDrawerDetailList = New List(Of CashInDrawerInSession_Data)

        ' The per-computer breakdown is used only for a day-wide or end-day report whose session
        ' form is neither EndDay nor BeginDay, with the format set to print open and close amounts
        ' by each computer. Every other combination yields one combined entry.
        Dim isDisplayComputer As Boolean
        Select Case displayType
            Case SessionReportGlobal.DisplaySessionType.AllSessionInOneDay, SessionReportGlobal.DisplaySessionType.EndDay
                Select Case sessionForm
                    Case SessionFormType.EndDay, SessionFormType.BeginDay
                        isDisplayComputer = False
                    Case Else
                        If _sessionFormat.PrintCashInDrawerForEndDay = SessionFormat_Data.PrintCashInDrawerForEndDayType.PrintFromOpneAndCloseAmountByEachComputer Then
                            isDisplayComputer = True
                        Else
                            isDisplayComputer = False
                        End If
                End Select
            Case Else
                isDisplayComputer = False
        End Select

        ' A single -1 entry stands for all computers together; the combined path reads the module
        ' tables without filtering, so -1 is never matched against real IDs.
        Dim computerIDList() As Integer
        If isDisplayComputer = False Then
            ReDim computerIDList(0)
            computerIDList(0) = -1
        Else
            ' Collects the distinct ComputerIDs of session rows whose POSFunction is not 2, in
            ' order of first appearance, growing the array one slot at a time. Rows with IDs 3, 5,
            ' 3 give {3, 5}. If no row qualifies, the list stays empty and no entry is produced.
            ReDim computerIDList(-1)
            Dim drList As DataRow() = dtSessionDetail.Select("POSFunction NOT IN (2)")
            Dim isFound As Boolean
            For i As Integer = 0 To drList.Length - 1
                isFound = False
                For j As Integer = 0 To computerIDList.Length - 1
                    If drList(i)("ComputerID") = computerIDList(j) Then
                        isFound = True
                        Exit For
                    End If
                Next
                If isFound = False Then
                    ReDim Preserve computerIDList(computerIDList.Length)
                    computerIDList(computerIDList.Length - 1) = CInt(drList(i)("ComputerID"))
                End If
            Next
        End If
        Dim dtPayDetail As DataTable
        Dim dtDeposit As DataTable
        Dim dtCreditMoney As DataTable
        Dim dtCashInOut As DataTable
        '0.Cash by Pay Type
        '1.Cash In/Out Order Detail
        '2.Credit Money Summary
        '3.Deposit Transaction summary
        If computerIDList.Length > 1 Then

            ' Per-computer summaries are queried only when two or more computers are listed, once
            ' for all of them, and filtered by ComputerID inside the loop. With one computer or
            ' the combined -1 entry, the empty tables below go unused and the module's session
            ' tables are read instead.
            dtPayDetail = GetPayDetailSummaryInSession(dbUtil, conn, clsUtilDataForBackOffice.POSComputerID, transStatus, True, _sessionFormat.NoDecimalDigitForCalculatePrice)
            dtDeposit = GetDepositTransactionSummaryInSession(dbUtil, conn, clsUtilDataForBackOffice.POSComputerID, depositStatus, True, _sessionFormat.NoDecimalDigitForCalculatePrice)
            dtCreditMoney = GetPayByCreditMoneySummaryInSession(dbUtil, conn, clsUtilDataForBackOffice.POSComputerID, True, _sessionFormat.NoDecimalDigitForCalculatePrice)
            ' Builds a comma-separated list of the integer codes for Paid and Completely_Void,
            ' passed as the order status filter for cash in/out orders.
            Dim orderStatus As String = CInt(OrderStatusType.Paid) & ", " & CInt(OrderStatusType.Completely_Void)
            dtCashInOut = GetCashInOutOrderDetailInSession(dbUtil, conn, clsUtilDataForBackOffice.POSComputerID, True, False, orderStatus, True, _sessionFormat.NoDecimalDigitForCalculatePrice)
        Else
            dtPayDetail = New DataTable
            dtDeposit = New DataTable
            dtCreditMoney = New DataTable
            dtCashInOut = New DataTable
        End If

        For i As Integer = 0 To computerIDList.Length - 1

            ' Each entry is added to the list as soon as it is created and is then filled in; the
            ' final pass walks this same list.
            newSum = New CashInDrawerInSession_Data
            cashInDrawerDetailList.Add(newSum)
            newSum.OpenAmount = 0
            newSum.CloseAmount = 0

            If isDisplayComputer = True Then
                ' Among the session rows of this computer, the first supplies the name and open
                ' amount. The close amount is overwritten on every match, so the last row's close
                ' amount wins. With no matching row, the name stays unset and both amounts stay 0.
                Dim isFoundRow As Boolean = False
                For j As Integer = 0 To dtSessionDetail.Rows.Count - 1
                    If dtSessionDetail.Rows(j)("ComputerID") = computerIDList(i) Then
                        If isFoundRow = False Then
                            newSum.ComputerName = dtSessionDetail.Rows(j)("ComputerName")
                            newSum.OpenAmount = dtSessionDetail.Rows(j)("OpenSessionAmount")
                            isFoundRow = True
                        End If
                        newSum.CloseAmount = dtSessionDetail.Rows(j)("CloseSessionAmount")
                    End If
                Next
            Else
                Select Case displayType
                    Case SessionReportGlobal.DisplaySessionType.AllSessionInOneDay, SessionReportGlobal.DisplaySessionType.EndDay
                        ' When sessionForm is 6, only the first row flagged IsEndDaySession is
                        ' used. Its close comes from GetMelvilorCashAmount for that row's date and
                        ' ProductLevelID. Without such a row, all rows are summed.
                        If sessionForm = SESSIONFORM_MELVILOR Then
                            Dim isFindIsEndDay As Boolean = False
                            For j As Integer = 0 To dtSessionDetail.Rows.Count - 1
                                If dtSessionDetail.Rows(j)("IsEndDaySession") = 1 Then
                                    newSum.OpenAmount = dtSessionDetail.Rows(j)("OpenSessionAmount")
                                    Dim sessionDate As String = pRoMiSeUtil.pRoMiSeUtil.FormatDateForMySQL(CDate(dtSessionDetail.Rows(j)("SessionDate")))
                                    newSum.CloseAmount = GetMelvilorCashAmount(dbUtil, conn, sessionDate, CInt(dtSessionDetail.Rows(j)("ProductLevelID")))
                                    isFindIsEndDay = True
                                    Exit For
                                End If
                            Next
                            If isFindIsEndDay = False Then
                                For j As Integer = 0 To dtSessionDetail.Rows.Count - 1
                                    newSum.OpenAmount += dtSessionDetail.Rows(j)("OpenSessionAmount")
                                    newSum.CloseAmount += dtSessionDetail.Rows(j)("CloseSessionAmount")
                                Next
                            End If
                        Else
                            ' A combined day report adds up the open and close amounts of all
                            ' session rows, so two sessions opened with 500 and 300 give an open
                            ' amount of 800.
                            For j As Integer = 0 To dtSessionDetail.Rows.Count - 1
                                newSum.OpenAmount += dtSessionDetail.Rows(j)("OpenSessionAmount")
                                newSum.CloseAmount += dtSessionDetail.Rows(j)("CloseSessionAmount")
                            Next
                        End If

                    Case Else

                        ' A single-session report uses only the first session row, so
                        ' dtSessionDetail must hold at least one row here.
                        newSum.OpenAmount = dtSessionDetail.Rows(0)("OpenSessionAmount")
                        newSum.CloseAmount = dtSessionDetail.Rows(0)("CloseSessionAmount")

                End Select
            End If

            '------------------------------Pay By Pay Type--------------------------------------------------
            '0.Cash by Pay Type
            Dim drList As DataRow()
            ' Per-computer rows come from the queried summary; otherwise the module's session
            ' pay-type table is used as it is.
            If computerIDList.Length > 1 Then
                drList = dtPayDetail.Select("ComputerID = " & computerIDList(i))
            Else
                drList = dtSessionPayType.Select()
            End If
            newSum.PayByCash = 0
            ' Only the first row with the cash pay type is added, because of Exit For; later cash
            ' rows in the same set are ignored.
            For j As Integer = 0 To drList.Length - 1
                If drList(j)("TypeID") = CInt(PayType.Cash) Then
                    newSum.PayByCash += drList(j)("TotalPayPrice")
                    Exit For
                End If
            Next

            '------------------------------Pay By Deposit--------------------------------------------------
            '3.Deposit Transaction summary
            newSum.CashFromDeposit = 0
            ' Deposit cash is read only when the shop has a sale mode row set to DepositSale, and
            ' the lookup runs once for each such row.
            For j As Integer = 0 To clsUtilDataForBackOffice.POSShopSaleModeProperty.Rows.Count - 1
                Dim saleModeValue As Object = clsUtilDataForBackOffice.POSShopSaleModeProperty.Rows(j)("SaleMode")
                If saleModeValue = SaleMode.DepositSale Then
                    If computerIDList.Length > 1 Then
                        drList = dtDeposit.Select("ComputerID = " & computerIDList(i))
                    Else
                        drList = dtSessionDepositTransaction.Select()
                    End If
                    For k As Integer = 0 To drList.Length - 1
                        If drList(k)("TypeID") = CInt(PayType.Cash) Then
                            newSum.CashFromDeposit += drList(k)("TotalPayPrice")
                            Exit For
                        End If
                    Next
                End If
            Next

            '------------------------------Pay By Credit Money--------------------------------------------------
            '2.Credit Money Summary
            newSum.CashFromCreditMoney = 0
            If computerIDList.Length > 1 Then
                drList = dtCreditMoney.Select("ComputerID = " & computerIDList(i))
            Else
                drList = dtSessionPayByCM.Select()
            End If
            ' Unlike pay type and deposit, every cash row of credit money is summed, not just the
            ' first.
            For j As Integer = 0 To drList.Length - 1
                If drList(j)("TypeID") = CInt(PayType.Cash) Then
                    newSum.CashFromCreditMoney += drList(j)("TotalPayPrice")
                End If
            Next

            '------------------------------Cash in out--------------------------------------------------
            '1.Cash In/Out Order Detail
            newSum.CashInOutAmount = 0
            newSum.CashInAmount = 0
            newSum.CashOutAmount = 0
            ' Cash in/out is counted only when the cash-out feature is on; otherwise both amounts
            ' stay 0 and add nothing to the total.
            If clsUtilDataForBackOffice.POSHasCashOutFeature = True Then

                If computerIDList.Length > 1 Then
                    ' Cash in/out rows are matched on SessionComputerID rather than ComputerID.
                    drList = dtCashInOut.Select("SessionComputerID = " & computerIDList(i))
                Else
                    drList = dtSessionCashOut.Select()
                End If

                For j As Integer = 0 To drList.Length - 1
                    ' Null CashMovement or CashOutPrice values are written back as 0 into the
                    ' source rows themselves, so the table is changed as a side effect and such
                    ' rows contribute nothing.
                    If IsDBNull(drList(j)("CashMovement")) = True Then
                        drList(j)("CashMovement") = 0
                    End If
                    If IsDBNull(drList(j)("CashOutPrice")) = True Then
                        drList(j)("CashOutPrice") = 0
                    End If
                    ' A CashMovement of 1 is cash in, and any other value goes to cash out. A row
                    ' with movement -1 and price 200 lowers CashOutAmount by 200.
                    If drList(j)("CashMovement") = 1 Then
                        newSum.CashInAmount += drList(j)("CashMovement") * drList(j)("CashOutPrice")
                    Else
                        'Minus sign is already in the value.
                        newSum.CashOutAmount += drList(j)("CashMovement") * drList(j)("CashOutPrice")
                    End If
                Next
            End If

        Next 'end For by computerIDList

        ' Totals are derived only after every entry is filled. Example: open 1000, cash sales
        ' 5000, deposit 0, credit money 200, cash in 300 and cash out -500 give in/out -200 and a
        ' drawer total of 6000. A close count of 5950 then gives a short/over amount of -50, that
        ' is, 50 short; a positive value means more cash was counted than expected.
        For Each newSum In cashInDrawerDetailList
            newSum.CashInOutAmount = newSum.CashInAmount + newSum.CashOutAmount

            newSum.TotalCashInDrawer = newSum.OpenAmount + newSum.PayByCash + newSum.CashFromDeposit + newSum.CashFromCreditMoney + newSum.CashInOutAmount

            newSum.ShortOverAmount = newSum.CloseAmount - newSum.TotalCashInDrawer
        Next

    End Sub


#End Region

    ''' <summary>
    ''' Returns True only when the general program property value at the
    ''' IsNotPrintStaffCodeOnSession position equals 1. An empty property text, or any other value
    ''' at that position, gives False.
    ''' </summary>
    Friend Function IsSessionNotPrintStaffCode() As Boolean
        Dim sessionFormatProperty As String = pRoMiSeProgramProperty.ProgramPropertyFunction.GetProgramPropertyTextValue(clsUtilDataForBackOffice.POSProgramPropertyList, POSProgramPropertyType.GeneralProgramProperty, "")
        If sessionFormatProperty = "" Then
            Return False
        Else
            Dim values() As String
            ' Values are split on pipes when a pipe appears anywhere in the text; otherwise commas
            ' are used as separators.
            If InStr(sessionFormatProperty, "|") > 0 Then
                values = Split(sessionFormatProperty, "|")
            Else
                values = Split(sessionFormatProperty, ",")
            End If
            Dim isNotPrintStaffCode As Integer = pRoMiSeProgramProperty.ProgramPropertyFunction.GetPropertyValueFromArray(values, GeneralProgramPropertyIndex.IsNotPrintStaffCodeOnSession, 0)
            If isNotPrintStaffCode = 1 Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

End Module
