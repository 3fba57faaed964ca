' Saves a truck bill and keeps its header totals in step with its lines. SaveToDBTMS fills in a
' missing bill code when ObjStatus is 0 and hands the save to the base class. It calls MakeTotal
' only when that save succeeds. MakeTotal sums quantity, weight and volume over the
' SvcTruckConBill rows tied to the bill and writes the three sums to the bill's header columns.
Imports ADODB
Imports System
Imports AWSysBase
Imports AWTruckBase
Public Class SvcTruckBill
    Inherits AWSvcMain.SvcTruckBill

    ''' <summary>
    ''' 特殊实现资源不足状态下，补充生成合同记录。
    ''' 通过编码是否为空来判断生成
    ''' </summary>
    ''' <remarks>资源不足时，后续才能生成提单编码；在生成提单时，检测提单编码是否为空，
    ''' 若为空自动生成提单编码
    ''' </remarks>
    Public Shadows Function SaveToDBTMS() As Boolean
        '运单的合同编码根据资源不足时的状态再次生成
        If ObjStatus = 0 Then
            ' A code is generated only when ObjStatus is 0 and the code is empty, so a bill that
            ' already has a code keeps it on later saves.
            If TruckBillCode.Length = 0 Then
                TruckBillCode = G_objService.FL_GenerateFlowNo(LG_FlowType.TruckBill, "")
            End If
        End If
        ' Totals are recomputed only after the base save returns True. Because this method shadows
        ' rather than overrides, a call through a base-typed reference runs the base save without
        ' code generation or totals.
        If MyBase.SaveToDBTMS() = True Then
            MakeTotal(TruckBillID)
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' 完全重构运单行项目，将运单行项目的物理栏位，数量 重新统计合并到运单头的物理栏位
    ''' </summary>
    Public Sub MakeTotal(ByVal lMyTruckBillID As Integer)

        Dim strSQL As String
        Dim rsTemp As ADODB.Recordset
        Dim bRs As Boolean

        ' IDs below 1 end the method with nothing read or written.
        If lMyTruckBillID < 1 Then
            Exit Sub
        End If
        strSQL = ""

        ' If the bill cannot be loaded, no sums are read or written.
        bRs = LoadFromDB(lMyTruckBillID)
        If bRs = True Then
            strSQL = ""
            strSQL = strSQL & vbCrLf & "Select"
            ' ISNULL turns an empty sum into 0, so a bill with no lines gets zero totals; lines
            ' with quantities 3 and 5 give TrkQtyCount 8.
            strSQL = strSQL & vbCrLf & "	isnull(SUM(SvcTruckConBill.TruckConBillQty),0)	As 'TruckConBillQty',"
            strSQL = strSQL & vbCrLf & "	isnull(SUM(SvcTruckConBill.TruckConBillWt),0)	As 'TruckConBillWt',"
            strSQL = strSQL & vbCrLf & "	isnull(SUM(SvcTruckConBill.TruckConBillVol),0)	As 'TruckConBillVol'"
            strSQL = strSQL & vbCrLf & "From "
            strSQL = strSQL & vbCrLf & "	SvcTruckConBill"
            strSQL = strSQL & vbCrLf & "Where"
            strSQL = strSQL & vbCrLf & "	SvcTruckConBill.TruckBillID=" & lMyTruckBillID
            rsTemp = G_objService.DB_ExecSelectSQL(strSQL, False)

            If rsTemp.EOF = False Then
                strSQL = ""
                strSQL = strSQL & vbCrLf & "Update "
                strSQL = strSQL & vbCrLf & "	SvcTruckBill "
                strSQL = strSQL & vbCrLf & "Set "
                strSQL = strSQL & vbCrLf & "	TrkQtyCount = " & G_objService.SB_MyVal(rsTemp.Fields("TruckConBillQty").Value) & ","
                strSQL = strSQL & vbCrLf & "	TrkWeightCount = " & G_objService.SB_MyVal(rsTemp.Fields("TruckConBillWt").Value) & ","
                strSQL = strSQL & vbCrLf & "	TrkVolumnCount = " & G_objService.SB_MyVal(rsTemp.Fields("TruckConBillVol").Value) & ""
                strSQL = strSQL & vbCrLf & "Where "
                strSQL = strSQL & vbCrLf & "	TruckBillID=" & lMyTruckBillID
                ' The update result is not checked, and the sums go straight to the table; no
                ' property of this object is changed here.
                G_objService.DB_ExecUpdateSQL(strSQL, False)
            End If
        End If
    End Sub
End Class
