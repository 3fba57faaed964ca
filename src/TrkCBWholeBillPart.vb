Partial Public Class TrkCBWholeBill

    ''' <summary>
    ''' Hands the service on to every part.
    ''' </summary>
    Private Sub SetServiceOther()
        ' objOrderBill is not among the fifteen parts that Parts() returns, so it gets the service
        ' on its own before the loop serves the parts.
        Me.objOrderBill.SetService(G_objService)
        For Each objPart As AWSysBase.SysBaseCargo In Parts()
            objPart.SetService(G_objService)
        Next
    End Sub

    ''' <summary>
    ''' Saves every part of a newly inserted order and stores their keys in the order bill, and gives
    ''' the order its own SvcOrderOperate row, which the status steps stamp through OrderOperateID.
    ''' </summary>
    Private Sub AfterSaveNew()
        ' The loop variable is typed Object, so SaveToDB is called late-bound on each part;
        ' objTruck is skipped here because SaveToDBTMS saves it just after.
        For Each objPart As Object In Parts()
            If objPart IsNot objTruck Then objPart.SaveToDB()
        Next
        Me.objTruck.SaveToDBTMS()
        ' The keys are read only after every part has been saved above, so the order bill picks up
        ' the keys that the parts hold after their saves.
        Me.objOrderBill.OrderCargoNameID = Me.objCargoName.OrderCargoNameID
        Me.objOrderBill.OrderCustomID = Me.objCustom.OrderCustomID
        Me.objOrderBill.OrderCustomerID = Me.objCustomer.OrderCustomerID
        Me.objOrderBill.OrderQuantityID = Me.objQuantity.OrderQuantityID
        ' OrderSubQtyID takes objSubQty's OrderQuantityID, the same key property that objQuantity
        ' supplies for OrderQuantityID.
        Me.objOrderBill.OrderSubQtyID = Me.objSubQty.OrderQuantityID
        Me.objOrderBill.OrderProfitID = Me.objProfit.OrderProfitID
        Me.objOrderBill.OrderShipperID = Me.objShipper.OrderShipperID
        Me.objOrderBill.OrderAirID = Me.objAir.OrderAirID
        Me.objOrderBill.OrderSeaID = Me.objSea.OrderSeaID
        Me.objOrderBill.OrderPortID = Me.objPort.OrderPortID
        Me.objOrderBill.OrderDangerID = Me.objDanger.OrderDangerID
        Me.objOrderBill.OrderStockID = Me.objStock.OrderStockID
        Me.objOrderBill.OrderDisVslvoyageID = Me.objDisVslvoyage.OrderDisVslvoyageID
        Me.objOrderBill.HBillID = Me.objHBill.HBillID
        Me.objOrderBill.TruckBillID = Me.objTruck.TruckBillID
        ' The order bill is saved last, once it holds every part key.
        Me.objOrderBill.SaveToDB(-1)
        ' The SvcOrderOperate row is inserted with default values and then linked by a direct
        ' update, which needs the OrderBillID from the save above.
        Dim lOperateID As Integer = G_objService.DB_GetInsertID("Insert Into SvcOrderOperate Default Values", False)
        G_objService.DB_ExecUpdateSQL("Update SvcOrderBill Set OrderOperateID=@p0 Where OrderBillID=@p1", False, New Object() {lOperateID, Me.objOrderBill.OrderBillID})
    End Sub

    ''' <summary>
    ''' The array order sets the order in which AfterSaveNew saves the parts and SetServiceOther
    ''' serves them.
    ''' </summary>
    Private Function Parts() As AWSysBase.SysBaseCargo()
        Return New AWSysBase.SysBaseCargo() {objCargoName, objCustom, objCustomer, objQuantity, objSubQty, objProfit, objShipper,
            objAir, objSea, objPort, objDanger, objStock, objDisVslvoyage, objHBill, objTruck}
    End Function

End Class
