' Inherits the base TrkScore type unchanged, adding no members.
Imports ADODB
Imports Fennoza.AWSysBase
Imports Fennoza.AWTruckBase
Public Class TrkScore
    Inherits Fennoza.AWTruckBase.TrkScore

End Class
