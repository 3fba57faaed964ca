Imports Fennoza.AWSysBase

''' <summary>
''' A car bill: one truck trip with its type, route ends, carrier and totals.
''' One row of TrkCarBill (key TrkCarBillID), by the pattern of the project's TrkDriver: setters mark a loaded
''' object DIRTY, SaveToDB inserts NEW, updates DIRTY and writes nothing for CLEAN.
''' </summary>
Public Class TrkCarBill
    Inherits SysBaseCargo

    ''' <summary>
    ''' Setting this field never marks the object dirty. -1 means no row yet, and LoadFromDB and
    ''' Delete fall back to this field when they are called without a key.
    ''' </summary>
    Private lTrkCarBillID As Integer
    ''' <summary>
    ''' ClearData resets this to -1, like a key, while the other numeric fields reset to 0, so a
    ''' bill with no order reads -1 rather than 0.
    ''' </summary>
    Private lOrderBillID As Integer
    Private lCarBillStatus As Integer
    Private lCarBillType As Integer
    Private lCarBillOpType As Integer
    Private strCarBillFlowNo As String
    Private strCarBillBarCode As String
    Private strCarBillLinerNo As String
    Private strLocDestNo As String
    Private strLocLoadNo As String
    Private strOPNote As String
    Private strTruckCarrierNo As String
    Private lReceiptType As Integer
    Private lCarTypeNo As Integer
    Private cCarTotalWT As Decimal

    ''' <summary>A new object is NEW with every key at -1.</summary>
    Public Sub New()
        ClearData()
    End Sub

    ''' <summary>The key: setting it does not mark the object dirty.</summary>
    Public Property TrkCarBillID() As Integer
        Get
            Return lTrkCarBillID
        End Get
        Set(ByVal value As Integer)
            ' No ChangeObjStatus call follows, so pointing a CLEAN object at another key leaves it
            ' CLEAN. To read that row instead, set the key and then call LoadFromDB() with no
            ' argument.
            lTrkCarBillID = value
        End Set
    End Property

    Public Property OrderBillID() As Integer
        Get
            Return lOrderBillID
        End Get
        Set(ByVal value As Integer)
            ' Each setter compares before assigning. Assigning the value already held leaves the
            ' object's status as it was, so rewriting unchanged values does not turn a loaded
            ' object into one that SaveToDB updates.
            If lOrderBillID = value Then Exit Property
            lOrderBillID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property CarBillStatus() As Integer
        Get
            Return lCarBillStatus
        End Get
        Set(ByVal value As Integer)
            ' Example: if the loaded CarBillStatus is 2, setting 2 exits here, while setting 3
            ' stores it and reaches ChangeObjStatus.
            If lCarBillStatus = value Then Exit Property
            lCarBillStatus = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property CarBillType() As Integer
        Get
            Return lCarBillType
        End Get
        Set(ByVal value As Integer)
            If lCarBillType = value Then Exit Property
            lCarBillType = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property CarBillOpType() As Integer
        Get
            Return lCarBillOpType
        End Get
        Set(ByVal value As Integer)
            If lCarBillOpType = value Then Exit Property
            lCarBillOpType = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property CarBillFlowNo() As String
        Get
            Return strCarBillFlowNo
        End Get
        Set(ByVal value As String)
            ' VB string equality treats Nothing and "" as equal, so assigning Nothing to a field
            ' holding "" exits here and the field keeps "".
            If strCarBillFlowNo = value Then Exit Property
            strCarBillFlowNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property CarBillBarCode() As String
        Get
            Return strCarBillBarCode
        End Get
        Set(ByVal value As String)
            If strCarBillBarCode = value Then Exit Property
            strCarBillBarCode = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property CarBillLinerNo() As String
        Get
            Return strCarBillLinerNo
        End Get
        Set(ByVal value As String)
            If strCarBillLinerNo = value Then Exit Property
            strCarBillLinerNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property LocDestNo() As String
        Get
            Return strLocDestNo
        End Get
        Set(ByVal value As String)
            If strLocDestNo = value Then Exit Property
            strLocDestNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property LocLoadNo() As String
        Get
            Return strLocLoadNo
        End Get
        Set(ByVal value As String)
            If strLocLoadNo = value Then Exit Property
            strLocLoadNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property OPNote() As String
        Get
            Return strOPNote
        End Get
        Set(ByVal value As String)
            If strOPNote = value Then Exit Property
            strOPNote = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TruckCarrierNo() As String
        Get
            Return strTruckCarrierNo
        End Get
        Set(ByVal value As String)
            If strTruckCarrierNo = value Then Exit Property
            strTruckCarrierNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property ReceiptType() As Integer
        Get
            Return lReceiptType
        End Get
        Set(ByVal value As Integer)
            If lReceiptType = value Then Exit Property
            lReceiptType = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property CarTypeNo() As Integer
        Get
            Return lCarTypeNo
        End Get
        Set(ByVal value As Integer)
            If lCarTypeNo = value Then Exit Property
            lCarTypeNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property CarTotalWT() As Decimal
        Get
            Return cCarTotalWT
        End Get
        Set(ByVal value As Decimal)
            ' Decimal equality compares values, so setting 12.50 when 12.5 is held exits here and
            ' the status is unchanged.
            If cCarTotalWT = value Then Exit Property
            cCarTotalWT = value
            ChangeObjStatus()
        End Set
    End Property

    ''' <summary>
    ''' Loads the row of lKey; the default -1 reloads the key held. A negative key returns False and
    ''' keeps the contents; a missing row or a read error clears the object and returns False.
    ''' </summary>
    Public Function LoadFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        ' Example: after row 42 is loaded, LoadFromDB() turns -1 into 42 and reads it again. After
        ' ClearData the held key is -1, so the next check returns False without querying. A key of
        ' 0 is not negative, so it is looked up.
        If lKey < 0 Then lKey = lTrkCarBillID
        If lKey < 0 Then Return False
        Try
            Dim rs As ADODB.Recordset = DB_LoadRow("TrkCarBill", "TrkCarBillID", lKey)
            ' An absent row empties the object, so values from an earlier load cannot pass for
            ' this key's data.
            If rs Is Nothing Then ClearData() : Return False
            ' The key is read back from the row. Every field below is assigned directly rather
            ' than through its property, so loading never calls ChangeObjStatus.
            lTrkCarBillID = G_objService.SB_MyVal(rs.Fields("TrkCarBillID").Value)
            lOrderBillID = G_objService.SB_MyVal(rs.Fields("OrderBillID").Value)
            lCarBillStatus = G_objService.SB_MyVal(rs.Fields("CarBillStatus").Value)
            lCarBillType = G_objService.SB_MyVal(rs.Fields("CarBillType").Value)
            lCarBillOpType = G_objService.SB_MyVal(rs.Fields("CarBillOpType").Value)
            strCarBillFlowNo = G_objService.SB_MyTrim(rs.Fields("CarBillFlowNo").Value)
            strCarBillBarCode = G_objService.SB_MyTrim(rs.Fields("CarBillBarCode").Value)
            strCarBillLinerNo = G_objService.SB_MyTrim(rs.Fields("CarBillLinerNo").Value)
            strLocDestNo = G_objService.SB_MyTrim(rs.Fields("LocDestNo").Value)
            strLocLoadNo = G_objService.SB_MyTrim(rs.Fields("LocLoadNo").Value)
            strOPNote = G_objService.SB_MyTrim(rs.Fields("OPNote").Value)
            strTruckCarrierNo = G_objService.SB_MyTrim(rs.Fields("TruckCarrierNo").Value)
            lReceiptType = G_objService.SB_MyVal(rs.Fields("ReceiptType").Value)
            lCarTypeNo = G_objService.SB_MyVal(rs.Fields("CarTypeNo").Value)
            cCarTotalWT = G_objService.SB_MyVal(rs.Fields("CarTotalWT").Value)
            ' CLEAN is set only after every column has been read. A failure partway through goes
            ' to the catch branch instead of leaving partial data marked CLEAN.
            ObjStatus = SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
            Return True
        Catch ex As Exception
            ' Any fields assigned before the failing read are wiped, leaving a NEW object with key
            ' -1.
            ClearData()
            ' The message is appended rather than replacing the old text, so messages from earlier
            ' failures on this object stay in ErrorMessage until the caller resets it.
            ErrorMessage = ErrorMessage & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>Inserts a NEW object (its key is then set), updates a DIRTY one, skips a CLEAN one.</summary>
    Public Function SaveToDB() As Boolean
        ' The two arrays pair by position, 14 column names with 14 values, and the key column is
        ' passed separately. A new field must go into both arrays at the same index, and into
        ' LoadFromDB and ClearData, or its column is never written or read.
        Return DB_SaveRow("TrkCarBill", "TrkCarBillID", lTrkCarBillID,
            New String() {"OrderBillID", "CarBillStatus", "CarBillType", "CarBillOpType", "CarBillFlowNo", "CarBillBarCode", "CarBillLinerNo", "LocDestNo", "LocLoadNo", "OPNote", "TruckCarrierNo", "ReceiptType", "CarTypeNo", "CarTotalWT"},
            New Object() {lOrderBillID, lCarBillStatus, lCarBillType, lCarBillOpType, strCarBillFlowNo, strCarBillBarCode, strCarBillLinerNo, strLocDestNo, strLocLoadNo, strOPNote, strTruckCarrierNo, lReceiptType, lCarTypeNo, cCarTotalWT})
    End Function

    ''' <summary>Deletes the row of lKey (default: the key held), then clears the object.</summary>
    Public Function Delete(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lTrkCarBillID
        ' If the delete fails, the object keeps its contents, key and status.
        If Not DB_DeleteRow("TrkCarBill", "TrkCarBillID", lKey) Then Return False
        ' After a successful delete the key is -1 and the status is NEW, so a following SaveToDB
        ' inserts a new row rather than updating the deleted one.
        ClearData()
        Return True
    End Function

    ''' <summary>NEW, keys -1, dates 1900-01-01, strings "", numbers 0.</summary>
    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ' Setting NEW here is why the constructor, a failed load and a successful delete all leave
        ' an object that SaveToDB will insert.
        ObjStatus = SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lTrkCarBillID = -1
        lOrderBillID = -1
        lCarBillStatus = 0
        lCarBillType = 0
        lCarBillOpType = 0
        strCarBillFlowNo = ""
        strCarBillBarCode = ""
        strCarBillLinerNo = ""
        strLocDestNo = ""
        strLocLoadNo = ""
        strOPNote = ""
        strTruckCarrierNo = ""
        lReceiptType = 0
        lCarTypeNo = 0
        cCarTotalWT = 0
    End Sub
End Class
