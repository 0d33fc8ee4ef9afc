Imports System.Globalization
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports POSBackOfficeReportFromFront

' Prints the end-of-day session report of one shop on a 40-column page.
Module Program
    ''' <summary>
    ''' Page width in characters; all centring, right alignment and divider lengths are computed
    ''' from it.
    ''' </summary>
    Const Width As Integer = 40

    Sub Main(args As String())
        ' Exactly seven arguments are required, and the sixth (args(6)) picks the report mode.
        If args.Length <> 7 Then
            Console.Error.WriteLine("usage: Example CONNECTION_STRING SHOP_ID STAFF_ID LANG_ID START_DATE END_DATE (yyyy-MM-dd) all|combined|sale|non-sale")
            Environment.ExitCode = 1
            Return
        End If
        ' CInt throws on a non-numeric id, and ParseExact throws FormatException on a date that is
        ' not exactly yyyy-MM-dd, before any connection is opened.
        Dim shopID As Integer = CInt(args(1))
        Dim staffID As Integer = CInt(args(2))
        Dim langID As Integer = CInt(args(3))
        Dim startDate As Date = DateTime.ParseExact(args(4), "yyyy-MM-dd", CultureInfo.InvariantCulture)
        Dim endDate As Date = DateTime.ParseExact(args(5), "yyyy-MM-dd", CultureInfo.InvariantCulture)
        Dim resultList As New List(Of FrontReportForBackOffice_Data)
        Dim resultText As String = ""
        Dim ok As Boolean

        ' The Using block closes the connection on every exit, including the Return for an unknown
        ' mode.
        Using conn As New MySqlConnection(args(0))
            conn.Open()
            Dim dbUtil As New CDBUtil()
            ' Each of the four report calls takes the same arguments, fills resultList and
            ' resultText, and returns the success flag stored in ok.
            Select Case args(6).ToLowerInvariant()
                Case "all"
                    ok = BackOfficeReportFromFront.Session_EndDaySessionReportList(dbUtil, conn, shopID, staffID, langID, startDate, endDate, resultList, resultText)
                Case "combined"
                    ok = BackOfficeReportFromFront.Session_EndDaySessionReportList_CombineSaleAndNonSale(dbUtil, conn, shopID, staffID, langID, startDate, endDate, resultList, resultText)
                Case "sale"
                    ok = BackOfficeReportFromFront.Session_EndDaySessionReportList_SaleOnly(dbUtil, conn, shopID, staffID, langID, startDate, endDate, resultList, resultText)
                Case "non-sale"
                    ok = BackOfficeReportFromFront.Session_EndDaySessionReportList_NonSaleOnly(dbUtil, conn, shopID, staffID, langID, startDate, endDate, resultList, resultText)
                Case Else
                    Console.Error.WriteLine("mode must be all, combined, sale or non-sale")
                    Environment.ExitCode = 1
                    Return
            End Select
        End Using

        ' On failure, resultText is written to standard error and nothing from resultList is
        ' printed.
        If Not ok Then
            Console.Error.WriteLine(resultText)
            Environment.ExitCode = 1
            Return
        End If
        For Each line As FrontReportForBackOffice_Data In resultList
            Console.WriteLine(FormatLine(line))
        Next
    End Sub

    Function FormatLine(line As FrontReportForBackOffice_Data) As String
        ' If(x, "") turns a Nothing text into an empty string, so padding and concatenation never
        ' see Nothing.
        Dim l As String = If(line.LeftText, "")
        Dim c As String = If(line.CenterText, "")
        Dim r As String = If(line.RightText, "")
        Select Case line.LineType
            Case FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft : Return l
            ' Right text ends at column 40; for example, "125.00" (6 characters) is preceded by 34
            ' spaces.
            Case FrontReportForBackOffice_Data.ReportLineType.LineType_PrintRight : Return Compose("", "", r)
            ' Centre text of 10 characters starts at column (40 - 10) \ 2 = 15.
            Case FrontReportForBackOffice_Data.ReportLineType.LineType_PrintCenter : Return Compose("", c, "")
            Case FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight : Return Compose(l, "", r)
            Case FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column : Return Compose(l, c, r)
            Case FrontReportForBackOffice_Data.ReportLineType.LineType_AccrossPage, FrontReportForBackOffice_Data.ReportLineType.LineType_Line
                ' For a title "Void", the padded " Void " (6 characters) is left-padded to (40 +
                ' 6) \ 2 = 23 and right-padded to 40, giving 17 dashes on each side. A title
                ' longer than 40 is not cut.
                Dim title As String = (l & " " & c).Trim()
                If title = "" Then Return New String("-"c, Width)
                title = " " & title & " "
                Return title.PadLeft((Width + title.Length) \ 2, "-"c).PadRight(Width, "-"c)
            Case FrontReportForBackOffice_Data.ReportLineType.LineType_QRCode : Return c
            ' Any line type not listed above prints as an empty line.
            Case Else : Return ""   ' LineType_BlankLine
        End Select
    End Function

    ' Left text at column 0, center text centred, right text ending at column 40; a text that
    ' does not fit moves right of the previous one, one space apart.
    Function Compose(l As String, c As String, r As String) As String
        ' For example, "Cash" and "1,200.00" pad to Max(5, 32) = 32 before the right text, giving
        ' 40 characters. A 35-character left text instead gets one space, and the line runs past
        ' 40.
        Dim s As String = l
        If c <> "" Then s = s.PadRight(Math.Max(If(s = "", 0, s.Length + 1), (Width - c.Length) \ 2)) & c
        If r <> "" Then s = s.PadRight(Math.Max(If(s = "", 0, s.Length + 1), Width - r.Length)) & r
        Return s
    End Function
End Module
