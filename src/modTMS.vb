''' <summary>Look-ups and the car bill of an order, shared by the TMS classes.</summary>
Public Module modTMS
    ''' <summary>The car bill of a trans item; -1 when there is none.</summary>
    Public Function SubGetTransItemCarBillID(ByVal objSvc As AWSysBase.SysServer, ByVal lTrkTransItemID As Integer) As Integer
        Dim rs As ADODB.Recordset = objSvc.DB_ExecSelectSQL("Select TrkTransBill.TrkCarBillID From TrkTransItem,TrkTransBill Where TrkTransItem.TrkTransBillID=TrkTransBill.TrkTransBillID And TrkTransItem.TrkTransItemID=@p0", False, New Object() {lTrkTransItemID})
        If rs.EOF Then Return -1
        Return objSvc.SB_MyVal(rs.Fields(0).Value)
    End Function

    ''' <summary>The order of a stock item; -1 when there is none.</summary>
    Public Function SubGetStockItemOBLID(ByVal objSvc As AWSysBase.SysServer, ByVal lTrkStockItemID As Integer) As Integer
        Dim rs As ADODB.Recordset = objSvc.DB_ExecSelectSQL("Select TrkStock.OrderBillID From TrkStockItem,TrkStock Where TrkStockItem.TrkStockID=TrkStock.TrkStockID And TrkStockItem.TrkStockItemID=@p0", False, New Object() {lTrkStockItemID})
        If rs.EOF Then Return -1
        Return objSvc.SB_MyVal(rs.Fields(0).Value)
    End Function

    ''' <summary>A new car bill saved for an order and car-bill type; its ID, below 1 on failure.</summary>
    Public Function SubMakeCarBillFromOBL(ByVal objSvc As AWSysBase.SysServer, ByVal lOrderBillID As Integer, ByVal lCarBillType As Integer) As Integer
        Dim objCarBill As New TrkCarBill
        objCarBill.SetService(objSvc)
        objCarBill.OrderBillID = lOrderBillID
        objCarBill.CarBillType = lCarBillType
        If objCarBill.SaveToDB() = False Then Return -1
        Return objCarBill.TrkCarBillID
    End Function
End Module
