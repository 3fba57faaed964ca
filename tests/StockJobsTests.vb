Imports Fennoza.AWSysBase

''' <summary>Jobs S1-S11: stock, cargo items and pallets, run as a caller runs them.</summary>
Public Class StockJobsTests
    ''' <summary>
    ''' A fresh database: customer wait-pick site WP and wait-delivery site WD, sites S1 and S2,
    ''' order 1 (sub-department S9) with cargo item 1 (C1, 10 pieces, 500 kg, 2 m3, 10 packages).
    ''' </summary>
    Private Shared Function Db() As SysServer
        ' Each test builds its own server through this function, so rows written by one test are
        ' not seen by another.
        Dim s = NewServer()
        ' Cargo item 1 works out to 50 kg and 0.2 m3 a piece (500/10 and 2/10), the same rates
        ' Item and Dtl use, so hand-built stock rows agree with the cargo figures. ParaID 26001 is
        ' deleted in ConversionAndStockOutRefusals to reach the refusal about the wait-delivery
        ' setting.
        Exec(s, "Insert Into SysSystemValue (ParaID,ParaValue) Values (26000,'WP'),(26001,'WD');" &
            "Insert Into MTSite (SiteNo,SiteNameC) Values ('S1','Site1'),('S2','Site2');" &
            "Insert Into SvcOrderBill (OrderBillID,SubDepNo) Values (1,'S9');" &
            "Insert Into TrkCargoItem (TrkCargoItemID,OrderBillID,TrkCargoNo,TrkCargoName,CargoItemQty,CargoItemWT,CargoItemVol,CargoItemPkgQty) Values (1,1,'C1','Box',10,500,2,10)")
        Return s
    End Function

    ''' <summary>
    ''' The New constraint lets one helper build any cargo business class. The assert fails the test
    ''' at once if SetService refuses the server, so no later call runs against an unbound object.
    ''' </summary>
    Private Shared Function Make(Of T As {SysBaseCargo, New})(s As SysServer) As T
        Dim o As New T
        Assert.True(o.SetService(s))
        Return o
    End Function

    ''' <summary>Every row of a query, fields joined by "|", rows by ";".</summary>
    Private Shared Function Rows(s As SysServer, strSQL As String) As String
        ' The loop is forward-only: each pass reads the current row, then MoveNext. Without
        ' MoveNext it would never reach EOF.
        Dim rs = s.DB_ExecSelectSQL(strSQL)
        Dim oRows As New List(Of String)
        While Not rs.EOF
            ' Convert.ToString turns a DBNull field into an empty string, so a null column shows
            ' as nothing between bars instead of throwing.
            oRows.Add(String.Join("|", Enumerable.Range(0, rs.Fields.Count).Select(Function(i) Convert.ToString(rs.Fields(i).Value))))
            rs.MoveNext()
        End While
        ' No rows gives an empty string, which is why tests that expect none query Count(*) and
        ' compare against "0".
        Return String.Join(";", oRows)
    End Function

    Private Shared Function Ins(s As SysServer, strSQL As String) As Integer
        Exec(s, strSQL)
        Return CInt(Scalar(s, "Select @@IDENTITY"))
    End Function

    ''' <summary>
    ''' A refusal check: the call must return False and leave exactly strMsg in ErrorMessage.
    ''' </summary>
    Private Shared Sub No(bOk As Boolean, o As SysBaseCargo, strMsg As String)
        Assert.False(bOk)
        Assert.Equal(strMsg, o.ErrorMessage)
    End Sub

    ''' <summary>
    ''' The newest log note, picked by the highest TrkLogTMSID.
    ''' </summary>
    Private Shared Function LastLog(s As SysServer) As String
        Return Rows(s, "Select LogNote From TrkLogTMS Order By TrkLogTMSID Desc Limit 1")
    End Function

    ''' <summary>
    ''' A stock item of lCargo at strSite under type lType (the order's stock slot made when
    ''' missing): dIn in, dOut out, 50 kg and 0.2 m3 a piece; the stock slot's totals grow with it.
    ''' </summary>
    Private Shared Function Item(s As SysServer, strSite As String, lCargo As Integer, dIn As Double, Optional dOut As Double = 0, Optional lType As Integer = 0, Optional lOrder As Integer = 1) As Integer
        ' A missing slot comes back as 0 here, and the next line takes 0 to mean one must be
        ' inserted for this order and site.
        Dim lStock = CInt(s.SB_MyVal(Scalar(s, "Select TrkStockID From TrkStock Where OrderBillID=" & lOrder & " And StockSiteNo='" & strSite & "'")))
        If lStock = 0 Then lStock = Ins(s, "Insert Into TrkStock (OrderBillID,StockSiteNo) Values (" & lOrder & ",'" & strSite & "')")
        ' The slot's totals grow by the same in and out amounts as the item. This keeps StockInQty
        ' and StockOutQty equal to the sum over the slot's items, which S3 and S8 check.
        Exec(s, "Update TrkStock Set StockInQty=StockInQty+" & dIn & ",StockOutQty=StockOutQty+" & dOut & " Where TrkStockID=" & lStock)
        ' In-weight and in-volume are dIn times 50 and 0.2: 10 pieces give 500 and 2, 4 pieces
        ' give 200 and 0.8. No out weight or volume is written.
        Return Ins(s, "Insert Into TrkStockItem (TrkStockID,TrkCargoItemID,StockItemStkType,StockItemInQty,StockItemInWT,StockItemInVol,StockItemOutQty) Values (" &
            lStock & "," & lCargo & "," & lType & "," & dIn & "," & dIn * 50 & "," & dIn * 0.2 & "," & dOut & ")")
    End Function

    ''' <summary>A detail of a stock item, of its type: in (0) or out (1), 50 kg and 0.2 m3 a piece.</summary>
    Private Shared Function Dtl(s As SysServer, lItem As Integer, dQty As Double, Optional lInOut As Integer = 0, Optional lTransItem As Integer = -1, Optional lFrom As Integer = -1, Optional lCvt As Integer = 0) As Integer
        ' Insert…Select copies slot, item, cargo and stock type (StockDtlType from
        ' StockItemStkType) from the item row, so the detail matches its item. Unlike Item, it
        ' adds nothing to the item's or slot's totals. A -1 trans item or source detail means
        ' none, as the -1 in FromStockDetailID assertions show.
        Return Ins(s, "Insert Into TrkStockDetail (TrkStockID,TrkStockItemID,TrkCargoItemID,TrkTransItemID,FromStockDetailID,StockDtlInOutType,StockDtlType,StockCvtFlag,StockDtlQty,StockDtlWT,StockDtlVol) " &
            "Select TrkStockID,TrkStockItemID,TrkCargoItemID," & lTransItem & "," & lFrom & "," & lInOut & ",StockItemStkType," & lCvt & "," & dQty & "," & dQty * 50 & "," & dQty * 0.2 & " From TrkStockItem Where TrkStockItemID=" & lItem)
    End Function

    ''' <summary>A stock item holding dQty with its one in-detail.</summary>
    Private Shared Function Held(s As SysServer, strSite As String, lCargo As Integer, dQty As Double, Optional lTransItem As Integer = -1, Optional lOrder As Integer = 1) As Integer
        ' Item records the quantity on the item and its slot; the in-detail added next carries the
        ' same quantity.
        Dim lItem = Item(s, strSite, lCargo, dQty, 0, 0, lOrder)
        ' A trans item other than -1 makes this in-detail look like an arrival stock-in. With -1
        ' it counts as self-delivery, as the cancel tests rely on.
        Dtl(s, lItem, dQty, 0, lTransItem)
        Return lItem
    End Function

    ''' <summary>
    ''' Cargo 1 stowed from stock PRE onto car bill 1: trans bill 1, trans item 1 (10 pieces, 500 kg,
    ''' 2 m3, dArri arrived) and the out-detail that ties them.
    ''' </summary>
    Private Shared Sub Stowed(s As SysServer, Optional dArri As Double = 0)
        ' PRE takes 10 in and 10 out, so nothing is on hand there once the cargo is on the car.
        Dim lPre = Item(s, "PRE", 1, 10, 10)
        Exec(s, "Insert Into TrkCarBill (TrkCarBillID) Values (1);Insert Into TrkTransBill (TrkTransBillID,OrderBillID,TrkCarBillID) Values (1,1,1);" &
            "Insert Into TrkTransItem (TrkTransItemID,TrkTransBillID,TrkCargoItemID,TransItemQty,TransItemWT,TransItemVol,TransArriQty) Values (1,1,1,10,500,2," & dArri & ")")
        ' An out-detail (type 1) of all 10 pieces from PRE, linked to trans item 1.
        Dtl(s, lPre, 10, 1, 1)
    End Sub

    ''' <summary>
    ''' Callers append a quoted site number. Each row reads qty|wt|vol|source detail, with -1
    ''' meaning the in-detail has no source.
    ''' </summary>
    Private Const IN_DTL As String = "Select StockDtlQty,StockDtlWT,StockDtlVol,FromStockDetailID From TrkStockDetail,TrkStock Where TrkStockDetail.TrkStockID=TrkStock.TrkStockID And StockDtlInOutType=0 And StockSiteNo="
    ''' <summary>
    ''' Callers append an item ID or a subquery that yields one.
    ''' </summary>
    Private Const ITEM_ROW As String = "Select StockItemInQty,StockItemInWT,StockItemOutQty From TrkStockItem Where TrkStockItemID="

    <Fact>
    Public Sub S1_StockSaveAndDelete()
        Dim s = Db()
        Dim o = Make(Of TrkStock)(s)
        o.OrderBillID = 1
        o.StockSiteNo = "S1"
        ' The first save assigns StockFlowNo; the second save after changing StockSiteType updates
        ' the same row and keeps that number.
        Assert.True(o.SaveToDB(), o.ErrorMessage)
        Assert.Equal("1303000001", o.StockFlowNo)
        o.StockSiteType = 11
        Assert.True(o.SaveToDB(), o.ErrorMessage)
        Assert.Equal("S1|11|1303000001", Rows(s, "Select StockSiteNo,StockSiteType,StockFlowNo From TrkStock Where TrkStockID=" & o.TrkStockID))

        Dim d = Make(Of TrkStock)(s)
        Dim lWD = Ins(s, "Insert Into TrkStock (OrderBillID,StockSiteNo) Values (1,'WD')")
        ' The slot at the wait-delivery site is refused as a built-in site.
        No(d.Delete(lWD), d, "系统内置站点，不可删除!")
        ' The S2 item has 0 in and 0 out, yet its mere existence blocks deleting its slot.
        Dim lS2 = CInt(Scalar(s, "Select TrkStockID From TrkStockItem Where TrkStockItemID=" & Item(s, "S2", 1, 0)))
        No(d.Delete(lS2), d, "站点下有出入库，不可删除!")
        Assert.True(d.Delete(o.TrkStockID), d.ErrorMessage)
        ' Only the S1 slot went; WD and S2 remain, in ID order.
        Assert.Equal("WD;S2", Rows(s, "Select StockSiteNo From TrkStock Order By TrkStockID"))
    End Sub

    <Fact>
    Public Sub S2_SelfDeliveryStockIn()
        Dim s = Db()
        ' Cargo item 2 belongs to order 2, so the order-1 stock-in below leaves its wait-pick item
        ' alone.
        Exec(s, "Insert Into TrkCargoItem (TrkCargoItemID,OrderBillID,CargoItemQty,CargoItemWT,CargoItemVol) Values (2,2,10,500,2)")
        Dim lWP1 = Held(s, "WP", 1, 10)
        ' The skipped argument keeps trans item -1; the last one puts this stock under order 2.
        Dim lWP2 = Held(s, "WP", 2, 10, , 2)
        Dim o = Make(Of TrkStock)(s)

        ' The whole order: out of the wait-pick site with the cargo's figures, into S1 with that
        ' out-detail as its source.
        Assert.True(o.MakeStkInOrderBillSeft("S1", 0, 1), o.ErrorMessage)
        ' The wait-pick item now shows all 10 pieces out.
        Assert.Equal("10|500|10", Rows(s, ITEM_ROW & lWP1))
        Dim lOut = CInt(Scalar(s, "Select TrkStockDetailID From TrkStockDetail Where StockDtlInOutType=1 And TrkStockItemID=" & lWP1))
        ' The S1 in-detail takes 500 kg and 2 m3 from the cargo, and its source is the out-detail
        ' just made at the wait-pick site.
        Assert.Equal("10|500|2|" & lOut, Rows(s, IN_DTL & "'S1'"))
        ' The stock-in also sets the cargo item's CargoItemGetQty to the 10 pieces taken in.
        Assert.Equal("10", Rows(s, "Select CargoItemGetQty From TrkCargoItem Where TrkCargoItemID=1"))
        Assert.Equal("客户自送入库，入库站点S1", LastLog(s))

        ' One item, 4 pieces under type 1 at S2: weight and volume shared from the stock item.
        Assert.True(o.MakeStkInStockItemSeft(lWP2, 4, -1, -1, "S2", 1), o.ErrorMessage)
        Assert.Equal("4|200|0|1", Rows(s, "Select StockItemInQty,StockItemInWT,StockItemOutQty,StockItemStkType From TrkStockItem,TrkStock Where TrkStockItem.TrkStockID=TrkStock.TrkStockID And StockSiteNo='S2'"))
        ' The source item keeps 10 in and now shows 4 out.
        Assert.Equal("10|500|4", Rows(s, ITEM_ROW & lWP2))

        ' Refused once anything was picked up, and only from the wait-pick site.
        No(o.MakeStkInOrderBillSeft("S1", 0, 2), o, "已经有提货，不可操作!")
        ' The highest item ID is the S2 item just made, which is not at the wait-pick site.
        No(o.MakeStkInStockItemSeft(CInt(Scalar(s, "Select Max(TrkStockItemID) From TrkStockItem")), 1, -1, -1, "S1", 0), o, "来源站点必须是客户待提仓!")
    End Sub

    <Fact>
    Public Sub S3_StockInCargoItem()
        Dim s = Db()
        Dim o = Make(Of TrkStock)(s)
        ' A quantity of -1 stocks in whatever is left: after 4 pieces the rest is 6, i.e. 300 kg
        ' and 1.2 m3 at 50 and 0.2 a piece.
        Assert.True(o.SubMakeStkInCargoItem("S1", 0, 1, 4, -1, -1, -1), o.ErrorMessage)
        Assert.True(o.SubMakeStkInCargoItem("S1", 0, 1, -1, -1, -1, -1), o.ErrorMessage)
        Assert.Equal("4|200|0.8|-1;6|300|1.2|-1", Rows(s, IN_DTL & "'S1'"))
        ' Both stock-ins land on one item at S1, the first item of this fresh database, with 10
        ' in.
        Assert.Equal("10|500|0", Rows(s, ITEM_ROW & "1"))
        ' One slot holds 10 in, 0 out and site type 0.
        Assert.Equal("10|0|0", Rows(s, "Select StockInQty,StockOutQty,StockSiteType From TrkStock"))
        ' The refusals are checked in this order: 11 exceeds the cargo's 10 pieces, 1 exceeds the
        ' 0 still open, and -1 is refused once stock-in is complete.
        No(o.SubMakeStkInCargoItem("S1", 0, 1, 11, -1, -1, -1), o, "入库数量不能大于货物数量！")
        No(o.SubMakeStkInCargoItem("S1", 0, 1, 1, -1, -1, -1), o, "数量超出可入库数量！")
        No(o.SubMakeStkInCargoItem("S1", 0, 1, -1, -1, -1, -1), o, "入库已完成，不可操作！")
    End Sub

    <Fact>
    Public Sub S4_ArrivalStockIn()
        Dim s = Db()
        Stowed(s)
        Dim o = Make(Of TrkStock)(s)
        ' 4 pieces of the trans item with 1 bad (50 kg), then the car bill's remainder at S1.
        Assert.True(o.MakeStkInTransItem("S1", 0, 1, 4, -1, -1, 1, 50, 0), o.ErrorMessage)
        ' The car bill's stock-in takes the 6 pieces still in transit, so both calls together land
        ' all 10 at S1.
        Assert.True(o.MakeStkInCarBill("S1", 0, 1, 0), o.ErrorMessage)
        Assert.Equal("4|200|0.8|-1;6|300|1.2|-1", Rows(s, IN_DTL & "'S1'"))
        ' After both calls, arrived figures equal the transported ones, and the bad piece is
        ' recorded on the trans item.
        Assert.Equal("10|500|2|10|500|2|1|50", Rows(s, "Select TransItemQty,TransItemWT,TransItemVol,TransArriQty,TransArriWT,TransArriVol,TransItemBadQty,TransItemBadWT From TrkTransItem"))
        ' TansBillBadQty is the trans bill's bad-quantity column; the bill sums its items.
        Assert.Equal("10|10|1", Rows(s, "Select TransBillQty,TransBillArriQty,TansBillBadQty From TrkTransBill"))
        Assert.Equal("10|1|0", Rows(s, "Select StockItemInQty,StockItemBadInQty,StockSiteType From TrkStockItem,TrkStock Where TrkStockItem.TrkStockID=TrkStock.TrkStockID And StockSiteNo='S1'"))
        Assert.Equal("1|50", Rows(s, "Select CargoItemBadQty,CargoItemBadWT From TrkCargoItem"))
        ' The arrival log names the site by MTSite's name, Site1. The self-delivery log in S2 uses
        ' the site number instead.
        Assert.Equal("运单货物到达入库，入库站点Site1", LastLog(s))
        ' Nothing is left in transit on the bill, so a further unload is refused.
        No(o.MakeStkInTransBill("S1", 0, 1), o, "订单都已经卸车!")
    End Sub

    <Fact>
    Public Sub S5_ArrivalStockInCancel()
        Dim s = Db()
        ' Trans item 1 starts with all 10 arrived, giving the cancel something to undo.
        Stowed(s, 10)
        Dim o = Make(Of TrkStock)(s)
        ' An arrival at S1: the in-detail carries trans item 1.
        Dim lS1 = Held(s, "S1", 1, 10, 1)
        Assert.True(o.MakeStkInTransItemCancel(1), o.ErrorMessage)
        Assert.Equal("0|0|0", Rows(s, ITEM_ROW & lS1))
        ' Cancelling zeroes the arrived quantity; the transported 10 stay.
        Assert.Equal("0|10", Rows(s, "Select TransArriQty,TransItemQty From TrkTransItem"))

        ' The first cancel reset TransArriQty, so the arrival is restored before the trans-bill
        ' cancel is tried.
        Exec(s, "Update TrkTransItem Set TransArriQty=10")
        lS1 = Held(s, "S1", 1, 10, 1)
        Assert.True(o.MakeStkInTransBillCancel(1), o.ErrorMessage)
        Assert.Equal("0|0|0", Rows(s, ITEM_ROW & lS1))
        Assert.Equal("0|10", Rows(s, "Select TransBillArriQty,TransBillQty From TrkTransBill"))
        Assert.Equal("订单取消到达入库,件=10 重=500 体=2", LastLog(s))

        ' Refused after goods went out, or when unloaded at several sites; nothing is deleted.
        Exec(s, "Update TrkTransItem Set TransArriQty=10")
        lS1 = Held(s, "S1", 1, 10, 1)
        ' Three pieces out of the S1 item block both cancels.
        Exec(s, "Update TrkStockItem Set StockItemOutQty=3 Where TrkStockItemID=" & lS1)
        No(o.MakeStkInTransBillCancel(1), o, "订单货物已有出库，不可操作！")
        No(o.MakeStkInTransItemCancel(1), o, "货物已有出库，不可操作！")
        Exec(s, "Update TrkStockItem Set StockItemOutQty=0 Where TrkStockItemID=" & lS1)
        ' A second unload site for the same trans item gives another pair of refusals.
        Held(s, "S2", 1, 5, 1)
        No(o.MakeStkInTransBillCancel(1), o, "订单在多个站点卸货，请从明细进行操作！")
        No(o.MakeStkInTransItemCancel(1), o, "货物在多个站点卸货，请从明细进行操作！")
        ' Only the last S1 and S2 in-details remain: the two successful cancels removed theirs,
        ' and the refused calls removed nothing.
        Assert.Equal("2", Rows(s, "Select Count(*) From TrkStockDetail Where StockDtlInOutType=0"))
    End Sub

    <Fact>
    Public Sub S6_StockTypeConversion()
        Dim s = Db()
        Dim lItem = Held(s, "S1", 1, 10)
        Dim o = Make(Of TrkStock)(s)
        ' Success comes back as the integer -1, VB's True. Refusals later go through CBool, so a
        ' refusal reads as False.
        Assert.Equal(-1, o.MakeStkChgStockItem(lItem, 1, 4, -1, -1))
        Dim lOut = CInt(Scalar(s, "Select TrkStockDetailID From TrkStockDetail Where StockDtlInOutType=1"))
        ' The conversion writes a pair flagged StockCvtFlag 1: an out-detail of type 0, and an
        ' in-detail of type 1 whose source is that out-detail. Both carry 4 pieces and 200 kg.
        Assert.Equal("1|0|1|4|200|-1;0|1|1|4|200|" & lOut, Rows(s, "Select StockDtlInOutType,StockDtlType,StockCvtFlag,StockDtlQty,StockDtlWT,FromStockDetailID From TrkStockDetail Where StockCvtFlag=1 Order By TrkStockDetailID"))
        ' The old item keeps its 10 in with 4 out; a new type-1 item holds the 4.
        Assert.Equal("10|500|4", Rows(s, ITEM_ROW & lItem))
        Assert.Equal("4|200|0", Rows(s, ITEM_ROW & "(Select TrkStockItemID From TrkStockItem Where StockItemStkType=1)"))
        Assert.Equal("转换仓库类型，从0到1 件=4 重=200 体=0.8(TrkStockItemID=" & lItem & ")", LastLog(s))
    End Sub

    <Fact>
    Public Sub S7_StockOut()
        Dim s = Db()
        Exec(s, "Insert Into TrkCargoItem (TrkCargoItemID,OrderBillID,CargoItemQty,CargoItemWT,CargoItemVol) Values (2,2,10,500,2)")
        ' Cargo 2 sits at S2 under order 2, so order 1's stock-out leaves it alone.
        Dim lS1 = Held(s, "S1", 1, 10)
        Dim lS2 = Held(s, "S2", 2, 10, , 2)
        Dim o = Make(Of TrkStock)(s)

        ' The whole of order 1 leaves S1 and lands at the wait-delivery site.
        Assert.True(o.MakeStkOutOrderBillSeft(1, "S1"), o.ErrorMessage)
        Assert.Equal("10|500|10", Rows(s, ITEM_ROW & lS1))
        Dim lOut = CInt(Scalar(s, "Select TrkStockDetailID From TrkStockDetail Where StockDtlInOutType=1 And TrkStockItemID=" & lS1))
        ' The WD in-detail has the cargo's figures, and its source is the S1 out-detail.
        Assert.Equal("10|500|2|" & lOut, Rows(s, IN_DTL & "'WD'"))
        ' The stock-out writes two notes, the per-cargo one first.
        Assert.Equal("货物自提,件=10 重=500 体=2;整单自提，操作站点S1", Rows(s, "Select LogNote From TrkLogTMS Order By TrkLogTMSID"))

        ' Four of the 10 pieces leave the S2 item; weight and volume follow at 50 and 0.2 a piece.
        Assert.True(o.MakeStkOutStockItemSeft(lS2, 4, -1, -1), o.ErrorMessage)
        Assert.Equal("10|500|4", Rows(s, ITEM_ROW & lS2))
        ' Order 2 gets its own WD slot, separate from order 1's.
        Assert.Equal("4|200|0.8|2", Rows(s, "Select StockDtlQty,StockDtlWT,StockDtlVol,OrderBillID From TrkStockDetail,TrkStock Where TrkStockDetail.TrkStockID=TrkStock.TrkStockID And StockDtlInOutType=0 And StockSiteNo='WD' And OrderBillID=2"))

        ' A new stock slot at the order's sub-department, found again by site.
        Dim lStock = o.SubMakeTrkStock(1, "", 13)
        Assert.Equal("S9", o.StockSiteNo)
        Assert.Equal("1|S9|13", Rows(s, "Select OrderBillID,StockSiteNo,StockSiteType From TrkStock Where TrkStockID=" & lStock))
        ' Asking again with S9 returns the same slot ID rather than adding a row.
        Assert.Equal(lStock, o.SubMakeTrkStock(1, "S9", 0))
    End Sub

    <Fact>
    Public Sub S8_StockInCancel()
        Dim s = Db()
        Dim o = Make(Of TrkStock)(s)
        ' A self-delivered stock-in, cancelled by its stock slot.
        Dim lItem = Held(s, "S1", 1, 10)
        ' The fresh database has only the one slot made by Held.
        Assert.True(o.MakeStkInStockCancel(CInt(Scalar(s, "Select TrkStockID From TrkStock"))), o.ErrorMessage)
        ' The item, its slot totals and the log are all reset by the cancel.
        Assert.Equal("0|0|0", Rows(s, ITEM_ROW & lItem))
        Assert.Equal("0|0", Rows(s, "Select StockInQty,StockOutQty From TrkStock"))
        Assert.Equal("自送/自提货物入库取消,件=10 重=500 体=2", LastLog(s))

        ' A conversion of 4 pieces to type 1, undone on both sides.
        Dim lOld = Held(s, "S2", 1, 10)
        ' A hand-made conversion of 4 pieces: the old item shows 4 out, its out-detail is flagged,
        ' and a new type-1 item holds 4.
        Exec(s, "Update TrkStockItem Set StockItemOutQty=4 Where TrkStockItemID=" & lOld)
        Dim lOut = Dtl(s, lOld, 4, 1, , , 1)
        Dim lNew = Item(s, "S2", 1, 4, 0, 1)
        ' The cancel is handed the new item's flagged in-detail, whose source is lOut.
        Assert.True(o.SubMakeStkInStockDetailSeftCancel(Dtl(s, lNew, 4, 0, , lOut, 1)), o.ErrorMessage)
        Assert.Equal("10|500|0", Rows(s, ITEM_ROW & lOld))
        Assert.Equal("0|0|0", Rows(s, ITEM_ROW & lNew))
        ' Both flagged details are gone, and each item's figures are restored.
        Assert.Equal("0", Rows(s, "Select Count(*) From TrkStockDetail Where StockCvtFlag=1"))

        ' An arrival is handed to the cancel by its trans bill.
        Stowed(s, 10)
        lItem = Held(s, "S1", 1, 10, 1)
        Assert.True(o.MakeStkInStockCancel(CInt(Scalar(s, "Select TrkStockID From TrkStockItem Where TrkStockItemID=" & lItem))), o.ErrorMessage)
        ' The slot cancel resets the trans item's arrived quantity, as the trans-bill cancel does
        ' in S5.
        Assert.Equal("0|10", Rows(s, "Select TransArriQty,TransItemQty From TrkTransItem"))
    End Sub

    <Fact>
    Public Sub S9_StockTotals()
        Dim s = Db()
        ' A wait-pick slot of type 11 with no totals yet.
        Dim lStock = Ins(s, "Insert Into TrkStock (OrderBillID,StockSiteNo,StockSiteType) Values (1,'WP',11)")
        Dim it = Make(Of TrkStockItem)(s)
        ' The missing fields are reported one at a time, TrkStockID first.
        No(it.SaveToDB(), it, "TrkStockID不能为空!")
        it.TrkStockID = lStock
        No(it.SaveToDB(), it, "TrkCargoItemID不能为空!")
        it.TrkCargoItemID = 1
        Assert.True(it.SaveToDB(), it.ErrorMessage)

        Dim dIn = Make(Of TrkStockDetail)(s)
        Dim dOut = Make(Of TrkStockDetail)(s)
        For Each d In {dIn, dOut}
            d.TrkStockID = lStock
            d.TrkStockItemID = it.TrkStockItemID
            d.TrkCargoItemID = 1
        Next
        dIn.StockDtlQty = 10
        dIn.StockDtlWT = 500
        dIn.StockDtlBadQty = 2
        ' The item was saved empty, so the figures checked below come only from saving the two
        ' details.
        Assert.True(dIn.SaveToDB(), dIn.ErrorMessage)
        dOut.StockDtlInOutType = 1
        dOut.StockDtlQty = 3
        Assert.True(dOut.SaveToDB(), dOut.ErrorMessage)
        Const strTotals As String = "Select StockItemInQty,StockItemInWT,StockItemOutQty,StockItemBadInQty,StockInQty,StockOutQty,CargoItemGetQty,CargoItemOverQty,CargoItemBadQty " &
            "From TrkStockItem,TrkStock,TrkCargoItem Where TrkStockItem.TrkStockID=TrkStock.TrkStockID And TrkStockItem.TrkCargoItemID=TrkCargoItem.TrkCargoItemID"
        ' The in-detail's 10 pieces, 500 kg and 2 bad pieces and the out-detail's 3 appear at
        ' item, slot and cargo level.
        Assert.Equal("10|500|3|2|10|3|3|10|2", Rows(s, strTotals))
        ' Deleting the out-detail takes the 3 back off at all three levels, while the in-side
        ' figures stay.
        Assert.True(dOut.Delete(dOut.TrkStockDetailID), dOut.ErrorMessage)
        Assert.Equal("10|500|0|2|10|0|0|10|2", Rows(s, strTotals))
    End Sub

    <Fact>
    Public Sub S10_CargoItemCorrections()
        Dim s = Db()
        Dim c = Make(Of TrkCargoItem)(s)
        Held(s, "S1", 1, 10)
        ' DeleteStock removes the details and items and zeroes StockInQty. The slot row itself
        ' stays, so the query still returns one row.
        Assert.True(c.DeleteStock(1))
        Assert.Equal("0|0|0", Rows(s, "Select (Select Count(*) From TrkStockDetail),(Select Count(*) From TrkStockItem),StockInQty From TrkStock"))

        ' A new count must match the 5 bar codes; the stock detail and the trans item follow.
        Dim lItem = Held(s, "S1", 1, 10)
        ' The five bar codes fix the count that MakeUpdateQty will accept.
        Exec(s, "Insert Into TrkTransBill (TrkTransBillID,OrderBillID) Values (1,1);Insert Into TrkTransItem (TrkTransBillID,TrkCargoItemID,TransItemQty,TransItemWT,TransItemVol) Values (1,1,10,500,2);" &
            "Insert Into TrkCargoBarCode (TrkCargoItemID) Values (1),(1),(1),(1),(1)")
        ' Six pieces against five bar codes is refused.
        No(c.MakeUpdateQty(1, 6, -1, -1), c, "数量和条码数量不一致!")
        ' The call gives weight 250 and volume -1, and the volume stays at 2.
        Assert.True(c.MakeUpdateQty(1, 5, 250, -1), c.ErrorMessage)
        Assert.Equal("5|250|2", Rows(s, "Select CargoItemQty,CargoItemWT,CargoItemVol From TrkCargoItem"))
        Assert.Equal("5|250|2", Rows(s, "Select StockDtlQty,StockDtlWT,StockDtlVol From TrkStockDetail"))
        ' The stock item takes the new count and weight, while its out quantity stays 0.
        Assert.Equal("5|250|0", Rows(s, ITEM_ROW & lItem))
        ' The trans item and its bill follow the new figures.
        Assert.Equal("5|250|2|5", Rows(s, "Select TransItemQty,TransItemWT,TransItemVol,TransBillQty From TrkTransItem,TrkTransBill Where TrkTransItem.TrkTransBillID=TrkTransBill.TrkTransBillID"))
        Assert.Equal("事后更新订单件重体,原来：件=10 重=500 体=2 更新为：件=5 重=250 体=2", LastLog(s))

        ' Split stock rows are refused.
        Exec(s, "Insert Into TrkCargoItem (TrkCargoItemID,OrderBillID,CargoItemQty) Values (2,1,10)")
        Dim lSplit = Item(s, "S2", 2, 10)
        Dtl(s, lSplit, 4)
        Dtl(s, lSplit, 6)
        ' Stock split across details refuses a count change.
        No(c.MakeUpdateQty(2, 8, -1, -1), c, "入库出库货物拆分，不可操作!")

        ' The log names what changed.
        Dim a = Make(Of TrkCargoItem)(s)
        Dim b = Make(Of TrkCargoItem)(s)
        a.LoadFromDB(1)
        b.LoadFromDB(1)
        ' With nothing different, the newest note is still the one MakeUpdateQty wrote.
        Assert.True(c.AddLog1(a, b))
        Assert.Equal("事后更新订单件重体,原来：件=10 重=500 体=2 更新为：件=5 重=250 体=2", LastLog(s))
        b.CargoItemQty = 7
        ' Changing only the count logs the old and new piece counts, 5 and 7.
        Assert.True(c.AddLog1(a, b))
        Assert.Equal("货物件数由5修改成了7,", LastLog(s))
        ' A line with no stock or trans rows yet is corrected alone.
        Exec(s, "Insert Into TrkCargoItem (TrkCargoItemID,OrderBillID,CargoItemQty) Values (3,1,10)")
        Assert.True(c.MakeUpdateQty(3, 8, -1, -1), c.ErrorMessage)
        Assert.Equal("8", Rows(s, "Select CargoItemQty From TrkCargoItem Where TrkCargoItemID=3"))
    End Sub

    <Fact>
    Public Sub S11_Pallets()
        Dim s = Db()
        ' MTMaterial supplies the cargo names the pallet shows.
        Exec(s, "Insert Into MTMaterial (MaterialNo,MaterialNameC) Values ('C1','Widget'),('C2','Gadget');" &
            "Insert Into TrkCargoItem (TrkCargoItemID,OrderBillID,TrkCargoNo,CargoItemQty,CargoItemPkgQty) Values (2,1,'C2',100,10)")
        Dim p = Make(Of TrkPallet)(s)
        ' -1 asks for a new pallet holding 25 pieces of cargo item 2, with bar code B1 and
        ' location L1.
        Assert.True(p.MakePallet(-1, 2, "B1", 25, "L1"), p.ErrorMessage)
        Dim lPallet = CInt(Scalar(s, "Select TrkPalletID From TrkPallet"))
        ' Cargo numbers and names are each stored after two spaces.
        Assert.Equal("1|1005000001|B1|L1|25|  C2|  Gadget", Rows(s, "Select OrderBillID,PalletFlowCode,PalletBarCode,LocationNo,PalletPcsQty,PalletCargoNos,PalletCargoNames From TrkPallet"))
        ' Cargo item 2 has 10 packages over 100 pieces, so 25 pieces is 2.5 packages, rounded up
        ' to 3.
        Assert.Equal("25|3", Rows(s, "Select PalletDtlQty,PalletDtlPkgQty From TrkPalletDtl"))
        ' The same detail grows; packages are rounded up once over the whole.
        Assert.True(p.MakePallet(lPallet, 2, "", 25, ""), p.ErrorMessage)
        Assert.Equal("50|5", Rows(s, "Select PalletDtlQty,PalletDtlPkgQty From TrkPalletDtl"))
        ' Only 50 of the 100 pieces are still off the pallet, so 51 is refused; the message lists
        ' the three figures.
        No(p.MakePallet(lPallet, 2, "", 51, ""), p, "装托件数不能大于此货物未装托件数!(InQty=100 PalletQty=50 Qty=51)")
        ' The filter passed in must start with " And". The result is the pallet pieces for cargo
        ' item 2.
        Assert.Equal(50D, p.SubTrkGetQtyPalletDtl(s, " And TrkCargoItemID=2"))

        ' A detail saved on its own refreshes the pallet; MakeTotal of a detail does it again.
        Dim d = Make(Of TrkPalletDtl)(s)
        d.TrkPalletID = lPallet
        d.TrkCargoItemID = 1
        d.PalletDtlQty = 4
        ' Saving the cargo-1 detail on its own updates the pallet: 50+4 = 54 pieces, with
        ' C1/Widget appended.
        Assert.True(d.SaveToDB(), d.ErrorMessage)
        Assert.Equal("54|  C2  C1|  Gadget  Widget", Rows(s, "Select PalletPcsQty,PalletCargoNos,PalletCargoNames From TrkPallet"))
        ' A direct SQL update leaves the pallet total at 54 until MakeTotal recomputes it from the
        ' details, giving 56.
        Exec(s, "Update TrkPalletDtl Set PalletDtlQty=6 Where TrkCargoItemID=1")
        d.MakeTotal(CInt(Scalar(s, "Select TrkPalletDtlID From TrkPalletDtl Where TrkCargoItemID=1")))
        Assert.Equal("56", Rows(s, "Select PalletPcsQty From TrkPallet"))
    End Sub

    <Fact>
    Public Sub StockInRefusalsAndBlankSites()
        Dim s = Db()
        Dim o = Make(Of TrkStock)(s)
        ' Sites are checked before any stock lookup. S1 passes those checks but fails because the
        ' wait-pick site holds nothing for order 1.
        No(o.MakeStkInOrderBillSeft("WP", 0, 1), o, "站点不能是客户待提仓!")
        No(o.MakeStkInOrderBillSeft("WD", 0, 1), o, "站点不能是客户待送仓!")
        No(o.MakeStkInOrderBillSeft("", 0, 1), o, "站点不能为空！")
        No(o.MakeStkInOrderBillSeft("S1", 0, 1), o, "未检索到货物信息！")
        ' Item 99 does not exist.
        No(o.MakeStkInStockItemSeft(99, 1, -1, -1, "S1", 0), o, "数据错误!")
        No(o.SubMakeStkInCargoItem("S1", 0, 1, 0, -1, -1, -1), o, "入库数量错误！")
        No(o.SubMakeStkInCargoItem("", 0, 1, 1, -1, -1, -1), o, "站点不能为空！")
        No(o.SubMakeStkInCargoItem("S1", 0, 99, 1, -1, -1, -1), o, "装载CargoItem数据错误!")
        No(o.MakeStkInCarBill("", 0, 1, 0), o, "站点不能为空！")
        No(o.MakeStkInCarBill("S1", 0, 99, 0), o, "装载TransItem数据错误!")
        No(o.MakeStkInTransBill("S1", 0, 99), o, "装载TransItem数据错误!")
        No(o.MakeStkInTransItem("S1", 0, 99, 1, -1, -1), o, "装载TransItem数据错误!")
        ' 8 of the 10 pieces arrived, leaving 2 in transit.
        Stowed(s, 8)
        No(o.MakeStkInTransItem("S1", 0, 1, 0, -1, -1), o, "入库数量错误！")
        No(o.MakeStkInTransItem("", 0, 1, 1, -1, -1), o, "站点不能为空！")
        ' 11 exceeds the 10 transported; 3 exceeds the 2 still in transit.
        No(o.MakeStkInTransItem("S1", 0, 1, 11, -1, -1), o, "入库数量不能大于运输数量！")
        No(o.MakeStkInTransItem("S1", 0, 1, 3, -1, -1), o, "入库数量不能大于在途数量！")

        ' A blank site is the default warehouse, or for a trans bill the order's sub-department.
        Exec(s, "Insert Into MTSite (SiteNo) Values ('S9')")
        ' For a trans bill a blank site becomes the sub-department S9. The 2 pieces in transit
        ' land there with 100 kg and 0.4 m3.
        Assert.True(o.MakeStkInTransBill("", 0, 1), o.ErrorMessage)
        Assert.Equal("2|100|0.4|-1", Rows(s, IN_DTL & "'S9'"))
        ' With the default warehouse set to S2, a blank site for a cargo item goes to S2.
        s.LG_SetParaStr(SysConst.LG_ParaIDConstants.LG_Para_DefaultWareHouseNo, "S2")
        Assert.True(o.SubMakeStkInCargoItem("", 0, 1, 1, -1, -1, -1), o.ErrorMessage)
        Assert.Equal("1|50|0.2|-1", Rows(s, IN_DTL & "'S2'"))
        ' With no sub-department and no default warehouse, a blank site is refused.
        Exec(s, "Update SvcOrderBill Set SubDepNo='';Update TrkTransItem Set TransArriQty=0")
        s.LG_SetParaStr(SysConst.LG_ParaIDConstants.LG_Para_DefaultWareHouseNo, "")
        No(o.MakeStkInTransBill("", 0, 1), o, "站点不能为空！")
        ' Without the order the trans item belongs to, the stock-in is refused.
        Exec(s, "Delete From SvcOrderBill")
        No(o.MakeStkInTransItem("S1", 0, 1, 1, -1, -1), o, "未找到对应订单，数据错误!")
    End Sub

    <Fact>
    Public Sub StockInCancelRefusals()
        Dim s = Db()
        Dim o = Make(Of TrkStock)(s)
        ' An ID of 0 is refused by each cancel before any lookup.
        No(o.MakeStkInTransBillCancel(0), o, "ID错误！")
        No(o.MakeStkInTransItemCancel(0), o, "ID错误！")
        No(o.MakeStkInStockCancel(0), o, "ID错误！")
        Stowed(s, 10)
        ' Only the PRE out-detail exists, so there is no stock-in to cancel. Slot 1 is PRE, with
        ' nothing on hand.
        No(o.MakeStkInTransBillCancel(1), o, "未入库，不可操作！")
        No(o.MakeStkInTransItemCancel(1), o, "未入库，不可操作！")
        No(o.MakeStkInStockCancel(1), o, "没有库存，不能取消！")
        ' Slot 2 is the wait-pick slot, which may not be cancelled.
        Held(s, "WP", 1, 10)
        No(o.MakeStkInStockCancel(2), o, "客户待提仓不能取消！")

        ' Stock slot 3 holds a self-delivery and an arrival, slot 4 arrivals of two trans bills,
        ' slot 5 an in-detail of 10 with 3 gone out.
        Held(s, "S1", 1, 10)
        ' A second S1 item whose in-detail carries trans item 1, an arrival beside the
        ' self-delivery.
        Dim lArri = Dtl(s, Item(s, "S1", 1, 10), 10, 0, 1)
        ' Trans bill 2 gives slot 4 arrivals from two bills.
        Exec(s, "Insert Into TrkTransBill (TrkTransBillID,OrderBillID) Values (2,1);Insert Into TrkTransItem (TrkTransItemID,TrkTransBillID,TrkCargoItemID) Values (2,2,1)")
        Held(s, "S2", 1, 5, 1)
        Held(s, "S2", 1, 5, 2)
        ' Slot 5 (S3) takes 10 in with 3 already out.
        Dim lShort = Item(s, "S3", 1, 10, 3)
        Dim lIn = Dtl(s, lShort, 10)
        No(o.MakeStkInStockCancel(3), o, "多种方式入库，请从明细取消入库！")
        No(o.MakeStkInStockCancel(4), o, "多个运单入库，请从运单取消入库！")
        No(o.MakeStkInStockCancel(5), o, "货物库存不足，不可操作！")
        No(o.SubMakeStkInStockDetailSeftCancel(99), o, "数据错误！")
        ' Detail 1 is the PRE out-detail.
        No(o.SubMakeStkInStockDetailSeftCancel(1), o, "必须是入库！")
        No(o.SubMakeStkInStockDetailSeftCancel(lArri), o, "必须是自送/自提！")
        No(o.SubMakeStkInStockDetailSeftCancel(lIn), o, "库存不足，不可以取消！")
        ' All 7 details remain: the PRE out, the WP in, two at S1, two at S2 and one at S3.
        Assert.Equal("7", Rows(s, "Select Count(*) From TrkStockDetail"))
    End Sub

    <Fact>
    Public Sub ConversionAndStockOutRefusals()
        Dim s = Db()
        Dim o = Make(Of TrkStock)(s)
        ' A quantity of 0 is refused before the item is loaded.
        No(CBool(o.MakeStkChgStockItem(1, 1, 0, -1, -1)), o, "数量错误！")
        No(CBool(o.MakeStkChgStockItem(99, 1, 1, -1, -1)), o, "装载StockItem数据错误!")
        ' This item has 10 in and 10 out, so nothing is on hand to convert.
        No(CBool(o.MakeStkChgStockItem(Item(s, "S3", 1, 10, 10), 1, 1, -1, -1)), o, "无库存数量！")
        Dim lItem = Held(s, "S2", 1, 10)
        No(CBool(o.MakeStkChgStockItem(lItem, 1, 11, -1, -1)), o, "转换数量错误！")
        ' Converting to type 0, the item's own type, is refused.
        No(CBool(o.MakeStkChgStockItem(lItem, 0, 1, -1, -1)), o, "仓库类型错误！")
        ' Below one piece converts all that is on hand.
        Assert.Equal(-1, o.MakeStkChgStockItem(lItem, 1, 0.5, -1, -1))
        Assert.Equal("10|500|10", Rows(s, ITEM_ROW & lItem))

        No(o.MakeStkOutOrderBillSeft(1, "WP"), o, "站点不能是客户待提仓!")
        No(o.MakeStkOutOrderBillSeft(1, "WD"), o, "站点不能是客户待送仓!")
        No(o.MakeStkOutOrderBillSeft(1, ""), o, "站点不能为空！")
        ' Nothing of order 1 is held at S9.
        No(o.MakeStkOutOrderBillSeft(1, "S9"), o, "没有货物，不可操作!")
        lItem = Held(s, "S1", 1, 6)
        ' Six of the cargo's 10 pieces are held, so the whole-order stock-out is refused.
        No(o.MakeStkOutOrderBillSeft(1, "S1"), o, "订单货物没有到全，不可操作!")
        Dtl(s, lItem, 4)
        Dim lOut = Dtl(s, lItem, 2, 1)
        ' The item is set by hand to 10 in and 2 out, matching the out-detail, so the next refusal
        ' is about goods already gone out.
        Exec(s, "Update TrkStockItem Set StockItemInQty=10,StockItemInWT=500,StockItemOutQty=2 Where TrkStockItemID=" & lItem)
        No(o.MakeStkOutOrderBillSeft(1, "S1"), o, "订单货物已有出库，不可操作!")
        No(o.MakeStkOutStockItemSeft(99, 1, -1, -1), o, "装载StockItem数据错误!")
        ' Nine exceeds the 8 still on hand.
        No(o.MakeStkOutStockItemSeft(lItem, 9, -1, -1), o, "出库数量错误！")
        ' A stock-in refused at the wait-delivery site takes the out-detail back.
        Held(s, "WD", 1, 10)
        No(o.MakeStkOutStockItemSeft(lItem, 1, -1, -1), o, "数量超出可入库数量！")
        Assert.Equal("10|500|2", Rows(s, ITEM_ROW & lItem))
        ' This clears the out and deletes ParaID 26001, so the next refusal concerns the missing
        ' wait-delivery setting.
        Exec(s, "Update TrkStockItem Set StockItemOutQty=0 Where TrkStockItemID=" & lItem & ";Delete From TrkStockDetail Where TrkStockDetailID=" & lOut & ";Delete From SysSystemValue Where ParaID=26001")
        No(o.MakeStkOutOrderBillSeft(1, "S1"), o, "系统设置客户待送仓错误!")

        ' SubMakeTrkStock reports refusal as -1, with the reason in ErrorMessage.
        Assert.Equal(-1, o.SubMakeTrkStock(0, "S1", 0))
        Assert.Equal("OrderBillID错误！", o.ErrorMessage)
        ' Order 2 has no SvcOrderBill row, so a blank site has no sub-department to fall back on.
        Assert.Equal(-1, o.SubMakeTrkStock(2, "", 0))
        Assert.Equal("站点不能为空！", o.ErrorMessage)
    End Sub

    <Fact>
    Public Sub DetailCargoAndPalletRefusals()
        Dim s = Db()
        Dim d = Make(Of TrkStockDetail)(s)
        No(d.SaveToDB(), d, "TrkCargoItemID不能为空!")
        d.TrkCargoItemID = 1
        No(d.SaveToDB(), d, "TrkStockItemID不能为空!")
        d.TrkStockItemID = 1
        No(d.SaveToDB(), d, "TrkStockID不能为空!")
        d.TrkStockID = 1
        No(d.SaveToDB(), d, "入库明细数量不能为空!")

        Dim c = Make(Of TrkCargoItem)(s)
        No(c.MakeUpdateQty(1, -1, -1, -1), c, "数量没有改变!")
        No(c.MakeUpdateQty(99, 1, -1, -1), c, "装载数据错误!")
        Exec(s, "Insert Into TrkTransItem (TrkTransBillID,TrkCargoItemID,TransItemQty) Values (1,1,4)")
        No(c.MakeUpdateQty(1, 8, -1, -1), c, "运输货物拆分，不可操作!")

        Dim p = Make(Of TrkPallet)(s)
        No(p.MakePallet(-1, 1, "", 0, ""), p, "件数不能为0!")
        No(p.MakePallet(-1, 99, "", 1, ""), p, "货物InItemID=99未找到!")
        Assert.Equal("0|0|10", Rows(s, "Select (Select Count(*) From TrkStockDetail),(Select Count(*) From TrkPallet),CargoItemQty From TrkCargoItem"))
    End Sub
End Class
