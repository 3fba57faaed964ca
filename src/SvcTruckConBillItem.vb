' Subclasses AWSvcMain.SvcTruckConBillItem without adding or changing any member.
Imports ADODB
Imports AWSysBase
Imports AWTruckBase

Public Class SvcTruckConBillItem
    Inherits AWSvcMain.SvcTruckConBillItem

End Class
