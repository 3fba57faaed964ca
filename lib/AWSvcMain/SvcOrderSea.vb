''' <summary>The sea freight part of an order: a row of SvcOrderSea.</summary>
Public Class SvcOrderSea
    Inherits AWSysBase.SysBaseCargo

    Private lOrderSeaID As Integer

    Public Sub New()
        ClearData()
    End Sub

    Public ReadOnly Property OrderSeaID() As Integer
        Get
            Return lOrderSeaID
        End Get
    End Property

    ''' <summary>-1 reloads the key held; when no row loads, the object is cleared and False returned.</summary>
    Public Function LoadFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lOrderSeaID
        Dim rsTmp As ADODB.Recordset = DB_LoadRow("SvcOrderSea", "OrderSeaID", lKey)
        If rsTmp Is Nothing Then ClearData() : Return False
        lOrderSeaID = lKey
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
        Return True
    End Function

    ''' <summary>Inserts a NEW row (the key is set), updates a DIRTY one, writes nothing for a CLEAN one.</summary>
    Public Function SaveToDB() As Boolean
        ' The row holds only its key: a new one is inserted with a NULL key, which the database assigns.
        Return DB_SaveRow("SvcOrderSea", "OrderSeaID", lOrderSeaID, New String() {"OrderSeaID"},
            New Object() {If(lOrderSeaID < 0, Nothing, CObj(lOrderSeaID))})
    End Function

    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lOrderSeaID = -1
    End Sub
End Class
