''' <summary>The cargo name part of an order: a row of SvcOrderCargoName.</summary>
Public Class SvcOrderCargoName
    Inherits AWSysBase.SysBaseCargo

    Private lOrderCargoNameID As Integer

    Public Sub New()
        ClearData()
    End Sub

    Public ReadOnly Property OrderCargoNameID() As Integer
        Get
            Return lOrderCargoNameID
        End Get
    End Property

    ''' <summary>-1 reloads the key held; when no row loads, the object is cleared and False returned.</summary>
    Public Function LoadFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lOrderCargoNameID
        Dim rsTmp As ADODB.Recordset = DB_LoadRow("SvcOrderCargoName", "OrderCargoNameID", lKey)
        If rsTmp Is Nothing Then ClearData() : Return False
        lOrderCargoNameID = lKey
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
        Return True
    End Function

    ''' <summary>Inserts a NEW row (the key is set), updates a DIRTY one, writes nothing for a CLEAN one.</summary>
    Public Function SaveToDB() As Boolean
        ' The row holds only its key: a new one is inserted with a NULL key, which the database assigns.
        Return DB_SaveRow("SvcOrderCargoName", "OrderCargoNameID", lOrderCargoNameID,
            New String() {"OrderCargoNameID"}, New Object() {If(lOrderCargoNameID < 0, Nothing,
            CObj(lOrderCargoNameID))})
    End Function

    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lOrderCargoNameID = -1
    End Sub
End Class
