' Manages transport bills: numbering on add, guarded and cascading deletes, total recomputation
' and departure status changes. Deleting removes each transport item through its own delete and
' then the bill. It then re-totals the linked car bill and resets that car bill's status once no
' bill points to it. MakeTotal sums the bill's items into its own columns, then re-totals the car
' bill, so sums flow from item to bill to car bill. The departure methods change status and time
' with direct SQL and write a log entry on success.
Option Strict Off
Option Explicit On

Imports ADODB
Imports Fennoza.AWSysBase
Imports Fennoza.AWTruckBase


Public Class TrkTransBill
    Inherits AWTruckBase.TrkTransBill


#Region " 新增的代码段 "

    ''' <summary>
    ''' On add, an empty flow number is replaced by one generated by the service, so every new bill
    ''' reaches the base save with a number. A number that is already set is kept.
    ''' </summary>
    Public Function SaveToDB() As Boolean
        If ObjStatus = SysConst.SysObjStatusConstants.G_Const_Add Then
            If TransBillFlowNo.Length = 0 Then
                'TransBillNo必须是唯一的，由系统生成一个唯一的流水号! 
                TransBillFlowNo = G_objService.FL_GenerateFlowNo(1302, "")
            End If
        End If
        If MyBase.SaveToDB() = True Then
            Return True
        Else
            Return False
        End If
    End Function

    '-----------------------------------------------------------------------
    '判断状态加删除
    '-----------------------------------------------------------------------
    Public Function SubJudge(ByVal lMyTrkTransBillID As Integer) As Boolean
        Dim sSQL As String
        Dim oADOTable As DataTable
        sSQL = "select TrkCarBill.CarBillStatus from TrkCarBill"
        sSQL = sSQL + " inner join TrkTransBill on TrkCarBill.TrkCarBillID=TrkTransBill.TrkCarBillID"
        sSQL = sSQL + " where TrkTransBill.TrkTransBillID =" & lMyTrkTransBillID

        oADOTable = G_objService.DB_ExecSelectSQLTable(sSQL, False)
        ' A vehicle trip at status 35 or above blocks the delete. A lower status, or no trip,
        ' goes on to the full delete.
        If oADOTable.Rows.Count > 0 AndAlso G_objService.SB_MyVal(oADOTable.Rows(0)("CarBillStatus")) >= SysConst.TMSCarBillStatus.CarDepart Then
            ErrorMessage = "已经装货完成，不可删除!"
            Return False
        End If
        ' With no blocking status, the outcome and any ErrorMessage come from Delete.
        Return Delete(lMyTrkTransBillID)
    End Function

    Function Delete(ByVal lMyTrkTransBillID As Integer) As Boolean
        Dim sSQL As String
        Dim oTrkTransItem As TrkTransItem
        Dim oTrkTransItemRst As ADODB.Recordset
        Dim nTrkCarBillID As Integer
        Dim oTrkCarBill As TrkCarBill
        Dim oDataSetSource As DataTable
        Dim sSQLSource As String

        ' If the bill does not load, nothing is deleted and False is returned.
        If LoadFromDB(lMyTrkTransBillID) = True Then
            '删除TrkTransItem
            '1. 先逐条删除明细，以便可以处理运输到货中的子项. 
            sSQL = "Select TrkTransItemID,TransArriQty From TrkTransItem Where (TrkTransBillID=" & lMyTrkTransBillID & ")"
            oTrkTransItemRst = G_objService.DB_ExecSelectSQL(sSQL, False)
            If Not oTrkTransItemRst.EOF Then
                oTrkTransItem = New TrkTransItem
                oTrkTransItem.SetService(G_objService)
                ' One TrkTransItem instance is reused for every row. The first failed item delete
                ' stops the loop and returns False; items deleted before it stay deleted, and the
                ' bill stays.
                Do While Not oTrkTransItemRst.EOF
                    If oTrkTransItem.Delete(CInt(G_objService.SB_MyVal(oTrkTransItemRst.Fields("TrkTransItemID").Value))) = False Then
                        ErrorMessage = "删除TransItem错误! TrkTransItemID=" & G_objService.SB_MyVal(oTrkTransItemRst.Fields("TrkTransItemID").Value)
                        Return False
                    End If
                    oTrkTransItemRst.MoveNext()
                Loop
            End If
            ' The car bill ID is kept in a local before the base delete, so later steps do not
            ' depend on the object's state afterward.
            nTrkCarBillID = TrkCarBillID
            If MyBase.Delete(lMyTrkTransBillID) = True Then
                If MyBase.Delete(lMyTrkTransBillID) = True Then
                    ' An ID of 0 skips the re-total, but the remaining-bill query below still runs
                    ' with that ID.
                    If nTrkCarBillID >= 1 Then
                        oTrkCarBill = New TrkCarBill
                        oTrkCarBill.SetService(G_objService)
                        oTrkCarBill.MakeTotal(nTrkCarBillID)
                    End If

                    '更新车辆的状态为未发车，当且仅当最后一个订单删除的时候，才更新状态! 
                    sSQLSource = "select TrkTransBillID from TrkTransBill where TrkCarBillID=" & nTrkCarBillID
                    oDataSetSource = G_objService.DB_ExecSelectSQLTable(sSQLSource, False)
                    If oDataSetSource.Rows.Count = 0 Then
                        G_objService.DB_ExecUpdateSQL("update TrkCarBill set CarBillStatus=0 where TrkCarBillID=" & nTrkCarBillID, False)
                    End If
                    Return True
                End If
            Else
                Return False
            End If
        End If
        Return False
    End Function

    Public Sub MakeTotal(ByVal lMyTrkTransBillID As Integer)
        Dim oSelfBill As TrkTransBill
        Dim sSQL As String
        Dim oCarBill As TrkCarBill
        ' IDs below 1, or bills that fail to load, end the call with nothing written.
        If lMyTrkTransBillID < 1 Then Exit Sub
        oSelfBill = New TrkTransBill
        oSelfBill.SetService(G_objService)
        sSQL = ""
        If oSelfBill.LoadFromDB(lMyTrkTransBillID) = True Then
            sSQL = "Update TrkTransBill Set "
            ' Each column is the sum of one item column over rows with this bill ID, or 0 when
            ' there are none. Example: items with quantities 3 and 7 give TransBillQty 10, and
            ' arrived quantities 2 and 0 give TransBillArriQty 2.
            sSQL = sSQL & vbCrLf & "TransBillQty=(Select ISNULL(SUM(TransItemQty),0) From TrkTransItem Where TrkTransItem.TrkTransBillID=" & lMyTrkTransBillID & "),"
            sSQL = sSQL & vbCrLf & "TransBillWT=(Select ISNULL(SUM(TransItemWT),0) From TrkTransItem Where TrkTransItem.TrkTransBillID=" & lMyTrkTransBillID & "),"
            sSQL = sSQL & vbCrLf & "TransBillVol=(Select ISNULL(SUM(TransItemVol),0) From TrkTransItem Where TrkTransItem.TrkTransBillID=" & lMyTrkTransBillID & "),"
            sSQL = sSQL & vbCrLf & "TransBillArriQty=(Select ISNULL(SUM(TransArriQty),0) From TrkTransItem Where TrkTransItem.TrkTransBillID=" & lMyTrkTransBillID & "),"
            sSQL = sSQL & vbCrLf & "TransBillArriWT=(Select ISNULL(SUM(TransArriWT),0) From TrkTransItem Where TrkTransItem.TrkTransBillID=" & lMyTrkTransBillID & "),"
            sSQL = sSQL & vbCrLf & "TransBillArriVol=(Select ISNULL(SUM(TransArriVol),0) From TrkTransItem Where TrkTransItem.TrkTransBillID=" & lMyTrkTransBillID & "),"
            ' The damaged totals are written to the TansBill columns, as the table names them.
            sSQL = sSQL & vbCrLf & "TansBillBadQty=(Select ISNULL(SUM(TransItemBadQty),0) From TrkTransItem Where TrkTransItem.TrkTransBillID=" & lMyTrkTransBillID & "),"
            sSQL = sSQL & vbCrLf & "TansBillBadWT=(Select ISNULL(SUM(TransItemBadWT),0) From TrkTransItem Where TrkTransItem.TrkTransBillID=" & lMyTrkTransBillID & "),"
            sSQL = sSQL & vbCrLf & "TansBillBadVol=(Select ISNULL(SUM(TransItemBadVol),0) From TrkTransItem Where TrkTransItem.TrkTransBillID=" & lMyTrkTransBillID & ")"
            sSQL = sSQL & " Where TrkTransBillID=" & lMyTrkTransBillID
            G_objService.DB_ExecUpdateSQL(sSQL, False)
            ' The car bill is re-totaled only after this bill's UPDATE, and only when the bill is
            ' linked to one.
            If oSelfBill.TrkCarBillID > 0 Then
                oCarBill = New TrkCarBill
                oCarBill.SetService(G_objService)
                oCarBill.MakeTotal(oSelfBill.TrkCarBillID)
            End If
        End If
    End Sub

#End Region


#Region " 新增的联动方法 "


    '-----------------------------------------------------------------------
    '订单运输发车! 
    '-----------------------------------------------------------------------
    Public Function MakeDepart(ByVal lMyTrkTransBillID As Integer) As Boolean
        ' A bill that fails to load returns False without a status check or update.
        If LoadFromDB(lMyTrkTransBillID) = True Then
            ' Any status at or past StatusDepart is rejected, so departing twice fails rather than
            ' moving the departure time.
            If TransBillStatus >= SysConst.TMSTransBillStatus.StatusDepart Then
                ErrorMessage = "当前状态错误!"
                Return False
            End If

            Dim sSQL As String
            ' The time comes from the service's SB_GetTimeNow and is quoted into the statement.
            ' The loaded object's properties are not changed by this update.
            sSQL = "Update TrkTransBill Set TransBillStatus=" & SysConst.TMSTransBillStatus.StatusDepart & ",TransDepartDate='" & G_objService.SB_GetTimeNow() & "' Where TrkTransBillID=" & lMyTrkTransBillID
            If G_objService.DB_ExecUpdateSQL(sSQL, False) = True Then
                ' The log entry uses the IDs from the loaded bill and is written only when the
                ' update succeeds.
                modSysLog.G_MakeLogTMS(G_objService, modSysLog.SysLogType.Log_TMS_OrderBill, "订单运输发车!", OrderBillID, TrkCarBillID, -1, TrkTransBillID)
                Return True
            Else
                ' A failed update passes the service's error text on to the caller.
                ErrorMessage = G_objService.ErrorMessage
                Return False
            End If
        End If
        Return False
    End Function


    '-----------------------------------------------------------------------
    '订单运输取消发车! 
    '-----------------------------------------------------------------------
    Public Function MakeDepartCancel(ByVal lMyTrkTransBillID As Integer) As Boolean
        If LoadFromDB(lMyTrkTransBillID) = True Then
            ' Only a bill exactly at StatusDepart can be cancelled; both later and earlier
            ' statuses are rejected.
            If Not (TransBillStatus = SysConst.TMSTransBillStatus.StatusDepart) Then
                ErrorMessage = "当前状态错误!"
                Return False
            End If
            Dim sSQL As String
            ' Cancelling resets the status to StatusInit and writes the fixed date 1900-01-01 in
            ' place of the departure time.
            sSQL = "Update TrkTransBill Set TransBillStatus=" & SysConst.TMSTransBillStatus.StatusInit & ",TransDepartDate='1900-01-01' Where TrkTransBillID=" & lMyTrkTransBillID
            If G_objService.DB_ExecUpdateSQL(sSQL, False) = True Then
                modSysLog.G_MakeLogTMS(G_objService, modSysLog.SysLogType.Log_TMS_OrderBill, "订单运输取消发车!", OrderBillID, TrkCarBillID, -1, TrkTransBillID)
                Return True
            Else
                ErrorMessage = G_objService.ErrorMessage
                Return False
            End If
        End If
        Return False
    End Function


#End Region


End Class
