' Builds the back-office session report for a date range. It reads the session display form from
' program property 74, falling back to SESSIONFORM_DEFAULT. It stores the session format from
' property 3 in the shared SessionReportGlobal field, then looks up the end-day staff for the end
' date. The session details and cash-in-drawer data are loaded first, and only then is the report
' list prepared into the returned list.
Partial Module SessionReportModule
#Region "Main Session Report Function that will call by BackOffice Manager"
    ''' <summary>
    ''' Returns a new list on each call, and that list is filled by the final preparation call.
    ''' </summary>
    Public Function CreateAllSessionInOneDayListForBackOfficeReport(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal conn As MySql.Data.MySqlClient.MySqlConnection, ByVal startSessionDateString As String, ByVal endSessionDateString As String, _
                                                                    ByVal viewByStaff As POSTypeClass.Data_StaffDetail, ByVal saleAndStockOnlyType As DisplaySaleAndStockOnlyType) As List(Of FrontReportForBackOffice_Data)
Dim endDayStaff As POSTypeClass.Data_StaffDetail
Dim selectedSessionFormatType As Integer
Dim reportTitleString As String

        CreateAllSessionInOneDayListForBackOfficeReport = New List(Of FrontReportForBackOffice_Data)
        selectedSessionFormatType = SessionFormForDisplay(SessionReportGlobal.DisplaySessionType.AllSessionInOneDay)

        ' Property 3 is read with an empty-string default, and the parsed format is kept in a
        ' shared field before the data-building calls below run.
        SessionReportGlobal._sessionFormat = SessionFormat_Data.SetSessionFormatProperty(pRoMiSeProgramProperty.ProgramPropertyFunction.GetProgramPropertyTextValue(clsUtilDataForBackOffice.POSProgramPropertyList, 3, ""))

        ' The end-day staff is looked up by the end date only, not by the start date.
        endDayStaff = SetEndDayStaffData(dbUtil, conn, endSessionDateString)

        reportTitleString = "BackOffice Report : SessionReport : StartDate = " & startSessionDateString & ", EndDate = " & endSessionDateString & _
                            ", SaleAndStockOnlyType = " & CInt(saleAndStockOnlyType) & ", ShopID = " & clsUtilDataForBackOffice.POSShopID

        ' Both numeric arguments are passed as zero, all receipt accounts are included, and the
        ' trailing text argument is left empty; this call runs before the list preparation.
        Call SetSessionDetailIntoDataTableAndCashInDrawer(dbUtil, conn, 0, 0, startSessionDateString, endSessionDateString, _
                                                          ViewReceiptAccountType.AllAccount, SessionReportGlobal.DisplaySessionType.AllSessionInOneDay, saleAndStockOnlyType, "")
        ' The function's own result list is handed over here, so whatever this call adds is what
        ' the caller receives; if nothing is added, the list comes back empty.
        Call PrepareSessionListForThisSession(dbUtil, conn, viewByStaff, endDayStaff, ViewReceiptAccountType.AllAccount, SessionReportGlobal.DisplaySessionType.AllSessionInOneDay, saleAndStockOnlyType, CreateAllSessionInOneDayListForBackOfficeReport)
    End Function
#End Region

#Region "Create Session Report Data and Format Function"
    Friend Function SessionFormForDisplay(ByVal displayType As SessionReportGlobal.DisplaySessionType) As Integer
        SessionFormForDisplay = pRoMiSeProgramProperty.ProgramPropertyFunction.GetProgramPropertyValue(clsUtilDataForBackOffice.POSProgramPropertyList, 74, 0)

        ' For example, a stored value of 5 is kept, while 0, 1 or 9 are replaced by
        ' SESSIONFORM_DEFAULT.
        Select Case SessionFormForDisplay
            Case 2, 3, 4, 5, 6, 7, 8
                'Do nothing
            Case Else
                SessionFormForDisplay = SESSIONFORM_DEFAULT
        End Select
    End Function

    Friend Function SetEndDayStaffData(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal conn As MySql.Data.MySqlClient.MySqlConnection, ByVal sessionDate As String) As POSTypeClass.Data_StaffDetail
    Dim endStaffDetailDataTable As DataTable

        SetEndDayStaffData = New POSTypeClass.Data_StaffDetail
        endStaffDetailDataTable = SessionReportSQL.GetEndDayStaffDetail(dbUtil, conn, clsUtilDataForBackOffice.POSShopID, sessionDate)

        ' This second New replaces the earlier instance, so the fields start unset again.
        SetEndDayStaffData = New POSTypeClass.Data_StaffDetail
        ' When no row is found, a staff object with unset fields is returned; when several rows
        ' are found, only the first is used.
        If endStaffDetailDataTable.Rows.Count <> 0 Then
            SetEndDayStaffData.iStaffID = CInt(endStaffDetailDataTable.Rows(0).Item("StaffID"))
            SetEndDayStaffData.szStaffCode = CStr(endStaffDetailDataTable.Rows(0).Item("StaffCode"))
            SetEndDayStaffData.szStaffFirstName = CStr(endStaffDetailDataTable.Rows(0).Item("StaffFirstName"))
            SetEndDayStaffData.szStaffLastName = CStr(endStaffDetailDataTable.Rows(0).Item("StaffLastName"))
            ' Trim drops the joining space when a name part is empty, so "Ann" with an empty last
            ' name gives "Ann".
            SetEndDayStaffData.szStaffFullName = Trim(SetEndDayStaffData.szStaffFirstName & " " & SetEndDayStaffData.szStaffLastName)
        End If
    End Function
#End Region

End Module
