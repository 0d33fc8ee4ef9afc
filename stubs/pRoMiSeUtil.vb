' Stand-in for the maker's pRoMiSeUtil library: date literals for MySQL, display formatting and receipt numbers.
Imports System.Globalization

Namespace pRoMiSeUtil
    Public Module pRoMiSeUtil
        ''' <summary>A quoted SQL date literal, e.g. '2026-12-15'.</summary>
        Public Function FormatDateForMySQL(ByVal value As Date) As String
            Return "'" & value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "'"
        End Function

        ''' <summary>A quoted SQL date-time literal, e.g. '2026-12-15 18:30:00'.</summary>
        Public Function FormatDateTimeForMySQL(ByVal value As Date) As String
            Return "'" & value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
        End Function

        ''' <summary>Formats the date with the given format in the named culture; an unknown name uses the invariant culture.</summary>
        Public Function FormatDateTimeForDisplay(ByVal value As Date, ByVal format As String, ByVal cultureName As String) As String
            Dim culture As CultureInfo
            Try
                culture = CultureInfo.GetCultureInfo(cultureName)
            Catch ex As CultureNotFoundException
                culture = CultureInfo.InvariantCulture
            End Try
            Return value.ToString(format, culture)
        End Function

        ''' <summary>
        ''' Receipt number text: the document header, then the year (reset type 1) or year and month
        ''' (reset type 2) the numbering restarts in, then the receipt ID.
        ''' </summary>
        Public Function GetReceiptHeader(ByVal documentHeader As String, ByVal resetReceiptType As Integer, ByVal receiptYear As Integer, ByVal receiptMonth As Integer, ByVal receiptID As String) As String
            Select Case resetReceiptType
                Case 1
                    Return documentHeader & (receiptYear Mod 100).ToString("00") & "/" & receiptID
                Case 2
                    Return documentHeader & (receiptYear Mod 100).ToString("00") & receiptMonth.ToString("00") & "/" & receiptID
                Case Else
                    Return documentHeader & receiptID
            End Select
        End Function
    End Module
End Namespace
