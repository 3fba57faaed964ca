''' <summary>The truck bill of an order: a row of SvcTruckBill; the project class adds its code and totals.</summary>
Public Class SvcTruckBill
    Inherits AWSysBase.SysBaseCargo

    Private lTruckBillID As Integer
    Private strTruckBillCode As String

    Public Sub New()
        ClearData()
    End Sub

    Public ReadOnly Property TruckBillID() As Integer
        Get
            Return lTruckBillID
        End Get
    End Property

    Public Property TruckBillCode() As String
        Get
            Return strTruckBillCode
        End Get
        Set(ByVal value As String)
            If strTruckBillCode = value Then Exit Property
            strTruckBillCode = value
            ChangeObjStatus()
        End Set
    End Property

    ''' <summary>-1 reloads the key held; when no row loads, the object is cleared and False returned.</summary>
    Public Function LoadFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lTruckBillID
        Dim rsTmp As ADODB.Recordset = DB_LoadRow("SvcTruckBill", "TruckBillID", lKey)
        If rsTmp Is Nothing Then ClearData() : Return False
        lTruckBillID = lKey
        strTruckBillCode = G_objService.SB_MyTrim(rsTmp.Fields("TruckBillCode").Value)
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
        Return True
    End Function

    ''' <summary>Inserts a NEW row (the key is set), updates a DIRTY one, writes nothing for a CLEAN one.</summary>
    Public Function SaveToDBTMS() As Boolean
        Return DB_SaveRow("SvcTruckBill", "TruckBillID", lTruckBillID, New String() {"TruckBillCode"},
            New Object() {strTruckBillCode})
    End Function

    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lTruckBillID = -1
        strTruckBillCode = ""
    End Sub
End Class
