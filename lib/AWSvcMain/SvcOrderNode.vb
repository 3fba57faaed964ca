''' <summary>The node row of an order or car bill: a row of SvcOrderNode. The node flags are set by SQL and only read here.</summary>
Public Class SvcOrderNode
    Inherits AWSysBase.SysBaseCargo

    ''' <summary>
    ''' Key of this node row, -1 while NEW; like OrderBillID on SvcOrderBill, it has no setter.
    ''' </summary>
    Private lOrderNodeID As Integer
    ''' <summary>
    ''' A node row links to an order head or to a car bill. Both links are -1 after ClearData, and
    ''' nothing here requires that only one of them be set.
    ''' </summary>
    Private lOrderBillID As Integer
    Private lTrkCarBillID As Integer
    ''' <summary>
    ''' Flag fields exist only for nodes 2 to 6, 9 and 10; node 1,
    ''' SvcNodeTypeConstants.CreateOrModify, has none here. They are read-only and filled only by
    ''' LoadFromDB.
    ''' </summary>
    Private lOrderNode2Flag As Integer
    Private lOrderNode3Flag As Integer
    Private lOrderNode4Flag As Integer
    Private lOrderNode5Flag As Integer
    Private lOrderNode6Flag As Integer
    Private lOrderNode9Flag As Integer
    Private lOrderNode10Flag As Integer

    Public Sub New()
        ClearData()
    End Sub

    Public ReadOnly Property OrderNodeID() As Integer
        Get
            Return lOrderNodeID
        End Get
    End Property

    Public Property OrderBillID() As Integer
        Get
            Return lOrderBillID
        End Get
        Set(ByVal value As Integer)
            If lOrderBillID = value Then Exit Property
            lOrderBillID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TrkCarBillID() As Integer
        Get
            Return lTrkCarBillID
        End Get
        Set(ByVal value As Integer)
            If lTrkCarBillID = value Then Exit Property
            lTrkCarBillID = value
            ChangeObjStatus()
        End Set
    End Property

    ''' <summary>
    ''' With no setter, the flags never call ChangeObjStatus, so they cannot make the object DIRTY.
    ''' </summary>
    Public ReadOnly Property OrderNode2Flag() As Integer
        Get
            Return lOrderNode2Flag
        End Get
    End Property

    Public ReadOnly Property OrderNode3Flag() As Integer
        Get
            Return lOrderNode3Flag
        End Get
    End Property

    Public ReadOnly Property OrderNode4Flag() As Integer
        Get
            Return lOrderNode4Flag
        End Get
    End Property

    Public ReadOnly Property OrderNode5Flag() As Integer
        Get
            Return lOrderNode5Flag
        End Get
    End Property

    Public ReadOnly Property OrderNode6Flag() As Integer
        Get
            Return lOrderNode6Flag
        End Get
    End Property

    Public ReadOnly Property OrderNode9Flag() As Integer
        Get
            Return lOrderNode9Flag
        End Get
    End Property

    Public ReadOnly Property OrderNode10Flag() As Integer
        Get
            Return lOrderNode10Flag
        End Get
    End Property

    ''' <summary>-1 reloads the key held; when no row loads, the object is cleared and False returned.</summary>
    Public Function LoadFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lOrderNodeID
        Dim rsTmp As ADODB.Recordset = DB_LoadRow("SvcOrderNode", "OrderNodeID", lKey)
        ' A failed load sets both links back to -1 and every flag to 0.
        If rsTmp Is Nothing Then ClearData() : Return False
        lOrderNodeID = lKey
        ' Fields are assigned directly, so loading does not mark the object DIRTY; CLEAN is set
        ' only after all nine columns are read.
        lOrderBillID = G_objService.SB_MyVal(rsTmp.Fields("OrderBillID").Value)
        lTrkCarBillID = G_objService.SB_MyVal(rsTmp.Fields("TrkCarBillID").Value)
        lOrderNode2Flag = G_objService.SB_MyVal(rsTmp.Fields("OrderNode2Flag").Value)
        lOrderNode3Flag = G_objService.SB_MyVal(rsTmp.Fields("OrderNode3Flag").Value)
        lOrderNode4Flag = G_objService.SB_MyVal(rsTmp.Fields("OrderNode4Flag").Value)
        lOrderNode5Flag = G_objService.SB_MyVal(rsTmp.Fields("OrderNode5Flag").Value)
        lOrderNode6Flag = G_objService.SB_MyVal(rsTmp.Fields("OrderNode6Flag").Value)
        lOrderNode9Flag = G_objService.SB_MyVal(rsTmp.Fields("OrderNode9Flag").Value)
        lOrderNode10Flag = G_objService.SB_MyVal(rsTmp.Fields("OrderNode10Flag").Value)
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
        Return True
    End Function

    ''' <summary>Inserts a NEW row (the key is set), updates a DIRTY one, writes nothing for a CLEAN one.</summary>
    Public Function SaveToDB() As Boolean
        ' Only the two links are written and the flag columns are left out, so a save sends no
        ' flag values. The flags held stay as last loaded, or 0 on a new row, until LoadFromDB is
        ' called again.
        Return DB_SaveRow("SvcOrderNode", "OrderNodeID", lOrderNodeID, New String() {"OrderBillID",
            "TrkCarBillID"}, New Object() {lOrderBillID, lTrkCarBillID})
    End Function

    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lOrderNodeID = -1
        lOrderBillID = -1
        lTrkCarBillID = -1
        ' Flags reset to 0 while keys reset to -1, so a flag of 0 on a NEW object was not read
        ' from the database.
        lOrderNode2Flag = 0
        lOrderNode3Flag = 0
        lOrderNode4Flag = 0
        lOrderNode5Flag = 0
        lOrderNode6Flag = 0
        lOrderNode9Flag = 0
        lOrderNode10Flag = 0
    End Sub
End Class
