''' <summary>A line of a truck bill (table SvcTruckConBill); the project's class of that name adds nothing.</summary>
Public Class SvcTruckConBill
    Inherits AWSysBase.SysBaseCargo
End Class
