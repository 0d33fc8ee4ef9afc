' Appends trailing lines to a session report list: notes for each payment, footer text read for
' the shop, and a warning when some terminals have not ended their day. Each routine filters or
' reads a data source, turns nulls into empty text, and passes each line to
' InsertDataIntoBackOfficeReportList, which adds it to the same reportList passed by reference.
' The payment-note and terminal routines read tables in SessionReportGlobal, so those tables must
' be filled before these run.
Imports POSMySQL.POSControl
Imports POSDBSQLFront
Partial Module SessionReportModule

    Private Sub InsertPaymentNoteInSession(ByVal dbUtil As CDBUtil, ByVal conn As MySql.Data.MySqlClient.MySqlConnection, ByVal payTypeID As Integer, ByRef reportList As List(Of FrontReportForBackOffice_Data))
        ' An empty note table returns at once; otherwise rows are filtered by payTypeID, so a
        ' payment type with no notes adds nothing.
        If SessionReportGlobal.dtSessionAllPaymentNote.Rows.Count = 0 Then Exit Sub
        Dim drs As DataRow() = SessionReportGlobal.dtSessionAllPaymentNote.Select("PayTypeID = " & payTypeID)
        Dim note As String
        Dim strAmount As String
        For i As Integer = 0 To drs.Length - 1
            ' A null name is replaced in the shared table row itself, so that note prints as " -"
            ' with its formatted amount on the right.
            If [IsDBNull](drs(i)("PaidByName")) Then drs(i)("PaidByName") = ""
            note = " -" & drs(i)("PaidByName")
            strAmount = Format(drs(i)("Amount"), clsUtilDataForBackOffice.StringFormat_Price)
            InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, note, strAmount, "", False)
        Next
    End Sub
    Private Sub InsertSessionFooterIntoList(ByVal dbUtil As CDBUtil, ByVal conn As MySql.Data.MySqlClient.MySqlConnection, ByVal displayType As SessionReportGlobal.DisplaySessionType, ByRef reportList As List(Of FrontReportForBackOffice_Data))
        Dim dt As DataTable
        ' Day-wide displays (all sessions in one day, or end day) fetch one footer code; every
        ' other display type fetches the other.
        Select Case displayType
            Case SessionReportGlobal.DisplaySessionType.AllSessionInOneDay, SessionReportGlobal.DisplaySessionType.EndDay
                dt = GetReceiptHeaderOrFooter(dbUtil, conn, clsUtilDataForBackOffice.POSShopID, 28)
            Case Else
                dt = GetReceiptHeaderOrFooter(dbUtil, conn, clsUtilDataForBackOffice.POSShopID, 29)
        End Select

        For i As Integer = 0 To dt.Rows.Count - 1
            ' Null footer text is written back as empty so CStr cannot fail; each row becomes one
            ' centred line.
            If IsDBNull(dt.Rows(i)("TextInLine")) Then dt.Rows(i)("TextInLine") = ""
            InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintCenter, "", "", CStr(dt.Rows(i)("TextInLine")), False, True, False, False)
        Next
    End Sub
    Private Sub InsertNoteForNotEndDayInTerminalEndDayIntoList(ByVal dbUtil As CDBUtil, ByVal conn As MySql.Data.MySqlClient.MySqlConnection, ByVal displayType As SessionReportGlobal.DisplaySessionType, ByRef reportList As List(Of FrontReportForBackOffice_Data))
        ' Runs only when each terminal keeps its own database and end-day rows for terminals
        ' exist.
        If Not clsUtilDataForBackOffice.POSUseDatabaseForEachTerminal Then Exit Sub
        If SessionReportGlobal.dtSessionTerminalEndDay.Rows.Count = 0 Then Exit Sub
        Dim noEndDayComputerNames() As String = {}
        Select Case displayType
            Case SessionReportGlobal.DisplaySessionType.AllSessionInOneDay, SessionReportGlobal.DisplaySessionType.EndDay
                For i As Integer = 0 To SessionReportGlobal.dtSessionTerminalEndDay.Rows.Count - 1
                    If SessionReportGlobal.dtSessionTerminalEndDay.Rows(i)("IsEndDay") = 0 Then
                        ' The array grows by one for each terminal whose IsEndDay is 0; for
                        ' example, two such terminals give length 2.
                        ReDim Preserve noEndDayComputerNames(noEndDayComputerNames.Length)
                        noEndDayComputerNames(noEndDayComputerNames.Length - 1) = CStr(SessionReportGlobal.dtSessionTerminalEndDay.Rows(i)("ComputerName"))
                    End If
                Next
                If noEndDayComputerNames.Length > 0 Then
                    ' A blank line and then two fixed text lines are added once, however many
                    ' terminals were found; the collected names are not printed.
                    InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, "", "", "", False, False, True, False)
                    Dim note As String = "ข้อมูลอาจมีการเปลี่ยนแปลงได้"
                    InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, note, "", "", True, False, False, False)
                    note = "เนื่องจากข้อมูลจากเครื่องบางเครื่องยังส่งมาไม่ครบ"
                    InsertDataIntoBackOfficeReportList(reportList, FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft, note, "", "", True, False, False, False)
                End If
            ' Other display types add no note.
            Case Else
        End Select
    End Sub
End Module
