' Holds, in shared fields, the settings a back-office report reads: main, shop and computer
' property rows, rounding and VAT rules, display formats, the staff member and the payment types
' they may use. Each Set method queries the database through the given connection and copies the
' results into these fields. Where a row or column is missing it falls back to fixed defaults, so
' callers read plain values instead of rows. The language helpers read POSSwitchProductNameInFront
' and the product field tables, so SetShopPropertyAndOperateTimeVAT has to run before them. All
' state is shared, so each Set call overwrites what an earlier call left for every user of the
' class.
Option Strict Off
Option Explicit On

Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient
Imports POSTypeClass
Imports pRoMiSeProgramProperty.ProgramPropertyFunction
Imports pRoMiSeUtil.StringUtilsXSystem

Friend Class clsUtilDataForBackOffice

#Region "Read from registry properties"
    'This key is main system registry properties
    'main system registry properties
    'Property in ini file can be change from Property program in this database
    'Variable in this section will be read from RegistryProperty.ini file

    Public Shared POSMainSystemCompany As MainSystemForCompany
    ''' <summary>
    ''' Set by SetShopPropertyAndOperateTimeVAT; the VAT below is read from the shop row as a
    ''' Decimal.
    ''' </summary>
    Public Shared POSShopID As Integer
    Public Shared POSShopVAT As Decimal
    ''' <summary>
    ''' Set by SetPOSComputerPropertyAndPaymentAvailable only when the computer has a property row.
    ''' </summary>
    Public Shared POSComputerID As Integer

    ''' <summary>
    ''' Rows kept from the Set methods so later code can read raw columns. POSMainProperty may be a
    ''' detached row of defaults when the main property table is empty.
    ''' </summary>
    Public Shared POSMainProperty As DataRow
    Public Shared POSShopProperty As DataRow
    Public Shared POSComputerProperty As DataRow
    Public Shared POSHotSpotWirelessProperty As DataRow

    ''' <summary>
    ''' The shop's sale modes, from which the HasSaleMode flags below are computed.
    ''' </summary>
    Public Shared POSShopSaleModeProperty As DataTable
    Public Shared POSKDSSaleModeProperty As DataTable

    'Program property that link between backoffice and front
    Public Shared POSProgramPropertyList As List(Of ProgramProperty_Data)

    'Staff data
    Public Shared POSStaffData As Data_StaffDetail

    'Sale mode feature to check
    Public Shared HasSaleMode_TakeAway As Boolean
    Public Shared HasSaleMode_Delivery As Boolean
    Public Shared HasSaleMode_Deposit As Boolean
    ''' <summary>
    ''' Replaced with a new object on every shop load.
    ''' </summary>
    Public Shared DepositSaleMode_ConfigSetting As DepositSaleModeSetting_Data

    'Display setting -> from shop property and sale mode (RecordDetailWhenPrintReceipt in sale mode table)
    Public Shared POSCloneTransactionType As CloneTransactionType
    Public Shared POSServiceCharge As Decimal
    Public Shared POSServiceChargeType As ServiceChargeType

    ''' <summary>
    ''' Full date-times on the sale date, not times of day alone.
    ''' </summary>
    Public Shared POSShopOpenTime As DateTime
    Public Shared POSShopCloseTime As DateTime

    'Year setting of running program
    Public Shared POSDisplayYear As Integer

    'Calcualte setting
    Public Shared POSCalculateVATAfterRounding As Boolean
    ''' <summary>
    ''' Keeps its earlier value when the stored code is outside 0 to 2.
    ''' </summary>
    Public Shared POSCalculateVATWhenFreeBill As CalculateVATWhenFreeBill
    'If it is any discount
    Public Shared POSEachDiscountRoundType As RoundType
    'If it is total discount
    Public Shared POSDiscountRoundType As RoundType
    ''' <summary>
    ''' Each round type is filled from a stored code through SetRoundingTypeVariable.
    ''' </summary>
    Public Shared POSTotalTransactionRoundType As RoundType
    Public Shared POSServiceChargeRoundType As RoundType
    Public Shared POSVATRoundType As RoundType
    Public Shared POSProductPriceRoundType As RoundType
    ''' <summary>
    ''' These digit counts fall back to 0 when their columns cannot be read;
    ''' POSNoDigitForVATRoundingDecimal is always reset to 0.
    ''' </summary>
    Public Shared POSNoDigitForRoundingDecimal As Integer
    Public Shared POSNoDigitForVATRoundingDecimal As Integer
    Public Shared POSNoDecimalDigitForCalculateVAT As Integer


    Public Shared POSAddProductInProductSetInOrder As Boolean
    Public Shared POSHasCashOutFeature As Boolean
    Public Shared POSHasShopExpenseFeature As Boolean
    Public Shared POSPrintProductNameLangIDInReceipt As Integer
    Public Shared POSRecordDetailWhenPrintReceipt As Boolean
    Public Shared POSCreateReferenceNoForTransaction As Integer

    'Reward and Redeem point setting
    Public Shared POSHasRewardPoint As Boolean
    Public Shared POSHasRedeemPoint As Boolean

    'Default display setting of job order to db server
    '0 = show both, 1=only parent, 2 = only sub, 3= not show
    Public Shared POSJobOrderToDBFeature As Integer

    Public Shared POSDisplayPriceAtProductSetParent As Boolean

    Public Shared POSHas2ReceiptAccount As Boolean
    Public Shared POS2ReceiptAccountType As Integer
    Public Shared POSSwitchProductNameInFront As Boolean
    Public Shared POSHasPrepaidCardFeature As Boolean
    Public Shared POSCRMFeature As Boolean
    Public Shared POSExportMemberTextFileWhenFinishPayment As Integer
    Public Shared POSExportMemberTextFileSetting As Data_ExportMemberTextFileIndoSetting
    Public Shared POSResetReceiptType As Integer
    Public Shared POSAssignSeatWhenOrder As Boolean
    Public Shared POSAssignGroupNoWhenOrder As Boolean


#End Region

    'Only table field variable
    Public Shared dtOrderTransactionField As DataTable
    ''' <summary>
    ''' Field lists of the front tables, loaded per shop. The product, group and dept lists drive
    ''' the per-language name lookup.
    ''' </summary>
    Public Shared dtOrderDetailField As DataTable
    Public Shared dtOrderProductSetLinkField As DataTable

    Public Shared dtPayByVoucherField As DataTable
    Public Shared dtPayDetailField As DataTable
    Public Shared dtOtherIncomeField As DataTable

    Public Shared dtProductGroupField As DataTable
    Public Shared dtProductDeptField As DataTable
    Public Shared dtProductField As DataTable

    'Variable for exchange currency
    Public Shared POSExchangeCurrncyFeature As Boolean
    ''' <summary>
    ''' Recreated on each shop load, with its exchange rate table read from the database.
    ''' </summary>
    Public Shared POSExchangeConfig As ExchangeCurrencyConfig_Data

    ''' <summary>
    ''' Stays False until a shop row holds 1 for UseDatabaseForEachTerminal.
    ''' </summary>
    Public Shared POSUseDatabaseForEachTerminal As Boolean = False

    ''' <summary>
    ''' Filtered by the staff member's payment permission, then cleared of repeated -1 group rows.
    ''' </summary>
    Public Shared dtPOSPayType As DataTable 'Data full ที่สามารถเลือกใช้ได้หมดในระบบ (ใน function list avaliable)

    'String format for display
    Public Shared CurrentCultureString As String
    ''' <summary>
    ''' Filled by SetPOSMainProperty; empty values fall back there to fixed formats.
    ''' </summary>
    Public Shared StringFormat_Price As String
    Public Shared StringFormat_Amount As String
    Public Shared StringFormat_Date As String
    Public Shared StringFormat_Time As String
    Public Shared StringFormat_DateTime As String
    Public Shared StringFormat_CurrencySymbol As String
    Public Shared StringFormat_CurrencyCode As String
    Public Shared StringFormat_CurrencyName As String
    Public Shared StringFormat_Percent As String

    Public Shared StringFormat_PrintReceiptDate As String
    Public Shared StringFormat_PrintReceiptDateTime As String
    Public Shared StringFormat_PrintReceiptTime As String

    ''' <summary>
    ''' Selects which name column and which field table the language helpers use.
    ''' </summary>
    Public Enum CurrentLangIDFor
        ProductGroup
        ProductDept
        ProductName
    End Enum

#Region "Additional Function for read program config"
    ''' <summary>
    ''' Returns False, setting no shared field, when the computer has no property row. Otherwise it
    ''' stores the computer ID and row, builds dtPOSPayType from the row's PayTypeAvailable text and
    ''' the staff member's payment permission, de-duplicates it, and sets CurrentCultureString for
    ''' langID.
    ''' </summary>
    Public Shared Function SetPOSComputerPropertyAndPaymentAvailable(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal computerID As Integer, ByVal staffID As Integer, ByVal langID As Integer) As Boolean
        Dim dt As DataTable = POSDBSQLFront.POSUtilSQL.GetComputerProperty(dbUtil, conn, computerID)
        Dim getPayTypePermission As Integer

        If dt.Rows.Count = 0 Then
            Return False
        End If

        POSComputerID = computerID
        POSComputerProperty = dt.Rows(0)

        Dim payTypeAvailable As String
        If Not IsDBNull(dt.Rows(0)("PayTypeAvailable")) Then
            payTypeAvailable = Trim(CStr(dt.Rows(0)("PayTypeAvailable")))
            ' Drops the first and last character of the trimmed text, so a five-character value
            ' keeps its middle three. Text of two characters or fewer, like a null value, becomes
            ' -1 for ListAvailablePayment.
            If Len(payTypeAvailable) > 2 Then
                payTypeAvailable = Mid(payTypeAvailable, 2, Len(payTypeAvailable) - 2)
            Else
                payTypeAvailable = "-1"
            End If
        Else
            payTypeAvailable = "-1"
        End If


        ' Permissions are tested in this order and the first one the staff member holds wins, so
        ' someone holding all three gets 1.
        If POSDBSQLFront.POSUtilSQL.IsStaffHasThisPermission(dbUtil, conn, staffID, "POSPayment_AllowAllPayment") Then
            'Allow all function
            getPayTypePermission = 1
        ElseIf POSDBSQLFront.POSUtilSQL.IsStaffHasThisPermission(dbUtil, conn, staffID, "POSPayment_AllowOnlyNormalPayment") Then
            'Allow only normal payment
            getPayTypePermission = 2
        ElseIf POSDBSQLFront.POSUtilSQL.IsStaffHasThisPermission(dbUtil, conn, staffID, "POSPayment_AllowOnlyOtherPayment") Then
            'Allow only other payment
            getPayTypePermission = 3
        End If

        ' With no matching permission the Integer stays at its default 0, which is then treated
        ' the same as full permission.
        If getPayTypePermission = 0 Then
            getPayTypePermission = 1
        End If
        dtPOSPayType = BackOfficeReportSQL.ListAvailablePayment(dbUtil, conn, payTypeAvailable, 1, getPayTypePermission)


        'Remove repeat paytypegroup that has upload to cloud but set as not available
        RemoveRepeatPaymentGroup(dtPOSPayType)

        'Set langcurrentstring
        SetCurrentLangCultureString(dbUtil, conn, langID)
        Return True
    End Function

    ''' <summary>
    ''' Keeps the first row with PayTypeID -1 for each PayTypeGroupID and removes later -1 rows of
    ''' the same group; rows with other IDs are untouched. Example: ID/group rows
    ''' (-1,5),(3,5),(-1,5),(-1,5) end as (-1,5),(3,5).
    ''' </summary>
    Private Shared Sub RemoveRepeatPaymentGroup(ByRef dtPayment As DataTable)
        Dim i, ii As Integer
        For i = 0 To dtPayment.Rows.Count - 1
            ' For bounds are fixed when the loop starts, so these checks stop the loops once
            ' removals have shortened the table.
            If i >= dtPayment.Rows.Count Then Exit For
            'Remove all row that have id =-1 (when upload to cloud and has some group that not available)
            If dtPayment.Rows(i)("PayTypeID") = -1 Then
                For ii = i + 1 To dtPayment.Rows.Count - 1
                    If ii >= dtPayment.Rows.Count Then Exit For
                    If dtPayment.Rows(ii)("PayTypeID") = -1 And dtPayment.Rows(ii)("PayTypeGroupID") = dtPayment.Rows(i)("PayTypeGroupID") Then
                        dtPayment.Rows.RemoveAt(ii)
                        ' Stepping back one keeps the row that slid into index ii from being
                        ' skipped by Next.
                        ii = ii - 1
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Falls back to us-US when the language has no row, its LangCultureString is null, or reading
    ''' it throws, so every call leaves CurrentCultureString set.
    ''' </summary>
    Public Shared Sub SetCurrentLangCultureString(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal langID As Integer)
        Dim lDt As DataTable = BackOfficeReportSQL.GetLanugageDetail(dbUtil, conn, langID)
        If lDt.Rows.Count = 0 Then
            CurrentCultureString = "us-US"
        Else
            Try
                If IsDBNull(lDt.Rows(0)("LangCultureString")) Then
                    CurrentCultureString = "us-US"
                Else
                    CurrentCultureString = CStr(lDt.Rows(0)("LangCultureString"))
                End If
            Catch ex As Exception
                CurrentCultureString = "us-US"
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns False for an unknown or deactivated staff ID. Because POSStaffData is passed by
    ''' reference, it is still replaced with a new empty object before that check.
    ''' </summary>
    Public Shared Function SetStaffDetail(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal staffID As Integer) As Boolean
        Dim dtStaff As DataTable = BackOfficeReportSQL.GetStaffDetail(dbUtil, conn, staffID)

        Return SetStaffDetailFromDataTable(dtStaff, POSStaffData)
    End Function
    Private Shared Function SetStaffDetailFromDataTable(ByVal dtStaff As DataTable, ByRef staffData As Data_StaffDetail) As Boolean
        staffData = New Data_StaffDetail

        If dtStaff.Rows.Count = 0 Then
            Return False
        End If

        ' A stored 0 refuses logon before any name field is read.
        If dtStaff.Rows(0)("Activated") = 0 Then
            Return False
            'Inactive staff cannot logon system
        End If

        staffData.iStaffRoleID = CInt(dtStaff.Rows(0)("GroupID"))
        staffData.iStaffID = CInt(dtStaff.Rows(0)("StaffID"))
        staffData.szStaffCode = CStr(dtStaff.Rows(0)("StaffCode"))
        staffData.szStaffFirstName = CStr(dtStaff.Rows(0)("FirstName"))
        staffData.szStaffLastName = CStr(dtStaff.Rows(0)("LastName"))
        ' In the call from SetStaffDetail, POSStaffData is the same storage as staffData, so this
        ' joins the first and last names just read with two spaces.
        staffData.szStaffFullName = POSStaffData.szStaffFirstName + "  " + POSStaffData.szStaffLastName

        Return True
    End Function

    ''' <summary>
    ''' Always returns True: an empty main property table is replaced by defaults instead of being
    ''' reported.
    ''' </summary>
    Public Shared Function SetPOSMainProperty(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection) As Boolean
        Dim dtMainProperty As DataTable = POSDBSQLFront.POSUtilSQL.GetMainProperty(dbUtil, conn)

        Return SetPOSMainPropertyFromDataTable(dtMainProperty)
    End Function
    Private Shared Function SetPOSMainPropertyFromDataTable(ByVal dtMainProperty As DataTable) As Boolean
        If dtMainProperty.Rows.Count > 0 Then
            POSMainProperty = dtMainProperty.Rows(0)
        Else
            ' A detached new row in which only these six columns get values. Any other column
            ' keeps its column default (null unless the table defines one), so reading it below
            ' throws and its Try block supplies the fallback.
            POSMainProperty = dtMainProperty.NewRow
            POSMainProperty("YearSetting") = 0
            POSMainProperty("EachDiscountRoundType") = 0
            POSMainProperty("TotalDiscountRoundType") = 1
            POSMainProperty("ProductPriceRoundType") = 0
            POSMainProperty("FrontSystemType") = 0
            POSMainProperty("CalculateVATWhenFreeBill") = 1
        End If


        POSDisplayYear = CInt(POSMainProperty("YearSetting"))
        ' Per-item discounts are set to no rounding whatever the data says, while the column named
        ' EachDiscountRoundType feeds POSDiscountRoundType.
        POSEachDiscountRoundType = RoundType.DontRound
        POSDiscountRoundType = SetRoundingTypeVariable(CInt(POSMainProperty("EachDiscountRoundType")))

        ' Each optional column is read in its own Try, so one missing or null column falls back to
        ' DontRound or 0 without skipping the others.
        Try
            POSServiceChargeRoundType = SetRoundingTypeVariable(CInt(POSMainProperty("ServiceChargeRoundType")))
        Catch ex As Exception
            POSServiceChargeRoundType = RoundType.DontRound
        End Try
        Try
            POSVATRoundType = SetRoundingTypeVariable(CInt(POSMainProperty("VATRoundType")))
        Catch ex As Exception
            POSVATRoundType = RoundType.DontRound
        End Try
        Try
            POSNoDigitForRoundingDecimal = CInt(POSMainProperty("DigitForRoundingDecimal"))
        Catch ex As Exception
            POSNoDigitForRoundingDecimal = 0
        End Try
        POSNoDigitForVATRoundingDecimal = 0
        Try
            POSNoDecimalDigitForCalculateVAT = CInt(POSMainProperty("NoDecimalDigitForCalculateVAT"))
        Catch ex As Exception
            POSNoDecimalDigitForCalculateVAT = 0
        End Try


        ' YearSetting and these two columns are read without a Try, so the main property row must
        ' hold non-null values for them; the default row sets all three.
        POSTotalTransactionRoundType = SetRoundingTypeVariable(CInt(POSMainProperty("TotalDiscountRoundType")))
        POSProductPriceRoundType = SetRoundingTypeVariable(CInt(POSMainProperty("ProductPriceRoundType")))

        'Get caculate vat type setting
        Dim calcVATWhenFreeBill As Object = POSMainProperty("CalculateVATWhenFreeBill")
        ' Maps 0, 1 and 2 to the three enum members. Any other value leaves
        ' POSCalculateVATWhenFreeBill at whatever an earlier call set.
        If calcVATWhenFreeBill = 0 Then
            POSCalculateVATWhenFreeBill = CalculateVATWhenFreeBill.CalculateOnlyNonFreeBill
        ElseIf calcVATWhenFreeBill = 1 Then
            POSCalculateVATWhenFreeBill = CalculateVATWhenFreeBill.CalculateAllItemEqualZero
        ElseIf calcVATWhenFreeBill = 2 Then
            POSCalculateVATWhenFreeBill = CalculateVATWhenFreeBill.CalculateFromZero
        End If

        Try
            Dim calcVatAfterRounding As Object = POSMainProperty("CalculateVATAfterRounding")
            ' Only 1 turns VAT-after-rounding on; any other value, or a read that throws, turns it
            ' off.
            If calcVatAfterRounding = 1 Then
                'New version : 1 = true , 0=false
                POSCalculateVATAfterRounding = True
            Else
                POSCalculateVATAfterRounding = False
            End If
        Catch ex As Exception
            POSCalculateVATAfterRounding = False
        End Try

        'Get display setting from mainproperty
        StringFormat_Price = ""
        StringFormat_Amount = ""
        StringFormat_Date = ""
        StringFormat_Time = ""
        StringFormat_CurrencySymbol = "฿"
        StringFormat_CurrencyCode = "BHT"
        StringFormat_CurrencyName = "Baht"
        Try
            StringFormat_Price = CStr(POSMainProperty("CurrencyFormat"))
            StringFormat_Amount = CStr(POSMainProperty("QtyFormat"))
            StringFormat_Date = CStr(POSMainProperty("DateFormat"))
            StringFormat_Time = CStr(POSMainProperty("TimeFormat"))
            StringFormat_CurrencySymbol = CStr(POSMainProperty("CurrencySymbol"))
            StringFormat_CurrencyCode = CStr(POSMainProperty("CurrencyCode"))
            StringFormat_CurrencyName = CStr(POSMainProperty("CurrencyName"))
        Catch ex As Exception
        End Try

        ' Empty format strings, whether read from the row or left by a failed read, get fixed
        ' defaults. The currency strings get no such check, so an empty value read from the row
        ' stays empty.
        If StringFormat_Price = "" Then StringFormat_Price = "#,##0.00"
        If StringFormat_Amount = "" Then StringFormat_Amount = "#,##0.##"
        If StringFormat_Date = "" Then StringFormat_Date = "dd MMMM yyyy"
        If StringFormat_Time = "" Then StringFormat_Time = "HH:mm:ss"
        ' Built now as the fallback in case FullDateTimeFormat cannot be read below.
        StringFormat_DateTime = StringFormat_Date + " " + StringFormat_Time

        StringFormat_PrintReceiptDateTime = "dd/MM/yyyy HH:mm"
        StringFormat_PrintReceiptDate = "dd/MM/yyyy"
        Try
            StringFormat_DateTime = CStr(POSMainProperty("FullDateTimeFormat"))
            StringFormat_PrintReceiptDateTime = CStr(POSMainProperty("ShortDateTime"))
            StringFormat_PrintReceiptDate = CStr(POSMainProperty("ShortDate"))
        Catch ex As Exception
        End Try

        ' An empty FullDateTimeFormat is rebuilt from the date and time formats; for example, dd
        ' MMMM yyyy plus HH:mm:ss gives dd MMMM yyyy HH:mm:ss.
        If StringFormat_DateTime = "" Then StringFormat_DateTime = StringFormat_Date + " " + StringFormat_Time
        If StringFormat_PrintReceiptDateTime = "" Then StringFormat_PrintReceiptDateTime = "dd/MM/yyyy HH:mm"
        If StringFormat_PrintReceiptDate = "" Then StringFormat_PrintReceiptDate = "dd/MM/yyyy"

        ' The receipt time and percent formats are fixed and not read from the row.
        StringFormat_PrintReceiptTime = "HH:mm"

        StringFormat_Percent = "##0.##"


        Return True

    End Function

    ''' <summary>
    ''' Loads what the report reads of the shop: its property row (VAT, opening hours and the
    ''' report settings of the same name), its sale modes, the deposit and exchange settings, the
    ''' front table fields and the shop's program properties. POSShopID is set first, so every
    ''' query runs for this shop even when it has no property row; the property row and the
    ''' settings read from it then keep their earlier values and False is returned.
    ''' </summary>
    Public Shared Function SetShopPropertyAndOperateTimeVAT(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal shopID As Integer, ByVal computerID As Integer, ByVal saleDate As Date) As Boolean
        ' Set before anything else so that, on the early return below, POSShopID still names this
        ' shop.
        POSShopID = shopID

        POSShopSaleModeProperty = BackOfficeReportSQL.GetShopSaleMode(dbUtil, conn, shopID)
        ' Each flag counts matching rows with DataTable.Select, so a shop with no sale mode rows
        ' gets all three flags False.
        HasSaleMode_TakeAway = POSShopSaleModeProperty.Select("SaleMode = 2").Length > 0
        HasSaleMode_Delivery = POSShopSaleModeProperty.Select("SaleMode = 3").Length > 0
        HasSaleMode_Deposit = POSShopSaleModeProperty.Select("SaleMode = " & CInt(SaleMode.DepositSale)).Length > 0

        Dim dtDeposit As DataTable = BackOfficeReportSQL.GetDepositProductID(dbUtil, conn)
        DepositSaleMode_ConfigSetting = New DepositSaleModeSetting_Data
        ' Without a deposit row, DepositProductID keeps the default of a new
        ' DepositSaleModeSetting_Data.
        If dtDeposit.Rows.Count > 0 Then DepositSaleMode_ConfigSetting.DepositProductID = CInt(dtDeposit.Rows(0)("DepositProductID"))

        ' dtProductField and the group and dept field tables passed here are the ones
        ' GetCurrentLangIDForDisplayProductName searches for per-language name columns.
        dtOrderTransactionField = BackOfficeReportSQL.GetTransactionFieldData(dbUtil, conn, dtOrderDetailField, dtOrderProductSetLinkField, dtPayDetailField, dtPayByVoucherField, dtOtherIncomeField)
        dtProductField = BackOfficeReportSQL.GetProductFieldData(dbUtil, conn, dtProductGroupField, dtProductDeptField)

        ' Reward point availability is looked up for the sale date, formatted for MySQL.
        POSHasRewardPoint = BackOfficeReportSQL.HasRewardPointFeature(dbUtil, conn, pRoMiSeUtil.pRoMiSeUtil.FormatDateForMySQL(saleDate))
        POSExchangeConfig = New ExchangeCurrencyConfig_Data
        POSExchangeConfig.ExchangeRateConfig = BackOfficeReportSQL.GetExchangeCurrencyConfig(dbUtil, conn)

        POSProgramPropertyList = New List(Of ProgramProperty_Data)
        Dim dtProgramProperty As DataTable = BackOfficeReportSQL.GetShopProgramProperty(dbUtil, conn, shopID)
        ' PropertyTextValue is set only when it is not null; PropertyID and PropertyValue are
        ' converted directly, so they must be non-null.
        For i As Integer = 0 To dtProgramProperty.Rows.Count - 1
            Dim programProperty As New ProgramProperty_Data
            programProperty.PropertyID = CInt(dtProgramProperty.Rows(i)("PropertyID"))
            programProperty.PropertyValue = CInt(dtProgramProperty.Rows(i)("PropertyValue"))
            If Not IsDBNull(dtProgramProperty.Rows(i)("PropertyTextValue")) Then programProperty.PropertyTextValue = CStr(dtProgramProperty.Rows(i)("PropertyTextValue"))
            POSProgramPropertyList.Add(programProperty)
        Next

        Dim dtShop As DataTable = BackOfficeReportSQL.GetShopProperty(dbUtil, conn, shopID)
        If dtShop.Rows.Count = 0 Then
            Return False
        End If
        POSShopProperty = dtShop.Rows(0)
        POSShopVAT = CDec(POSShopProperty("ShopVAT"))
        ' Adds the shop's opening and closing times of day to saleDate. With saleDate at midnight
        ' and an open time of 08:30, the result is 08:30 on that date; any time part of saleDate
        ' is added as well.
        POSShopOpenTime = saleDate.Add(CType(POSShopProperty("ShopOpenTime"), TimeSpan))
        POSShopCloseTime = saleDate.Add(CType(POSShopProperty("ShopCloseTime"), TimeSpan))

        ' These flags are True only for a stored 1; 0 or any other value gives False.
        POSHasCashOutFeature = CInt(POSShopProperty("HasCashOutFeature")) = 1
        POSHasRedeemPoint = CInt(POSShopProperty("HasRedeemPoint")) = 1
        ' Under Option Strict Off the integer is assigned to the enum without a range check.
        POSCloneTransactionType = CInt(POSShopProperty("CloneTransactionType"))
        POS2ReceiptAccountType = CInt(POSShopProperty("ReceiptAccountType"))
        POSExchangeCurrncyFeature = CInt(POSShopProperty("ExchangeCurrencyFeature")) = 1
        POSUseDatabaseForEachTerminal = CInt(POSShopProperty("UseDatabaseForEachTerminal")) = 1
        POSSwitchProductNameInFront = CInt(POSShopProperty("SwitchProductNameInFront")) = 1
        POSResetReceiptType = CInt(POSShopProperty("ResetReceiptType"))
        Return True
    End Function

    ''' <summary>
    ''' Maps a stored rounding code to a RoundType. Codes 0 to 12 each have a member; any other
    ''' value, including a negative one, gives DontRound, the same as 0. Example: a stored 6 gives
    ''' NoDigit.
    ''' </summary>
    Public Shared Function SetRoundingTypeVariable(ByVal roundingType As Integer) As RoundType
        Select Case roundingType
            Case 0
                Return RoundType.DontRound
            Case 1
                'ปัดทศนิยมตำแหน่งที่ 3 ขึ้นหรือลง
                Return RoundType.TwoDigit
            Case 2
                'ปัดทศนิยมตำแหน่งที่ 3 ลงเป็น 0 หรือ 5
                Return RoundType.TwoDigitHasFive
            Case 3
                'ปัดทศนิยมตำแหน่งที่ 3 ลงเป็น 0
                Return RoundType.TwoDigitNoDigit
            Case 4
                'ปัดสตางค์ขึ้นหรือลง
                Return RoundType.OneDigit
            Case 5
                'ปัดสตางค์ลงโดยใช้ 0 หรือ 5 สลับ
                Return RoundType.OneDigitHasFive
            Case 6
                'ปัดสตางค์ลง
                Return RoundType.NoDigit
            Case 7
                'ปัดสตางค์ขึ้นหรือลงเป็น 0 หรือ 5
                Return RoundType.Digit0_5
            Case 8
                'ปัดทศนิยม 2 ตำแหน่งเป็น 0 หรือ 5 ขึ้นหรือลง
                Return RoundType.Digit1_5
                'ตัวเลือกใหม่ เพื่อให้ตอบโจทย์ประเทศแบ
            Case 9
                'ไม่ปัดราคา แต่มีทศนิมตำแหน่งที่ 3 ให้เลือก
                Return RoundType.XDigit
            Case 10
                'ปัดเศษเป็น 0 หรือ 5 ขึ้น เช่น 61.01 ปัดเป็น 65
                Return RoundType.HasFiveCeil
            Case 11
                'ปัดเศษเป็น 1 หรือ 6 ขึ้น เช่น 62.30 ปัดเป็น 66
                Return RoundType.Start1Ceil
            Case 12
                'ปัดเศษเป็น 1 หรือ 6 ลง เช่น 73.61 ปัดเป็น 71
                Return RoundType.Start1Floor
            Case Else
                Return RoundType.DontRound
        End Select
    End Function


    ''' <summary>
    ''' These three public getters differ only in which field table the shared lookup searches.
    ''' </summary>
    Public Shared Function GetCurrentLangIDForProductGroupName() As Integer
        Return GetCurrentLangIDForDisplayProductName(CurrentLangIDFor.ProductGroup)
    End Function

    Public Shared Function GetCurrentLangIDForProductDeptName() As Integer
        Return GetCurrentLangIDForDisplayProductName(CurrentLangIDFor.ProductDept)
    End Function

    Public Shared Function GetCurrentLangIDForProductName() As Integer
        Return GetCurrentLangIDForDisplayProductName(CurrentLangIDFor.ProductName)
    End Function

    ''' <summary>
    ''' Returns 0 when name switching is off or POSLangID is 0 or 2. Otherwise it returns POSLangID
    ''' only if the matching field table has a row whose Field is the base name plus the ID, such as
    ''' ProductName5 for language 5, and 0 if it has none. It needs the field tables and
    ''' POSSwitchProductNameInFront loaded by SetShopPropertyAndOperateTimeVAT.
    ''' </summary>
    Private Shared Function GetCurrentLangIDForDisplayProductName(ByVal langFor As CurrentLangIDFor) As Integer
        If POSSwitchProductNameInFront = False Then
            Return 0
        Else
            Select Case POSLanguageFunction.POSLangID
                Case 0, 2
                    'Thai and English always use product tb
                    Return 0
                Case Else
                    Select Case langFor
                        Case CurrentLangIDFor.ProductGroup
                            Dim fieldName As String = "ProductGroupName" & POSLanguageFunction.POSLangID
                            If dtProductGroupField.Select("Field = '" & fieldName & "'").Length = 0 Then
                                Return 0
                            Else
                                Return POSLanguageFunction.POSLangID
                            End If

                        Case CurrentLangIDFor.ProductDept
                            Dim fieldName As String = "ProductDeptName" & POSLanguageFunction.POSLangID
                            If dtProductDeptField.Select("Field = '" & fieldName & "'").Length = 0 Then
                                Return 0
                            Else
                                Return POSLanguageFunction.POSLangID
                            End If

                        Case Else 'CurrentLangIDFor.ProductName
                            Dim fieldName As String = "ProductName" & POSLanguageFunction.POSLangID
                            If dtProductField.Select("Field = '" & fieldName & "'").Length = 0 Then
                                Return 0
                            Else
                                Return POSLanguageFunction.POSLangID
                            End If
                    End Select

            End Select

        End If
    End Function
    ''' <summary>
    ''' Overwrites each row's base name column in place with its translation when the translation is
    ''' non-empty, after turning nulls in either column into empty strings. Example for language 5:
    ''' ProductName Tea with ProductName5 Cha gives Cha, while an empty ProductName5 keeps Tea. Does
    ''' nothing when the lookup returns 0; otherwise both columns must exist in dtProductData.
    ''' </summary>
    Public Shared Sub SetProductNameBaseOnCurrentLanguageID(ByVal langFor As CurrentLangIDFor, ByRef dtProductData As DataTable)
        Dim langID As Integer = GetCurrentLangIDForDisplayProductName(langFor)
        If langID = 0 Then
            Exit Sub
        End If
        Dim OriginalProductNameColName As String
        Dim ProductNameInOtherLangColName As String
        Select Case langFor
            Case CurrentLangIDFor.ProductGroup
                OriginalProductNameColName = "ProductGroupName"
                ProductNameInOtherLangColName = "ProductGroupName" & langID
            Case CurrentLangIDFor.ProductDept
                OriginalProductNameColName = "ProductDeptName"
                ProductNameInOtherLangColName = "ProductDeptName" & langID
            Case Else 'CurrentLangIDFor.ProductName
                OriginalProductNameColName = "ProductName"
                ProductNameInOtherLangColName = "ProductName" & langID
        End Select
        Dim i As Integer
        For i = 0 To dtProductData.Rows.Count - 1
            If IsDBNull(dtProductData.Rows(i)(OriginalProductNameColName)) Then
                dtProductData.Rows(i)(OriginalProductNameColName) = ""
            End If
            If IsDBNull(dtProductData.Rows(i)(ProductNameInOtherLangColName)) Then
                dtProductData.Rows(i)(ProductNameInOtherLangColName) = ""
            End If

            ' The comparison is late-bound, which the empty strings written above make work for
            ' rows that held nulls.
            If dtProductData.Rows(i)(ProductNameInOtherLangColName) <> "" Then
                'Replace display product name by replace /update product name field
                dtProductData.Rows(i)(OriginalProductNameColName) = dtProductData.Rows(i)(ProductNameInOtherLangColName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns defaultProductName, not the stored base name, when the lookup gives 0, the item has
    ''' no row, or its translation is null or empty. Only a non-empty translation replaces it.
    ''' </summary>
    Public Shared Function GetProductNameBaseOnCurrentLanguageID(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal langFor As CurrentLangIDFor, ByVal productID As Integer, ByVal defaultProductName As String) As String
        Dim langID As Integer = GetCurrentLangIDForDisplayProductName(langFor)
        If langID = 0 Then
            Return defaultProductName
        Else
            Dim dtProduct As DataTable
            Select Case langFor
                Case CurrentLangIDFor.ProductGroup
                    dtProduct = POSDBSQLFront.POSProductSQL.GetProductGroupDetail(dbUtil, conn, productID)
                Case CurrentLangIDFor.ProductDept
                    dtProduct = POSDBSQLFront.POSProductSQL.GetProductDeptDetail(dbUtil, conn, productID)
                Case Else 'CurrentLangIDFor.ProductName
                    dtProduct = POSDBSQLFront.POSProductSQL.GetProductDetail(dbUtil, conn, productID)
            End Select

            If dtProduct.Rows.Count = 0 Then
                Return defaultProductName
            Else
                Dim OriginalProductNameColName As String
                Dim ProductNameInOtherLangColName As String
                Select Case langFor
                    Case CurrentLangIDFor.ProductGroup
                        OriginalProductNameColName = "ProductGroupName"
                        ' POSLangID is used here; the lookup above returns either 0 or POSLangID,
                        ' so past the langID check both name the same column.
                        ProductNameInOtherLangColName = "ProductGroupName" & POSLanguageFunction.POSLangID
                    Case CurrentLangIDFor.ProductDept
                        OriginalProductNameColName = "ProductDeptName"
                        ProductNameInOtherLangColName = "ProductDeptName" & POSLanguageFunction.POSLangID
                    Case Else 'CurrentLangIDFor.ProductName
                        OriginalProductNameColName = "ProductName"
                        ProductNameInOtherLangColName = "ProductName" & POSLanguageFunction.POSLangID
                End Select

                ' Writing empty strings over nulls lets the comparison below treat a missing
                ' translation as empty text.
                If IsDBNull(dtProduct.Rows(0)(OriginalProductNameColName)) Then
                    dtProduct.Rows(0)(OriginalProductNameColName) = ""
                End If
                If IsDBNull(dtProduct.Rows(0)(ProductNameInOtherLangColName)) Then
                    dtProduct.Rows(0)(ProductNameInOtherLangColName) = ""
                End If

                If dtProduct.Rows(0)(ProductNameInOtherLangColName) = "" Then
                    'no data -> use original
                    Return defaultProductName
                Else
                    Return CStr(dtProduct.Rows(0)(ProductNameInOtherLangColName))
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Multiplies the price by exchangeRate divided by mainCurrencyRatio. A ratio of 0 is replaced
    ''' by 1, which avoids dividing by zero, and because the parameter is ByRef the caller's
    ''' variable becomes 1 too. Example: price 10, rate 35 and ratio 100 give 10 × 0.35 = 3.5; with
    ''' ratio 0 the result is 350.
    ''' </summary>
    Public Shared Function ConvertCurrencyToMainCurrency(ByVal currencyPrice As Decimal, ByVal exchangeRate As Decimal, ByRef mainCurrencyRatio As Decimal) As Decimal
        If mainCurrencyRatio = 0 Then
            mainCurrencyRatio = 1
        End If

        Dim exchangeRatio As Decimal
        exchangeRatio = exchangeRate / mainCurrencyRatio

        Return currencyPrice * exchangeRatio

    End Function
#End Region
End Class
