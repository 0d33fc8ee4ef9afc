' Stand-in for the maker's POSTypeClass library: the shared data types and the constant codes the report uses.
' Codes that reach SQL agree with the literal codes of the report's own queries and with db/schema.sql.
Namespace POSTypeClass
    Public Class Data_StaffDetail
        Public iStaffID As Integer
        Public iStaffRoleID As Integer
        Public szStaffCode As String = ""
        Public szStaffFirstName As String = ""
        Public szStaffLastName As String = ""
        Public szStaffFullName As String = ""
    End Class

    Public Class DepositSaleModeSetting_Data
        Public DepositProductID As Integer
    End Class

    Public Class ExchangeCurrencyConfig_Data
        Public ExchangeRateConfig As DataTable
    End Class

    Public Class MainSystemForCompany
    End Class

    Public Class Data_ExportMemberTextFileIndoSetting
    End Class

    Public Class ServiceChargeType
    End Class

    Public Enum RoundType
        DontRound
        TwoDigit
        TwoDigitHasFive
        TwoDigitNoDigit
        OneDigit
        OneDigitHasFive
        NoDigit
        Digit0_5
        Digit1_5
        XDigit
        HasFiveCeil
        Start1Ceil
        Start1Floor
    End Enum

    Public Enum CalculateVATWhenFreeBill
        CalculateOnlyNonFreeBill = 0
        CalculateAllItemEqualZero = 1
        CalculateFromZero = 2
    End Enum

    Public Enum CloneTransactionType
        ByNumberOfClone = 1
        ToCertainTransaction = 2
    End Enum

    ''' <summary>Sale modes of OrderTransaction.SaleMode and the shop's sale mode rows.</summary>
    Public Enum SaleMode
        DepositSale = 4
    End Enum

    Public Enum PayType
        Cash = 1
    End Enum

    ''' <summary>Pay type ID of a payment taken from an earlier deposit.</summary>
    Public Enum SC_PayTypeID
        Deposit = 1004
    End Enum

    ''' <summary>IDs listed in PayType.PayTypeProperty.</summary>
    Public Enum PayTypeProperty
        CashIn = 1
    End Enum

    ''' <summary>Cash in/out types of CashOutOrderDetail.CashOutType.</summary>
    Public Enum OrderStatusType
        Paid = 3
        Completely_Void = 4
    End Enum

    Public Enum DocumentType
        CheckOut = 21
        CheckOutTemp = 22
    End Enum

    Public Enum IncomeStatus
        RejectBill = 2
        CancelIncome = 3
    End Enum

    ''' <summary>ComputerName.POSFunction.</summary>
    Public Enum POSFunctionType
        TSC = 2
    End Enum

    ''' <summary>Session forms of the front's own begin-day and end-day prints.</summary>
    Public Enum SessionFormType
        BeginDay = 1
        EndDay = 9
    End Enum

    ''' <summary>Redeem lines: RedeemPointOrderDetail.IsCreateVoucherCoupon.</summary>
    Public Enum IsFoodProduct
        Product = 0
        Voucher = 1
        Redeem = 2
    End Enum

    ''' <summary>Program property IDs (ProgramPropertyValue.PropertyID).</summary>
    Public Class ProgramProperty
        Public Const PrintCashOutInSeparateBlock As Integer = 41
        Public Const PrintNumberOfBillDetail As Integer = 42
    End Class

    Public Enum POSProgramPropertyType
        GeneralProgramProperty = 40
    End Enum

    ''' <summary>Positions in the split text of the general program property.</summary>
    Public Enum GeneralProgramPropertyIndex
        IsNotPrintStaffCodeOnSession = 0
    End Enum

    Public Class clsConstantSaleMode
        Public Enum enumSaleMode
            Deposit = 4
        End Enum
    End Class

    Public Class clsConstantFrontFunction
        ''' <summary>FrontFunctionID of FrontFunctionDescription and the history tables.</summary>
        Public Enum FrontFunction
            Checkout = 1
            VoidTransaction = 2
            AdditionalPayment = 3
            ReturnStock = 4
            Stock_Actual = 5
            RePrintBillDetail = 6
        End Enum

        ''' <summary>Transaction statuses of stock-only (non-sale) bills.</summary>
        Public Enum TransactionOnlyForStock
            CheckOut = 11
            AddStock = 12
            ImportStockFromAnotherStock = 13
        End Enum
    End Class
End Namespace
