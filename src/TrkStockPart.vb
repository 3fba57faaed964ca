Partial Public Class TrkStock

    ''' <summary>
    ''' Rebuilds the stock's in and out quantities from its stock items. An ID below 1 does nothing.
    ''' </summary>
    Public Sub MakeTotal(ByVal lMyTrkStockID As Integer)
        If lMyTrkStockID < 1 Then Exit Sub
        G_objService.DB_ExecUpdateSQL("Update TrkStock Set StockInQty=(Select ISNULL(SUM(StockItemInQty),0) From TrkStockItem Where TrkStockItem.TrkStockID=@p0)," _
            & "StockOutQty=(Select ISNULL(SUM(StockItemOutQty),0) From TrkStockItem Where TrkStockItem.TrkStockID=@p0) Where TrkStockID=@p0", False, New Object() {lMyTrkStockID})
    End Sub

    ''' <summary>
    ''' Takes an amount out of a stock item with an out-detail and books it in at another site and
    ''' type, with that out-detail as its source, so SubMakeStkInStockDetailSeftCancel undoes both.
    ''' </summary>
    Public Function SubMakeStkOutStockItemSeft(ByVal lMyTrkStockItemID As Integer, ByVal dQty As Double, ByVal dWT As Double, ByVal dVol As Double, ByVal strMySiteNo As String, ByVal lMyStockType As Integer) As Boolean
        Dim objTrkStockItem As New TrkStockItem
        objTrkStockItem.SetService(G_objService)
        If objTrkStockItem.LoadFromDB(lMyTrkStockItemID) = False Then
            ErrorMessage = "装载StockItem数据错误!"
            Return False
        End If
        If dQty <= 0 Or dQty > objTrkStockItem.StockItemInQty - objTrkStockItem.StockItemOutQty Then
            ErrorMessage = "出库数量错误！"
            Return False
        End If
        If dWT < 0 And objTrkStockItem.StockItemInQty > 0 Then dWT = objTrkStockItem.StockItemInWT * dQty / objTrkStockItem.StockItemInQty
        If dVol < 0 And objTrkStockItem.StockItemInQty > 0 Then dVol = objTrkStockItem.StockItemInVol * dQty / objTrkStockItem.StockItemInQty

        Dim objTrkStockDtl As New TrkStockDetail
        objTrkStockDtl.SetService(G_objService)
        objTrkStockDtl.TrkTransItemID = -1
        objTrkStockDtl.TrkCargoItemID = objTrkStockItem.TrkCargoItemID
        objTrkStockDtl.TrkStockItemID = objTrkStockItem.TrkStockItemID
        objTrkStockDtl.TrkStockID = objTrkStockItem.TrkStockID
        objTrkStockDtl.StockDtlInOutType = 1
        objTrkStockDtl.StockDtlType = objTrkStockItem.StockItemStkType
        objTrkStockDtl.StockCvtFlag = 0
        objTrkStockDtl.StockDtlQty = dQty
        objTrkStockDtl.StockDtlWT = dWT
        objTrkStockDtl.StockDtlVol = dVol
        objTrkStockDtl.MakingDate = Now
        objTrkStockDtl.MakingPersonNo = G_objService.LG_GetParaStr(SysConst.LG_ParaIDConstants.LG_Para_DefaultUserNo)
        If objTrkStockDtl.SaveToDB() = False Then
            ErrorMessage = objTrkStockDtl.ErrorMessage
            Return False
        End If
        If SubMakeStkInCargoItem(strMySiteNo, lMyStockType, objTrkStockItem.TrkCargoItemID, dQty, dWT, dVol, objTrkStockDtl.TrkStockDetailID) = True Then Return True
        ' A refused stock-in takes its out-detail back, so nothing leaves the old site.
        objTrkStockDtl.Delete(objTrkStockDtl.TrkStockDetailID)
        Return False
    End Function

End Class
