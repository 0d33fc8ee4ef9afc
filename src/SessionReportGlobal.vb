' Holds shared state and codes for session and end-of-day reports, and turns a delimited settings
' string into a SessionFormat_Data. The module's Friend DataTables, cash-in-drawer list and format
' object live for the whole process and are visible across the assembly, so only one set of
' session report data can be held at a time. SetSessionFormatProperty splits the settings string,
' reads each setting by its PROPERTY_ position and maps the number to a member of one of the
' enums. An empty string leaves every field at its initial value.
Imports POSTypeClass
Imports pRoMiSeProgramProperty

Module SessionReportGlobal

    ''' <summary>
    ''' Members take implicit values 0 to 8 in declaration order, so inserting a member renumbers
    ''' every later one.
    ''' </summary>
    Friend Enum DisplaySessionType
        DisplayEndDayArchiveSession
        CurrentSession
        CloseSession
        CompleteSession
        AllSessionInOneDay
        EndDay
        PrintBankAccountDetail
        EndTerminalDay
        DisplayTodayType
    End Enum

    ''' <summary>
    ''' Implicit values 0 to 2 in declaration order.
    ''' </summary>
    Friend Enum PrintDiffAmountType
        NoPrintDiffAmount
        PrintDiffAmount
        PrintDiffAmountAndAlwaysPrintShortOver
    End Enum

    ''' <summary>
    ''' Enum values do not match the setting codes: SetSessionFormatProperty maps code 1 to
    ''' OnlyPerBill (value 2) and code 2 to OnlyPerCustomer (value 1), so a setting number cannot be
    ''' cast straight to this type.
    ''' </summary>
    Friend Enum DisplayAverageType
        DisplayAll
        OnlyPerCustomer
        OnlyPerBill
    End Enum
    ''' <summary>
    ''' Setting codes 1 and 2 map to the members of value 1 and 2, and any other code maps to
    ''' AverageAfterDiscount, so for codes 0 to 2 the code equals the enum value.
    ''' </summary>
    Friend Enum CalculateAveragePriceType
        AverageAfterDiscount
        AverageBeforeDiscount
        AverageBeforeVATAndServiceCharge
    End Enum
    ''' <summary>
    ''' Code 1 gives ByAllSaleMode and code 99 gives NoCalculate (enum value 2); every other code
    ''' gives ByEachSaleMode.
    ''' </summary>
    Friend Enum CalculateAverageSaleModeType
        ByEachSaleMode
        ByAllSaleMode
        NoCalculate
    End Enum

    ''' <summary>
    ''' Module-level report data: each field keeps its last assigned value until reassigned, and
    ''' reference fields start as Nothing, so readers must not assume a table exists.
    ''' </summary>
    Friend ViewSessionDate As Date
    Friend dtSummarySession As DataTable
    Friend dtSummarySessionOther As DataTable
    Friend dtSessionDetail As DataTable
    Friend dtSessionShop As DataTable
    Friend dtSessionDept As DataTable
    Friend dtSessionProduct As DataTable
    Friend dtSessionProductFromGroup As DataTable
    Friend dtSessionTransSummary As DataTable
    Friend dtSessionMaxMinReceiptNumber As DataTable
    Friend dtSessionVoidTransaction As DataTable
    Friend dtSessionVoidSalePrice As DataTable
    Friend dtSessionVoidOrderFromHistory As DataTable
    Friend dtSessionCloneTransactionDetail As DataTable
    Friend dtSessionDiscountDetail As DataTable
    Friend dtSessionDiscountByPromotion As DataTable
    Friend dtSessionPayType As DataTable
    Friend dtSessionPayByCreditCardDetail As DataTable
    Friend dtSessionPayByCM As DataTable
    Friend dtSessionAllPaymentNote As DataTable
    Friend dtSessionDepositTransaction As DataTable
    Friend dtSessionCashOut As DataTable
    Friend dtSessionOtherIncome As DataTable
    ''' <summary>
    ''' Starts at 0 until assigned.
    ''' </summary>
    Friend dclTotalPriceForUnFinishTransaction As Decimal
    Friend bolNotPrintStaffCodeInSession As Boolean
    Friend dtSummaryPreviousSession As DataTable
    Friend dtPreviousSessionCashOut As DataTable
    Friend dtCurrentCustomerInSession As DataTable
    Friend dtSessionTransSummaryBySaleMode As DataTable
    Friend dtSessionTotalPaymentBySaleMode As DataTable
    Friend dtSessionPayByCashDetailByPaidStaff As DataTable
    Friend dtSessionBankAccountInfo As DataTable
    Friend dtSessionNumberOfBillDetail As DataTable
    Friend dtSessionQuestionDetail As DataTable
    Friend dtStockOnlyDetail As DataTable
    Friend dtSessionStockOnlySummary As DataTable
    Friend dtSessionStockOnlySummaryOther As DataTable
    Friend dtSessionStockOnlyDept As DataTable
    Friend dtSessionStockOnlyProduct As DataTable
    Friend dtSessionStockOnlyProductFromGroup As DataTable
    Friend dtTelralixCustomSummary As DataTable
    Friend dtTelralixCustomStockOnlySummary As DataTable
    Friend dtSessionRedeemSummary As DataTable
    Friend dtSessionRedeemDept As DataTable
    Friend dtSessionRedeemProduct As DataTable
    Friend dtSessionRedeemProductFromGroup As DataTable
    Friend dtSessionCurrencyExchange As DataTable
    Friend dtSessionTerminalEndDay As DataTable
    ''' <summary>
    ''' Starts as Nothing; no list is created in this module.
    ''' </summary>
    Friend cashInDrawerDetailList As List(Of CashInDrawerInSession_Data)
    Friend _isPrintSessionToPrinter As Boolean
    Friend _sessionFormat As SessionFormat_Data

    ''' <summary>
    ''' Numeric codes for bank account grouping, 1 per session and 2 per end day.
    ''' </summary>
    Friend Const BANKACCOUNT_BYSESSION As Integer = 1
    Friend Const BANKACCOUNT_BYENDDAY As Integer = 2

    ''' <summary>
    ''' Display modes for stock-only items in a session, from 0 (not shown) to 2 (all products).
    ''' </summary>
    Friend Const STOCKONLYINSESSSION_NOTDISPLAY As Integer = 0
    Friend Const STOCKONLYINSESSSION_DISPLAYBYDEFAULTSETTING As Integer = 1
    Friend Const STOCKONLYINSESSSION_DISPLAYALLPRODUCT As Integer = 2

    ''' <summary>
    ''' Session form codes; 1 is not assigned, and 99 marks not printing a report.
    ''' </summary>
    Friend Const SESSIONFORM_DEFAULT As Integer = 0
    Friend Const SESSIONFORM_TELRALIX As Integer = 2
    Friend Const SESSIONFORM_SYSARIA As Integer = 3
    Friend Const SESSIONFORM_OISHIBUFFET As Integer = 4
    Friend Const SESSIONFORM_OBVEDOR As Integer = 5
    Friend Const SESSIONFORM_MELVILOR As Integer = 6
    Friend Const SESSIONFORM_MELDEMEX As Integer = 7
    Friend Const SESSIONFORM_FENMENIX As Integer = 8
    Friend Const SESSIONFORM_NOTPRINTREPORT As Integer = 99

    ''' <summary>
    ''' Session form codes, as SessionFormForDisplay returns them from program property 74.
    ''' </summary>
    Friend Enum SessionFormatType
        ''' <summary>
        ''' Each member takes its value from a SESSIONFORM_ constant, so a stored code converts
        ''' directly. Codes 6 and 99 have no member, and members 7 and 8 are listed in the reverse
        ''' order of their constants.
        ''' </summary>
        NormalMode = SESSIONFORM_DEFAULT
        TelralixTelecomHasSale = SESSIONFORM_TELRALIX
        SessionModeStockOnly = SESSIONFORM_SYSARIA
        SessionModeSaleAndStock = SESSIONFORM_OISHIBUFFET
        SessionModelHasOnlySaleWithoutStock = SESSIONFORM_OBVEDOR
        HasOnlySaleModeWithStockInPrintSession = SESSIONFORM_FENMENIX
        SaleAndStockModeInPrintSession = SESSIONFORM_MELDEMEX
    End Enum

    ''' <summary>
    ''' Sale summary layouts, coded 0 to 3.
    ''' </summary>
    Friend Const SALESUMMARYSESSION_ALL As Integer = 0
    Friend Const SALESUMMARYSESSION_BYSALEMODE As Integer = 1
    Friend Const SALESUMMARYSESSION_BYRECEIPT As Integer = 2
    Friend Const SALESUMMARYSESSION_BYALLSALEMODE As Integer = 3

    ''' <summary>
    ''' Group summary layouts, coded 0 to 2.
    ''' </summary>
    Friend Const GROUPSUMMARYSESSION_FOREACHSALEMODE As Integer = 0
    Friend Const GROUPSUMMARYSESSION_FOROTHERRECEIPT As Integer = 1
    Friend Const GROUPSUMMARYSESSION_FORALLSALEMODE As Integer = 2

End Module

''' <summary>
''' Session report print options. Each field's initializer is the value used when the settings
''' string is empty or a setting falls to its Case Else.
''' </summary>
Class SessionFormat_Data
    Public DisplaySessionProductType As DisplaySessionProduct = DisplaySessionProduct.DisplayByEachSaleMode
    ''' <summary>
    ''' 1 = From Summary Session, 2 = From Open and Close EndDay amount per Computer
    ''' </summary>
    Public PrintCashInDrawerForEndDay As PrintCashInDrawerForEndDayType = PrintCashInDrawerForEndDayType.NotPrint
    ''' <summary>
    ''' No initializer, so it starts at FromInsertAmountDialog, value 0.
    ''' </summary>
    Public InsertCloseSessionType As InsertCloseSessionAmountType
    Public PrintSaleByProductReportWhenEndDay As Boolean = False
    Public PrintOtherProductDetail As Boolean = False
    Public PrintPayByCashDetailByPaidStaff As Boolean = False
    Public AlwaysPrintCloseSessionWhenEndDay As Boolean = False
    Public NoReceiptPerPayment As Boolean = False
    Public AverageSaleModeType As CalculateAverageSaleModeType = CalculateAverageSaleModeType.ByEachSaleMode
    Public AveragePriceType As CalculateAveragePriceType = CalculateAveragePriceType.AverageAfterDiscount
    Public DisplayAverageView As DisplayAverageType = DisplayAverageType.DisplayAll
    Public PrintVoidOrderDetail As Boolean = False
    Public PrintQuestionDataInSession As Boolean = False
    Public SkipPrintDiscountSummaryByPromotionName As Boolean = False
    ''' <summary>
    ''' No initializer, so it starts at Print, value 0.
    ''' </summary>
    Public SkipPrintPaymentAndSummaryType As SkipPrintPaymentType
    ''' <summary>
    ''' Matches the default 6 passed for position 15 in SetSessionFormatProperty.
    ''' </summary>
    Public NoDecimalDigitForCalculatePrice As Integer = 6

    ''' <summary>
    ''' Zero-based positions in the split settings string; in "1|0|2|99", position 3 holds 99.
    ''' </summary>
    Public Const PROPERTY_PRODUCTGROUPSUMMARYFORALLSALEMODE As Integer = 0
    Public Const PROPERTY_CASHINDRAWERFORENDDAY As Integer = 1
    Public Const PROPERTY_AVERAGEPRICETYPE As Integer = 2
    Public Const PROPERTY_AVERAGESALEMODETYPE As Integer = 3
    Public Const PROPERTY_PRINTNORECEIPTPERPAYMENT As Integer = 4
    Public Const PROPERTY_DISPLAYAVERAGETYPE As Integer = 5
    Public Const PROPERTY_CLOSESSIONAMOUNTTYPE As Integer = 6
    Public Const PROPERTY_ALWAYSPRINTCLOSESESSIONWHENENDDAY As Integer = 7
    Public Const PROPERTY_PRINTVOIDORDERDETAIL As Integer = 8
    Public Const PROPERTY_PRINTSALEBYPRODUCTREPORT_WHENENDDAY As Integer = 9
    Public Const PROPERTY_PRINTOTHERPRODUCTDETAIL As Integer = 10
    Public Const PROPERTY_PRINTQUESTIONDATA As Integer = 11
    Public Const PROPERTY_PRINTCASHDETAILBYPAIDSTAFF As Integer = 12
    Public Const PROPERTY_NOTPRINTDISCOUNTBYPROMOTIONNAME As Integer = 13
    Public Const PROPERTY_NOTPRINTPAYMENTDETAIL As Integer = 14
    Public Const PROPERTY_NODECIMALDIGITFORCALCULATEPRICE As Integer = 15

    ''' <summary>
    ''' A setting code of 1 at position 6 selects FromCashInDrawer; any other code keeps the dialog.
    ''' </summary>
    Friend Enum InsertCloseSessionAmountType
        FromInsertAmountDialog
        FromCashInDrawer
    End Enum
    Friend Enum PrintCashInDrawerForEndDayType
        NotPrint
        PrintFromSummaryOpenAndCloseAmount
        PrintFromOpneAndCloseAmountByEachComputer
    End Enum
    Friend Enum DisplaySessionProduct
        DisplayByEachSaleMode
        DisplayByEachSaleModeAndPrintGroupForAllSaleMode
        DisplayByGroupAllSaleMode
    End Enum
    Friend Enum SkipPrintPaymentType
        Print
        NotPrintPaymentDetailOnly
        NotPrintPaymentDetailAndShopSummary
    End Enum

    ''' <summary>
    ''' Returns a new object on every call. An empty string, or Nothing, which VB compares equal to
    ''' "", returns the initial values without splitting. Each setting is looked up by its PROPERTY_
    ''' position with a default of 0, or 6 for the digit count, and a number outside the cases
    ''' listed falls to the Case Else member.
    ''' </summary>
    Public Shared Function SetSessionFormatProperty(ByVal sessionFormatText As String) As SessionFormat_Data
        Dim r As New SessionFormat_Data
        Dim intTemp As Integer
        Dim arrSessionFormat() As String

        If sessionFormatText = "" Then Return r

        ' A single "|" anywhere makes "|" the only separator, so "1,2|0" splits into "1,2" and
        ' "0", not three parts.
        If InStr(sessionFormatText, "|") > 0 Then
            arrSessionFormat = Split(sessionFormatText, "|")
        Else
            arrSessionFormat = Split(sessionFormatText, ",")
        End If

        ' With "2|1" this yields DisplayByGroupAllSaleMode from position 0, and then
        ' PrintFromSummaryOpenAndCloseAmount from position 1.
        Select Case ProgramPropertyFunction.GetPropertyValueFromArray(arrSessionFormat, PROPERTY_PRODUCTGROUPSUMMARYFORALLSALEMODE, 0)
            Case 1
                r.DisplaySessionProductType = DisplaySessionProduct.DisplayByEachSaleModeAndPrintGroupForAllSaleMode
            Case 2
                r.DisplaySessionProductType = DisplaySessionProduct.DisplayByGroupAllSaleMode
            Case Else
                r.DisplaySessionProductType = DisplaySessionProduct.DisplayByEachSaleMode
        End Select

        intTemp = ProgramPropertyFunction.GetPropertyValueFromArray(arrSessionFormat, PROPERTY_CASHINDRAWERFORENDDAY, 0)
        Select Case intTemp
            Case 1
                r.PrintCashInDrawerForEndDay = PrintCashInDrawerForEndDayType.PrintFromSummaryOpenAndCloseAmount
            Case 2
                r.PrintCashInDrawerForEndDay = PrintCashInDrawerForEndDayType.PrintFromOpneAndCloseAmountByEachComputer
            Case Else
                r.PrintCashInDrawerForEndDay = PrintCashInDrawerForEndDayType.NotPrint
        End Select


        intTemp = ProgramPropertyFunction.GetPropertyValueFromArray(arrSessionFormat, PROPERTY_AVERAGEPRICETYPE, 0)
        Select Case intTemp
            Case 1
                r.AveragePriceType = CalculateAveragePriceType.AverageBeforeDiscount
            Case 2
                r.AveragePriceType = CalculateAveragePriceType.AverageBeforeVATAndServiceCharge
            Case Else
                r.AveragePriceType = CalculateAveragePriceType.AverageAfterDiscount
        End Select

        intTemp = ProgramPropertyFunction.GetPropertyValueFromArray(arrSessionFormat, PROPERTY_AVERAGESALEMODETYPE, 0)
        Select Case intTemp
            Case 1
                r.AverageSaleModeType = CalculateAverageSaleModeType.ByAllSaleMode
            ' 99 rather than 2 selects NoCalculate, so a 2 here falls to ByEachSaleMode.
            Case 99
                r.AverageSaleModeType = CalculateAverageSaleModeType.NoCalculate
            Case Else
                r.AverageSaleModeType = CalculateAverageSaleModeType.ByEachSaleMode
        End Select

        intTemp = ProgramPropertyFunction.GetPropertyValueFromArray(arrSessionFormat, PROPERTY_PRINTNORECEIPTPERPAYMENT, 0)
        ' Only sets True; any other value leaves the False initializer.
        If intTemp = 1 Then r.NoReceiptPerPayment = True

        intTemp = ProgramPropertyFunction.GetPropertyValueFromArray(arrSessionFormat, PROPERTY_DISPLAYAVERAGETYPE, 0)
        ' Code 1 means per bill and 2 per customer, the reverse of the enum's member values.
        Select Case intTemp
            Case 1
                r.DisplayAverageView = DisplayAverageType.OnlyPerBill
            Case 2
                r.DisplayAverageView = DisplayAverageType.OnlyPerCustomer
            Case Else
                r.DisplayAverageView = DisplayAverageType.DisplayAll
        End Select

        intTemp = ProgramPropertyFunction.GetPropertyValueFromArray(arrSessionFormat, PROPERTY_CLOSESSIONAMOUNTTYPE, 0)
        Select Case intTemp
            Case 1
                r.InsertCloseSessionType = InsertCloseSessionAmountType.FromCashInDrawer
            Case Else
                r.InsertCloseSessionType = InsertCloseSessionAmountType.FromInsertAmountDialog
        End Select

        intTemp = ProgramPropertyFunction.GetPropertyValueFromArray(arrSessionFormat, PROPERTY_ALWAYSPRINTCLOSESESSIONWHENENDDAY, 0)
        ' Each Boolean setting is True only for exactly 1; 0, 2 or any other value gives False.
        If intTemp = 1 Then
            r.AlwaysPrintCloseSessionWhenEndDay = True
        Else
            r.AlwaysPrintCloseSessionWhenEndDay = False
        End If

        intTemp = ProgramPropertyFunction.GetPropertyValueFromArray(arrSessionFormat, PROPERTY_PRINTVOIDORDERDETAIL, 0)
        If intTemp = 1 Then
            r.PrintVoidOrderDetail = True
        Else
            r.PrintVoidOrderDetail = False
        End If

        intTemp = ProgramPropertyFunction.GetPropertyValueFromArray(arrSessionFormat, PROPERTY_PRINTSALEBYPRODUCTREPORT_WHENENDDAY, 0)
        If intTemp = 1 Then
            r.PrintSaleByProductReportWhenEndDay = True
        Else
            r.PrintSaleByProductReportWhenEndDay = False
        End If

        intTemp = ProgramPropertyFunction.GetPropertyValueFromArray(arrSessionFormat, PROPERTY_PRINTOTHERPRODUCTDETAIL, 0)
        If intTemp = 1 Then
            r.PrintOtherProductDetail = True
        Else
            r.PrintOtherProductDetail = False
        End If

        intTemp = ProgramPropertyFunction.GetPropertyValueFromArray(arrSessionFormat, PROPERTY_PRINTQUESTIONDATA, 0)
        If intTemp = 1 Then
            r.PrintQuestionDataInSession = True
        Else
            r.PrintQuestionDataInSession = False
        End If

        intTemp = ProgramPropertyFunction.GetPropertyValueFromArray(arrSessionFormat, PROPERTY_PRINTCASHDETAILBYPAIDSTAFF, 0)
        If intTemp = 1 Then
            r.PrintPayByCashDetailByPaidStaff = True
        Else
            r.PrintPayByCashDetailByPaidStaff = False
        End If

        intTemp = ProgramPropertyFunction.GetPropertyValueFromArray(arrSessionFormat, PROPERTY_NOTPRINTDISCOUNTBYPROMOTIONNAME, 0)
        If intTemp = 1 Then
            r.SkipPrintDiscountSummaryByPromotionName = True
        Else
            r.SkipPrintDiscountSummaryByPromotionName = False
        End If

        intTemp = ProgramPropertyFunction.GetPropertyValueFromArray(arrSessionFormat, PROPERTY_NOTPRINTPAYMENTDETAIL, 0)
        ' Code 1 skips only the payment detail, code 2 also skips the shop summary, and every
        ' other code prints both.
        Select Case intTemp
            Case 1
                r.SkipPrintPaymentAndSummaryType = SkipPrintPaymentType.NotPrintPaymentDetailOnly
            Case 2
                r.SkipPrintPaymentAndSummaryType = SkipPrintPaymentType.NotPrintPaymentDetailAndShopSummary
            Case Else
                r.SkipPrintPaymentAndSummaryType = SkipPrintPaymentType.Print
        End Select

        ' Unlike the other settings, the looked-up number is stored as it is instead of being
        ' mapped to an enum member.
        r.NoDecimalDigitForCalculatePrice = ProgramPropertyFunction.GetPropertyValueFromArray(arrSessionFormat, PROPERTY_NODECIMALDIGITFORCALCULATEPRICE, 6)

        Return r
    End Function
End Class
