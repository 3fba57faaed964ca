' Exposes the AWTruckBase TsMatContainer here unchanged, adding no members of its own.
Imports Fennoza.AWSysBase

Public Class TsMatContainer
    Inherits Fennoza.AWTruckBase.TsMatContainer

End Class
