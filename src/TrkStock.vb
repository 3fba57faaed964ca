' Manages per-order stock for a trucking flow. Each order gets one stock header per site
' (TrkStock), and the header holds one stock item per cargo item and stock type (TrkStockItem).
' Every movement is a detail row (TrkStockDetail) whose in/out type is 0 for inbound and 1 for
' outbound. Inbound can come from truck arrivals, cascading car bill → trans bill → trans item, or
' from cargo items directly. Customer self-delivery moves goods off the configured customer
' wait-pick site, and self-pickup moves them onto the wait-delivery site. Cancel methods validate
' every row first, then delete detail rows. All methods share G_objService for queries and
' settings and report failures through ErrorMessage. Batch methods log per-row failures and still
' return True.
Imports Fennoza.AWSysBase
Partial Public Class TrkStock
    Inherits AWTruckBase.TrkStock

    ''' <summary>
    ''' 保存
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveToDB() As Boolean
        ' A flow number is generated only for an object that has not been loaded and has no number
        ' yet, so records that already exist keep their number. The numeric code passed to the
        ' generator is used as given.
        If Me.ObjStatus = Fennoza.AWSysBase.SysConst.SysObjStatusConstants.OBJ_UNLOAD Then
            If Me.StockFlowNo.Length = 0 Then
                Me.StockFlowNo = G_objService.FL_GenerateFlowNo(1303, "") '入库单
            End If
        End If

        ' The result comes from the base save alone; a generated flow number is not rolled back if
        ' the save fails.
        If MyBase.SaveToDB = True Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' 删除站点
    ''' </summary>
    ''' <param name="lMyTrkStockID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Delete(lMyTrkStockID As Integer) As Boolean
        ' Loading first fills StockSiteNo for the check below. If no record has this ID, the
        ' method returns False and sets no message here.
        If MyBase.LoadFromDB(lMyTrkStockID) = False Then Return False

        ' The wait-pick and wait-delivery site numbers come from system settings. The
        ' self-delivery and self-pickup paths below move goods through these sites, so their
        ' headers are refused. The comparison is an exact string match against the setting values.
        If Me.StockSiteNo = G_objService.DB_GetSystemValue(SysConst.AllSysSettingsParaIDConstents.Sys_CustomerWaitPickSiteNo) _
            Or Me.StockSiteNo = G_objService.DB_GetSystemValue(SysConst.AllSysSettingsParaIDConstents.Sys_CustomerWaitDeliverySiteNo) Then
            ErrorMessage = "系统内置站点，不可删除!"
            Return False
        End If

        Dim adoRst As ADODB.Recordset
        Dim strSQL As String


        ' Only the existence of a stock item is tested. A single stock item row under the header
        ' blocks deletion, whatever its quantities are.
        strSQL = "Select TrkStockItemID From TrkStockItem Where TrkStockID=" & lMyTrkStockID
        adoRst = G_objService.DB_ExecSelectSQL(strSQL, False)
        If adoRst.EOF = False Then
            ErrorMessage = "站点下有出入库，不可删除!"
            Return False
        End If

        ' The base Delete runs only after both guards pass, and its Boolean is returned unchanged.
        If MyBase.Delete(lMyTrkStockID) = True Then Return True
        Return False
    End Function

    ''' <summary>
    ''' 客户自送入库
    ''' </summary>
    ''' <param name="strMySiteNo"></param>
    ''' <param name="lMyStockType"></param>
    ''' <param name="lMyOrderBillID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MakeStkInOrderBillSeft(strMySiteNo As String, lMyStockType As Integer, lMyOrderBillID As Integer) As Boolean
        Dim adoRst As ADODB.Recordset
        Dim strSQL As String

        ' The destination must be a real site. Goods are moved out of the wait-pick site, so
        ' neither built-in customer site is a valid target.
        If strMySiteNo = G_objService.DB_GetSystemValue(SysConst.AllSysSettingsParaIDConstents.Sys_CustomerWaitPickSiteNo) Then
            ErrorMessage = "站点不能是客户待提仓!"
            Return False
        End If
        If strMySiteNo = G_objService.DB_GetSystemValue(SysConst.AllSysSettingsParaIDConstents.Sys_CustomerWaitDeliverySiteNo) Then
            ErrorMessage = "站点不能是客户待送仓!"
            Return False
        End If
        ' An empty site falls back to the default warehouse parameter. The error below fires only
        ' when that parameter is empty too.
        If strMySiteNo.Length = 0 Then strMySiteNo = G_objService.LG_GetParaStr(SysConst.LG_ParaIDConstants.LG_Para_DefaultWareHouseNo)
        If strMySiteNo.Length = 0 Then
            ErrorMessage = "站点不能为空！"
            Return False
        End If

        ' The move is refused if any stock item of this order at the wait-pick site already has an
        ' outbound quantity above zero. Moving the full cargo quantity would otherwise count the
        ' same goods twice.
        strSQL = "Select TrkStockItem.TrkStockItemID From TrkStockItem,TrkStock,TrkCargoItem where TrkStockItem.TrkCargoItemID=TrkCargoItem.TrkCargoItemID "
        strSQL = strSQL & " And TrkStockItem.TrkStockID=TrkStock.TrkStockID And TrkStockItem.StockItemOutQty>0 And TrkCargoItem.OrderBillID=" & lMyOrderBillID
        strSQL = strSQL & " And TrkStock.StockSiteNo='" & G_objService.DB_GetSystemValue(SysConst.AllSysSettingsParaIDConstents.Sys_CustomerWaitPickSiteNo) & "'"
        adoRst = G_objService.DB_ExecSelectSQL(strSQL, False)
        If adoRst.EOF = False Then
            ErrorMessage = "已经有提货，不可操作!"
            Return False
        End If

        ' Collects every wait-pick stock item of the order together with its cargo item's full
        ' quantity, weight and volume. Each row is moved in full, not just its remaining on-hand
        ' amount.
        strSQL = "Select TrkStockItem.TrkStockItemID,CargoItemQty,CargoItemWT,CargoItemVol From TrkStockItem,TrkStock,TrkCargoItem where TrkStockItem.TrkCargoItemID=TrkCargoItem.TrkCargoItemID "
        strSQL = strSQL & " And TrkStockItem.TrkStockID=TrkStock.TrkStockID And TrkCargoItem.OrderBillID=" & lMyOrderBillID
        strSQL = strSQL & " And TrkStock.StockSiteNo='" & G_objService.DB_GetSystemValue(SysConst.AllSysSettingsParaIDConstents.Sys_CustomerWaitPickSiteNo) & "'"
        adoRst = G_objService.DB_ExecSelectSQL(strSQL, False)
        If adoRst.EOF = True Then
            ErrorMessage = "未检索到货物信息！"
            Return False
        End If

        ' A failed item is written to the debug log and the loop goes on. The method still returns
        ' True, so some items may move while others stay behind.
        Do While adoRst.EOF = False
            If MakeStkInStockItemSeft(G_objService.SB_MyVal(adoRst.Fields("TrkStockItemID").Value), _
                    G_objService.SB_MyVal(adoRst.Fields("CargoItemQty").Value), _
                    G_objService.SB_MyVal(adoRst.Fields("CargoItemWT").Value), _
                    G_objService.SB_MyVal(adoRst.Fields("CargoItemVol").Value), strMySiteNo, lMyStockType) = False Then
                G_objService.Sys_WriteDebug("MakeStkInOrderBillSeft", ErrorMessage & " TrkStockItemID=" & adoRst.Fields("TrkStockItemID").Value)
            End If
            adoRst.MoveNext()
        Loop

        ' A single order log entry is written after the loop, whether or not every item moved.
        modSysLog.G_MakeLogTMS(G_objService, modSysLog.SysLogType.Log_TMS_OrderBill, "客户自送入库，入库站点" & strMySiteNo, lMyOrderBillID, -1, -1, -1)

        Return True
    End Function

    ''' <summary>
    ''' 入库TrkStockItem
    ''' </summary>
    ''' <param name="lMyTrkStockItemID">站点数据的ID</param>
    ''' <param name="dQty">入库数量</param>
    ''' <param name="dWT">入库重量</param>
    ''' <param name="dVol">入库体积</param>
    ''' <param name="strMySiteNo">站点</param>
    ''' <param name="lMyStockType">仓库类型</param>
    ''' <returns>True: 成功; False: 失败</returns>
    ''' <remarks></remarks>
    Public Function MakeStkInStockItemSeft(lMyTrkStockItemID As Integer, dQty As Double, dWT As Double, dVol As Double, strMySiteNo As String, lMyStockType As Integer) As Boolean
        Dim adoRst As ADODB.Recordset
        Dim strSQL As String

        ' Confirms that the source stock item sits under a header at the wait-pick site. A missing
        ' row means the ID matches no stock item and gives a data error.
        strSQL = "Select TrkStock.StockSiteNo From TrkStockItem,TrkStock where TrkStockItem.TrkStockID=TrkStock.TrkStockID And (TrkStockItem.TrkStockItemID=" & lMyTrkStockItemID & ")"
        adoRst = G_objService.DB_ExecSelectSQL(strSQL, False)
        If adoRst.EOF = False Then
            If G_objService.SB_MyTrim(adoRst.Fields("StockSiteNo").Value) <> G_objService.DB_GetSystemValue(SysConst.AllSysSettingsParaIDConstents.Sys_CustomerWaitPickSiteNo) Then
                ErrorMessage = "来源站点必须是客户待提仓!"
                Return False
            End If
        Else
            ErrorMessage = "数据错误!"
            Return False
        End If

        ' The move itself is delegated with the caller's target site and stock type, and that
        ' call's result is returned unchanged. MakeStkOutStockItemSeft uses the same helper with
        ' the wait-delivery site.
        Return SubMakeStkOutStockItemSeft(lMyTrkStockItemID, dQty, dWT, dVol, strMySiteNo, lMyStockType)
    End Function

    ''' <summary>
    ''' 入库goods, 不生成运单和干线
    ''' </summary>
    ''' <param name="strMySiteNo">站点</param>
    ''' <param name="lMyStockType">仓库类型</param>
    ''' <param name="lMyStkCargoItemID">货物的ID</param>
    ''' <param name="dQty">入库件数 -1： 按照未入库数量入库</param>
    ''' <param name="dWT">入库重量, 如果传入负值，则按件数分摊重量</param>
    ''' <param name="dVol">入库体积, 如果传入负值，则按件数分摊体积</param>
    ''' <param name="lMyFromStockDetailID">数据来源，处理入库取消操作</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SubMakeStkInCargoItem(strMySiteNo As String, lMyStockType As Integer, lMyStkCargoItemID As Integer, dQty As Double, dWT As Double, dVol As Double, lMyFromStockDetailID As Integer) As Boolean
        Dim lOrderBillID As Integer
        Dim lTrkCargoItemID As Integer
        Dim lStockID As Integer
        Dim lStockItemID As Integer
        Dim adoRst As ADODB.Recordset
        Dim strSQL As String

        ' Zero is rejected, while a negative quantity is a request for the whole remaining
        ' quantity. Negative values pass the upper-bound check below because it only compares
        ' against the cargo quantity.
        If dQty = 0 Then
            ErrorMessage = "入库数量错误！"
            Return False
        End If
        If strMySiteNo.Length = 0 Then
            strMySiteNo = G_objService.LG_GetParaStr(SysConst.LG_ParaIDConstants.LG_Para_DefaultWareHouseNo)
        End If
        If strMySiteNo.Length = 0 Then
            ErrorMessage = "站点不能为空！"
            Return False
        End If

        Dim objTrkCargoItem As New TrkCargoItem
        objTrkCargoItem.SetService(G_objService)

        ' Every later step needs the cargo item's order, totals and ID; a failed load gives the
        ' error at the end.
        If objTrkCargoItem.LoadFromDB(lMyStkCargoItemID) = True Then
            If dQty > objTrkCargoItem.CargoItemQty Then
                ErrorMessage = "入库数量不能大于货物数量！"
                Return False
            End If

            lOrderBillID = objTrkCargoItem.OrderBillID
            lTrkCargoItemID = objTrkCargoItem.TrkCargoItemID
            lStockID = -1
            lStockItemID = -1
            ' Finds the order's header at this site, doubling apostrophes in the site number. This
            ' lookup ignores StockSiteType, unlike MakeStkInTransItem, so any existing header at
            ' the site is reused.
            strSQL = "Select TrkStockID From TrkStock Where OrderBillID=" & lOrderBillID & " And StockSiteNo='" & strMySiteNo.Replace("'", "''") & "'"
            adoRst = G_objService.DB_ExecSelectSQL(strSQL, False)
            If adoRst.EOF = True Then
                ' A new header is created with type 0 and the default user. It has no detail rows
                ' yet, so a negative quantity becomes the full cargo quantity.
                Dim objTrkStock As New TrkStock
                objTrkStock.SetService(G_objService)
                objTrkStock.OrderBillID = lOrderBillID
                objTrkStock.StockSiteIdx = 0
                objTrkStock.StockSiteNo = strMySiteNo
                objTrkStock.StockSiteType = 0
                objTrkStock.StockCompanyNo = ""
                objTrkStock.MakingPersonNo = G_objService.LG_GetParaStr(SysConst.LG_ParaIDConstants.LG_Para_DefaultUserNo)
                objTrkStock.MakingDate = Now
                objTrkStock.StockInDate = Now
                objTrkStock.SaveToDB()
                lStockID = objTrkStock.TrkStockID
                If dQty < 0 Then dQty = objTrkCargoItem.CargoItemQty
            Else
                lStockID = G_objService.SB_MyVal(adoRst.Fields("TrkStockID").Value)

                ' Net quantity already recorded under this header for the cargo item: inbound rows
                ' (type 0) add and all other rows subtract. Example: 7 in and 1 out gives 6.
                strSQL = "Select SUM((CASE StockDtlInOutType WHEN 0 THEN StockDtlQty ELSE -StockDtlQty END)) AS TotalQty From TrkStockDetail Where TrkStockID=" _
                & lStockID & " And TrkCargoItemID=" & lMyStkCargoItemID
                adoRst = G_objService.DB_ExecSelectSQL(strSQL, False)

                ' An explicit quantity must fit what is left. With cargo 10 and net 6, the limit
                ' is 4, so a request of 5 is refused.
                If dQty > 0 Then
                    '非按照未入库数量入库
                    If adoRst.EOF = False Then
                        If dQty > objTrkCargoItem.CargoItemQty - G_objService.SB_MyVal(adoRst.Fields("TotalQty").Value) Then
                            ErrorMessage = "数量超出可入库数量！"
                            Return False
                        End If
                    End If
                Else
                    ' A negative request becomes the remainder: cargo 10 minus net 6 gives 4. If
                    ' everything is already stored, the remainder is 0 and the check below stops
                    ' the method.
                    dQty = objTrkCargoItem.CargoItemQty - G_objService.SB_MyVal(adoRst.Fields("TotalQty").Value)
                End If
            End If

            '未入库，不可操作！因为出库件数可能大于货物件数
            strSQL = "Select TrkStockItemID From TrkStockItem Where StockItemStkType=" & lMyStockType & " And TrkCargoItemID=" & lTrkCargoItemID & " And TrkStockID=" & lStockID
            adoRst = G_objService.DB_ExecSelectSQL(strSQL, False)
            If adoRst.EOF = True Then
                Dim objTrkStockItem As New TrkStockItem
                objTrkStockItem.SetService(G_objService)
                objTrkStockItem.TrkStockID = lStockID
                objTrkStockItem.TrkCargoItemID = lTrkCargoItemID
                objTrkStockItem.StockItemStkType = lMyStockType
                objTrkStockItem.MakingDate = Now
                objTrkStockItem.MakingPersonNo = G_objService.LG_GetParaStr(SysConst.LG_ParaIDConstants.LG_Para_DefaultUserNo)
                objTrkStockItem.SaveToDB()
                lStockItemID = objTrkStockItem.TrkStockItemID
            Else
                lStockItemID = G_objService.SB_MyVal(adoRst.Fields("TrkStockItemID").Value)
            End If

            '生成StockDtl
            If dQty <= 0 Then
                ErrorMessage = "入库已完成，不可操作！"
                Return False
            End If
            ' A negative weight is prorated from the cargo item by quantity. Example: 50 kg over
            ' 10 pieces with dQty 4 gives 50×4/10 = 20 kg. With a cargo quantity of 0 no proration
            ' happens and the value is clamped to 0.
            If dWT < 0 And objTrkCargoItem.CargoItemQty > 0 Then dWT = objTrkCargoItem.CargoItemWT * dQty / objTrkCargoItem.CargoItemQty
            If dWT < 0 Then dWT = 0
            ' Volume follows the same proration and clamp as weight.
            If dVol < 0 And objTrkCargoItem.CargoItemQty > 0 Then dVol = objTrkCargoItem.CargoItemVol * dQty / objTrkCargoItem.CargoItemQty
            If dVol < 0 Then dVol = 0
            If dQty <= 0 Then
                ErrorMessage = "入库数量不能为空！"
                Return False
            End If

            ' The detail is an inbound row (type 0) with no trans item (-1) and conversion flag 0.
            ' FromStockDetailID records its source so SubMakeStkInStockDetailSeftCancel can remove
            ' the source row as well.
            Dim objTrkStockDtl As New TrkStockDetail
            objTrkStockDtl.SetService(G_objService)
            objTrkStockDtl.TrkTransItemID = -1
            objTrkStockDtl.TrkCargoItemID = lTrkCargoItemID
            objTrkStockDtl.TrkStockItemID = lStockItemID
            objTrkStockDtl.TrkStockID = lStockID
            objTrkStockDtl.StockDtlInOutType = 0
            objTrkStockDtl.StockDtlType = lMyStockType
            objTrkStockDtl.StockCvtFlag = 0
            objTrkStockDtl.StockDtlQty = dQty
            objTrkStockDtl.StockDtlWT = dWT
            objTrkStockDtl.StockDtlVol = dVol
            objTrkStockDtl.MakingDate = Now
            objTrkStockDtl.MakingPersonNo = G_objService.LG_GetParaStr(SysConst.LG_ParaIDConstants.LG_Para_DefaultUserNo)
            objTrkStockDtl.FromStockDetailID = lMyFromStockDetailID

            ' The method's result is the detail save.
            Return objTrkStockDtl.SaveToDB()
        Else
            ErrorMessage = "装载CargoItem数据错误!"
            Return False
        End If
    End Function

    ''' <summary>
    ''' 入库CarBill
    ''' </summary>
    ''' <param name="strMySiteNo">站点</param>
    ''' <param name="lMyStockType">仓库类型</param>
    ''' <param name="lMyTrkCarBillID">车辆ID</param>
    ''' <param name="lOpType">0：指定站点，其他：整车</param>
    ''' <returns>True: 成功; False: 失败</returns>
    ''' <remarks></remarks>
    Public Function MakeStkInCarBill(strMySiteNo As String, lMyStockType As Integer, lMyTrkCarBillID As Integer, lOpType As Integer) As Boolean
        Dim objTrkCarBill As TrkCarBill
        Dim adoRst As ADODB.Recordset
        Dim strSQL As String

        ' Empty site falls back to the default warehouse; with that fallback, the whole-car mode
        ' also uses the warehouse as the storage site.
        If strMySiteNo.Length = 0 Then strMySiteNo = G_objService.LG_GetParaStr(SysConst.LG_ParaIDConstants.LG_Para_DefaultWareHouseNo)
        If strMySiteNo.Length = 0 Then
            ErrorMessage = "站点不能为空！"
            Return False
        End If

        objTrkCarBill = New TrkCarBill
        objTrkCarBill.SetService(G_objService)

        ' A car bill that fails to load gives a load error, and no trans bill is processed.
        If objTrkCarBill.LoadFromDB(lMyTrkCarBillID) = True Then
            ' Finds the distinct trans bills on the car bill. The join to TrkStock keeps only
            ' orders that already have a stock header. With lOpType 0 the header must also be at
            ' this site; any other value takes all such trans bills.
            strSQL = "Select Distinct TrkTransBill.TrkTransBillID From TrkTransBill,SvcOrderBill,TrkStock Where TrkTransBill.OrderBillID=SvcOrderBill.OrderBillID"
            strSQL = strSQL & " And SvcOrderBill.OrderBillID=TrkStock.OrderBillID And (TrkTransBill.TrkCarBillID=" & lMyTrkCarBillID & ")"
            If lOpType = 0 Then strSQL = strSQL & " And TrkStock.StockSiteNo='" & strMySiteNo.Replace("'", "''") & "'"
            adoRst = G_objService.DB_ExecSelectSQL(strSQL, False)
            ' Each trans bill is stored at strMySiteNo. Failures are only logged with the car bill
            ' ID, so the method returns True even if no bill was stored.
            Do While adoRst.EOF = False
                If MakeStkInTransBill(strMySiteNo, lMyStockType, adoRst.Fields("TrkTransBillID").Value) = False Then
                    G_objService.Sys_WriteDebug("MakeStkInCarBill", ErrorMessage & " TrkCarBillID=" & lMyTrkCarBillID)
                End If
                adoRst.MoveNext()
            Loop

            Return True
        Else
            ErrorMessage = "装载TransItem数据错误!"
            Return False
        End If
    End Function

    ''' <summary>
    ''' 入库TransBill
    ''' </summary>
    ''' <param name="strMySiteNo">站点</param>
    ''' <param name="lMyStockType">仓库类型</param>
    ''' <param name="lMyTrkTransBillID">运单ID</param>
    ''' <returns>True: 成功; False: 失败</returns>
    ''' <remarks></remarks>
    Public Function MakeStkInTransBill(strMySiteNo As String, lMyStockType As Integer, lMyTrkTransBillID As Integer) As Boolean
        Dim objTrkTransBill As New TrkTransBill
        Dim adoRst As ADODB.Recordset
        Dim strSQL As String

        objTrkTransBill.SetService(G_objService)
        If objTrkTransBill.LoadFromDB(lMyTrkTransBillID) = True Then
            ' Selects the bill's trans items that are still in transit (transport quantity minus
            ' arrived quantity above zero), with the order's SubDepNo for the site fallback.
            strSQL = "Select TrkTransItemID,SubDepNo From TrkTransItem,TrkTransBill,SvcOrderBill Where (TransItemQty-TransArriQty)>0 And TrkTransItem.TrkTransBillID=" & lMyTrkTransBillID
            strSQL = strSQL & " And TrkTransItem.TrkTransBillID=TrkTransBill.TrkTransBillID And TrkTransBill.OrderBillID=SvcOrderBill.OrderBillID"
            adoRst = G_objService.DB_ExecSelectSQL(strSQL, False)
            ' No in-transit items means every item has already been unloaded.
            If adoRst.EOF = True Then
                ErrorMessage = "订单都已经卸车!"
                Return False
            Else
                ' Every row belongs to the same trans bill and so to the same order, so the first
                ' row's SubDepNo serves as the site for all items.
                If strMySiteNo.Length = 0 Then
                    strMySiteNo = G_objService.SB_MyTrim(adoRst.Fields("SubDepNo").Value)
                End If
                If strMySiteNo.Length = 0 Then
                    ErrorMessage = "站点不能为空！"
                    Return False
                End If
            End If
            Do While adoRst.EOF = False
                ' Arguments of -1 ask for the full in-transit remainder, with weight and volume
                ' prorated. Zero bad quantities are passed, and a failing item is logged and
                ' skipped.
                If MakeStkInTransItem(strMySiteNo, lMyStockType, adoRst.Fields("TrkTransItemID").Value, -1, -1, -1, 0, 0, 0) = False Then
                    G_objService.Sys_WriteDebug("MakeStkInTransBill", ErrorMessage & " TransBillID=" & lMyTrkTransBillID)
                End If
                adoRst.MoveNext()
            Loop

            Return True
        Else
            ErrorMessage = "装载TransItem数据错误!"
            Return False
        End If
    End Function

    ''' <summary>
    '''  入库TransItem
    ''' </summary>
    ''' <param name="strMySiteNo">站点</param>
    ''' <param name="lMyStockType">仓库类型</param>
    ''' <param name="lMyTrkTransItemID">货物的ID</param>
    ''' <param name="dQty">入库件数 -1： 按照未入库数量入库</param>
    ''' <param name="dWT">入库重量, 如果传入负值，则按件数分摊重量</param>
    ''' <param name="dVol">入库体积, 如果传入负值，则按件数分摊体积</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MakeStkInTransItem(strMySiteNo As String, lMyStockType As Integer, lMyTrkTransItemID As Integer, dQty As Double,
                                       dWT As Double, dVol As Double, Optional BadQty As Double = 0, Optional BadWT As Double = 0, Optional BadVol As Double = 0) As Boolean
        Dim dCargoItemPerWT As Double
        Dim dCargoItemPerVol As Double
        Dim lOrderBillID As Integer
        Dim lTrkCargoItemID As Integer
        Dim lStockID As Integer
        Dim lStockItemID As Integer
        Dim strClassNo As String
        Dim strSubDepNo As String
        Dim adoRst As ADODB.Recordset
        Dim strSQL As String
        Dim adoRst1 As ADODB.Recordset
        Dim strSQL1 As String

        ' Zero is rejected. Negative values mean "all in-transit quantity" and pass the bounds
        ' checks below.
        If dQty = 0 Then
            ErrorMessage = "入库数量错误！"
            Return False
        End If
        If strMySiteNo.Length = 0 Then
            strMySiteNo = G_objService.LG_GetParaStr(SysConst.LG_ParaIDConstants.LG_Para_DefaultWareHouseNo)
        End If
        If strMySiteNo.Length = 0 Then
            ErrorMessage = "站点不能为空！"
            Return False
        End If

        Dim objTrkTransItem As New TrkTransItem
        objTrkTransItem.SetService(G_objService)

        If objTrkTransItem.LoadFromDB(lMyTrkTransItemID) = True Then
            ' Two upper bounds apply: the total transport quantity and the in-transit remainder.
            ' With 10 shipped and 7 arrived, at most 3 can be stored.
            If dQty > objTrkTransItem.TransItemQty Then
                ErrorMessage = "入库数量不能大于运输数量！"
                Return False
            End If
            If dQty > (objTrkTransItem.TransItemQty - objTrkTransItem.TransArriQty) Then
                ErrorMessage = "入库数量不能大于在途数量！"
                Return False
            End If
            '获得件重比
            strSQL1 = "Select TrkCargoItem.OrderBillID,TrkCargoItem.TrkCargoItemID,CargoItemPerWT,CargoItemPerVol,SvcOrderBill.ClassNo,SvcOrderBill.SubDepNo From TrkCargoItem,SvcOrderBill Where TrkCargoItem.OrderBillID=SvcOrderBill.OrderBillID And TrkCargoItemID=" & objTrkTransItem.TrkCargoItemID
            adoRst1 = G_objService.DB_ExecSelectSQL(strSQL1, False)
            If adoRst1.EOF = True Then
                ErrorMessage = "未找到对应订单，数据错误!"
                Return False
            Else
                dCargoItemPerWT = G_objService.SB_MyVal(adoRst1.Fields("CargoItemPerWT").Value)
                dCargoItemPerVol = G_objService.SB_MyVal(adoRst1.Fields("CargoItemPerVol").Value)
                strClassNo = G_objService.SB_MyTrim(adoRst1.Fields("ClassNo").Value)
                strSubDepNo = G_objService.SB_MyTrim(adoRst1.Fields("SubDepNo").Value)
            End If
            ' A negative request becomes the in-transit remainder, e.g. 10 − 7 = 3.
            If dQty < 0 Then dQty = objTrkTransItem.TransItemQty - objTrkTransItem.TransArriQty
            lOrderBillID = G_objService.SB_MyVal(adoRst1.Fields("OrderBillID").Value)
            lTrkCargoItemID = G_objService.SB_MyVal(adoRst1.Fields("TrkCargoItemID").Value)

            lStockID = -1
            lStockItemID = -1
            ' Here the header lookup also matches StockSiteType to the stock type, so one site can
            ' hold separate headers per type. A new header records that type.
            strSQL = "Select TrkStockID From TrkStock Where OrderBillID=" & lOrderBillID & " And StockSiteNo='" & strMySiteNo.Replace("'", "''") & "' And StockSiteType=" & lMyStockType
            adoRst = G_objService.DB_ExecSelectSQL(strSQL, False)
            If adoRst.EOF = True Then
                Dim objTrkStock As New TrkStock
                objTrkStock.SetService(G_objService)
                objTrkStock.OrderBillID = lOrderBillID
                objTrkStock.StockSiteIdx = 0
                objTrkStock.StockSiteNo = strMySiteNo
                objTrkStock.StockSiteType = lMyStockType
                objTrkStock.StockCompanyNo = ""
                objTrkStock.MakingPersonNo = G_objService.LG_GetParaStr(SysConst.LG_ParaIDConstants.LG_Para_DefaultUserNo)
                objTrkStock.MakingDate = Now
                objTrkStock.StockInDate = Now
                objTrkStock.SaveToDB()
                lStockID = objTrkStock.TrkStockID
            Else
                lStockID = G_objService.SB_MyVal(adoRst.Fields("TrkStockID").Value)
            End If

            '未入库，不可操作！因为出库件数可能大于货物件数
            strSQL = "Select TrkStockItemID From TrkStockItem Where StockItemStkType=" & lMyStockType & " And TrkCargoItemID=" & lTrkCargoItemID & " And TrkStockID=" & lStockID
            adoRst = G_objService.DB_ExecSelectSQL(strSQL, False)
            If adoRst.EOF = True Then
                Dim objTrkStockItem As New TrkStockItem
                objTrkStockItem.SetService(G_objService)
                objTrkStockItem.TrkStockID = lStockID
                objTrkStockItem.TrkCargoItemID = lTrkCargoItemID
                objTrkStockItem.StockItemStkType = lMyStockType
                objTrkStockItem.MakingDate = Now
                objTrkStockItem.MakingPersonNo = G_objService.LG_GetParaStr(SysConst.LG_ParaIDConstants.LG_Para_DefaultUserNo)
                objTrkStockItem.SaveToDB()
                lStockItemID = objTrkStockItem.TrkStockItemID
            Else
                lStockItemID = G_objService.SB_MyVal(adoRst.Fields("TrkStockItemID").Value)
            End If

            '生成StockDtl
            If dWT < 0 And objTrkTransItem.TransItemQty > 0 Then dWT = objTrkTransItem.TransItemWT * dQty / objTrkTransItem.TransItemQty
            If dWT < 0 Then dWT = 0
            If dVol < 0 And objTrkTransItem.TransItemQty > 0 Then dVol = objTrkTransItem.TransItemVol * dQty / objTrkTransItem.TransItemQty
            If dVol < 0 Then dVol = 0
            ' A zero quantity here comes from a -1 request on an item with nothing left in
            ' transit.
            If dQty <= 0 Then
                ErrorMessage = "入库数量为空！"
                Return False
            Else
                ' The site's display name is looked up only for the log text. The log also records
                ' the car bill found for the trans item and the trans bill ID.
                strSQL1 = "select SiteNameC  from MTSite where SiteNo ='" & strMySiteNo.Replace("'", "''") & "'"
                adoRst1 = G_objService.DB_ExecSelectSQL(strSQL1, False)
                modSysLog.G_MakeLogTMS(G_objService, modSysLog.SysLogType.Log_TMS_OrderBill, "运单货物到达入库，入库站点" & G_objService.SB_MyTrim(adoRst1.Fields("SiteNameC").Value), lOrderBillID, modTMS.SubGetTransItemCarBillID(G_objService, lMyTrkTransItemID), -1, objTrkTransItem.TrkTransBillID)
            End If
            ' The detail keeps the trans item ID; the cancel methods find arrival rows by that
            ' link. The bad quantity, weight and volume are stored as given.
            Dim objTrkStockDtl As New TrkStockDetail
            objTrkStockDtl.SetService(G_objService)
            objTrkStockDtl.TrkTransItemID = lMyTrkTransItemID
            objTrkStockDtl.TrkCargoItemID = lTrkCargoItemID
            objTrkStockDtl.TrkStockItemID = lStockItemID
            objTrkStockDtl.TrkStockID = lStockID
            objTrkStockDtl.StockDtlInOutType = 0
            objTrkStockDtl.StockDtlType = lMyStockType
            objTrkStockDtl.StockCvtFlag = 0
            objTrkStockDtl.StockDtlQty = dQty
            objTrkStockDtl.StockDtlWT = dWT
            objTrkStockDtl.StockDtlVol = dVol
            objTrkStockDtl.MakingDate = Now
            objTrkStockDtl.MakingPersonNo = G_objService.LG_GetParaStr(SysConst.LG_ParaIDConstants.LG_Para_DefaultUserNo)
            objTrkStockDtl.StockDtlBadQty = BadQty
            objTrkStockDtl.StockDtlBadWT = BadWT
            objTrkStockDtl.StockDtlBadVol = BadVol
            Return objTrkStockDtl.SaveToDB()
        Else
            ErrorMessage = "装载TransItem数据错误!"
            Return False
        End If
    End Function

    ''' <summary>
    '''  取消入库TransBill
    ''' </summary>
    ''' <param name="lMyStkTransBillID">TransBill ID</param>
    ''' <returns>True: 成功; False: 失败</returns>
    ''' <remarks></remarks>
    Public Function MakeStkInTransBillCancel(lMyStkTransBillID As Integer) As Boolean
        Dim strStockSiteNo As String = ""

        ' IDs below 1 are refused before any loading.
        If lMyStkTransBillID < 1 Then
            ErrorMessage = "ID错误！"
            Return False
        End If

        Dim objTrkTransBill As New TrkTransBill
        objTrkTransBill.SetService(G_objService)
        If objTrkTransBill.LoadFromDB(lMyStkTransBillID) = True Then
            ' Gathers every inbound detail tied to an item of this trans bill, with the item's
            ' arrived quantity and its stock item's on-hand quantity (in minus out).
            Dim strSQL As String = "Select TrkStockDetail.TrkStockDetailID,TrkStock.StockSiteNo,TrkTransItem.TransArriQty,(TrkStockItem.StockItemInQty-TrkStockItem.StockItemOutQty) AS StkQty From TrkStockItem,TrkStock,TrkStockDetail,TrkTransItem Where TrkStockItem.TrkStockID=TrkStock.TrkStockID "
            strSQL = strSQL & " And TrkStockItem.TrkStockItemID=TrkStockDetail.TrkStockItemID And TrkStockDetail.TrkTransItemID=TrkTransItem.TrkTransItemID And TrkStockDetail.StockDtlInOutType=0 And (TrkTransItem.TrkTransBillID=" & lMyStkTransBillID & ")"
            Dim adoRst As ADODB.Recordset = G_objService.DB_ExecSelectSQL(strSQL, False)
            If adoRst.EOF = False Then
                strStockSiteNo = G_objService.SB_MyTrim(adoRst.Fields("StockSiteNo").Value)
            Else
                ErrorMessage = "未入库，不可操作！"
                Return False
            End If
            ' The first pass validates every row before anything is deleted. All rows must share
            ' one site, and the arrived quantity must not exceed on hand. Example: 10 arrived with
            ' 8 on hand means 2 left, so the cancel is refused.
            Do While adoRst.EOF = False
                If strStockSiteNo <> G_objService.SB_MyTrim(adoRst.Fields("StockSiteNo").Value) Then
                    ErrorMessage = "订单在多个站点卸货，请从明细进行操作！"
                    Return False
                End If
                If G_objService.SB_MyVal(adoRst.Fields("TransArriQty").Value) > G_objService.SB_MyVal(adoRst.Fields("StkQty").Value) Then
                    ErrorMessage = "订单货物已有出库，不可操作！"
                    Return False
                End If
                adoRst.MoveNext()
            Loop
            ' Rewinds the same recordset for the delete pass.
            adoRst.MoveFirst()

            Dim objStkDtl As New TrkStockDetail
            objStkDtl.SetService(G_objService)
            ' Delete failures are only logged, so the method can return True with some rows still
            ' present.
            Do While adoRst.EOF = False
                If objStkDtl.Delete(G_objService.SB_MyVal(adoRst.Fields("TrkStockDetailID").Value)) = False Then
                    G_objService.Sys_WriteDebug("MakeStkInTransBillCancel", objStkDtl.ErrorMessage & " TrkStockDetailID=" & G_objService.SB_MyVal(adoRst.Fields("TrkStockDetailID").Value))
                End If
                adoRst.MoveNext()
            Loop

            ' The log uses the trans bill's totals, not the sum of the deleted rows.
            modSysLog.G_MakeLogTMS(G_objService, modSysLog.SysLogType.Log_TMS_OrderBill, "订单取消到达入库,件=" & objTrkTransBill.TransBillQty & " 重=" & objTrkTransBill.TransBillWT & " 体=" & objTrkTransBill.TransBillVol, objTrkTransBill.OrderBillID, objTrkTransBill.TrkCarBillID, -1, -1)
            Return True
        Else
            ' A load failure returns False without setting ErrorMessage here.
            Return False
        End If
    End Function

    ''' <summary>
    '''  取消入库TransItem
    ''' </summary>
    ''' <param name="lMyStkTransItemID">TransItem ID</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MakeStkInTransItemCancel(lMyStkTransItemID As Integer) As Boolean
        Dim dStockQty As Decimal = 0
        Dim strStockSiteNo As String = ""
        Dim lOrderBillID As Integer = -1

        If lMyStkTransItemID < 1 Then
            ErrorMessage = "ID错误！"
            Return False
        End If

        Dim objTrkTransItem As New TrkTransItem
        objTrkTransItem.SetService(G_objService)
        If objTrkTransItem.LoadFromDB(lMyStkTransItemID) = True Then
            Dim strSQL As String = "Select TrkStock.OrderBillID,TrkStockDetail.TrkStockDetailID,TrkStock.StockSiteNo,(TrkStockItem.StockItemInQty-TrkStockItem.StockItemOutQty) AS StkQty From TrkStockItem,TrkStock,TrkStockDetail Where TrkStockItem.TrkStockID=TrkStock.TrkStockID "
            strSQL = strSQL & " And TrkStockItem.TrkStockItemID=TrkStockDetail.TrkStockItemID And TrkStockDetail.StockDtlInOutType=0 And (TrkStockDetail.TrkTransItemID=" & lMyStkTransItemID & ")"
            ' A static, read-only cursor is used so the validation pass can rewind with MoveFirst
            ' before deleting.
            Dim adoRst As New ADODB.Recordset
            G_objService.DB_GetRecordSet(adoRst, strSQL, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly, -1)
            If adoRst.EOF = False Then
                strStockSiteNo = G_objService.SB_MyTrim(adoRst.Fields("StockSiteNo").Value)
                ' On-hand quantity and order ID are taken from the first row only and compared
                ' once after the loop.
                dStockQty = G_objService.SB_MyVal(adoRst.Fields("StkQty").Value)
                lOrderBillID = G_objService.SB_MyVal(adoRst.Fields("OrderBillID").Value)
            Else
                ErrorMessage = "未入库，不可操作！"
                Return False
            End If
            ' Every row must be at the same site; details at several sites have to be cancelled
            ' one detail at a time.
            Do While adoRst.EOF = False
                If strStockSiteNo <> G_objService.SB_MyTrim(adoRst.Fields("StockSiteNo").Value) Then
                    ErrorMessage = "货物在多个站点卸货，请从明细进行操作！"
                    Return False
                End If
                adoRst.MoveNext()
            Loop
            ' If more has arrived than is still on hand, some goods have left stock, so the cancel
            ' is refused. Example: arrived 5, on hand 3.
            If objTrkTransItem.TransArriQty > dStockQty Then
                ErrorMessage = "货物已有出库，不可操作！"
                Return False
            End If
            adoRst.MoveFirst()

            Dim objStkDtl As New TrkStockDetail
            objStkDtl.SetService(G_objService)
            ' As in the trans bill cancel, delete failures are logged and do not change the
            ' result.
            Do While adoRst.EOF = False
                If objStkDtl.Delete(G_objService.SB_MyVal(adoRst.Fields("TrkStockDetailID").Value)) = False Then
                    G_objService.Sys_WriteDebug("MakeStkInTransItemCancel", objStkDtl.ErrorMessage & " TrkStockDetailID=" & G_objService.SB_MyVal(adoRst.Fields("TrkStockDetailID").Value))
                End If
                adoRst.MoveNext()
            Loop
            modSysLog.G_MakeLogTMS(G_objService, modSysLog.SysLogType.Log_TMS_OrderBill, "货物取消配载,件=" & objTrkTransItem.TransItemQty & " 重=" & objTrkTransItem.TransItemWT & " 体=" & objTrkTransItem.TransItemVol, lOrderBillID, modTMS.SubGetTransItemCarBillID(G_objService, lMyStkTransItemID), -1, -1)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' 库存转换
    ''' </summary>
    ''' <param name="lMyTrkStockItemID">TrkStockItemID</param>
    ''' <param name="lNewStkType">新仓库类型</param>
    ''' <param name="dQty">件数</param>
    ''' <param name="dWT">重量</param>
    ''' <param name="dVol">体积</param>
    ''' <returns>0: 失败; -1: 成功</returns>
    ''' <remarks></remarks>
    Public Function MakeStkChgStockItem(lMyTrkStockItemID As Integer, lNewStkType As Integer, dQty As Double, dWT As Double, dVol As Double) As Integer
        Dim lOutStkDtlID As Integer
        Dim lInStkItemID As Integer
        Dim strNewStockType As String
        Dim adoRst As ADODB.Recordset
        Dim strSQL As String

        ' Zero is rejected. Anything below 1 (negative or fractional) is later treated as "all on
        ' hand".
        If dQty = 0 Then
            ErrorMessage = "数量错误！"
            Return 0
        End If

        Dim objTrkStockItem As New TrkStockItem
        objTrkStockItem.SetService(G_objService)
        If objTrkStockItem.LoadFromDB(lMyTrkStockItemID) = True Then
            ' Three guards apply: nothing on hand, a request above on hand, and a target type
            ' equal to the current type. Each returns 0.
            If objTrkStockItem.StockItemInQty - objTrkStockItem.StockItemOutQty = 0 Then
                ErrorMessage = "无库存数量！"
                Return 0
            End If
            If dQty > objTrkStockItem.StockItemInQty - objTrkStockItem.StockItemOutQty Then
                ErrorMessage = "转换数量错误！"
                Return 0
            End If
            If objTrkStockItem.StockItemStkType = lNewStkType Then
                ErrorMessage = "仓库类型错误！"
                Return 0
            End If
            ' Example: in 10, out 4, request -1 gives 6. The upper-bound check above already let
            ' negative requests through.
            If dQty < 1 Then dQty = objTrkStockItem.StockItemInQty - objTrkStockItem.StockItemOutQty
            ' Weight and volume are prorated from inbound totals. Example: 200 kg in over 10
            ' pieces with dQty 6 gives 120 kg. Values are not clamped here.
            If dWT < 0 And objTrkStockItem.StockItemInQty > 0 Then dWT = objTrkStockItem.StockItemInWT * dQty / objTrkStockItem.StockItemInQty
            If dVol < 0 And objTrkStockItem.StockItemInQty > 0 Then dVol = objTrkStockItem.StockItemInVol * dQty / objTrkStockItem.StockItemInQty
            If dQty <= 0 Then
                ErrorMessage = "入库数量不能为空！"
                Return 0
            End If

            ' The first leg is an outbound row (type 1) on the original stock item with conversion
            ' flag 1, so the conversion is kept apart from ordinary out movements.
            Dim objTrkStockDtl As New TrkStockDetail
            objTrkStockDtl.SetService(G_objService)
            objTrkStockDtl.TrkTransItemID = -1
            objTrkStockDtl.TrkCargoItemID = objTrkStockItem.TrkCargoItemID
            objTrkStockDtl.TrkStockItemID = objTrkStockItem.TrkStockItemID
            objTrkStockDtl.TrkStockID = objTrkStockItem.TrkStockID
            objTrkStockDtl.StockDtlInOutType = 1
            objTrkStockDtl.StockDtlType = objTrkStockItem.StockItemStkType
            objTrkStockDtl.StockCvtFlag = 1
            objTrkStockDtl.StockDtlQty = dQty
            objTrkStockDtl.StockDtlWT = dWT
            objTrkStockDtl.StockDtlVol = dVol
            objTrkStockDtl.MakingDate = Now
            objTrkStockDtl.MakingPersonNo = G_objService.LG_GetParaStr(SysConst.LG_ParaIDConstants.LG_Para_DefaultUserNo)
            objTrkStockDtl.SaveToDB()
            ' The outbound detail ID is kept so the inbound leg can point back to it through
            ' FromStockDetailID.
            lOutStkDtlID = objTrkStockDtl.TrkStockDetailID
            lInStkItemID = -1

            Dim objTrkStockItem1 As New TrkStockItem
            objTrkStockItem1.SetService(G_objService)
            ' The target stock item sits under the same header and cargo item with the new type.
            ' It is created if missing, which keeps the one-item-per-type rule.
            strSQL = "Select TrkStockItemID From TrkStockItem Where StockItemStkType=" & lNewStkType & " And TrkCargoItemID=" & objTrkStockItem.TrkCargoItemID & " And TrkStockID=" & objTrkStockItem.TrkStockID
            adoRst = G_objService.DB_ExecSelectSQL(strSQL, False)
            If adoRst.EOF = True Then
                objTrkStockItem1.TrkStockID = objTrkStockItem.TrkStockID
                objTrkStockItem1.TrkCargoItemID = objTrkStockItem.TrkCargoItemID
                objTrkStockItem1.StockItemStkType = lNewStkType
                objTrkStockItem1.MakingDate = Now
                objTrkStockItem1.MakingPersonNo = G_objService.LG_GetParaStr(SysConst.LG_ParaIDConstants.LG_Para_DefaultUserNo)
                objTrkStockItem1.SaveToDB()
                lInStkItemID = objTrkStockItem1.TrkStockItemID
            Else
                lInStkItemID = G_objService.SB_MyVal(adoRst.Fields("TrkStockItemID").Value)
            End If

            strNewStockType = "转换仓库类型，从" & G_objService.CO_ConvertToString(SysConst.AllConstants.CONST_TRK_STOCKITEMTYPE, objTrkStockItem.StockItemStkType) _
                            & "到" & G_objService.CO_ConvertToString(SysConst.AllConstants.CONST_TRK_STOCKITEMTYPE, lNewStkType) _
                            & " 件=" & dQty & " 重=" & dWT & " 体=" & dVol & "(TrkStockItemID=" & lMyTrkStockItemID & ")"
            ' The log text names both types via the constant converter and is tied to the order
            ' found from the stock item.
            modSysLog.G_MakeLogTMS(G_objService, modSysLog.SysLogType.Log_TMS_OrderBill, strNewStockType, modTMS.SubGetStockItemOBLID(G_objService, lMyTrkStockItemID), -1, -1, -1)

            ' The same detail object is reused for the inbound leg. ClearData resets it first, so
            ' no ID or field from the outbound row carries over into the new save.
            objTrkStockDtl.ClearData(False)
            objTrkStockDtl.TrkTransItemID = -1
            objTrkStockDtl.FromStockDetailID = lOutStkDtlID
            objTrkStockDtl.TrkCargoItemID = objTrkStockItem.TrkCargoItemID
            objTrkStockDtl.TrkStockItemID = lInStkItemID
            objTrkStockDtl.TrkStockID = objTrkStockItem.TrkStockID
            objTrkStockDtl.StockDtlInOutType = 0
            objTrkStockDtl.StockDtlType = lNewStkType
            objTrkStockDtl.StockCvtFlag = 1
            objTrkStockDtl.StockDtlQty = dQty
            objTrkStockDtl.StockDtlWT = dWT
            objTrkStockDtl.StockDtlVol = dVol
            objTrkStockDtl.MakingDate = Now
            objTrkStockDtl.MakingPersonNo = G_objService.LG_GetParaStr(SysConst.LG_ParaIDConstants.LG_Para_DefaultUserNo)
            ' CInt of a Boolean gives -1 for True and 0 for False, which matches the documented
            ' return codes. The outbound leg stays saved even if this save fails.
            Return CInt(objTrkStockDtl.SaveToDB)
        Else
            ErrorMessage = "装载StockItem数据错误!"
            Return 0
        End If
    End Function

    ''' <summary>
    ''' 出库Order
    ''' </summary>
    ''' <param name="lMyOrderBillID">订单ID</param>
    ''' <param name="strMySiteNo">站点</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MakeStkOutOrderBillSeft(lMyOrderBillID As Integer, strMySiteNo As String) As Boolean
        Dim adoRst As ADODB.Recordset
        Dim strSQL As String

        ' Neither built-in customer site can be the source, because this method moves goods onto
        ' the wait-delivery site.
        If strMySiteNo = G_objService.DB_GetSystemValue(SysConst.AllSysSettingsParaIDConstents.Sys_CustomerWaitPickSiteNo) Then
            ErrorMessage = "站点不能是客户待提仓!"
            Return False
        End If
        If strMySiteNo = G_objService.DB_GetSystemValue(SysConst.AllSysSettingsParaIDConstents.Sys_CustomerWaitDeliverySiteNo) Then
            ErrorMessage = "站点不能是客户待送仓!"
            Return False
        End If
        If strMySiteNo.Length = 0 Then strMySiteNo = G_objService.LG_GetParaStr(SysConst.LG_ParaIDConstants.LG_Para_DefaultWareHouseNo)
        If strMySiteNo.Length = 0 Then
            ErrorMessage = "站点不能为空！"
            Return False
        End If

        ' Returns one row per stock item of the order at this site, with the cargo item's full
        ' quantity, weight and volume. Two correlated subqueries give that cargo item's in and out
        ' quantities at the site.
        strSQL = "Select TrkStockItem.TrkStockItemID,CargoItemQty,CargoItemWT,CargoItemVol,"
        strSQL = strSQL & "(Select StockItemInQty From TrkStockItem,TrkStock where TrkStockItem.TrkStockID=TrkStock.TrkStockID And TrkStock.OrderBillID =" & lMyOrderBillID & " And TrkStock.StockSiteNo='" & strMySiteNo.Replace("'", "''") & "' And TrkStockItem.TrkCargoItemID=TrkCargoItem.TrkCargoItemID) AS InQty,"
        strSQL = strSQL & "(Select StockItemOutQty From TrkStockItem,TrkStock where TrkStockItem.TrkStockID=TrkStock.TrkStockID And TrkStock.OrderBillID =" & lMyOrderBillID & " And TrkStock.StockSiteNo='" & strMySiteNo.Replace("'", "''") & "' And TrkStockItem.TrkCargoItemID=TrkCargoItem.TrkCargoItemID) AS OutQty"
        strSQL = strSQL & " From TrkCargoItem,TrkStockItem,TrkStock Where TrkCargoItem.OrderBillID=" & lMyOrderBillID & " And TrkStock.StockSiteNo='" & strMySiteNo.Replace("'", "''") & "'"
        strSQL = strSQL & " And TrkCargoItem.TrkCargoItemID=TrkStockItem.TrkCargoItemID And TrkStockItem.TrkStockID=TrkStock.TrkStockID"
        adoRst = New ADODB.Recordset
        ' A static cursor allows the MoveFirst rewind between the validation and move passes.
        G_objService.DB_GetRecordSet(adoRst, strSQL, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly, -1)

        If adoRst.EOF = True Then
            ErrorMessage = "没有货物，不可操作!"
            Return False
        Else
            ' The first pass requires every cargo item to be fully received (inbound equals cargo
            ' quantity) and nothing shipped yet. A single short or partly shipped item stops the
            ' whole order.
            Do While adoRst.EOF = False
                If G_objService.SB_MyVal(adoRst.Fields("CargoItemQty").Value) <> G_objService.SB_MyVal(adoRst.Fields("InQty").Value) Then
                    ErrorMessage = "订单货物没有到全，不可操作!"
                    Return False
                End If
                If G_objService.SB_MyVal(adoRst.Fields("OutQty").Value) > 0 Then
                    ErrorMessage = "订单货物已有出库，不可操作!"
                    Return False
                End If
                adoRst.MoveNext()
            Loop
            ' The wait-delivery site must be configured; without it the move would have no
            ' destination.
            If G_objService.DB_GetSystemValue(SysConst.AllSysSettingsParaIDConstents.Sys_CustomerWaitDeliverySiteNo).Length = 0 Then
                ErrorMessage = "系统设置客户待送仓错误!"
                Return False
            End If

            adoRst.MoveFirst()
            ' Each stock item is moved in full. Failures are logged and the method still returns
            ' True after writing the order log.
            Do While adoRst.EOF = False
                If MakeStkOutStockItemSeft(G_objService.SB_MyVal(adoRst.Fields("TrkStockItemID").Value), _
                        G_objService.SB_MyVal(adoRst.Fields("CargoItemQty").Value), _
                        G_objService.SB_MyVal(adoRst.Fields("CargoItemWT").Value), _
                        G_objService.SB_MyVal(adoRst.Fields("CargoItemVol").Value)) = False Then
                    G_objService.Sys_WriteDebug("MakeStkOutOrderBillSeft", ErrorMessage & " TrkStockItemID=" & G_objService.SB_MyVal(adoRst.Fields("TrkStockItemID").Value))
                End If
                adoRst.MoveNext()
            Loop
            modSysLog.G_MakeLogTMS(G_objService, modSysLog.SysLogType.Log_TMS_OrderBill, "整单自提，操作站点" & strMySiteNo, lMyOrderBillID, -1, -1, -1)
            Return True
        End If
    End Function

    ''' <summary>
    ''' 出库TrkStockItem
    ''' </summary>
    ''' <param name="lMyTrkStockItemID">TrkStockItem ID</param>
    ''' <param name="dQty">出库件数</param>
    ''' <param name="dWT">出库重量</param>
    ''' <param name="dVol">出库体积</param>
    ''' <returns>True: 成功; False: 失败</returns>
    ''' <remarks></remarks>
    Public Function MakeStkOutStockItemSeft(lMyTrkStockItemID As Integer, dQty As Double, dWT As Double, dVol As Double) As Boolean
        '站点参数
        If SubMakeStkOutStockItemSeft(lMyTrkStockItemID, dQty, dWT, dVol, G_objService.DB_GetSystemValue(SysConst.AllSysSettingsParaIDConstents.Sys_CustomerWaitDeliverySiteNo), 0) = True Then
            ' The log entry is written only after a successful move and is tied to the order found
            ' from the stock item ID.
            modSysLog.G_MakeLogTMS(G_objService, modSysLog.SysLogType.Log_TMS_OrderBill, "货物自提,件=" & dQty & " 重=" & dWT & " 体=" & dVol, modTMS.SubGetStockItemOBLID(G_objService, lMyTrkStockItemID), -1, -1, -1)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' 增加库存站点
    ''' </summary>
    ''' <param name="lMyOrderBillID"></param>
    ''' <param name="strMySiteNo"></param>
    ''' <param name="strMyStocktype"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SubMakeTrkStock(lMyOrderBillID As Integer, strMySiteNo As String, strMyStocktype As Integer) As Integer
        Dim adoRst As ADODB.Recordset
        Dim strSQL As String

        ' This method returns a header ID, and -1 signals failure.
        If lMyOrderBillID < 1 Then
            ErrorMessage = "OrderBillID错误！"
            Return -1
        End If

        ' An empty site falls back to the order's SubDepNo. The fallback is also written to this
        ' object's StockSiteNo, which the explicit-site path leaves unchanged.
        If strMySiteNo.Length = 0 Then
            strSQL = "Select SubDepNo From SvcOrderBill Where SvcOrderBill.OrderBillID=" & lMyOrderBillID
            adoRst = G_objService.DB_ExecSelectSQL(strSQL, False)
            If adoRst.EOF = False Then
                strMySiteNo = G_objService.SB_MyTrim(adoRst.Fields("SubDepNo").Value)
                Me.StockSiteNo = strMySiteNo
            End If
        End If
        If strMySiteNo.Length = 0 Then
            ErrorMessage = "站点不能为空！"
            Return -1
        End If

        ' Matches on order and site only. An existing header of any type is returned, and
        ' strMyStocktype is applied only when a new header is created.
        strSQL = "Select TrkStock.TrkStockID From TrkStock Where TrkStock.StockSiteNo='" & strMySiteNo.Replace("'", "''") & "' And TrkStock.OrderBillID=" & lMyOrderBillID
        adoRst = G_objService.DB_ExecSelectSQL(strSQL, False)
        If adoRst.EOF = True Then
            Dim objTrkStock As New TrkStock
            objTrkStock.SetService(G_objService)
            objTrkStock.OrderBillID = lMyOrderBillID
            objTrkStock.StockSiteIdx = 0
            objTrkStock.StockSiteNo = strMySiteNo
            objTrkStock.StockSiteType = strMyStocktype
            objTrkStock.StockCompanyNo = ""
            objTrkStock.MakingPersonNo = G_objService.LG_GetParaStr(SysConst.LG_ParaIDConstants.LG_Para_DefaultUserNo)
            objTrkStock.MakingDate = Now
            objTrkStock.StockInDate = Now
            objTrkStock.SaveToDB()
            Return objTrkStock.TrkStockID
        Else
            Return G_objService.SB_MyVal(adoRst.Fields("TrkStockID").Value)
        End If
    End Function

    ''' <summary>
    ''' 取消入库
    ''' </summary>
    ''' <param name="lMyStkStockID">库存ID</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MakeStkInStockCancel(lMyStkStockID As Integer) As Boolean
        Dim lTransBillID As Integer = -1
        Dim lTransBillCount As Integer = 1
        Dim lTransItemCount As Integer = 1
        Dim lTransItemID As Integer = -1
        Dim objTrkStock As New TrkStock
        Dim adoRst As ADODB.Recordset
        Dim strSQL As String

        If lMyStkStockID < 1 Then
            ErrorMessage = "ID错误！"
            Return False
        End If

        objTrkStock.SetService(G_objService)
        If objTrkStock.LoadFromDB(lMyStkStockID) = True Then
            ' The wait-pick site is kept out of cancels; goods leave it only through the
            ' self-delivery path.
            If objTrkStock.StockSiteNo = G_objService.DB_GetSystemValue(SysConst.AllSysSettingsParaIDConstents.Sys_CustomerWaitPickSiteNo) Then
                ErrorMessage = "客户待提仓不能取消！"
                Return False
            End If
            ' The header's on-hand total (in minus out) must be positive.
            If objTrkStock.StockInQty - objTrkStock.StockOutQty <= 0 Then
                ErrorMessage = "没有库存，不能取消！"
                Return False
            End If

            ' Lists every inbound detail of this header. The LEFT JOIN keeps self-delivered
            ' details that have no trans item, and the rows are ordered by trans bill. StkQty is
            ' the on-hand quantity of each detail's stock item.
            strSQL = "Select TrkTransItem.TrkTransBillID,TrkStockDetail.TrkTransItemID,TrkStockDetail.TrkStockDetailID,FromStockDetailID,(StockItemInQty-StockItemOutQty) AS StkQty,StockDtlQty "
            strSQL = strSQL & " From TrkStockDetail LEFT JOIN TrkTransItem ON TrkStockDetail.TrkTransItemID=TrkTransItem.TrkTransItemID,TrkStockItem"
            strSQL = strSQL & " Where TrkStockDetail.TrkStockItemID=TrkStockItem.TrkStockItemID And StockDtlInOutType=0 And (TrkStockDetail.TrkStockID=" & lMyStkStockID & ") Order By TrkTransItem.TrkTransBillID"
            adoRst = G_objService.DB_ExecSelectSQL(strSQL, False)
            If adoRst.EOF = True Then
                ErrorMessage = "未入库，不可操作！"
                Return False
            Else
                ' The first row's trans bill and trans item are the reference values for the
                ' counts below.
                lTransBillID = G_objService.SB_MyVal(adoRst.Fields("TrkTransBillID").Value)
                lTransItemID = G_objService.SB_MyVal(adoRst.Fields("TrkTransItemID").Value)
            End If
            ' Each detail must still be covered by its stock item's on-hand quantity. The counters
            ' add one per row that differs from the first row, not per distinct value. Example:
            ' bills 5, 5, 7 give a count of 2.
            Do While adoRst.EOF = False
                If G_objService.SB_MyVal(adoRst.Fields("StockDtlQty").Value) > G_objService.SB_MyVal(adoRst.Fields("StkQty").Value) Then
                    ErrorMessage = "货物库存不足，不可操作！"
                    Return False
                End If
                If G_objService.SB_MyVal(adoRst.Fields("TrkTransBillID").Value) <> lTransBillID Then lTransBillCount = lTransBillCount + 1
                If G_objService.SB_MyVal(adoRst.Fields("TrkTransItemID").Value) <> lTransItemID Then lTransItemCount = lTransItemCount + 1
                adoRst.MoveNext()
            Loop

            ' A positive first bill means arrival stock. With a single bill, the whole cancel is
            ' handed to MakeStkInTransBillCancel.
            If lTransBillID > 0 Then
                If lTransBillCount > 1 Then
                    ErrorMessage = "多个运单入库，请从运单取消入库！"
                    Return False
                Else
                    Return MakeStkInTransBillCancel(lTransBillID)
                End If
            Else
                ' Otherwise every row must carry the first row's trans item ID. Each detail is
                ' then cancelled as a self-delivery, and the loop stops at the first failure,
                ' leaving earlier cancels in place.
                If lTransItemCount > 1 Then
                    ErrorMessage = "多种方式入库，请从明细取消入库！"
                    Return False
                Else
                    adoRst.MoveFirst()
                    Do While adoRst.EOF = False
                        If SubMakeStkInStockDetailSeftCancel(G_objService.SB_MyVal(adoRst.Fields("TrkStockDetailID").Value)) = False Then Return False
                        adoRst.MoveNext()
                    Loop
                    Return True
                End If
            End If
        Else
            ErrorMessage = objTrkStock.ErrorMessage
            Return False
        End If
    End Function

    ''' <summary>
    ''' 自送/自提入库取消
    ''' </summary>
    ''' <param name="lMyStkStockDetailID">入库明细ID</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SubMakeStkInStockDetailSeftCancel(lMyStkStockDetailID As Integer) As Boolean
        Dim adoRst As ADODB.Recordset
        Dim strSQL As String

        ' Loads the detail with its direction, trans item link, source detail, order and its stock
        ' item's on-hand quantity.
        strSQL = "Select TrkStockDetail.TrkTransItemID,TrkStockDetail.TrkStockDetailID,FromStockDetailID,(StockItemInQty-StockItemOutQty) AS StkQty,StockDtlQty,StockDtlWT,StockDtlVol,StockDtlInOutType,TrkStock.OrderBillID From TrkStockDetail,TrkStockItem,TrkStock " _
                & "Where TrkStockDetail.TrkStockItemID=TrkStockItem.TrkStockItemID And TrkStockItem.TrkStockID=TrkStock.TrkStockID And (TrkStockDetail.TrkStockDetailID=" & lMyStkStockDetailID & ")"
        adoRst = G_objService.DB_ExecSelectSQL(strSQL, False)
        ' All four guards must pass: the row exists, it is inbound, it has no positive trans item,
        ' and its quantity is still covered by on-hand stock.
        If adoRst.EOF = True Then
            ErrorMessage = "数据错误！"
            Return False
        End If
        If G_objService.SB_MyVal(adoRst.Fields("StockDtlInOutType").Value) <> 0 Then
            ErrorMessage = "必须是入库！"
            Return False
        End If
        If G_objService.SB_MyVal(adoRst.Fields("TrkTransItemID").Value) > 0 Then
            ErrorMessage = "必须是自送/自提！"
            Return False
        End If
        If G_objService.SB_MyVal(adoRst.Fields("StockDtlQty").Value) > G_objService.SB_MyVal(adoRst.Fields("StkQty").Value) Then
            ErrorMessage = "库存不足，不可以取消！"
            Return False
        End If

        Dim objStkDtl As New TrkStockDetail
        objStkDtl.SetService(G_objService)

        ' A detail with a source deletes that source row first. The source delete's result does
        ' not affect the return value, which depends only on deleting the detail itself.
        If G_objService.SB_MyVal(adoRst.Fields("FromStockDetailID").Value) > 0 Then
            objStkDtl.Delete(G_objService.SB_MyVal(adoRst.Fields("FromStockDetailID").Value))
        Else
            ' A detail without a source is still deleted; the missing link is only written to the
            ' debug log.
            G_objService.Sys_WriteDebug("MakeStkInStockDetailSeftCancel", "删除TrkStockDetail对应的FromStockDetailID错误，StkStockDetailID=" & lMyStkStockDetailID)
        End If

        ' On success the log uses the deleted row's quantity, weight and volume and its header's
        ' order ID. On failure the detail object's own error is passed up.
        If objStkDtl.Delete(G_objService.SB_MyVal(adoRst.Fields("TrkStockDetailID").Value)) = True Then
            modSysLog.G_MakeLogTMS(G_objService, modSysLog.SysLogType.Log_TMS_OrderBill, "自送/自提货物入库取消,件=" & G_objService.SB_MyVal(adoRst.Fields("StockDtlQty").Value) & " 重=" & G_objService.SB_MyVal(adoRst.Fields("StockDtlWT").Value) & " 体=" & G_objService.SB_MyVal(adoRst.Fields("StockDtlVol").Value), CInt(G_objService.SB_MyVal(adoRst.Fields("OrderBillID").Value)), -1, -1, -1)
            Return True
        Else
            ErrorMessage = objStkDtl.ErrorMessage
            Return False
        End If
    End Function


End Class
