Imports Fennoza.AWSysBase

' The bases of project classes that add nothing and whose members nothing calls: each needs only
' to exist and to inherit SysBaseCargo.

''' <summary>Base of the project's TrkCarVerify (a car bill's verify rows).</summary>
Public Class TrkCarVerify
    Inherits SysBaseCargo
End Class

''' <summary>Base of the project's TrkCargoBarCode (bar codes of a cargo item).</summary>
Public Class TrkCargoBarCode
    Inherits SysBaseCargo
End Class

''' <summary>Base of the project's TrkScore.</summary>
Public Class TrkScore
    Inherits SysBaseCargo
End Class

''' <summary>Base of the project's TrkStockBarCode.</summary>
Public Class TrkStockBarCode
    Inherits SysBaseCargo
End Class

''' <summary>Base of the project's TsMatContainer.</summary>
Public Class TsMatContainer
    Inherits SysBaseCargo
End Class
