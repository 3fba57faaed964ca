''' <summary>An item of a truck-bill line; the project's class of that name adds nothing.</summary>
Public Class SvcTruckConBillItem
    Inherits AWSysBase.SysBaseCargo
End Class
