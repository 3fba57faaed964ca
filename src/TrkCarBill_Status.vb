Imports AWSvcMain

''' <summary>
''' Moves a transport car bill through numbered status steps and carries each step on to node times,
''' linked orders, traces, transport stage and stock.
''' </summary>
Public Class TrkCarBill_Status
    Inherits TrkCarBill
    ''' <summary>
    ''' Returns True only when four things happen: the bill loads, the new status is higher than the
    ''' stored one, the status 200 trace check passes, and the status update succeeds. After that,
    ''' MakeCarNode, stock-in, the arrival trace and the log run, and their outcomes do not change
    ''' the result. MakeCarNode may go on to call UpDateOrderStatus, MakeTrkTrance and
    ''' SubMakeTransStatus, and each of these reloads this object from the database. Callers read
    ''' ErrorMessage when False comes back.
    ''' </summary>
    Public Function MakeCarStowage(ByVal lMyTrkCarBillID As Integer, ByVal lMyStatus As Integer) As Boolean
        Try
            ' Loading first puts the stored CarBillStatus in place for the step order check.
            If Me.LoadFromDB(lMyTrkCarBillID) = True Then
                Dim lMyOldStatus As Integer
                ' Read right after LoadFromDB, so it reflects the stored row and not any value set
                ' on this object before the call.
                lMyOldStatus = Me.G_objService.SB_MyVal(Me.CarBillStatus)
                ' Status must strictly rise. Repeating the current status or stepping back is
                ' refused with a message showing both values. Skipping steps is allowed, for
                ' example 30 straight to 80.
                If lMyOldStatus < lMyStatus Then
                    ' Only status 200 has an extra precondition. Every other higher status goes
                    ' straight to the update.
                    If lMyStatus = SysConst.TMSCarBillStatus.CarSendSign Then
                        Dim strRunlineSQL As String
                        Dim rsT1 As DataTable
                        ' Status 200 is refused unless the bill already has a trace row with
                        ' CurrCBLStatus above zero. The arrival step at 80 writes such a row.
                        strRunlineSQL = "Select TrkTraceID from TrkTrace Where CurrCBLStatus>0 And TrkCarBillID=" & lMyTrkCarBillID
                        ' The query filters only on the bill and CurrCBLStatus, whatever
                        ' CurrOBLStatus the rows hold. One matching row is enough.
                        rsT1 = Me.G_objService.DB_ExecSelectSQLTable(strRunlineSQL, False)
                        If rsT1.Rows.Count <= 0 Then
                            ' Returning here leaves the stored status untouched, because no update
                            ' has run yet.
                            Me.ErrorMessage = "运单下不存在【行程】的跟踪信息，不可签收!"
                            MakeCarStowage = False
                            Exit Function
                        End If
                    End If
                    Dim strSQL As String = ""
                    ' Only CarBillStatus changes, and the requested value is written as is. A jump
                    ' from 35 to 80 stores 80 directly, and MakeCarNode then marks only the node
                    ' for 80, not the nodes for 50.
                    strSQL = "Update TrkCarBill Set CarBillStatus=" & lMyStatus & " Where TrkCarBillID=" & lMyTrkCarBillID
                    ' The bill status is written before the node, stock and trace work, and these
                    ' steps share no transaction. An exception in a later step returns False while
                    ' the new status stays stored.
                    If Me.G_objService.DB_ExecUpdateSQL(strSQL, False) = True Then
                        '--------------------------生成节点状态---------------------------------------
                        MakeCarNode(lMyTrkCarBillID, lMyStatus)

                        '----------------------生成入库单------------------------------------------
                        If lMyStatus = SysConst.TMSCarBillStatus.CarTransit Then
                            ' Stock-in and the arrival trace run only for status 80, after the
                            ' node step. SubMakeInStock reloads this object, so the CarBillType
                            ' and LocDestNo read below come from the database.
                            SubMakeInStock(lMyTrkCarBillID)

                            ' A fresh trace object is cleared before any field is set, so nothing
                            ' carries over from an earlier save.
                            Dim objTrkTrace As New TrkTrace
                            objTrkTrace.SetService(Me.G_objService)
                            objTrkTrace.ClearData(False)

                            ' The label depends on the reloaded bill. Type 1 bills pick one of two
                            ' labels, one for CarBillOpType 1 and one for any other value. Every
                            ' other bill type gets the third label.
                            If Me.CarBillType = SysConst.SysCarBillType.CarBillCity Then
                                If Me.CarBillOpType = 1 Then
                                    ' The text is the label, a space, the current time as
                                    ' yyyy-MM-dd HH:mm:ss, two spaces, then the SubSiteNamec value
                                    ' for LocDestNo.
                                    objTrkTrace.TraceAddress = "提货完成 " & Now.ToString("yyyy-MM-dd HH:mm:ss") & "  " & SubSiteNamec(Me.LocDestNo)
                                Else
                                    objTrkTrace.TraceAddress = "配送完成 " & Now.ToString("yyyy-MM-dd HH:mm:ss") & "  " & SubSiteNamec(Me.LocDestNo)
                                End If
                            Else
                                objTrkTrace.TraceAddress = "干线到站 " & Now.ToString("yyyy-MM-dd HH:mm:ss") & "  " & SubSiteNamec(Me.LocDestNo)
                            End If

                            ' Only the car bill ID is set. Unlike the per-order traces written by
                            ' MakeTrkTrance, this trace has no OrderBillID.
                            objTrkTrace.TrkCarBillID = lMyTrkCarBillID
                            objTrkTrace.MakingDate = Now
                            objTrkTrace.ShowDate = Now
                            objTrkTrace.CurrOBLStatus = 1
                            ' This trace is tied to the car bill only and carries CurrCBLStatus 2.
                            ' So a bill that reached 80 through this method later passes the trace
                            ' check for status 200.
                            objTrkTrace.CurrCBLStatus = 2
                            ' The logged-in person (LGParaType.PerNo) fills every PersonNo field
                            ' written in this class.
                            objTrkTrace.MakingPersonNo = Me.G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo)
                            objTrkTrace.SaveToDB()
                        End If
                        '----------------------生成入库单------------------------------------------

                        G_MakeLogTMS(Me.G_objService, SysLogType.Log_TMS_OrderBill, "运单状态操作至" & Me.G_objService.CO_ConvertToString(SysConst.AllConstants.AllDisplayConstants.TMSCarBillStatus, lMyStatus), -1, lMyTrkCarBillID, -1, -1)
                        ' True rests on the bill update having succeeded. The node, stock and
                        ' trace steps return nothing, so their own outcome never changes this
                        ' value.
                        MakeCarStowage = True
                        Exit Function
                    Else
                        ' Reached when DB_ExecUpdateSQL reports False, before any later step has
                        ' run. CO_ConvertToString turns the requested status into its display text
                        ' using the TMSCarBillStatus constants.
                        Me.ErrorMessage = "运单修改状态至(" & Me.G_objService.CO_ConvertToString(SysConst.AllConstants.AllDisplayConstants.TMSCarBillStatus, lMyStatus) & ")失败"
                        MakeCarStowage = False
                        Exit Function
                    End If
                Else
                    ' For example, stored 80 with requested 50 gives a message naming 80 and 50.
                    ' Stored 80 with requested 80 is refused the same way.
                    Me.ErrorMessage = "目前状态：" & lMyOldStatus & ",操作状态：" & lMyStatus & " 数据错误，请检查!"
                    MakeCarStowage = False
                    Exit Function
                End If
            End If
            ' Reached only when LoadFromDB fails, because every path inside the load branch leaves
            ' the function earlier.
            Me.ErrorMessage = "数据装载失败！"
            MakeCarStowage = False
        Catch ex As Exception
            ' Exceptions from the load, the trace query, the update or any later step all end
            ' here, with the exception's message placed in ErrorMessage.
            Me.ErrorMessage = "数据异常，异常信息：" & ex.Message
            MakeCarStowage = False
            Exit Function
        End Try
    End Function
    '生成各个时点的节点状态
    Public Sub MakeCarNode(lMyTrkCarBillID As Integer, lMyStatus As Integer)
        Dim strSQL As String = ""
        Dim rsT As DataTable = Nothing
        Dim lOrderNodeID As Integer = -1
        ' Set only when this call newly writes a node flag other than node 2. It alone decides
        ' whether orders, traces and the transport stage follow.
        Dim BUpdate As Boolean = False
        ' Flags are read from the first node row of the bill only. The updates below match on
        ' TrkCarBillID, so they change every such row.
        strSQL = "Select OrderNodeID from SvcOrderNode where TrkCarBillID=" & lMyTrkCarBillID
        ' The query has no ordering. With several node rows for the bill, the row used for the
        ' flags is whichever one the database returns first.
        rsT = Me.G_objService.DB_ExecSelectSQLTable(strSQL, False)
        ' The same object first creates a missing row and then loads the flags, so the flags
        ' checked below always belong to the row just loaded.
        Dim objOrderNode As New SvcOrderNode
        objOrderNode.SetService(Me.G_objService)
        objOrderNode.ClearData(False)
        ' A missing node row is saved first, so the load below always reads either that new row or
        ' the first existing one.
        If rsT.Rows.Count <= 0 Then
            objOrderNode.TrkCarBillID = lMyTrkCarBillID
            ' Only TrkCarBillID is set before the save. OrderNodeID is read back from the object
            ' afterwards, so the new row can be loaded.
            objOrderNode.SaveToDB()
            lOrderNodeID = objOrderNode.OrderNodeID
        Else
            ' CO_ConvertToInteger turns the column value into the ID passed to LoadFromDB.
            lOrderNodeID = Me.G_objService.CO_ConvertToInteger(rsT.Rows(0).Item("OrderNodeID"))
        End If
        ' If the load fails, no flag is set and no order, trace or stage change follows. The
        ' caller gets no sign of it.
        If objOrderNode.LoadFromDB(lOrderNodeID) = True Then
            strSQL = ""
            ' Each status marks fixed nodes: 5 marks node 2, 30 node 3, 35 and 50 nodes 4 and 5,
            ' 80 node 6, 200 node 9 and 215 node 10. Any other value marks nothing.
            Select Case lMyStatus
                Case SysConst.TMSCarBillStatus.CarStowage
                    ' The flag check keeps the first recorded person and time. Later calls for the
                    ' same step leave them as they are.
                    If objOrderNode.OrderNode2Flag = 0 Then
                        ' The person number and the current time go into the SQL text, and both
                        ' the date and the actual-date columns get the time.
                        strSQL = "update SvcOrderNode set OrderNode2Flag =1 ,OrderNode2PersonNo ='" & Me.G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode2Date ='" & Now & "',OrderNode2ActualDate='" & Now & "'"
                        strSQL = strSQL & " where TrkCarBillID =" & lMyTrkCarBillID
                        Me.G_objService.DB_ExecUpdateSQL(strSQL, False)
                    End If
                ' Node 3 is the only node for status 30. Setting it sends the orders through the
                ' 30 branch of UpDateOrderStatus.
                Case SysConst.TMSCarBillStatus.CarBeginLoad
                    If objOrderNode.OrderNode3Flag = 0 Then
                        strSQL = "update SvcOrderNode set OrderNode3Flag =1 ,OrderNode3PersonNo ='" & Me.G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode3Date ='" & Now & "',OrderNode3ActualDate='" & Now & "'"
                        strSQL = strSQL & " where TrkCarBillID =" & lMyTrkCarBillID
                        Me.G_objService.DB_ExecUpdateSQL(strSQL, False)
                        BUpdate = True
                    End If
                ' Nodes 4 and 5 are checked separately. Either one can be set alone if an earlier
                ' call already set the other.
                Case SysConst.TMSCarBillStatus.CarDepart
                    If objOrderNode.OrderNode4Flag = 0 Then
                        strSQL = "update SvcOrderNode set OrderNode4Flag =1 ,OrderNode4PersonNo ='" & Me.G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode4Date ='" & Now & "',OrderNode4ActualDate='" & Now & "'"
                        strSQL = strSQL & " where TrkCarBillID =" & lMyTrkCarBillID
                        Me.G_objService.DB_ExecUpdateSQL(strSQL, False)
                        BUpdate = True
                    End If

                    ' Example: a bill moving from 30 to 35 with both flags at 0 sets nodes 4 and
                    ' 5, and its orders go to order status 50. If node 5 was already 1, only node
                    ' 4 is set and the orders go to order status 30.
                    If objOrderNode.OrderNode5Flag = 0 Then
                        strSQL = "update SvcOrderNode set OrderNode5Flag =1 ,OrderNode5PersonNo ='" & Me.G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode5Date ='" & Now & "',OrderNode5ActualDate='" & Now & "'"
                        strSQL = strSQL & " where TrkCarBillID =" & lMyTrkCarBillID
                        Me.G_objService.DB_ExecUpdateSQL(strSQL, False)
                        BUpdate = True
                        ' Raising lMyStatus to 50 makes UpDateOrderStatus run its 50 branch
                        ' instead of the 35 branch whenever node 5 is first set here. The
                        ' parameter is ByVal, so the caller's value stays 35.
                        lMyStatus = SysConst.TMSCarBillStatus.CarInTransit
                    End If
                ' Marks the same two nodes as status 35, but lMyStatus stays 50. So whenever
                ' either flag is newly set, the 50 branch runs.
                Case SysConst.TMSCarBillStatus.CarInTransit
                    If objOrderNode.OrderNode4Flag = 0 Then
                        strSQL = "update SvcOrderNode set OrderNode4Flag =1 ,OrderNode4PersonNo ='" & Me.G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode4Date ='" & Now & "',OrderNode4ActualDate='" & Now & "'"
                        strSQL = strSQL & " where TrkCarBillID =" & lMyTrkCarBillID
                        Me.G_objService.DB_ExecUpdateSQL(strSQL, False)
                        BUpdate = True
                    End If
                    If objOrderNode.OrderNode5Flag = 0 Then
                        strSQL = "update SvcOrderNode set OrderNode5Flag =1 ,OrderNode5PersonNo ='" & Me.G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode5Date ='" & Now & "',OrderNode5ActualDate='" & Now & "'"
                        strSQL = strSQL & " where TrkCarBillID =" & lMyTrkCarBillID
                        Me.G_objService.DB_ExecUpdateSQL(strSQL, False)
                        BUpdate = True
                    End If
                ' Node 6 is set here first. MakeCarStowage runs stock-in and its own arrival trace
                ' only after MakeCarNode returns.
                Case SysConst.TMSCarBillStatus.CarTransit
                    If objOrderNode.OrderNode6Flag = 0 Then
                        strSQL = "update SvcOrderNode set OrderNode6Flag =1 ,OrderNode6PersonNo ='" & Me.G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode6Date ='" & Now & "',OrderNode6ActualDate='" & Now & "'"
                        strSQL = strSQL & " where TrkCarBillID =" & lMyTrkCarBillID
                        Me.G_objService.DB_ExecUpdateSQL(strSQL, False)
                        BUpdate = True
                    End If
                ' If node 9 is newly set, UpDateOrderStatus moves orders to 200 and writes a sign
                ' trace for each order.
                Case SysConst.TMSCarBillStatus.CarSendSign
                    If objOrderNode.OrderNode9Flag = 0 Then
                        strSQL = "update SvcOrderNode set OrderNode9Flag =1 ,OrderNode9PersonNo ='" & Me.G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode9Date ='" & Now & "',OrderNode9ActualDate='" & Now & "'"
                        strSQL = strSQL & " where TrkCarBillID =" & lMyTrkCarBillID
                        Me.G_objService.DB_ExecUpdateSQL(strSQL, False)
                        BUpdate = True
                    End If
                ' The 215 branches of UpDateOrderStatus are empty, so for this status only node 10
                ' changes.
                Case SysConst.TMSCarBillStatus.CarOver
                    If objOrderNode.OrderNode10Flag = 0 Then
                        strSQL = "update SvcOrderNode set OrderNode10Flag =1 ,OrderNode10PersonNo ='" & Me.G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode10Date ='" & Now & "',OrderNode10ActualDate='" & Now & "'"
                        strSQL = strSQL & " where TrkCarBillID =" & lMyTrkCarBillID
                        Me.G_objService.DB_ExecUpdateSQL(strSQL, False)
                        BUpdate = True
                    End If
            End Select

            ' Orders and traces are touched only when this call newly set a node flag. Status 5,
            ' or a step whose flag is already 1, changes no orders.
            If BUpdate = True Then
                '执行更新
                Me.UpDateOrderStatus(lMyTrkCarBillID, lMyStatus)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Maps car bill status to order status: 30 gives 25, 35 gives 30, 50 and 200 keep their value,
    ''' and 80 gives 80 only for CarBillType 0. Status 215, and any CarBillType other than 0 or 1,
    ''' change nothing.
    ''' </summary>
    Public Sub UpDateOrderStatus(lMyTrkCarBillID As Integer, ByVal lMyStatus As Integer)
        ' Reloads this object from the database, so field values set on it but not saved are
        ' replaced.
        If Me.LoadFromDB(lMyTrkCarBillID) = True Then
            ' The bill type comes from the fresh load. Types 0 and 1 list the same statuses but
            ' differ in order changes and trace text.
            If Me.CarBillType = SysConst.SysCarBillType.CarBillCountry Then '干线操作
                Select Case lMyStatus
                    Case SysConst.TMSCarBillStatus.CarBeginLoad
                        Call MakeOrderBillInfo(lMyTrkCarBillID, TMSOrderStatus.OrderPickLoad)
                    ' Departure updates the orders, writes a departure trace per order and sets
                    ' the transport stage. SubMakeTransStatus replaces the 0 passed to it once the
                    ' bill loads.
                    Case SysConst.TMSCarBillStatus.CarDepart '发车
                        Call MakeOrderBillInfo(lMyTrkCarBillID, TMSOrderStatus.OrderPickOver)  '发运
                        Call Me.MakeTrkTrance(lMyTrkCarBillID, "干线发车", 1)
                        Call Me.SubMakeTransStatus(lMyTrkCarBillID, 0)
                    ' The trace and stage match status 35. Only the order status passed on
                    ' differs.
                    Case SysConst.TMSCarBillStatus.CarInTransit
                        Call Me.MakeOrderBillInfo(lMyTrkCarBillID, TMSOrderStatus.OrderLongDepart)
                        Call Me.MakeTrkTrance(lMyTrkCarBillID, "干线发车", 1)
                        Call Me.SubMakeTransStatus(lMyTrkCarBillID, 0)
                    ' Orders are moved first, then one arrival trace is written per order.
                    Case SysConst.TMSCarBillStatus.CarTransit
                        Call MakeOrderBillInfo(lMyTrkCarBillID, TMSOrderStatus.OrderSendStkIn)
                        Call Me.MakeTrkTrance(lMyTrkCarBillID, "干线到站", 0) '干线到站
                    ' MakeOrderBillInfo decides which orders change at this status. Stroke type 2
                    ' puts the destination city and area before the passed text.
                    Case SysConst.TMSCarBillStatus.CarSendSign    '签收
                        Call MakeOrderBillInfo(lMyTrkCarBillID, TMSOrderStatus.OrderSendSignAll)
                        Call Me.MakeTrkTrance(lMyTrkCarBillID, "干线签收", 2)
                    Case SysConst.TMSCarBillStatus.CarOver  '回单交付
                End Select
            ElseIf Me.CarBillType = SysConst.SysCarBillType.CarBillCity Then '短驳操作
                ' For type 1, the load, departure and sign steps call the same helpers as type 0
                ' but pass their own trace text.
                Select Case lMyStatus
                    Case SysConst.TMSCarBillStatus.CarBeginLoad
                        Call MakeOrderBillInfo(lMyTrkCarBillID, TMSOrderStatus.OrderPickLoad)
                    Case SysConst.TMSCarBillStatus.CarDepart '发车
                        Call MakeOrderBillInfo(lMyTrkCarBillID, TMSOrderStatus.OrderPickOver)
                        Call Me.MakeTrkTrance(lMyTrkCarBillID, "短驳发车", 1)
                        Call Me.SubMakeTransStatus(lMyTrkCarBillID, 0)
                    Case SysConst.TMSCarBillStatus.CarInTransit
                        Call MakeOrderBillInfo(lMyTrkCarBillID, TMSOrderStatus.OrderLongDepart)
                        Call Me.MakeTrkTrance(lMyTrkCarBillID, "短驳发车", 1)
                        Call Me.SubMakeTransStatus(lMyTrkCarBillID, 0)
                    ' Type 1 arrivals leave order status as it is and only add traces.
                    ' MakeTrkTrance replaces the passed text according to CarBillOpType.
                    Case SysConst.TMSCarBillStatus.CarTransit
                        '提货到货不做操作，订单状态不变
                        Call Me.MakeTrkTrance(lMyTrkCarBillID, "短驳到站", 0)
                    Case SysConst.TMSCarBillStatus.CarSendSign    '签收
                        Call Me.MakeOrderBillInfo(lMyTrkCarBillID, TMSOrderStatus.OrderSendSignAll) '回单生成
                        Call Me.MakeTrkTrance(lMyTrkCarBillID, "短驳签收", 2)
                    Case SysConst.TMSCarBillStatus.CarOver  '回单交付

                End Select
            End If

        End If
    End Sub
    ''' <summary>
    ''' Finds every order on the bill through TrkTransBill and hands each one, with the order
    ''' status, to SubMakeOrderBillStatus. A filter applies only for status 200. All joins are inner
    ''' joins, so an order with no matching customer row is never found and never changes.
    ''' </summary>
    Public Sub MakeOrderBillInfo(lMyTrkCarBillID As Integer, ByVal lMyStattus As Integer)
        Dim strSQL As String = ""
        Dim rsT As DataTable = Nothing
        strSQL = ""
        ' Lines are joined with vbCrLf, which the database reads as white space between the
        ' clauses.
        strSQL = strSQL & vbCrLf & "Select "
        strSQL = strSQL & vbCrLf & "	SvcOrderBill.OrderBillID "
        strSQL = strSQL & vbCrLf & "	,TrkTransBill.TrkTransBillID "
        strSQL = strSQL & vbCrLf & "	,TrkCarBill.CarBillType "
        strSQL = strSQL & vbCrLf & "	,TrkCarBill.CarBillOpType "
        strSQL = strSQL & vbCrLf & "	,SvcOrderBill.VANtype "
        ' FixDocIndex comes from the order's customer row. It matters only for the status 200
        ' filter on type 0 bills.
        strSQL = strSQL & vbCrLf & "	,SvcOrderCustomer.FixDocIndex "
        strSQL = strSQL & vbCrLf & "From "
        strSQL = strSQL & vbCrLf & " TrkTransBill Inner Join TrkCarBill On TrkTransBill.TrkCarBillID=TrkCarBill.TrkCarBillID "
        strSQL = strSQL & vbCrLf & " Inner Join SvcOrderBill On SvcOrderBill.OrderBillID=TrkTransBill.OrderBillID "
        strSQL = strSQL & vbCrLf & " Inner Join SvcOrderCustomer On SvcOrderBill.OrderCustomerID=SvcOrderCustomer.OrderCustomerID "
        ' This filter sits in the join condition. With inner joins it limits rows the same way a
        ' Where clause would.
        strSQL = strSQL & vbCrLf & " And TrkTransBill.TrkCarBillID=" & lMyTrkCarBillID
        rsT = Me.G_objService.DB_ExecSelectSQLTable(strSQL, False)
        ' An empty result means no order is linked, and nothing changes.
        If rsT.Rows.Count > 0 Then
            For i As Integer = 0 To rsT.Rows.Count - 1
                ' For status 200 an order changes only if VANtype is 3, or on type 0 bills when
                ' FixDocIndex is 10, or on type 1 bills when CarBillOpType is 2. Every other
                ' status updates all linked orders.
                If lMyStattus = TMSOrderStatus.OrderSendSignAll Then '签收
                    ' Row values are compared as objects. VANtype 3 orders skip the bill type
                    ' checks and are always passed on.
                    If rsT.Rows(i).Item("VANtype") <> 3 Then
                        ' CarBillType is read from each row. All rows share one value, since they
                        ' come from the same bill.
                        If rsT.Rows(i).Item("CarBillType") = SysConst.SysCarBillType.CarBillCountry Then
                            '干线订单类型下，只有混合排车订单才能改变状态
                            If rsT.Rows(i).Item("FixDocIndex") = 10 Then
                                Call Me.SubMakeOrderBillStatus(rsT.Rows(i).Item("OrderBillID"), lMyStattus)
                            End If
                        Else
                            ' This Else covers every bill type other than 0, not only type 1.
                            If rsT.Rows(i).Item("CarBillOpType") = 2 Then
                                Call Me.SubMakeOrderBillStatus(rsT.Rows(i).Item("OrderBillID"), lMyStattus)
                            End If
                        End If
                    Else
                        Call Me.SubMakeOrderBillStatus(rsT.Rows(i).Item("OrderBillID"), lMyStattus)
                    End If
                Else
                    ' For any status other than 200, each order is passed on.
                    ' SubMakeOrderBillStatus still refuses a lower value.
                    Call Me.SubMakeOrderBillStatus(rsT.Rows(i).Item("OrderBillID"), lMyStattus)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Moves one order to a new status, then marks its node and writes a log entry. Example: an
    ''' order at 50 asked for 30 keeps 50, with no node or log change. Asked for 80, it becomes 80,
    ''' gets node 6 and a log entry.
    ''' </summary>
    Public Sub SubMakeOrderBillStatus(lMyOrderBillID As Integer, lMyStatus As Integer)
        Dim strSQL As String = ""
        Dim rsT As DataTable = Nothing
        strSQL = "Select StatusOrderBillType from  SvcOrderBill Where OrderBillID=" & lMyOrderBillID
        rsT = Me.G_objService.DB_ExecSelectSQLTable(strSQL, False)
        ' An order ID with no row returns without any change.
        If rsT.Rows.Count > 0 Then
            ' An order's status never moves down. An equal value still passes, which rewrites the
            ' order's node person and times and adds another log entry.
            If rsT.Rows(0).Item("StatusOrderBillType") <= lMyStatus Then
                strSQL = "Update SvcOrderBill Set StatusOrderBillType=" & lMyStatus & " Where OrderBillID=" & lMyOrderBillID
                ' The node and the log entry follow only when the update reports success.
                If Me.G_objService.DB_ExecUpdateSQL(strSQL, False) = True Then
                    MakeOrderBillNode(lMyOrderBillID, lMyStatus)
                    ' The log text uses the SystemValues display constants, not the car bill
                    ' status constants that MakeCarStowage uses for its log.
                    G_MakeLogTMS(Me.G_objService, SysLogType.Log_TMS_OrderBill, "订单状态操作至" & Me.G_objService.CO_ConvertToString(AWSysBase.SysConst.AllConstants.SystemValues, lMyStatus), lMyOrderBillID, -1, -1, -1)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike MakeCarNode, no flag is checked here. Each call overwrites the person and dates of
    ''' the node it marks.
    ''' </summary>
    Public Sub MakeOrderBillNode(lMyOrderBillID As Integer, lMyStatus As Integer)
        Dim strSQL As String = ""
        Dim rsT As DataTable = Nothing
        ' Order node rows are looked up by OrderBillID only.
        strSQL = "Select OrderNodeID From SvcOrderNode Where OrderBillID=" & lMyOrderBillID
        rsT = Me.G_objService.DB_ExecSelectSQLTable(strSQL, False)
        ' Order node rows are keyed by OrderBillID. MakeCarNode uses rows in the same table keyed
        ' by TrkCarBillID.
        If rsT.Rows.Count <= 0 Then
            ' A missing row is inserted with just OrderBillID, so the update below always has a
            ' row to change.
            strSQL = "insert into SvcOrderNode (OrderBillID) values (" & lMyOrderBillID & ")"
            Me.G_objService.DB_ExecUpdateSQL(strSQL, False)
        End If

        ' Order status 25 marks node 3, 30 and 50 mark nodes 4 and 5, 80 marks node 6 and 200
        ' marks node 9. OrderSendStowage marks node 7 and OrderEndOver node 10. Any other value
        ' leaves the row as it was found or inserted.
        Select Case lMyStatus
            Case TMSOrderStatus.OrderPickLoad
                '生单
                strSQL = "update SvcOrderNode set OrderNode3Flag =1 ,OrderNode3PersonNo ='" & Me.G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode3Date ='" & Now & "',OrderNode3ActualDate='" & Now & "'"
                strSQL = strSQL & " where OrderBillID =" & lMyOrderBillID
                Me.G_objService.DB_ExecUpdateSQL(strSQL, False)
            ' Order status 30 and 50 both mark nodes 4 and 5.
            Case TMSOrderStatus.OrderPickOver
                '揽收
                strSQL = "update SvcOrderNode set OrderNode4Flag =1 ,OrderNode4PersonNo ='" & Me.G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode4Date ='" & Now & "',OrderNode4ActualDate='" & Now & "'"
                strSQL = strSQL & " where OrderBillID =" & lMyOrderBillID
                Me.G_objService.DB_ExecUpdateSQL(strSQL, False)
                ' Node 5 is written in a second statement with a new call to Now, so its time can
                ' differ slightly from node 4.
                strSQL = "update SvcOrderNode set OrderNode5Flag =1 ,OrderNode5PersonNo ='" & Me.G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode5Date ='" & Now & "',OrderNode5ActualDate='" & Now & "'"
                strSQL = strSQL & " where OrderBillID =" & lMyOrderBillID
                Me.G_objService.DB_ExecUpdateSQL(strSQL, False)

            ' Runs the same two updates as order status 30.
            Case TMSOrderStatus.OrderLongDepart
                strSQL = "update SvcOrderNode set OrderNode4Flag =1 ,OrderNode4PersonNo ='" & Me.G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode4Date ='" & Now & "',OrderNode4ActualDate='" & Now & "'"
                strSQL = strSQL & " where OrderBillID =" & lMyOrderBillID
                Me.G_objService.DB_ExecUpdateSQL(strSQL, False)
                strSQL = "update SvcOrderNode set OrderNode5Flag =1 ,OrderNode5PersonNo ='" & Me.G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode5Date ='" & Now & "',OrderNode5ActualDate='" & Now & "'"
                strSQL = strSQL & " where OrderBillID =" & lMyOrderBillID
                Me.G_objService.DB_ExecUpdateSQL(strSQL, False)

            ' Node 6 is the arrival node, reached from car status 80 on type 0 bills.
            Case TMSOrderStatus.OrderSendStkIn
                '发车
                strSQL = "update SvcOrderNode set OrderNode6Flag =1 ,OrderNode6PersonNo ='" & Me.G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode6Date ='" & Now & "',OrderNode6ActualDate='" & Now & "'"
                strSQL = strSQL & " where OrderBillID =" & lMyOrderBillID
                Me.G_objService.DB_ExecUpdateSQL(strSQL, False)
            Case TMSOrderStatus.OrderSendStowage
                '到货通知
                strSQL = "update SvcOrderNode set OrderNode7Flag =1 ,OrderNode7PersonNo ='" & Me.G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode7Date ='" & Now & "',OrderNode7ActualDate='" & Now & "'"
                strSQL = strSQL & " where OrderBillID =" & lMyOrderBillID
                Me.G_objService.DB_ExecUpdateSQL(strSQL, False)
            ' Node 9 is reached only for orders that passed the status 200 filter in
            ' MakeOrderBillInfo.
            Case TMSOrderStatus.OrderSendSignAll
                '回单生成
                strSQL = "update SvcOrderNode set OrderNode9Flag =1 ,OrderNode9PersonNo ='" & Me.G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode9Date ='" & Now & "',OrderNode9ActualDate='" & Now & "'"
                strSQL = strSQL & " where OrderBillID =" & lMyOrderBillID
                Me.G_objService.DB_ExecUpdateSQL(strSQL, False)
            Case TMSOrderStatus.OrderEndOver '结算单生成
                strSQL = "update SvcOrderNode set OrderNode10Flag =1 ,OrderNode10PersonNo ='" & Me.G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo) & "' ,OrderNode10Date ='" & Now & "',OrderNode10ActualDate='" & Now & "'"
                strSQL = strSQL & " where OrderBillID =" & lMyOrderBillID
                Me.G_objService.DB_ExecUpdateSQL(strSQL, False)
        End Select
    End Sub

    ''' <summary>
    ''' Writes one trace per linked order. The passed text is replaced for arrivals of type 1 bills
    ''' and for all departures. For stroke type 2 the destination city and area are put before it.
    ''' </summary>
    Public Sub MakeTrkTrance(lMyTrkCarBillID As Integer, strTraceAddress As String, ByVal lStrokeType As Integer)
        ' One trace object is reused for every order, and ClearData before each row keeps the
        ' saved traces apart.
        Dim objTrkTrace As New TrkTrace
        objTrkTrace.SetService(Me.G_objService)
        ' The reload supplies the CarBillType and CarBillOpType read below. When it fails, no
        ' trace is written.
        If Me.LoadFromDB(lMyTrkCarBillID) = True Then
            objTrkTrace.ClearData(False)
            Dim strSQL As String = ""
            Dim rs As DataTable = Nothing
            strSQL = ""
            ' Returns the order ID plus the load and destination city and area names from each
            ' order's port row.
            strSQL = strSQL & vbCrLf & "Select "
            strSQL = strSQL & vbCrLf & "	TrkTransBill.OrderBillID"
            strSQL = strSQL & vbCrLf & "	,LoadCityNo.CityNameC As LoadCityNameC"
            strSQL = strSQL & vbCrLf & "	,LoadAreaNo.AreaNameC As LoadAreaNameC"
            strSQL = strSQL & vbCrLf & "	,DestCityNo.CityNameC As DestCityNameC"
            strSQL = strSQL & vbCrLf & "	,DestAreaNo.AreaNameC As DestAreaNameC"
            strSQL = strSQL & vbCrLf & "From"
            ' Orders without a port row are dropped by the inner join. City and area names use
            ' left joins, so a missing name does not drop the order.
            strSQL = strSQL & vbCrLf & "	TrkTransBill Inner Join SvcOrderBill On TrkTransBill.OrderBillID=SvcOrderBill.OrderBillID"
            strSQL = strSQL & vbCrLf & "	Inner Join SvcOrderPort On SvcOrderBill.OrderPortID=SvcOrderPort.OrderPortID"
            strSQL = strSQL & vbCrLf & "	Left Join MTCity As LoadCityNo On SvcOrderPort.LoadCityNo=LoadCityNo.CityNo"
            strSQL = strSQL & vbCrLf & "	Left Join MTArea As LoadAreaNo On SvcOrderPort.LoadAreaNo=LoadAreaNo.AreaNo"
            strSQL = strSQL & vbCrLf & "	Left Join MTCity As DestCityNo On SvcOrderPort.DestCityNo=DestCityNo.CityNo"
            strSQL = strSQL & vbCrLf & "	Left Join MTArea As DestAreaNo On SvcOrderPort.DestAreaNo=DestAreaNo.AreaNo "
            strSQL = strSQL & vbCrLf & "Where "
            strSQL = strSQL & vbCrLf & "	TrkTransBill.TrkCarBillID=" & lMyTrkCarBillID
            rs = Me.G_objService.DB_ExecSelectSQLTable(strSQL, False)

            If rs.Rows.Count > 0 Then
                For i As Integer = 0 To rs.Rows.Count - 1
                    ' Cleared on each row so that no field from the previous order carries over
                    ' into this trace.
                    objTrkTrace.ClearData(False)
                    ' Stroke 0 is arrival, 1 departure and 2 sign, giving CurrOBLStatus 2, 1 and
                    ' 3. Any other value still saves a trace, with neither field set here.
                    Select Case lStrokeType
                        Case 0 '到港
                            ' Type 0 arrivals keep the passed text unchanged.
                            If Me.CarBillType = SysConst.SysCarBillType.CarBillCity Then
                                If CarBillOpType = 2 Then
                                    ' Assigning to the ByVal parameter changes only the local
                                    ' copy. Every later row gets the same replaced text.
                                    strTraceAddress = "短驳送货到站"
                                Else
                                    strTraceAddress = "短驳提货到站"
                                End If
                            End If
                            objTrkTrace.TraceAddress = strTraceAddress
                            objTrkTrace.CurrOBLStatus = 2
                        Case 1 '发车
                            ' Bill types other than 0 and 1 fall through both tests and keep the
                            ' passed text.
                            If Me.CarBillType = SysConst.SysCarBillType.CarBillCountry Then
                                ' The row's load city name is followed by fixed departure text,
                                ' and the passed text is ignored.
                                strTraceAddress = rs.Rows(i).Item("LoadCityNameC") & "干线发车"
                                lStrokeType = 1
                            ElseIf Me.CarBillType = SysConst.SysCarBillType.CarBillCity Then
                                If Me.CarBillOpType = 2 Then
                                    ' Delivery (CarBillOpType 2) names the destination city.
                                    ' Pickup names the load city and load area with a space
                                    ' between them.
                                    strTraceAddress = rs.Rows(i).Item("DestCityNameC") & "短驳送货发车"
                                Else
                                    strTraceAddress = rs.Rows(i).Item("LoadCityNameC") & " " & rs.Rows(i).Item("LoadAreaNameC") & "短驳提货发车"
                                End If
                            End If
                            objTrkTrace.TraceAddress = strTraceAddress
                            objTrkTrace.CurrOBLStatus = 1
                        Case 2 '到货
                            ' Example: destination city C, area A and passed text T give "C AT",
                            ' with no space before the passed text.
                            objTrkTrace.TraceAddress = rs.Rows(i).Item("DestCityNameC") & " " & rs.Rows(i).Item("DestAreaNameC") & strTraceAddress
                            objTrkTrace.CurrOBLStatus = 3
                    End Select
                    ' Each trace is tied to one order. No TrkCarBillID is set here, unlike the
                    ' arrival trace in MakeCarStowage.
                    objTrkTrace.OrderBillID = rs.Rows(i).Item("OrderBillID")
                    objTrkTrace.MakingDate = Now
                    objTrkTrace.ShowDate = Now
                    objTrkTrace.MakingPersonNo = Me.G_objService.LG_GetParaStr(SysConst.LGParaType.PerNo)
                    objTrkTrace.SaveToDB()
                Next
            End If

        End If
    End Sub
    '生成入库单
    Public Sub SubMakeInStock(lMyTrkCarBillID As Integer)
        '入库单   创建库存 
        '提货入库  送货入库
        Dim strSQL As String = ""
        Dim rs As DataTable = Nothing
        ' A single stock object handles every row of the bill.
        Dim objTrkStock As New TrkStock
        objTrkStock.SetService(Me.G_objService)
        ' These hold the current row's values and are overwritten by each row's reads.
        Dim lTrkTransBillID As Integer = -1, lVANType As Integer = -1, FixDocIndex As Integer = -1, lOrderBillID As Integer = -1
        Dim AreaSite As String = ""
        Me.SetService(Me.G_objService)

        ' On a failed load only ErrorMessage is set, and nothing is stocked.
        If Me.LoadFromDB(lMyTrkCarBillID) = False Then
            Me.ErrorMessage = "数据装载失败！"
            Return
        Else
            ' Stock goes to the bill's destination site, with the local site as the fallback when
            ' LocDestNo is empty.
            AreaSite = Me.LocDestNo
            If AreaSite.Length <= 0 Then
                AreaSite = Me.G_objService.LG_GetParaStr(SysConst.LGParaType.LocSiteNo)
            End If
            strSQL = ""
            ' Uses the same inner joins as MakeOrderBillInfo, so orders lacking a customer row get
            ' no stock.
            strSQL = strSQL & vbCrLf & "Select "
            strSQL = strSQL & vbCrLf & "	TrkTransBill.TrkTransBillID"
            strSQL = strSQL & vbCrLf & "	,SvcOrderBill.VANType"
            strSQL = strSQL & vbCrLf & "	,SvcOrderCustomer.FixDocIndex"
            strSQL = strSQL & vbCrLf & "	,SvcOrderBill.OrderBillID"
            strSQL = strSQL & vbCrLf & "From "
            strSQL = strSQL & vbCrLf & "	TrkCarBill Inner Join TrkTransBill On TrkCarBill.TrkCarBillID=TrkTransBill.TrkCarBillID"
            strSQL = strSQL & vbCrLf & "	Inner Join SvcOrderBill On TrkTransBill.OrderBillID=SvcOrderBill.OrderBillID"
            strSQL = strSQL & vbCrLf & "	inner Join SvcOrderCustomer On SvcOrderBill.OrderCustomerID=SvcOrderCustomer.OrderCustomerID"
            strSQL = strSQL & vbCrLf & "Where TrkCarBill.TrkCarBillID=" & lMyTrkCarBillID
            rs = Me.G_objService.DB_ExecSelectSQLTable(strSQL, False)
            If rs.Rows.Count > 0 Then
                For i As Integer = 0 To rs.Rows.Count - 1
                    ' Each value is assigned to an Integer, so a null in any of these columns
                    ' throws. The exception leaves this method and reaches the caller's handler.
                    lTrkTransBillID = rs.Rows(i).Item("TrkTransBillID")
                    lVANType = rs.Rows(i).Item("VANType")
                    FixDocIndex = rs.Rows(i).Item("FixDocIndex")
                    lOrderBillID = rs.Rows(i).Item("OrderBillID")
                    '团单自动入库
                    If lVANType = 3 Then
                        ' Each call passes the site, a code and the transport bill ID. VANType 3
                        ' uses code 11 at the destination site, whatever the bill type.
                        objTrkStock.MakeStkInTransBill(AreaSite, 11, lTrkTransBillID)
                    Else
                        ' For type 0 bills, the code is 13 when FixDocIndex is 1 or ReceiptType is
                        ' 1, and 11 otherwise.
                        If Me.CarBillType = SysConst.SysCarBillType.CarBillCountry Then
                            If FixDocIndex = 1 Then '杂订单为入库
                                objTrkStock.MakeStkInTransBill(AreaSite, 13, lTrkTransBillID)
                            Else
                                If (Me.ReceiptType = 1) Then    '无收货单，货直接入库
                                    objTrkStock.MakeStkInTransBill(AreaSite, 13, lTrkTransBillID)
                                Else  '生成收货单，收货单入库，货站入库
                                    objTrkStock.MakeStkInTransBill(AreaSite, 11, lTrkTransBillID)
                                End If
                            End If
                        Else
                            ' For other bill types, delivery (CarBillOpType 2) uses code 11 at the
                            ' destination site.
                            If Me.CarBillOpType = 2 Then '送货入库
                                objTrkStock.MakeStkInTransBill(AreaSite, 11, lTrkTransBillID)
                            Else '提货入库
                                ' Pickup uses the bill's load site, or "001" when LocLoadNo is
                                ' empty, with code 12.
                                If Me.LocLoadNo.Length > 0 Then
                                    AreaSite = Me.LocLoadNo
                                Else
                                    AreaSite = "001"
                                End If
                                If (Me.ReceiptType = 1) Then
                                    objTrkStock.MakeStkInTransBill(AreaSite, 12, lTrkTransBillID)
                                Else
                                    objTrkStock.MakeStkInTransBill(AreaSite, 12, lTrkTransBillID)
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' The passed stage is used only when the bill cannot be loaded. Otherwise it is 30 for type 1
    ''' bills with CarBillOpType 2, 10 for other type 1 bills, and 20 for the rest.
    ''' </summary>
    Public Sub SubMakeTransStatus(lMyTrkCarBillID As Integer, lMyTransStatus As Integer)
        ' Once the bill loads, the computed stage replaces the parameter. A type 0 bill, for
        ' example, always stores 20.
        If Me.LoadFromDB(lMyTrkCarBillID) Then
            If Me.CarBillType = SysConst.SysCarBillType.CarBillCity Then
                If Me.CarBillOpType = 2 Then
                    lMyTransStatus = 30
                Else
                    lMyTransStatus = 10
                End If
            Else
                lMyTransStatus = 20
            End If
        End If
        Dim strSQL As String = ""
        Dim rs As DataTable = Nothing
        strSQL = ""
        strSQL = strSQL & vbCrLf & "Select  "
        strSQL = strSQL & vbCrLf & "	TrkTransBill.OrderBillID "
        strSQL = strSQL & vbCrLf & "From "
        strSQL = strSQL & vbCrLf & "	TrkTransBill "
        strSQL = strSQL & vbCrLf & "Where  "
        strSQL = strSQL & vbCrLf & "	TrkTransBill.TrkCarBillID=" & lMyTrkCarBillID
        ' Every transport bill row of the car bill is used. An order linked twice is updated twice
        ' with the same value.
        rs = Me.G_objService.DB_ExecSelectSQLTable(strSQL, False)
        If rs.Rows.Count > 0 Then
            ' Each row sends its own update. For example, a type 1 bill with CarBillOpType 2
            ' writes 30 to each matching order.
            For i As Integer = 0 To rs.Rows.Count - 1
                ' Only orders whose OBLInnerType is 182 get MOut1ID. Other orders linked to the
                ' bill are left unchanged.
                Me.G_objService.DB_ExecUpdateSQL("Update SvcOrderBill Set MOut1ID=" & lMyTransStatus & " Where OBLInnerType=" & SysConst.SysOBLInnerType.OrderTMSOrder & " And OrderBillID=" & rs.Rows(i).Item("OrderBillID"), False)
            Next
        End If
    End Sub

End Class
