''' <summary>The quantity part of an order: a row of SvcOrderQuantity.</summary>
Public Class SvcOrderQuantity
    Inherits AWSysBase.SysBaseCargo

    Private lOrderQuantityID As Integer

    Public Sub New()
        ClearData()
    End Sub

    Public ReadOnly Property OrderQuantityID() As Integer
        Get
            Return lOrderQuantityID
        End Get
    End Property

    ''' <summary>-1 reloads the key held; when no row loads, the object is cleared and False returned.</summary>
    Public Function LoadFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lOrderQuantityID
        Dim rsTmp As ADODB.Recordset = DB_LoadRow("SvcOrderQuantity", "OrderQuantityID", lKey)
        If rsTmp Is Nothing Then ClearData() : Return False
        lOrderQuantityID = lKey
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
        Return True
    End Function

    ''' <summary>Inserts a NEW row (the key is set), updates a DIRTY one, writes nothing for a CLEAN one.</summary>
    Public Function SaveToDB() As Boolean
        ' The row holds only its key: a new one is inserted with a NULL key, which the database assigns.
        Return DB_SaveRow("SvcOrderQuantity", "OrderQuantityID", lOrderQuantityID,
            New String() {"OrderQuantityID"}, New Object() {If(lOrderQuantityID < 0, Nothing,
            CObj(lOrderQuantityID))})
    End Function

    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lOrderQuantityID = -1
    End Sub
End Class
