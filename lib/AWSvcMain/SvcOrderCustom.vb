''' <summary>The customs part of an order: a row of SvcOrderCustom.</summary>
Public Class SvcOrderCustom
    Inherits AWSysBase.SysBaseCargo

    Private lOrderCustomID As Integer

    Public Sub New()
        ClearData()
    End Sub

    Public ReadOnly Property OrderCustomID() As Integer
        Get
            Return lOrderCustomID
        End Get
    End Property

    ''' <summary>-1 reloads the key held; when no row loads, the object is cleared and False returned.</summary>
    Public Function LoadFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lOrderCustomID
        Dim rsTmp As ADODB.Recordset = DB_LoadRow("SvcOrderCustom", "OrderCustomID", lKey)
        If rsTmp Is Nothing Then ClearData() : Return False
        lOrderCustomID = lKey
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
        Return True
    End Function

    ''' <summary>Inserts a NEW row (the key is set), updates a DIRTY one, writes nothing for a CLEAN one.</summary>
    Public Function SaveToDB() As Boolean
        ' The row holds only its key: a new one is inserted with a NULL key, which the database assigns.
        Return DB_SaveRow("SvcOrderCustom", "OrderCustomID", lOrderCustomID, New String() {"OrderCustomID"},
            New Object() {If(lOrderCustomID < 0, Nothing, CObj(lOrderCustomID))})
    End Function

    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lOrderCustomID = -1
    End Sub
End Class
