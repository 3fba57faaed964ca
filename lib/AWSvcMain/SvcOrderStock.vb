''' <summary>The stock part of an order: a row of SvcOrderStock.</summary>
Public Class SvcOrderStock
    Inherits AWSysBase.SysBaseCargo

    Private lOrderStockID As Integer
    Private strStockNote As String

    Public Sub New()
        ClearData()
    End Sub

    Public ReadOnly Property OrderStockID() As Integer
        Get
            Return lOrderStockID
        End Get
    End Property

    Public Property StockNote() As String
        Get
            Return strStockNote
        End Get
        Set(ByVal value As String)
            If strStockNote = value Then Exit Property
            strStockNote = value
            ChangeObjStatus()
        End Set
    End Property

    ''' <summary>-1 reloads the key held; when no row loads, the object is cleared and False returned.</summary>
    Public Function LoadFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lOrderStockID
        Dim rsTmp As ADODB.Recordset = DB_LoadRow("SvcOrderStock", "OrderStockID", lKey)
        If rsTmp Is Nothing Then ClearData() : Return False
        lOrderStockID = lKey
        strStockNote = G_objService.SB_MyTrim(rsTmp.Fields("StockNote").Value)
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
        Return True
    End Function

    ''' <summary>Inserts a NEW row (the key is set), updates a DIRTY one, writes nothing for a CLEAN one.</summary>
    Public Function SaveToDB() As Boolean
        Return DB_SaveRow("SvcOrderStock", "OrderStockID", lOrderStockID, New String() {"StockNote"},
            New Object() {strStockNote})
    End Function

    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lOrderStockID = -1
        strStockNote = ""
    End Sub
End Class
