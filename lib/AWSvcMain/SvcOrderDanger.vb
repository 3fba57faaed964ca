''' <summary>The dangerous goods part of an order: a row of SvcOrderDanger.</summary>
Public Class SvcOrderDanger
    Inherits AWSysBase.SysBaseCargo

    Private lOrderDangerID As Integer

    Public Sub New()
        ClearData()
    End Sub

    Public ReadOnly Property OrderDangerID() As Integer
        Get
            Return lOrderDangerID
        End Get
    End Property

    ''' <summary>-1 reloads the key held; when no row loads, the object is cleared and False returned.</summary>
    Public Function LoadFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lOrderDangerID
        Dim rsTmp As ADODB.Recordset = DB_LoadRow("SvcOrderDanger", "OrderDangerID", lKey)
        If rsTmp Is Nothing Then ClearData() : Return False
        lOrderDangerID = lKey
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
        Return True
    End Function

    ''' <summary>Inserts a NEW row (the key is set), updates a DIRTY one, writes nothing for a CLEAN one.</summary>
    Public Function SaveToDB() As Boolean
        ' The row holds only its key: a new one is inserted with a NULL key, which the database assigns.
        Return DB_SaveRow("SvcOrderDanger", "OrderDangerID", lOrderDangerID, New String() {"OrderDangerID"},
            New Object() {If(lOrderDangerID < 0, Nothing, CObj(lOrderDangerID))})
    End Function

    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lOrderDangerID = -1
    End Sub
End Class
