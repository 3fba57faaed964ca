' Subclasses AWSvcMain.SvcTruckConBill without adding or changing any member.
Imports ADODB
Imports AWSysBase
Imports AWTruckBase
Public Class SvcTruckConBill
    Inherits AWSvcMain.SvcTruckConBill

End Class
