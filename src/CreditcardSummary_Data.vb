''' <summary>
''' Summary totals for one credit card type.
''' </summary>
Class CreditcardSummary_Data
    Public CreditCardType As Integer        ' Credit card's type
    Public CreditCardTypeName As String     ' Credit card type's name
    ''' <summary>
    ''' Whole numbers only, unlike the Decimal TotalPrice.
    ''' </summary>
    Public TotalAmount As Integer           ' Total amount
    Public TotalPrice As Decimal            ' Total price
End Class
