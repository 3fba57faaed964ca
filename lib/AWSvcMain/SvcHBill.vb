''' <summary>The house bill of an order: a row of SvcHBill.</summary>
Public Class SvcHBill
    Inherits AWSysBase.SysBaseCargo

    Private lHBillID As Integer
    Private strBLSalesNo As String
    Private strHBillNote As String

    Public Sub New()
        ClearData()
    End Sub

    Public ReadOnly Property HBillID() As Integer
        Get
            Return lHBillID
        End Get
    End Property

    Public Property BLSalesNo() As String
        Get
            Return strBLSalesNo
        End Get
        Set(ByVal value As String)
            If strBLSalesNo = value Then Exit Property
            strBLSalesNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property HBillNote() As String
        Get
            Return strHBillNote
        End Get
        Set(ByVal value As String)
            If strHBillNote = value Then Exit Property
            strHBillNote = value
            ChangeObjStatus()
        End Set
    End Property

    ''' <summary>-1 reloads the key held; when no row loads, the object is cleared and False returned.</summary>
    Public Function LoadFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lHBillID
        Dim rsTmp As ADODB.Recordset = DB_LoadRow("SvcHBill", "HBillID", lKey)
        If rsTmp Is Nothing Then ClearData() : Return False
        lHBillID = lKey
        strBLSalesNo = G_objService.SB_MyTrim(rsTmp.Fields("BLSalesNo").Value)
        strHBillNote = G_objService.SB_MyTrim(rsTmp.Fields("HBillNote").Value)
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
        Return True
    End Function

    ''' <summary>Inserts a NEW row (the key is set), updates a DIRTY one, writes nothing for a CLEAN one.</summary>
    Public Function SaveToDB() As Boolean
        Return DB_SaveRow("SvcHBill", "HBillID", lHBillID, New String() {"BLSalesNo", "HBillNote"},
            New Object() {strBLSalesNo, strHBillNote})
    End Function

    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lHBillID = -1
        strBLSalesNo = ""
        strHBillNote = ""
    End Sub
End Class
