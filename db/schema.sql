-- POS database schema read by the session report SQL in src/ (only the tables and columns its queries use).
-- Load it with the mysql client into an empty database: mysql -u USER -p DBNAME < db/schema.sql

-- Shops, computers and sessions

CREATE TABLE ProductLevel (
    ProductLevelID INT DEFAULT 0,
    ProductLevelCode VARCHAR(255) DEFAULT '',
    ProductLevelName VARCHAR(255) DEFAULT '',
    ShopType INT DEFAULT 0,
    -- The shop's settings, read by clsUtilDataForBackOffice.SetShopPropertyAndOperateTimeVAT into
    -- POSShopProperty and the POS fields of the same name (flags: 1 = on).
    ShopVAT DECIMAL(18,4) DEFAULT 0,
    ShopOpenTime TIME DEFAULT '00:00:00',
    ShopCloseTime TIME DEFAULT '23:59:59',
    PrintStockOnlyInSession INT DEFAULT 0,
    HasBankAccountFeature INT DEFAULT 0,
    DisplayReceiptVATableType INT DEFAULT 0,
    HasCashOutFeature INT DEFAULT 0,
    HasRedeemPoint INT DEFAULT 0,
    CloneTransactionType INT DEFAULT 0,
    ReceiptAccountType INT DEFAULT 0,
    ExchangeCurrencyFeature INT DEFAULT 0,
    UseDatabaseForEachTerminal INT DEFAULT 0,
    SwitchProductNameInFront INT DEFAULT 0,
    ResetReceiptType INT DEFAULT 0
);

-- The shop's sale modes (1 Dine In, 2 Take Away, 3 Delivery, 4 Deposit).
CREATE TABLE ShopSaleMode (
    ShopID INT DEFAULT 0,
    SaleMode INT DEFAULT 0
);

-- The system's main settings; one row, which every database holds.
CREATE TABLE Property (
    YearSetting INT DEFAULT 0,
    FrontSystemType INT DEFAULT 0,
    EachDiscountRoundType INT DEFAULT 0,
    TotalDiscountRoundType INT DEFAULT 0,
    ProductPriceRoundType INT DEFAULT 0,
    ServiceChargeRoundType INT DEFAULT 0,
    VATRoundType INT DEFAULT 0,
    DigitForRoundingDecimal INT DEFAULT 0,
    NoDecimalDigitForCalculateVAT INT DEFAULT 0,
    CalculateVATWhenFreeBill INT DEFAULT 1,
    CalculateVATAfterRounding INT DEFAULT 0,
    CurrencyFormat VARCHAR(255) DEFAULT '',
    QtyFormat VARCHAR(255) DEFAULT '',
    DateFormat VARCHAR(255) DEFAULT '',
    TimeFormat VARCHAR(255) DEFAULT '',
    CurrencySymbol VARCHAR(255) DEFAULT '',
    CurrencyCode VARCHAR(255) DEFAULT '',
    CurrencyName VARCHAR(255) DEFAULT '',
    FullDateTimeFormat VARCHAR(255) DEFAULT '',
    ShortDateTime VARCHAR(255) DEFAULT '',
    ShortDate VARCHAR(255) DEFAULT ''
);
INSERT INTO Property () VALUES ();

-- Header (HeaderFooterType 8, 9) and footer (28, 29) lines of the session report.
CREATE TABLE ReceiptHeaderFooter (
    ShopID INT DEFAULT 0,
    HeaderFooterType INT DEFAULT 0,
    LineOrder INT DEFAULT 0,
    TextInLine VARCHAR(255) NULL
);

-- The error log written by InsertErrorDetail.
CREATE TABLE ErrorDetail (
    ErrorDateTime DATETIME NULL,
    ErrorMessage TEXT
);

CREATE TABLE ComputerName (
    ComputerID INT DEFAULT 0,
    ComputerName VARCHAR(255) DEFAULT '',
    POSFunction INT DEFAULT 0,
    RegistrationNumber VARCHAR(255) DEFAULT '',
    PayTypeAvailable VARCHAR(255) DEFAULT ''
);

CREATE TABLE ComputerAccess (
    ComputerID INT DEFAULT 0,
    ProductLevelID INT DEFAULT 0
);

CREATE TABLE Session (
    SessionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0,
    ProductLevelID INT DEFAULT 0,
    SessionDate DATE NULL,
    OpenSessionDateTime DATETIME NULL,
    CloseSessionDateTime DATETIME NULL,
    OpenSessionAmount DECIMAL(18,4) DEFAULT 0,
    CloseSessionAmount DECIMAL(18,4) DEFAULT 0,
    OpenStaffID INT DEFAULT 0,
    CloseStaffID INT DEFAULT 0,
    IsEndDaySession INT DEFAULT 0
);

CREATE TABLE SessionEndDayDetail (
    ProductLevelID INT DEFAULT 0,
    SessionDate DATE NULL,
    EndDayStaffID INT DEFAULT 0
);

CREATE TABLE SessionTerminalEndDayDetail (
    ProductLevelID INT DEFAULT 0,
    SessionDate DATE NULL,
    FromComputerID INT DEFAULT 0,
    IsEndDay INT DEFAULT 0
);

CREATE TABLE SessionMelvilorDailyDetail (
    ProductLevelID INT DEFAULT 0,
    SessionDate DATE NULL,
    CashAmount DECIMAL(18,4) DEFAULT 0
);

CREATE TABLE SessionBankAccountLink (
    SessionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0,
    AccountID INT DEFAULT 0,
    AccountShopID INT DEFAULT 0
);

CREATE TABLE SessionBankAccountDetail (
    AccountID INT DEFAULT 0,
    AccountShopID INT DEFAULT 0,
    SubAccountID INT DEFAULT 0,
    AccountDate DATE NULL,
    AccountBankID INT DEFAULT 0,
    SessionAccountStatus INT DEFAULT 0
);

CREATE TABLE DepositBank (
    BankID INT DEFAULT 0,
    BankName VARCHAR(255) DEFAULT '',
    BankAccountNo VARCHAR(255) DEFAULT '',
    BankDesp VARCHAR(255) DEFAULT ''
);

-- Staff

CREATE TABLE Staffs (
    StaffID INT DEFAULT 0,
    StaffRoleID INT DEFAULT 0,
    StaffCode VARCHAR(255) DEFAULT '',
    StaffFirstName VARCHAR(255) DEFAULT '',
    StaffLastName VARCHAR(255) DEFAULT '',
    Activated INT DEFAULT 0,
    Deleted INT DEFAULT 0,
    LastUseDate DATETIME NULL
);

CREATE TABLE StaffRole (
    StaffRoleID INT DEFAULT 0,
    StaffRoleName VARCHAR(255) DEFAULT ''
);

-- Permissions a staff role holds, by name (e.g. POSPayment_AllowAllPayment).
CREATE TABLE StaffPermission (
    StaffRoleID INT DEFAULT 0,
    PermissionName VARCHAR(255) DEFAULT ''
);

-- Settings and lookups

CREATE TABLE Language (
    LangID INT DEFAULT 0,
    LangCultureString VARCHAR(255) DEFAULT ''
);

CREATE TABLE ProgramPropertyValue (
    ProgramTypeID INT DEFAULT 0,
    PropertyID INT DEFAULT 0,
    KeyID INT DEFAULT 0,
    PropertyValue INT DEFAULT 0,
    PropertyTextValue VARCHAR(255) DEFAULT ''
);

CREATE TABLE FrontFunctionDescription (
    FrontFunctionID INT DEFAULT 0,
    FrontFunctionGroupID INT DEFAULT 0,
    Description VARCHAR(255) DEFAULT '',
    DisplayInReport INT DEFAULT 0
);

CREATE TABLE DocumentType (
    DocumentTypeID INT DEFAULT 0,
    ShopID INT DEFAULT 0,
    ComputerID INT DEFAULT 0,
    LangID INT DEFAULT 0,
    DocumentTypeHeader VARCHAR(255) DEFAULT ''
);

CREATE TABLE RewardPointSetting (
    Activated INT DEFAULT 0,
    StartPointTime DATETIME NULL,
    EndPointTime DATETIME NULL
);

-- No query names a column of this table (it is only read with Select *); ConfigID is a placeholder.
CREATE TABLE ExchangeRate_Config (
    ConfigID INT DEFAULT 0
);

CREATE TABLE ExchangeRate_Currency (
    CurrencyID INT DEFAULT 0,
    CurrencyName VARCHAR(255) DEFAULT '',
    CurrencyFormat VARCHAR(255) DEFAULT '',
    Ordering INT DEFAULT 0
);

CREATE TABLE DepositProductSetting (
    DepositProductID INT DEFAULT 0,
    DepositToProductID INT DEFAULT 0
);

-- Products and promotions

CREATE TABLE ProductGroup (
    ProductGroupID INT DEFAULT 0,
    ProductGroupCode VARCHAR(255) DEFAULT '',
    ProductGroupName VARCHAR(255) DEFAULT '',
    ProductGroupOrdering INT DEFAULT 0,
    PrintDeptForSession INT DEFAULT 0
);

CREATE TABLE ProductDept (
    ProductDeptID INT DEFAULT 0,
    ProductGroupID INT DEFAULT 0,
    ProductDeptName VARCHAR(255) DEFAULT '',
    ProductDeptOrdering INT DEFAULT 0,
    PrintProductForSession INT DEFAULT 0
);

CREATE TABLE Products (
    ProductID INT DEFAULT 0,
    ProductDeptID INT DEFAULT 0,
    ProductName VARCHAR(255) DEFAULT '',
    ProductOrdering INT DEFAULT 0
);

CREATE TABLE MappingSessionDataGroupCodeType (
    MappingTypeID INT DEFAULT 0,
    DisplayName VARCHAR(255) DEFAULT ''
);

CREATE TABLE MappingSessionDataGroupCode (
    MappingTypeID INT DEFAULT 0,
    GroupCode VARCHAR(255) DEFAULT ''
);

CREATE TABLE PromotionPriceGroup (
    PriceGroupID INT DEFAULT 0,
    PromotionPriceName VARCHAR(255) DEFAULT '',
    Activated INT DEFAULT 0,
    Deleted INT DEFAULT 0,
    PriceFromDate DATE NULL,
    PriceToDate DATE NULL
);

CREATE TABLE PromotionShopLink (
    PriceGroupID INT DEFAULT 0,
    ShopID INT DEFAULT 0
);

CREATE TABLE VoucherDetail (
    VoucherTypeID INT DEFAULT 0,
    VoucherTypeName VARCHAR(255) DEFAULT ''
);

CREATE TABLE CashOutProducts (
    ProductID INT DEFAULT 0,
    ProductCode VARCHAR(255) DEFAULT '',
    ProductName VARCHAR(255) DEFAULT '',
    CashOutType INT DEFAULT 0,
    ProductOrdering INT DEFAULT 0,
    Deleted INT DEFAULT 0
);

-- Payment types and other lookups

CREATE TABLE PayTypeGroup (
    PayTypeGroupID INT DEFAULT 0,
    LangID INT DEFAULT 0,
    PayTypeGroupName VARCHAR(255) DEFAULT ''
);

CREATE TABLE PayType (
    TypeID INT DEFAULT 0,
    PayTypeCode VARCHAR(255) DEFAULT '',
    PayType VARCHAR(255) DEFAULT '',
    DisplayName VARCHAR(255) DEFAULT '',
    PayTypeGroupID INT DEFAULT 0,
    PayTypeOrdering INT DEFAULT 0,
    Deleted INT DEFAULT 0,
    IsSale INT DEFAULT 0,
    IsVAT INT DEFAULT 0,
    IsOtherReceipt INT DEFAULT 0,
    IsPrepaid INT DEFAULT 0,
    IsRequire INT DEFAULT 0,
    IsOpenDrawer INT DEFAULT 0,
    PrepaidDiscountPercent DECIMAL(18,4) DEFAULT 0,
    DefaultPayPrice DECIMAL(18,4) DEFAULT 0,
    IsFixPrice INT DEFAULT 0,
    MaxNoPayInTransaction INT DEFAULT 0,
    NotCheckSamePaymentDetail INT DEFAULT 0,
    IsDisplayNameByOriginalPayType INT DEFAULT 0,
    PayTypeFunction INT DEFAULT 0,
    CanEditDeletePaymentInMultiple INT DEFAULT 0,
    ConvertPayTypeTo INT DEFAULT 0,
    EDCType INT DEFAULT 0,
    MinimumCanPayPrice DECIMAL(18,4) DEFAULT 0,
    MaximumCanPayPrice DECIMAL(18,4) DEFAULT 0,
    NoPrintReceiptCopy INT DEFAULT 0,
    IsVoidFromEDC INT DEFAULT 0,
    PayTypeProperty VARCHAR(255) DEFAULT '',
    IsPrintOtherReceipt INT DEFAULT 0,
    DefaultCreditCardType INT DEFAULT 0,
    DefaultBankName INT DEFAULT 0,
    UseNoRoundingPrice INT DEFAULT 0,
    AdjustAmountToPayType INT DEFAULT 0,
    OtherReceiptSkipExcludeVATAndServiceCharge INT DEFAULT 0,
    OtherReceiptHasCashInProductID INT DEFAULT 0,
    OtherReceiptPrinterID INT DEFAULT 0,
    IsDisplayCashChange INT DEFAULT 0
);

CREATE TABLE PaymentTypeMaterialDocument (
    PayTypeID INT DEFAULT 0,
    SaleDocumentTypeID INT DEFAULT 0,
    VoidDocumentTypeID INT DEFAULT 0
);

CREATE TABLE CreditCardType (
    CCTypeID INT DEFAULT 0,
    CreditCardType VARCHAR(255) DEFAULT ''
);

CREATE TABLE BankName (
    BankNameID INT DEFAULT 0,
    BankName VARCHAR(255) DEFAULT ''
);

CREATE TABLE OtherIncomeType (
    IncomeTypeID INT DEFAULT 0,
    DisplayName VARCHAR(255) DEFAULT ''
);

CREATE TABLE QuestionDefineData (
    QDDID INT DEFAULT 0,
    QDDName VARCHAR(255) DEFAULT ''
);

CREATE TABLE QuestionDefineOption (
    OptionID INT DEFAULT 0,
    OptionName VARCHAR(255) DEFAULT ''
);

-- Finished sale transactions

CREATE TABLE OrderTransaction (
    TransactionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0,
    ShopID INT DEFAULT 0,
    SessionID INT DEFAULT 0,
    CloseComputerID INT DEFAULT 0,
    PaidStaffID INT DEFAULT 0,
    TransactionStatusID INT DEFAULT 0,
    SaleMode INT DEFAULT 0,
    DocType INT DEFAULT 0,
    ReceiptYear INT DEFAULT 0,
    ReceiptMonth INT DEFAULT 0,
    ReceiptID INT DEFAULT 0,
    NoCustomer INT DEFAULT 0,
    NoPrintBillDetail INT DEFAULT 0,
    MemberPriceGroupID INT DEFAULT 0,
    StaffPriceGroupID INT DEFAULT 0,
    IsFromOtherTransaction INT DEFAULT 0,
    OtherAmountDiscount DECIMAL(18,4) DEFAULT 0,
    OtherPercentDiscount DECIMAL(18,4) DEFAULT 0,
    TransactionVATable DECIMAL(18,4) DEFAULT 0,
    TransactionVAT DECIMAL(18,4) DEFAULT 0,
    TransactionExcludeVAT DECIMAL(18,4) DEFAULT 0,
    TransactionExemptVAT DECIMAL(18,4) DEFAULT 0,
    ServiceCharge DECIMAL(18,4) DEFAULT 0,
    ServiceChargeVAT DECIMAL(18,4) DEFAULT 0,
    ServiceChargePercent DECIMAL(18,4) DEFAULT 0,
    VATPercent DECIMAL(18,4) DEFAULT 0,
    ReceiptPayPrice DECIMAL(18,4) DEFAULT 0,
    ReceiptSalePrice DECIMAL(18,4) DEFAULT 0,
    ReceiptDiscount DECIMAL(18,4) DEFAULT 0,
    OtherIncome DECIMAL(18,4) DEFAULT 0,
    OtherIncomeVAT DECIMAL(18,4) DEFAULT 0
);

CREATE TABLE OrderDetail (
    TransactionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0,
    OrderDetailID INT DEFAULT 0,
    ProductID INT DEFAULT 0,
    OtherFoodName VARCHAR(255) DEFAULT '',
    OtherProductGroupID INT DEFAULT 0,
    Amount DECIMAL(18,4) DEFAULT 0,
    ProductSetType INT DEFAULT 0,
    SaleMode INT DEFAULT 0,
    PromotionPriceID INT DEFAULT 0,
    PromotionNPriceID INT DEFAULT 0,
    OrderStatusID INT DEFAULT 0
);

CREATE TABLE OrderDiscountDetail (
    TransactionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0,
    OrderDetailID INT DEFAULT 0,
    TotalRetailPrice DECIMAL(18,4) DEFAULT 0,
    TotalPrice DECIMAL(18,4) DEFAULT 0,
    SalePrice DECIMAL(18,4) DEFAULT 0,
    MemberDiscount DECIMAL(18,4) DEFAULT 0,
    StaffDiscount DECIMAL(18,4) DEFAULT 0,
    CouponDiscount DECIMAL(18,4) DEFAULT 0,
    VoucherDiscount DECIMAL(18,4) DEFAULT 0,
    OtherPercentDiscount DECIMAL(18,4) DEFAULT 0,
    EachProductOtherDiscount DECIMAL(18,4) DEFAULT 0,
    PricePromotionDiscount DECIMAL(18,4) DEFAULT 0
);

CREATE TABLE OrderPromotionDiscountDetail (
    TransactionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0,
    OrderDetailID INT DEFAULT 0,
    PriceGroupID INT DEFAULT 0,
    DiscountNo INT DEFAULT 0,
    CalculateOrder INT DEFAULT 0,
    DiscountPrice DECIMAL(18,4) DEFAULT 0,
    OtherPercentDiscount DECIMAL(18,4) DEFAULT 0
);

CREATE TABLE PickTransactionDetail (
    TransactionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0,
    DocType INT DEFAULT 0,
    ReceiptYear INT DEFAULT 0,
    ReceiptMonth INT DEFAULT 0,
    ReceiptID INT DEFAULT 0
);

CREATE TABLE PayDetail (
    TransactionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0,
    PayTypeID INT DEFAULT 0,
    Amount DECIMAL(18,4) DEFAULT 0,
    SmartCardType INT DEFAULT 0,
    CreditCardType INT DEFAULT 0,
    BankName INT DEFAULT 0,
    PaidByName VARCHAR(255) DEFAULT '',
    FromCurrencyID INT DEFAULT 0,
    FromCurrencyPrice DECIMAL(18,4) DEFAULT 0,
    ExchangeRate DECIMAL(18,4) DEFAULT 0,
    MainCurrencyRatio DECIMAL(18,4) DEFAULT 0
);

CREATE TABLE PayByCreditMoney (
    SessionID INT DEFAULT 0,
    CloseComputerID INT DEFAULT 0,
    PayTypeID INT DEFAULT 0,
    CreditMoneyStatusID INT DEFAULT 0,
    PayAmount DECIMAL(18,4) DEFAULT 0
);

CREATE TABLE DepositTransaction (
    TransactionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0,
    SessionID INT DEFAULT 0,
    CloseComputerID INT DEFAULT 0,
    DepositStatusID INT DEFAULT 0,
    DepositStatus INT DEFAULT 0
);

CREATE TABLE OrderTransactionOtherIncomeDetail (
    TransactionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0,
    IncomeTypeID INT DEFAULT 0,
    IncomeStatus INT DEFAULT 0,
    Income DECIMAL(18,4) DEFAULT 0,
    IncomeVAT DECIMAL(18,4) DEFAULT 0,
    IncomeAmount DECIMAL(18,4) DEFAULT 0
);

CREATE TABLE QuestionDefineDetail (
    TransactionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0,
    QDDID INT DEFAULT 0,
    OptionID INT DEFAULT 0
);

CREATE TABLE HistoryOfChangeDetailSubmitOrder (
    TransactionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0,
    ChangeComputerID INT DEFAULT 0,
    FrontFunctionID INT DEFAULT 0,
    ChangeDateTime DATETIME NULL,
    ProductPrice DECIMAL(18,4) DEFAULT 0,
    ChangeAmount DECIMAL(18,4) DEFAULT 0
);

CREATE TABLE HistoryOfCreateTransactionFromVoidTransaction (
    TransactionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0,
    FromVoidTransactionID INT DEFAULT 0,
    FromVoidComputerID INT DEFAULT 0
);

CREATE TABLE HistoryOfPrintBillDetail (
    TransactionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0,
    FrontFunctionID INT DEFAULT 0
);

-- Redeem point transactions

CREATE TABLE RedeemPointOrderTransaction (
    TransactionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0,
    ShopID INT DEFAULT 0,
    SessionID INT DEFAULT 0,
    TransactionStatusID INT DEFAULT 0,
    DocType INT DEFAULT 0,
    ReceiptYear INT DEFAULT 0,
    ReceiptMonth INT DEFAULT 0,
    ReceiptID INT DEFAULT 0,
    TotalRedeemPoint DECIMAL(18,4) DEFAULT 0,
    PaymentAmount DECIMAL(18,4) DEFAULT 0,
    IsForPayment INT DEFAULT 0
);

CREATE TABLE RedeemPointOrderDetail (
    TransactionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0,
    OrderDetailID INT DEFAULT 0,
    RedeemID INT DEFAULT 0,
    ProductID INT DEFAULT 0,
    Amount DECIMAL(18,4) DEFAULT 0,
    IsCreateVoucherCoupon INT DEFAULT 0,
    VoucherTypeID INT DEFAULT 0,
    TypeID INT DEFAULT 0,
    PointPerUnit DECIMAL(18,4) DEFAULT 0,
    TotalPoint DECIMAL(18,4) DEFAULT 0,
    PaymentAmount DECIMAL(18,4) DEFAULT 0
);

-- Cash in / cash out

CREATE TABLE CashOutOrderTransaction (
    TransactionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0,
    ShopID INT DEFAULT 0,
    SessionID INT DEFAULT 0,
    TransactionStatusID INT DEFAULT 0,
    CashMovement INT DEFAULT 0,
    CashOutDateTime DATETIME NULL,
    TotalCashOutPrice DECIMAL(18,4) DEFAULT 0
);

CREATE TABLE CashOutOrderDetail (
    TransactionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0,
    OrderDetailID INT DEFAULT 0,
    ProductID INT DEFAULT 0,
    ProductName VARCHAR(255) DEFAULT '',
    CashOutType INT DEFAULT 0,
    OrderStatusID INT DEFAULT 0,
    CashOutPrice DECIMAL(18,4) DEFAULT 0,
    CashOutAmount DECIMAL(18,4) DEFAULT 0
);

-- TSC purse and e-coupon

CREATE TABLE TSC_PurseReloadFill (
    POS_SessionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0,
    ReloadPurseAmount DECIMAL(18,4) DEFAULT 0
);

CREATE TABLE TSC_PurseReloadCancel (
    POS_SessionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0,
    CancelPurseAmount DECIMAL(18,4) DEFAULT 0
);

CREATE TABLE TSC_BuyECoupon (
    POS_SessionID INT DEFAULT 0,
    POS_ComputerID INT DEFAULT 0,
    TotalAmount DECIMAL(18,4) DEFAULT 0
);

-- Unfinished (front) transactions; the last four are only read with Show Fields

CREATE TABLE OrderTransactionFront (
    TransactionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0,
    ShopID INT DEFAULT 0,
    SaleDate DATE NULL,
    TransactionStatusID INT DEFAULT 0,
    NoCustomer INT DEFAULT 0,
    TransactionExcludeVAT DECIMAL(18,4) DEFAULT 0,
    TransactionExemptVAT DECIMAL(18,4) DEFAULT 0,
    ServiceCharge DECIMAL(18,4) DEFAULT 0,
    ServiceChargeVAT DECIMAL(18,4) DEFAULT 0,
    OtherIncome DECIMAL(18,4) DEFAULT 0
);

CREATE TABLE OrderDetailFront (
    TransactionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0,
    OrderDetailID INT DEFAULT 0
);

CREATE TABLE OrderDetailPriceCalculateTemp (
    TransactionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0,
    OrderID INT DEFAULT 0,
    CalculatePrice DECIMAL(18,4) DEFAULT 0
);

CREATE TABLE OrderProductSetLinkDetailFront (
    TransactionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0
);

CREATE TABLE PayDetailFront (
    TransactionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0
);

CREATE TABLE PayByVoucherFront (
    TransactionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0
);

CREATE TABLE OrderTransactionOtherIncomeDetailFront (
    TransactionID INT DEFAULT 0,
    ComputerID INT DEFAULT 0,
    IncomeAmount DECIMAL(18,4) DEFAULT 0
);
