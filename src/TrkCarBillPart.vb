Partial Public Class TrkCarBill
    ''' <summary>
    ''' Carries the bill's new status on to its orders, traces and trans stage.
    ''' </summary>
    Public Sub UpdateNode(ByVal lMyTrkCarBillID As Integer, ByVal lMyStatus As SysConst.TMSCarBillStatus)
        Dim objStatus As New TrkCarBill_Status
        objStatus.SetService(G_objService)
        objStatus.UpDateOrderStatus(lMyTrkCarBillID, lMyStatus)
    End Sub
End Class
