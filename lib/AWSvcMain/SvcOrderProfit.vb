''' <summary>The profit part of an order: a row of SvcOrderProfit.</summary>
Public Class SvcOrderProfit
    Inherits AWSysBase.SysBaseCargo

    Private lOrderProfitID As Integer

    Public Sub New()
        ClearData()
    End Sub

    Public ReadOnly Property OrderProfitID() As Integer
        Get
            Return lOrderProfitID
        End Get
    End Property

    ''' <summary>-1 reloads the key held; when no row loads, the object is cleared and False returned.</summary>
    Public Function LoadFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lOrderProfitID
        Dim rsTmp As ADODB.Recordset = DB_LoadRow("SvcOrderProfit", "OrderProfitID", lKey)
        If rsTmp Is Nothing Then ClearData() : Return False
        lOrderProfitID = lKey
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
        Return True
    End Function

    ''' <summary>Inserts a NEW row (the key is set), updates a DIRTY one, writes nothing for a CLEAN one.</summary>
    Public Function SaveToDB() As Boolean
        ' The row holds only its key: a new one is inserted with a NULL key, which the database assigns.
        Return DB_SaveRow("SvcOrderProfit", "OrderProfitID", lOrderProfitID, New String() {"OrderProfitID"},
            New Object() {If(lOrderProfitID < 0, Nothing, CObj(lOrderProfitID))})
    End Function

    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lOrderProfitID = -1
    End Sub
End Class
