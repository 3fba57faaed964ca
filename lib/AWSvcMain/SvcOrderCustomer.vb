''' <summary>The customer part of an order: a row of SvcOrderCustomer.</summary>
Public Class SvcOrderCustomer
    Inherits AWSysBase.SysBaseCargo

    Private lOrderCustomerID As Integer

    Public Sub New()
        ClearData()
    End Sub

    Public ReadOnly Property OrderCustomerID() As Integer
        Get
            Return lOrderCustomerID
        End Get
    End Property

    ''' <summary>-1 reloads the key held; when no row loads, the object is cleared and False returned.</summary>
    Public Function LoadFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lOrderCustomerID
        Dim rsTmp As ADODB.Recordset = DB_LoadRow("SvcOrderCustomer", "OrderCustomerID", lKey)
        If rsTmp Is Nothing Then ClearData() : Return False
        lOrderCustomerID = lKey
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
        Return True
    End Function

    ''' <summary>Inserts a NEW row (the key is set), updates a DIRTY one, writes nothing for a CLEAN one.</summary>
    Public Function SaveToDB() As Boolean
        ' The row holds only its key: a new one is inserted with a NULL key, which the database assigns.
        Return DB_SaveRow("SvcOrderCustomer", "OrderCustomerID", lOrderCustomerID,
            New String() {"OrderCustomerID"}, New Object() {If(lOrderCustomerID < 0, Nothing,
            CObj(lOrderCustomerID))})
    End Function

    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lOrderCustomerID = -1
    End Sub
End Class
