''' <summary>The head of an order: a row of SvcOrderBill, holding the key of each of its parts.</summary>
Public Class SvcOrderBill
    Inherits AWSysBase.SysBaseCargo

    ''' <summary>
    ''' Key of this order head; it is -1 while the object is NEW. It has no setter, so only
    ''' LoadFromDB and ClearData assign it here, and SaveToDB passes it as the row key rather than
    ''' as one of the columns.
    ''' </summary>
    Private lOrderBillID As Integer
    Private strOrderBillCode As String
    Private strSalesNo As String
    ''' <summary>
    ''' The fields from here to lOrderAirID each hold the key of one part row. For the parts such as
    ''' SvcHBill.HBillID or SvcOrderAir.OrderAirID, that key is read-only on the part itself. Here
    ''' every one has a setter that takes any integer without checking that such a row exists. After
    ''' ClearData, -1 marks a part that is not linked.
    ''' </summary>
    Private lHBillID As Integer
    Private lTruckBillID As Integer
    Private lOrderCargoNameID As Integer
    Private lOrderCustomID As Integer
    Private lOrderCustomerID As Integer
    Private lOrderQuantityID As Integer
    Private lOrderSubQtyID As Integer
    Private lOrderProfitID As Integer
    Private lOrderShipperID As Integer
    Private lOrderPortID As Integer
    Private lOrderDangerID As Integer
    Private lOrderStockID As Integer
    Private lOrderDisVslvoyageID As Integer
    Private lOrderSeaID As Integer
    Private lOrderAirID As Integer
    ''' <summary>
    ''' The pay-mode code and its name are stored side by side and set by separate properties.
    ''' Nothing in this class keeps the name matching the code, so changing one leaves the other as
    ''' it was.
    ''' </summary>
    Private lMstPayModeType As Integer
    Private strMstPayModeName As String
    ''' <summary>
    ''' Holds a SvcCbMain.SvcWholePartTypeConstants code, for example 1 for TypeWhole. It is a plain
    ''' Integer, so any value is accepted.
    ''' </summary>
    Private lWholePartType As Integer
    ''' <summary>
    ''' Holds a SvcCbMain.SvcAirSeaTypeConstants code, for example 3 for TypeTruck; like
    ''' WholePartType it is not range-checked.
    ''' </summary>
    Private lAirSeaType As Integer

    Public Sub New()
        ' The constructor only calls ClearData, so a new object starts NEW with every part key at
        ' -1 and every type code at 0.
        ClearData()
    End Sub

    ''' <summary>
    ''' Read-only, so a caller can point this object at another row only through LoadFromDB with a
    ''' key.
    ''' </summary>
    Public ReadOnly Property OrderBillID() As Integer
        Get
            Return lOrderBillID
        End Get
    End Property

    Public Property OrderBillCode() As String
        Get
            Return strOrderBillCode
        End Get
        Set(ByVal value As String)
            ' Every setter returns early when the value is unchanged, so only a real change calls
            ' ChangeObjStatus. Assigning the loaded value back keeps a CLEAN object CLEAN, and
            ' SaveToDB then writes nothing. Visual Basic's = treats Nothing and an empty string as
            ' equal, so assigning Nothing to an empty code is also a no-op and the field stays an
            ' empty string.
            If strOrderBillCode = value Then Exit Property
            strOrderBillCode = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property SalesNo() As String
        Get
            Return strSalesNo
        End Get
        Set(ByVal value As String)
            If strSalesNo = value Then Exit Property
            strSalesNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property HBillID() As Integer
        Get
            Return lHBillID
        End Get
        Set(ByVal value As Integer)
            ' Setting a part key only relinks this head: it neither loads nor saves the part row,
            ' and the previously linked part row is left in the database.
            If lHBillID = value Then Exit Property
            lHBillID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TruckBillID() As Integer
        Get
            Return lTruckBillID
        End Get
        Set(ByVal value As Integer)
            If lTruckBillID = value Then Exit Property
            lTruckBillID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property OrderCargoNameID() As Integer
        Get
            Return lOrderCargoNameID
        End Get
        Set(ByVal value As Integer)
            If lOrderCargoNameID = value Then Exit Property
            lOrderCargoNameID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property OrderCustomID() As Integer
        Get
            Return lOrderCustomID
        End Get
        Set(ByVal value As Integer)
            If lOrderCustomID = value Then Exit Property
            lOrderCustomID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property OrderCustomerID() As Integer
        Get
            Return lOrderCustomerID
        End Get
        Set(ByVal value As Integer)
            If lOrderCustomerID = value Then Exit Property
            lOrderCustomerID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property OrderQuantityID() As Integer
        Get
            Return lOrderQuantityID
        End Get
        Set(ByVal value As Integer)
            If lOrderQuantityID = value Then Exit Property
            lOrderQuantityID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property OrderSubQtyID() As Integer
        Get
            Return lOrderSubQtyID
        End Get
        Set(ByVal value As Integer)
            If lOrderSubQtyID = value Then Exit Property
            lOrderSubQtyID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property OrderProfitID() As Integer
        Get
            Return lOrderProfitID
        End Get
        Set(ByVal value As Integer)
            If lOrderProfitID = value Then Exit Property
            lOrderProfitID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property OrderShipperID() As Integer
        Get
            Return lOrderShipperID
        End Get
        Set(ByVal value As Integer)
            If lOrderShipperID = value Then Exit Property
            lOrderShipperID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property OrderPortID() As Integer
        Get
            Return lOrderPortID
        End Get
        Set(ByVal value As Integer)
            If lOrderPortID = value Then Exit Property
            lOrderPortID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property OrderDangerID() As Integer
        Get
            Return lOrderDangerID
        End Get
        Set(ByVal value As Integer)
            If lOrderDangerID = value Then Exit Property
            lOrderDangerID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property OrderStockID() As Integer
        Get
            Return lOrderStockID
        End Get
        Set(ByVal value As Integer)
            If lOrderStockID = value Then Exit Property
            lOrderStockID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property OrderDisVslvoyageID() As Integer
        Get
            Return lOrderDisVslvoyageID
        End Get
        Set(ByVal value As Integer)
            If lOrderDisVslvoyageID = value Then Exit Property
            lOrderDisVslvoyageID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property OrderSeaID() As Integer
        Get
            Return lOrderSeaID
        End Get
        Set(ByVal value As Integer)
            If lOrderSeaID = value Then Exit Property
            lOrderSeaID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property OrderAirID() As Integer
        Get
            Return lOrderAirID
        End Get
        Set(ByVal value As Integer)
            If lOrderAirID = value Then Exit Property
            lOrderAirID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property MstPayModeType() As Integer
        Get
            Return lMstPayModeType
        End Get
        Set(ByVal value As Integer)
            If lMstPayModeType = value Then Exit Property
            lMstPayModeType = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property MstPayModeName() As String
        Get
            Return strMstPayModeName
        End Get
        Set(ByVal value As String)
            If strMstPayModeName = value Then Exit Property
            strMstPayModeName = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property WholePartType() As Integer
        Get
            Return lWholePartType
        End Get
        Set(ByVal value As Integer)
            If lWholePartType = value Then Exit Property
            lWholePartType = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property AirSeaType() As Integer
        Get
            Return lAirSeaType
        End Get
        Set(ByVal value As Integer)
            If lAirSeaType = value Then Exit Property
            lAirSeaType = value
            ChangeObjStatus()
        End Set
    End Property

    ''' <summary>-1 reloads the key held; when no row loads, the object is cleared and False returned.</summary>
    Public Function LoadFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        ' Any negative argument, not only the default -1, falls back to the held key; on an object
        ' that is still NEW, that held key is itself -1.
        If lKey < 0 Then lKey = lOrderBillID
        Dim rsTmp As ADODB.Recordset = DB_LoadRow("SvcOrderBill", "OrderBillID", lKey)
        ' On a failed load ClearData resets every field, so edits and part keys held before the
        ' call are lost rather than kept.
        If rsTmp Is Nothing Then ClearData() : Return False
        lOrderBillID = lKey
        ' Fields are assigned directly instead of through the properties, so no setter calls
        ' ChangeObjStatus while loading. The status is set to CLEAN only after all twenty-one
        ' columns are read, so only a later setter call marks the object for an update.
        strOrderBillCode = G_objService.SB_MyTrim(rsTmp.Fields("OrderBillCode").Value)
        strSalesNo = G_objService.SB_MyTrim(rsTmp.Fields("SalesNo").Value)
        lHBillID = G_objService.SB_MyVal(rsTmp.Fields("HBillID").Value)
        lTruckBillID = G_objService.SB_MyVal(rsTmp.Fields("TruckBillID").Value)
        lOrderCargoNameID = G_objService.SB_MyVal(rsTmp.Fields("OrderCargoNameID").Value)
        lOrderCustomID = G_objService.SB_MyVal(rsTmp.Fields("OrderCustomID").Value)
        lOrderCustomerID = G_objService.SB_MyVal(rsTmp.Fields("OrderCustomerID").Value)
        lOrderQuantityID = G_objService.SB_MyVal(rsTmp.Fields("OrderQuantityID").Value)
        lOrderSubQtyID = G_objService.SB_MyVal(rsTmp.Fields("OrderSubQtyID").Value)
        lOrderProfitID = G_objService.SB_MyVal(rsTmp.Fields("OrderProfitID").Value)
        lOrderShipperID = G_objService.SB_MyVal(rsTmp.Fields("OrderShipperID").Value)
        lOrderPortID = G_objService.SB_MyVal(rsTmp.Fields("OrderPortID").Value)
        lOrderDangerID = G_objService.SB_MyVal(rsTmp.Fields("OrderDangerID").Value)
        lOrderStockID = G_objService.SB_MyVal(rsTmp.Fields("OrderStockID").Value)
        lOrderDisVslvoyageID = G_objService.SB_MyVal(rsTmp.Fields("OrderDisVslvoyageID").Value)
        lOrderSeaID = G_objService.SB_MyVal(rsTmp.Fields("OrderSeaID").Value)
        lOrderAirID = G_objService.SB_MyVal(rsTmp.Fields("OrderAirID").Value)
        lMstPayModeType = G_objService.SB_MyVal(rsTmp.Fields("MstPayModeType").Value)
        strMstPayModeName = G_objService.SB_MyTrim(rsTmp.Fields("MstPayModeName").Value)
        lWholePartType = G_objService.SB_MyVal(rsTmp.Fields("WholePartType").Value)
        lAirSeaType = G_objService.SB_MyVal(rsTmp.Fields("AirSeaType").Value)
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
        Return True
    End Function

    ''' <summary>Inserts a NEW row (the key is set), updates a DIRTY one, writes nothing for a CLEAN one.</summary>
    Public Function SaveToDB(ByVal lOption As Integer) As Boolean
        ' The column names and values are paired by position, 21 of each, so a column added or
        ' moved must change both arrays at the same place. The key column is not in the list. The
        ' part keys are written as they stand, so an unlinked part is stored as -1, unlike the
        ' part classes, which send Nothing for a negative key. To link a new part, save it first
        ' and copy its key into the matching property before this call.
        Return DB_SaveRow("SvcOrderBill", "OrderBillID", lOrderBillID, New String() {"OrderBillCode",
            "SalesNo", "HBillID", "TruckBillID", "OrderCargoNameID", "OrderCustomID", "OrderCustomerID",
            "OrderQuantityID", "OrderSubQtyID", "OrderProfitID", "OrderShipperID", "OrderPortID",
            "OrderDangerID", "OrderStockID", "OrderDisVslvoyageID", "OrderSeaID", "OrderAirID",
            "MstPayModeType", "MstPayModeName", "WholePartType", "AirSeaType"}, New Object() {strOrderBillCode,
            strSalesNo, lHBillID, lTruckBillID, lOrderCargoNameID, lOrderCustomID, lOrderCustomerID,
            lOrderQuantityID, lOrderSubQtyID, lOrderProfitID, lOrderShipperID, lOrderPortID, lOrderDangerID,
            lOrderStockID, lOrderDisVslvoyageID, lOrderSeaID, lOrderAirID, lMstPayModeType, strMstPayModeName,
            lWholePartType, lAirSeaType})
    End Function

    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        ' Part keys reset to -1 but the three codes reset to 0. That value is not a member of
        ' SvcWholePartTypeConstants or SvcAirSeaTypeConstants, so a cleared order has neither type
        ' until one is set.
        lOrderBillID = -1
        strOrderBillCode = ""
        strSalesNo = ""
        lHBillID = -1
        lTruckBillID = -1
        lOrderCargoNameID = -1
        lOrderCustomID = -1
        lOrderCustomerID = -1
        lOrderQuantityID = -1
        lOrderSubQtyID = -1
        lOrderProfitID = -1
        lOrderShipperID = -1
        lOrderPortID = -1
        lOrderDangerID = -1
        lOrderStockID = -1
        lOrderDisVslvoyageID = -1
        lOrderSeaID = -1
        lOrderAirID = -1
        lMstPayModeType = 0
        strMstPayModeName = ""
        lWholePartType = 0
        lAirSeaType = 0
    End Sub
End Class
