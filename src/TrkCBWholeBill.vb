' Treats one order bill and its fifteen companion service objects as a single unit that is loaded,
' cleared, status-checked and saved together. The master bill is loaded first by key, and its ID
' fields then choose which record each companion loads. The aggregate ObjStatus comes from the
' master's status and every companion's status, and its setter pushes one status down to all of
' them. SetService has to succeed before LoadFromDB or SetDefaultNew, because both of them work
' through G_objService.
Option Strict Off
Option Explicit On
Partial Public Class TrkCBWholeBill
    Inherits AWSysBase.SysBaseCargo

    ''' <summary>
    ''' Master record of the bundle. Its ID fields, such as OrderCargoNameID, OrderSubQtyID, HBillID
    ''' and TruckBillID, decide which record each companion loads, and its NEW status overrides the
    ''' aggregate ObjStatus.
    ''' </summary>
    Private objOrderBill As AWSvcMain.SvcOrderBill
    Private objCargoName As AWSvcMain.SvcOrderCargoName
    Private objCustom As AWSvcMain.SvcOrderCustom
    Private objCustomer As AWSvcMain.SvcOrderCustomer
    Private objQuantity As AWSvcMain.SvcOrderQuantity
    ''' <summary>
    ''' This is a second instance of the quantity type. It is loaded from OrderSubQtyID rather than
    ''' OrderQuantityID, so it holds a separate record from objQuantity.
    ''' </summary>
    Private objSubQty As AWSvcMain.SvcOrderQuantity
    Private objProfit As AWSvcMain.SvcOrderProfit
    Private objShipper As AWSvcMain.SvcOrderShipper
    Private objAir As AWSvcMain.SvcOrderAir
    Private objSea As AWSvcMain.SvcOrderSea
    Private objPort As AWSvcMain.SvcOrderPort
    Private objDanger As AWSvcMain.SvcOrderDanger
    Private objStock As AWSvcMain.SvcOrderStock
    Private objDisVslvoyage As AWSvcMain.SvcDisVslvoyage
    Private objHBill As AWSvcMain.SvcHBill
    Private objTruck As AWSvcMain.SvcTruckBill

    ''' <summary>
    ''' Accumulates error text. The load paths append to it rather than replace it, so earlier
    ''' messages stay until a caller resets ErrorMessage.
    ''' </summary>
    Private strErrorMsg As String

    Public ReadOnly Property Obj_OrderBill() As AWSvcMain.SvcOrderBill
        Get
            Obj_OrderBill = objOrderBill
        End Get
    End Property

    Public ReadOnly Property Obj_CargoName() As AWSvcMain.SvcOrderCargoName
        Get
            Obj_CargoName = objCargoName
        End Get
    End Property

    Public ReadOnly Property Obj_Custom() As AWSvcMain.SvcOrderCustom
        Get
            Obj_Custom = objCustom
        End Get
    End Property

    Public ReadOnly Property Obj_Customer() As AWSvcMain.SvcOrderCustomer
        Get
            Obj_Customer = objCustomer
        End Get
    End Property

    Public ReadOnly Property Obj_Quantity() As AWSvcMain.SvcOrderQuantity
        Get
            Obj_Quantity = objQuantity
        End Get
    End Property

    Public ReadOnly Property Obj_SubQty() As AWSvcMain.SvcOrderQuantity
        Get
            Obj_SubQty = objSubQty
        End Get
    End Property

    Public ReadOnly Property Obj_Profit() As AWSvcMain.SvcOrderProfit
        Get
            Obj_Profit = objProfit
        End Get
    End Property

    Public ReadOnly Property Obj_Shipper() As AWSvcMain.SvcOrderShipper
        Get
            Obj_Shipper = objShipper
        End Get
    End Property

    Public ReadOnly Property Obj_Air() As AWSvcMain.SvcOrderAir
        Get
            Obj_Air = objAir
        End Get
    End Property

    Public ReadOnly Property Obj_Sea() As AWSvcMain.SvcOrderSea
        Get
            Obj_Sea = objSea
        End Get
    End Property

    Public ReadOnly Property Obj_Port() As AWSvcMain.SvcOrderPort
        Get
            Obj_Port = objPort
        End Get
    End Property

    Public ReadOnly Property Obj_Danger() As AWSvcMain.SvcOrderDanger
        Get
            Obj_Danger = objDanger
        End Get
    End Property

    Public ReadOnly Property Obj_Stock() As AWSvcMain.SvcOrderStock
        Get
            Obj_Stock = objStock
        End Get
    End Property

    Public ReadOnly Property Obj_DisVslvoyage() As AWSvcMain.SvcDisVslvoyage
        Get
            Obj_DisVslvoyage = objDisVslvoyage
        End Get
    End Property

    Public ReadOnly Property Obj_HBill() As AWSvcMain.SvcHBill
        Get
            Obj_HBill = objHBill
        End Get
    End Property

    Public ReadOnly Property Obj_Truck() As AWSvcMain.SvcTruckBill
        Get
            Obj_Truck = objTruck
        End Get
    End Property

    ''' <summary>
    ''' While the master is NEW, the bundle reports NEW whatever state the children are in.
    ''' Otherwise the result is DIRTY if any one of the sixteen objects is DIRTY, and CLEAN if none
    ''' is. For example, a CLEAN master with objTruck DIRTY gives DIRTY, and a child that is NEW but
    ''' not DIRTY counts as clean here.
    ''' </summary>
    Public Property ObjStatus() As AWSysBase.SysConst.SysObjStatusConstants
        Get
            If Me.objOrderBill.ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW Then
                ObjStatus = Me.objOrderBill.ObjStatus
            Else
                Dim bHas As Boolean
                bHas = False
                If Me.objOrderBill.ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_DIRTY Then bHas = True
                If Me.objCargoName.ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_DIRTY Then bHas = True
                If Me.objCustom.ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_DIRTY Then bHas = True
                If Me.objCustomer.ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_DIRTY Then bHas = True
                If Me.objQuantity.ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_DIRTY Then bHas = True
                If Me.objSubQty.ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_DIRTY Then bHas = True
                If Me.objProfit.ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_DIRTY Then bHas = True
                If Me.objShipper.ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_DIRTY Then bHas = True
                If Me.objAir.ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_DIRTY Then bHas = True
                If Me.objSea.ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_DIRTY Then bHas = True
                If Me.objPort.ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_DIRTY Then bHas = True
                If Me.objDanger.ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_DIRTY Then bHas = True
                If Me.objStock.ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_DIRTY Then bHas = True
                If Me.objDisVslvoyage.ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_DIRTY Then bHas = True
                If Me.objHBill.ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_DIRTY Then bHas = True
                If Me.objTruck.ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_DIRTY Then bHas = True
                If bHas Then
                    ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_DIRTY
                Else
                    ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
                End If
            End If
        End Get
        Set(ByVal value As AWSysBase.SysConst.SysObjStatusConstants)
            ' The change test looks only at the master. If the master already holds value, nothing
            ' is pushed down and children with a different status keep it; otherwise every
            ' contained object is forced to value.
            If Me.objOrderBill.ObjStatus <> value Then
                Me.objOrderBill.ObjStatus = value
                Me.objCargoName.ObjStatus = value
                Me.objCustom.ObjStatus = value
                Me.objCustomer.ObjStatus = value
                Me.objQuantity.ObjStatus = value
                Me.objSubQty.ObjStatus = value
                Me.objProfit.ObjStatus = value
                Me.objShipper.ObjStatus = value
                Me.objAir.ObjStatus = value
                Me.objSea.ObjStatus = value
                Me.objPort.ObjStatus = value
                Me.objDanger.ObjStatus = value
                Me.objStock.ObjStatus = value
                Me.objDisVslvoyage.ObjStatus = value
                Me.objHBill.ObjStatus = value
                Me.objTruck.ObjStatus = value
            End If
        End Set
    End Property

    Public Property ErrorMessage() As String
        Get
            ErrorMessage = strErrorMsg
        End Get
        Set(ByVal value As String)
            strErrorMsg = value
        End Set
    End Property

    ''' <summary>
    ''' All sixteen objects are created before ClearData runs, because ClearData calls into each of
    ''' them.
    ''' </summary>
    Public Sub New()
        Me.objOrderBill = New AWSvcMain.SvcOrderBill()
        Me.objCargoName = New AWSvcMain.SvcOrderCargoName()
        Me.objCustom = New AWSvcMain.SvcOrderCustom()
        Me.objCustomer = New AWSvcMain.SvcOrderCustomer()
        Me.objQuantity = New AWSvcMain.SvcOrderQuantity()
        Me.objSubQty = New AWSvcMain.SvcOrderQuantity()
        Me.objProfit = New AWSvcMain.SvcOrderProfit()
        Me.objShipper = New AWSvcMain.SvcOrderShipper()
        Me.objAir = New AWSvcMain.SvcOrderAir()
        Me.objSea = New AWSvcMain.SvcOrderSea()
        Me.objPort = New AWSvcMain.SvcOrderPort()
        Me.objDanger = New AWSvcMain.SvcOrderDanger()
        Me.objStock = New AWSvcMain.SvcOrderStock()
        Me.objDisVslvoyage = New AWSvcMain.SvcDisVslvoyage()
        Me.objHBill = New AWSvcMain.SvcHBill()
        Me.objTruck = New AWSvcMain.SvcTruckBill()
        Me.ClearData()

    End Sub

    ''' <summary>
    ''' The server is stored and SetServiceOther is called only when the server reports a live
    ''' connection. A disconnected server leaves G_objService as it was, and the method returns
    ''' False.
    ''' </summary>
    Public Function SetService(ByRef objSvc As AWSysBase.SysServer) As Boolean
        If objSvc.DB_IsConnect Then
            G_objService = objSvc
            SetServiceOther()
            SetService = True
        Else
            SetService = False
        End If
    End Function

    ''' <summary>
    ''' A negative key returns False without touching data or error text. Any other failure clears
    ''' all sixteen objects and appends the runtime error text to ErrorMessage.
    ''' </summary>
    Public Function LoadFromDB(ByVal lOrderBillKey As Integer) As Boolean
        On Error GoTo L1

        If lOrderBillKey < 0 Then LoadFromDB = False : Exit Function

        LoadFromDB = False

        If G_objService.DB_IsConnect Then
            ' A False result from LoadDataFromDB jumps to the same cleanup as a raised error, so a
            ' partly loaded bundle is cleared rather than kept.
            If LoadDataFromDB(lOrderBillKey) Then LoadFromDB = True Else GoTo L1
        Else
            ErrorMessage = "没有数据库联结!"
            GoTo L1
        End If
        Exit Function
L1:
        ClearData()
        ErrorMessage = ErrorMessage & ErrorToString()
        LoadFromDB = False
    End Function

    '保存数据
    Public Function SaveToDB() As Boolean
        ' Only a NEW master is written, with -1 as its key argument. In any other status no save
        ' call is made and True is returned; this method itself issues no save for the companions,
        ' and AfterSaveNew is its only further step.
        If Me.objOrderBill.ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW Then
            If Me.objOrderBill.SaveToDB(-1) Then
                ' The master's SalesNo is copied into the house bill only when three things hold:
                ' a house bill is linked (HBillID > 0), the master has a sales number, and the
                ' house bill's own BLSalesNo is still empty. An existing BLSalesNo is therefore
                ' kept.
                If Me.objOrderBill.HBillID > 0 And Me.objOrderBill.SalesNo.Length > 0 And Me.objHBill.BLSalesNo.Length = 0 Then Me.objHBill.BLSalesNo = Me.objOrderBill.SalesNo
                Me.AfterSaveNew()
                SaveToDB = True
            Else
                ' On failure the master's message replaces this bundle's error text rather than
                ' being appended to it.
                Me.strErrorMsg = Me.objOrderBill.ErrorMessage
                SaveToDB = False
                Exit Function
            End If
        End If
        SaveToDB = True
    End Function

    '装载单票数据库数据
    Private Function LoadDataFromDB(ByVal lOrderBillKey As Integer) As Boolean
        On Error GoTo L0

        LoadDataFromDB = False

        If Me.objOrderBill.LoadFromDB(lOrderBillKey) Then

            Me.objCargoName.LoadFromDB(Me.objOrderBill.OrderCargoNameID)
            Me.objCustom.LoadFromDB(Me.objOrderBill.OrderCustomID)
            Me.objCustomer.LoadFromDB(Me.objOrderBill.OrderCustomerID)
            Me.objQuantity.LoadFromDB(Me.objOrderBill.OrderQuantityID)
            Me.objSubQty.LoadFromDB(Me.objOrderBill.OrderSubQtyID)
            Me.objProfit.LoadFromDB(Me.objOrderBill.OrderProfitID)
            Me.objShipper.LoadFromDB(Me.objOrderBill.OrderShipperID)
            Me.objPort.LoadFromDB(Me.objOrderBill.OrderPortID)
            Me.objDanger.LoadFromDB(Me.objOrderBill.OrderDangerID)
            Me.objStock.LoadFromDB(Me.objOrderBill.OrderStockID)
            Me.objDisVslvoyage.LoadFromDB(Me.objOrderBill.OrderDisVslvoyageID)
            Me.objSea.LoadFromDB(Me.objOrderBill.OrderSeaID)
            Me.objAir.LoadFromDB(Me.objOrderBill.OrderAirID)
            objHBill.LoadFromDB(objOrderBill.HBillID)
            objTruck.LoadFromDB(objOrderBill.TruckBillID)

            ' After the direct load above, the house bill is loaded again when HBillID is
            ' positive. When HBillID is zero or negative, the house bill is cleared instead.
            If Me.objOrderBill.HBillID > 0 Then
                Me.objHBill.LoadFromDB(Me.objOrderBill.HBillID)
            Else
                Me.objHBill.ClearData(False)
            End If


            LoadDataFromDB = True
        Else
            Exit Function
        End If
        Exit Function
L0:
        ' Raised errors append their text here. LoadFromDB then clears the bundle and appends
        ' again.
        Me.strErrorMsg = Me.strErrorMsg & ErrorToString()
        LoadDataFromDB = False
    End Function

    ''' <summary>
    ''' Resets every contained object with ClearData(False). The constructor calls it, and so does
    ''' every failed LoadFromDB.
    ''' </summary>
    Public Sub ClearData()
        Me.objOrderBill.ClearData(False)
        Me.objCargoName.ClearData(False)
        Me.objCustom.ClearData(False)
        Me.objCustomer.ClearData(False)
        Me.objQuantity.ClearData(False)
        Me.objSubQty.ClearData(False)
        Me.objProfit.ClearData(False)
        Me.objShipper.ClearData(False)
        Me.objAir.ClearData(False)
        Me.objSea.ClearData(False)
        Me.objPort.ClearData(False)
        Me.objDanger.ClearData(False)
        Me.objStock.ClearData(False)
        Me.objDisVslvoyage.ClearData(False)
        Me.objHBill.ClearData(False)
        Me.objTruck.ClearData(False)
    End Sub

    ''' <summary>
    ''' Needs G_objService to be set already. It fills the stock note and house-bill note from the
    ''' system values under keys 6120 and 6110. The pay-mode display name is derived from the
    ''' master's current MstPayModeType through the pay-mode constant converter.
    ''' </summary>
    Public Sub SetDefaultNew(ByVal lDefType As Integer)

        Me.objStock.StockNote = G_objService.DB_GetSystemValue(6120)

        Me.objHBill.HBillNote = G_objService.DB_GetSystemValue(6110)

        Me.objOrderBill.MstPayModeName = Me.G_objService.CO_ConvertToString(AWSysBase.SysConst.AllConstants.ALL_CONSTANT_PAY_MODE, Me.objOrderBill.MstPayModeType)

    End Sub

End Class
