' Builds end-of-day session report lines for the back office by running the front program's
' session report code. Eight public entry points share two pairs of overloads. The Date overloads
' turn both dates into MySQL text with FormatDateForMySQL, and the String overloads pass the text
' on as given. Each variant fixes one DisplaySaleAndStockOnlyType value and calls
' CreateListOfEndDaySessionReportProcess. That method initialises the front utility state, then
' asks SessionReportModule for the list, and reports success through its Boolean result,
' resultList and resultText. FrontReportForBackOffice_Data is the element type of that list: one
' printable line with its layout type, texts and styling flags.
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports pRoMiSeUtil
Imports POSDBSQLFront.POSUtilSQL

Public Class BackOfficeReportFromFront

    ''' <summary>
    ''' Covers sale and stock-only data together (DisplaySaleAndStockOnly); the Date arguments are
    ''' formatted for MySQL before the shared process runs.
    ''' </summary>
    Public Shared Function Session_EndDaySessionReportList( _
                ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection,
                ByVal shopID As Integer, ByVal staffID As Integer, ByVal langID As Integer,
                ByVal startSessionDate As Date, ByVal endSessionDate As Date,
                ByRef resultList As List(Of FrontReportForBackOffice_Data), ByRef resultText As String) As Boolean
        Dim startSessionDateString As String = FormatDateForMySQL(startSessionDate)
        Dim endSessionDateString As String = FormatDateForMySQL(endSessionDate)
        Return CreateListOfEndDaySessionReportProcess(dbUtil, conn, shopID, staffID, langID, startSessionDateString, endSessionDateString, DisplaySaleAndStockOnlyType.DisplaySaleAndStockOnly, resultList, resultText)
    End Function

    ''' <summary>
    ''' Date overload that asks for sale and stock-only transactions combined
    ''' (CombineSaleAndStockOnlyTransaction).
    ''' </summary>
    Public Shared Function Session_EndDaySessionReportList_CombineSaleAndNonSale( _
               ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection,
               ByVal shopID As Integer, ByVal staffID As Integer, ByVal langID As Integer,
               ByVal startSessionDate As Date, ByVal endSessionDate As Date,
               ByRef resultList As List(Of FrontReportForBackOffice_Data), ByRef resultText As String) As Boolean
        Dim startSessionDateString As String = FormatDateForMySQL(startSessionDate)
        Dim endSessionDateString As String = FormatDateForMySQL(endSessionDate)
        Return CreateListOfEndDaySessionReportProcess(dbUtil, conn, shopID, staffID, langID, startSessionDateString, endSessionDateString, DisplaySaleAndStockOnlyType.CombineSaleAndStockOnlyTransaction, resultList, resultText)
    End Function

    ''' <summary>
    ''' Date overload limited to sale transactions (OnlySaleTransaction).
    ''' </summary>
    Public Shared Function Session_EndDaySessionReportList_SaleOnly( _
               ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection,
               ByVal shopID As Integer, ByVal staffID As Integer, ByVal langID As Integer,
               ByVal startSessionDate As Date, ByVal endSessionDate As Date,
               ByRef resultList As List(Of FrontReportForBackOffice_Data), ByRef resultText As String) As Boolean
        Dim startSessionDateString As String = FormatDateForMySQL(startSessionDate)
        Dim endSessionDateString As String = FormatDateForMySQL(endSessionDate)
        Return CreateListOfEndDaySessionReportProcess(dbUtil, conn, shopID, staffID, langID, startSessionDateString, endSessionDateString, DisplaySaleAndStockOnlyType.OnlySaleTransaction, resultList, resultText)
    End Function

    ''' <summary>
    ''' Date overload limited to stock-only transactions (OnlyStockOnlyTransaction), which this API
    ''' calls non-sale.
    ''' </summary>
    Public Shared Function Session_EndDaySessionReportList_NonSaleOnly( _
                 ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection,
                 ByVal shopID As Integer, ByVal staffID As Integer, ByVal langID As Integer,
                 ByVal startSessionDate As Date, ByVal endSessionDate As Date,
                 ByRef resultList As List(Of FrontReportForBackOffice_Data), ByRef resultText As String) As Boolean
        Dim startSessionDateString As String = FormatDateForMySQL(startSessionDate)
        Dim endSessionDateString As String = FormatDateForMySQL(endSessionDate)
        Return CreateListOfEndDaySessionReportProcess(dbUtil, conn, shopID, staffID, langID, startSessionDateString, endSessionDateString, DisplaySaleAndStockOnlyType.OnlyStockOnlyTransaction, resultList, resultText)
    End Function

    ''' <summary>
    ''' String overload: the date texts go to the session query unchanged, so they must already be
    ''' in the form FormatDateForMySQL produces.
    ''' </summary>
    Public Shared Function Session_EndDaySessionReportList(
                ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection,
                ByVal shopID As Integer, ByVal staffID As Integer, ByVal langID As Integer,
                ByVal startSessionDateString As String, ByVal endSessionDateString As String,
                ByRef resultList As List(Of FrontReportForBackOffice_Data), ByRef resultText As String) As Boolean
        Return CreateListOfEndDaySessionReportProcess(dbUtil, conn, shopID, staffID, langID, startSessionDateString, endSessionDateString, DisplaySaleAndStockOnlyType.DisplaySaleAndStockOnly, resultList, resultText)
    End Function

    ''' <summary>
    ''' String overload for combined sale and stock-only transactions.
    ''' </summary>
    Public Shared Function Session_EndDaySessionReportList_CombineSaleAndNonSale( _
              ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection,
              ByVal shopID As Integer, ByVal staffID As Integer, ByVal langID As Integer,
              ByVal startSessionDateString As String, ByVal endSessionDateString As String,
              ByRef resultList As List(Of FrontReportForBackOffice_Data), ByRef resultText As String) As Boolean
        Return CreateListOfEndDaySessionReportProcess(dbUtil, conn, shopID, staffID, langID, startSessionDateString, endSessionDateString, DisplaySaleAndStockOnlyType.CombineSaleAndStockOnlyTransaction, resultList, resultText)
    End Function

    ''' <summary>
    ''' String overload for sale transactions only.
    ''' </summary>
    Public Shared Function Session_EndDaySessionReportList_SaleOnly( _
              ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection,
              ByVal shopID As Integer, ByVal staffID As Integer, ByVal langID As Integer,
              ByVal startSessionDateString As String, ByVal endSessionDateString As String,
              ByRef resultList As List(Of FrontReportForBackOffice_Data), ByRef resultText As String) As Boolean
        Return CreateListOfEndDaySessionReportProcess(dbUtil, conn, shopID, staffID, langID, startSessionDateString, endSessionDateString, DisplaySaleAndStockOnlyType.OnlySaleTransaction, resultList, resultText)
    End Function

    ''' <summary>
    ''' String overload for stock-only transactions only.
    ''' </summary>
    Public Shared Function Session_EndDaySessionReportList_NonSaleOnly( _
             ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection,
             ByVal shopID As Integer, ByVal staffID As Integer, ByVal langID As Integer,
             ByVal startSessionDateString As String, ByVal endSessionDateString As String,
             ByRef resultList As List(Of FrontReportForBackOffice_Data), ByRef resultText As String) As Boolean
        Return CreateListOfEndDaySessionReportProcess(dbUtil, conn, shopID, staffID, langID, startSessionDateString, endSessionDateString, DisplaySaleAndStockOnlyType.OnlyStockOnlyTransaction, resultList, resultText)
    End Function

    ''' <summary>
    ''' Shared worker for all eight entry points. It returns True with resultText set to "" on
    ''' success. On any exception it returns False, replaces resultList with an empty list, and puts
    ''' the failing step and the exception into resultText.
    ''' </summary>
    Private Shared Function CreateListOfEndDaySessionReportProcess( _
                    ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection,
                    ByVal shopID As Integer, ByVal staffID As Integer, ByVal langID As Integer,
                    ByVal startSessionDateString As String, ByVal endSessionDateString As String,
                    ByVal saleAndStockOnlyType As DisplaySaleAndStockOnlyType,
                    ByRef resultList As List(Of FrontReportForBackOffice_Data), ByRef resultText As String) As Boolean
        ' Names the step being run, so the error text can say which of the two steps threw.
        Dim processText As String = ""
        Try
            processText = "Initial Front Util Variable"
            ' Runs first; the next step reads clsUtilDataForBackOffice.POSStaffData after this
            ' call has set up the front utility state for the shop, staff and language.
            UtilModule.InitialFrontUtilVariable(dbUtil, conn, shopID, staffID, langID)

            processText = "Create List For End Day Report"
            ' The DisplaySaleAndStockOnlyType chosen by the public caller decides which
            ' transactions the session list covers.
            resultList = SessionReportModule.CreateAllSessionInOneDayListForBackOfficeReport(dbUtil, conn, startSessionDateString, endSessionDateString, clsUtilDataForBackOffice.POSStaffData, saleAndStockOnlyType)

        Catch ex As Exception
            ' Callers get an empty list rather than a partial or null one on failure.
            resultList = New List(Of FrontReportForBackOffice_Data)
            resultText = "Error At " & processText & " : " & ex.ToString
            ' The same message is written to the error log and returned to the caller; ex.ToString
            ' includes the stack trace.
            InsertErrorDetail(dbUtil, conn, "Error At " & processText & " : " & ex.ToString)
            Return False
        End Try

        ' Writes the row count to the error-detail log on success as well, e.g. "... Data In
        ' ResultList = 42".
        InsertErrorDetail(dbUtil, conn, "BackOffice Report : SessionReport : Data In ResultList = " & resultList.Count)

        ' Cleared on success so a value left in the caller's variable does not read as an error.
        resultText = ""

        Return True
    End Function

End Class


''' <summary>
''' One line of a report as the front program would print it; LineType decides which of the text
''' fields a renderer uses.
''' </summary>
Public Class FrontReportForBackOffice_Data
    ''' <summary>
    ''' Layout of a line: which side or sides of the page the text goes on, or a blank line, a rule,
    ''' a full-width line or a QR code.
    ''' </summary>
    Public Enum ReportLineType
        LineType_PrintLeft
        LineType_PrintRight
        LineType_PrintCenter
        LineType_PrintLeftRight
        LineType_Print3Column
        LineType_BlankLine
        LineType_AccrossPage
        LineType_Line
        LineType_QRCode
    End Enum
    Public LineType As ReportLineType
    Public LeftText As String
    Public RightText As String
    Public CenterText As String
    ''' <summary>
    ''' Styling flags that apply to the whole line.
    ''' </summary>
    Public IsUnderLine As Boolean
    Public IsBold As Boolean
    Public IsHeader As Boolean

    ''' <summary>
    ''' Factory that fills every field in one call; the arguments map one to one onto the public
    ''' fields of the same names.
    ''' </summary>
    Public Shared Function NewFrontReportData(ByVal lineType As FrontReportForBackOffice_Data.ReportLineType,
                                              ByVal leftText As String, ByVal rightText As String, ByVal centerText As String,
                                              ByVal isUnderLine As Boolean, ByVal isBold As Boolean, ByVal isHeader As Boolean) As FrontReportForBackOffice_Data
        Dim newData As New FrontReportForBackOffice_Data
        newData.LineType = lineType
        newData.LeftText = leftText
        newData.RightText = rightText
        newData.CenterText = centerText
        newData.IsUnderLine = isUnderLine
        newData.IsBold = isBold
        newData.IsHeader = isHeader

        Return newData
    End Function
End Class
