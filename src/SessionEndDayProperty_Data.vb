' Parses a delimited session property string into a SessionEndDayProperty_Data whose only setting
' is the stock-count check to run before ending a day. SetSessionEndDayProperty picks a separator,
' asks the imported helpers for the entry at position PROPERTY_CHECKSTOCKBEFOREENDDAY, and maps
' its numeric value onto StockCountBeforeEndDayType.
Imports pRoMiSeProgramProperty.ProgramPropertyFunction

Friend Class SessionEndDayProperty_Data
    Public CheckStockCountBeforeEndDayType As StockCountBeforeEndDayType = StockCountBeforeEndDayType.None
    Public Const PROPERTY_CHECKSTOCKBEFOREENDDAY As Integer = 0

    Private Const CHECKSTOCKCOUNT_CHECKSTOCK As Integer = 1
    Private Const CHECKSTOCKCOUNT_AUTOCREATESTOCK As Integer = 2

    Public Enum StockCountBeforeEndDayType
        None = 0
        CheckStockCount = 1
        AutoCreateStockCount = 2
    End Enum

    Public Shared Function SetSessionEndDayProperty(ByVal sessionPropertyText As String) As SessionEndDayProperty_Data
        Dim newEndDayProperty As New SessionEndDayProperty_Data()
        ' An empty string returns the default object, whose setting stays None.
        If sessionPropertyText = "" Then Return newEndDayProperty

        Dim propertyArray() As String
        ' Separators are tried in order: semicolon, then pipe, then comma. A text containing both
        ' ';' and '|' is split only on ';', and a text with none of them becomes a one-element
        ' array.
        If InStr(sessionPropertyText, ";") > 0 Then
            propertyArray = Split(sessionPropertyText, ";")
        ElseIf InStr(sessionPropertyText, "|") > 0 Then
            propertyArray = Split(sessionPropertyText, "|")
        Else
            propertyArray = Split(sessionPropertyText, ",")
        End If

        Dim propertyText As String, propertyID As Integer
        propertyText = GetPropertyTextValueFromArray(propertyArray, PROPERTY_CHECKSTOCKBEFOREENDDAY, "")
        propertyID = GetValueFromPropertyText(propertyText, 0)

        ' Only 1 and 2 are recognised; any other value, including the fallback 0 passed to
        ' GetValueFromPropertyText, gives None. For example, a helper result of 2 selects
        ' AutoCreateStockCount.
        Select Case propertyID
            Case CHECKSTOCKCOUNT_CHECKSTOCK
                newEndDayProperty.CheckStockCountBeforeEndDayType = StockCountBeforeEndDayType.CheckStockCount
            Case CHECKSTOCKCOUNT_AUTOCREATESTOCK
                newEndDayProperty.CheckStockCountBeforeEndDayType = StockCountBeforeEndDayType.AutoCreateStockCount
            Case Else
                newEndDayProperty.CheckStockCountBeforeEndDayType = StockCountBeforeEndDayType.None
        End Select

        Return newEndDayProperty
    End Function

End Class
