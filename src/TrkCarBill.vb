' Implements car-bill (TrkCarBill) operations on top of the base TrkCarBill class: saving with
' generated numbers, guarded deletion, recomputing totals and the seal code from cargo rows,
' stowing stock onto a bill, moving the bill through its statuses, and creating, splitting,
' confirming and unlocking its fees. Stowing runs MakeCarStock or MakeCarStockItems, then
' MakeStowageStock, then MakeStowageStockItem, then SubMakeCarStockItem, which finds or creates
' the TrkTransBill, TrkTransItem and out-stock TrkStockDetail rows. Each MakeStatus method reads
' the stored CarBillStatus and refuses when it is already at or past its target; otherwise it
' calls SubMakeCarBillStatusChg, which writes the status, the matching SvcOrderNode flags and a
' log entry. All database work goes through G_objService, using SQL text built by concatenation.
' Failures are reported by setting ErrorMessage and returning False, -1 or 0, depending on the
' method.
#Region " Import Namespace "
Imports System.Xml
Imports System.data.sqlClient
Imports ADODB
Imports AWSysBase
Imports Fennoza.AWFinMain
Imports AWSysBase.SysConst
Imports AWSysBase.SysConst.AllConstants
#End Region
Partial Public Class TrkCarBill
    Inherits AWTruckBase.TrkCarBill

#Region "Public Function"
    ''' <summary>
    ''' For a new object only, fills an empty CarBillFlowNo and an empty CarBillBarCode from two
    ''' separate flow sequences before the base save. After a successful save, MakeTotal recomputes
    ''' CarTotalQty, CarTotalWT, CarTotalVol and CarSealCode in the table. It does this on a
    ''' separately loaded instance, so the totals held by this object are not refreshed. If the base
    ''' save fails, no totals are computed and False is returned.
    ''' </summary>
    Public Function SaveToDB() As Boolean
        If ObjStatus = SysObjStatusConstants.ObjStatusNew Then
            If Me.CarBillFlowNo.Length = 0 Then
                ' Numbers are generated only when the field is empty, so a number the caller has
                ' already set is kept as it is.
                Me.CarBillFlowNo = Me.G_objService.FL_GenerateFlowNo(SysConst.AllConstants.AllFlowConstants.FlowTrkCarBillCode, "")
            End If
            If Me.CarBillBarCode.Length = 0 Then
                Me.CarBillBarCode = Me.G_objService.FL_GenerateFlowNo(SysConst.AllConstants.AllFlowConstants.CarBillBarCode, "")
            End If
        End If
        ' MakeTotal receives TrkCarBillID as it stands after the base save; MakeTotal returns at
        ' once for an ID below 1.
        If MyBase.SaveToDB() = True Then
            Call MakeTotal(TrkCarBillID)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Deletion is refused while any TrkTransBill row (cargo) or SvcOrderFee row (fees) still
    ''' points at the bill. Callers must first remove the stowed cargo and the fees.
    ''' </summary>
    Public Function Delete(ByVal lMyTrkCarBillID As Integer) As Boolean

        Dim rs As Recordset
        If lMyTrkCarBillID < 1 Then
            ErrorMessage = "TrkCarBillID错误!"
            Return False
        End If

        ' EOF being False means at least one dependent row exists, and that alone blocks the
        ' delete.
        rs = G_objService.DB_ExecSelectSQL("Select TrkTransBillID From TrkTransBill Where TrkCarBillID=" & lMyTrkCarBillID, False)
        If rs.EOF = False Then
            ErrorMessage = "此运单下有货物，不可删除!"
            Return False
        End If

        rs = G_objService.DB_ExecSelectSQL("Select OrderFeeID From SvcOrderFee Where TrkCarBillID=" & lMyTrkCarBillID, False)
        If rs.EOF = False Then
            ErrorMessage = "此运单下有费用，不可删除!"
            Return False
        End If

        ' The node, liner and verify rows are removed only after the base delete succeeds, so a
        ' failed base delete leaves them in place. The results of these three deletes are not
        ' checked; True is returned once the base delete succeeds.
        If MyBase.Delete(lMyTrkCarBillID) = True Then
            G_objService.DB_ExecUpdateSQL("Delete SvcOrderNode Where TrkCarBillID=" & lMyTrkCarBillID, False)
            G_objService.DB_ExecUpdateSQL("Delete TrkCarLiner Where TrkCarBillID=" & lMyTrkCarBillID, False)
            G_objService.DB_ExecUpdateSQL("Delete TrkCarVerify Where TrkCarBillID=" & lMyTrkCarBillID, False)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Recomputes the bill's stored cargo totals and seal code from its trans items. The bill is
    ''' loaded into a fresh instance only to confirm it exists; nothing on Me is changed. IDs below
    ''' 1 and IDs with no bill return silently.
    ''' </summary>
    Public Sub MakeTotal(ByVal lMyTrkCarBillID As Integer)

        If lMyTrkCarBillID < 1 Then Return

        Dim obj As New TrkCarBill
        obj.SetService(Me.G_objService)

        Dim strSQL As String = ""
        If obj.LoadFromDB(lMyTrkCarBillID) Then

            '更新货物信息
            strSQL = "Select " & _
                    "SUM(TrkTransItem.TransItemQty) AS TotalQty," & _
                    "SUM(TrkTransItem.TransItemWT) AS TotalWT, " & _
                    "SUM(TrkTransItem.TransItemVol) AS TotalVol " & _
                    "From TrkTransItem,TrkTransBill Where TrkTransItem.TrkTransBillID=TrkTransBill.TrkTransBillID And TrkTransBill.TrkCarBillID=" & lMyTrkCarBillID

            Dim rs As ADODB.Recordset
            ' An aggregate query without GROUP BY returns one row even when the bill has no trans
            ' items, so the update always runs; the values written then depend on what SB_MyVal
            ' gives for NULL sums.
            rs = G_objService.DB_ExecSelectSQL(strSQL, False)
            If rs.EOF = False Then
                ' The same bill ID is used in both the join filter and the update, so each total
                ' holds the sum over every trans item of every trans bill on this bill.
                strSQL = "Update TrkCarBill Set CarTotalQty=" & G_objService.SB_MyVal(rs.Fields("TotalQty").Value) & ",CarTotalWT=" & G_objService.SB_MyVal(rs.Fields("TotalWT").Value) & ",CarTotalVol=" & G_objService.SB_MyVal(rs.Fields("TotalVol").Value) & " Where TrkCarBill.TrkCarBillID=" & lMyTrkCarBillID
                G_objService.DB_ExecUpdateSQL(strSQL, False)
            End If

            '2021-07-14 获取货物的CargoItemCodeNo，并将其写入封号CarSealCode中
            strSQL = ""
            ' FOR XML PATH('') concatenates every non-empty CargoItemCodeNo on the bill into a
            ' single string, each code followed by '/'. For example, codes A1 and B2 give
            ' "A1/B2/". Codes are not de-duplicated, so a cargo item that appears on two trans
            ' items is listed twice.
            strSQL += vbCrLf & "Select  "
            strSQL += vbCrLf & vbTab & "TrkCargoItem.CargoItemCodeNo+'/' "
            strSQL += vbCrLf & "From "
            strSQL += vbCrLf & vbTab & "TrkCarBill Inner join TrkTransBill On TrkCarBill.TrkCarBillID=TrkTransBill.TrkCarBillID "
            strSQL += vbCrLf & vbTab & "Inner join TrkTransItem On TrkTransBill.TrkTransBillID = TrkTransItem.TrkTransBillID"
            strSQL += vbCrLf & vbTab & "Inner join TrkCargoItem On TrkTransItem.TrkCargoItemID = TrkCargoItem.TrkCargoItemID"
            ' Empty codes are filtered in the join condition, so no bare "/" is added for items
            ' without a code.
            strSQL += vbCrLf & vbTab & "And TrkCargoItem.CargoItemCodeNo!=''"
            strSQL += vbCrLf & "where "
            strSQL += vbCrLf & vbTab & "TrkTransBill.TrkCarBillID=" & lMyTrkCarBillID
            strSQL += vbCrLf & "for xml path ('')"

            Dim dtSealCode As DataTable = Nothing

            ' The concatenated column has no name, so the result is read by position (column 0 of
            ' row 0).
            dtSealCode = G_objService.DB_ExecSelectSQLTable(strSQL, False)
            If dtSealCode.Rows.Count > 0 Then
                ' Single quotes in the concatenated codes are doubled so the string can be
                ' embedded in the UPDATE text.
                G_objService.DB_ExecUpdateSQL("Update TrkCarBill set CarSealCode='" & Replace(G_objService.SB_MyTrim(dtSealCode.Rows(0).Item(0)), "'", "''") & "' Where TrkCarBillID=" & lMyTrkCarBillID, False)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes an OrderBill-type TMS log for the given order and car bill through the G_objService
    ''' passed in as a parameter (not the instance field). The last two log arguments are always -1.
    ''' </summary>
    Public Sub MakeG_MakeLogTMSOrderBill(ByVal G_objService As AWSysBase.SysServer, ByVal strMsg As String, ByVal lMyOrderBillID As Integer, ByVal lMyTrkCarBillID As Integer, ByVal lTrkProcessID As Integer, ByVal lTrkTruckBillID As Integer)
        G_MakeLogTMS(G_objService, SysLogType.Log_TMS_OrderBill, strMsg, lMyOrderBillID, lMyTrkCarBillID, -1, -1)
    End Sub
    '生成子任务，生成transbill和transitem
    Public Function SubMakeCarStockItem(ByVal lMyTrkCarBillID As Integer, ByVal lMyTrkStockItemID As Integer, ByVal dQty As Double, ByVal dWT As Double, ByVal dVol As Double) As Integer

        ' Returns the car bill ID on success and -1 on any failure, with ErrorMessage set. Only a
        ' quantity of exactly zero is rejected. A negative dQty, dWT or dVol means "derive from
        ' stock", as the formulas further down show. The steps are: check the request against the
        ' remaining stock; look up the order and site; find or create the trans bill; find or
        ' create the trans item; find or create the out-stock detail; then add the amounts to the
        ' detail.
        If dQty = 0 Then
            ErrorMessage = "入库数量错误！"
            Return -1
        End If

        If lMyTrkCarBillID < 1 Then
            ErrorMessage = "TrkCarBillID错误！"
            Return -1
        End If

        '1.生成Transbill和Transitem
        Dim obj As New TrkStockItem
        Dim lMyTrkTransItemID As Integer

        obj.SetService(Me.G_objService)
        ' If the stock item cannot be loaded, the function falls to the final Else and reports a
        ' TransItem load error.
        If obj.LoadFromDB(lMyTrkStockItemID) Then

            '2009-07-02
            '可以部分转车

            If dQty > obj.StockItemInQty - obj.StockItemOutQty Then
                ErrorMessage = "配车数量不能大于库存数量！"
                Return -1
            End If

            ' The weight check works the same way: a negative dWT passes, and a positive dWT must
            ' not exceed InWT minus OutWT.
            If dWT > obj.StockItemInWT - obj.StockItemOutWT Then
                ErrorMessage = "配车重量不能大于库存重量！"
                Return -1
            End If

            Dim strSQL As String
            Dim dUnitWT As Double
            Dim dUnitVol As Double
            Dim lMySiteType As Integer
            Dim lMyOrderBillID As Integer
            Dim strMyTrkCargoNo As String
            Dim strMyStockSiteNo As String
            Dim strClassNo As String
            Dim strSubDepNo As String

            ' This is an inner join over stock item, stock, cargo item and order. If any link is
            ' missing (for example, the stock's order is absent from SvcOrderBill), no row comes
            ' back and the call fails with "order not found".
            strSQL = "Select TrkStock.OrderBillID,TrkStock.StockSiteNo,TrkStock.StockSiteType,TrkCargoItem.TrkCargoNo,CargoItemPerWT,CargoItemPerVol,SvcOrderBill.ClassNo,SvcOrderBill.SubDepNo From TrkStockItem,TrkStock,TrkCargoItem,SvcOrderBill "
            strSQL += " Where TrkStock.OrderBillID=SvcOrderBill.OrderBillID And TrkStockItem.TrkStockID = TrkStock.TrkStockID And TrkStockItem.TrkCargoItemID = TrkCargoItem.TrkCargoItemID And TrkStockItem.TrkStockItemID = " & lMyTrkStockItemID
            Dim rsA As ADODB.Recordset
            rsA = G_objService.DB_ExecSelectSQL(strSQL, False)
            If rsA.EOF Then
                ErrorMessage = "未找到对应订单，数据错误!"
                Return -1
            Else
                strMyStockSiteNo = G_objService.SB_MyTrim(rsA.Fields("StockSiteNo").Value)
                strClassNo = G_objService.SB_MyTrim(rsA.Fields("ClassNo").Value)
                strSubDepNo = G_objService.SB_MyTrim(rsA.Fields("SubDepNo").Value)
                lMyOrderBillID = G_objService.SB_MyTrim(rsA.Fields("OrderBillID").Value)
                strMyTrkCargoNo = G_objService.SB_MyTrim(rsA.Fields("TrkCargoNo").Value)
                '以单数做为计量单位
                dUnitWT = G_objService.SB_MyVal(rsA.Fields("CargoItemPerWT").Value)
                dUnitVol = G_objService.SB_MyVal(rsA.Fields("CargoItemPerVol").Value)
                ' StockSiteType is kept to choose the trans bill type when a new trans bill is
                ' created for an air-flight car bill.
                lMySiteType = G_objService.SB_MyVal(rsA.Fields("StockSiteType").Value)

                Dim lMyTrkTransBillID As Integer = 1
                lMyTrkTransItemID = 1

                'Create TransBill,TransItem
                strSQL = "Select TrkTransBillID From TrkTransBill Where OrderBillID=" & lMyOrderBillID & " And TrkCarBillID=" & lMyTrkCarBillID
                rsA = G_objService.DB_ExecSelectSQL(strSQL, False)
                If rsA.EOF Then
                    Dim objTransBill As New TrkTransBill
                    objTransBill.SetService(Me.G_objService)
                    objTransBill.OrderBillID = lMyOrderBillID
                    objTransBill.TrkCarBillID = lMyTrkCarBillID
                    ' The type starts as TransFromStock and is replaced once the car bill loads.
                    ' An AirFlight bill gets RecTruck when the site type is 10, TransToTruck for a
                    ' Dept site, and keeps TransFromStock for any other site. A bill of any other
                    ' type gets OrderReturn. If the car bill cannot be loaded, TransFromStock is
                    ' kept.
                    objTransBill.TransBillType = SysConst.TMSTransBillType.TransFromStock
                    objTransBill.TransSiteNo = Me.G_objService.LG_GetParaStr(SysConst.LGParaType.LocSiteNo)
                    objTransBill.MakingDate = Now()
                    objTransBill.MakingPersonNo = Me.G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo)

                    Dim objCarBill As TrkCarBill = New TrkCarBill
                    objCarBill.SetService(Me.G_objService)

                    If objCarBill.LoadFromDB(lMyTrkCarBillID) Then
                        If objCarBill.CarBillType = SysConst.TMSCarBillType.AirFlight Then
                            If lMySiteType = 10 Then
                                objTransBill.TransBillType = SysConst.TMSTransBillType.RecTruck
                            ElseIf lMySiteType = SysConst.TMSStockSiteType.Dept Then
                                objTransBill.TransBillType = SysConst.TMSTransBillType.TransToTruck
                            End If
                        Else
                            objTransBill.TransBillType = SysConst.TMSTransBillType.OrderReturn
                        End If
                    End If

                    objTransBill.SaveToDB()
                    ' The new trans bill ID is read from objTransBill after SaveToDB, so the trans
                    ' item and stock detail created below hang off the saved row.
                    lMyTrkTransBillID = objTransBill.TrkTransBillID
                Else
                    lMyTrkTransBillID = G_objService.SB_MyVal(rsA.Fields("TrkTransBillID").Value)
                End If

                'Create TransItem
                strSQL = "Select TrkTransItemID From TrkTransItem Where TrkTransBillID=" & lMyTrkTransBillID & " And TrkCargoItemID=" & obj.TrkCargoItemID
                rsA = G_objService.DB_ExecSelectSQL(strSQL, False)
                If rsA.EOF Then

                    Dim objTransItem As New TrkTransItem
                    objTransItem.SetService(Me.G_objService)
                    objTransItem.TrkTransBillID = lMyTrkTransBillID
                    objTransItem.TrkCargoItemID = obj.TrkCargoItemID
                    objTransItem.MakingDate = Now()
                    objTransItem.MakingPersonNo = Me.G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo)
                    objTransItem.SaveToDB()
                    lMyTrkTransItemID = objTransItem.TrkTransItemID
                Else
                    lMyTrkTransItemID = G_objService.SB_MyVal(rsA.Fields("TrkTransItemID").Value)
                End If

                'Create StockDetail
                Dim objStockDtl As New TrkStockDetail
                objStockDtl.SetService(Me.G_objService)
                ' The detail row is keyed by the out-stock type, cargo item, trans item and stock
                ' item. Stowing the same stock item onto the same bill again loads that row and
                ' adds to its amounts instead of inserting a second row.
                strSQL = "Select TrkStockDetailID From TrkStockDetail Where StockDtlInOutType=" & SysConst.TMSStockDtlType.OutStock & " And TrkCargoItemID=" & obj.TrkCargoItemID & " And TrkTransItemID=" & lMyTrkTransItemID & " And TrkStockItemID=" & lMyTrkStockItemID
                rsA = G_objService.DB_ExecSelectSQL(strSQL, False)
                If rsA.EOF Then
                    objStockDtl.TrkTransItemID = lMyTrkTransItemID
                    objStockDtl.TrkCargoItemID = obj.TrkCargoItemID
                    objStockDtl.TrkStockItemID = lMyTrkStockItemID
                    objStockDtl.TrkStockID = obj.TrkStockID
                    objStockDtl.StockDtlInOutType = SysConst.TMSStockDtlType.OutStock
                    objStockDtl.StockDtlType = obj.StockItemStkType
                    objStockDtl.StockCvtFlag = SysConst.TMSStockCvtFlag.CvtNo '不是转单的
                    objStockDtl.MakingDate = Now()
                    objStockDtl.MakingPersonNo = Me.G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo)
                Else
                    ' For an existing detail, all stored fields are kept; only the quantity,
                    ' weight and volume are increased below.
                    objStockDtl.LoadFromDB(rsA.Fields("TrkStockDetailID").Value)
                End If

                ' Take StockItemInQty 10, InWT 500 and InVol 2. dWT 100 with dQty -1 gives dQty 2.
                ' dQty 2 with dWT -1 gives dWT 100, and dVol -1 gives 0.4. If dQty and dWT are
                ' both negative, the whole quantity still in stock is stowed.
                If dQty < 0 And dWT < 0 Then dQty = obj.StockItemInQty - obj.StockItemOutQty
                ' This ratio runs only when dQty is negative and dWT is not, because when both are
                ' negative dQty has already been replaced by the remaining quantity.
                If dQty < 0 Then dQty = obj.StockItemInQty * dWT / obj.StockItemInWT
                If dQty < 0 Then dQty = 0
                ' The InQty > 0 guard avoids dividing by zero. In that case a negative dWT stays
                ' negative and the next line clamps it to 0. The volume rule below uses the same
                ' guard and clamp.
                If dWT < 0 And obj.StockItemInQty > 0 Then dWT = obj.StockItemInWT * dQty / obj.StockItemInQty
                If dWT < 0 Then dWT = 0
                If dVol < 0 And obj.StockItemInQty > 0 Then dVol = obj.StockItemInVol * dQty / obj.StockItemInQty
                If dVol < 0 Then dVol = 0
                ' The amounts are added to what the detail already holds. For example, a detail at
                ' quantity 3 that receives dQty 2 is saved with 5.
                objStockDtl.StockDtlQty = objStockDtl.StockDtlQty + dQty
                objStockDtl.StockDtlWT = objStockDtl.StockDtlWT + dWT
                objStockDtl.StockDtlVol = objStockDtl.StockDtlVol + dVol
                ' The bill ID is returned only when the stock detail saves. A failed detail save
                ' returns -1, but the trans bill and trans item created earlier remain in the
                ' database.
                If objStockDtl.SaveToDB() = True Then
                    '判断check

                    strSQL = "Select CarBillType From TrkCarBill Where TrkCarBillID=" & lMyTrkCarBillID
                    rsA = G_objService.DB_ExecSelectSQL(strSQL, False)

                    Return lMyTrkCarBillID
                Else
                    Return -1
                End If
            End If

        Else
            ErrorMessage = "装载TransItem数据错误!"
            Return -1
        End If

    End Function

    ''' <summary>
    ''' Rebuilds a bill's route stops: one TrkCarLiner row for each TsLinerSite row of the liner, in
    ''' LinerSiteIdx order, copying the site number, index and type. An empty liner number does
    ''' nothing. Old stops are not removed here; MakeDefLiner deletes them before calling.
    ''' </summary>
    Private Sub SubMakeDefSite(ByVal lMyTrkCarBillID As Integer, ByVal strMyLinerNo As String)
        '1.初始设置Verify点
        If strMyLinerNo.Length = 0 Then Exit Sub

        Dim objS As New TrkCarLiner
        objS.SetService(Me.G_objService)

        Dim rs As ADODB.Recordset
        ' The liner number is embedded with its quotes doubled. Ordering by LinerSiteIdx makes the
        ' rows be saved in route order.
        rs = G_objService.DB_ExecSelectSQL("Select * From TsLinerSite Where LinerNo='" & Replace(strMyLinerNo, "'", "''") & "' Order By LinerSiteIdx", False)
        Do While rs.EOF = False
            ' The single objS instance is reused for every site and reset with ClearData(False)
            ' before it is filled, so each site row starts from cleared data.
            objS.ClearData(False)
            objS.TrkCarBillID = lMyTrkCarBillID
            objS.LinerSiteNo = G_objService.SB_MyTrim(rs.Fields("LinerSiteNo").Value)
            objS.LinerSiteIdx = G_objService.SB_MyVal(rs.Fields("LinerSiteIdx").Value)
            objS.LinerkSiteType = G_objService.SB_MyVal(rs.fields("LinerSiteType").Value)
            objS.MakingDate = Now()
            objS.MakingPersonNo = Me.G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo)
            objS.SaveToDB()
            rs.MoveNext()
        Loop

    End Sub

    Public Function MakeStowageStockItem(ByVal lMyTrkCarBillID As Integer, ByVal lMyTrkStockItemID As Integer, ByVal strMyNextSiteNo As String, ByVal dQty As Double, ByVal dWT As Double, ByVal dVol As Double) As Boolean

        ' Puts one stock item on an existing car bill. Returns False with ErrorMessage set in any
        ' of these cases: the item has nothing left in stock, its order has another OBLInnerType,
        ' its stock is at a CrossDoor site, the bill is not found, or the bill has reached status 35.
        If lMyTrkCarBillID < 1 Then
            ErrorMessage = "TrkCarBillID不能为空！"
            Return False
        End If

        Dim lMyOrderBillID As Integer = -1
        Dim strSQL As String = ""
        strSQL = ""
        strSQL += vbCrLf & "Select"
        strSQL += vbCrLf & vbTab & "SvcOrderBill.OrderBillID"
        strSQL += vbCrLf & vbTab & ",SvcOrderBill.MakingDate"
        strSQL += vbCrLf & vbTab & ",datediff(HH,SvcOrderBill.MakingDate,GETDATE()) As 'NowDate'"
        strSQL += vbCrLf & "From" & vbTab
        strSQL += vbCrLf & vbTab & "TrkStockItem Inner Join TrkCargoItem On TrkStockItem.TrkCargoItemID = TrkCargoItem.TrkCargoItemID"
        ' Every filter is placed in an inner join's ON clause, so each one behaves like a WHERE
        ' condition. A stock item with nothing left, an order of another OBLInnerType, or a
        ' CrossDoor stock all produce no row, and the caller then sees only "order not found".
        strSQL += vbCrLf & vbTab & "And (StockItemInQty-StockItemOutQty)>0 "
        strSQL += vbCrLf & vbTab & "And TrkStockItem.TrkStockItemID=" & lMyTrkStockItemID
        strSQL += vbCrLf & vbTab & "Inner Join SvcOrderBill On TrkCargoItem.OrderBillID=SvcOrderBill.OrderBillID"
        strSQL += vbCrLf & vbTab & "And SvcOrderBill.OBLInnerType=" & SysConst.SysOBLInnerType.OrderTMSOrder
        strSQL += vbCrLf & vbTab & "Inner Join TrkStock On SvcOrderBill.OrderBillID = TrkStock.OrderBillID"
        strSQL += vbCrLf & vbTab & "And TrkStockItem.TrkStockID = TrkStock.TrkStockID"
        strSQL += vbCrLf & vbTab & "And TrkStock.StockSiteType!=" & SysConst.TMSStockSiteType.CrossDoor


        Dim rs As ADODB.Recordset
        rs = G_objService.DB_ExecSelectSQL(strSQL, False)
        If rs.EOF Then
            ErrorMessage = "未找到对应订单，数据错误!"
            Return False
        End If

        Dim dt_Bill As DataTable = Nothing
        strSQL = "select CarBillStatus from TrkCarBill where TrkCarBillID=" & lMyTrkCarBillID
        ' The bill's status is read from the table, not from this object, so the check reflects
        ' the stored state even if Me holds another bill.
        dt_Bill = G_objService.DB_ExecSelectSQLTable(strSQL, False)
        If dt_Bill.Rows.Count = 0 Then
            ErrorMessage = "TrkCarBillID错误！"
            Return False
        End If
        Dim dStatus As Double
        dStatus = G_objService.SB_MyVal(dt_Bill.Rows(0)("CarBillStatus"))
        ' Any status at or beyond CarDepart blocks stowing; earlier statuses such as Ready,
        ' Stowage or loading still accept more cargo.
        If dStatus >= SysConst.TMSCarBillStatus.CarDepart Then
            ErrorMessage = "已经装货完成，不可配载!"
            Return False
        End If

        lMyOrderBillID = G_objService.SB_MyVal(rs.Fields("OrderBillID").Value)

        If strMyNextSiteNo.Length = 0 Then strMyNextSiteNo = G_objService.LG_GetParaStr(SysConst.LGParaType.LocSiteNo)

        ' The amounts, including negative "derive" values, are passed through unchanged to
        ' SubMakeCarStockItem.
        Dim lRetTrkCarBillID As Integer = SubMakeCarStockItem(lMyTrkCarBillID, lMyTrkStockItemID, dQty, dWT, dVol)
        ' A returned bill ID of 1 or more counts as success; -1 returns False.
        If lRetTrkCarBillID >= 1 Then
            ' The log text says "all quantity" when dQty is negative and "partial quantity"
            ' otherwise. The order ID for the log comes from SubGetStockItemOBLID, not from the
            ' query above.
            Call G_MakeLogTMS(Me.G_objService, SysLogType.Log_TMS_CarBill, "库存货物配载," & IIf(dQty < 0, "全部数量配载  ", "部分数量配载  ") & "件=" & dQty, SubGetStockItemOBLID(Me.G_objService, lMyTrkStockItemID), lMyTrkCarBillID, -1, -1)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Chooses where the bill's cargo is stocked in and calls TrkStock.MakeStkInCarBill once. With
    ''' VANTYPE 3 in the passed row, the site is "0002" with CrossDoor. On a Truck bill, FixDocIndex
    ''' 1 with a non-empty LocDestNo uses LocDestNo as a Dept site; every other Truck case uses
    ''' "0002" as a Dept site. On a non-Truck bill, site type 12 at strMyNextSiteNo is used unless
    ''' the order already has a type-12 stock there with both in and out quantities above zero, in
    ''' which case "0002" CrossDoor is used.
    ''' </summary>
    Public Sub MakeInStorage(ByVal rs As Recordset, ByVal lMyTrkCarBillID As Integer, ByVal strMyNextSiteNo As String, ByVal lMyOrderBillID As Integer)
        Dim objT As New TrkStock
        objT.SetService(Me.G_objService)

        '找是否原一票接货
        '如果是一票接过过，不处理，否则
        '如果是一票送货，可以Stockin
        '否则，Carin

        Dim strSQL As String

        '20090211 CDOCode=3
        If Me.G_objService.SB_MyVal(rs.Fields("VANTYPE").Value) = 3 Then
            strMyNextSiteNo = "0002"
            objT.MakeStkInCarBill(strMyNextSiteNo, SysConst.TMSStockSiteType.CrossDoor, lMyTrkCarBillID, 1)
            Exit Sub

        End If
        SetService(Me.G_objService)
        ' Loading into Me replaces whatever this instance held with the stored bill, including
        ' CarBillType and LocDestNo used below.
        LoadFromDB(lMyTrkCarBillID)
        '20090211
        If Me.CarBillType = SysConst.TMSCarBillType.Truck Then
            '20090520
            '如果Truck->OutStock，并且
            If Me.G_objService.SB_MyVal(rs.Fields("FixDocIndex").Value) = 1 Then

                strMyNextSiteNo = LocDestNo
                If strMyNextSiteNo.Length > 0 Then
                    objT.MakeStkInCarBill(strMyNextSiteNo, SysConst.TMSStockSiteType.Dept, lMyTrkCarBillID, 1)
                Else
                    '20090520没有到货点，就放在0002，不作别的处理，以后可以手工看到
                    strMyNextSiteNo = "0002"
                    objT.MakeStkInCarBill(strMyNextSiteNo, SysConst.TMSStockSiteType.Dept, lMyTrkCarBillID, 1) '20090625
                End If
            Else
                '20090520原有处理
                strMyNextSiteNo = "0002"
                objT.MakeStkInCarBill(strMyNextSiteNo, SysConst.TMSStockSiteType.Dept, lMyTrkCarBillID, 1)
            End If
        Else
            ' The rs parameter is reused for this query. It is passed ByVal, so the caller's
            ' recordset variable is not changed.
            strSQL = "Select TrkStockID From TrkStock Where OrderBillID=" & lMyOrderBillID & " And StockSiteNo='" & Replace(strMyNextSiteNo, "'", "''") & "' And StockSiteType=12 And TrkStock.StockInQty>0 And TrkStock.StockOutQty>0 "
            rs = G_objService.DB_ExecSelectSQL(strSQL, False)

            ' No such stock means the cargo can be stocked in at the next site as type 12. An
            ' existing stock that already has both stock-in and stock-out sends the cargo to
            ' "0002" as CrossDoor instead.
            If rs.EOF = True Then
                objT.MakeStkInCarBill(strMyNextSiteNo, 12, lMyTrkCarBillID, 1)
            Else
                strMyNextSiteNo = "0002"
                objT.MakeStkInCarBill(strMyNextSiteNo, SysConst.TMSStockSiteType.CrossDoor, lMyTrkCarBillID, 1)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Stows every item of one TrkStock that still has remaining quantity onto the bill, taking
    ''' each item's whole remaining amount. Items are processed in query order and the loop stops at
    ''' the first failure. Items stowed before the failure stay on the bill, and the failing item's
    ''' ErrorMessage is written to the debug log.
    ''' </summary>
    Public Function MakeStowageStock(ByVal lMyTrkCarBillID As Integer, ByVal lMyTrkStockID As Integer, ByVal strMyNextSiteNo As String) As Boolean

        If lMyTrkCarBillID < 1 Then
            ErrorMessage = "TrkCarBillID不能为空！"
            Return False
        End If

        Dim rs As ADODB.Recordset
        Dim lMyOrderBillID As Integer

        Dim strSQL As String = ""
        strSQL = ""
        strSQL += vbCrLf & "Select "
        strSQL += vbCrLf & vbTab & "TrkStock.OrderBillID,"
        strSQL += vbCrLf & vbTab & "TrkStockItemID "
        strSQL += vbCrLf & "From "
        strSQL += vbCrLf & vbTab & "TrkStockItem Inner Join TrkStock  on TrkStockItem.TrkStockID=TrkStock.TrkStockID"
        strSQL += vbCrLf & "Where "
        ' Items with nothing left are skipped by the query; if none remain, the call fails with
        ' "stock not found".
        strSQL += vbCrLf & "   (StockItemInQty-StockItemOutQty)>0"
        strSQL += vbCrLf & "    And (TrkStock.TrkStockID=" & lMyTrkStockID & ")"

        rs = G_objService.DB_ExecSelectSQL(strSQL, False)
        If rs.EOF Then
            ErrorMessage = "未找到库存!"
            Return False
        End If

        lMyOrderBillID = -1
        Do While rs.EOF = False
            lMyOrderBillID = G_objService.SB_MyVal(rs.Fields("OrderBillID").Value)

            ' -1 for quantity, weight and volume selects the branch in SubMakeCarStockItem that
            ' stows the full remaining quantity and derives weight and volume from it.
            If MakeStowageStockItem(lMyTrkCarBillID, G_objService.SB_MyVal(rs.Fields("TrkStockItemID").Value), strMyNextSiteNo, -1, -1, -1) = False Then
                Me.G_objService.Sys_WriteDebug("MakeStkInCargoItem", ErrorMessage & " StockID=" & lMyTrkStockID & " StockItemID=" & G_objService.SB_MyVal(rs.Fields("TrkStockItemID").Value))
                Return False
            End If
            rs.MoveNext()
        Loop
        ' The whole-ticket log is written only after every item succeeds. It carries the
        ' OrderBillID of the last row read, which is the stock's order.
        Call G_MakeLogTMS(Me.G_objService, SysLogType.Log_TMS_CarBill, "整票配载", lMyOrderBillID, lMyTrkCarBillID, -1, -1)
        Return True

    End Function

    ''' <summary>
    ''' Moves the bill to CarStowage. Like the other MakeStatus methods, it compares the stored
    ''' status with the target and refuses when the bill is already there or beyond, so a status can
    ''' never be repeated or moved backwards through these methods. The refusal message shows the
    ''' current status by its display name. A missing bill gives a load error.
    ''' </summary>
    Public Function MakeStatusStowage(ByVal lMyTrkCarBillID As Integer) As Boolean
        Dim strSQL As String = "Select CarBillStatus From TrkCarBill Where TrkCarBillID=" & lMyTrkCarBillID
        Dim rs As ADODB.Recordset = G_objService.DB_ExecSelectSQL(strSQL, False)
        Dim lStatus As Integer
        If rs.EOF = False Then
            lStatus = G_objService.SB_MyVal(rs.Fields("CarBillStatus").Value)
            If lStatus >= SysConst.TMSCarBillStatus.CarStowage Then
                ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(SysConst.AllConstants.AllDisplayConstants.TMSCarBillStatus, lStatus) & ",不可操作!"
                Return False
            End If
            ' The ordering check is done here; SubMakeCarBillStatusChg itself writes any status it
            ' is given.
            Return SubMakeCarBillStatusChg(lMyTrkCarBillID, SysConst.TMSCarBillStatus.CarStowage)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If

    End Function

    ''' <summary>
    ''' Moves the bill to CarVerify. It is refused when the stored status is already CarVerify or a
    ''' later value, and a missing bill gives a load error.
    ''' </summary>
    Public Function MakeStatusVerify(ByVal lMyTrkCarBillID As Integer) As Boolean

        Dim strSQL As String = "Select CarBillStatus From TrkCarBill Where TrkCarBillID=" & lMyTrkCarBillID
        Dim rs As ADODB.Recordset = G_objService.DB_ExecSelectSQL(strSQL, False)
        Dim lStatus As Integer

        If rs.EOF = False Then
            lStatus = G_objService.SB_MyVal(rs.Fields("CarBillStatus").Value)

            If lStatus >= SysConst.TMSCarBillStatus.CarVerify Then
                ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(SysConst.AllConstants.AllDisplayConstants.TMSCarBillStatus, lStatus) & ",不可操作!"
                Return False
            End If
            Return SubMakeCarBillStatusChg(lMyTrkCarBillID, SysConst.TMSCarBillStatus.CarVerify)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If

    End Function

    ''' <summary>
    ''' Moves the bill to CarDepart after stamping CarActDepartDate with the service's current time.
    ''' When a trace object is passed, a departure trace is also saved. The date and the trace are
    ''' written before the status change, so they remain even if the status update then fails.
    ''' </summary>
    Public Function MakeStatusDepart(ByVal lMyTrkCarBillID As Integer, Optional ByVal oTrace As Object = Nothing) As Boolean

        Dim strSQL As String = "Select CarBillStatus,CarBillType,CarBillSiteNo From TrkCarBill Where TrkCarBillID=" & lMyTrkCarBillID
        Dim rs As ADODB.Recordset = G_objService.DB_ExecSelectSQL(strSQL, False)
        Dim lStatus As Integer
        Dim strSiteNo As String

        If rs.EOF = False Then
            lStatus = G_objService.SB_MyVal(rs.Fields("CarBillStatus").Value)
            strSiteNo = G_objService.SB_MyTrim(rs.Fields("CarBillSiteNo").Value)
            If lStatus >= SysConst.TMSCarBillStatus.CarDepart Then
                ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(SysConst.AllConstants.AllDisplayConstants.TMSCarBillStatus, lStatus) & ",不可操作!"
                Return False
            End If

            strSQL = "Update TrkCarBill Set CarActDepartDate='" & G_objService.SB_GetTimeNow() & "' Where TrkCarBillID=" & lMyTrkCarBillID
            G_objService.DB_ExecUpdateSQL(strSQL, False)

            If oTrace IsNot Nothing Then
                ' The trace is given the status held before departure (lStatus), not CarDepart.
                ' SubMakeTrace never throws to this caller.
                Call SubMakeTrace(oTrace, lMyTrkCarBillID, lStatus)
            End If

            Return SubMakeCarBillStatusChg(lMyTrkCarBillID, SysConst.TMSCarBillStatus.CarDepart)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If

    End Function

    ''' <summary>
    ''' Moves the bill to CarInTransit. Before the status change it sets CarOverFlag to 1 and stamps
    ''' CarOverDate and CarOverPersonNo, the same three fields MakeStatusOver writes.
    ''' </summary>
    Public Function MakeStatusInTransit(ByVal lMyTrkCarBillID As Integer) As Boolean

        Dim strSQL As String = "Select CarBillStatus From TrkCarBill Where TrkCarBillID=" & lMyTrkCarBillID
        Dim rs As ADODB.Recordset = G_objService.DB_ExecSelectSQL(strSQL, False)
        Dim lStatus As Integer

        If rs.EOF = False Then
            lStatus = G_objService.SB_MyVal(rs.Fields("CarBillStatus").Value)
            If lStatus >= SysConst.TMSCarBillStatus.CarInTransit Then
                ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(SysConst.AllConstants.AllDisplayConstants.TMSCarBillStatus, lStatus) & ",不可操作!"
                Return False
            End If

            ' The person number comes from the logged-in session parameters of the service.
            strSQL = "Update TrkCarBill Set CarOverFlag=1,CarOverDate='" & G_objService.SB_GetTimeNow() & "',CarOverPersonNo='" & G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' Where TrkCarBillID=" & lMyTrkCarBillID
            G_objService.DB_ExecUpdateSQL(strSQL, False)

            Return SubMakeCarBillStatusChg(lMyTrkCarBillID, SysConst.TMSCarBillStatus.CarInTransit)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If

    End Function

    ''' <summary>
    ''' Moves the bill to CarArrive, stamping CarActArrDate, but only when every order on the bill
    ''' already has a TrkTrace row with CurrCBLStatus above 500. A bill with no trans bills gives
    ''' num 0 and is allowed.
    ''' </summary>
    Public Function MakeStatusArrive(ByVal lMyTrkCarBillID As Integer) As Boolean

        Dim lCarBillType As Integer = 0
        Dim strSQL As String = "Select CarBillStatus,CarBillType From TrkCarBill Where TrkCarBillID=" & lMyTrkCarBillID
        Dim rs As ADODB.Recordset = G_objService.DB_ExecSelectSQL(strSQL, False)
        Dim lStatus As Integer

        If rs.EOF = False Then
            lStatus = G_objService.SB_MyVal(rs.Fields("CarBillStatus").Value)
            If lStatus >= SysConst.TMSCarBillStatus.CarArrive Then
                ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(SysConst.AllConstants.AllDisplayConstants.TMSCarBillStatus, lStatus) & ",不可操作!"
                Return False
            End If

            Dim dt_Bill As DataTable = Nothing
            strSQL = ""
            ' num counts the bill's orders that have no trace with CurrCBLStatus above 500.
            strSQL = " select count(distinct TrkTransBill.OrderBillID)-count(distinct TrkTrace.OrderBillID) as num"
            strSQL += " from TrkTransBill"
            strSQL += " left join TrkTrace on TrkTrace.OrderBillID=TrkTransBill.OrderBillID "
            strSQL += " and CurrCBLStatus>500"
            strSQL += " where TrkTransBill.TrkCarBillID=" & lMyTrkCarBillID
            dt_Bill = G_objService.DB_ExecSelectSQLTable(strSQL, False)
            ' For example, a bill carrying orders 11, 12 and 13 where only 11 and 12 have such a
            ' trace gives 3 - 2 = 1, and arrival is refused. An empty result table is refused as
            ' well.
            If dt_Bill.Rows.Count < 1 OrElse G_objService.SB_MyVal(dt_Bill.Rows(0)("num")) > 0 Then
                ErrorMessage = "运单下存在无行程跟踪信息的订单，不可操作!"
                Return False
            End If

            lCarBillType = G_objService.SB_MyVal(rs.Fields("CarBillType").Value)

            strSQL = "Update TrkCarBill Set CarActArrDate='" & G_objService.SB_GetTimeNow() & "' Where TrkCarBillID=" & lMyTrkCarBillID
            rs = G_objService.DB_ExecSelectSQL(strSQL, False)

            Return SubMakeCarBillStatusChg(lMyTrkCarBillID, SysConst.TMSCarBillStatus.CarArrive)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If

    End Function

    ''' <summary>
    ''' Moves the bill to CarUnload when the stored status is below CarUnload; no other fields are
    ''' written.
    ''' </summary>
    Public Function MakeStatusUnload(ByVal lMyTrkCarBillID As Integer) As Boolean

        Dim strSQL As String = "Select CarBillStatus From TrkCarBill Where TrkCarBillID=" & lMyTrkCarBillID
        Dim rs As ADODB.Recordset = G_objService.DB_ExecSelectSQL(strSQL, False)
        Dim lStatus As Integer

        If rs.EOF = False Then
            lStatus = G_objService.SB_MyVal(rs.Fields("CarBillStatus").Value)

            If lStatus >= SysConst.TMSCarBillStatus.CarUnload Then
                ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(SysConst.AllConstants.AllDisplayConstants.TMSCarBillStatus, lStatus) & ",不可操作!"
                Return False
            End If
            Return SubMakeCarBillStatusChg(lMyTrkCarBillID, SysConst.TMSCarBillStatus.CarUnload)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If

    End Function

    ''' <summary>
    ''' Only tests whether the stored status is below CarSendSign and returns True if it is. It
    ''' writes no status, node or log; the sign-off state is reached elsewhere, for example by
    ''' SubCarBillClose setting 200 directly.
    ''' </summary>
    Public Function MakeStatusSendSign(ByVal lMyTrkCarBillID As Integer) As Boolean

        Dim strSQL As String = "Select CarBillStatus From TrkCarBill Where TrkCarBillID=" & lMyTrkCarBillID
        Dim rs As ADODB.Recordset = G_objService.DB_ExecSelectSQL(strSQL, False)
        Dim lStatus As Integer

        If rs.EOF = False Then
            lStatus = G_objService.SB_MyVal(rs.Fields("CarBillStatus").Value)

            If lStatus >= SysConst.TMSCarBillStatus.CarSendSign Then
                ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(SysConst.AllConstants.AllDisplayConstants.TMSCarBillStatus, lStatus) & ",不可操作!"
                Return False
            End If
            Return True
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If

    End Function

    ''' <summary>
    ''' Moves the bill to CarOver, first setting CarOverFlag to 1 and stamping the over date and
    ''' person. The node update then sets OrderNode10.
    ''' </summary>
    Public Function MakeStatusOver(ByVal lMyTrkCarBillID As Integer) As Boolean

        Dim strSQL As String = "Select CarBillStatus From TrkCarBill Where TrkCarBillID=" & lMyTrkCarBillID
        Dim rs As ADODB.Recordset = G_objService.DB_ExecSelectSQL(strSQL, False)
        Dim lStatus As Integer

        If rs.EOF = False Then
            lStatus = G_objService.SB_MyVal(rs.Fields("CarBillStatus").Value)

            If lStatus >= SysConst.TMSCarBillStatus.CarOver Then
                ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(SysConst.AllConstants.AllDisplayConstants.TMSCarBillStatus, lStatus) & ",不可操作!"
                Return False
            End If

            strSQL = "Update TrkCarBill Set CarOverFlag=1,CarOverDate='" & G_objService.SB_GetTimeNow() & "',CarOverPersonNo='" & G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' Where TrkCarBillID=" & lMyTrkCarBillID
            G_objService.DB_ExecUpdateSQL(strSQL, False)

            Return SubMakeCarBillStatusChg(lMyTrkCarBillID, SysConst.TMSCarBillStatus.CarOver)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If

    End Function

    ''' <summary>
    ''' Builds a new car bill from a comma-separated list of TrkStockIDs and stows every listed
    ''' stock onto it. Returns the new bill ID, or -1 with ErrorMessage set. The bill is created
    ''' from the order of the first stock row returned, using this object's CarBillType. If a later
    ''' stock fails to stow, -1 is returned but the new bill and everything stowed so far remain.
    ''' </summary>
    Public Function MakeCarStock(ByVal strTrkStockIDs As String) As Integer
        Dim rs As ADODB.Recordset
        Dim i As Integer

        Dim strTmpA As String = ""
        For i = 1 To G_objService.SB_SeperateGetCount(strTrkStockIDs, ",")
            Dim lTrkStockID As Integer = G_objService.SB_MyVal(G_objService.SB_SeperateGetItem(strTrkStockIDs, i, ","))
            ' IDs below 1 are dropped instead of failing the call.
            If lTrkStockID >= 1 Then
                strTmpA = strTmpA & " Or  TrkStock.TrkStockID=" & lTrkStockID
            End If
        Next

        If strTmpA.Length > 0 Then
            ' Right() removes the leading " Or " (four characters). For example, "5,0,7" gives "
            ' And ( TrkStock.TrkStockID=5 Or  TrkStock.TrkStockID=7)", with 0 dropped.
            strTmpA = " And (" & Right(strTmpA, strTmpA.Length - 4) & ")"
        Else
            ErrorMessage = "未找到对应的StockID!"
            Return -1
        End If

        ' This query only confirms that some listed stock still has remaining items and supplies
        ' an order for the new bill.
        Dim strSQL As String = "Select TrkStockItemID,TrkStock.TrkStockID,TrkStock.OrderBillID From TrkStockItem,TrkStock Where TrkStockItem.TrkStockID=TrkStock.TrkStockID And (StockItemInQty-StockItemOutQty)>0 " & strTmpA
        rs = G_objService.DB_ExecSelectSQL(strSQL, False)
        If rs.EOF Then
            ErrorMessage = "未找到库存!"
            Return -1
        End If

        Dim lMyTrkCarBillID As Integer = -1
        If G_objService.SB_MyVal(rs.Fields("OrderBillID").Value) > 0 Then
            lMyTrkCarBillID = SubMakeCarBillFromOBL(Me.G_objService, G_objService.SB_MyVal(rs.Fields("OrderBillID").Value), Me.CarBillType)
        End If
        If lMyTrkCarBillID < 1 Then
            ErrorMessage = "生成运单错误!"
            Return -1
        End If

        ' This second query has no remaining-quantity filter, so a listed stock with nothing left
        ' reaches MakeStowageStock, fails there with "stock not found", and ends the call with -1.
        strSQL = "Select TrkStock.TrkStockID,SubDepNo,SvcOrderBill.OrderBillID,SvcOrderBill.StatusOrderBillType From TrkStock,SvcOrderBill Where TrkStock.OrderBillID=SvcOrderBill.OrderBillID " & strTmpA
        rs = G_objService.DB_ExecSelectSQL(strSQL, False)

        Do While rs.EOF = False
            ' The stock's order SubDepNo is passed as the next-site number.
            If MakeStowageStock(lMyTrkCarBillID, G_objService.SB_MyVal(rs.Fields("TrkStockID").Value), G_objService.SB_MyTrim(rs.Fields("SubDepNo").Value)) = False Then
                Me.G_objService.Sys_WriteDebug("MakeCarStock", ErrorMessage & " StockID=" & G_objService.SB_MyVal(rs.Fields("TrkStockID").Value))
                Return -1
            End If
            rs.MoveNext()
        Loop

        Call G_MakeLogTMS(Me.G_objService, SysLogType.Log_TMS_OrderBill, "多票订单生成新运单(TrkStockID=" & strTrkStockIDs & ")", -1, lMyTrkCarBillID, -1, -1)
        Return lMyTrkCarBillID

    End Function

    ''' <summary>
    ''' Builds a new car bill from parallel comma-separated lists matched by position: stock item
    ''' IDs, quantities, weights and volumes. Validation and stowing failures return 0, but a failed
    ''' bill creation returns -1. Every listed quantity must be above zero, even at positions whose
    ''' ID is below 1 and is skipped.
    ''' </summary>
    Public Function MakeCarStockItems(ByVal strTrkStockItemIDs As String, ByVal strQtys As String, ByVal strWTs As String, ByVal strVols As String) As Integer

        Dim rs As ADODB.Recordset
        Dim i As Integer

        Dim strTmpA As String = ""
        For i = 1 To G_objService.SB_SeperateGetCount(strTrkStockItemIDs, ",")
            Dim lTrkStockItemID As Integer = G_objService.SB_MyVal(G_objService.SB_SeperateGetItem(strTrkStockItemIDs, i, ","))
            If lTrkStockItemID >= 1 Then
                strTmpA = strTmpA & " Or TrkStockItem.TrkStockItemID=" & lTrkStockItemID
            End If
            '2015-04-27
            Dim dItemQty As Decimal = G_objService.SB_MyVal(G_objService.SB_SeperateGetItem(strQtys, i, ","))
            If dItemQty <= 0 Then
                ErrorMessage = "数量不能为零!"
                Return 0
            End If

        Next

        If strTmpA.Length > 0 Then
            ' The prefix here is " Or " with one space, so Right() leaves
            ' "TrkStockItem.TrkStockItemID=..." directly after the opening bracket.
            strTmpA = " And (" & Right(strTmpA, strTmpA.Length - 4) & ")"
        Else
            ErrorMessage = "未找到对应的StockItemID!"
            Return 0
        End If

        Dim strSQL As String = "Select TrkStockItemID,TrkStock.TrkStockID,TrkStock.OrderBillID From TrkStockItem,TrkStock Where TrkStockItem.TrkStockID=TrkStock.TrkStockID And (StockItemInQty-StockItemOutQty)>0 " & strTmpA
        rs = G_objService.DB_ExecSelectSQL(strSQL, False)
        If rs.EOF Then
            ErrorMessage = "未找到库存!"
            Return 0
        End If

        Dim lMyTrkCarBillID As Integer = -1
        If G_objService.SB_MyVal(rs.Fields("OrderBillID").Value) > 0 Then
            ' As in MakeCarStock, the bill takes the order of the first returned stock row and
            ' this object's CarBillType.
            lMyTrkCarBillID = SubMakeCarBillFromOBL(Me.G_objService, G_objService.SB_MyVal(rs.Fields("OrderBillID").Value), Me.CarBillType)
        End If
        If lMyTrkCarBillID < 1 Then
            ErrorMessage = "生成运单错误!"
            Return -1
        End If

        Dim dQty As Decimal
        Dim dWT As Decimal
        Dim dVol As Decimal
        For i = 1 To G_objService.SB_SeperateGetCount(strTrkStockItemIDs, ",")
            Dim lTrkStockItemID As Integer = G_objService.SB_MyVal(G_objService.SB_SeperateGetItem(strTrkStockItemIDs, i, ","))
            If lTrkStockItemID >= 1 Then
                dQty = G_objService.SB_MyVal(G_objService.SB_SeperateGetItem(strQtys, i, ","))
                dWT = G_objService.SB_MyVal(G_objService.SB_SeperateGetItem(strWTs, i, ","))
                ' An empty or zero weight or volume becomes -1, so SubMakeCarStockItem derives it
                ' from the stock item's ratio. For example, with InQty 10 and InWT 500, a quantity
                ' of 2 with no weight stows 100. Quantities are always positive here, so the
                ' whole-stock branch is never taken.
                If dWT = 0 Then dWT = -1
                dVol = G_objService.SB_MyVal(G_objService.SB_SeperateGetItem(strVols, i, ","))
                If dVol = 0 Then dVol = -1
                ' An empty next-site string is passed. Stowing stops at the first failure, and the
                ' bill with its earlier items is kept.
                If MakeStowageStockItem(lMyTrkCarBillID, lTrkStockItemID, "", dQty, dWT, dVol) = False Then
                    Me.G_objService.Sys_WriteDebug("MakeCarStockItems", ErrorMessage & " StockItemID=" & lTrkStockItemID)
                    Return 0
                End If
            End If
        Next

        Call G_MakeLogTMS(Me.G_objService, SysLogType.Log_TMS_OrderBill, "多个货物生成新运单(TrkStockItemID=" & strTrkStockItemIDs & ")", -1, lMyTrkCarBillID, -1, -1)
        Return lMyTrkCarBillID
    End Function

    ''' <summary>
    ''' Reloads Me with the bill and, when it has a CarBillLinerNo, deletes all its TrkCarLiner rows
    ''' and rebuilds them from the liner definition. A missing bill or an empty liner number returns
    ''' False with a general data error. The delete comes first so that rebuilding does not
    ''' duplicate stops.
    ''' </summary>
    Public Function MakeDefLiner(ByVal lMyTrkCarBillID As Integer, ByVal lOpType As Integer) As Boolean

        If LoadFromDB(lMyTrkCarBillID) Then
            If CarBillLinerNo.Length > 0 Then
                Dim strSQL As String

                strSQL = "Delete TrkCarLiner Where TrkCarBillID=" & lMyTrkCarBillID
                G_objService.DB_ExecUpdateSQL(strSQL, False)

                SubMakeDefSite(lMyTrkCarBillID, CarBillLinerNo)
                Return True
            End If
        End If

        ErrorMessage = "数据错误，请检查!"
        Return False

    End Function

    ''' <summary>
    ''' Writes the given status directly, with no ordering check (the MakeStatus callers do that).
    ''' It then makes sure the bill has a SvcOrderNode row and sets the node flag, person and date
    ''' that match the status. Stowage sets node 2, BeginLoad node 3, Depart and InTransit nodes 4
    ''' and 5, Transit node 6, Arrive node 7, Unload node 8, SendSign node 9 and Over node 10; any
    ''' other status, such as Ready or EndLoad, sets no node. UpdateNode and an OrderBill log
    ''' follow.
    ''' </summary>
    Public Function SubMakeCarBillStatusChg(lMyTrkCarBillID As Integer, lMyStatus As SysConst.TMSCarBillStatus, Optional strDate As String = "", Optional bMakeTrace As Boolean = False) As Boolean
        Dim strSQL As String
        strSQL = "Update TrkCarBill Set CarBillStatus=" & lMyStatus & " Where TrkCarBillID=" & lMyTrkCarBillID
        If G_objService.DB_ExecUpdateSQL(strSQL, False) Then
            Dim dt_order As DataTable = Nothing
            strSQL = "select * from SvcOrderNode where TrkCarBillID=" & lMyTrkCarBillID
            dt_order = G_objService.DB_ExecSelectSQLTable(strSQL, False)
            ' The row is inserted only when none exists, so the node update below always has a row
            ' to change and repeated changes never add a second row.
            If dt_order.Rows.Count <= 0 Then
                strSQL = "insert into SvcOrderNode  (TrkCarBillID) values(" & lMyTrkCarBillID & ")"
                G_objService.DB_ExecUpdateSQL(strSQL, False)
            End If
            Select Case lMyStatus
                Case SysConst.TMSCarBillStatus.CarStowage
                    strSQL = "update SvcOrderNode set OrderNode2Flag =1 ,OrderNode2PersonNo ='" & G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode2Date ='" & Now() & "'"
                Case SysConst.TMSCarBillStatus.CarBeginLoad
                    strSQL = "update SvcOrderNode set OrderNode3Flag =1 ,OrderNode3PersonNo ='" & G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode3Date ='" & Now() & "'"
                Case SysConst.TMSCarBillStatus.CarDepart
                    ' Depart and InTransit write identical node updates, so either one marks both
                    ' nodes 4 and 5.
                    strSQL = "update SvcOrderNode set OrderNode4Flag =1 ,OrderNode4PersonNo ='" & G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode4Date ='" & Now() & "', OrderNode5Flag =1 ,OrderNode5PersonNo ='" & G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode5Date ='" & Now() & "'"
                Case SysConst.TMSCarBillStatus.CarInTransit
                    strSQL = "update SvcOrderNode set OrderNode4Flag =1 ,OrderNode4PersonNo ='" & G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode4Date ='" & Now() & "', OrderNode5Flag =1 ,OrderNode5PersonNo ='" & G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode5Date ='" & Now() & "'"
                Case SysConst.TMSCarBillStatus.CarTransit
                    strSQL = "update SvcOrderNode set OrderNode6Flag =1 ,OrderNode6PersonNo ='" & G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode6Date ='" & Now() & "'"
                Case SysConst.TMSCarBillStatus.CarArrive
                    strSQL = "update SvcOrderNode set OrderNode7Flag =1 ,OrderNode7PersonNo ='" & G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode7Date ='" & Now() & "'"
                Case SysConst.TMSCarBillStatus.CarUnload
                    strSQL = "update SvcOrderNode set OrderNode8Flag =1 ,OrderNode8PersonNo ='" & G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode8Date ='" & Now() & "'"
                Case SysConst.TMSCarBillStatus.CarSendSign
                    strSQL = "update SvcOrderNode set OrderNode9Flag =1 ,OrderNode9PersonNo ='" & G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode9Date ='" & Now() & "'"
                Case SysConst.TMSCarBillStatus.CarOver
                    strSQL = "update SvcOrderNode set OrderNode10Flag =1 ,OrderNode10PersonNo ='" & G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode10Date ='" & Now() & "'"
                Case Else
                    strSQL = ""
            End Select
            ' The WHERE clause is appended only when a node update was chosen, so unmapped
            ' statuses skip this step but still reach UpdateNode and the log.
            If Not strSQL = "" Then
                strSQL = strSQL + " where TrkCarBillID =" & lMyTrkCarBillID
                G_objService.DB_ExecUpdateSQL(strSQL, False)
            End If
            UpdateNode(lMyTrkCarBillID, lMyStatus)
            G_MakeLogTMS(Me.G_objService, SysLogType.Log_TMS_OrderBill, "运单状态操作至" & G_objService.CO_ConvertToString(SysConst.AllConstants.AllDisplayConstants.TMSCarBillStatus, lMyStatus), -1, lMyTrkCarBillID, -1, -1)
            Return True
        Else
            ' When the status UPDATE itself fails, the service's error text is copied, and no
            ' node, UpdateNode or log work is done.
            ErrorMessage = G_objService.ErrorMessage
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves the bill to CarReady when the stored status is below it. CarReady has no node flag in
    ''' SubMakeCarBillStatusChg, so only the status, UpdateNode and the log change.
    ''' </summary>
    Public Function MakeStatusReady(ByVal lMyTrkCarBillID As Integer) As Boolean

        Dim strSQL As String = "Select CarBillStatus From TrkCarBill Where TrkCarBillID=" & lMyTrkCarBillID
        Dim rs As ADODB.Recordset = G_objService.DB_ExecSelectSQL(strSQL, False)
        Dim lStatus As Integer

        If rs.EOF = False Then
            lStatus = G_objService.SB_MyVal(rs.Fields("CarBillStatus").Value)

            If lStatus >= SysConst.TMSCarBillStatus.CarReady Then
                ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(SysConst.AllConstants.AllDisplayConstants.TMSCarBillStatus, lStatus) & ",不可操作!"
                Return False
            End If

            Return SubMakeCarBillStatusChg(lMyTrkCarBillID, SysConst.TMSCarBillStatus.CarReady)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If

    End Function

    ''' <summary>
    ''' Moves the bill to CarBeginLoad, which sets node 3 through SubMakeCarBillStatusChg, when the
    ''' stored status is below CarBeginLoad.
    ''' </summary>
    Public Function MakeStatusBeginLoad(ByVal lMyTrkCarBillID As Integer) As Boolean

        Dim strSQL As String = "Select CarBillStatus From TrkCarBill Where TrkCarBillID=" & lMyTrkCarBillID
        Dim rs As ADODB.Recordset = G_objService.DB_ExecSelectSQL(strSQL, False)
        Dim lStatus As Integer

        If rs.EOF = False Then
            lStatus = G_objService.SB_MyVal(rs.Fields("CarBillStatus").Value)

            If lStatus >= SysConst.TMSCarBillStatus.CarBeginLoad Then
                ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(SysConst.AllConstants.AllDisplayConstants.TMSCarBillStatus, lStatus) & ",不可操作!"
                Return False
            End If

            Return SubMakeCarBillStatusChg(lMyTrkCarBillID, SysConst.TMSCarBillStatus.CarBeginLoad)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If

    End Function

    ''' <summary>
    ''' Moves the bill to CarEndLoad when the stored status is below it. This status sets no
    ''' SvcOrderNode flag.
    ''' </summary>
    Public Function MakeStatusEndLoad(ByVal lMyTrkCarBillID As Integer) As Boolean

        Dim strSQL As String = "Select CarBillStatus From TrkCarBill Where TrkCarBillID=" & lMyTrkCarBillID
        Dim rs As ADODB.Recordset = G_objService.DB_ExecSelectSQL(strSQL, False)
        Dim lStatus As Integer

        If rs.EOF = False Then
            lStatus = G_objService.SB_MyVal(rs.Fields("CarBillStatus").Value)

            If lStatus >= SysConst.TMSCarBillStatus.CarEndLoad Then
                ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(SysConst.AllConstants.AllDisplayConstants.TMSCarBillStatus, lStatus) & ",不可操作!"
                Return False
            End If

            Return SubMakeCarBillStatusChg(lMyTrkCarBillID, SysConst.TMSCarBillStatus.CarEndLoad)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If

    End Function

    ''' <summary>
    ''' Moves the bill to CarTransit, which sets node 6, when the stored status is below CarTransit.
    ''' </summary>
    Public Function MakeStatusTransit(ByVal lMyTrkCarBillID As Integer) As Boolean

        Dim strSQL As String = "Select CarBillStatus From TrkCarBill Where TrkCarBillID=" & lMyTrkCarBillID
        Dim rs As ADODB.Recordset = G_objService.DB_ExecSelectSQL(strSQL, False)
        Dim lStatus As Integer

        If rs.EOF = False Then
            lStatus = G_objService.SB_MyVal(rs.Fields("CarBillStatus").Value)

            If lStatus >= SysConst.TMSCarBillStatus.CarTransit Then
                ErrorMessage = "当前状态为" & G_objService.CO_ConvertToString(SysConst.AllConstants.AllDisplayConstants.TMSCarBillStatus, lStatus) & ",不可操作!"
                Return False
            End If

            Return SubMakeCarBillStatusChg(lMyTrkCarBillID, SysConst.TMSCarBillStatus.CarTransit)
        Else
            ErrorMessage = "装载数据错误!"
            Return False
        End If

    End Function

    ''' <summary>
    ''' Saves a new TrkTrace copied from the passed trace, then re-pointed to this bill with the
    ''' given status and marked as coming from departure. Any exception, including a cast failure
    ''' when oTrace is not a TrkTrace, is only written to the debug log, so departure continues
    ''' without a trace.
    ''' </summary>
    Private Sub SubMakeTrace(ByVal oTrace As Object, ByVal lMyTrkCarBillID As Integer, ByVal lMyCarBillStatus As Integer)
        Try
            Dim objT As AWTruckBase.TrkTrace = oTrace

            Dim obj As New AWTruckBase.TrkTrace
            obj.SetService(Me.G_objService)
            ' MakeCopy fills obj from objT first, so the three assignments that follow override
            ' the copied bill ID, status and source type.
            obj.MakeCopy(objT, obj)
            obj.TrkCarBillID = lMyTrkCarBillID
            obj.CurrCBLStatus = lMyCarBillStatus
            obj.TraceFromType = SysConst.TMSTraceFromMode.cst_TraceFromDepart
            obj.SaveToDB()


        Catch ex As Exception
            Me.G_objService.Sys_WriteDebug("CarBill_SubMakeCarTrace", ex.Message)
        End Try
    End Sub

    Public Function MakeLoading(ByVal lMyTrkCarBillID As Integer, ByVal lMyTrkStockItemID As Integer, ByVal strMyNextSiteNo As String, ByVal dQty As Double, ByVal dWT As Double, ByVal dVol As Double) As Integer
        Dim rs As Recordset
        Dim strSQL As String = ""
        strSQL = "Select"
        strSQL += vbCrLf & "    distinct TrkStock.OrderBillID"
        strSQL += vbCrLf & "From"
        strSQL += vbCrLf & "    TrkStockItem Inner join TrkStock on TrkStockItem.TrkStockID=TrkStock.TrkStockID"
        strSQL += vbCrLf & "    And TrkStockItem.TrkStockItemID=" & lMyTrkStockItemID
        rs = G_objService.DB_ExecSelectSQL(strSQL, False)
        Dim lMyOrderBillID As Integer = 0
        If rs.EOF = False Then
            lMyOrderBillID = G_objService.SB_MyVal(rs.Fields("OrderBillID").Value)
        End If

        Return -1
    End Function
    ''' <summary>
    ''' Creates fee records for the order behind a stock item from a fee-group template. The liner
    ''' name is built as "&lt;load province&gt;-&lt;destination province&gt;" from the order's port.
    ''' The first MTFeeGroup whose liner has that name and whose customer is the bill's
    ''' TruckCarrierNo is used. Returns True once a template is found, whatever the individual saves
    ''' do, and False when no template matches.
    ''' </summary>
    Public Function GenerateFee(ByVal lMyTrkCarBillID As Integer, ByVal lMyTrkStockItemID As Integer) As Boolean
        Dim fee As New FunMakeFee()
        Dim lMyOrderBillID As Integer
        fee.SetService(G_objService)
        lMyOrderBillID = -1

        Dim rs As Recordset
        Dim rsA As Recordset
        Dim rsB As Recordset
        Dim strSQL As String
        Dim strSQL2 As String

        strSQL = "select OrderBillID from TrkStock,TrkStockItem where TrkStock.TrkStockID=TrkStockItem.TrkStockID And TrkStockItem.TrkStockItemID=" & lMyTrkStockItemID

        rsB = G_objService.DB_ExecSelectSQL(strSQL, False)
        If rsB.EOF Then
            ErrorMessage = "未找到对应订单，数据错误!"
            Return False
        Else
            lMyOrderBillID = G_objService.SB_MyVal(rsB.Fields("OrderBillID").Value)
        End If
        strSQL2 = "select destprovince.PROVINCENAMEC  as 'begin', DELIVERYPNO.PROVINCENAMEC as 'end'   from SvcOrderBill "
        strSQL2 = strSQL2 & " left join SvcOrderPort on SVCORDERBILL.ORDERPORTID=SVCORDERPORT.ORDERPORTID"
        strSQL2 = strSQL2 & " left join MTProvince as destprovince on SvcOrderPort.LoadProvinceNo   =destprovince .PROVINCENO"
        strSQL2 = strSQL2 & " left join MTPROVINCE AS DELIVERYPNO on SVCORDERPORT.DESTPROVINCENO = DELIVERYPNO.PROVINCENO where orderbillid='" & lMyOrderBillID & "'"
        rsA = G_objService.DB_ExecSelectSQL(strSQL2, False)
        Dim strLinerName As String = ""
        If rsA.EOF = False Then
            ' Quotes in the province names are doubled and the whole name is wrapped in quotes,
            ' ready to be compared with LinerNameC.
            strLinerName = strLinerName & "'" & Replace(rsA.Fields("begin").Value & "-" & rsA.Fields("end").Value, "'", "''") & "'"
        End If

        strSQL = "select top 1 FeeGroupNo from MTFeeGroup "
        strSQL = strSQL & "where LinerNo=(select LinerNo from MTLiner where LinerNameC=" & strLinerName & ")"
        strSQL = strSQL & "and MTFeeGroup.CustomerNo=(select TruckCarrierNo from TrkCarBill where TrkCarBillID='" & lMyTrkCarBillID & "')"
        rs = G_objService.DB_ExecSelectSQL(strSQL, False)
        If rs.EOF = False Then

            ' The price items are loaded for this order, and each one becomes one FinFee below,
            ' written to both its account part and its fee part.
            fee.LoadFromFMSFeeGroup(rs.Fields("FeeGroupNo").Value, 0, lMyOrderBillID, 0)
            '通过订单号来生成模板
            Dim obj As New FinFee
            obj.SetService(G_objService)
            Dim i As Integer
            For i = 0 To fee.PriceFeeItems.Count - 1
                obj.ClearData()
                obj.Obj_Acc.OrderBillID = lMyOrderBillID
                obj.Obj_Fee.OrderBillID = lMyOrderBillID
                ' Numeric template values are copied only when they are zero or more, so a
                ' negative value leaves the cleared default. The Length >= 0 tests on the text
                ' fields pass for any non-null string, so note, class and profit centre are copied
                ' as they are.
                If fee.PriceFeeItems(i).FeeObjectNo >= 0 Then
                    obj.Obj_Acc.FeeObjectNo = fee.PriceFeeItems(i).FeeObjectNo
                    obj.Obj_Fee.FeeObjectNo = fee.PriceFeeItems(i).FeeObjectNo
                End If
                If fee.PriceFeeItems(i).FeeTypeNo >= 0 Then
                    obj.Obj_Acc.FeeTypeNo = fee.PriceFeeItems(i).FeeTypeNo
                    obj.Obj_Fee.FeeTypeNo = fee.PriceFeeItems(i).FeeTypeNo
                End If
                If fee.PriceFeeItems(i).UnitPrice >= 0 Then
                    obj.Obj_Acc.UnitPrice = fee.PriceFeeItems(i).UnitPrice
                    obj.Obj_Fee.UnitPrice = fee.PriceFeeItems(i).UnitPrice
                End If
                If fee.PriceFeeItems(i).Unit >= 0 Then
                    obj.Obj_Acc.Unit = fee.PriceFeeItems(i).Unit
                    obj.Obj_Fee.Unit = fee.PriceFeeItems(i).Unit
                End If
                If fee.PriceFeeItems(i).FeeAmount >= 0 Then
                    obj.Obj_Acc.TotalFeeAmount = fee.PriceFeeItems(i).FeeAmount
                    obj.Obj_Fee.FeeAmount = fee.PriceFeeItems(i).FeeAmount
                End If
                If fee.PriceFeeItems(i).CurrencyType >= 0 Then
                    obj.Obj_Acc.CurrencyType = fee.PriceFeeItems(i).CurrencyType
                    obj.Obj_Fee.CurrencyType = fee.PriceFeeItems(i).CurrencyType
                End If
                If fee.PriceFeeItems(i).AccountType >= 0 Then
                    obj.Obj_Acc.AccountType = fee.PriceFeeItems(i).AccountType
                    obj.Obj_Fee.AccountType = fee.PriceFeeItems(i).AccountType
                End If
                If fee.PriceFeeItems(i).FeeNote.Length >= 0 Then
                    obj.Obj_Acc.AccountNote = fee.PriceFeeItems(i).FeeNote
                    obj.Obj_Fee.FeeNote = fee.PriceFeeItems(i).FeeNote
                End If
                If fee.PriceFeeItems(i).FeePayType >= 0 Then
                    obj.Obj_Fee.FeePayType = fee.PriceFeeItems(i).FeePayType
                End If
                If fee.PriceFeeItems(i).ClassNo.Length >= 0 Then
                    obj.Obj_Fee.ClassNo = fee.PriceFeeItems(i).ClassNo
                End If


                If fee.PriceFeeItems(i).TaxAmount >= 0 Then
                    obj.Obj_Acc.TaxAmount = fee.PriceFeeItems(i).TaxAmount
                End If
                If fee.PriceFeeItems(i).UnitType <> 0 Then
                    obj.Obj_Acc.UnitType = fee.PriceFeeItems(i).UnitType
                End If
                ' The exchange rate for the item's currency, today's date and the user's
                ' department is looked up, and it is applied only when it is zero or more.
                If FinFee.GetExchRate(Me.G_objService, 0, fee.PriceFeeItems(i).CurrencyType, Now(), Me.G_objService.LG_GetParaStr(LGParaType.DepNo)) >= 0 Then
                    obj.Obj_Acc.ExchangeRate = FinFee.GetExchRate(Me.G_objService, 0, fee.PriceFeeItems(i).CurrencyType, Now(), Me.G_objService.LG_GetParaStr(LGParaType.DepNo))
                End If
                If fee.PriceFeeItems(i).ProfitCenterNo.Length >= 0 Then
                    obj.Obj_Acc.Costcenter = fee.PriceFeeItems(i).ProfitCenterNo
                End If

                ' A fee not marked new is saved directly. A new fee gets making date, person and
                ' department, and is saved only when its amount is non-zero and fee object, fee
                ' type and cost centre are all filled; otherwise that price item is skipped
                ' without an error.
                If Not obj.Obj_Acc.ObjStatus = SysConst.SysObjStatusConstants.ObjStatusNew Then
                    obj.SaveToDBNew()
                Else
                    obj.Obj_Acc.MakingDate = Now()
                    obj.Obj_Acc.MakingPersonNo = Me.G_objService.LG_GetParaStr(LGParaType.PerNo)
                    obj.Obj_Acc.DepartmentNo = Me.G_objService.LG_GetParaStr(LGParaType.DepNo)

                    If obj.Obj_Acc.TotalFeeAmount <> 0 And Len(obj.Obj_Acc.FeeObjectNo) > 0 And Len(obj.Obj_Acc.FeeTypeNo) > 0 And Len(obj.Obj_Acc.Costcenter) > 0 Then
                        obj.SaveToDBNew()
                    End If
                End If

            Next
            Return True
        Else
            G_objService.Sys_WriteDebug("没有合适的费用模板", "没有合适的费用模板")
            ErrorMessage = "没有合适的费用模板"
            Return False
        End If

    End Function
    ''' <summary>
    ''' Writes a carrier-change log for each TrkTransBill row of the bill, naming the old and new
    ''' carriers by their MTObject names. A carrier number with no MTObject row leaves its name
    ''' empty in the text. An order with two trans bills on the bill is logged twice. Always returns
    ''' True.
    ''' </summary>
    Public Function AddLog1(ByVal lMyTrkCarBillID As Integer, ByVal TruckCarrierNo1 As Integer, ByVal TruckCarrierNo2 As Integer) As Boolean
        Dim oldcomp As String = ""
        Dim newcomp As String = ""
        Dim rs As Recordset
        Dim rsA As DataTable
        Dim strSQL As String
        strSQL = "select ObjectNameC from MTObject where ObjectNo =" & TruckCarrierNo1
        rs = G_objService.DB_ExecSelectSQL(strSQL, False)
        If rs.EOF = False Then
            oldcomp = rs.Fields("ObjectNameC").Value
        End If
        strSQL = "select ObjectNameC from MTObject where ObjectNo =" & TruckCarrierNo2
        rs = G_objService.DB_ExecSelectSQL(strSQL, False)
        If rs.EOF = False Then
            newcomp = rs.Fields("ObjectNameC").Value
        End If
        strSQL = "select OrderBillID from TrkTransBill where TrkCarBillID=" & lMyTrkCarBillID
        rsA = G_objService.DB_ExecSelectSQLTable(strSQL, False)
        If rsA.Rows.Count > 0 Then
            Dim i As Integer
            Dim lMyOrderBillID As Integer
            For i = 0 To rsA.Rows.Count - 1
                lMyOrderBillID = rsA.Rows(i)(0)
                G_MakeLogTMS(Me.G_objService, SysLogType.Log_TMS_OrderBill, "运单下运输公司已从" & oldcomp & "更改为" & newcomp, lMyOrderBillID, lMyTrkCarBillID, -1, -1)
            Next
        End If

        Return True
    End Function
    ''' <summary>
    ''' Splits a carrier fee across the orders on a car bill in proportion to weight. The total is
    ''' CarTotalWT multiplied by the unit price of a matching fee-template row, raised to MinFee if
    ''' lower. Each trans bill's share is its TransBillWT divided by CarTotalWT, rounded to two
    ''' decimals, with the last share taking the rounding remainder. Every share is saved as a
    ''' confirmed, system-made payable fee tagged with the car bill. The call is refused when a
    ''' system share of fee type '386' already exists for the bill.
    ''' </summary>
    Public Function ShareCarBillFee(ByVal lMyTrkCarBillID As Integer) As Boolean
        Dim fee As New FinFee
        fee.SetService(Me.G_objService)
        Dim strSQL As String
        Dim i As Integer

        '2014-06-28 获取费用模板的分摊
        Dim dCarBillWT As Decimal
        Dim strLinerNo As String
        Dim strCustomerNo As String
        Dim lReceiptType As Integer
        Dim lCarTypeNo As Integer
        Dim strFeeGroupNo As String

        Dim lTransOrderBillID As Integer
        Dim dUnPrice As Decimal
        Dim dFeeAmount As Decimal
        Dim dSumFeeAmount As Decimal
        Dim sFeeTypeNo As String
        Dim dBillWT As Decimal
        Dim i1 As Integer
        Dim dPerTaxFee As Decimal
        Dim dTotalTaxFee As Decimal
        Dim iTaxAmount As Integer

        If lMyTrkCarBillID <= 0 Then
            ErrorMessage = "费用分摊失败，请指定运单号！"
            Return False
        End If

        Dim dt_Share As DataTable = Nothing
        strSQL = ""
        strSQL += vbCrLf & "Select "
        strSQL += vbCrLf & vbTab & "COUNT(*) Num"
        strSQL += vbCrLf & "From "
        strSQL += vbCrLf & vbTab & "SvcOrderFee inner join SvcAccount on  SvcOrderFee.AccountID=SvcAccount.AccountID"
        strSQL += vbCrLf & "Where "
        ' The guard counts only rows with CreditDebitType 0, FeeTypeNo '386' and MakingPersonNo
        ' 'System' on this bill; shares saved with another fee type do not block a rerun.
        strSQL += vbCrLf & vbTab & "SvcAccount.CreditDebitType=0 And SvcAccount.FeeTypeNo='386' And SvcAccount.MakingPersonNo='System'   And TrkCarBillID=" & lMyTrkCarBillID

        dt_Share = G_objService.DB_ExecSelectSQLTable(strSQL, False)
        If Not dt_Share Is Nothing Then
            If dt_Share.Rows.Count > 0 Then
                If dt_Share.Rows(0)("Num") > 0 Then
                    ErrorMessage = "已存在费用模板分摊，不可重复添加！"
                    Return False
                End If
            End If
        End If

        dCarBillWT = 0
        strLinerNo = ""
        strCustomerNo = ""
        lReceiptType = -1
        lCarTypeNo = -1
        strFeeGroupNo = ""
        If LoadFromDB(lMyTrkCarBillID) = True Then
            dCarBillWT = CarTotalWT
            strLinerNo = CarBillLinerNo
            strCustomerNo = TruckCarrierNo
            lReceiptType = ReceiptType
            lCarTypeNo = CarTypeNo
            ' When the bill's OPNote is filled it is used as the fee group number. Otherwise the
            ' group is found from the liner, the carrier and ReceiptType as InnerType.
            strFeeGroupNo = OPNote
        End If

        ' A liner is required only when no fee group is given in OPNote; the carrier is always
        ' required because each share is billed to it.
        If strFeeGroupNo.Length <= 0 Then
            If strLinerNo.Length <= 0 Then
                ErrorMessage = "费用分摊失败，请指定运单线路！"
                Return False
            End If
        End If

        If strCustomerNo.Length <= 0 Then
            ErrorMessage = "费用分摊失败，请指定运单物流商信息！"
            Return False
        End If

        ' A bill with zero weight cannot be split and is refused. CarTotalWT is the total
        ' MakeTotal wrote from the trans items.
        If dCarBillWT > 0 Then
            strSQL = ""
            Dim dt_FeeGroup As DataTable = Nothing
            dSumFeeAmount = 0
            dFeeAmount = 0
            sFeeTypeNo = ""
            dUnPrice = 0
            iTaxAmount = 0
            dSumFeeAmount = dCarBillWT
            strSQL = ""
            strSQL += vbCrLf & "Select DISTINCT"
            strSQL += vbCrLf & vbTab & "TsInputFee.FeeTypeNo"
            strSQL += vbCrLf & "    ,TsInputFee.UnitPrice"
            strSQL += vbCrLf & "    ,TsInputFee.UnitPriceCC"
            strSQL += vbCrLf & "    ,TsInputFee.MinFee"
            strSQL += vbCrLf & "    ,TsInputFee.TaxAmount"
            strSQL += vbCrLf & "From "
            strSQL += vbCrLf & vbTab & "MTFeeGroup Inner Join TsInputFee On MTFeeGroup.FeeGroupNo=TsInputFee.FeeGroupNo"
            strSQL += vbCrLf & "Where "
            strSQL += vbCrLf & "    FeeGroupType=3 "

            If strFeeGroupNo.Length > 0 Then
                strSQL += vbCrLf & "   And MTFeeGroup.FeeGroupNo='" & Replace(strFeeGroupNo, "'", "''") & "'"
            Else
                strSQL += vbCrLf & vbTab & "And MTFeeGroup.LinerNo='" & Replace(strLinerNo, "'", "''") & "' And MTFeeGroup.CustomerNo='" & Replace(strCustomerNo, "'", "''") & "'"
                strSQL += vbCrLf & "    And MTFeeGroup.InnerType=" & lReceiptType
            End If
            ' The weight must fall in the band StkFromDayCount < weight <= StkToDayCount. For
            ' example, 1200 matches a band from 1000 to 2000, and also a band from 800 to 1200,
            ' but not a band from 1200 to 2000.
            strSQL += vbCrLf & vbTab & "And (StkToDayCount >=  " & dSumFeeAmount & " and StkFromDayCount <  " & dSumFeeAmount & ")"

            dt_FeeGroup = G_objService.DB_ExecSelectSQLTable(strSQL, False)
            If Not dt_FeeGroup Is Nothing Then

                If (dt_FeeGroup.Rows.Count > 0) Then
                    For i = 0 To dt_FeeGroup.Rows.Count - 1
                        ' Example: a weight of 1200 at UnitPrice 0.5 gives 600, and a MinFee of
                        ' 800 lifts it to 800. When UnitPrice is zero or less, UnitPriceCC is used
                        ' instead.
                        If (dt_FeeGroup.Rows(i)("UnitPrice") > 0) Then
                            dFeeAmount = dSumFeeAmount * dt_FeeGroup.Rows(i)("UnitPrice")
                            dUnPrice = dt_FeeGroup.Rows(i)("UnitPrice")
                        Else
                            dFeeAmount = dSumFeeAmount * dt_FeeGroup.Rows(i)("UnitPriceCC")
                            dUnPrice = dt_FeeGroup.Rows(i)("UnitPriceCC")
                        End If
                        If dFeeAmount < dt_FeeGroup.Rows(i)("MinFee") Then
                            dFeeAmount = dt_FeeGroup.Rows(i)("MinFee")
                        End If
                        ' Each matching template row produces its own fee type and a full set of
                        ' shares, so two matching rows give two shares per trans bill.
                        iTaxAmount = dt_FeeGroup.Rows(i)("TaxAmount")
                        sFeeTypeNo = dt_FeeGroup.Rows(i)("FeeTypeNo")
                        dBillWT = 0
                        dPerTaxFee = 0
                        dTotalTaxFee = 0
                        lTransOrderBillID = 0

                        strSQL = ""
                        Dim dt_TransBill As DataTable = Nothing
                        strSQL = ""
                        strSQL += vbCrLf & "Select"
                        strSQL += vbCrLf & vbTab & "TrkTransBill.TransBillWT"
                        strSQL += vbCrLf & vbTab & ",TrkTransBill.OrderBillID"
                        strSQL += vbCrLf & "From "
                        strSQL += vbCrLf & vbTab & "TrkCarBill Inner Join TrkTransBill On TrkCarBill.TrkCarBillID=TrkTransBill.TrkCarBillID"
                        strSQL += vbCrLf & "Where "
                        strSQL += vbCrLf & vbTab & "TrkCarBill.TrkCarBillID=" & lMyTrkCarBillID

                        dt_TransBill = G_objService.DB_ExecSelectSQLTable(strSQL, False)
                        If Not dt_TransBill Is Nothing Then
                            If dt_TransBill.Rows.Count > 0 Then
                                For i1 = 0 To dt_TransBill.Rows.Count - 1
                                    ' Each share is filed against the trans bill's order and tagged
                                    ' with this car bill.
                                    lTransOrderBillID = dt_TransBill.Rows(i1)("OrderBillID")
                                    ' The ratio is each trans bill's weight over the car bill
                                    ' weight. For example, trans bills of 300, 300 and 600 on a
                                    ' 1200 bill give 0.25, 0.25 and 0.5.
                                    dBillWT = dt_TransBill.Rows(i1)("TransBillWT") / dCarBillWT
                                    dPerTaxFee = FormatNumber(dFeeAmount * dBillWT, 2)
                                    dTotalTaxFee = dTotalTaxFee + dPerTaxFee
                                    ' Rounding remainder example: a fee of 100 split three equal
                                    ' ways gives 33.33 + 33.33, and the last share becomes 33.34,
                                    ' so the shares add up to exactly 100.
                                    If i1 = dt_TransBill.Rows.Count - 1 Then
                                        If dTotalTaxFee <> dFeeAmount Then
                                            dPerTaxFee = dPerTaxFee + (dFeeAmount - dTotalTaxFee)
                                        End If
                                    End If

                                    fee.SetService(Me.G_objService)
                                    fee.ClearData()
                                    ' The single fee object is cleared and marked new on each
                                    ' pass, so every share is saved as a separate record.
                                    fee.ObjStatus = SysObjStatusConstants.ObjStatusNew

                                    fee.Obj_Fee.OrderBillID = lTransOrderBillID
                                    fee.Obj_Fee.TrkCarBillID = lMyTrkCarBillID
                                    fee.Obj_Acc.OrderBillID = lTransOrderBillID
                                    fee.Obj_Acc.InnerType = 100
                                    fee.Obj_Acc.SectionNo = Me.G_objService.LG_GetParaStr(LGParaType.SecNo)
                                    fee.Obj_Acc.FeeObjectNo = strCustomerNo
                                    fee.Obj_Acc.FeeTypeNo = sFeeTypeNo
                                    fee.Obj_Fee.FeeObjectNo = strCustomerNo
                                    fee.Obj_Fee.FeeTypeNo = sFeeTypeNo
                                    fee.Obj_Acc.LatestDate = Now()
                                    fee.Obj_Acc.LatestPersonNo = Me.G_objService.LG_GetParaStr(LGParaType.PerNo)
                                    fee.Obj_Acc.MakingDate = Now()
                                    fee.Obj_Acc.MakingPersonNo = "System"
                                    fee.Obj_Acc.DepartmentNo = Me.G_objService.LG_GetParaStr(LGParaType.DepNo)
                                    fee.Obj_Fee.LatestDate = Now()
                                    fee.Obj_Fee.LatestPersonNo = Me.G_objService.LG_GetParaStr(LGParaType.PerNo)
                                    fee.Obj_Fee.MakingDate = Now()
                                    fee.Obj_Fee.MakingPersonNo = "System"
                                    fee.Obj_Acc.DepartmentNo = Me.G_objService.LG_GetParaStr(LGParaType.DepNo)
                                    fee.Obj_Acc.CreditDebitType = 0
                                    fee.Obj_Acc.UnitPrice = dUnPrice
                                    ' Unit holds the share of the weight. For example, 1200 × 0.25
                                    ' gives 300 at the template unit price.
                                    fee.Obj_Acc.Unit = dSumFeeAmount * dBillWT
                                    fee.Obj_Acc.TotalFeeAmount = dPerTaxFee
                                    fee.Obj_Fee.CreditDebitType = 0
                                    fee.Obj_Fee.UnitPrice = dUnPrice
                                    fee.Obj_Fee.Unit = dSumFeeAmount * dBillWT
                                    fee.Obj_Fee.FeeAmount = dPerTaxFee
                                    fee.Obj_Acc.TaxRateType = iTaxAmount
                                    ' With TaxRateType 1060, a share of 106.00 gives
                                    ' TotalTaxAmount 100.00 and TaxAmount 6.00.
                                    ' A TaxRateType of 0 leaves both tax fields at 0.
                                    If fee.Obj_Acc.TaxRateType > 0 Then
                                        fee.Obj_Acc.TotalTaxAmount = fee.Obj_Acc.TotalFeeAmount / (fee.Obj_Acc.TaxRateType / 1000)
                                        fee.Obj_Acc.TaxAmount = fee.Obj_Acc.TotalFeeAmount - fee.Obj_Acc.TotalTaxAmount
                                    End If
                                    fee.Obj_Acc.ConfirmDate = Now()
                                    fee.Obj_Acc.ConfirmFlag = 1
                                    fee.Obj_Acc.ConfirmPersonNo = "System"
                                    ' InitAmount keeps the full undivided fee on every share.
                                    fee.Obj_Fee.InitAmount = dFeeAmount
                                    '保存验证信息
                                    If fee.SaveToDBNew() = False Then
                                        ErrorMessage = "费用分摊保存失败"
                                        Return False
                                    End If
                                Next
                            End If
                        End If
                    Next
                Else
                    ErrorMessage = "费用分摊失败，未找到对应的费用模板！"
                    Return False
                End If
            End If
        Else
            ErrorMessage = "费用分摊失败，运单下无货物明细！不可分摊费用信息"
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Confirms, cancels or deletes a car bill's fees of one fee object and fee type, both given by
    ''' display name. Flag 3 deletes, and the other flags are passed to FinFee.ChangeConfirmFlag.
    ''' Fees matching the bill are handled first, then fees of the same object and type on the
    ''' bill's own OrderBillID. The action prefix stays in ErrorMessage even on success, so callers
    ''' must rely on the return value.
    ''' </summary>
    Public Function CarBillChangeConfirmFlag(ByVal lMyTrkCarBillID As Integer, strMyFeeTypeName As String, strMyFeeObjName As String, ByVal lMyChangeConfirmFlag As Integer) As Boolean
        If lMyChangeConfirmFlag = 0 Then
            ErrorMessage = "费用确定 "
        ElseIf lMyChangeConfirmFlag = 3 Then
            ErrorMessage = "费用删除 "
        Else
            ErrorMessage = "费用取消确定 "
        End If

        If lMyTrkCarBillID <= 0 Then
            ErrorMessage = ErrorMessage & "，请确定运单ID！"
            Return False
        End If

        Dim strSQL As String = ""
        Dim dt_Obj As DataTable = Nothing
        Dim obj As New FinFee
        obj.SetService(Me.G_objService)

        Dim strFeeTypeNo As String = ""
        Dim strFeeObjNo As String = ""

        ' Line breaks are removed from the stored names before they are compared with the trimmed
        ' input. If several active objects share a name, the first row returned is used.
        strSQL = "Select ObjectNo From MTObject where ValidFlag=1 And replace(ObjectNameC,char(13)+char(10),'')='" & Replace(G_objService.SB_MyTrim(strMyFeeObjName), "'", "''") & "'"
        dt_Obj = G_objService.DB_ExecSelectSQLTable(strSQL, False)
        If dt_Obj Is Nothing = False Then
            If dt_Obj.Rows.Count > 0 Then
                strFeeObjNo = G_objService.SB_MyTrim(dt_Obj.Rows(0)("ObjectNo"))
            End If
        End If

        ' Only active fee types with InnerType 2 are searched.
        strSQL = "Select MTFeeType.FeeTypeNo From MTFeeType where ValidFlag=1 And InnerType=2 And replace(FeeTypeNameC,char(13)+char(10),'')='" & Replace(G_objService.SB_MyTrim(strMyFeeTypeName), "'", "''") & "'"
        dt_Obj = G_objService.DB_ExecSelectSQLTable(strSQL, False)
        If dt_Obj Is Nothing = False Then
            If dt_Obj.Rows.Count > 0 Then
                strFeeTypeNo = G_objService.SB_MyTrim(dt_Obj.Rows(0)("FeeTypeNo"))
            End If
        End If

        If strFeeObjNo.Length <= 0 Then
            ErrorMessage = ErrorMessage & "未查询到费用对象信息，请联系系统管理员！"
            Return False
        End If

        If strFeeTypeNo.Length <= 0 Then
            ErrorMessage = ErrorMessage & "未查询到费用名称信息，请联系系统管理员！"
            Return False
        End If

        strSQL = "Select"
        strSQL += vbCrLf & vbTab & "SvcAccount.AccountID,"
        strSQL += vbCrLf & vbTab & "SvcOrderFee.OrderFeeID,"
        strSQL += vbCrLf & vbTab & "SvcAccount.FeeObjectNo,"
        strSQL += vbCrLf & vbTab & "SvcAccount.FeeTypeNo,"
        strSQL += vbCrLf & vbTab & "SvcAccount.ConfirmFlag"
        strSQL += vbCrLf & "From "
        strSQL += vbCrLf & vbTab & "SvcOrderFee inner join SvcAccount On SvcOrderFee.AccountID=SvcAccount.AccountID"
        strSQL += vbCrLf & "    And SvcOrderFee.TrkCarBillID=" & lMyTrkCarBillID
        strSQL += vbCrLf & vbTab & "And SvcAccount.FeeTypeNo='" & Replace(strFeeTypeNo, "'", "''") & "'"
        strSQL += vbCrLf & vbTab & "And SvcAccount.FeeObjectNo='" & Replace(strFeeObjNo, "'", "''") & "'"

        Dim dt_Fee As DataTable = Nothing
        dt_Fee = G_objService.DB_ExecSelectSQLTable(strSQL, False)
        If Not dt_Fee Is Nothing Then
            If dt_Fee.Rows.Count > 0 Then
                If lMyChangeConfirmFlag = 3 Then
                    '删除
                    Dim drsA As DataRow()
                    ' Deletion is all or nothing at the check: if any matching fee is confirmed,
                    ' none are deleted.
                    drsA = dt_Fee.Select(" ConfirmFlag=1")
                    If drsA.Length > 0 Then
                        ErrorMessage = ErrorMessage & "费用信息已确认，无法删除！"
                        Return False
                    Else
                        Dim i As Integer
                        For i = 0 To dt_Fee.Rows.Count - 1
                            If Not obj.Delete(Me.G_objService.SB_MyVal(dt_Fee.Rows(i)("OrderFeeID"))) Then
                                ErrorMessage = ErrorMessage & obj.ErrorMessage
                                Return False
                            End If
                        Next

                    End If

                    ' Fees reached through the bill's own order, with the same fee type and
                    ' object, are deleted too. A failure here returns False after the bill-linked
                    ' fees are already gone.
                    strSQL = ""
                    Dim dt_Order As DataTable = Nothing
                    strSQL = "Select"
                    strSQL += vbCrLf & vbTab & "SvcOrderFee.OrderFeeID"
                    strSQL += vbCrLf & "From "
                    strSQL += vbCrLf & vbTab & "TrkCarBill Inner Join SvcOrderBill On TrkCarBill.OrderBillID=SvcOrderBill.OrderBillID"
                    strSQL += vbCrLf & vbTab & "Inner Join SvcOrderFee On SvcOrderBill.OrderBillID=SvcOrderFee.OrderBillID"
                    strSQL += vbCrLf & vbTab & "Inner Join SvcAccount On SvcOrderFee.AccountID=SvcAccount.AccountID"
                    strSQL += vbCrLf & "Where "
                    strSQL += vbCrLf & vbTab & "TrkCarBill.TrkCarBillID=" & lMyTrkCarBillID
                    strSQL += vbCrLf & vbTab & "And SvcAccount.FeeTypeNo='" & Replace(strFeeTypeNo, "'", "''") & "'"
                    strSQL += vbCrLf & vbTab & "And SvcAccount.FeeObjectNo='" & Replace(strFeeObjNo, "'", "''") & "'"

                    dt_Order = G_objService.DB_ExecSelectSQLTable(strSQL, False)
                    If Not dt_Order Is Nothing Then
                        If dt_Order.Rows.Count > 0 Then
                            Dim i As Integer
                            For i = 0 To dt_Order.Rows.Count - 1
                                If Not obj.Delete(Me.G_objService.SB_MyVal(dt_Order.Rows(i)("OrderFeeID"))) Then
                                    ErrorMessage = ErrorMessage & obj.ErrorMessage
                                    Return False
                                End If
                            Next
                        End If
                    End If

                Else
                    If lMyChangeConfirmFlag = 1 Then
                        '确定
                        Dim drsA As DataRow()
                        ' For flag 1, at least one fee must still be unconfirmed. When some are,
                        ' every matching fee, including already confirmed ones, is passed to
                        ' ChangeConfirmFlag.
                        drsA = dt_Fee.Select(" ConfirmFlag=0")
                        If drsA.Length = 0 Then
                            ErrorMessage = ErrorMessage & "费用信息已确认。无法重复确认！"
                            Return False
                        End If
                    End If

                    Dim i As Integer
                    For i = 0 To dt_Fee.Rows.Count - 1
                        If Not obj.ChangeConfirmFlag(Me.G_objService.SB_MyVal(dt_Fee.Rows(i)("OrderFeeID")), lMyChangeConfirmFlag) Then
                            ErrorMessage = ErrorMessage & "ID " & Me.G_objService.SB_MyVal(dt_Fee.Rows(i)("AccountID")) & "," & ErrorMessage & "失败！" & obj.ErrorMessage
                            Return False
                        End If
                    Next

                    ' Fees on the bill's own order of the same type and object receive the same
                    ' flag change, so order-side and bill-side fees stay in step.
                    strSQL = ""
                    Dim dt_Order As DataTable = Nothing
                    strSQL = "Select"
                    strSQL += vbCrLf & vbTab & "SvcOrderFee.OrderFeeID,SvcAccount.AccountID"
                    strSQL += vbCrLf & "From "
                    strSQL += vbCrLf & vbTab & "TrkCarBill Inner Join SvcOrderBill On TrkCarBill.OrderBillID=SvcOrderBill.OrderBillID"
                    strSQL += vbCrLf & vbTab & "Inner Join SvcOrderFee On SvcOrderBill.OrderBillID=SvcOrderFee.OrderBillID"
                    strSQL += vbCrLf & vbTab & "Inner Join SvcAccount on SvcOrderFee.AccountID=SvcAccount.AccountID"
                    strSQL += vbCrLf & "Where "
                    strSQL += vbCrLf & vbTab & "TrkCarBill.TrkCarBillID=" & lMyTrkCarBillID
                    strSQL += vbCrLf & vbTab & "And SvcAccount.FeeTypeNo='" & Replace(strFeeTypeNo, "'", "''") & "'"
                    strSQL += vbCrLf & vbTab & "And SvcAccount.FeeObjectNo='" & Replace(strFeeObjNo, "'", "''") & "'"

                    dt_Order = G_objService.DB_ExecSelectSQLTable(strSQL, False)
                    If Not dt_Order Is Nothing Then
                        If dt_Order.Rows.Count > 0 Then
                            Dim j As Integer
                            For j = 0 To dt_Order.Rows.Count - 1
                                If Not obj.ChangeConfirmFlag(Me.G_objService.SB_MyVal(dt_Order.Rows(j)("OrderFeeID")), lMyChangeConfirmFlag) Then
                                    ErrorMessage = ErrorMessage & "ID " & Me.G_objService.SB_MyVal(dt_Order.Rows(j)("AccountID")) & "," & ErrorMessage & "失败！" & obj.ErrorMessage
                                    Return False
                                End If
                            Next
                        End If
                    End If

                End If

            Else
                ErrorMessage = ErrorMessage & "未查询到费用信息！"
                Return False
            End If
        Else
            ErrorMessage = ErrorMessage & "查询费用信息失败！"
            Return False
        End If

        Return True
    End Function
    Public Function UpdateCarBillStatus(ByVal lMyTrkCarBillID As Integer, lMyStatus As Integer) As Boolean
        If lMyTrkCarBillID < 0 Then
            ErrorMessage = "请指定运单号！"
            Return False
        End If

        LoadFromDB(lMyTrkCarBillID)

        Return True

    End Function
    ''' <summary>
    ''' Returns the trimmed SiteNameC for a site number, or an empty string when the number is empty
    ''' or no site matches.
    ''' </summary>
    Public Function SubSiteNamec(ByVal strMySiteNo As String) As String
        Dim strTmpA As String = ""
        Dim strSQL As String = ""
        Dim rsA As DataTable = Nothing

        If strMySiteNo.Length > 0 Then
            ' The site number is embedded with its quotes doubled.
            strSQL = "Select" & vbTab & "SiteNameC from MTSite where SiteNo='" & Replace(strMySiteNo, "'", "''") & "'"
            rsA = G_objService.DB_ExecSelectSQLTable(strSQL, False)
            If rsA Is Nothing = False Then
                If rsA.Rows.Count > 0 Then
                    strTmpA = G_objService.SB_MyTrim(rsA.Rows(0).Item("SiteNameC"))
                End If
            End If
        End If

        Return strTmpA
    End Function
    ''' <summary>
    ''' Unlocks a fee account (FinCloseFlag and ConfirmFlag set back to 0) and deletes its fee
    ''' records. The bill-side fees matched are those on this bill whose ConfirmPersonNo equals the
    ''' account's MakingPersonNo and whose fee object, unit price and fee type are equal to the
    ''' account's. Each of them is unlocked and deleted, then the account's own first fee is
    ''' unlocked and deleted.
    ''' </summary>
    Public Function UnlockCarBillFee(ByVal lMyTrkCarBillID As Integer, ByVal lMyAccountID As Integer) As Boolean
        If lMyTrkCarBillID <= 0 Then
            ErrorMessage = "运单ID异常，请刷新页面！"
            Return False
        End If

        If lMyAccountID <= 0 Then
            ErrorMessage = "账单ID异常，请刷新页面！"
            Return False
        End If

        Dim objF As New FinFee
        objF.SetService(Me.G_objService)

        Dim objA As New SvcAccount
        objA.SetService(Me.G_objService)

        If objA.LoadFromDB(lMyAccountID) = False Then
            ErrorMessage = "未查询到账单信息！"
            Return False
        End If

        Dim strSQL As String = ""
        Dim dt_Fee As DataTable = Nothing
        strSQL = ""
        strSQL += vbCrLf & "Select "
        strSQL += vbCrLf & vbTab & "SvcOrderFee.OrderFeeID"
        strSQL += vbCrLf & vbTab & ",SvcAccount.AccountID"
        strSQL += vbCrLf & "From "
        strSQL += vbCrLf & vbTab & "SvcOrderFee Inner Join SvcAccount On SvcOrderFee.AccountID=SvcAccount.AccountID"
        strSQL += vbCrLf & "Where "
        strSQL += vbCrLf & vbTab & "SvcOrderFee.OrderBillID=" & objA.OrderBillID
        strSQL += vbCrLf & vbTab & "And SvcAccount.MakingPersonNo='" & Replace(objA.MakingPersonNo, "'", "''") & "'"
        strSQL += vbCrLf & vbTab & "And SvcAccount.FeeObjectNo='" & Replace(objA.FeeObjectNo, "'", "''") & "'"
        strSQL += vbCrLf & vbTab & "And SvcAccount.UnitPrice=" & objA.UnitPrice
        strSQL += vbCrLf & vbTab & "And SvcAccount.FeeTypeNo='" & Replace(objA.FeeTypeNo, "'", "''") & "'"

        Try
            dt_Fee = G_objService.DB_ExecSelectSQLTable(strSQL, False)
            ' A count of one (typically the account itself) passes; two or more matching accounts
            ' on the order are treated as duplicates and nothing is changed.
            If dt_Fee.Rows.Count > 1 Then
                ErrorMessage = "账单存在重复数据，请联系管理员！"
                Return False
            End If
        Catch ex As Exception
            ErrorMessage = "查询重复账单异常！" & ex.Message
            Return False
        End Try

        strSQL = ""
        strSQL += vbCrLf & "Select "
        strSQL += vbCrLf & vbTab & "SvcOrderFee.OrderFeeID"
        strSQL += vbCrLf & vbTab & ",SvcAccount.AccountID"
        strSQL += vbCrLf & "From "
        strSQL += vbCrLf & vbTab & "SvcOrderFee Inner Join SvcAccount On SvcOrderFee.AccountID=SvcAccount.AccountID"
        strSQL += vbCrLf & "Where "
        strSQL += vbCrLf & vbTab & "SvcOrderFee.TrkCarBillID=" & lMyTrkCarBillID
        ' Bill-side fees are matched by who confirmed them against the account's making person,
        ' together with the same object, unit price and type.
        strSQL += vbCrLf & vbTab & "And SvcAccount.ConfirmPersonNo='" & Replace(objA.MakingPersonNo, "'", "''") & "'"
        strSQL += vbCrLf & vbTab & "And SvcAccount.FeeObjectNo='" & Replace(objA.FeeObjectNo, "'", "''") & "'"
        strSQL += vbCrLf & vbTab & "And SvcAccount.UnitPrice=" & objA.UnitPrice
        strSQL += vbCrLf & vbTab & "And SvcAccount.FeeTypeNo='" & Replace(objA.FeeTypeNo, "'", "''") & "'"

        Try
            dt_Fee = G_objService.DB_ExecSelectSQLTable(strSQL, False)
            If Not dt_Fee Is Nothing Then
                If dt_Fee.Rows.Count > 0 Then
                    Dim i As Integer
                    For i = 0 To dt_Fee.Rows.Count - 1
                        ' Each fee's account is unlocked before its fee is deleted; a failure at
                        ' either step stops the loop, and the earlier rows stay changed.
                        If Not G_objService.DB_ExecUpdateSQL("Update SvcAccount set FinCloseFlag=0,ConfirmFlag=0 Where AccountID=" & G_objService.SB_MyVal(dt_Fee.Rows(i)("AccountID")), False) Then
                            ErrorMessage = "订单账单解锁失败！"
                            Return False
                        End If
                        If Not objF.Delete(G_objService.SB_MyVal(dt_Fee.Rows(i)("OrderFeeID"))) Then
                            ErrorMessage = "订单操作，" & objF.ErrorMessage
                            Return False
                        End If
                    Next

                    '删除运单部分
                    Try
                        ' Only the first OrderFeeID linked to the account itself is deleted after
                        ' its account is unlocked.
                        strSQL = "Select SvcOrderFee.OrderFeeID From SvcOrderFee Where AccountID=" & lMyAccountID
                        dt_Fee = G_objService.DB_ExecSelectSQLTable(strSQL, False)
                        If dt_Fee.Rows.Count > 0 Then
                            If Not G_objService.DB_ExecUpdateSQL("Update SvcAccount set FinCloseFlag=0,ConfirmFlag=0 Where AccountID=" & lMyAccountID, False) Then
                                ErrorMessage = "运单账单解锁失败！"
                                Return False
                            End If

                            If Not objF.Delete(G_objService.SB_MyVal(dt_Fee.Rows(0)("OrderFeeID"))) Then
                                ErrorMessage = "运单操作，" & objF.ErrorMessage
                                Return False
                            End If
                        End If
                    Catch ex As Exception
                        ErrorMessage = "运单费用操作异常！" & ex.Message
                        Return False
                    End Try

                Else
                    '删除运单账单
                    Try
                        ' When no bill-side fees match, the account's own fee is still unlocked
                        ' and deleted, but the call then returns False with "order account not
                        ' found".
                        strSQL = "Select SvcOrderFee.OrderFeeID From SvcOrderFee Where AccountID=" & lMyAccountID
                        dt_Fee = G_objService.DB_ExecSelectSQLTable(strSQL, False)
                        If dt_Fee.Rows.Count > 0 Then
                            If Not G_objService.DB_ExecUpdateSQL("Update SvcAccount set FinCloseFlag=0,ConfirmFlag=0 Where AccountID=" & lMyAccountID, False) Then
                                ErrorMessage = "运单账单解锁失败！"
                                Return False
                            End If

                            If Not objF.Delete(G_objService.SB_MyVal(dt_Fee.Rows(0)("OrderFeeID"))) Then
                                ErrorMessage = "运单操作，" & objF.ErrorMessage
                                Return False
                            End If
                        End If
                    Catch ex As Exception
                        ErrorMessage = "运单费用操作异常！" & ex.Message
                        Return False
                    End Try

                    ErrorMessage = "未查询到订单账单信息！"
                    Return False
                End If
            Else
                ErrorMessage = "查询订单账单信息失败！"
                Return False
            End If
        Catch ex As Exception
            ErrorMessage = "订单费用操作异常！" & ex.Message
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' With lMyType 0, closing first requires payable fee records. The bill must then be at status
    ''' 200 (a bill at 220 is set to 200 first), and the final change to 215 is made by
    ''' TrkCarBill_Status.MakeCarStowage.
    ''' </summary>
    Public Function SubCarBillClose(ByVal lTrkCarBillID As Integer, ByVal lMyType As Integer) As Boolean
        '运单完成先判断收费模块，再费用模块，最后状态修改
        If lMyType = 0 Then
            ' Only type 0 requires the bill's order to have fee records; any other type goes
            ' straight to the status checks.
            If getCarbillChangeNew(lTrkCarBillID) = False Then
                Return False
            End If
        End If
        Dim obj As TrkCarBill_Status
        Dim strSQL As String
        If LoadFromDB(lTrkCarBillID) = True Then
            ' The change from 220 to 200 is written directly to the table, not through
            ' SubMakeCarBillStatusChg, so no node flag, UpdateNode or log is produced for this
            ' step. The in-memory status is then set to CarSendSign so the next check passes.
            If Me.CarBillStatus = 220 Then '此处装载在transit中，修改为签收
                strSQL = "update TrkCarBill set CarBillStatus=200 where TrkCarBillID=" & lTrkCarBillID
                If Not G_objService.DB_ExecUpdateSQL(strSQL, False) Then
                    ErrorMessage = "运输完成失败！"
                    Return False
                End If
                Me.CarBillStatus = SysConst.TMSCarBillStatus.CarSendSign
            End If
            If Not Me.CarBillStatus = SysConst.TMSCarBillStatus.CarSendSign Then
                ErrorMessage = "当前状态不为签收，不能修改为已完成"
                Return False
            End If
        Else
            ErrorMessage = "KeyID错误,请选择正确的数据！"
            Return False
        End If

        obj = New TrkCarBill_Status
        obj.SetService(Me.G_objService)
        ' The final status change is made by TrkCarBill_Status; its ErrorMessage is passed back on
        ' failure.
        If Not obj.MakeCarStowage(lTrkCarBillID, SysConst.TMSCarBillStatus.CarOver) Then
            ErrorMessage = obj.ErrorMessage
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Returns True when the bill's own order (TrkCarBill.OrderBillID) has at least one SvcAccount
    ''' row, and False with a continue-or-not prompt when it has none. IDs below 1 fail. If the
    ''' query returns Nothing, the check passes.
    ''' </summary>
    Public Function getCarbillChangeNew(ByVal lMyTrkCarBillID As Integer) As Boolean
        If lMyTrkCarBillID < 1 Then
            ErrorMessage = "TrkCarBill错误！"
            Return False
        End If
        Dim strSQL As String = ""
        Dim rsA As DataTable = Nothing
        strSQL = ""
        strSQL += vbCrLf & "Select"
        strSQL += vbCrLf & vbTab & "TrkCarBill.TrkCarBillID"
        strSQL += vbCrLf & vbTab & ",SvcAccount.AccountID"
        strSQL += vbCrLf & "From "
        ' Fees are found through the bill's OrderBillID, not through its trans bills, so fees held
        ' only on carried orders do not count.
        strSQL += vbCrLf & vbTab & "TrkCarBill Inner join SvcAccount On TrkCarBill.OrderBillID=SvcAccount.OrderBillID"
        strSQL += vbCrLf & "Where TrkCarBill.TrkCarBillID=" & lMyTrkCarBillID

        rsA = G_objService.DB_ExecSelectSQLTable(strSQL, False)
        If rsA Is Nothing = False Then
            If rsA.Rows.Count > 0 Then

            Else
                ErrorMessage = "当前运单应付未存在费用记录，是否要继续完成操作？！"
                Return False
            End If
        End If

        Return True
    End Function
    ''' <summary>
    ''' Rebuilds CarBillNote from every order carried on the bill: order code, pickup requirement
    ''' and delivery requirement. Entries after the first are separated by a line break and "/".
    ''' Only orders with a SvcOrderStock row are included, and an order with two trans bills appears
    ''' twice. The result is the update's outcome; with no rows it is True and the existing note is
    ''' left unchanged.
    ''' </summary>
    Public Function MakeCarBillNote(ByVal lMyTrkCarBillID As Integer)
        Dim strSQL As String = ""
        Dim strCarBillNote As String = ""
        Dim rsA As DataTable = Nothing
        Dim i As Integer
        strSQL = ""
        strSQL += vbCrLf & "Select"
        strSQL += vbCrLf & vbTab & "SvcOrderBill.OrderBillID"
        strSQL += vbCrLf & vbTab & ",SvcOrderBill.OrderBillCode"
        strSQL += vbCrLf & vbTab & ",SvcOrderStock.StockNote"
        strSQL += vbCrLf & vbTab & ",SvcOrderBill.MBLNote"
        strSQL += vbCrLf & "From "
        strSQL += vbCrLf & vbTab & "TrkTransBill Inner Join SvcOrderBill On TrkTransBill.OrderBillID = SvcOrderBill.OrderBillID"
        strSQL += vbCrLf & vbTab & "Inner join SvcOrderStock On SvcOrderBill.OrderStockID = SvcOrderStock.OrderStockID"
        strSQL += vbCrLf & "Where"
        strSQL += vbCrLf & "    TrkTransBill.TrkCarBillID= " & lMyTrkCarBillID

        rsA = G_objService.DB_ExecSelectSQLTable(strSQL, False)
        If rsA.Rows.Count > 0 Then
            For i = 0 To rsA.Rows.Count - 1
                If i = 0 Then
                    strCarBillNote = strCarBillNote & "委托单号为：" & rsA.Rows(i).Item("OrderBillCode") & "  提货要求: " & rsA.Rows(i).Item("StockNote") & "  送货要求: " & rsA.Rows(i).Item("MBLNote") & ""
                Else
                    strCarBillNote = strCarBillNote & vbCrLf & "/" & "委托单号为：" & rsA.Rows(i).Item("OrderBillCode") & "  提货要求: " & rsA.Rows(i).Item("StockNote") & "  送货要求: " & rsA.Rows(i).Item("MBLNote") & ""
                End If
            Next
            ' Quotes in the assembled note are doubled before it is embedded in the UPDATE text.
            Return G_objService.DB_ExecUpdateSQL("Update TrkCarBill Set CarBillNote='" & Replace(strCarBillNote, "'", "''") & "' Where TrkCarBillID=" & lMyTrkCarBillID, False)
        End If

        Return True
    End Function


#End Region

End Class
