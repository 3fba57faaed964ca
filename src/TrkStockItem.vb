' Validates stock item saves and rebuilds a stock item's in, out and damaged totals from its
' detail rows. MakeTotal loads the item into a separate instance and issues one UPDATE whose
' subqueries sum the matching details. It then passes the work upward to the stock and cargo item
' totals, so a change at detail level reaches the levels above it.
Option Strict Off
Option Explicit On

Imports ADODB
Imports Fennoza.AWSysBase
Imports Fennoza.AWTruckBase

Public Class TrkStockItem
    Inherits AWTruckBase.TrkStockItem

    ''' <summary>
    ''' On add, both the stock ID and the cargo item ID must be at least 1. Edits go straight to the
    ''' base save.
    ''' </summary>
    Function SaveToDB() As Boolean
        If ObjStatus = SysConst.SysObjStatusConstants.G_Const_Add Then
            If TrkStockID < 1 Then
                ErrorMessage = "TrkStockID不能为空!"
                Return False
            End If
            If TrkCargoItemID < 1 Then
                ErrorMessage = "TrkCargoItemID不能为空!"
                Return False
            End If
        End If

        If MyBase.SaveToDB() = True Then
            Return True
        Else
            Return False
        End If
    End Function


    Public Sub MakeTotal(ByVal lMyTrkStockItemID As Integer)
        Dim oSelfItem As TrkStockItem
        Dim sSQL As String
        Dim oStock As TrkStock
        Dim oCargoItem As TrkCargoItem
        ' IDs below 1, and IDs that do not load, end the call without any update or cascade.
        If lMyTrkStockItemID < 1 Then Exit Sub
        ' A fresh instance is loaded so the caller's own loaded values are not overwritten.
        oSelfItem = New TrkStockItem
        oSelfItem.SetService(G_objService)
        sSQL = ""
        If oSelfItem.LoadFromDB(lMyTrkStockItemID) = True Then
            sSQL = "Update TrkStockItem Set "
            ' Only details whose StockDtlType equals the item's own StockItemStkType count.
            ' StockDtlInOutType 0 rows feed the In columns and 1 rows feed the Out columns, and
            ' ISNULL turns an empty set into 0. Example: for item 7, inbound quantities 10 and 5
            ' and one outbound 4 give StockItemInQty 15 and StockItemOutQty 4.
            sSQL = sSQL & vbCrLf & "StockItemInQty=(Select ISNULL(SUM(StockDtlQty),0) From TrkStockDetail Where StockDtlInOutType=0 And StockDtlType=" & oSelfItem.StockItemStkType & " And TrkStockDetail.TrkStockItemID=" & lMyTrkStockItemID & "),"
            sSQL = sSQL & vbCrLf & "StockItemInWT=(Select ISNULL(SUM(StockDtlWT),0) From TrkStockDetail Where StockDtlInOutType=0 And StockDtlType=" & oSelfItem.StockItemStkType & " And TrkStockDetail.TrkStockItemID=" & lMyTrkStockItemID & "),"
            sSQL = sSQL & vbCrLf & "StockItemInVol=(Select ISNULL(SUM(StockDtlVol),0) From TrkStockDetail Where StockDtlInOutType=0 And StockDtlType=" & oSelfItem.StockItemStkType & " And TrkStockDetail.TrkStockItemID=" & lMyTrkStockItemID & "),"
            sSQL = sSQL & vbCrLf & "StockItemOutQty=(Select ISNULL(SUM(StockDtlQty),0) From TrkStockDetail Where StockDtlInOutType=1 And StockDtlType=" & oSelfItem.StockItemStkType & " And TrkStockDetail.TrkStockItemID=" & lMyTrkStockItemID & "),"
            sSQL = sSQL & vbCrLf & "StockItemOutWT=(Select ISNULL(SUM(StockDtlWT),0) From TrkStockDetail Where StockDtlInOutType=1 And StockDtlType=" & oSelfItem.StockItemStkType & " And TrkStockDetail.TrkStockItemID=" & lMyTrkStockItemID & "),"
            sSQL = sSQL & vbCrLf & "StockItemOutVol=(Select ISNULL(SUM(StockDtlVol),0) From TrkStockDetail Where StockDtlInOutType=1 And StockDtlType=" & oSelfItem.StockItemStkType & " And TrkStockDetail.TrkStockItemID=" & lMyTrkStockItemID & "),"
            ' Damaged figures are summed from inbound rows only. Outbound damage is not totalled
            ' here.
            sSQL = sSQL & vbCrLf & "StockItemBadInQty=(Select ISNULL(SUM(StockDtlBadQty),0) From TrkStockDetail Where StockDtlInOutType=0 And StockDtlType=" & oSelfItem.StockItemStkType & " And TrkStockDetail.TrkStockItemID=" & lMyTrkStockItemID & "),"
            sSQL = sSQL & vbCrLf & "StockItemBadInQWT=(Select ISNULL(SUM(StockDtlBadWT),0) From TrkStockDetail Where StockDtlInOutType=0 And StockDtlType=" & oSelfItem.StockItemStkType & " And TrkStockDetail.TrkStockItemID=" & lMyTrkStockItemID & "),"
            sSQL = sSQL & vbCrLf & "StockItemBadInVol=(Select ISNULL(SUM(StockDtlBadVol),0) From TrkStockDetail Where StockDtlInOutType=0 And StockDtlType=" & oSelfItem.StockItemStkType & " And TrkStockDetail.TrkStockItemID=" & lMyTrkStockItemID & ")"
            sSQL = sSQL & vbCrLf & " Where TrkStockItemID=" & lMyTrkStockItemID
            G_objService.DB_ExecUpdateSQL(sSQL, False)
            '修改明细表重新计算入库表
            If oSelfItem.TrkStockID > 0 Then
                oStock = New TrkStock
                oStock.SetService(G_objService)
                oStock.MakeTotal(oSelfItem.TrkStockID)
            End If
            If oSelfItem.TrkCargoItemID >= 1 Then
                oCargoItem = New TrkCargoItem
                oCargoItem.SetService(G_objService)
                oCargoItem.MakeTotal(oSelfItem.TrkCargoItemID)
            End If
        End If
    End Sub


End Class
