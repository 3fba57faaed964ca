Imports Fennoza.AWSysBase
Imports Status = Fennoza.AWSysBase.SysConst.SysObjStatusConstants

''' <summary>Jobs T1-T8: trans bills and items, route sites, truck bills, accidents, drivers, contacts, traces.</summary>
Public Class TransportJobsTests
    ''' <summary>A car bill at status 5 (id 1) and one trans bill on it for order 7 (id 1).</summary>
    Private Shared Function NewCarAndBill() As SysServer
        Dim objSvc = NewServer()
        ' The car bill and the trans bill are the first rows of fresh tables, so they get id 1,
        ' which the tests below use directly.
        Exec(objSvc, "Insert Into TrkCarBill (CarBillStatus) Values (5); Insert Into TrkTransBill (OrderBillID, TrkCarBillID) Values (7, 1)")
        Return objSvc
    End Function

    <Fact>
    Public Sub T1_TransBill()
        Dim objSvc = NewCarAndBill()
        Dim oBill As New TrkTransBill
        Assert.True(oBill.SetService(objSvc))
        oBill.OrderBillID = 8
        oBill.TrkCarBillID = 1
        Assert.True(oBill.SaveToDB(), oBill.ErrorMessage)
        ' The fixture already holds trans bill 1, so this insert gets key 2 and SaveToDB writes it
        ' back into the object.
        Assert.Equal(2, oBill.TrkTransBillID)
        ' The first flow number of type 1302 reads as the type followed by a zero-padded 1.
        Assert.Equal("1302000001", Str(objSvc, "Select TransBillFlowNo From TrkTransBill Where TrkTransBillID=2"))

        ' MakeTotal sums the lines into the bill, then into the car bill.
        Exec(objSvc, "Insert Into TrkTransItem (TrkTransBillID, TransItemQty, TransItemWT, TransItemVol, TransArriQty, TransItemBadQty) Values (2, 10, 100, 1, 9, 1), (2, 4, 40, 0.5, 4, 0), (1, 3, 30, 0.2, 0, 0)")
        ' Item ids are 1 and 2 (bill 2) and 3 (bill 1). For bill 2: qty 10+4=14, WT 100+40=140,
        ' vol 1+0.5=1.5, arrived 9+4=13, bad 1+0=1.
        oBill.MakeTotal(2)
        Assert.Equal("14|140|1.5|13|1", Str(objSvc, "Select TransBillQty||'|'||TransBillWT||'|'||TransBillVol||'|'||TransBillArriQty||'|'||TansBillBadQty From TrkTransBill Where TrkTransBillID=2"))
        ' The car bill sums both of its trans bills: bill 2 plus bill 1's single line, qty 14+3=17
        ' and WT 140+30=170.
        Assert.Equal("17|170", Str(objSvc, "Select CarTotalQty||'|'||CarTotalWT From TrkCarBill"))

        ' Depart: status 1, a departure time and a log row; only once. Cancel: back to 0 and 1900-01-01; only from 1.
        Assert.True(oBill.MakeDepart(2), oBill.ErrorMessage)
        Assert.Equal(1, Num(objSvc, "Select TransBillStatus From TrkTransBill Where TrkTransBillID=2"))
        Assert.Equal(Today, CDate(Str(objSvc, "Select TransDepartDate From TrkTransBill Where TrkTransBillID=2")).Date)
        Assert.Equal("8|1|2|P01", Str(objSvc, "Select OrderBillID||'|'||TrkCarBillID||'|'||TrkTransBillID||'|'||LogPersonNo From TrkLogTMS"))
        ' The bill is now at status 1, so a second depart is refused with the status message.
        Assert.False(oBill.MakeDepart(2))
        Assert.Equal("当前状态错误!", oBill.ErrorMessage)
        Assert.True(oBill.MakeDepartCancel(2), oBill.ErrorMessage)
        Assert.Equal("0|1900-01-01", Str(objSvc, "Select TransBillStatus||'|'||TransDepartDate From TrkTransBill Where TrkTransBillID=2"))
        ' Cancelling writes a log row of its own, so depart plus cancel leaves two.
        Assert.Equal(2, Num(objSvc, "Select Count(*) From TrkLogTMS"))
        ' ErrorMessage is cleared first, so the check below proves that the failed cancel sets the
        ' message again rather than leaving the old one.
        oBill.ErrorMessage = ""
        Assert.False(oBill.MakeDepartCancel(2))
        Assert.Equal("当前状态错误!", oBill.ErrorMessage)

        ' SubJudge refuses from car-bill status 35; below it deletes the bill and its lines and re-totals the car bill.
        Exec(objSvc, "Update TrkCarBill Set CarBillStatus=35")
        ' Car-bill status 35 stops SubJudge before any line is looked at.
        Assert.False(oBill.SubJudge(2))
        Assert.Equal("已经装货完成，不可删除!", oBill.ErrorMessage)
        ' An unloaded line stops the delete.
        Exec(objSvc, "Update TrkCarBill Set CarBillStatus=5")
        Assert.False(oBill.SubJudge(2))
        ' Item 1 still has 9 arrived, so the delete stops on it, and the message names that item's
        ' id.
        Assert.Equal("删除TransItem错误! TrkTransItemID=1", oBill.ErrorMessage)
        Exec(objSvc, "Update TrkTransItem Set TransArriQty=0")
        ' With every arrived quantity zeroed, bill 2 and its items 1 and 2 go.
        Assert.True(oBill.SubJudge(2), oBill.ErrorMessage)
        Assert.Equal(0, Num(objSvc, "Select Count(*) From TrkTransBill Where TrkTransBillID=2"))
        Assert.Equal(1, Num(objSvc, "Select Count(*) From TrkTransItem"))
        ' Only item 3 of bill 1 remains, so the car total falls to 3, and status 5 is kept because
        ' a trans bill is still on the car bill.
        Assert.Equal("3|5", Str(objSvc, "Select CarTotalQty||'|'||CarBillStatus From TrkCarBill"))

        ' The car bill's last trans bill going sets it back to status 0.
        Assert.True(oBill.Delete(1), oBill.ErrorMessage)
        ' Count of items and the car bill's status are joined into one string; both are 0 once
        ' bill 1 and its line are gone.
        Assert.Equal("0|0", Str(objSvc, "Select Count(*)||'|'||(Select CarBillStatus From TrkCarBill) From TrkTransItem"))
        ' The row no longer exists, so a second Delete of the same id fails.
        Assert.False(oBill.Delete(1))
        ' A bill on no car bill passes the status check and is deleted.
        Exec(objSvc, "Insert Into TrkTransBill (TrkTransBillID, OrderBillID) Values (5, 9)")
        Assert.True(oBill.SubJudge(5), oBill.ErrorMessage)
        Assert.Equal(0, Num(objSvc, "Select Count(*) From TrkTransBill Where TrkTransBillID=5"))
    End Sub

    <Fact>
    Public Sub T2_TransItem()
        Dim objSvc = NewCarAndBill()
        Dim oItem As New TrkTransItem
        Assert.True(oItem.SetService(objSvc))
        oItem.TransItemQty = 4
        ' A line with no trans bill id is refused before anything is written.
        Assert.False(oItem.SaveToDB())
        Assert.Equal("TransBillID不能为空!", oItem.ErrorMessage)
        oItem.TrkTransBillID = 1
        Assert.True(oItem.SaveToDB(), oItem.ErrorMessage)
        ' Saving a line re-totals its bill, so the bill's quantity becomes the line's 4.
        Assert.Equal(4, Num(objSvc, "Select TransBillQty From TrkTransBill"))

        ' MakeTotal: the out-detail (stowage) gives the loaded amounts, the in-detail (arrival) the arrived and bad ones.
        Exec(objSvc, "Insert Into TrkStock (OrderBillID, StockSiteNo) Values (7, 'S1'); Insert Into TrkStockItem (TrkStockID) Values (1);" &
             "Insert Into TrkStockDetail (TrkStockItemID, TrkStockID, TrkTransItemID, StockDtlInOutType, StockDtlQty, StockDtlWT, StockDtlVol, StockDtlBadQty) Values (1, 1, 1, 1, 10, 100, 1, 0), (1, 1, 1, 0, 8, 80, 0.8, 1)")
        ' Detail type 1 gives 10/100/1 as loaded qty/WT/vol; type 0 gives 8/80/0.8 as arrived and
        ' 1 as bad. These replace the 4 the line was saved with.
        oItem.MakeTotal(1)
        Assert.Equal("10|100|1|8|80|0.8|1", Str(objSvc, "Select TransItemQty||'|'||TransItemWT||'|'||TransItemVol||'|'||TransArriQty||'|'||TransArriWT||'|'||TransArriVol||'|'||TransItemBadQty From TrkTransItem"))
        ' The bill and car bill follow the single line: loaded 10, arrived 8, bad 1, car total 10.
        Assert.Equal("10|8|1", Str(objSvc, "Select TransBillQty||'|'||TransBillArriQty||'|'||TansBillBadQty From TrkTransBill"))
        Assert.Equal(10, Num(objSvc, "Select CarTotalQty From TrkCarBill"))

        ' Refused once unloaded.
        Assert.False(oItem.Delete(1))
        Assert.Equal("已经站点卸货，不可删除!", oItem.ErrorMessage)
        ' The refused delete leaves the line in place.
        Assert.Equal(1, Num(objSvc, "Select Count(*) From TrkTransItem"))

        ' SubJudge refuses from car-bill status 35.
        Exec(objSvc, "Delete From TrkStockDetail Where StockDtlInOutType=0; Update TrkTransItem Set TransArriQty=0; Update TrkCarBill Set CarBillStatus=35")
        ' The arrival detail and arrived quantity are removed first, so only the car-bill status
        ' can cause this refusal.
        Assert.False(oItem.SubJudge(1))
        Assert.Equal("已经装货完成，不可删除!", oItem.ErrorMessage)

        ' Below 35 the line goes with its stock details; its emptied bill goes too and the car bill is reset.
        Exec(objSvc, "Update TrkCarBill Set CarBillStatus=5")
        Assert.True(oItem.SubJudge(1), oItem.ErrorMessage)
        ' Lines, stock details and trans bills are counted in one string; SubJudge removed the
        ' line's stock details along with it.
        Assert.Equal("0|0|0", Str(objSvc, "Select (Select Count(*) From TrkTransItem)||'|'||(Select Count(*) From TrkStockDetail)||'|'||(Select Count(*) From TrkTransBill)"))
        ' With its last trans bill gone, the car bill is re-totalled to 0 and set back to status
        ' 0.
        Assert.Equal("0|0", Str(objSvc, "Select CarTotalQty||'|'||CarBillStatus From TrkCarBill"))
        ' A line whose bill is on no car bill is deleted; an unknown line is refused.
        Exec(objSvc, "Insert Into TrkTransBill (TrkTransBillID) Values (5); Insert Into TrkTransItem (TrkTransItemID, TrkTransBillID) Values (5, 5)")
        Assert.True(oItem.SubJudge(5), oItem.ErrorMessage)
        Assert.Equal(0, Num(objSvc, "Select Count(*) From TrkTransItem"))
        ' Item 9 does not exist, so SubJudge returns False.
        Assert.False(oItem.SubJudge(9))
    End Sub

    <Fact>
    Public Sub T3_LinerSite()
        Dim objSvc = NewServer()
        Dim oSite As New TsLinerSite
        oSite.SetService(objSvc)
        ' Route number is checked before site, so the first failure names the route.
        Assert.False(oSite.SaveToDB())
        Assert.Equal("线路编号不能为空!", oSite.ErrorMessage)
        oSite.LinerNo = "L1"
        Assert.False(oSite.SaveToDB())
        Assert.Equal("站点不能为空!", oSite.ErrorMessage)
        ' Each new site on route L1 gets the next index, giving A1..D4 in save order.
        For Each strSite In {"A", "B", "C", "D"}
            oSite = New TsLinerSite
            oSite.SetService(objSvc)
            oSite.LinerNo = "L1"
            oSite.LinerSiteNo = strSite
            Assert.True(oSite.SaveToDB(), oSite.ErrorMessage)
        Next
        ' group_concat over an inner query sorted by index lists each site with its index in route
        ' order.
        Dim strOrder As String = "Select group_concat(LinerSiteNo||LinerSiteIdx, ',') From (Select * From TsLinerSite Order By LinerSiteIdx)"
        Assert.Equal("A1,B2,C3,D4", Str(objSvc, strOrder))
        oSite = New TsLinerSite
        oSite.SetService(objSvc)
        oSite.LinerNo = "L1"
        oSite.LinerSiteNo = "B"
        ' A site already on the same route is refused.
        Assert.False(oSite.SaveToDB())
        Assert.Equal("站点不能重复!", oSite.ErrorMessage)

        ' Ids 1..4 are A..D.
        Assert.True(oSite.MakeUp(3), oSite.ErrorMessage)
        ' MakeUp on C (id 3, index 3) swaps its index with B's, the stop just above it.
        Assert.Equal("A1,C2,B3,D4", Str(objSvc, strOrder))
        ' A (id 1) at index 1 swaps with C, now at index 2.
        Assert.True(oSite.MakeDown(1), oSite.ErrorMessage)
        Assert.Equal("C1,A2,B3,D4", Str(objSvc, strOrder))
        ' C (id 3) is now first and D (id 4) is last, so neither can move further that way.
        Assert.False(oSite.MakeUp(3))
        Assert.Equal("不可上移!", oSite.ErrorMessage)
        Assert.False(oSite.MakeDown(4))
        Assert.Equal("不可下移!", oSite.ErrorMessage)

        ' Deleting A (index 2) closes the gap: B moves from 3 to 2 and D from 4 to 3.
        Assert.True(oSite.Delete(1), oSite.ErrorMessage)
        Assert.Equal("C1,B2,D3", Str(objSvc, strOrder))
        ' The row is gone, so the second delete gives the data-error message.
        Assert.False(oSite.Delete(1))
        Assert.Equal("操作数据错误!", oSite.ErrorMessage)
        ' Across a gap in the indices, B (id 2) and D swap theirs.
        Exec(objSvc, "Update TsLinerSite Set LinerSiteIdx=4 Where LinerSiteNo='D'")
        ' D now sits at 4 with nothing at 3. MakeDown on B (index 2) still finds D as the next
        ' stop and swaps with it, while MakeUp across a gap is refused in the test below.
        Assert.True(oSite.MakeDown(2), oSite.ErrorMessage)
        Assert.Equal("C1,D2,B4", Str(objSvc, strOrder))
    End Sub

    <Fact>
    Public Sub T4_TruckBill()
        Dim objSvc = NewServer()
        Dim oBill As New SvcTruckBill
        oBill.SetService(objSvc)
        ' With no code set, SaveToDBTMS gives a type-1201 flow number and puts it both in the
        ' property and in the row.
        Assert.True(oBill.SaveToDBTMS(), oBill.ErrorMessage)
        Assert.Equal("1201000001", oBill.TruckBillCode)
        Assert.Equal("1201000001", Str(objSvc, "Select TruckBillCode From SvcTruckBill Where TruckBillID=" & oBill.TruckBillID))

        Exec(objSvc, "Insert Into SvcTruckConBill (TruckBillID, TruckConBillQty, TruckConBillWt, TruckConBillVol) Values (1, 3, 30, 0.5), (1, 5, 50, 1), (2, 100, 100, 100)")
        ' Only con bills with TruckBillID 1 count: qty 3+5=8, WT 30+50=80, vol 0.5+1=1.5; the row
        ' for bill 2 is ignored.
        oBill.MakeTotal(1)
        Assert.Equal("8|80|1.5", Str(objSvc, "Select TrkQtyCount||'|'||TrkWeightCount||'|'||TrkVolumnCount From SvcTruckBill"))

        ' A code already given is kept.
        oBill = New SvcTruckBill
        oBill.SetService(objSvc)
        oBill.TruckBillCode = "TB9"
        Assert.True(oBill.SaveToDBTMS(), oBill.ErrorMessage)
        Assert.Equal("TB9", Str(objSvc, "Select TruckBillCode From SvcTruckBill Where TruckBillID=2"))
    End Sub

    <Fact>
    Public Sub MissingRowsAndRouteGapsAreRefused()
        Dim objSvc = NewCarAndBill()
        Dim oBill As New TrkTransBill
        oBill.SetService(objSvc)
        ' Id 9 has no row, so each operation returns False rather than acting.
        Assert.False(oBill.MakeDepart(9))
        Assert.False(oBill.MakeDepartCancel(9))
        Assert.False(oBill.Delete(9))
        Dim oItem As New TrkTransItem
        oItem.SetService(objSvc)
        Assert.False(oItem.Delete(9))
        ' A route whose indices have a gap: the stop above is not found.
        Exec(objSvc, "Insert Into TsLinerSite (LinerNo, LinerSiteNo, LinerSiteIdx) Values ('L1', 'A', 1), ('L1', 'B', 3)")
        Dim oSite As New TsLinerSite
        oSite.SetService(objSvc)
        ' B (id 2) is at index 3 and nothing has index 2, so there is no stop above it.
        Assert.False(oSite.MakeUp(2))
        Assert.Equal("未找到上一个站点!", oSite.ErrorMessage)
        ' An unknown site id gives the data-error message in both directions.
        Assert.False(oSite.MakeUp(9))
        Assert.Equal("操作数据错误!", oSite.ErrorMessage)
        Assert.False(oSite.MakeDown(9))
        Assert.Equal("操作数据错误!", oSite.ErrorMessage)
        ' The failed moves leave both indices as they were.
        Assert.Equal("1|3", Str(objSvc, "Select group_concat(LinerSiteIdx, '|') From TsLinerSite"))
    End Sub

    <Fact>
    Public Sub T5_Accident()
        Dim objSvc = NewServer()
        Exec(objSvc, "Insert Into TrkAccident (AcdStatusType) Values (10)")
        Dim oAcd As New TrkAccident
        oAcd.SetService(objSvc)
        ' Closing sets the over flag to 1, records the person number NewServer logged in with,
        ' stamps today's date and moves the status from 10 to 30.
        Assert.True(oAcd.MakeCloseAccident(1), oAcd.ErrorMessage)
        Assert.Equal("1|P01|30", Str(objSvc, "Select AcdOverFlag||'|'||AcdOverPersonNo||'|'||AcdStatusType From TrkAccident"))
        Assert.Equal(Today, CDate(Str(objSvc, "Select AcdOverDate From TrkAccident")).Date)
        Assert.True(oAcd.MakeSendAccidentMail(1), oAcd.ErrorMessage)

        ' Id 0 is refused before any lookup; id 2 is refused because no row is found.
        Assert.False(oAcd.MakeCloseAccident(0))
        Assert.Equal("异常ID不能为空！", oAcd.ErrorMessage)
        Assert.False(oAcd.MakeCloseAccident(2))
        Assert.Equal("未查询到异常记录！", oAcd.ErrorMessage)
        Assert.False(oAcd.MakeSendAccidentMail(0))
        Assert.Equal("异常ID不能为空！", oAcd.ErrorMessage)
        Assert.False(oAcd.MakeSendAccidentMail(2))
        Assert.Equal("为查询到异常记录！", oAcd.ErrorMessage)
    End Sub

    <Fact>
    Public Sub T6_Driver()
        Dim objSvc = NewServer()
        Dim oDrv As New TrkDriver
        Assert.True(oDrv.SetService(objSvc))
        oDrv.OrderBillID = 7
        ' The apostrophe in the name checks that a quote survives the save and load round trip.
        oDrv.DriverName = "Wang's"
        oDrv.DriverLongitude = 121.5D
        oDrv.MakingDate = #2026-01-02 03:04:05#
        Assert.True(oDrv.SaveToDB(), oDrv.ErrorMessage)
        Assert.Equal(1, oDrv.TrkDriverID)

        Dim oLoad As New TrkDriver
        oLoad.SetService(objSvc)
        Assert.True(oLoad.LoadFromDB(1), oLoad.ErrorMessage)
        ' Name, order id, decimal longitude and date are compared as one joined string, so each
        ' must read back exactly as saved.
        Assert.Equal("Wang's|7|121.5|" & #2026-01-02 03:04:05#, oLoad.DriverName & "|" & oLoad.OrderBillID & "|" & oLoad.DriverLongitude & "|" & oLoad.MakingDate)
        Assert.Equal(Status.SYS_OBJ_STATUS_CLEAN, oLoad.ObjStatus)

        ' Unchanged: nothing written; changed: updated.
        Exec(objSvc, "Update TrkDriver Set DriverNote='x'")
        ' Assigning the same name leaves the object CLEAN, so SaveToDB writes nothing and the note
        ' set directly in the database stays.
        oLoad.DriverName = "Wang's"
        Assert.True(oLoad.SaveToDB())
        Assert.Equal("x", Str(objSvc, "Select DriverNote From TrkDriver"))
        oLoad.DriverMobile = "139"
        Assert.Equal(Status.SYS_OBJ_STATUS_DIRTY, oLoad.ObjStatus)
        Assert.True(oLoad.SaveToDB(), oLoad.ErrorMessage)
        ' A changed object is updated from all of its fields, so the object's empty note
        ' overwrites the database's 'x'.
        Assert.Equal("139|", Str(objSvc, "Select DriverMobile||'|'||DriverNote From TrkDriver"))

        ' CopyFromDB makes a new row of the same contents.
        Dim oCopy As New TrkDriver
        oCopy.SetService(objSvc)
        Assert.True(oCopy.CopyFromDB(1))
        ' CopyFromDB takes the contents but resets the key to -1, so the next save inserts row 2.
        Assert.Equal(-1, oCopy.TrkDriverID)
        Assert.True(oCopy.SaveToDB(), oCopy.ErrorMessage)
        Assert.Equal("2|Wang's|139", Str(objSvc, "Select TrkDriverID||'|'||DriverName||'|'||DriverMobile From TrkDriver Where TrkDriverID=2"))

        Assert.True(oLoad.Delete(), oLoad.ErrorMessage)
        Assert.Equal("2", Str(objSvc, "Select group_concat(TrkDriverID) From TrkDriver"))
        ' Delete removes the held row and clears the key to -1, so a later Delete() has no id and
        ' asks for one.
        Assert.Equal(-1, oLoad.TrkDriverID)
        Assert.False(oLoad.LoadFromDB(1))
        Assert.False(oLoad.Delete())
        Assert.Equal("请输入编号!", oLoad.ErrorMessage)
    End Sub

    <Fact>
    Public Sub T7_AddressContact()
        Dim objSvc = NewServer()
        Dim oCon As New TsObjAddressContact
        Assert.True(oCon.SetService(objSvc))
        oCon.TsObjAddressID = 5
        oCon.ContactName = "Li"
        oCon.ContactType = 2
        oCon.MakingDate = #2026-01-02 03:04:05#
        Assert.True(oCon.SaveToDB(), oCon.ErrorMessage)
        Assert.Equal(1, oCon.TsObjAddressContactID)

        Dim oLoad As New TsObjAddressContact
        oLoad.SetService(objSvc)
        Assert.True(oLoad.LoadFromDB(1), oLoad.ErrorMessage)
        ' ValidFlag and DeleteFlag were never set, and they read back as 1 and -1.
        Assert.Equal("5|Li|2|1|-1|" & #2026-01-02 03:04:05#, oLoad.TsObjAddressID & "|" & oLoad.ContactName & "|" & oLoad.ContactType & "|" & oLoad.ValidFlag & "|" & oLoad.DeleteFlag & "|" & oLoad.MakingDate)

        ' Unchanged (正常): nothing written; marked 更新未存: updated.
        Exec(objSvc, "Update TsObjAddressContact Set ContactMail='x'")
        oLoad.ContactTel = "021"
        ' Setting ContactTel alone does not mark this object changed, so the save writes nothing:
        ' tel stays empty and mail stays 'x'.
        Assert.True(oLoad.SaveToDB())
        Assert.Equal("|x", Str(objSvc, "Select ContactTel||'|'||ContactMail From TsObjAddressContact"))
        oLoad.ObjStatus = Status.更新未存
        ' With the status set by hand, the update writes every field from the object, which also
        ' clears ContactMail.
        Assert.True(oLoad.SaveToDB(), oLoad.ErrorMessage)
        Assert.Equal("021|", Str(objSvc, "Select ContactTel||'|'||ContactMail From TsObjAddressContact"))

        ' CopyFromDB of the row held: the next save inserts a copy.
        Assert.True(oLoad.CopyFromDB(1))
        Assert.True(oLoad.SaveToDB(), oLoad.ErrorMessage)
        ' The copy is saved as a new row and takes key 2.
        Assert.Equal(2, oLoad.TsObjAddressContactID)
        Assert.Equal("021|Li", Str(objSvc, "Select ContactTel||'|'||ContactName From TsObjAddressContact Where TsObjAddressContactID=2"))

        Assert.True(oLoad.Delete(1), oLoad.ErrorMessage)
        Assert.Equal("2", Str(objSvc, "Select group_concat(TsObjAddressContactID) From TsObjAddressContact"))
        ' Row 1 is gone, so the copy fails, and the object then holds no id for a Delete() with no
        ' argument.
        Assert.False(oLoad.CopyFromDB(1))
        Assert.False(oLoad.Delete())
        Assert.Equal("请输入编号!", oLoad.ErrorMessage)
    End Sub

    <Fact>
    Public Sub T8_TraceCopy()
        Dim objSvc = NewServer()
        Exec(objSvc, "Insert Into SvcOrderBill (StatusOrderBillType) Values (5)")
        Dim oTrace As New TrkTrace
        oTrace.TraceNote = "note"
        oTrace.TraceAddress = "Shanghai"
        oTrace.TrcLongitude = 121.5D
        oTrace.TrcLatitude = 31.2D
        oTrace.TraceVisType = 2
        oTrace.MakingPersonNo = "P09"
        oTrace.MakingWX = "wx"
        oTrace.MakingDate = #2026-01-02 03:04:05#
        ' The trace's own OrderBillID of 99 is not kept: the saved copy takes the order's id.
        oTrace.OrderBillID = 99
        Dim oOrder As New TrkOrderBill
        oOrder.SetService(objSvc)
        ' MakeStatusPickDepart saves a copy of the trace for order 1 with the order's status
        ' before the change (5) and TraceFromType 1.
        Assert.True(oOrder.MakeStatusPickDepart(1, oTrace), oOrder.ErrorMessage)
        ' The copy goes to the order, with the order's previous status and the system origin.
        Assert.Equal("1|5|1|note|Shanghai|121.5|31.2|2|P09|wx|2026-01-02 03:04:05",
            Str(objSvc, "Select OrderBillID||'|'||CurrOBLStatus||'|'||TraceFromType||'|'||TraceNote||'|'||TraceAddress||'|'||TrcLongitude||'|'||TrcLatitude||'|'||TraceVisType||'|'||MakingPersonNo||'|'||MakingWX||'|'||MakingDate From TrkTrace"))
        ' The order's status moves from 5 to 15.
        Assert.Equal(15, Num(objSvc, "Select StatusOrderBillType From SvcOrderBill"))
    End Sub
End Class
