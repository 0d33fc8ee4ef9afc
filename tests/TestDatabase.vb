Imports System.IO
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

' The report keeps its settings in shared fields, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A database of its own for one test class, made from db/schema.sql on the server that
''' POS_CONNECTION_STRING names (db/run.sh starts one), with the helpers the tests share.
''' </summary>
Public Class TestDatabase
    Implements IDisposable

    Public ReadOnly Connection As MySqlConnection
    Public ReadOnly DBUtil As New CDBUtil
    Private ReadOnly databaseName As String

    Public Sub New()
        Dim serverConnection As String = Environment.GetEnvironmentVariable("POS_CONNECTION_STRING")
        If String.IsNullOrEmpty(serverConnection) Then Throw New InvalidOperationException("POS_CONNECTION_STRING is not set: run the tests through db/run.sh")
        databaseName = "pos_test_" & Guid.NewGuid().ToString("N").Substring(0, 12)
        Dim builder As New MySqlConnectionStringBuilder(serverConnection)
        Connection = New MySqlConnection(builder.ConnectionString)
        Connection.Open()
        Execute("CREATE DATABASE " & databaseName)
        Connection.ChangeDatabase(databaseName)
        Execute(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "db", "schema.sql")))
        ResetSharedState()
    End Sub

    Public Sub Execute(ByVal sql As String)
        Using command As New MySqlCommand(sql, Connection)
            command.ExecuteNonQuery()
        End Using
    End Sub

    Public Function Query(ByVal sql As String) As DataTable
        Return DBUtil.List(sql, Connection)
    End Function

    ''' <summary>Forgets the shop and language that an earlier report loaded.</summary>
    Public Shared Sub ResetSharedState()
        clsUtilDataForBackOffice.POSShopID = 0
        POSLanguageFunction.dtPOSLanguage = Nothing
    End Sub

    ''' <summary>The first line whose left or center text starts with the given text.</summary>
    Public Shared Function FindLine(ByVal lines As List(Of FrontReportForBackOffice_Data), ByVal text As String) As FrontReportForBackOffice_Data
        Return lines.Find(Function(l) If(l.LeftText, "").StartsWith(text) OrElse If(l.CenterText, "").StartsWith(text))
    End Function

    Public Shared Function IndexOfLine(ByVal lines As List(Of FrontReportForBackOffice_Data), ByVal text As String) As Integer
        Return lines.FindIndex(Function(l) If(l.LeftText, "").StartsWith(text) OrElse If(l.CenterText, "").StartsWith(text))
    End Function

    ''' <summary>The right-hand text of the first line with one whose left text starts with the given text.</summary>
    Public Shared Function AmountOf(ByVal lines As List(Of FrontReportForBackOffice_Data), ByVal text As String) As String
        Dim line As FrontReportForBackOffice_Data = lines.Find(Function(l) If(l.LeftText, "").StartsWith(text) AndAlso If(l.RightText, "") <> "")
        Assert.True(line IsNot Nothing, "no amount line starts with " & text)
        Return line.RightText
    End Function

    ''' <summary>
    ''' One day (2026-12-14) of shop 1 on terminal 1 with staff 1: two sessions, a Dine In bill
    ''' of 200 paid in cash, a Take Away bill of 160 less a 16 discount paid by credit card, a
    ''' voided bill of 60 and a stock-only bill of 50 (status 11, document type 3).
    ''' </summary>
    Public Sub InsertDayOfSales()
        Execute(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "DayOfSales.sql")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Execute("DROP DATABASE " & databaseName)
        Connection.Dispose()
        ResetSharedState()
    End Sub
End Class

''' <summary>
''' A test class whose every test gets its own database holding the day of sales.
''' </summary>
Public MustInherit Class DayOfSalesTest
    Implements IDisposable

    Protected ReadOnly db As New TestDatabase
    Protected ReadOnly day As New Date(2026, 12, 14)
    Protected lines As List(Of FrontReportForBackOffice_Data)
    Protected resultText As String = "left by the caller"

    Protected Sub New()
        db.InsertDayOfSales()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        db.Dispose()
    End Sub
End Class
