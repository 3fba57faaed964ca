' Groups the integer code enums for order, vehicle bill and goods bill progress and for bill and
' site kinds. Values are plain integers, and most progress codes step by five, leaving gaps where
' new states can go between existing ones.
Imports ADODB
Imports AWSysBase
Public Class SysConst
    ''' <summary>
    ''' 托运单有效标准状态；在业务接单已生成，但未生成调度流程的状态是无效状态；
    ''' 销售订单有效标准状态；业务接单提交后的状态
    ''' 采购单有效标准状态；管理员已完成采购后的状态
    ''' </summary>
    Public Enum TMSOrderStatus
        ''' <summary>保存未提交</summary>
        OrderAcptInit = 0
        ''' <summary>已接单</summary>
        OrderAcptCommit = 5
        ''' <summary>货物已装车</summary>
        OrderPickStowage = 10
        ''' <summary>货物已起运</summary>
        OrderPickDepart = 15
        ''' <summary>货物已到达</summary>
        OrderPickArri = 20
        ''' <summary>货物已装车</summary>
        OrderPickLoad = 25
        ''' <summary>已装车完成</summary>
        OrderPickOver = 30
        ''' <summary>到达中转仓库</summary>
        OrderPickStkIn = 40
        ''' <summary>提货车辆已到达，准备卸货</summary>
        OrderLongStowage = 45
        ''' <summary>货物已起运</summary>
        OrderLongDepart = 50
        ''' <summary>货物已到达目的地仓库</summary>
        OrderTransArri = 55
        ''' <summary>未创建配送调度单</summary>
        OrderTransStowage = 60
        ''' <summary>已创建配送调度单</summary>
        OrderTransDepart = 65
        ''' <summary>已创建配送调度单</summary>
        OrderLongArriPart = 74
        ''' <summary>提货车辆已到达目的仓库</summary>
        OrderLongArriAll = 75
        ''' <summary>
        ''' Has no description; it sits between full arrival at the destination warehouse (75) and
        ''' stowage for delivery (85).
        ''' </summary>
        OrderSendStkIn = 80
        ''' <summary>货物已配载</summary>
        OrderSendStowage = 85
        ''' <summary>配送车辆起运到客户</summary>
        OrderSendDepart = 90
        ''' <summary>配送车辆到达客户目的地</summary>
        OrderSendArri = 95
        ''' <summary>配送车辆卸货开始</summary>
        OrderSendUnload = 100
        ''' <summary>配送车辆卸货结束</summary>
        OrderSendUnloadOver = 105
        ''' <summary>部分确认签收</summary>
        OrderSendSignPart = 199
        ''' <summary>确认签收</summary>
        OrderSendSignAll = 200
        ''' <summary>
        ''' These undocumented end states fall after full sign-off (200) and before complete finish
        ''' (215). Partial and full pairs such as 74/75 and 199/200 put the partial state one below
        ''' the full one.
        ''' </summary>
        OrderEndBiz = 205
        OrderEndFin = 210
        ''' <summary>订单完全完成</summary>
        OrderEndOver = 215
        ''' <summary>订单作废</summary>
        OrderEndCancel = 300

    End Enum

    ''' <summary>
    ''' 车辆运输单状态
    ''' </summary>
    Public Enum TMSCarBillStatus

        ''' <summary>未装车</summary>
        CarInit = 0
        ''' <summary>已配载</summary>
        CarStowage = 5
        ''' <summary>已准备装车</summary>
        CarReady = 10
        ''' <summary>开始装车</summary>
        CarBeginLoad = 30
        ''' <summary>完成装车</summary>
        CarEndLoad = 20
        ''' <summary>已完成出门单</summary>
        CarVerify = 25
        ''' <summary>已起运</summary>
        CarDepart = 35
        ''' <summary>在途</summary>
        CarInTransit = 50
        ''' <summary>
        ''' These undocumented states rank after in transit (50) and before unloading (90).
        ''' Declaration order is not numeric order in this enum: begin loading is 30 while end
        ''' loading is 20 and gate verification 25, so a numeric comparison places begin loading
        ''' after both.
        ''' </summary>
        CarTransit = 80
        CarArrive = 85
        ''' <summary>卸货</summary>
        CarUnload = 90
        ''' <summary>
        ''' Sign-off uses 200, and completion uses 215, the same numbers as OrderSendSignAll and
        ''' OrderEndOver in TMSOrderStatus.
        ''' </summary>
        CarSendSign = 200
        ''' <summary>完成</summary>
        CarOver = 215
        ''' <summary>作废</summary>
        CarCancel = 220
    End Enum
    ''' <summary>
    ''' 货物运单状态
    ''' </summary>
    Public Enum TMSTransBillStatus
        ''' <summary>未提货</summary>
        StatusInit = 0
        ''' <summary>已经提货起运</summary>
        StatusDepart = 1
        ''' <summary>部分到货，未全部到达</summary>
        StatusUnloadPart = 2
        ''' <summary>已经全部到货</summary>
        StatusUnloadAll = 3
    End Enum
    ''' <summary>
    ''' The value 2 stands for both route kinds together, not for a third kind of bill.
    ''' </summary>
    Public Enum SysCarBillType
        ''' <summary>
        ''' 干线运单
        ''' </summary>
        CarBillCountry = 0
        ''' <summary>
        ''' 短倒运单
        ''' </summary>
        CarBillCity = 1
        ''' <summary>
        ''' 干线运单、短倒运单
        ''' </summary>
        CarBillBoth = 2
    End Enum
    ''' <summary>
    ''' 站点类型,与数据库字段一致
    ''' </summary>
    Public Enum TMSSiteType
        ''' <summary>提货站点</summary>
        SiteSource = 10
        ''' <summary>目的站点</summary>
        SiteDest = 11
        ''' <summary>移动开始站点</summary>
        SiteMoveStart = 0
        ''' <summary>移动结束站点</summary>
        SiteMoveEnd = 1
        ''' <summary>移动途经站点</summary>
        SiteMoveTrans = 2

    End Enum
    ''' <summary>
    ''' Two fixed codes with no sequence between them: 182 for the order and 800 for the vehicle
    ''' bill.
    ''' </summary>
    Public Enum SysOBLInnerType
        OrderTMSOrder = 182
        OrderTMSCarBill = 800
    End Enum
End Class
