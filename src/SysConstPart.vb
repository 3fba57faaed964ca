''' <summary>
''' The second part of SysConst: the system's constants come in from Fennoza.AWSysBase.SysConst, and
''' AllConstants here holds the project's own flow and display ids.
''' </summary>
Partial Public Class SysConst
    Inherits Global.Fennoza.AWSysBase.SysConst

    Public Shadows Class AllConstants
        ''' <summary>Constant type of the stock item types' display names.</summary>
        Public Const CONST_TRK_STOCKITEMTYPE As Integer = 8000003

        ''' <summary>Flow types of FL_GenerateFlowNo.</summary>
        Public Enum AllFlowConstants
            FlowTrkCarBillCode = 1300
            CarBillBarCode = 1304
        End Enum

        ''' <summary>Constant types of CO_ConvertToString.</summary>
        Public Enum AllDisplayConstants
            TMSCarBillStatus = 8000000
        End Enum
    End Class
End Class
