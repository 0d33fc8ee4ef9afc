' Stand-in for the maker's POSLanguage library: text IDs of the session form (form 27) in the language file.
Namespace POSLanguage
    Public Enum LanguageEnum
        DiscountType = 153
        OtherDiscount = 154
        TotalDiscount = 155
        SummaryStockOnlyPage = 156
        OtherTotal = 157
        CurrencyDetail = 158
        NotSpecified = 159
        SummaryCreditByType = 160
    End Enum
End Namespace
