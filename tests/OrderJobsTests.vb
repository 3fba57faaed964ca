Imports Fennoza.AWSysBase
Imports Status = Fennoza.AWSysBase.SysConst.SysObjStatusConstants

''' <summary>The order jobs O1-O6: TrkOrderBill, TrkCBWholeBill, TrkFunMain and SvcOrderNode as a caller runs them.</summary>
Public Class OrderJobsTests
    ''' <summary>An order saved through TrkOrderBill.SaveToDB, with a shipper number, two columns and one cargo item of 10 pieces.</summary>
    Private Shared Function NewOrder(ByVal svc As SysServer, Optional ByVal strShipperNo As String = "C001", Optional ByVal bCargo As Boolean = True,
                                     Optional ByVal strCusAgentNo As String = "", Optional ByVal lSingleType As Integer = 0) As Integer
        ' SaveToDB on an empty bill creates the order and its part rows. The shipper number,
        ' CusAgentNo and SingleType are then written by direct SQL after the save.
        Dim o As New TrkOrderBill
        o.SetService(svc)
        Assert.True(o.SaveToDB(), o.ErrorMessage)
        Dim lID As Integer = o.Obj_OrderBill.OrderBillID
        ' CusAgentNo is the fee template code GenerateOrderBillFee reads, as O4 shows. SingleType
        ' 2 is the urgent case O3_StepsRefused checks.
        Exec(svc, "Update SvcOrderShipper Set ShipperNo='" & strShipperNo & "' Where OrderShipperID=" & o.Obj_OrderBill.OrderShipperID &
             "; Update SvcOrderBill Set CusAgentNo='" & strCusAgentNo & "', SingleType=" & lSingleType & " Where OrderBillID=" & lID)
        ' Ten pieces is what the G1 template prices: 10 × 5 = 50 for fee 386. Commit refuses an
        ' order without a cargo row.
        If bCargo Then Exec(svc, "Insert Into TrkCargoItem (OrderBillID, CargoItemQty, CargoItemWT, CargoItemVol) Values (" & lID & ", 10, 500, 2)")
        Return lID
    End Function

    <Fact>
    Public Sub O1_SaveNewOrder()
        Dim svc = NewServer()
        ' MTCity supplies the provinces written into the port. The two system values come back as
        ' the StockSiteNo of the two default TrkStock rows.
        Exec(svc, "Insert Into MTCity (CityNo, ProvinceNo) Values ('SH','P31'),('BJ','P11');" &
             "Insert Into SysSystemValue (ParaID, ParaValue) Values (26010,'PRE'),(26011,'RCV')")
        Dim o As New TrkOrderBill
        Assert.True(o.SetService(svc))
        o.Obj_Port.LoadCityNo = "SH"
        o.Obj_Port.DestCityNo = "BJ"
        o.Obj_Shipper.Shipper = "ACME"
        Assert.True(o.SaveToDB(), o.ErrorMessage)
        Dim lID As Integer = o.Obj_OrderBill.OrderBillID
        Assert.True(lID > 0)
        Assert.Equal("1301000001", o.Obj_OrderBill.OrderBillCode)
        Assert.Equal(Status.SYS_OBJ_STATUS_CLEAN, o.ObjStatus)
        Dim strWhere As String = " From SvcOrderBill Where OrderBillID=" & lID
        ' WholePartType 1 and AirSeaType 3 are stored even though the test never sets them.
        Assert.Equal("1301000001/1/3", Str(svc, "Select OrderBillCode||'/'||WholePartType||'/'||AirSeaType" & strWhere))
        ' Provinces from MTCity, the port and shipper saved and linked.
        Assert.Equal("P31/SH/P11/BJ", Str(svc, "Select LoadProvinceNo||'/'||LoadCityNo||'/'||DestProvinceNo||'/'||DestCityNo From SvcOrderPort Where OrderPortID=(Select OrderPortID" & strWhere & ")"))
        Assert.Equal("ACME", Str(svc, "Select Shipper From SvcOrderShipper Where OrderShipperID=(Select OrderShipperID" & strWhere & ")"))
        ' Every part has a row the order points at.
        For Each strPart As String In {"SvcOrderCargoName.OrderCargoNameID", "SvcOrderCustom.OrderCustomID", "SvcOrderCustomer.OrderCustomerID",
                                       "SvcOrderQuantity.OrderQuantityID", "SvcOrderQuantity.OrderSubQtyID:OrderQuantityID", "SvcOrderProfit.OrderProfitID",
                                       "SvcOrderAir.OrderAirID", "SvcOrderSea.OrderSeaID", "SvcOrderDanger.OrderDangerID", "SvcOrderStock.OrderStockID",
                                       "SvcDisVslvoyage.OrderDisVslvoyageID", "SvcHBill.HBillID", "SvcTruckBill.TruckBillID"}
            ' Each entry reads "Table.BillColumn[:KeyColumn]". The first column is read from
            ' SvcOrderBill and the last is matched in the part table.
            Dim strTab As String = strPart.Split("."c)(0)
            Dim strCols() As String = strPart.Split("."c)(1).Split(":"c)
            ' For "SvcOrderQuantity.OrderSubQtyID:OrderQuantityID", the bill's OrderSubQtyID must
            ' equal some SvcOrderQuantity.OrderQuantityID. The sub-quantity is therefore a second
            ' SvcOrderQuantity row.
            Dim strKey As String = strCols(strCols.Length - 1)
            ' Exactly one row must match; Num returns a Double, hence 1.0.
            Assert.Equal(1.0, Num(svc, "Select Count(*) From " & strTab & " Where " & strKey & "=(Select " & strCols(0) & strWhere & ")"))
        Next
        ' Its own operate row, which the status steps stamp.
        Assert.Equal(1.0, Num(svc, "Select Count(*) From SvcOrderOperate Where OrderOperateID=(Select OrderOperateID" & strWhere & ")"))
        ' The two default stock slots.
        Assert.Equal("-1/PRE/10,1000/RCV/13", Str(svc, "Select group_concat(StockSiteIdx||'/'||StockSiteNo||'/'||StockSiteType, ',') From (Select * From TrkStock Where OrderBillID=" & lID & " Order By StockSiteIdx)"))

        ' A code the caller gives is kept.
        Dim o2 As New TrkOrderBill
        o2.SetService(svc)
        o2.Obj_OrderBill.OrderBillCode = "MY-1"
        Assert.True(o2.SaveToDB(), o2.ErrorMessage)
        Assert.Equal("MY-1", Str(svc, "Select OrderBillCode From SvcOrderBill Where OrderBillID=" & o2.Obj_OrderBill.OrderBillID))
        ' Operate IDs 1 and 2 show that each saved order gets its own SvcOrderOperate row, even
        ' when its code is given.
        Assert.Equal("1,2", Str(svc, "Select group_concat(OrderOperateID, ',') From (Select OrderOperateID From SvcOrderBill Order By OrderBillID)"))
    End Sub

    <Fact>
    Public Sub O2_WholeOrder()
        Dim svc = NewServer()
        ' The two system values become the stock and HBill notes, and constant type 8000002 value
        ' 2 gives the pay mode name, all through SetDefaultNew.
        Exec(svc, "Insert Into SysSystemValue (ParaID, ParaValue) Values (6120,'stock note'),(6110,'hbill note');" &
             "Insert Into SysConstant (ConstType, ConstValue, ConstName) Values (8000002, 2, 'monthly');" &
             "Insert Into SvcOrderShipper (Shipper) Values ('ACME'); Insert Into SvcOrderPort (LoadCityNo) Values ('SH');" &
             "Insert Into SvcHBill (BLSalesNo) Values ('S9');" &
             "Insert Into SvcOrderBill (OrderBillCode, OrderShipperID, OrderPortID, HBillID) Values ('B1', 1, 1, 1)")
        Dim w As New TrkCBWholeBill
        Assert.True(w.SetService(svc))
        Assert.True(w.LoadFromDB(1), w.ErrorMessage)
        Assert.Equal(Status.SYS_OBJ_STATUS_CLEAN, w.ObjStatus)
        Assert.Equal("B1", w.Obj_OrderBill.OrderBillCode)
        Assert.Equal("ACME", w.Obj_Shipper.Shipper)
        Assert.Equal("SH", w.Obj_Port.LoadCityNo)
        Assert.Equal("S9", w.Obj_HBill.BLSalesNo)
        w.Obj_Port.LoadCityNo = "BJ"
        ' Changing a field of a part object turns the whole bill dirty.
        Assert.Equal(Status.SYS_OBJ_STATUS_DIRTY, w.ObjStatus)

        w.ClearData()
        Assert.Equal(Status.SYS_OBJ_STATUS_NEW, w.ObjStatus)
        Assert.Equal(-1, w.Obj_OrderBill.OrderBillID)
        Assert.Equal("", w.Obj_Shipper.Shipper)
        w.Obj_OrderBill.MstPayModeType = 2
        ' The pay mode name is looked up from the MstPayModeType set on the line before.
        w.SetDefaultNew(0)
        Assert.Equal("stock note", w.Obj_Stock.StockNote)
        Assert.Equal("hbill note", w.Obj_HBill.HBillNote)
        Assert.Equal("monthly", w.Obj_OrderBill.MstPayModeName)

        ' A missing order loads nothing and leaves a cleared bill; a negative key leaves it as it is.
        Assert.True(w.LoadFromDB(1))
        ' A negative key returns False without clearing, so the loaded B1 stays.
        Assert.False(w.LoadFromDB(-1))
        Assert.Equal("B1", w.Obj_OrderBill.OrderBillCode)
        ' A positive key with no row returns False and leaves the bill cleared, with ID -1.
        Assert.False(w.LoadFromDB(99))
        Assert.Equal(-1, w.Obj_OrderBill.OrderBillID)
        Assert.Equal("", w.Obj_Shipper.Shipper)
    End Sub

    <Fact>
    Public Sub O3_OrderStatusSteps()
        Dim svc = NewServer()
        Dim lID As Integer = NewOrder(svc)
        ' The caller's trace with CurrOBLStatus 200 that send stowage and sign-off look for.
        Exec(svc, "Insert Into TrkTrace (OrderBillID, CurrOBLStatus) Values (" & lID & ", 200)")
        Dim o As New TrkOrderBill
        o.SetService(svc)
        Dim tr As New TrkTrace
        tr.TraceNote = "at gate"
        ' The 25 steps run in this order. Only MakeStatusPickStowage takes no trace.
        Dim steps() As Func(Of Boolean) = {
            Function() o.MakeStatusCommit(lID, tr), Function() o.MakeStatusPickStowage(lID), Function() o.MakeStatusPickDepart(lID, tr),
            Function() o.MakeStatusPickArri(lID, tr), Function() o.MakeStatusPickLoad(lID, tr), Function() o.MakeStatusPickOver(lID, tr),
            Function() o.MakeStatusPickStkIn(lID, tr), Function() o.MakeStatusLongStowage(lID, tr), Function() o.MakeStatusLongDepart(lID, tr),
            Function() o.MakeStatusTransArri(lID, tr), Function() o.MakeStatusTransStowage(lID, tr), Function() o.MakeStatusTransDepart(lID, tr),
            Function() o.MakeStatusLongArriPart(lID, tr), Function() o.MakeStatusLongArriAll(lID, tr), Function() o.MakeStatusSendStkIn(lID, tr),
            Function() o.MakeStatusSendStowage(lID, tr), Function() o.MakeStatusSendDepart(lID, tr), Function() o.MakeStatusSendArri(lID, tr),
            Function() o.MakeStatusSendUnload(lID, tr), Function() o.MakeStatusSendUnloadOver(lID, tr), Function() o.MakeStatusSendSignPart(lID, tr),
            Function() o.MakeStatusSendSignAll(lID, tr), Function() o.MakeStatusEndBiz(lID, tr), Function() o.MakeStatusEndFin(lID, tr),
            Function() o.MakeStatusEndOver(lID, tr)}
        ' This is the StatusOrderBillType expected after each step, index for index with steps.
        Dim lStatus() As Integer = {5, 10, 15, 20, 25, 30, 40, 45, 50, 55, 60, 65, 74, 75, 80, 85, 90, 95, 100, 105, 199, 200, 205, 210, 215}
        ' This is the SvcOrderOperate OPnFlag each step stamps; 0 means no flag is checked.
        ' Sign-all (index 21) and end-over (index 24) both stamp OP20.
        Dim lOP() As Integer = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 0, 0, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 0, 0, 20}
        For i As Integer = 0 To steps.Length - 1
            ' The flag is reset before the step so the check proves this step set it. That matters
            ' for OP20, which two steps stamp.
            If lOP(i) > 0 Then Exec(svc, "Update SvcOrderOperate Set OP" & lOP(i) & "Flag=0")
            Assert.True(steps(i)(), "step " & i & ": " & o.ErrorMessage)
            Assert.Equal(lStatus(i), CInt(Num(svc, "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lID)))
            ' Each stamped flag must read 1 with person number P01.
            If lOP(i) > 0 Then Assert.Equal("1/P01", Str(svc, "Select OP" & lOP(i) & "Flag||'/'||OP" & lOP(i) & "PersonNo From SvcOrderOperate Where OrderOperateID=(Select OrderOperateID From SvcOrderBill Where OrderBillID=" & lID & ")"))
            ' Run again, the step is refused at its limit.
            Assert.False(steps(i)(), "step " & i)
            Assert.StartsWith("当前状态为", o.ErrorMessage)
        Next
        ' One node row, the commit's node flag; a log row per step; a trace copied per step that takes one.
        Assert.Equal("1/1", Str(svc, "Select Count(*)||'/'||Max(OrderNode1Flag) From SvcOrderNode Where OrderBillID=" & lID))
        ' There is one TrkLogTMS row per step, 25 in all. The newest is end-over's note.
        Assert.Equal(25.0, Num(svc, "Select Count(*) From TrkLogTMS Where OrderBillID=" & lID))
        Assert.Equal("订单状态操作至订单完全完成", Str(svc, "Select LogNote From TrkLogTMS Order By TrkLogTMSID Desc"))
        ' 24 of the 25 steps take the trace, each copying its note with TraceFromType 1.
        Assert.Equal(24.0, Num(svc, "Select Count(*) From TrkTrace Where TraceNote='at gate' And TraceFromType=1 And OrderBillID=" & lID))
        ' The copies from commit, pick-depart and sign-part carry 0, 10 and 105, the statuses
        ' those steps start from.
        Assert.Equal("0,10,105", Str(svc, "Select group_concat(CurrOBLStatus, ',') From (Select CurrOBLStatus From TrkTrace Where TraceNote='at gate' And CurrOBLStatus In (0,10,105) Order By TrkTraceID)"))
        ' Pick-over and unload-over stamp the order's stock dates.
        Assert.Equal(0.0, Num(svc, "Select Count(*) From SvcOrderStock Where StockDate Like '1900%' Or StockOutDate Like '1900%'"))

        ' Cancel: refused at 210 and above, otherwise status 300 without an operate stamp.
        Assert.False(o.MakeStatusOrderEndCancel(lID))
        Dim lID2 As Integer = NewOrder(svc)
        ' A fresh order at status 0 cancels to 300 and gets a node row.
        Assert.True(o.MakeStatusOrderEndCancel(lID2, tr), o.ErrorMessage)
        Assert.Equal(300.0, Num(svc, "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lID2))
        Assert.Equal(1.0, Num(svc, "Select Count(*) From SvcOrderNode Where OrderBillID=" & lID2))
        ' At 300 the order is past the cancel limit, so a second cancel is refused.
        Assert.False(o.MakeStatusOrderEndCancel(lID2))
    End Sub

    <Fact>
    Public Sub O3_StepsRefused()
        Dim svc = NewServer()
        Dim o As New TrkOrderBill
        o.SetService(svc)
        ' Commit needs cargo and a shipper number.
        Dim lNoCargo As Integer = NewOrder(svc, bCargo:=False)
        ' Each refusal sets its own message: no cargo, then an empty shipper number.
        Assert.False(o.MakeStatusCommit(lNoCargo))
        Assert.Equal("订单下无货物，无法受理", o.ErrorMessage)
        Dim lNoShipper As Integer = NewOrder(svc, strShipperNo:="")
        Assert.False(o.MakeStatusCommit(lNoShipper))
        Assert.Equal("订单错误，无法受理", o.ErrorMessage)
        ' Refused commits write no node row.
        Assert.Equal(0.0, Num(svc, "Select Count(*) From SvcOrderNode"))
        ' A missing order.
        Assert.False(o.MakeStatusPickDepart(999))
        Assert.Equal("装载数据错误!", o.ErrorMessage)
        ' Send stowage and sign-off without a trace of status 200.
        Dim lID As Integer = NewOrder(svc)
        ' No trace has CurrOBLStatus 200, so both steps are refused with the same message.
        Assert.False(o.MakeStatusSendStowage(lID))
        Assert.Equal("订单跟踪信息中未查询到跟踪,不可操作!", o.ErrorMessage)
        Assert.False(o.MakeStatusSendSignAll(lID))
        Assert.Equal("订单跟踪信息中未查询到跟踪,不可操作!", o.ErrorMessage)
        ' An urgent order (SingleType 2) signs off only with an urgent fee.
        Dim lUrgent As Integer = NewOrder(svc, lSingleType:=2)
        Exec(svc, "Insert Into TrkTrace (OrderBillID, CurrOBLStatus) Values (" & lUrgent & ", 200)")
        Assert.False(o.MakeStatusSendSignAll(lUrgent))
        Assert.Equal("加急订单未添加加急费用，不能签收", o.ErrorMessage)
        Exec(svc, "Insert Into MTFeeType (FeeTypeNo, FeeTypeNameC) Values ('U1', '加急费'); Insert Into SvcAccount (OrderBillID, FeeTypeNo) Values (" & lUrgent & ", 'U1')")
        ' Once that fee exists, sign-all takes the order from 0 straight to 200.
        Assert.True(o.MakeStatusSendSignAll(lUrgent), o.ErrorMessage)
        Assert.Equal(200.0, Num(svc, "Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lUrgent))
        ' The refused calls left every other order at status 0.
        Assert.Equal(0.0, Num(svc, "Select Count(*) From SvcOrderBill Where StatusOrderBillType>0 And OrderBillID<>" & lUrgent))
    End Sub

    ''' <summary>Fee template G1: 5 a piece, and a flat 30 (MinFee).</summary>
    Private Shared Sub FeeTemplate(ByVal svc As SysServer)
        ' Fee 386 charges UnitType 1 (pieces) at 5 each, so 10 pieces give 50. Fee 387 has no unit
        ' price and yields its MinFee of 30.
        Exec(svc, "Insert Into MTFeeGroup (FeeGroupNo) Values ('G1');" &
             "Insert Into TsInputFee (FeeGroupNo, FeeObjectNo, FeeTypeNo, UnitType, UnitPrice, CreditDebitType) Values ('G1', '100', '386', 1, 5, 1);" &
             "Insert Into TsInputFee (FeeGroupNo, FeeObjectNo, FeeTypeNo, MinFee, CreditDebitType) Values ('G1', '100', '387', 30, 1)")
    End Sub

    Private Shared Function Fees(ByVal svc As SysServer, ByVal lID As Integer) As String
        ' Each account becomes "FeeTypeNo:Amount:Maker:ConfirmFlag:links", where links counts its
        ' SvcOrderFee rows for this order. Accounts are joined in AccountID order.
        Return Str(svc, "Select group_concat(FeeTypeNo||':'||(TotalFeeAmount+0)||':'||MakingPersonNo||':'||ConfirmFlag||':'||(Select Count(*) From SvcOrderFee Where SvcOrderFee.AccountID=SvcAccount.AccountID And OrderBillID=" & lID & "), ',')" &
                   " From (Select * From SvcAccount Where OrderBillID=" & lID & " Order By AccountID) SvcAccount")
    End Function

    <Fact>
    Public Sub O4_OrderFees()
        Dim svc = NewServer()
        FeeTemplate(svc)
        Dim lID As Integer = NewOrder(svc, strCusAgentNo:="G1")
        ' A fee keyed in by hand stays.
        Exec(svc, "Insert Into SvcAccount (OrderBillID, FeeTypeNo, TotalFeeAmount, CreditDebitType, MakingPersonNo) Values (" & lID & ", '390', 7, 1, 'P01');" &
             "Insert Into SvcOrderFee (AccountID, OrderBillID) Values (1, " & lID & ")")
        Dim o As New TrkOrderBill
        o.SetService(svc)
        Assert.True(o.GenerateOrderBillFee(lID), o.ErrorMessage)
        ' The hand fee stays as keyed. Generated fees are made by "System", confirmed and linked
        ' once each.
        Dim strFees As String = "390:7:P01:0:1,386:50:System:1:1,387:30:System:1:1"
        Assert.Equal(strFees, Fees(svc, lID))
        ' A rerun replaces the system fees.
        Assert.True(o.GenerateOrderBillFee(lID), o.ErrorMessage)
        Assert.Equal(strFees, Fees(svc, lID))
        Assert.Equal(3.0, Num(svc, "Select Count(*) From SvcOrderFee"))

        ' Over a list of orders.
        Dim lID2 As Integer = NewOrder(svc, strCusAgentNo:="G1")
        ' CancelOrderSpell takes comma-separated IDs and generates fees for each. The second order
        ' gains two fees, taking the links from 3 to 5.
        Assert.True(o.CancelOrderSpell(lID & "," & lID2), o.ErrorMessage)
        Assert.Equal("386:50:System:1:1,387:30:System:1:1", Fees(svc, lID2))
        Assert.Equal(5.0, Num(svc, "Select Count(*) From SvcOrderFee"))
    End Sub

    <Fact>
    Public Sub O4_FeesRefused()
        Dim svc = NewServer()
        FeeTemplate(svc)
        Dim o As New TrkOrderBill
        o.SetService(svc)
        ' An order ID with no row is refused before any template is read.
        Assert.False(o.GenerateOrderBillFee(999))
        Assert.Equal("找不到订单", o.ErrorMessage)
        ' An empty template code: refused after the old system fees are gone.
        Dim lID As Integer = NewOrder(svc, strCusAgentNo:="G1")
        Assert.True(o.GenerateOrderBillFee(lID), o.ErrorMessage)
        ' With the template code emptied, no accounts remain. The old system fees were removed
        ' before the code was checked.
        Exec(svc, "Update SvcOrderBill Set CusAgentNo='' Where OrderBillID=" & lID)
        Assert.False(o.GenerateOrderBillFee(lID))
        Assert.Equal("未找到订单下费用模板", o.ErrorMessage)
        Assert.Equal(0.0, Num(svc, "Select Count(*) From SvcAccount"))
        ' A template without rows; a row that prices to nothing.
        Dim lNone As Integer = NewOrder(svc, strCusAgentNo:="G2")
        ' A code with no template rows is refused, and the message names the code.
        Assert.False(o.GenerateOrderBillFee(lNone))
        Assert.Contains("G2", o.ErrorMessage)
        ' The G3 row has neither a unit price nor a MinFee, so it prices to nothing.
        Exec(svc, "Insert Into MTFeeGroup (FeeGroupNo) Values ('G3'); Insert Into TsInputFee (FeeGroupNo, FeeObjectNo, FeeTypeNo, CreditDebitType) Values ('G3', '100', '386', 1)")
        Dim lZero As Integer = NewOrder(svc, strCusAgentNo:="G3")
        Assert.False(o.GenerateOrderBillFee(lZero))
        Assert.Equal("费用生成失败。", o.ErrorMessage)
        ' The list goes on past a failing order and reports False.
        Dim lOK As Integer = NewOrder(svc, strCusAgentNo:="G1")
        ' The failing first order does not stop the second, which gets its two fees, but the call
        ' returns False.
        Assert.False(o.CancelOrderSpell(lNone & "," & lOK))
        Assert.Equal(2.0, Num(svc, "Select Count(*) From SvcAccount Where OrderBillID=" & lOK))
    End Sub

    <Fact>
    Public Sub O5_AddressToShipperAndConsignee()
        Dim svc = NewServer()
        ' The two rows get IDs 1 and 2, which are passed below as strings.
        Exec(svc, "Insert Into TsObjAddress (AddressContact, AddressTel, AddressMobile, ProvinceNo, CityNo, AreaNo, DeliverAddress) Values" &
             " ('Li', '021-1', '139', 'P31', 'SH', 'PD', '1 Bund'), ('Wang', '010-2', '138', 'P11', 'BJ', 'CY', '2 Chang An')")
        Dim f As New TrkFunMain
        Assert.True(f.SetService(svc))
        Dim o As New TrkOrderBill
        o.SetService(svc)
        ' The shipper takes its contact and the load port from address 1. The consignee takes its
        ' contact and the destination port from address 2.
        Assert.True(f.MakeAddrShipper(o, "1"))
        Assert.True(f.MakeAddrConsignee(o, "2"))
        Dim s = o.Obj_Shipper
        Dim p = o.Obj_Port
        ' Contact, tel, mobile and DeliverAddress fill ShipperPersonNo, Shippertel, ShipperFax and
        ' Shipper. On the consignee side the mobile lands in ConsigneeTax.
        Assert.Equal("Li/021-1/139/1 Bund", String.Join("/", s.ShipperPersonNo, s.Shippertel, s.ShipperFax, s.Shipper))
        Assert.Equal("Wang/010-2/138/2 Chang An", String.Join("/", s.ConsigneePerson, s.ConsigneeTel, s.ConsigneeTax, s.Consignee))
        Assert.Equal("P31/SH/PD/P11/BJ/CY", String.Join("/", p.LoadProvinceNo, p.LoadCityNo, p.LoadAreaNo, p.DestProvinceNo, p.DestCityNo, p.DestAreaNo))
        ' An address that does not load leaves the bill as it is and is reported.
        Assert.False(f.MakeAddrShipper(o, "99"))
        Assert.Equal("1 Bund", s.Shipper)
    End Sub

    <Fact>
    Public Sub O6_NodeEachSave()
        Dim svc = NewServer()
        Dim n As New SvcOrderNode
        Assert.True(n.SetService(svc))
        Dim dt As Date = #2026-03-04 05:06:07#
        ' The arguments are order ID, car bill ID, node number and date, with -1 for the key not
        ' used. Two calls for order 7 set nodes 3 and 1 on the same row.
        Assert.True(n.MakeEachSave(7, -1, 3, dt))
        Assert.True(n.MakeEachSave(7, -1, 1, dt))
        Assert.True(n.MakeEachSave(-1, 9, 2, dt))
        ' Saving node 2 again for car bill 9 adds no row, so the count stays at 2.
        Assert.True(n.MakeEachSave(-1, 9, 2, dt))
        Assert.Equal(2.0, Num(svc, "Select Count(*) From SvcOrderNode"))
        Dim strOrder As String = " From SvcOrderNode Where OrderBillID=7"
        Assert.Equal("1/P01/1/P01", Str(svc, "Select OrderNode3Flag||'/'||OrderNode3PersonNo||'/'||OrderNode1Flag||'/'||OrderNode1PersonNo" & strOrder))
        Assert.Equal(dt, CDate(Str(svc, "Select OrderNode3Date" & strOrder)))
        ' The actual dates are not left at 1900, and node 2 stays unset on the order-7 row.
        Assert.Equal(0.0, Num(svc, "Select Count(*)" & strOrder & " And (OrderNode3ActualDate Like '1900%' Or OrderNodeActualDate Like '1900%' Or OrderNode2Flag<>0)"))
        ' The car bill row has node 2 stamped by P01 and node 3 untouched.
        Assert.Equal("1/P01/0", Str(svc, "Select OrderNode2Flag||'/'||OrderNode2PersonNo||'/'||OrderNode3Flag From SvcOrderNode Where TrkCarBillID=9"))
        ' A flag without columns fails the update; a node row that cannot be inserted fails the save.
        Assert.False(n.MakeEachSave(7, -1, 11, dt))
        ' The trigger aborts every insert, so saving for a new order 8 fails.
        Exec(svc, "Create Trigger NoNode Before Insert On SvcOrderNode Begin Select Raise(Abort,'full'); End")
        Assert.False(n.MakeEachSave(8, -1, 3, dt))
    End Sub
End Class
