' Keeps a transport line in step with its stock detail rows and its parent transport bill. Saving
' checks that a new line has a bill, lets the base class write it, then passes the bill ID to
' TrkTransBill.MakeTotal. SubJudge gates deletion on the car bill status and hands off to Delete,
' which cancels a linked stock-in, refuses lines already unloaded, removes the line's stock
' details and the line, then updates the bill and deletes it once no lines remain. MakeTotal
' rebuilds a line's totals from its stock details and passes the change on to the bill. Each
' helper object gets the same G_objService through SetService before use.
Imports Fennoza.AWSysBase

Public Class TrkTransItem
    Inherits Fennoza.AWTruckBase.TrkTransItem
    ''' <summary>
    ''' Hides the base SaveToDB: the base call does the write, and this version adds a bill check
    ''' before it and the bill update after it.
    ''' </summary>
    Public Function SaveToDB() As Boolean
        ' Only unsaved new lines must carry a TrkTransBillID of 1 or more; lines already stored
        ' skip this check, so an update with no bill still saves.
        If Me.ObjStatus = SysConst.SysObjStatusConstants.新增未存 Then
            If Me.TrkTransBillID < 1 Then
                Me.ErrorMessage = "TransBillID不能为空!"
                Return False
            End If
        End If

        If MyBase.SaveToDB() Then
            ' A line with no bill (ID below 1) saves without touching any bill, and MakeTotal's
            ' result is not checked, so True follows any successful base save.
            If Me.TrkTransBillID >= 1 Then
                Dim cMyTrkTransBill As New TrkTransBill()
                cMyTrkTransBill.SetService(Me.G_objService)
                cMyTrkTransBill.MakeTotal(Me.TrkTransBillID)
            End If
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Deletes the line unless its car bill's status is 35 or higher. Below 35, or with no car bill,
    ''' the call goes on to Delete.
    ''' </summary>
    Public Function SubJudge(ByVal lMyTrkTransItemID As Integer) As Boolean
        Dim strSql As String = "select TrkCarBill.CarBillStatus " & _
                                " from TrkTransItem " & _
                                " inner join TrkTransBill on TrkTransBill.TrkTransBillID=TrkTransItem.TrkTransBillID" & _
                                " inner join TrkCarBill on TrkCarBill.TrkCarBillID=trktransbill.TrkCarBillID" & _
                                " where TrkTransItem.TrkTransItemID=" & lMyTrkTransItemID
        ' Only the first row is read; when the line has no bill or the bill has no car bill, the
        ' inner joins return no rows and the delete goes ahead.
        Dim trChk As DataTable = Me.G_objService.DB_ExecSelectSQLTable(strSql, False)
        If trChk.Rows.Count > 0 AndAlso Me.G_objService.SB_MyVal(trChk.Rows(0)("CarBillStatus")) >= SysConst.TMSCarBillStatus.CarDepart Then
            Me.ErrorMessage = "已经装货完成，不可删除!"
            Return False
        Else
            Return Me.Delete(lMyTrkTransItemID)
        End If

    End Function
    ''' <summary>
    ''' Order matters: stock-in cancel, arrival check, detail deletes, line delete, bill update.
    ''' Returns False with ErrorMessage set when the line cannot be loaded, has arrived quantity, or
    ''' a detail delete fails.
    ''' </summary>
    Public Function Delete(ByVal lMyTrkTransItemID As Integer) As Boolean
        Dim strSql As String = ""
        ' Finds the stock header reached through this line's StockDtlInOutType 0 detail rows, the
        ' same type MakeTotal adds to the arrived totals.
        strSql = "Select"
        strSql &= vbCrLf & "    TrkStock.TrkStockID"
        strSql &= vbCrLf & "From"
        strSql &= vbCrLf & "    TrkStockDetail Inner Join TrkStockItem On TrkStockDetail.TrkStockItemID=TrkStockItem.TrkStockItemID"
        strSql &= vbCrLf & "    And TrkStockDetail.StockDtlInOutType=0"
        strSql &= vbCrLf & "    Inner Join TrkStock On TrkStockItem.TrkStockID=TrkStock.TrkStockID"
        strSql &= vbCrLf & "Where TrkTransItemID=" & lMyTrkTransItemID
        Dim rsChk As ADODB.Recordset = Me.G_objService.DB_ExecSelectSQL(strSql)
        ' Only the first stock found is passed to TrkStock.MakeStkInStockCancel, and this step
        ' runs before the line is loaded or checked.
        If Not rsChk.EOF Then
            Dim cTrkStock As New TrkStock()
            cTrkStock.SetService(Me.G_objService)
            cTrkStock.MakeStkInStockCancel(rsChk.Fields("TrkStockID").Value)
        End If

        ' Loading through MyBase fills Me from the stored row, so TransArriQty and TrkTransBillID
        ' below come from the database, not from what Me held before.
        If MyBase.LoadFromDB(lMyTrkTransItemID) = True Then
            ' Any arrived quantity above zero blocks the delete; a line with TransArriQty 3
            ' returns False here.
            If Me.TransArriQty > 0 Then
                Me.ErrorMessage = "已经站点卸货，不可删除!"
                Return False
            End If
            ' Kept in a local so the bill can still be updated and checked after the line row is
            ' gone.
            Dim lMyTransBillID As Integer = Me.TrkTransBillID
            
            Dim cMyStockDetail As New TrkStockDetail()
            cMyStockDetail.SetService(Me.G_objService)
            Dim strSql_StockDetailID As String = "Select TrkStockDetailID From TrkStockDetail Where TrkTransItemID=" & lMyTrkTransItemID
            Dim rsMyStockDetail As ADODB.Recordset = Me.G_objService.DB_ExecSelectSQL(strSql_StockDetailID)
            ' Each stock detail pointing at this line is deleted in turn; the first failure stops
            ' the loop, copies that detail's ErrorMessage and leaves the line in place.
            While Not rsMyStockDetail.EOF
                If cMyStockDetail.Delete(rsMyStockDetail.Fields("TrkStockDetailID").Value) = False Then
                    Me.ErrorMessage = cMyStockDetail.ErrorMessage
                    Return False
                End If
                rsMyStockDetail.MoveNext()
            End While

            If MyBase.Delete(lMyTrkTransItemID) = True Then
                If lMyTransBillID >= 1 Then
                    Dim cMyTrkTransBill As New TrkTransBill()
                    cMyTrkTransBill.SetService(Me.G_objService)
                    cMyTrkTransBill.MakeTotal(lMyTransBillID)

                    '2016-11-17 添加如下，看 运输单 的明细是不是空的，如果是，删掉
                    rsMyStockDetail = Me.G_objService.DB_ExecSelectSQL("Select TrkTransItemID From TrkTransItem Where TrkTransBillID=" & lMyTransBillID)
                    ' The recordset variable now holds the bill's remaining lines; with none left
                    ' the bill is deleted too, and that Delete's result is not checked.
                    If rsMyStockDetail.EOF Then
                        cMyTrkTransBill.Delete(lMyTransBillID)
                    End If
                End If
                Return True
            End If
        End If
        Return False
    End Function

    Public Sub MakeTotal(ByVal lMyTrkTransItemID As Integer)
        ' IDs below 1 return at once with nothing loaded, saved or reported.
        If lMyTrkTransItemID < 1 Then
            Return
        End If
        ' Works on a fresh instance loaded by ID, so Me's own fields stay as they were; if the
        ' load fails nothing happens.
        Dim cMyTrkTransItem As New TrkTransItem()
        cMyTrkTransItem.SetService(Me.G_objService)
        Dim strSql As String = ""
        If cMyTrkTransItem.LoadFromDB(lMyTrkTransItemID) = True Then
            Dim dItemQty As Double = 0
            Dim dItemWT As Double = 0
            Dim dItemVol As Double = 0
            Dim dArrQty As Double = 0
            Dim dArrWT As Double = 0
            Dim dArrVol As Double = 0

            Dim dItemBadQty As Double = 0
            Dim dItemBadWT As Double = 0
            Dim dItemBadVol As Double = 0

            strSql = "Select StockDtlQty,StockDtlWT,StockDtlVol,StockDtlBadQty,StockDtlBadWT,StockDtlBadVol,StockDtlInOutType "
            ' The join with TrkStock leaves out detail rows whose TrkStockID has no stock header.
            strSql &= " From TrkStockDetail,TrkStock Where TrkStockDetail.TrkStockID=TrkStock.TrkStockID And TrkStockDetail.TrkTransItemID=" & lMyTrkTransItemID
            strSql &= " Order By StockDtlInOutType"
            Me.G_objService.Sys_WriteDebug("", strSql)
            Dim rsMyStockDtl As ADODB.Recordset = Me.G_objService.DB_ExecSelectSQL(strSql)
            ' Rows with StockDtlInOutType 0 (the arrival stock-in) add to the arrived and bad
            ' totals. Every other type (the stowage out of stock) adds to the item totals. For
            ' example, type-1 rows with quantities 10 and 5 plus a type-0 row with 8 give
            ' TransItemQty 15 and TransArriQty 8.
            While Not rsMyStockDtl.EOF
                If Me.G_objService.SB_MyVal(rsMyStockDtl.Fields("StockDtlInOutType").Value) <> 0 Then
                    dItemQty += Me.G_objService.SB_MyVal(rsMyStockDtl.Fields("StockDtlQty").Value)
                    dItemWT += Me.G_objService.SB_MyVal(rsMyStockDtl.Fields("StockDtlWT").Value)
                    dItemVol += Me.G_objService.SB_MyVal(rsMyStockDtl.Fields("StockDtlVol").Value)
                Else
                    dArrQty += Me.G_objService.SB_MyVal(rsMyStockDtl.Fields("StockDtlQty").Value)
                    dArrWT += Me.G_objService.SB_MyVal(rsMyStockDtl.Fields("StockDtlWT").Value)
                    dArrVol += Me.G_objService.SB_MyVal(rsMyStockDtl.Fields("StockDtlVol").Value)

                    dItemBadQty += Me.G_objService.SB_MyVal(rsMyStockDtl.Fields("StockDtlBadQty").Value)
                    dItemBadWT += Me.G_objService.SB_MyVal(rsMyStockDtl.Fields("StockDtlBadWT").Value)
                    dItemBadVol += Me.G_objService.SB_MyVal(rsMyStockDtl.Fields("StockDtlBadVol").Value)
                    Me.G_objService.Sys_WriteDebug("StockDtlBadVol", Me.G_objService.SB_MyVal(rsMyStockDtl.Fields("StockDtlBadVol").Value))
                    Me.G_objService.Sys_WriteDebug("dTransItemBadVol", dItemBadVol)
                End If
                rsMyStockDtl.MoveNext()
            End While
            ' All nine totals are overwritten, so a line with no detail rows ends with zeros
            ' everywhere.
            cMyTrkTransItem.TransItemQty = dItemQty
            cMyTrkTransItem.TransItemWT = dItemWT
            cMyTrkTransItem.TransItemVol = dItemVol
            cMyTrkTransItem.TransArriQty = dArrQty
            cMyTrkTransItem.TransArriWT = dArrWT
            cMyTrkTransItem.TransArriVol = dArrVol
            cMyTrkTransItem.TransItemBadQty = dItemBadQty
            cMyTrkTransItem.TransItemBadWT = dItemBadWT
            cMyTrkTransItem.TransItemBadVol = dItemBadVol
            ' The save result is not checked; the bill update runs whenever the line's bill ID is
            ' above 0.
            cMyTrkTransItem.SaveToDB()
            If cMyTrkTransItem.TrkTransBillID > 0 Then
                Dim cMyTrkTransBill As New TrkTransBill()
                cMyTrkTransBill.SetService(Me.G_objService)
                cMyTrkTransBill.MakeTotal(cMyTrkTransItem.TrkTransBillID)
            End If
        End If

    End Sub

End Class
