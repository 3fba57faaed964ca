''' <summary>One priced row of a fee template, as FunMakeFee.LoadFromFMSFeeGroup makes it.</summary>
Public Class PriceFeeItem
    Public Property FeeObjectNo As String = ""
    Public Property FeeTypeNo As String = ""
    Public Property UnitPrice As Decimal
    Public Property Unit As Decimal
    Public Property FeeAmount As Decimal
    Public Property CurrencyType As Integer
    Public Property AccountType As Integer
    Public Property FeeNote As String = ""
    Public Property FeePayType As Integer
    Public Property ClassNo As String = ""
    ''' <summary>Tax rate per mille, e.g. 1060.</summary>
    Public Property TaxAmount As Decimal
    Public Property UnitType As Integer
    Public Property CreditDebitType As Integer
    Public Property ProfitCenterNo As String = ""
    Public Property StkFromDayCount As Decimal
    Public Property StkToDayCount As Decimal
End Class
