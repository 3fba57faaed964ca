''' <summary>The TMS log: one row per operation on an order, car bill or trans bill.</summary>
Public Module modSysLog
    Public Enum SysLogType
        Log_TMS_OrderBill = 1
        Log_TMS_CarBill = 2
    End Enum

    ''' <summary>Writes one row to TrkLogTMS with the logged-in person and the time.</summary>
    Public Sub G_MakeLogTMS(ByVal objSvc As AWSysBase.SysServer, ByVal lLogType As SysLogType, ByVal strMsg As String, ByVal lOrderBillID As Integer, Optional ByVal lTrkCarBillID As Integer = -1, Optional ByVal lTrkProcessID As Integer = -1, Optional ByVal lTrkTransBillID As Integer = -1)
        objSvc.DB_ExecUpdateSQL("Insert Into TrkLogTMS (LogType,LogNote,OrderBillID,TrkCarBillID,TrkProcessID,TrkTransBillID,LogPersonNo,LogDate) Values (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7)", False,
            New Object() {lLogType, strMsg, lOrderBillID, lTrkCarBillID, lTrkProcessID, lTrkTransBillID, objSvc.LG_GetParaStr(SysConst.LGParaType.PerNo), Now})
    End Sub
End Module
