' Prepares shared back-office state for one shop and builds lines for a report list.
' InitialFrontUtilVariable loads main, computer, shop and staff settings, but only when the cached
' shop ID differs from the requested one. It then fetches language data if that table is missing
' or empty, and sets the language ID. The report helpers fill a new line object with text and
' formatting flags, then either append it to the caller's list or insert it at the front.
Imports POSTypeNameClass
Imports POSTypeNameClass.clsUtilDataForBackOffice
Imports POSTypeNameClass.POSLanguageFunction
Friend Enum DisplaySaleAndStockOnlyType
    DisplaySaleAndStockOnly = 0
    CombineSaleAndStockOnlyTransaction = 1
    OnlySaleTransaction = 2
    OnlyStockOnlyTransaction = 3
End Enum
Friend Enum ViewReceiptAccountType
    AllAccount = 0
    AccountA = 1
    AccountB = 2
End Enum

Module UtilModule

Friend Sub InitialFrontUtilVariable(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal shopID As Integer, ByVal staffID As Integer, ByVal langID As Integer)
    ' Everything in this block is skipped when POSShopID already equals shopID, so a new staffID
    ' or langID alone does not reload staff or computer settings.
    If (clsUtilDataForBackOffice.POSShopID <> shopID) Then
        ' The computer ID found here feeds both the computer setup and the shop setup below.
        Dim ComputerID As Integer = BackOfficeReportSQL.GetComputerIDFromComputerAccess(dbUtil, objCnn, shopID)
        SetPOSMainProperty(dbUtil, objCnn)
        SetPOSComputerPropertyAndPaymentAvailable(dbUtil, objCnn, ComputerID, staffID, langID)
        SetShopPropertyAndOperateTimeVAT(dbUtil, objCnn, shopID, ComputerID, Now.Date)
        SetStaffDetail(dbUtil, objCnn, staffID)
    End If

    Dim blnLoadXMLFile As Boolean = False
    ' A missing table and a table with zero rows both trigger the reload.
    If dtPOSLanguage Is Nothing Then
        blnLoadXMLFile = True
    ElseIf dtPOSLanguage.Rows.Count = 0 Then
        blnLoadXMLFile = True
    End If

    If blnLoadXMLFile Then SetLanguageXMLFileFromTabletWebService(dbUtil, objCnn)
    ' The language ID is assigned on every call, whether or not anything was reloaded.
    POSLangID = langID
End Sub

Friend Sub InsertDataIntoBackOfficeReportList(ByVal reportList As List(Of FrontReportForBackOffice_Data), ByVal lineType As FrontReportForBackOffice_Data.ReportLineType, Optional ByVal leftText As String = "", Optional ByVal rightText As String = "", Optional ByVal centerText As String = "", Optional ByVal isUnderLine As Boolean = False)
    ' This shorter overload turns off header and bold and always appends to the end.
    InsertDataIntoBackOfficeReportList(reportList, lineType, leftText, rightText, centerText, isUnderLine, False, False, False)
End Sub
Friend Sub InsertDataIntoBackOfficeReportList(ByVal reportList As List(Of FrontReportForBackOffice_Data), ByVal lineType As FrontReportForBackOffice_Data.ReportLineType, ByVal leftText As String, ByVal rightText As String, ByVal centerText As String, ByVal isUnderLine As Boolean, ByVal isHeader As Boolean, ByVal isBold As Boolean, ByVal insertAtFront As Boolean)
    Dim newReportLine As New FrontReportForBackOffice_Data
    newReportLine.LineType = lineType
    newReportLine.LeftText = leftText
    newReportLine.CenterText = centerText
    newReportLine.RightText = rightText
    newReportLine.IsUnderLine = isUnderLine
    newReportLine.IsHeader = isHeader
    newReportLine.IsBold = isBold

    If insertAtFront = False Then
        reportList.Add(newReportLine)
    Else
        ' Inserting at index 0 moves every existing line down one place.
        reportList.Insert(0, newReportLine)
    End If
End Sub
End Module
