''' <summary>
''' The system's constants. Several names stand for one code where the project's files use them for
''' the same meaning; these values are stored as numbers and must not be renumbered.
''' </summary>
Public Class SysConst
    Public Enum SysObjStatusConstants
        SYS_OBJ_STATUS_NEW = 0
        ObjStatusNew = 0
        ObjStatus_AddNew = 0
        SS_NewObj = 0
        G_Const_Add = 0
        OBJ_UNLOAD = 0
        新增未存 = 0
        SYS_OBJ_STATUS_CLEAN = 1
        正常 = 1
        SYS_OBJ_STATUS_DIRTY = 2
        更新未存 = 2
        删除未存 = 3
        SYS_OBJ_STATUS_RESERVED1 = 4
    End Enum

    ''' <summary>Constant types of CO_ConvertToString.</summary>
    Public Enum AllConstants
        TMSCarBillStatus = 8000000
        SystemValues = 8000001
        ALL_CONSTANT_PAY_MODE = 8000002
    End Enum

    ''' <summary>Login values of LG_GetParaStr.</summary>
    Public Enum LGParaType
        DepNo = 100
        PerNo = 101
        SecNo = 102
        LocSiteNo = 112
    End Enum

    Public Enum LG_ParaCList
        PersonNo = 101
    End Enum

    Public Enum LG_ParaIDConstants
        LG_Para_DefaultUserNo = 101
        LG_Para_DefaultWareHouseNo = 113
    End Enum

    Public Enum SysSvrConstants
        SS_LoginName = 101
    End Enum

    Public Enum ParaDefConstants
        DepartmentNo = 100
        PersonNo = 101
    End Enum

    ''' <summary>Flow types of FL_GenerateFlowNo.</summary>
    Public Enum LG_FlowType
        TruckBill = 1201
    End Enum

    ''' <summary>System values of DB_GetSystemValue.</summary>
    Public Enum AllSysSettingsParaIDConstents
        Sys_CustomerWaitPickSiteNo = 26000
        Sys_CustomerWaitDeliverySiteNo = 26001
    End Enum

    Public Enum SystemConstValue
        IdxTrkStkSendDefault = 26010
        IdxTrkStkRecvDefault = 26011
    End Enum

    ''' <summary>TrkStock.StockSiteType; TMSStockSiteType names the same column.</summary>
    Public Enum TrkStockSiteTypeConstants
        TypePreSend = 10
        TypeRecv = 13
    End Enum

    Public Enum TMSStockSiteType
        Dept = 11
        CrossDoor = 12
    End Enum

    Public Enum TMSCarBillType
        Truck = 0
        AirFlight = 3
    End Enum

    Public Enum TMSTransBillType
        TransFromStock = 0
        RecTruck = 1
        TransToTruck = 2
        OrderReturn = 3
    End Enum

    ''' <summary>StockDtlInOutType: 0 in, 1 out.</summary>
    Public Enum TMSStockDtlType
        OutStock = 1
    End Enum

    ''' <summary>StockCvtFlag: 0 for a detail that no type conversion wrote.</summary>
    Public Enum TMSStockCvtFlag
        CvtNo = 0
    End Enum

    Public Enum TMSTraceFromMode
        cst_TraceFromDepart = 1
    End Enum
End Class
