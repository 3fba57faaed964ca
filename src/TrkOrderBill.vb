' Handles truck transport order bills in three areas: saving a bill, regenerating its system-made
' fees from a fee group, and moving the order forward through a fixed sequence of TMS statuses.
' SaveToDB fills in defaults and province codes before the base save, then adds two stock-site
' rows for a new bill. Most MakeStatus methods read StatusOrderBillType and refuse when the
' current value is already at or past their target. They can record a trace through SubMakeTrace,
' then hand off to SubMakeOrderBillStatusChg, which writes the status, logs it and stamps the
' matching SvcOrderOperate columns. Failures return False with ErrorMessage set.
Imports ADODB
Imports Fennoza.AWSysBase.SysConst
Imports Fennoza.AWSysBase.SysBaseCargo
Imports Fennoza.AWSvcMain.SvcCbMain

Imports Fennoza.AWFMSMainBase

''' <summary>
''' Extends TrkCBWholeBill. SaveToDB works on the loaded Obj_OrderBill and Obj_Port fields. Every
''' other public method takes an OrderBillID and reads and writes the database rows for that order
''' directly.
''' </summary>
Public Class TrkOrderBill
    Inherits TrkCBWholeBill


    ''' <summary>
    ''' Returns the result of the base save. The preparation steps run first so that the generated
    ''' code, the whole/truck types and any looked-up province codes are in place when the base save
    ''' writes them.
    ''' </summary>
    Public Function SaveToDB() As Boolean
        Dim oldStatus As SysObjStatusConstants
        ' Captured before MyBase.SaveToDB runs. The stock rows further down are then added only
        ' for a bill that was new when this call began, whatever ObjStatus the base save leaves
        ' behind.
        oldStatus = Me.ObjStatus
        If Me.ObjStatus = SysObjStatusConstants.ObjStatus_AddNew Then
            ' A code supplied by the caller is kept. A flow number is generated only when
            ' OrderBillCode is empty, and only for a bill being added.
            If Obj_OrderBill.OrderBillCode.Length = 0 Then  '未传单号，生成单号
                Obj_OrderBill.OrderBillCode =
                    G_objService.FL_GenerateFlowNo(SvcClassTypeConstants.TypeTrkOrderBill, "")
            End If
            ' Each new bill is stamped as whole type and truck business, overwriting whatever the
            ' caller set. Existing bills keep their values.
            Obj_OrderBill.WholePartType = SvcWholePartTypeConstants.TypeWhole  '整零类型
            Obj_OrderBill.AirSeaType = SvcAirSeaTypeConstants.TypeTruck '空运和海运业务类型
        End If
        ' The load province is derived only when it is blank and a load city is given. An existing
        ' province is never replaced, even if it differs from the city's. If the city is not in
        ' MTCity, the province stays empty.
        If Obj_Port.LoadProvinceNo.Length = 0 Then  '装货省市
            If Obj_Port.LoadCityNo.Length > 0 Then
                Dim oRdsTmp As Recordset
                ' Apostrophes in the city code are doubled so the code stays inside the SQL
                ' literal: a code O'K becomes 'O''K'.
                oRdsTmp = G_objService.DB_ExecSelectSQL("Select ProvinceNo From MTCity Where CityNo='" + Replace(Obj_Port.LoadCityNo, "'", "''") + "'")
                If Not oRdsTmp.EOF Then
                    Obj_Port.LoadProvinceNo = G_objService.SB_MyTrim(oRdsTmp.Fields("ProvinceNo").Value)
                End If
            End If
        End If
        ' Same derivation for the destination side: DestProvinceNo comes from the MTCity row of
        ' DestCityNo, only when the province is blank and the city is not.
        If Obj_Port.DestProvinceNo.Length = 0 Then  '卸货省市
            If Obj_Port.DestCityNo.Length > 0 Then
                Dim oRdsTmp As Recordset
                oRdsTmp = G_objService.DB_ExecSelectSQL("Select ProvinceNo From MTCity Where CityNo='" + Replace(Obj_Port.DestCityNo, "'", "''") + "'")
                If Not oRdsTmp.EOF Then
                    Obj_Port.DestProvinceNo = G_objService.SB_MyTrim(oRdsTmp.Fields("ProvinceNo").Value)
                End If
            End If
        End If
        ' If the base save fails, no stock rows are added and False is returned. The code and
        ' province values filled in above remain on the object.
        If MyBase.SaveToDB() = True Then
            If oldStatus = SysObjStatusConstants.ObjStatus_AddNew Then '新增加其他内容
                '增加默认库存信息
                Dim objTrkStock As TrkStock
                ' One TrkStock instance writes both default rows. The first is the pre-send site
                ' and the second is the receive site, each with its site code read from a system
                ' value.
                objTrkStock = New TrkStock
                objTrkStock.SetService(G_objService)
                objTrkStock.OrderBillID = Obj_OrderBill.OrderBillID '订单身份号
                ' The pre-send row uses site index -1 and the receive row uses 1000, so the two
                ' default rows get different indexes.
                objTrkStock.StockSiteIdx = -1
                objTrkStock.StockSiteNo = G_objService.DB_GetSystemValue(SystemConstValue.IdxTrkStkSendDefault) '库位代号
                objTrkStock.StockSiteType = TrkStockSiteTypeConstants.TypePreSend '库位分类
                objTrkStock.StockCompanyNo = "" '库位公司代号
                objTrkStock.MakingPersonNo = G_objService.LG_GetParaStr(ParaDefConstants.PersonNo)
                objTrkStock.MakingDate = Now
                objTrkStock.StockInDate = Now '预计入库日期
                objTrkStock.SaveToDB()
                ' Resets the shared object so fields of the pre-send row do not carry into the
                ' receive row. This is why OrderBillID has to be assigned again on the next line.
                ' StockInDate is not set again, so the receive row keeps the cleared value.
                objTrkStock.ClearData()
                objTrkStock.OrderBillID = Obj_OrderBill.OrderBillID '订单身份号
                objTrkStock.StockSiteIdx = 1000 '库位顺号
                objTrkStock.StockSiteNo = G_objService.DB_GetSystemValue(SystemConstValue.IdxTrkStkRecvDefault) '库位代号
                objTrkStock.StockSiteType = TrkStockSiteTypeConstants.TypeRecv '库位分类
                objTrkStock.StockCompanyNo = "" '库位公司代号
                objTrkStock.MakingPersonNo = G_objService.LG_GetParaStr(ParaDefConstants.PersonNo)
                objTrkStock.MakingDate = Now '制单日期
                objTrkStock.SaveToDB()
            End If
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Writes an order-bill TMS log entry through G_MakeLogTMS using the Log_TMS_OrderBill type. It
    ''' passes the order and car bill IDs and -1 for the last two positions. The G_objService
    ''' parameter, not the member, is the service used.
    ''' </summary>
    Public Sub MakeG_MakeLogTMSOrderBill(ByVal G_objService As AWSysBase.SysServer,
                                            ByVal strMsg As String,
                                            ByVal lMyOrderBillID As Integer,
                                            ByVal lMyTrkCarBillID As Integer,
                                            ByVal lTrkProcessID As Integer,
                                            ByVal lTrkTruckBillID As Integer)
        G_MakeLogTMS(G_objService, SysLogType.Log_TMS_OrderBill, strMsg, lMyOrderBillID, lMyTrkCarBillID, -1, -1)
    End Sub


    '20200704 生成订单费用功能
    Public Function GenerateOrderBillFee(ByVal lMyOrderBillID As Integer) As Boolean
        '如果订单下有费用先删除费用后增加
        Dim clsMakeFee As New AWFinMain.FunMakeFee
        ' Regenerates the order's automatic fees. It reads the order's CusAgentNo as the fee
        ' group, deletes the fees this method made earlier, loads price items from the group, and
        ' saves one auto-confirmed FinFee per usable item. Any failure returns False with
        ' ErrorMessage set.
        clsMakeFee.SetService(G_objService)
        Dim strFeeGroup As String = ""
        ' CusAgentNo is the fee group code passed to LoadFromFMSFeeGroup below. A missing order
        ' row stops the method before anything is deleted.
        Dim strSql As String = "select CusAgentNo from SvcOrderBill where OrderBillID=" & lMyOrderBillID
        Dim oTable As DataTable
        oTable = G_objService.DB_ExecSelectSQLTable(strSql)
        If oTable.Rows.Count <= 0 Then
            ErrorMessage = "找不到订单"
            Return False
        End If
        strFeeGroup = G_objService.SB_MyTrim(oTable.Rows(0).Item("CusAgentNo"))

        Dim strMySql As String = ""
        Dim tmpTable As DataTable = Nothing
        strMySql = ""
        strMySql += vbCrLf & "Select "
        strMySql += vbCrLf & Chr(9) & "SvcOrderFee.OrderFeeID"
        strMySql += vbCrLf & "From "
        strMySql += vbCrLf & Chr(9) & "SvcOrderFee inner join SvcAccount on  SvcOrderFee.AccountID=SvcAccount.AccountID"
        strMySql += vbCrLf & "Where "
        ' Picks only fees whose account has CreditDebitType 1 and MakingPersonNo 'System'. That is
        ' the maker stamp this method writes further down, so hand-entered fees and fees of the
        ' other direction are left in place.
        strMySql += vbCrLf & " SvcAccount.CreditDebitType=1 " _
                      & " " _
                      & " And SvcAccount.MakingPersonNo='System' " _
                      & " And SvcOrderFee.OrderBillID =" & lMyOrderBillID
        tmpTable = G_objService.DB_ExecSelectSQLTable(strMySql)
        If tmpTable Is Nothing = False Then
            If tmpTable.Rows.Count > 0 Then
                For i As Integer = 0 To (tmpTable.Rows.Count - 1) Step 1
                    Dim oObj As New Fennoza.AWFinMain.FinFee
                    oObj.SetService(G_objService)
                    ' Fees are deleted one by one by OrderFeeID. The first failed delete stops the
                    ' method, so earlier deletes stand, later ones are not tried, and no new fees
                    ' are generated.
                    If oObj.Delete(CInt(tmpTable.Rows(i).Item("OrderFeeID"))) = False Then
                        ErrorMessage = "费用删除失败。" & oObj.ErrorMessage & "。请从订单中删除费用，重新生成费用信息！"
                        Return False
                    End If
                Next

            End If

        End If

        ' This check comes after the deletion loop. An order with a blank CusAgentNo therefore
        ' loses its earlier system fees and then returns False without new ones.
        If strFeeGroup = "" Then
            ErrorMessage = "未找到订单下费用模板"
            Return False
        End If


        ' Fills clsMakeFee.PriceFeeItems from the fee group for this order. If loading fails, the
        ' deletes above remain and the loader's ErrorMessage is passed back.
        If clsMakeFee.LoadFromFMSFeeGroup(strFeeGroup, SvcTabShareTypeConstants.Undefined,
            lMyOrderBillID) = False Then
            ErrorMessage = clsMakeFee.ErrorMessage
            Return False
        End If

        Dim oFin As Fennoza.AWFinMain.FinFee

        ' A single FinFee is reused for every item. ClearData at the top of each pass clears the
        ' previous item's values before the new ones are set.
        oFin = New Fennoza.AWFinMain.FinFee
        oFin.SetService(G_objService)

        For i As Integer = 0 To clsMakeFee.PriceFeeItems.Count - 1 Step 1
            oFin.ClearData()
            ' Account and fee parts both carry the order ID. Most item fields below are copied to
            ' both parts; a few go to only one side.
            oFin.Obj_Acc.OrderBillID = lMyOrderBillID
            oFin.Obj_Fee.OrderBillID = lMyOrderBillID

            '内部类型，此类型用于获取指定单号相同内容的费用信息
            oFin.Obj_Acc.InnerType = SvcFeeInnerTypeConstants.PartItself '费用本身
            ' Stock-type items are kept only when Unit falls in the range from StkFromDayCount up
            ' to, but not including, StkToDayCount. With From 0 and To 30, a Unit of 29 is used,
            ' while 30 hits Continue For and the item is skipped.
            If clsMakeFee.PriceFeeItems(i).UnitType = SvcUnitTypeConstants.Stock Then
                If clsMakeFee.PriceFeeItems(i).Unit >= clsMakeFee.PriceFeeItems(i).StkFromDayCount And _
                     clsMakeFee.PriceFeeItems(i).Unit < clsMakeFee.PriceFeeItems(i).StkToDayCount Then
                Else
                    Continue For
                End If
            End If

            ' A negative value marks a field the item does not set, so the cleared default is
            ' kept. The codes are compared through CDbl, so they must be numeric text or the
            ' conversion throws.
            If CDbl(clsMakeFee.PriceFeeItems(i).FeeObjectNo) >= 0 Then
                oFin.Obj_Acc.FeeObjectNo = clsMakeFee.PriceFeeItems(i).FeeObjectNo '费用对象代号
                oFin.Obj_Fee.FeeObjectNo = clsMakeFee.PriceFeeItems(i).FeeObjectNo '费用对象代号

            End If


            If CDbl(clsMakeFee.PriceFeeItems(i).FeeTypeNo) >= 0 Then
                oFin.Obj_Acc.FeeTypeNo = clsMakeFee.PriceFeeItems(i).FeeTypeNo '费用代号
                oFin.Obj_Fee.FeeTypeNo = clsMakeFee.PriceFeeItems(i).FeeTypeNo '费用代号
            End If


            ' The same negative-means-unset rule applies to unit price, unit count, fee amount,
            ' currency and account type. Fee amount goes to TotalFeeAmount on the account side and
            ' to FeeAmount on the fee side.
            If clsMakeFee.PriceFeeItems(i).UnitPrice >= 0 Then
                oFin.Obj_Acc.UnitPrice = clsMakeFee.PriceFeeItems(i).UnitPrice '单价
                oFin.Obj_Fee.UnitPrice = clsMakeFee.PriceFeeItems(i).UnitPrice '单价
            End If
            If clsMakeFee.PriceFeeItems(i).Unit >= 0 Then
                oFin.Obj_Acc.Unit = clsMakeFee.PriceFeeItems(i).Unit '费用单位数量Unit
                oFin.Obj_Fee.Unit = clsMakeFee.PriceFeeItems(i).Unit '费用单位数量Unit
            End If


            If clsMakeFee.PriceFeeItems(i).FeeAmount >= 0 Then
                oFin.Obj_Acc.TotalFeeAmount = clsMakeFee.PriceFeeItems(i).FeeAmount '费用金额
                oFin.Obj_Fee.FeeAmount = clsMakeFee.PriceFeeItems(i).FeeAmount '费用金额
            End If


            If clsMakeFee.PriceFeeItems(i).CurrencyType >= 0 Then
                oFin.Obj_Acc.CurrencyType = clsMakeFee.PriceFeeItems(i).CurrencyType '币种类型
                oFin.Obj_Fee.CurrencyType = clsMakeFee.PriceFeeItems(i).CurrencyType '币种类型
            End If

            If clsMakeFee.PriceFeeItems(i).AccountType >= 0 Then
                oFin.Obj_Acc.AccountType = clsMakeFee.PriceFeeItems(i).AccountType '账册类型Account
                oFin.Obj_Fee.AccountType = clsMakeFee.PriceFeeItems(i).AccountType '账册类型Account
            End If

            If clsMakeFee.PriceFeeItems(i).FeeNote.Length >= 0 Then
                oFin.Obj_Acc.AccountNote = clsMakeFee.PriceFeeItems(i).FeeNote '费用说明，是directfee
                oFin.Obj_Fee.FeeNote = clsMakeFee.PriceFeeItems(i).FeeNote '费用说明，是directfee
            End If

            ' The payment method exists only on the fee part. The enum is compared as an integer
            ' against the same negative sentinel.
            If CInt(clsMakeFee.PriceFeeItems(i).FeePayType) >= 0 Then
                oFin.Obj_Fee.FeePayType = clsMakeFee.PriceFeeItems(i).FeePayType '付费方式
            End If

            If clsMakeFee.PriceFeeItems(i).ClassNo.Length >= 0 Then
                oFin.Obj_Fee.ClassNo = clsMakeFee.PriceFeeItems(i).ClassNo '分类说明，是userdefine1
            End If
            ' A positive TaxAmount is stored as TaxRateType and divided by 1000 to get the
            ' divisor. For TotalFeeAmount 106 and TaxAmount 1060, the divisor is 1.06,
            ' TotalTaxAmount = 106 / 1.06 = 100 and TaxAmount = 106 - 100 = 6. Zero or negative
            ' leaves all three tax fields at their cleared values.
            If clsMakeFee.PriceFeeItems(i).TaxAmount > 0 Then
                oFin.Obj_Acc.TaxRateType = clsMakeFee.PriceFeeItems(i).TaxAmount '税率类型（实数数值）
                oFin.Obj_Acc.TotalTaxAmount = oFin.Obj_Acc.TotalFeeAmount / (clsMakeFee.PriceFeeItems(i).TaxAmount / 1000) '总税额
                If clsMakeFee.PriceFeeItems(i).TaxAmount >= 0 Then
                    oFin.Obj_Acc.TaxAmount = oFin.Obj_Acc.TotalFeeAmount - oFin.Obj_Acc.TotalTaxAmount ' 税额（未税金额）
                End If


            End If

            ' UnitType is copied only when it is above Undefined, and only to the account part.
            If clsMakeFee.PriceFeeItems(i).UnitType > SvcUnitTypeConstants.Undefined Then
                oFin.Obj_Acc.UnitType = clsMakeFee.PriceFeeItems(i).UnitType '计数类型
            End If

            ' The debit/credit direction must match the CreditDebitType 1 filter in the delete
            ' query above, or a fee made here will not be removed by the next regeneration.
            If clsMakeFee.PriceFeeItems(i).CreditDebitType >= 0 Then
                oFin.Obj_Acc.CreditDebitType = clsMakeFee.PriceFeeItems(i).CreditDebitType '借贷方向类型
                oFin.Obj_Fee.CreditDebitType = clsMakeFee.PriceFeeItems(i).CreditDebitType '借贷方向类型
            End If

            If clsMakeFee.PriceFeeItems(i).ProfitCenterNo.Length >= 0 Then

                oFin.Obj_Acc.Costcenter = clsMakeFee.PriceFeeItems(i).ProfitCenterNo  '成本（利润）中心代号
            End If


            ' Each generated account is marked with ExternalAuthority 1.
            oFin.Obj_Acc.ExternalAuthority = 1 '外部权限标志
            ' The rate is looked up for the item's currency at the current time and the logged-in
            ' user's department. A negative result leaves ExchangeRate at its cleared value.
            If AWFinMain.FinFee.GetExchRate(G_objService, 0, CInt(clsMakeFee.PriceFeeItems(i).CurrencyType), Now, G_objService.LG_GetParaStr(ParaDefConstants.DepartmentNo)) >= 0 Then
                oFin.Obj_Acc.ExchangeRate = AWFinMain.FinFee.GetExchRate(G_objService, 0, CInt(clsMakeFee.PriceFeeItems(i).CurrencyType), Now, G_objService.LG_GetParaStr(ParaDefConstants.DepartmentNo))
            End If

            If clsMakeFee.PriceFeeItems(i).ProfitCenterNo.Length >= 0 Then
                oFin.Obj_Acc.Costcenter = clsMakeFee.PriceFeeItems(i).ProfitCenterNo '成本（利润）中心代号
            End If

            ' Only a cleared object still marked as add-new takes the creation branch, which
            ' stamps the audit fields and requires a usable fee. Any other status is saved as it
            ' is.
            If oFin.Obj_Acc.ObjStatus <> SysObjStatusConstants.ObjStatus_AddNew Then
                If oFin.SaveToDBNew() = False Then
                End If

            Else '不存在费用则添加
                oFin.Obj_Acc.LatestDate = Now '最后修改日期
                oFin.Obj_Acc.LatestPersonNo = G_objService.LG_GetParaStr(ParaDefConstants.PersonNo) '最后修改人代号
                oFin.Obj_Acc.MakingDate = Now  '制单日期
                ' The literal "System" is what the delete query at the top of this method filters
                ' on. Changing it here means earlier generated fees would no longer be removed.
                oFin.Obj_Acc.MakingPersonNo = "System" '制单员代号
                oFin.Obj_Acc.DepartmentNo = G_objService.LG_GetParaStr(ParaDefConstants.DepartmentNo) '部门代号
                oFin.Obj_Fee.LatestDate = Now '最后修改日期
                oFin.Obj_Fee.LatestPersonNo = G_objService.LG_GetParaStr(ParaDefConstants.PersonNo) '最后修改员代号
                oFin.Obj_Fee.MakingDate = Now  '制单日期
                oFin.Obj_Fee.MakingPersonNo = "System" '制单员代号
                oFin.Obj_Fee.DepartmentNo = G_objService.LG_GetParaStr(ParaDefConstants.DepartmentNo) '部门代号

                '自动生成的费用自动确认
                oFin.Obj_Acc.ConfirmDate = Now '确认日期
                oFin.Obj_Acc.ConfirmFlag = 1
                oFin.Obj_Acc.ConfirmPersonNo = "System" '确认人

                ' A new fee is saved only when it has a nonzero total and both a fee object code
                ' and a fee type code. Otherwise the method returns False, and fees saved for
                ' earlier items in this loop stay in the database.
                If oFin.Obj_Acc.TotalFeeAmount <> 0 And Len(oFin.Obj_Acc.FeeObjectNo) > 0 And Len(oFin.Obj_Acc.FeeTypeNo) > 0 Then '有金额
                    If oFin.SaveToDBNew() = False Then
                        ErrorMessage = oFin.ErrorMessage
                        Return False
                    End If
                Else
                    ErrorMessage = "费用生成失败。"
                    Return False
                End If
            End If
        Next


        ' Also reached when the group yields no items or every item was skipped. In that case the
        ' method has only removed the old system fees.
        Return True

    End Function
    ''' <summary>
    ''' Accepts an order into the company system by moving it to OrderAcptCommit. On top of the
    ''' usual status check, the order must have at least one TrkCargoItem row and a non-blank
    ''' shipper code. An SvcOrderNode create/modify entry is saved just before the status change.
    ''' </summary>
    Public Function MakeStatusCommit(ByVal lMyOrderBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean
        '提交至公司系统中
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select"
        strMySql += vbCrLf & Chr(9) & "SvcOrderBill.OrderBillID,SvcOrderBill.StatusOrderBillType,SvcOrderShipper.ShipperNo"
        strMySql += vbCrLf & "From "
        strMySql += vbCrLf & Chr(9) & "SvcOrderBill Inner Join SvcOrderShipper on SvcOrderBill.OrderShipperID=SvcOrderShipper.OrderShipperID"
        ' The order ID filter is part of the join condition, so the result is empty when the order
        ' or its shipper row is missing. That empty result takes the load-error branch below.
        strMySql += vbCrLf & Chr(9) & "And SvcOrderBill.OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)

        '订单下要有货物
        Dim strSql As String
        Dim oTable As DataTable
        strSql = "select TrkCargoItem.CargoItemQty,TrkCargoItem.TrkCargoItemID fr from TrkCargoItem where OrderBillID=" & lMyOrderBillID
        oTable = G_objService.DB_ExecSelectSQLTable(strSql)
        ' The cargo check runs before the loaded row is examined, so an unknown order ID reports
        ' no cargo rather than a load error.
        If oTable.Rows.Count <= 0 Then
            ErrorMessage = "订单下无货物，无法受理"
            Return False
        End If

        If oRds.EOF = False Then
            ' An order whose shipper row has a blank ShipperNo cannot be committed.
            If G_objService.SB_MyTrim(oRds.Fields("ShipperNo").Value) = "" Then
                ErrorMessage = "订单错误，无法受理"
                Return False
            End If
            ' Only forward moves are allowed: a current status equal to or greater than the target
            ' is refused. The message names the current status through CO_ConvertToString on
            ' SystemValues.
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderAcptCommit
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            If Not oTrace Is Nothing Then
                ' The trace gets the status read before the change, not the new one. The same
                ' holds in every MakeStatus method that takes oTrace.
                SubMakeTrace(oTrace, lMyOrderBillID, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value)))
            End If
            Dim obj As New SvcOrderNode
            obj.SetService(Me.G_objService)
            ' The node entry is written before the status update, so it remains even when
            ' SubMakeOrderBillStatusChg then returns False.
            obj.MakeEachSave(lMyOrderBillID, -1, SvcNodeTypeConstants.CreateOrModify, Now)
            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderAcptCommit)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves the order to OrderPickStowage. Unlike the other status methods it takes no trace
    ''' object, so no trace record is written.
    ''' </summary>
    Public Function MakeStatusPickStowage(ByVal lMyOrderBillID As Integer) As Boolean
        '提货安排中，调度安排车辆前
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)
        If oRds.EOF = False Then
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderPickStowage
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderPickStowage)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves the order to OrderPickDepart once the current status is below it. It writes an
    ''' optional trace first and then applies the shared status change.
    ''' </summary>
    Public Function MakeStatusPickDepart(ByVal lMyOrderBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean
        '提货安排中，调度安排车辆前
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)
        If oRds.EOF = False Then
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderPickDepart
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            If Not oTrace Is Nothing Then
                SubMakeTrace(oTrace, lMyOrderBillID, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value)))
            End If
            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderPickDepart)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves the order to OrderPickArri under the same forward-only rule and optional trace.
    ''' </summary>
    Public Function MakeStatusPickArri(ByVal lMyOrderBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean
        '提操作到达前
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)
        If oRds.EOF = False Then
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderPickArri
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            If Not oTrace Is Nothing Then
                SubMakeTrace(oTrace, lMyOrderBillID, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value)))
            End If
            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderPickArri)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves the order to OrderPickLoad. SubMakeOrderBillStatusChg then stamps the OP5 columns of
    ''' the order's operate row.
    ''' </summary>
    Public Function MakeStatusPickLoad(ByVal lMyOrderBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean
        '提货装货
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)
        If oRds.EOF = False Then
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderPickLoad
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            If Not oTrace Is Nothing Then
                SubMakeTrace(oTrace, lMyOrderBillID, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value)))
            End If
            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderPickLoad)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves the order to OrderPickOver. It also records the pick-up date on the order's stock row
    ''' before the trace and status change.
    ''' </summary>
    Public Function MakeStatusPickOver(ByVal lMyOrderBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean
        '提货完毕
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)
        If oRds.EOF = False Then
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderPickOver
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            '提货出库日期的更新
            strMySql = "Update SvcOrderStock Set StockDate='" & G_objService.SB_GetTimeNow() & _
                        "' From SvcOrderBill,SvcOrderStock Where SvcOrderBill.OrderStockID=SvcOrderStock.OrderStockID And SvcOrderBill.OrderBillID=" & lMyOrderBillID
            ' StockDate is set through the OrderStockID link of the bill. This update runs before
            ' the status change, so the date stays written even if the status update later fails.
            G_objService.DB_ExecUpdateSQL(strMySql)

            If Not oTrace Is Nothing Then
                SubMakeTrace(oTrace, lMyOrderBillID, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value)))
            End If

            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderPickOver)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves the order to OrderPickStkIn under the forward-only rule.
    ''' </summary>
    Public Function MakeStatusPickStkIn(ByVal lMyOrderBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean
        '提货完毕部分入库
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)
        If oRds.EOF = False Then
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderPickStkIn
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            If Not oTrace Is Nothing Then
                SubMakeTrace(oTrace, lMyOrderBillID, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value)))
            End If
            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderPickStkIn)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves the order to OrderLongStowage, the line-haul scheduling stage.
    ''' </summary>
    Public Function MakeStatusLongStowage(ByVal lMyOrderBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean
        '干线调度安排中
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)
        If oRds.EOF = False Then
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderLongStowage
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            If Not oTrace Is Nothing Then
                SubMakeTrace(oTrace, lMyOrderBillID, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value)))
            End If
            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderLongStowage)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves the order to OrderLongDepart under the same check and optional trace.
    ''' </summary>
    Public Function MakeStatusLongDepart(ByVal lMyOrderBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean
        '干线调度安排到达
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)
        If oRds.EOF = False Then
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderLongDepart
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            If Not oTrace Is Nothing Then
                SubMakeTrace(oTrace, lMyOrderBillID, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value)))
            End If
            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderLongDepart)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves the order to OrderTransArri, which stamps the OP10 columns in SvcOrderOperate.
    ''' </summary>
    Public Function MakeStatusTransArri(ByVal lMyOrderBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean
        '短途操作到达
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)
        If oRds.EOF = False Then
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderTransArri
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            If Not oTrace Is Nothing Then
                SubMakeTrace(oTrace, lMyOrderBillID, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value)))
            End If
            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderTransArri)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves the order to OrderTransStowage. This status maps to no operate column in
    ''' SubMakeOrderBillStatusChg, so only the status, node row and log are written.
    ''' </summary>
    Public Function MakeStatusTransStowage(ByVal lMyOrderBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean
        '短途调度安排
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)
        If oRds.EOF = False Then
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderTransStowage
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            If Not oTrace Is Nothing Then
                SubMakeTrace(oTrace, lMyOrderBillID, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value)))
            End If
            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderTransStowage)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves the order to OrderTransDepart. Like OrderTransStowage, it stamps no SvcOrderOperate
    ''' column.
    ''' </summary>
    Public Function MakeStatusTransDepart(ByVal lMyOrderBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean
        '短途操作送货
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)
        If oRds.EOF = False Then
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderTransDepart
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            If Not oTrace Is Nothing Then
                SubMakeTrace(oTrace, lMyOrderBillID, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value)))
            End If
            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderTransDepart)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves the order to OrderLongArriPart, the partial arrival stage, stamping the OP11 columns.
    ''' </summary>
    Public Function MakeStatusLongArriPart(ByVal lMyOrderBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean
        '干线，短途，部分到达
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)
        If oRds.EOF = False Then
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderLongArriPart
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            If Not oTrace Is Nothing Then
                SubMakeTrace(oTrace, lMyOrderBillID, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value)))
            End If
            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderLongArriPart)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves the order to OrderLongArriAll under the forward-only rule.
    ''' </summary>
    Public Function MakeStatusLongArriAll(ByVal lMyOrderBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean
        '干线全部到达完
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)
        If oRds.EOF = False Then
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderLongArriAll
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            If Not oTrace Is Nothing Then
                SubMakeTrace(oTrace, lMyOrderBillID, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value)))
            End If
            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderLongArriAll)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves the order to OrderSendStkIn, the stock-in before final delivery.
    ''' </summary>
    Public Function MakeStatusSendStkIn(ByVal lMyOrderBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean
        '最后派送进行入库
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)
        If oRds.EOF = False Then
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderSendStkIn
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            If Not oTrace Is Nothing Then
                SubMakeTrace(oTrace, lMyOrderBillID, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value)))
            End If
            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderSendStkIn)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves the order to OrderSendStowage. It also requires at least one TrkTrace row for the
    ''' order with CurrOBLStatus 200.
    ''' </summary>
    Public Function MakeStatusSendStowage(ByVal lMyOrderBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean
        '安排派送
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)
        '轨迹表查询
        Dim strSql As String
        Dim oTable As DataTable
        strSql = "select TrkTraceID from TrkTrace where CurrOBLStatus=200 and OrderBillID=" & lMyOrderBillID
        oTable = G_objService.DB_ExecSelectSQLTable(strSql)
        ' The trace check runs before the loaded status row is examined, so an unknown order
        ' reports the missing trace rather than a load error.
        If oTable.Rows.Count < 1 Then
            ErrorMessage = "订单跟踪信息中未查询到跟踪,不可操作!"
            Return False
        End If

        If oRds.EOF = False Then
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderSendStowage
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            If Not oTrace Is Nothing Then
                SubMakeTrace(oTrace, lMyOrderBillID, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value)))
            End If
            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderSendStowage)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves the order to OrderSendDepart under the forward-only rule.
    ''' </summary>
    Public Function MakeStatusSendDepart(ByVal lMyOrderBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean
        '赶往送货
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)
        If oRds.EOF = False Then
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderSendDepart
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            If Not oTrace Is Nothing Then
                SubMakeTrace(oTrace, lMyOrderBillID, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value)))
            End If
            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderSendDepart)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves the order to OrderSendArri under the forward-only rule.
    ''' </summary>
    Public Function MakeStatusSendArri(ByVal lMyOrderBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean
        '派送到达
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)
        If oRds.EOF = False Then
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderSendArri
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            If Not oTrace Is Nothing Then
                SubMakeTrace(oTrace, lMyOrderBillID, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value)))
            End If
            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderSendArri)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves the order to OrderSendUnload, stamping the OP17 columns.
    ''' </summary>
    Public Function MakeStatusSendUnload(ByVal lMyOrderBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean
        '派送到达（卸货结束）
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)
        If oRds.EOF = False Then
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderSendUnload
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            If Not oTrace Is Nothing Then
                SubMakeTrace(oTrace, lMyOrderBillID, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value)))
            End If
            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderSendUnload)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves the order to OrderSendUnloadOver. It also records the stock-out date on the order's
    ''' stock row.
    ''' </summary>
    Public Function MakeStatusSendUnloadOver(ByVal lMyOrderBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean
        '卸货结束
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)
        If oRds.EOF = False Then
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderSendUnloadOver
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            '出库时间的更新
            strMySql = "Update SvcOrderStock Set StockOutDate='" & G_objService.SB_GetTimeNow() & _
                        "' From SvcOrderBill,SvcOrderStock Where SvcOrderBill.OrderStockID=SvcOrderStock.OrderStockID And SvcOrderBill.OrderBillID=" & lMyOrderBillID
            ' StockOutDate is written through the bill's OrderStockID link before the trace and
            ' status change, so it remains even if the status update fails.
            G_objService.DB_ExecUpdateSQL(strMySql)

            If Not oTrace Is Nothing Then
                SubMakeTrace(oTrace, lMyOrderBillID, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value)))
            End If

            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderSendUnloadOver)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves the order to OrderSendSignPart, the partial sign-off stage.
    ''' </summary>
    Public Function MakeStatusSendSignPart(ByVal lMyOrderBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean
        '签收部分
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)
        If oRds.EOF = False Then
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderSendSignPart
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            If Not oTrace Is Nothing Then
                SubMakeTrace(oTrace, lMyOrderBillID, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value)))
            End If
            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderSendSignPart)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves the order to OrderSendSignAll. The checks run in a fixed order: first the fee query,
    ''' then the trace query with CurrOBLStatus 200, then the current status, each reporting its own
    ''' message.
    ''' </summary>
    Public Function MakeStatusSendSignAll(ByVal lMyOrderBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean
        '签收完结
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)
        '轨迹表查询
        Dim strSql As String
        Dim oTable As DataTable
        strSql = "select TrkTraceID from TrkTrace where CurrOBLStatus=200 and OrderBillID=" & lMyOrderBillID
        oTable = G_objService.DB_ExecSelectSQLTable(strSql)
        Dim strTable As String
        strTable = "select SvcOrderBill.OrderBillID from SvcOrderBill"
        strTable += " left join SvcAccount on SvcOrderBill.OrderBillID=SvcAccount.OrderBillID "
        strTable += " left join MTFeeType on SvcAccount.FeeTypeNo=MTFeeType.FeeTypeNo "
        ' Returns a row only when a joined account has a fee type whose name contains the text
        ' shown with SingleType 2, or when SingleType is 0. With no such row, signing is refused.
        strTable += " where ((MTFeeType.FeeTypeNameC like '%加急%' and SingleType=2) or SingleType=0) and SvcOrderBill.orderbillid= " & lMyOrderBillID
        Dim oTableAddCharge As DataTable
        oTableAddCharge = G_objService.DB_ExecSelectSQLTable(strTable)
        If oTableAddCharge.Rows.Count <= 0 Then
            ErrorMessage = "加急订单未添加加急费用，不能签收"
            Return False
        End If

        ' Same trace requirement as MakeStatusSendStowage: no TrkTrace row with CurrOBLStatus 200
        ' for this order means no sign-off.
        If oTable.Rows.Count < 1 Then
            ErrorMessage = "订单跟踪信息中未查询到跟踪,不可操作!"
            Return False
        End If

        If oRds.EOF = False Then
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderSendSignAll
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            If Not oTrace Is Nothing Then
                SubMakeTrace(oTrace, lMyOrderBillID, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value)))
            End If
            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderSendSignAll)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves the order to OrderEndBiz. This status maps to no operate column, so no OPn fields are
    ''' stamped.
    ''' </summary>
    Public Function MakeStatusEndBiz(ByVal lMyOrderBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean
        '业务操作完毕
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)
        If oRds.EOF = False Then
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderEndBiz
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            If Not oTrace Is Nothing Then
                SubMakeTrace(oTrace, lMyOrderBillID, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value)))
            End If
            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderEndBiz)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves the order to OrderEndFin, the finance confirmation stage. It stamps no operate column.
    ''' </summary>
    Public Function MakeStatusEndFin(ByVal lMyOrderBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean
        '财务确认
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)
        If oRds.EOF = False Then
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderEndFin
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            If Not oTrace Is Nothing Then
                SubMakeTrace(oTrace, lMyOrderBillID, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value)))
            End If
            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderEndFin)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves the order to OrderEndOver. It shares operate slot 20 with OrderSendSignAll, so it
    ''' overwrites that flag, date and person.
    ''' </summary>
    Public Function MakeStatusEndOver(ByVal lMyOrderBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean
        '订单完工
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)
        If oRds.EOF = False Then
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderEndOver
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            If Not oTrace Is Nothing Then
                SubMakeTrace(oTrace, lMyOrderBillID, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value)))
            End If
            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderEndOver)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Sets OrderEndCancel, but the refusal compares against OrderEndFin. Any order below
    ''' OrderEndFin can be cancelled, and an order at or past it cannot. No operate column is
    ''' stamped for this status.
    ''' </summary>
    Public Function MakeStatusOrderEndCancel(ByVal lMyOrderBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean
        '订单作废
        Dim strMySql As String
        Dim oRds As Recordset
        strMySql = "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        oRds = G_objService.DB_ExecSelectSQL(strMySql)
        If oRds.EOF = False Then
            Select Case CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))
                Case Is >= TMSOrderStatus.OrderEndFin
                    ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(AllConstants.SystemValues, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value))) & ",不可操作!"
                    Return False
            End Select
            If Not oTrace Is Nothing Then
                SubMakeTrace(oTrace, lMyOrderBillID, CInt(G_objService.SB_MyVal(oRds.Fields("StatusOrderBillType").Value)))
            End If
            Return SubMakeOrderBillStatusChg(lMyOrderBillID, TMSOrderStatus.OrderEndCancel)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If
    End Function

    ''' <summary>
    ''' Applies a status change. It makes sure an SvcOrderNode row exists for the order, writes
    ''' StatusOrderBillType, and on success logs the change and stamps the matching OPn flag, date
    ''' and person in SvcOrderOperate. The result depends only on the status update.
    ''' </summary>
    Private Function SubMakeOrderBillStatusChg(ByVal lMyOrderBillID As Integer, ByVal lMyStatus As TMSOrderStatus,
                                               Optional ByVal strDate As String = "", Optional ByVal bMakeTrace As Boolean = False) As Boolean
        '状态变更处理
        Dim strMySql As String
        strMySql = "Update SvcOrderBill Set StatusOrderBillType=" & lMyStatus & " Where OrderBillID=" & lMyOrderBillID

        Dim strSql As String
        Dim oTable As DataTable
        Dim strNodeSql As String
        strNodeSql = "insert into SvcOrderNode (OrderBillID) values (" & lMyOrderBillID & ")"
        strSql = "select OrderNodeID from SvcOrderNode where OrderBillID=" & lMyOrderBillID

        '添加更新结点
        oTable = G_objService.DB_ExecSelectSQLTable(strSql)
        ' A node row holding only OrderBillID is inserted when the order has none. Later calls
        ' find it and skip the insert, so only one row is added here per order.
        If oTable.Rows.Count < 1 Then
            G_objService.DB_ExecUpdateSQL(strNodeSql)
        End If

        ' If the status update fails, nothing is logged or stamped and the service's ErrorMessage
        ' is passed back. The node row inserted above stays.
        If G_objService.DB_ExecUpdateSQL(strMySql) = True Then
            modSysLog.G_MakeLogTMS(G_objService, SysLogType.Log_TMS_OrderBill,
                                       "订单状态操作至" & G_objService.CO_ConvertToString(AllConstants.SystemValues, lMyStatus),
                                       lMyOrderBillID)
            '20201228更新活动时间
            Dim TypeId As Integer = -1
            ' Maps the new status to an operate slot number. Statuses left at -1 are
            ' OrderAcptInit, OrderTransStowage, OrderTransDepart, OrderEndCancel, and those not
            ' listed (OrderEndBiz, OrderEndFin); they stamp nothing. OrderSendSignAll and
            ' OrderEndOver both use slot 20.
            Select Case lMyStatus
                        Case TMSOrderStatus.OrderAcptInit
                        Case TMSOrderStatus.OrderAcptCommit
                            TypeId = 1
                        Case TMSOrderStatus.OrderPickStowage
                            TypeId = 2
                        Case TMSOrderStatus.OrderPickDepart
                            TypeId = 3
                        Case TMSOrderStatus.OrderPickArri
                            TypeId = 4
                        Case TMSOrderStatus.OrderPickLoad
                            TypeId = 5
                        Case TMSOrderStatus.OrderPickOver
                            TypeId = 6
                        Case TMSOrderStatus.OrderPickStkIn
                            TypeId = 7
                        Case TMSOrderStatus.OrderLongStowage
                            TypeId = 8
                        Case TMSOrderStatus.OrderLongDepart
                            TypeId = 9
                        Case TMSOrderStatus.OrderTransArri
                            TypeId = 10
                        Case TMSOrderStatus.OrderTransStowage
                        Case TMSOrderStatus.OrderTransDepart
                        Case TMSOrderStatus.OrderLongArriPart
                            TypeId = 11
                        Case TMSOrderStatus.OrderLongArriAll
                            TypeId = 12
                        Case TMSOrderStatus.OrderSendStkIn
                            TypeId = 13
                        Case TMSOrderStatus.OrderSendStowage
                            TypeId = 14
                        Case TMSOrderStatus.OrderSendDepart
                            TypeId = 15
                        Case TMSOrderStatus.OrderSendArri
                            TypeId = 16
                        Case TMSOrderStatus.OrderSendUnload
                            TypeId = 17
                        Case TMSOrderStatus.OrderSendUnloadOver
                            TypeId = 18
                        Case TMSOrderStatus.OrderSendSignPart
                            TypeId = 19
                        Case TMSOrderStatus.OrderSendSignAll
                            TypeId = 20
                        Case TMSOrderStatus.OrderEndOver
                            TypeId = 20
                        Case TMSOrderStatus.OrderEndCancel
                    End Select

                    ' The slot number builds the column names. For OrderPickLoad, TypeId 5 yields
                    ' OP5Flag=1, OP5Date=GetDate() and OP5PersonNo set to the current user. The
                    ' row is found through the bill's OrderOperateID.
                    If TypeId >= 1 Then
                        ' Apostrophes in the person code are doubled so the code stays inside its
                        ' SQL literal.
                        strMySql = "Update SvcOrderOperate Set OP" & TypeId & "Flag=1,OP" & TypeId & _
                                    "Date=GetDate(),OP" & TypeId & "PersonNo='" & Replace(G_objService.LG_GetParaStr(ParaDefConstants.PersonNo), "'", "''") & "'"
                        strMySql += " From SvcOrderOperate,SvcOrderBill Where SvcOrderOperate.OrderOperateID=SvcOrderBill.OrderOperateID"
                        strMySql += " And SvcOrderBill.OrderBillID=" & lMyOrderBillID
                        G_objService.DB_ExecUpdateSQL(strMySql)
                    End If

            Return True
        Else
            ErrorMessage = G_objService.ErrorMessage
            Return False
        End If
    End Function
    ''' <summary>
    ''' Saves a trace record for the order. A new TrkTrace is built on each call with the caller's
    ''' trace used only as the copy source, then given this order's ID, the status passed in and the
    ''' system source type.
    ''' </summary>
    Private Sub SubMakeTrace(ByVal oTrace As Object, ByVal lMyOrderBillID As Integer,
                             ByVal lMyOrderBillStatus As Integer)
        Try
            Dim oMyTrace As Fennoza.AWTruckMain.TrkTrace
            oMyTrace = CType(oTrace, Fennoza.AWTruckMain.TrkTrace)
            Dim objTrace As Fennoza.AWTruckMain.TrkTrace
            objTrace = New Fennoza.AWTruckMain.TrkTrace
            objTrace.SetService(Me.G_objService)
            ' Copying first and then assigning the three fields means the caller's values for
            ' order, status and source are replaced, while every other copied value is kept.
            objTrace.MakeCopy(oMyTrace, objTrace)
            objTrace.OrderBillID = lMyOrderBillID
            objTrace.CurrOBLStatus = lMyOrderBillStatus
            objTrace.TraceFromType = SvcTraceFromTypeConstants.FromSystem
            objTrace.SaveToDB()
        Catch ex As Exception
            Me.G_objService.Sys_WriteDebug("OrderBill_SubMakeTrace", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Takes a comma-separated list of order IDs and regenerates the fees of each through
    ''' GenerateOrderBillFee. With "12,15", order 12 is processed and then 15.
    ''' </summary>
    Public Function CancelOrderSpell(ByVal strMyOrderBillID As String) As Boolean
        Dim bRet As Boolean
        bRet = True
        Dim i As Integer
        Dim iMax As Integer
        Dim lMyOrderBillID As Integer
        iMax = G_objService.SB_SeperateGetCount(strMyOrderBillID, ",")
        ' Items are fetched from position 1 up to the count from SB_SeperateGetCount. CInt throws
        ' if an item is not numeric text.
        For i = 1 To iMax
            lMyOrderBillID = CInt(G_objService.SB_SeperateGetItem(strMyOrderBillID, i, ","))
            ' A failing order does not stop the loop. The result is False if any order failed, and
            ' ErrorMessage keeps the message of the last failure.
            If GenerateOrderBillFee(lMyOrderBillID) = False Then
                bRet = False
            End If
        Next
        Return bRet
    End Function

End Class
