Imports Fennoza.AWSysBase

''' <summary>The car-bill jobs C1-C10 of shared/JOBS.md, run as a caller runs them.</summary>
Public Class CarBillJobsTests
    ''' <summary>
    ''' Order n (code OBn, OBLInnerType 182, with customer, stock and port rows n) and its cargo item
    ''' n coded strCode, stocked at site S1 (type 10) as stock n and stock item n: 10 pcs, 500 kg, 2 m3.
    ''' </summary>
    Private Shared Sub Stocked(ByVal objSvc As SysServer, ByVal n As Integer, Optional ByVal strCode As String = "")
        ' Every row uses n as its key, so each call adds a separate order whose stock item has no
        ' out quantity yet, with one stock detail that books the 10 pieces, 500 kg and 2 m3 in at
        ' site S1.
        Exec(objSvc, String.Format("Insert Into SvcOrderBill (OrderBillID,OrderBillCode,OBLInnerType,OrderCustomerID,OrderStockID,OrderPortID,SubDepNo) Values ({0},'OB{0}',182,{0},{0},{0},'S1');" &
            "Insert Into SvcOrderCustomer (OrderCustomerID) Values ({0});Insert Into SvcOrderStock (OrderStockID) Values ({0});Insert Into SvcOrderPort (OrderPortID) Values ({0});" &
            "Insert Into TrkCargoItem (TrkCargoItemID,OrderBillID,CargoItemQty,CargoItemWT,CargoItemVol,CargoItemCodeNo) Values ({0},{0},10,500,2,'{1}');" &
            "Insert Into TrkStock (TrkStockID,OrderBillID,StockSiteNo,StockSiteType,StockInQty) Values ({0},{0},'S1',10,10);" &
            "Insert Into TrkStockItem (TrkStockItemID,TrkStockID,TrkCargoItemID,StockItemStkType,StockItemInQty,StockItemInWT,StockItemInVol) Values ({0},{0},{0},10,10,500,2);" &
            "Insert Into TrkStockDetail (TrkStockID,TrkStockItemID,TrkCargoItemID,StockDtlType,StockDtlQty,StockDtlWT,StockDtlVol) Values ({0},{0},{0},10,10,500,2)", n, strCode))
    End Sub

    ''' <summary>A car-bill object with a connected service.</summary>
    Private Shared Function Bill(ByVal objSvc As SysServer) As TrkCarBill_Status
        Dim o As New TrkCarBill_Status
        ' SetService returns a Boolean, and the helper fails the test at once when the service
        ' cannot be handed over.
        Assert.True(o.SetService(objSvc))
        Return o
    End Function

    ''' <summary>Car bill 1 of order 1 (its other columns set by strSet) carrying all of order 1's stock.</summary>
    Private Shared Function Stowed(ByVal objSvc As SysServer, Optional ByVal strSet As String = "CarBillType=0") As TrkCarBill_Status
        Stocked(objSvc, 1)
        ' The Update has no Where clause, so strSet applies to every car bill; at this point bill
        ' 1 is the only one.
        Exec(objSvc, "Insert Into TrkCarBill (TrkCarBillID,OrderBillID) Values (1,1);Update TrkCarBill Set " & strSet)
        Dim o = Bill(objSvc)
        ' A quantity of -1 stows the whole item, as C6 later finds all 10 pieces arriving from
        ' this stowage.
        Assert.True(o.MakeStowageStockItem(1, 1, "", -1, -1, -1), o.ErrorMessage)
        Return o
    End Function

    <Fact>
    Public Sub C1_SaveCarBill()
        Dim objSvc = NewServer()
        Dim o As New TrkCarBill
        o.SetService(objSvc)
        o.CarBillLinerNo = "L1"
        ' The first bill saved gets key 1, and its flow and bar-code numbers begin with the flow
        ' types 1300 and 1304 of SysConst.AllConstants.AllFlowConstants.
        Assert.True(o.SaveToDB(), o.ErrorMessage)
        Assert.Equal(1, o.TrkCarBillID)
        Assert.Equal("1300000001", o.CarBillFlowNo)
        Assert.Equal("1304000001", o.CarBillBarCode)

        ' Two trans items with cargo codes A1 and B2 and one without a code; saved again, the bill
        ' sums all three and seals with the two codes.
        Exec(objSvc, "Insert Into TrkCargoItem (TrkCargoItemID,CargoItemCodeNo) Values (1,'A1'),(2,'B2'),(3,'');" &
            "Insert Into TrkTransBill (TrkTransBillID,TrkCarBillID) Values (1,1),(2,1);" &
            "Insert Into TrkTransItem (TrkTransBillID,TrkCargoItemID,TransItemQty,TransItemWT,TransItemVol) Values (1,1,3,30,0.5),(2,2,4,40,1.5),(2,3,1,5,0)")
        o.OPNote = "N"
        Assert.True(o.SaveToDB(), o.ErrorMessage)
        ' The second save sums the three trans items across both trans bills: 3+4+1 = 8 pieces,
        ' 30+40+5 = 75 kg and 0.5+1.5+0 = 2 m3. It keeps the numbers from the first save, and only
        ' the two items with a cargo code enter the seal code, each followed by a slash.
        Assert.Equal("1300000001|1304000001|8|75|2|A1/B2/", Str(objSvc, "Select CarBillFlowNo||'|'||CarBillBarCode||'|'||CarTotalQty||'|'||CarTotalWT||'|'||CarTotalVol||'|'||CarSealCode From TrkCarBill"))
    End Sub

    <Fact>
    Public Sub C2_DeleteCarBill()
        Dim objSvc = NewServer()
        ' Bill 1 carries goods through a trans bill; bill 2 has a fee and one order node; bill 3
        ' has one order node, two liner stops and a verify row.
        Exec(objSvc, "Insert Into TrkCarBill (TrkCarBillID) Values (1),(2),(3);Insert Into TrkTransBill (TrkCarBillID) Values (1);" &
            "Insert Into SvcOrderFee (TrkCarBillID) Values (2);Insert Into SvcOrderNode (TrkCarBillID) Values (3),(2);" &
            "Insert Into TrkCarLiner (TrkCarBillID) Values (3),(3);Insert Into TrkCarVerify (TrkCarBillID) Values (3)")
        Dim o As New TrkCarBill
        o.SetService(objSvc)
        Assert.False(o.Delete(1))
        Assert.Equal("此运单下有货物，不可删除!", o.ErrorMessage)
        ' Bill 2 is refused for its fee, so its order node survives and is the single node counted
        ' after bill 3 goes.
        Assert.False(o.Delete(2))
        Assert.Equal("此运单下有费用，不可删除!", o.ErrorMessage)
        Assert.True(o.Delete(3), o.ErrorMessage)
        Assert.Equal("1,2", Str(objSvc, "Select group_concat(TrkCarBillID) From TrkCarBill"))
        ' Deleting bill 3 also removes its order node, both liner stops and its verify row, which
        ' are the only liner and verify rows.
        Assert.Equal(0, Num(objSvc, "Select (Select Count(*) From SvcOrderNode Where TrkCarBillID=3)+(Select Count(*) From TrkCarLiner)+(Select Count(*) From TrkCarVerify)"))
        Assert.Equal(1, Num(objSvc, "Select Count(*) From SvcOrderNode"))
    End Sub

    <Fact>
    Public Sub C3_StowStock()
        Dim objSvc = NewServer()
        Stocked(objSvc, 1)
        Stocked(objSvc, 2)
        Exec(objSvc, "Insert Into TrkCarBill (TrkCarBillID) Values (1)")
        Dim o = Bill(objSvc)
        ' 4 of stock item 1's 10 pieces; weight and volume derived: 200 kg, 0.8 m3.
        Assert.True(o.MakeStowageStockItem(1, 1, "", 4, -1, -1), o.ErrorMessage)
        ' The derived weight and volume are pro rata to the item's in quantities: 500 × 4 / 10 =
        ' 200 kg and 2 × 4 / 10 = 0.8 m3. The new trans bill belongs to order 1 and bill 1, with
        ' type 3.
        Assert.Equal("1|1|3|4|200|0.8", Str(objSvc, "Select OrderBillID||'|'||TrkCarBillID||'|'||TransBillType||'|'||TransBillQty||'|'||TransBillWT||'|'||TransBillVol From TrkTransBill"))
        Assert.Equal("1|1|4|200|0.8", Str(objSvc, "Select TrkTransBillID||'|'||TrkCargoItemID||'|'||TransItemQty||'|'||TransItemWT||'|'||TransItemVol From TrkTransItem"))
        ' Only the out-detail (in-out type 1) is selected. It ties stock item 1 to the new trans
        ' item, and its 4 pieces and 200 kg match the item's out quantities checked next.
        Assert.Equal("1|1|1|4|200", Str(objSvc, "Select TrkStockItemID||'|'||TrkTransItemID||'|'||StockDtlInOutType||'|'||StockDtlQty||'|'||StockDtlWT From TrkStockDetail Where StockDtlInOutType=1"))
        Assert.Equal("4|200", Str(objSvc, "Select StockItemOutQty||'|'||StockItemOutWT From TrkStockItem Where TrkStockItemID=1"))
        ' The partial stowage is logged as a car-bill entry (SysLogType 2) against both order 1
        ' and bill 1, with the piece count at the end of the note.
        Assert.Equal("库存货物配载,部分数量配载  件=4", Str(objSvc, "Select LogNote From TrkLogTMS Where LogType=2 And OrderBillID=1 And TrkCarBillID=1"))

        ' The whole of stock 2 goes onto the bill as a second trans bill; the bill totals follow.
        Assert.True(o.MakeStowageStock(1, 2, ""), o.ErrorMessage)
        Assert.Equal("10|500", Str(objSvc, "Select TransBillQty||'|'||TransBillWT From TrkTransBill Where OrderBillID=2"))
        Assert.Equal("10|500", Str(objSvc, "Select StockItemOutQty||'|'||StockItemOutWT From TrkStockItem Where TrkStockItemID=2"))
        ' The bill totals add both stowages: 4 + 10 = 14 pieces, 200 + 500 = 700 kg and 0.8 + 2 =
        ' 2.8 m3.
        Assert.Equal("14|700|2.8", Str(objSvc, "Select CarTotalQty||'|'||CarTotalWT||'|'||CarTotalVol From TrkCarBill"))
        Assert.Equal(1, Num(objSvc, "Select Count(*) From TrkLogTMS Where LogNote='整票配载' And OrderBillID=2"))
    End Sub

    <Fact>
    Public Sub C4_NewCarBillFromStock()
        Dim objSvc = NewServer()
        Stocked(objSvc, 1)
        Stocked(objSvc, 2)
        Stocked(objSvc, 3)
        Dim o = Bill(objSvc)
        ' Stocks 1 and 2 go whole onto a new bill made for order 1.
        Assert.Equal(1, o.MakeCarStock("1,2"))
        ' MakeCarStock returns the new bill's key, 1. The bill totals 10 + 10 = 20 pieces and 500
        ' + 500 = 1000 kg, and it gets its flow number on the save, as in C1.
        Assert.Equal("1|1300000001|20|1000", Str(objSvc, "Select OrderBillID||'|'||CarBillFlowNo||'|'||CarTotalQty||'|'||CarTotalWT From TrkCarBill"))
        Assert.Equal("1,2", Str(objSvc, "Select group_concat(OrderBillID) From TrkTransBill Where TrkCarBillID=1"))
        ' Stock item 3 with 6 pieces and 100 kg given, the volume derived; then item 1, already gone.
        Assert.Equal(2, o.MakeCarStockItems("3", "6", "100", "0"))
        ' The second new bill has key 2. The given 100 kg is kept, while the volume given as 0 is
        ' derived as 2 × 6 / 10 = 1.2 m3, so a zero volume counts as not given.
        Assert.Equal("3|6|100|1.2", Str(objSvc, "Select OrderBillID||'|'||CarTotalQty||'|'||CarTotalWT||'|'||CarTotalVol From TrkCarBill Where TrkCarBillID=2"))
        ' Stock 1 already went whole onto bill 1, so a second MakeCarStock on it finds no stock
        ' and returns -1.
        Assert.Equal(-1, o.MakeCarStock("1"))
        Assert.Equal("未找到库存!", o.ErrorMessage)
    End Sub

    <Fact>
    Public Sub C5_StatusSteps()
        Dim objSvc = NewServer()
        Dim o = Stowed(objSvc)
        ' Arrival needs a trip trace (CurrCBLStatus above 500) for every order on the bill.
        Exec(objSvc, "Insert Into TrkTrace (OrderBillID,CurrCBLStatus) Values (1,501)")
        ' The trace needs no service of its own; the departure step copies its address and person
        ' onto the bill's trace, as checked below.
        Dim oTrace As New TrkTrace
        oTrace.TraceAddress = "Gate 3"
        oTrace.MakingPersonNo = "P02"
        Dim strSteps As String = ""
        For Each fStep As Func(Of Boolean) In New Func(Of Boolean)() {
                Function() o.MakeStatusStowage(1), Function() o.MakeStatusReady(1), Function() o.MakeStatusEndLoad(1),
                Function() o.MakeStatusVerify(1), Function() o.MakeStatusBeginLoad(1), Function() o.MakeStatusDepart(1, oTrace),
                Function() o.MakeStatusInTransit(1), Function() o.MakeStatusTransit(1), Function() o.MakeStatusArrive(1),
                Function() o.MakeStatusUnload(1), Function() o.MakeStatusSendSign(1), Function() o.MakeStatusOver(1)}
            ' Each step must succeed from the status that the step before it left, in this fixed
            ' order.
            Assert.True(fStep(), o.ErrorMessage)
            strSteps &= Num(objSvc, "Select CarBillStatus From TrkCarBill") & ","
        Next
        ' The send-sign step leaves the bill at 90, the same as unloading, and the final step
        ' takes it to 215.
        Assert.Equal("5,10,20,25,30,35,50,80,85,90,90,215,", strSteps)
        ' Each step refuses a bill at or past its limit.
        Assert.False(o.MakeStatusReady(1))
        Assert.Equal("当前状态为完成,不可操作!", o.ErrorMessage)

        ' On the bill's order node, flags 2 to 8 and 10 are set and flag 9 stays 0.
        Assert.Equal("1,1,1,1,1,1,1,0,1", Str(objSvc, "Select OrderNode2Flag||','||OrderNode3Flag||','||OrderNode4Flag||','||OrderNode5Flag||','||OrderNode6Flag||','||OrderNode7Flag||','||OrderNode8Flag||','||OrderNode9Flag||','||OrderNode10Flag From SvcOrderNode Where TrkCarBillID=1"))
        ' UpdateNode carried the order on: 25 at begin-load, 30 at departure, 50 in transit, 80 on transit.
        Assert.Equal(80, Num(objSvc, "Select StatusOrderBillType From SvcOrderBill"))
        ' Besides stopping at status 80, the order's MOut1ID reads 20 after the steps.
        Assert.Equal(20, Num(objSvc, "Select MOut1ID From SvcOrderBill"))
        Assert.Equal(1, Num(objSvc, "Select OrderNode6Flag From SvcOrderNode Where OrderBillID=1"))
        ' There are eleven bill-status log rows for twelve successful steps, so one step logs
        ' nothing; the four order-status rows match the four order moves at 25, 30, 50 and 80.
        Assert.Equal(11, Num(objSvc, "Select Count(*) From TrkLogTMS Where LogNote Like '运单状态操作至%'"))
        Assert.Equal(4, Num(objSvc, "Select Count(*) From TrkLogTMS Where LogNote Like '订单状态操作至%'"))
        ' The trace given at departure is copied onto the bill with the status it left.
        Assert.Equal("Gate 3|P02|30|1", Str(objSvc, "Select TraceAddress||'|'||MakingPersonNo||'|'||CurrCBLStatus||'|'||TraceFromType From TrkTrace Where TrkCarBillID=1"))
        ' Besides the inserted trip trace (501), order 1 now holds three traces with a status
        ' below 500.
        Assert.Equal(3, Num(objSvc, "Select Count(*) From TrkTrace Where OrderBillID=1 And CurrCBLStatus<500"))
        ' Bill 2 carries order 1, which has a trip trace, and order 2, which has none.
        Exec(objSvc, "Insert Into TrkCarBill (TrkCarBillID) Values (2);Insert Into TrkTransBill (OrderBillID,TrkCarBillID) Values (1,2),(2,2)")
        ' Arrival checks every order on the bill, so order 2's missing trip trace blocks bill 2
        ' even though order 1 has one.
        Assert.False(o.MakeStatusArrive(2))
        Assert.Equal("运单下存在无行程跟踪信息的订单，不可操作!", o.ErrorMessage)
    End Sub

    <Fact>
    Public Sub C6_StatusFlowAndClose()
        Dim objSvc = NewServer()
        ' LocDestNo D1 is the destination site; its MTSite name, Dest, is what the arrival trace
        ' ends with below.
        Dim o = Stowed(objSvc, "CarBillType=0,LocDestNo='D1'")
        Exec(objSvc, "Insert Into MTSite (SiteNo,SiteNameC) Values ('D1','Dest')")
        Assert.True(o.MakeCarStowage(1, 5), o.ErrorMessage)
        ' MakeCarStowage moves the bill straight to the status given, from 5 to 35 in one call.
        Assert.True(o.MakeCarStowage(1, 35), o.ErrorMessage)
        ' Signing needs a trace of the bill.
        Assert.False(o.MakeCarStowage(1, 200))
        Assert.Equal("运单下不存在【行程】的跟踪信息，不可签收!", o.ErrorMessage)
        ' A status below the current one is refused, and the message shows both values, 35 and 30.
        Assert.False(o.MakeCarStowage(1, 30))
        Assert.Equal("目前状态：35,操作状态：30 数据错误，请检查!", o.ErrorMessage)
        ' At 80 the goods are booked in at the destination site and the arrival trace is written.
        Assert.True(o.MakeCarStowage(1, 80), o.ErrorMessage)
        ' At 80, all 10 pieces and 500 kg go into a stock at D1 with site type 11, beside the S1
        ' stock that Stocked made.
        Assert.Equal("D1|11|10|500", Str(objSvc, "Select StockSiteNo||'|'||StockSiteType||'|'||StockItemInQty||'|'||StockItemInWT From TrkStock,TrkStockItem Where TrkStock.TrkStockID=TrkStockItem.TrkStockID And StockSiteNo='D1'"))
        Assert.Equal(10, Num(objSvc, "Select TransArriQty From TrkTransItem"))
        Assert.StartsWith("干线到站 ", Str(objSvc, "Select TraceAddress From TrkTrace Where TrkCarBillID=1 And CurrCBLStatus=2"))
        Assert.EndsWith("Dest", Str(objSvc, "Select TraceAddress From TrkTrace Where TrkCarBillID=1"))
        Assert.Equal("1,1,1,1", Str(objSvc, "Select OrderNode2Flag||','||OrderNode4Flag||','||OrderNode5Flag||','||OrderNode6Flag From SvcOrderNode Where TrkCarBillID=1"))
        Assert.Equal("80|20", Str(objSvc, "Select StatusOrderBillType||'|'||MOut1ID From SvcOrderBill"))
        ' Signing now succeeds because the 80 step wrote the bill's arrival trace.
        Assert.True(o.MakeCarStowage(1, 200), o.ErrorMessage)
        Assert.Equal(1, Num(objSvc, "Select OrderNode9Flag From SvcOrderNode Where TrkCarBillID=1"))

        Assert.True(o.SubCarBillClose(1, 1), o.ErrorMessage)
        Assert.Equal("215|1", Str(objSvc, "Select CarBillStatus||'|'||OrderNode10Flag From TrkCarBill,SvcOrderNode Where SvcOrderNode.TrkCarBillID=1"))
        ' There are five status logs for bill 1: the moves to 5, 35, 80 and 200, and the close to
        ' 215.
        Assert.Equal(5, Num(objSvc, "Select Count(*) From TrkLogTMS Where TrkCarBillID=1 And LogNote Like '运单状态操作至%'"))

        ' A short-haul delivery bill departing with orders 2 and 3: each order gets the departure trace.
        Exec(objSvc, "Insert Into TrkCarBill (TrkCarBillID,CarBillType,CarBillOpType) Values (2,1,2);Insert Into TrkTransBill (OrderBillID,TrkCarBillID) Values (2,2),(3,2);" &
            "Insert Into SvcOrderBill (OrderBillID,OrderPortID) Values (2,2),(3,2);Insert Into SvcOrderPort (OrderPortID,DestCityNo) Values (2,'BJ');Insert Into MTCity (CityNo,CityNameC) Values ('BJ','Beijing')")
        Assert.True(o.MakeCarStowage(2, 35), o.ErrorMessage)
        ' Bill 2 has CarBillType 1 and CarBillOpType 2. At 35, each of its orders 2 and 3 gets a
        ' trace whose address starts with the city name, looked up in MTCity through the port's
        ' DestCityNo, with CurrOBLStatus 1.
        Assert.Equal("2:Beijing短驳送货发车:1,3:Beijing短驳送货发车:1", Str(objSvc, "Select group_concat(OrderBillID||':'||TraceAddress||':'||CurrOBLStatus) From (Select * From TrkTrace Where OrderBillID>1 Order By OrderBillID)"))
        ' A cancelled bill (220) is set back to signed and then closed.
        Exec(objSvc, "Insert Into TrkCarBill (TrkCarBillID,CarBillStatus) Values (3,220)")
        ' A bill at 220 passes the close check and ends at 215, just like a signed one.
        Assert.True(o.SubCarBillClose(3, 1), o.ErrorMessage)
        Assert.Equal(215, Num(objSvc, "Select CarBillStatus From TrkCarBill Where TrkCarBillID=3"))
    End Sub

    <Fact>
    Public Sub C7_Route()
        Dim objSvc = NewServer()
        Exec(objSvc, "Insert Into TrkCarBill (TrkCarBillID,CarBillLinerNo) Values (1,'L1');Insert Into TrkCarLiner (TrkCarBillID,LinerSiteNo) Values (1,'OLD');" &
            "Insert Into TsLinerSite (LinerNo,LinerSiteNo,LinerSiteIdx,LinerSiteType) Values ('L1','B',2,1),('L1','A',1,0),('L1','C',3,2),('L2','X',1,0)")
        Dim o = Bill(objSvc)
        ' MakeDefLiner replaces the bill's OLD stop with liner L1's three stops, copying index and
        ' type and stamping person P01; stop X of liner L2 is not copied.
        Assert.True(o.MakeDefLiner(1, 0), o.ErrorMessage)
        Const strRoute As String = "Select group_concat(LinerSiteNo||LinerSiteIdx||LinerSiteType||MakingPersonNo, ',') From (Select * From TrkCarLiner Order By LinerSiteIdx)"
        Assert.Equal("A10P01,B21P01,C32P01", Str(objSvc, strRoute))
        Dim oLiner As New TrkCarLiner
        oLiner.SetService(objSvc)
        ' B (row 2) moves up before A, then A (row 1) moves down behind C.
        Assert.True(oLiner.MakeUp(2), oLiner.ErrorMessage)
        ' MakeUp swaps the indices of row 2 (B, index 2) and the stop before it (A, index 1).
        Assert.Equal("B11P01,A20P01,C32P01", Str(objSvc, strRoute))
        Assert.True(oLiner.MakeDown(1), oLiner.ErrorMessage)
        ' MakeDown swaps A's index 2 with the index 3 of the next stop, C.
        Assert.Equal("B11P01,C22P01,A30P01", Str(objSvc, strRoute))
        ' Across a gap in the indices, C (row 3) and A swap theirs.
        Exec(objSvc, "Update TrkCarLiner Set LinerSiteIdx=4 Where LinerSiteNo='A'")
        Assert.True(oLiner.MakeDown(3), oLiner.ErrorMessage)
        ' C at index 2 and A at index 4 exchange their values, so the indices are swapped, not
        ' shifted by one.
        Assert.Equal("B11P01,A20P01,C42P01", Str(objSvc, strRoute))
    End Sub

    <Fact>
    Public Sub C8_InStorage()
        Dim objSvc = NewServer()
        Dim o = Stowed(objSvc, "CarBillType=0,LocDestNo='D1'")
        Exec(objSvc, "Update SvcOrderCustomer Set FixDocIndex=1;Insert Into MTSite Values ('D1','Dest')")
        Dim rs = objSvc.DB_ExecSelectSQL("Select VANTYPE,FixDocIndex From SvcOrderBill,SvcOrderCustomer Where SvcOrderBill.OrderCustomerID=SvcOrderCustomer.OrderCustomerID")
        ' A truck bill of an order with FixDocIndex 1 books its goods in at its destination, a Dept site.
        o.MakeInStorage(rs, 1, "N1", 1)
        ' All 10 pieces, 500 kg and 2 m3 land at D1 as site type 11, and the trans bill records
        ' the arrival of 10 pieces and 500 kg.
        Assert.Equal("D1|11|10|500|2", Str(objSvc, "Select StockSiteNo||'|'||StockSiteType||'|'||StockItemInQty||'|'||StockItemInWT||'|'||StockItemInVol From TrkStock,TrkStockItem Where TrkStock.TrkStockID=TrkStockItem.TrkStockID And StockSiteNo='D1'"))
        Assert.Equal("10|500", Str(objSvc, "Select TransBillArriQty||'|'||TransBillArriWT From TrkTransBill"))
    End Sub

    <Fact>
    Public Sub C9_Fees()
        Dim objSvc = NewServer()
        Stocked(objSvc, 1)
        ' Order 1 runs from province A to B; liner L1 is named "A-B"; carrier 7's fee group G1 on it.
        Exec(objSvc, "Update SvcOrderPort Set LoadProvinceNo='PA',DestProvinceNo='PB';Insert Into MTProvince Values ('PA','A'),('PB','B');" &
            "Insert Into MTLiner Values ('L1','A-B');Insert Into MTFeeGroup (FeeGroupNo,LinerNo,CustomerNo,FeeGroupType) Values ('G1','L1','7',0),('G3','','',3);" &
            "Insert Into TsInputFee (FeeGroupNo,FeeObjectNo,FeeTypeNo,UnitType,UnitPrice,ProfitCenterNo) Values ('G1','9','12',2,0.5,'PC'),('G1','9','13',2,0.5,'');" &
            "Insert Into TsInputFee (FeeGroupNo,FeeTypeNo,UnitPrice,MinFee,TaxAmount,StkFromDayCount,StkToDayCount) Values ('G3','386',0.1,100,1000,0,1000);" &
            "Insert Into TrkCarBill (TrkCarBillID,OrderBillID,TruckCarrierNo,OPNote,CarTotalWT) Values (1,1,'7','G3',300);" &
            "Insert Into TrkTransBill (OrderBillID,TrkCarBillID,TransBillWT) Values (2,1,100),(3,1,100),(4,1,100);" &
            "Insert Into MTObject Values ('7','Carrier'||char(13)||char(10),1);Insert Into MTFeeType Values ('386','运费',1,2);" &
            "Insert Into TrkStockItem (TrkStockItemID,TrkStockID) Values (5,1)")
        Dim o = Bill(objSvc)
        ' Stock item 5 lies in stock 1 of order 1. The template gives 500 kg x 0.5; the item without a cost center is left out.
        Assert.True(o.GenerateFee(1, 5), o.ErrorMessage)
        ' Template G1 fits because liner L1's name joins the load and destination province names
        ' and its customer is carrier 7. Only one account is written: fee 12 at 500 kg × 0.5 = 250
        ' for order 1, with cost center PC, made by P01.
        Assert.Equal("1|9|12|250|PC|P01", Str(objSvc, "Select group_concat(OrderBillID||'|'||FeeObjectNo||'|'||FeeTypeNo||'|'||TotalFeeAmount||'|'||Costcenter||'|'||MakingPersonNo) From SvcAccount"))

        ' 300 kg x 0.1 is raised to the minimum 100, shared by weight over the three trans bills.
        Assert.True(o.ShareCarBillFee(1), o.ErrorMessage)
        Const strShares As String = "Select group_concat(SvcOrderFee.OrderBillID||':'||FeeAmount||':'||ConfirmFlag||':'||InitAmount, ',') From SvcOrderFee,SvcAccount Where SvcOrderFee.AccountID=SvcAccount.AccountID And TrkCarBillID=1"
        ' G3 is picked through the bill's OPNote. Here 300 kg × 0.1 = 30 is raised to MinFee 100,
        ' and each trans bill weighs 100 of the 300 kg, so two get 33.33 and the last takes the
        ' rest, 33.34, keeping the sum at 100. Every share starts confirmed.
        Assert.Equal("2:33.33:1:100,3:33.33:1:100,4:33.34:1:100", Str(objSvc, strShares))
        Assert.False(o.ShareCarBillFee(1))
        ' A second sharing of the same bill is refused, and the three shares stay.
        Assert.Equal("已存在费用模板分摊，不可重复添加！", o.ErrorMessage)

        ' By names: a confirmed fee blocks the delete; unconfirm, confirm, unconfirm, delete.
        Assert.False(o.CarBillChangeConfirmFlag(1, "运费", " Carrier ", 3))
        ' The object is given with spaces around it and stored with a trailing CR LF, yet the fees
        ' are found, so the name match ignores the surrounding blanks.
        Assert.Equal("费用删除 费用信息已确认，无法删除！", o.ErrorMessage)
        Assert.True(o.CarBillChangeConfirmFlag(1, "运费", "Carrier", 0), o.ErrorMessage)
        Assert.Equal("2:33.33:0:100,3:33.33:0:100,4:33.34:0:100", Str(objSvc, strShares))
        Assert.True(o.CarBillChangeConfirmFlag(1, "运费", "Carrier", 1), o.ErrorMessage)
        ' Confirming again sets the flag on all three share accounts.
        Assert.Equal(3, Num(objSvc, "Select Sum(ConfirmFlag) From SvcAccount"))
        Assert.True(o.CarBillChangeConfirmFlag(1, "运费", "Carrier", 0), o.ErrorMessage)
        Assert.True(o.CarBillChangeConfirmFlag(1, "运费", "Carrier", 3), o.ErrorMessage)
        Assert.Equal("", Str(objSvc, strShares))

        ' Shared again and unlocked from one share's account: every share of the bill goes.
        Assert.True(o.ShareCarBillFee(1), o.ErrorMessage)
        Exec(objSvc, "Update SvcAccount Set FinCloseFlag=1")
        Dim lAccountID As Integer = Num(objSvc, "Select Max(AccountID) From SvcAccount")
        ' Although every account is marked closed, unlocking through the last share's account
        ' removes all three shares and their accounts; only GenerateFee's account remains.
        Assert.True(o.UnlockCarBillFee(1, lAccountID), o.ErrorMessage)
        Assert.Equal("", Str(objSvc, strShares))
        Assert.Equal(1, Num(objSvc, "Select Count(*) From SvcAccount"))

        ' Bill 2 has no OPNote: the template comes from its liner, carrier and receipt type; a tax field of 0 leaves no tax.
        Exec(objSvc, "Insert Into TrkCarBill (TrkCarBillID,CarBillLinerNo,TruckCarrierNo,CarTotalWT) Values (2,'L2','8',100);Insert Into TrkTransBill (OrderBillID,TrkCarBillID,TransBillWT) Values (5,2,100);" &
            "Insert Into MTFeeGroup (FeeGroupNo,LinerNo,CustomerNo,FeeGroupType) Values ('G4','L2','8',3);Insert Into TsInputFee (FeeGroupNo,FeeTypeNo,UnitPrice,StkToDayCount) Values ('G4','386',2,1000)")
        Assert.True(o.ShareCarBillFee(2), o.ErrorMessage)
        ' G4 is found through liner L2, carrier 8 and FeeGroupType 3. The fee is 100 kg × 2 = 200,
        ' and both tax columns stay 0.
        Assert.Equal("5:200:0:0", Str(objSvc, "Select SvcOrderFee.OrderBillID||':'||FeeAmount||':'||TotalTaxAmount||':'||TaxAmount From SvcOrderFee,SvcAccount Where SvcOrderFee.AccountID=SvcAccount.AccountID And TrkCarBillID=2"))
    End Sub

    <Fact>
    Public Sub C10_NotesLogsAndLookUps()
        Dim objSvc = NewServer()
        Stocked(objSvc, 1)
        Stocked(objSvc, 2)
        Exec(objSvc, "Insert Into TrkCarBill (TrkCarBillID,OrderBillID) Values (1,1),(2,2);Insert Into TrkTransBill (OrderBillID,TrkCarBillID) Values (1,1),(2,1);" &
            "Update SvcOrderStock Set StockNote='Pick'||OrderStockID;Update SvcOrderBill Set MBLNote='Drop'||OrderBillID;" &
            "Insert Into MTObject Values ('7','Old',1),('8','New',1);Insert Into MTSite Values ('S1','Site One');Insert Into SvcAccount (OrderBillID) Values (1)")
        Dim o = Bill(objSvc)
        Assert.True(o.MakeCarBillNote(1))
        ' Each order on bill 1 contributes its order code, stock note and bill note, and the
        ' entries are joined by a CR LF and a slash.
        Assert.Equal("委托单号为：OB1  提货要求: Pick1  送货要求: Drop1" & vbCrLf & "/委托单号为：OB2  提货要求: Pick2  送货要求: Drop2", Str(objSvc, "Select CarBillNote From TrkCarBill Where TrkCarBillID=1"))
        Assert.True(o.AddLog1(1, 7, 8))
        ' The carrier change is logged once for each order on bill 1, using the MTObject names of
        ' carriers 7 and 8.
        Assert.Equal("1,2", Str(objSvc, "Select group_concat(OrderBillID) From TrkLogTMS Where TrkCarBillID=1 And LogNote='运单下运输公司已从Old更改为New'"))
        o.MakeG_MakeLogTMSOrderBill(objSvc, "Note", 2, 1, 5, 6)
        ' The row records LogType 1, order 2 and bill 1, with -1 for both the process and the
        ' trans bill.
        Assert.Equal("1|2|1|-1|-1|P01", Str(objSvc, "Select LogType||'|'||OrderBillID||'|'||TrkCarBillID||'|'||TrkProcessID||'|'||TrkTransBillID||'|'||LogPersonNo From TrkLogTMS Where LogNote='Note'"))
        Assert.Equal("Site One", o.SubSiteNamec("S1"))
        ' An unknown site gives an empty name rather than an error.
        Assert.Equal("", o.SubSiteNamec("S9"))
        ' Bill 1's order has an account, bill 2's has none.
        Assert.True(o.getCarbillChangeNew(1))
        Assert.False(o.getCarbillChangeNew(2))
        ' Bill 2's order has no account, so the check fails and its message is a question for the
        ' user.
        Assert.Equal("当前运单应付未存在费用记录，是否要继续完成操作？！", o.ErrorMessage)
        Assert.True(o.UpdateCarBillStatus(2, 5))
        ' UpdateCarBillStatus leaves bill 2 loaded in the object, so its order 2 can be read back.
        Assert.Equal(2, o.OrderBillID)
    End Sub
    <Fact>
    Public Sub Errors_StowageAndNewBill()
        Dim objSvc = NewServer()
        Stocked(objSvc, 1)
        ' Order 2 has OBLInnerType 0, unlike the 182 that Stocked gives, and stock item 2 holds 5
        ' of its pieces.
        Exec(objSvc, "Insert Into TrkCarBill (TrkCarBillID) Values (1);Insert Into SvcOrderBill (OrderBillID,OBLInnerType) Values (2,0);" &
            "Insert Into TrkCargoItem (TrkCargoItemID,OrderBillID) Values (2,2);Insert Into TrkStock (TrkStockID,OrderBillID) Values (2,2);" &
            "Insert Into TrkStockItem (TrkStockItemID,TrkStockID,TrkCargoItemID,StockItemInQty) Values (2,2,2,5)")
        Dim o = Bill(objSvc)
        Assert.False(o.Delete(0))
        Assert.Equal("TrkCarBillID错误!", o.ErrorMessage)
        Assert.False(o.MakeStowageStockItem(0, 1, "", 1, -1, -1))
        Assert.Equal("TrkCarBillID不能为空！", o.ErrorMessage)
        Assert.False(o.MakeStowageStockItem(9, 1, "", 1, -1, -1))
        Assert.Equal("TrkCarBillID错误！", o.ErrorMessage)
        Assert.False(o.MakeStowageStock(0, 1, ""))
        Assert.Equal("TrkCarBillID不能为空！", o.ErrorMessage)
        Assert.Equal(-1, o.SubMakeCarStockItem(0, 1, 1, -1, -1))
        ' SubMakeCarStockItem reports a zero bill key with the text that MakeStowageStockItem uses
        ' for the unknown bill 9, not the one it uses for 0.
        Assert.Equal("TrkCarBillID错误！", o.ErrorMessage)
        ' A zero quantity, more pieces or weight than in stock, an unknown stock item.
        Assert.Equal(-1, o.SubMakeCarStockItem(1, 1, 0, -1, -1))
        Assert.Equal("入库数量错误！", o.ErrorMessage)
        Assert.Equal(-1, o.SubMakeCarStockItem(1, 1, 11, -1, -1))
        ' Stock item 1 holds 10 pieces and 500 kg, so 11 pieces, or 501 kg, exceed it.
        Assert.Equal("配车数量不能大于库存数量！", o.ErrorMessage)
        Assert.Equal(-1, o.SubMakeCarStockItem(1, 1, 1, 501, -1))
        Assert.Equal("配车重量不能大于库存重量！", o.ErrorMessage)
        Assert.Equal(-1, o.SubMakeCarStockItem(1, 9, 1, -1, -1))
        ' An unknown stock item 9 is reported with a TransItem load message.
        Assert.Equal("装载TransItem数据错误!", o.ErrorMessage)
        ' Stock item 2 belongs to an order of another inner type.
        Assert.False(o.MakeStowageStockItem(1, 2, "", 1, -1, -1))
        Assert.Equal("未找到对应订单，数据错误!", o.ErrorMessage)
        Assert.False(o.MakeStowageStock(1, 9, ""))
        Assert.Equal("未找到库存!", o.ErrorMessage)
        Exec(objSvc, "Update TrkCarBill Set CarBillStatus=35")
        Assert.False(o.MakeStowageStockItem(1, 1, "", 1, -1, -1))
        Assert.Equal("已经装货完成，不可配载!", o.ErrorMessage)
        ' None of the refused stowages above left a trans bill behind.
        Assert.Equal(0, Num(objSvc, "Select Count(*) From TrkTransBill"))

        Assert.Equal(-1, o.MakeCarStock("0,x"))
        ' Neither 0 nor x names a stock, so no bill is made.
        Assert.Equal("未找到对应的StockID!", o.ErrorMessage)
        Assert.Equal(0, o.MakeCarStockItems("", "", "", ""))
        Assert.Equal("未找到对应的StockItemID!", o.ErrorMessage)
        Assert.Equal(0, o.MakeCarStockItems("1,9", "2,0", "", ""))
        ' The quantity list pairs 2 with item 1 and 0 with item 9, and the zero is refused.
        Assert.Equal("数量不能为零!", o.ErrorMessage)
        Assert.Equal(0, o.MakeCarStockItems("9", "1", "", ""))
        Assert.Equal("未找到库存!", o.ErrorMessage)
        ' None of the failed calls created a car bill, so bill 1 is still the only one.
        Assert.Equal(1, Num(objSvc, "Select Count(*) From TrkCarBill"))
    End Sub

    <Fact>
    Public Sub Errors_StatusRouteAndClose()
        Dim objSvc = NewServer()
        ' Bill 1's two stops sit at indices 1 and 3, with a gap at 2; bill 2 has no stops.
        Exec(objSvc, "Insert Into TrkCarBill (TrkCarBillID) Values (1),(2);Insert Into TrkCarLiner (TrkCarLinerID,TrkCarBillID,LinerSiteIdx) Values (1,1,1),(2,1,3)")
        Dim o = Bill(objSvc)
        Assert.False(o.MakeStatusStowage(9))
        ' An unknown bill fails at loading.
        Assert.Equal("装载数据错误!", o.ErrorMessage)
        ' Every step refuses a bill at its limit and leaves it there.
        For Each kv In New Dictionary(Of Integer, Func(Of Boolean)) From {
                {5, Function() o.MakeStatusStowage(1)}, {10, Function() o.MakeStatusReady(1)}, {20, Function() o.MakeStatusEndLoad(1)},
                {25, Function() o.MakeStatusVerify(1)}, {30, Function() o.MakeStatusBeginLoad(1)}, {35, Function() o.MakeStatusDepart(1)},
                {50, Function() o.MakeStatusInTransit(1)}, {80, Function() o.MakeStatusTransit(1)}, {85, Function() o.MakeStatusArrive(1)},
                {90, Function() o.MakeStatusUnload(1)}, {200, Function() o.MakeStatusSendSign(1)}, {215, Function() o.MakeStatusOver(1)}}
            Exec(objSvc, "Update TrkCarBill Set CarBillStatus=" & kv.Key & " Where TrkCarBillID=1")
            Assert.False(kv.Value.Invoke())
            ' The message names the status through CO_ConvertToString with 8000000, which is
            ' SysConst's TMSCarBillStatus display type.
            Assert.Equal("当前状态为" & objSvc.CO_ConvertToString(8000000, kv.Key) & ",不可操作!", o.ErrorMessage)
            Assert.Equal(kv.Key, Num(objSvc, "Select CarBillStatus From TrkCarBill Where TrkCarBillID=1"))
        Next
        ' Refused steps write no log rows.
        Assert.Equal(0, Num(objSvc, "Select Count(*) From TrkLogTMS"))

        ' Closing: a bill not yet signed, a missing bill, and type 0 without any fee.
        Assert.False(o.SubCarBillClose(2, 1))
        ' Bill 2 is still at its initial status, so closing is refused; bill 9 does not exist.
        Assert.Equal("当前状态不为签收，不能修改为已完成", o.ErrorMessage)
        Assert.False(o.SubCarBillClose(9, 1))
        Assert.Equal("KeyID错误,请选择正确的数据！", o.ErrorMessage)
        Assert.False(o.MakeCarStowage(9, 5))
        Assert.Equal("数据装载失败！", o.ErrorMessage)
        Exec(objSvc, "Update TrkCarBill Set CarBillStatus=200")
        Assert.False(o.SubCarBillClose(2, 0))
        ' With both bills at 200, closing bill 2 with second argument 0 fails on its missing fees,
        ' with the same message that getCarbillChangeNew gives in C10.
        Assert.Equal("当前运单应付未存在费用记录，是否要继续完成操作？！", o.ErrorMessage)
        Assert.False(o.getCarbillChangeNew(0))
        Assert.Equal("TrkCarBill错误！", o.ErrorMessage)
        Assert.False(o.UpdateCarBillStatus(-1, 5))
        Assert.Equal("请指定运单号！", o.ErrorMessage)
        ' The refused UpdateCarBillStatus left bill 2 at 200.
        Assert.Equal(200, Num(objSvc, "Select CarBillStatus From TrkCarBill Where TrkCarBillID=2"))

        ' Route: no liner on the bill; the first stop, a gap and the last stop; a missing stop.
        Assert.False(o.MakeDefLiner(2, 0))
        ' Bill 2 has no liner number, so no route can be built for it.
        Assert.Equal("数据错误，请检查!", o.ErrorMessage)
        Dim oLiner As New TrkCarLiner
        oLiner.SetService(objSvc)
        Assert.False(oLiner.MakeUp(1))
        Assert.Equal("不可上移!", oLiner.ErrorMessage)
        Assert.False(oLiner.MakeUp(2))
        ' Row 2, at index 3 above the gap, is refused by MakeUp for want of a previous stop.
        Assert.Equal("未找到上一个站点!", oLiner.ErrorMessage)
        Assert.False(oLiner.MakeDown(2))
        Assert.Equal("不可下移!", oLiner.ErrorMessage)
        Assert.False(oLiner.MakeDown(9))
        Assert.Equal("操作数据错误!", oLiner.ErrorMessage)
        ' Every refused move left the indices at 1 and 3.
        Assert.Equal("1,3", Str(objSvc, "Select group_concat(LinerSiteIdx) From TrkCarLiner"))
    End Sub

    <Fact>
    Public Sub Errors_Fees()
        Dim objSvc = NewServer()
        Stocked(objSvc, 1)
        ' Accounts 1 and 2 share order 1, maker P01, object 7 and fee type 386, while account 3
        ' has maker P02. Only account 1's fee is tied to bill 1; the other two fees carry bill 0.
        Exec(objSvc, "Insert Into TrkCarBill (TrkCarBillID,OrderBillID,TruckCarrierNo,CarBillLinerNo) Values (1,1,'7','L1'),(2,1,'','L1');" &
            "Insert Into MTFeeGroup (FeeGroupNo,LinerNo,CustomerNo,InnerType,FeeGroupType) Values ('G3','L1','7',0,3);" &
            "Insert Into TsInputFee (FeeGroupNo,FeeTypeNo,UnitPrice,TaxAmount,StkFromDayCount,StkToDayCount) Values ('G3','386',1,1000,0,100);" &
            "Insert Into MTObject Values ('7','Carrier',1);Insert Into MTFeeType Values ('386','运费',1,2);" &
            "Insert Into SvcAccount (AccountID,OrderBillID,MakingPersonNo,FeeObjectNo,FeeTypeNo,ConfirmFlag) Values (1,1,'P01','7','386',1),(2,1,'P01','7','386',0),(3,1,'P02','7','386',0);" &
            "Insert Into SvcOrderFee (AccountID,OrderBillID,TrkCarBillID) Values (1,1,1),(2,1,0),(3,1,0)")
        Dim o = Bill(objSvc)
        Assert.False(o.GenerateFee(1, 9))
        Assert.Equal("未找到对应订单，数据错误!", o.ErrorMessage)
        Assert.False(o.GenerateFee(1, 1))
        ' Stock item 1 leads to order 1, but no fee template fits it.
        Assert.Equal("没有合适的费用模板", o.ErrorMessage)

        Assert.False(o.ShareCarBillFee(0))
        Assert.Equal("费用分摊失败，请指定运单号！", o.ErrorMessage)
        Assert.False(o.ShareCarBillFee(9))
        ' The missing bill 9 is reported through the liner check, and bill 2 has a liner but no
        ' carrier.
        Assert.Equal("费用分摊失败，请指定运单线路！", o.ErrorMessage)
        Assert.False(o.ShareCarBillFee(2))
        Assert.Equal("费用分摊失败，请指定运单物流商信息！", o.ErrorMessage)
        Assert.False(o.ShareCarBillFee(1))
        ' Bill 1 passes those checks but has no trans bills to share over.
        Assert.Equal("费用分摊失败，运单下无货物明细！不可分摊费用信息", o.ErrorMessage)
        ' 200 kg lies past the template's 0-100 bracket.
        Exec(objSvc, "Update TrkCarBill Set CarTotalWT=200")
        Assert.False(o.ShareCarBillFee(1))
        Assert.Equal("费用分摊失败，未找到对应的费用模板！", o.ErrorMessage)

        Assert.False(o.CarBillChangeConfirmFlag(0, "运费", "Carrier", 1))
        Assert.Equal("费用取消确定 ，请确定运单ID！", o.ErrorMessage)
        Assert.False(o.CarBillChangeConfirmFlag(1, "运费", "Nobody", 0))
        Assert.Equal("费用确定 未查询到费用对象信息，请联系系统管理员！", o.ErrorMessage)
        Assert.False(o.CarBillChangeConfirmFlag(1, "Other", "Carrier", 0))
        Assert.Equal("费用确定 未查询到费用名称信息，请联系系统管理员！", o.ErrorMessage)
        Assert.False(o.CarBillChangeConfirmFlag(2, "运费", "Carrier", 0))
        ' Bill 2 has no fee of its own, since the fees of accounts 2 and 3 carry bill 0.
        Assert.Equal("费用确定 未查询到费用信息！", o.ErrorMessage)
        Assert.False(o.CarBillChangeConfirmFlag(1, "运费", "Carrier", 1))
        ' Account 1, the fee of bill 1, is already confirmed, so confirming it again is refused.
        Assert.Equal("费用取消确定 费用信息已确认。无法重复确认！", o.ErrorMessage)

        Assert.False(o.UnlockCarBillFee(0, 1))
        Assert.Equal("运单ID异常，请刷新页面！", o.ErrorMessage)
        Assert.False(o.UnlockCarBillFee(1, 0))
        Assert.Equal("账单ID异常，请刷新页面！", o.ErrorMessage)
        Assert.False(o.UnlockCarBillFee(1, 9))
        Assert.Equal("未查询到账单信息！", o.ErrorMessage)
        ' Accounts 1 and 2 are alike; account 3 matches no car-bill fee: its own fee still goes.
        Assert.False(o.UnlockCarBillFee(1, 2))
        Assert.Equal("账单存在重复数据，请联系管理员！", o.ErrorMessage)
        Assert.False(o.UnlockCarBillFee(1, 3))
        Assert.Equal("未查询到订单账单信息！", o.ErrorMessage)
        ' Account 2 matches account 1 in order, maker, object and type, so it counts as a
        ' duplicate. Account 3 matches no car-bill fee and is refused, yet its account is gone,
        ' leaving 1 and 2.
        Assert.Equal("1,2", Str(objSvc, "Select group_concat(AccountID) From SvcAccount"))
        ' The change of the order's fee on account 2 fails in the database.
        Exec(objSvc, "Update SvcAccount Set ConfirmFlag=1;Create Trigger NoChange Before Update On SvcAccount When old.AccountID=2 Begin Select Raise(Abort,'locked'); End")
        Assert.False(o.CarBillChangeConfirmFlag(1, "运费", "Carrier", 0))
        ' The trigger aborts any update of account 2, so unconfirming bill 1's fee fails once it
        ' reaches that account, and the error names its ID.
        Assert.Contains("ID 2,", o.ErrorMessage)
    End Sub
End Class
