''' <summary>
''' Holds a session's cash-drawer figures for one computer as public Decimal fields with no logic;
''' ComputerName starts as an empty string and every amount starts at zero.
''' </summary>
Friend Class CashInDrawerInSession_Data
    Public ComputerName As String = ""
    Public OpenAmount As Decimal
    Public CloseAmount As Decimal
    Public PayByCash As Decimal
    Public CashFromDeposit As Decimal
    Public CashFromCreditMoney As Decimal
    Public CashInOutAmount As Decimal
    Public CashInAmount As Decimal
    Public CashOutAmount As Decimal
    Public ShortOverAmount As Decimal
    Public TotalCashInDrawer As Decimal
End Class
