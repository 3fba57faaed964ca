''' <summary>The codes of the order classes, imported as a type by the project's TrkOrderBill.</summary>
Public Class SvcCbMain
    ''' <summary>Flow-number ids of FL_GenerateFlowNo.</summary>
    Public Enum SvcClassTypeConstants
        TypeTrkOrderBill = 1301
    End Enum

    ''' <summary>SvcOrderBill.WholePartType.</summary>
    Public Enum SvcWholePartTypeConstants
        TypeWhole = 1
    End Enum

    ''' <summary>SvcOrderBill.AirSeaType.</summary>
    Public Enum SvcAirSeaTypeConstants
        TypeTruck = 3
    End Enum

    ''' <summary>The share type of FunMakeFee.LoadFromFMSFeeGroup.</summary>
    Public Enum SvcTabShareTypeConstants
        Undefined = 0
    End Enum

    ''' <summary>SvcAccount.InnerType; a car-bill share uses 100.</summary>
    Public Enum SvcFeeInnerTypeConstants
        PartItself = 1
    End Enum

    ''' <summary>The unit a fee template row is priced by: 1 pieces, 2 weight, 3 volume, Stock days in stock.</summary>
    Public Enum SvcUnitTypeConstants
        Undefined = 0
        Stock = 4
    End Enum

    ''' <summary>The node number n of the OrderNode{n} columns.</summary>
    Public Enum SvcNodeTypeConstants
        CreateOrModify = 1
    End Enum

    ''' <summary>TrkTrace.TraceFromType; the same code as SysConst.TMSTraceFromMode.cst_TraceFromDepart.</summary>
    Public Enum SvcTraceFromTypeConstants
        FromSystem = 1
    End Enum
End Class
