' Records one stage of progress on the node row of a sales order or a vehicle transport bill.
' MakeEachSave looks up the SvcOrderNode row for that bill. If none exists, it inserts one through
' the inherited SaveToDB. It then stamps the chosen stage's flag, operator, stated date and actual
' time on that row. The stage number picks which group of columns is written, so calls for
' different stages fill different columns of the same row.
Imports ADODB
Imports System
Imports AWSysBase
Imports AWTruckBase
Imports AWSvcMain
Public Class SvcOrderNode
    Inherits AWSvcMain.SvcOrderNode
    ''' <summary>
    ''' 保存节点，每条销售订单或者每条运输单只允许保存一次相同的节点信息
    ''' </summary>
    ''' <param name="lMyNoteFlag">节点类型，1-到达、2-离开、3-完成；不设定类型时只需使用节点预定义功能</param>
    Public Function MakeEachSave( _
            ByVal lMyOrderBillID As Integer, _
            ByVal lMyTrkCarBillID As Integer, _
            ByVal lMyNoteFlag As Integer, _
            ByVal dtMyNoteDate As Date) As Boolean
        Dim lNodeID As Integer
        Dim strSQL As String = ""
        Dim rsTemp As ADODB.Recordset
        ' Runs before the key property is assigned below, so that assignment is in place when
        ' SaveToDB is reached.
        ClearData(False)

        rsTemp = Nothing
        lNodeID = -1
        strSQL = ""
        strSQL = strSQL & vbCrLf & "Select OrderNodeID from SvcOrderNode where"
        ' A positive order ID takes precedence. Otherwise the lookup and any new row use the
        ' transport bill ID alone, so only one of the two key properties is set.
        If lMyOrderBillID > 0 Then
            strSQL = strSQL & vbCrLf & "     OrderBillID =" & lMyOrderBillID
            OrderBillID = lMyOrderBillID
        Else
            strSQL = strSQL & vbCrLf & "     TrkCarBillID =" & lMyTrkCarBillID
            TrkCarBillID = lMyTrkCarBillID
        End If
        rsTemp = G_objService.DB_ExecSelectSQL(strSQL, False)
        If rsTemp.RecordCount > 0 Then
            ' An existing row is reused, taking the first ID returned, which keeps one node row
            ' per bill.
            lNodeID = CInt(G_objService.SB_MyVal(rsTemp("OrderNodeID").Value))
        Else
            ' If the insert fails, nothing is updated and False is returned.
            If Me.SaveToDB() = True Then lNodeID = OrderNodeID Else Return False
        End If

        '更新实际到达时间
        Try
            ' Only the update runs inside this Try; an exception from the lookup or the insert
            ' above reaches the caller.
            strSQL = ""
            strSQL = strSQL & vbCrLf & "update"
            strSQL = strSQL & vbCrLf & "    SvcOrderNode"
            strSQL = strSQL & vbCrLf & "set"
            ' Column names are built from the stage number: stage 2 writes OrderNode2Flag,
            ' OrderNode2PersonNo, OrderNode2Date and OrderNode2ActualDate, so the value must match
            ' an existing column group.
            strSQL = strSQL & vbCrLf & "    OrderNode" & lMyNoteFlag & "Flag =1,"
            strSQL = strSQL & vbCrLf & "    OrderNode" & lMyNoteFlag & "PersonNo ='" & G_objService.LG_GetParaStr(LG_ParaCList.PersonNo) & "',"
            strSQL = strSQL & vbCrLf & "    OrderNode" & lMyNoteFlag & "Date ='" & dtMyNoteDate & "',"
            ' Stage 1 keeps its actual time in OrderNodeActualDate rather than a numbered column.
            ' The actual time is the local clock, while the Date column takes the caller's date.
            If lMyNoteFlag = 1 Then
                strSQL = strSQL & vbCrLf & "    OrderNodeActualDate='" & Now & "'"
            Else
                strSQL = strSQL & vbCrLf & "    OrderNode" & lMyNoteFlag & "ActualDate='" & Now & "'"
            End If
            strSQL = strSQL & vbCrLf & "Where"
            strSQL = strSQL & vbCrLf & "    OrderNodeID =" & lNodeID

            ' False is returned when the update call reports failure or throws.
            If G_objService.DB_ExecUpdateSQL(strSQL, False) = False Then
                Return False
            End If
        Catch ex As Exception
            ErrorMessage = "节点保存异常，" & ex.Message
            Return False
        End Try

        Return True
    End Function

End Class
