' Keeps a cargo item's quantities in step with the stock and transport rows that repeat them.
' DeleteStock removes the first stock detail of an item and its stock item, then recomputes totals
' for the owning stock. MakeTotal rewrites the item's received, over and bad figures from sums
' over its stock items. MakeUpdateQty first checks the bar code count and that no stock detail or
' transport row is split. Only then does it save the new quantity, weight and volume, copy them
' onto those rows, and log the change. AddLog1 logs the field differences between two item
' snapshots.
Imports System.Data.SqlClient
Imports ADODB

Imports Fennoza

Public Class TrkCargoItem
Inherits AWTruckBase.TrkCargoItem
    Public Function DeleteStock(ByVal lMyTrkCargoItemID As Integer) As Boolean
        Dim strSQL As String = ""
        Dim lSubStockItemID As Integer
        Dim rsMyRecordset As Recordset
        Dim objStockDtl As TrkStockDetail
        Dim objStockItem As TrkStockItem
        Dim objStock As TrkStock

        ' Only the first matching detail row is handled, and any further detail rows for the same
        ' cargo item are left in place.
        strSQL = "select TrkStockDetailID,TrkStockItemID,TrkStockID from TrkStockDetail where TrkCargoItemID =" & lMyTrkCargoItemID
        ' -1 means no detail was found, so the stock item delete and the total rebuild are skipped
        ' when the query returns nothing.
        lSubStockItemID = -1
        Try
            rsMyRecordset = G_objService.DB_ExecSelectSQL(strSQL, False)
            If rsMyRecordset.EOF = False Then
                objStockDtl = New TrkStockDetail
                objStockDtl.SetService(G_objService)
                objStockDtl.Delete(rsMyRecordset.Fields("TrkStockDetailID").Value)
                lSubStockItemID = rsMyRecordset.Fields("TrkStockItemID").Value
            End If
            ' A stored stock item ID of zero or below also skips this step.
            If lSubStockItemID > 0 Then
                objStockItem = New TrkStockItem
                objStockItem.SetService(G_objService)
                objStockItem.Delete(lSubStockItemID)
                objStock = New TrkStock
                objStock.SetService(G_objService)
                ' Totals are rebuilt for the stock that held the deleted item, using the
                ' TrkStockID read from the same detail row.
                objStock.MakeTotal(rsMyRecordset.Fields("TrkStockID").Value)
            End If
        Catch ex As Exception
            ' An exception at any step returns False instead of propagating.
            Return False
        End Try
        Return True
    End Function

    Public Sub MakeTotal(ByVal lMyTrkCargoItemID As Integer)
        Dim objCargoItem As TrkCargoItem
        Dim strSQL As String

        ' IDs below 1 end the call without touching the database.
        If lMyTrkCargoItemID < 1 Then
            Exit Sub
        End If
        ' A separate instance is loaded only to confirm the row exists; the update runs in SQL, so
        ' this instance's own fields are not refreshed.
        objCargoItem = New TrkCargoItem
        objCargoItem.SetService(G_objService)
        strSQL = ""
        If objCargoItem.LoadFromDB(lMyTrkCargoItemID) = True Then
            strSQL = "Update TrkCargoItem Set "
            ' Received counts out-quantities only at the customer wait-pick site, a system
            ' value. ISNULL turns "no rows" into 0 instead of NULL.
            strSQL = strSQL & "CargoItemGetQty=(Select ISNULL(SUM(StockItemOutQty),0) From TrkStockItem,TrkStock Where TrkStockItem.TrkStockID=TrkStock.TrkStockID And TrkStock.StockSiteNo='" & G_objService.DB_GetSystemValue(SysConst.AllSysSettingsParaIDConstents.Sys_CustomerWaitPickSiteNo) & "' And (TrkStockItem.TrkCargoItemID=" & lMyTrkCargoItemID & ")),"
            ' Over quantity sums in-quantities only at stock sites whose StockSiteType is 11.
            strSQL = strSQL & "CargoItemOverQty=(Select ISNULL(SUM(StockItemInQty),0) From TrkStockItem,TrkStock Where TrkStockItem.TrkStockID=TrkStock.TrkStockID And StockSiteType=11 And (TrkStockItem.TrkCargoItemID=" & lMyTrkCargoItemID & ")),"
            ' Bad quantity, weight and volume are summed across all stocks of this item, with no
            ' site filter.
            strSQL = strSQL & "CargoItemBadQty=(Select ISNULL(SUM(StockItemBadInQty),0) From TrkStockItem,TrkStock Where TrkStockItem.TrkStockID=TrkStock.TrkStockID And (TrkStockItem.TrkCargoItemID=" & lMyTrkCargoItemID & ")),"
            strSQL = strSQL & "CargoItemBadWT=(Select ISNULL(SUM(StockItemBadInQWT),0) From TrkStockItem,TrkStock Where TrkStockItem.TrkStockID=TrkStock.TrkStockID  And (TrkStockItem.TrkCargoItemID=" & lMyTrkCargoItemID & ")),"
            strSQL = strSQL & "CargoItemBadVol=(Select ISNULL(SUM(StockItemBadInVol),0) From TrkStockItem,TrkStock Where TrkStockItem.TrkStockID=TrkStock.TrkStockID  And (TrkStockItem.TrkCargoItemID=" & lMyTrkCargoItemID & "))"
            ' Worked example: out-quantities of 3 and 2 at the wait-pick site give CargoItemGetQty
            ' = 5.
            strSQL = strSQL & " Where TrkCargoItemID=" & lMyTrkCargoItemID
            G_objService.DB_ExecUpdateSQL(strSQL, False)
        End If

    End Sub
    Public Function MakeUpdateQty(ByVal lMyTrkCargoItemID As Integer, ByVal lMyQty As Decimal, ByVal lMyWT As Decimal, ByVal lMyVol As Decimal) As Boolean
        Dim bNeedChangeQty As Boolean = False
        Dim bNeedChangeVol As Boolean = False
        Dim bNeedChangeWT As Boolean = False
        Dim rsCheck As Recordset
        Dim rsTransItem As Recordset
        Dim strSQL As String
        Dim strLogs As String = ""
        Dim objStockDtl As TrkStockDetail
        Dim objTransItem As TrkTransItem

        If LoadFromDB(lMyTrkCargoItemID) = True Then
            ' A negative argument keeps the current value, so a call with (id, -1, 120, -1)
            ' changes only the weight.
            If lMyQty < 0 Then
                lMyQty = CargoItemQty
            End If
            If lMyWT < 0 Then
                lMyWT = CargoItemWT
            End If
            If lMyVol < 0 Then
                lMyVol = CargoItemVol
            End If
            If CargoItemQty <> lMyQty Then
                bNeedChangeQty = True
            End If
            If CargoItemWT <> lMyWT Then
                bNeedChangeWT = True
            End If
            If CargoItemVol <> lMyVol Then
                bNeedChangeVol = True
            End If
            ' The call is rejected when, after the substitutions above, none of the three values
            ' differs.
            If bNeedChangeQty = False And bNeedChangeWT = False And bNeedChangeVol = False Then
                ErrorMessage = "数量没有改变!"
                Return False
            End If

            strSQL = ""
            ' The bar code rule applies only to a quantity change and only when bar codes exist:
            ' with 4 bar codes a new quantity of 5 is rejected, while with no bar codes any
            ' quantity passes.
            If bNeedChangeQty = True Then
                strSQL = "Select Count(*) From TrkCargoBarCode Where TrkCargoItemID=" & lMyTrkCargoItemID
                rsCheck = G_objService.DB_ExecSelectSQL(strSQL, False)
                If rsCheck.EOF = False Then
                    If G_objService.SB_MyVal(rsCheck.Fields(0).Value) > 0 Then
                        If lMyQty <> G_objService.SB_MyVal(rsCheck.Fields(0).Value) Then
                            ErrorMessage = "数量和条码数量不一致!"
                            Return False
                        End If
                    End If
                End If
            End If
            rsCheck = New Recordset
            strSQL = "Select * From TrkStockDetail Where TrkCargoItemID=" & lMyTrkCargoItemID
            G_objService.DB_GetRecordSet(rsCheck, strSQL, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly, -1)
            ' Each stock detail must carry the item's whole current quantity, so any row with a
            ' different quantity counts as a split and blocks the update. CargoItemQty still holds
            ' the old value at this point.
            Do Until rsCheck.EOF
                If G_objService.SB_MyVal(rsCheck.Fields("StockDtlQty").Value) <> CargoItemQty Then
                    ErrorMessage = "入库出库货物拆分，不可操作!"
                    Return False
                End If
                rsCheck.MoveNext()
            Loop
            strSQL = "Select * From TrkTransItem Where TrkCargoItemID=" & lMyTrkCargoItemID
            rsTransItem = New Recordset
            G_objService.DB_GetRecordSet(rsTransItem, strSQL, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly, -1)
            ' The same whole-quantity rule applies to every transport row of the item.
            Do Until rsTransItem.EOF
                If G_objService.SB_MyVal(rsTransItem.Fields("TransItemQty").Value) <> CargoItemQty Then
                    ErrorMessage = "运输货物拆分，不可操作!"
                    Return False
                End If
                rsTransItem.MoveNext()
            Loop
            ' The old values are captured before they are overwritten so the log shows both
            ' states.
            strLogs = "原来：件=" & CargoItemQty & " 重=" & CargoItemWT & " 体=" & CargoItemVol
            CargoItemQty = lMyQty
            CargoItemWT = lMyWT
            CargoItemVol = lMyVol
            strLogs = strLogs & " 更新为：件=" & CargoItemQty & " 重=" & CargoItemWT & " 体=" & CargoItemVol
            ' Dependent rows are updated only if the item itself saved; a failed save falls
            ' through to the generic error message below.
            If SaveToDB() = True Then
                objStockDtl = New TrkStockDetail
                objStockDtl.SetService(G_objService)
                ' The recordsets read during validation are rewound, so the rows that were checked
                ' are the rows that get updated. The RecordCount guard avoids calling MoveFirst on
                ' an empty set.
                If rsCheck.RecordCount > 0 Then rsCheck.MoveFirst()
                Do Until rsCheck.EOF
                    ' One TrkStockDetail instance is reused, reloaded for each row, and given the
                    ' full new values, matching the unsplit rule checked above.
                    If objStockDtl.LoadFromDB(rsCheck.Fields("TrkStockDetailID").Value) = True Then
                        objStockDtl.StockDtlQty = lMyQty
                        objStockDtl.StockDtlWT = lMyWT
                        objStockDtl.StockDtlVol = lMyVol
                        objStockDtl.SaveToDB()
                    End If
                    rsCheck.MoveNext()
                Loop

                objTransItem = New TrkTransItem
                objTransItem.SetService(G_objService)
                If rsTransItem.RecordCount > 0 Then rsTransItem.MoveFirst()
                Do Until rsTransItem.EOF
                    If objTransItem.LoadFromDB(rsTransItem.Fields("TrkTransItemID").Value) = True Then
                        objTransItem.TransItemQty = lMyQty
                        objTransItem.TransItemWT = lMyWT
                        objTransItem.TransItemVol = lMyVol
                        objTransItem.SaveToDB()
                    End If
                    rsTransItem.MoveNext()
                Loop
                ' The log entry is filed under the item's OrderBillID, with the other IDs set to
                ' -1.
                G_MakeLogTMS(G_objService, SysLogType.Log_TMS_OrderBill, "事后更新订单件重体," & strLogs, OrderBillID, -1, -1, -1)
                Return True
            End If
        End If
        ' This is reached both when the item fails to load and when its save fails.
        ErrorMessage = "装载数据错误!"
        Return False
    End Function

    ''' <summary>
    ''' Treats the first item as the before state and the second as the after state. It writes at
    ''' most one log entry, under the second item's OrderBillID and only when something differs, and
    ''' always returns True.
    ''' </summary>
    Public Function AddLog1(ByVal TrkCargoItem1 As TrkCargoItem, ByVal TrkCargoItem2 As TrkCargoItem) As Boolean
        Dim strLogs As String = ""

        ' A name change is detected by comparing TrkCargoNo, while the message shows the
        ' TrkCargoName values.
        If TrkCargoItem1.TrkCargoNo <> TrkCargoItem2.TrkCargoNo Then
            strLogs = strLogs & "货物名称由" & TrkCargoItem1.TrkCargoName & "修改成了" & TrkCargoItem2.TrkCargoName & ","
        End If
        If TrkCargoItem1.CargoItemQty <> TrkCargoItem2.CargoItemQty Then
            strLogs = strLogs & "货物件数由" & TrkCargoItem1.CargoItemQty & "修改成了" & TrkCargoItem2.CargoItemQty & ","
        End If
        If TrkCargoItem1.CargoItemWT <> TrkCargoItem2.CargoItemWT Then
            strLogs = strLogs & "货物重量由" & TrkCargoItem1.CargoItemWT & "修改成了" & TrkCargoItem2.CargoItemWT & ","
        End If
        If TrkCargoItem1.CargoItemVol <> TrkCargoItem2.CargoItemVol Then
            strLogs = strLogs & "货物体积由" & TrkCargoItem1.CargoItemVol & "修改成了" & TrkCargoItem2.CargoItemVol & ","
        End If

        ' Each differing field adds one clause ending in a comma, so the message keeps a trailing
        ' comma.
        If strLogs <> "" Then
            G_MakeLogTMS(G_objService, SysLogType.Log_TMS_OrderBill, strLogs, TrkCargoItem2.OrderBillID, -1, -1, -1)
        End If
        Return True
    End Function
End Class
