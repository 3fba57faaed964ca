''' <summary>The shipper and consignee part of an order: a row of SvcOrderShipper.</summary>
Public Class SvcOrderShipper
    Inherits AWSysBase.SysBaseCargo

    ''' <summary>
    ''' Stays -1 until LoadFromDB finds a row or DB_SaveRow, which receives it ByRef, stores the key
    ''' from an insert.
    ''' </summary>
    Private lOrderShipperID As Integer
    ''' <summary>
    ''' The eight text columns load trimmed, with NULL read as "". ClearData sets each to "", so
    ''' none starts as Nothing.
    ''' </summary>
    Private strShipper As String
    Private strShipperPersonNo As String
    Private strShippertel As String
    Private strShipperFax As String
    Private strConsignee As String
    Private strConsigneePerson As String
    Private strConsigneeTel As String
    Private strConsigneeTax As String

    ''' <summary>
    ''' Construction goes through ClearData, so a new object is NEW and its first save inserts.
    ''' </summary>
    Public Sub New()
        ClearData()
    End Sub

    Public ReadOnly Property OrderShipperID() As Integer
        Get
            Return lOrderShipperID
        End Get
    End Property

    Public Property Shipper() As String
        Get
            Return strShipper
        End Get
        Set(ByVal value As String)
            ' VB string = treats Nothing and "" as equal. An unchanged value is ignored so a CLEAN
            ' object stays CLEAN and its save writes nothing. A change marks CLEAN as DIRTY but
            ' leaves NEW as NEW, so an unsaved object is still inserted. Every setter below works
            ' the same way.
            If strShipper = value Then Exit Property
            strShipper = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property ShipperPersonNo() As String
        Get
            Return strShipperPersonNo
        End Get
        Set(ByVal value As String)
            If strShipperPersonNo = value Then Exit Property
            strShipperPersonNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property Shippertel() As String
        Get
            Return strShippertel
        End Get
        Set(ByVal value As String)
            ' The lower-case t matches the column name Shippertel, which LoadFromDB reads and
            ' SaveToDB writes under that spelling.
            If strShippertel = value Then Exit Property
            strShippertel = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property ShipperFax() As String
        Get
            Return strShipperFax
        End Get
        Set(ByVal value As String)
            If strShipperFax = value Then Exit Property
            strShipperFax = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property Consignee() As String
        Get
            Return strConsignee
        End Get
        Set(ByVal value As String)
            If strConsignee = value Then Exit Property
            strConsignee = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property ConsigneePerson() As String
        Get
            Return strConsigneePerson
        End Get
        Set(ByVal value As String)
            If strConsigneePerson = value Then Exit Property
            strConsigneePerson = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property ConsigneeTel() As String
        Get
            Return strConsigneeTel
        End Get
        Set(ByVal value As String)
            If strConsigneeTel = value Then Exit Property
            strConsigneeTel = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property ConsigneeTax() As String
        Get
            Return strConsigneeTax
        End Get
        Set(ByVal value As String)
            ' Stored in the ConsigneeTax column by both load and save.
            If strConsigneeTax = value Then Exit Property
            strConsigneeTax = value
            ChangeObjStatus()
        End Set
    End Property

    ''' <summary>-1 reloads the key held; when no row loads, the object is cleared and False returned.</summary>
    Public Function LoadFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        ' A negative argument means reload the held key. When that key is also -1, DB_LoadRow
        ' refuses it, so the method clears and returns False.
        If lKey < 0 Then lKey = lOrderShipperID
        Dim rsTmp As ADODB.Recordset = DB_LoadRow("SvcOrderShipper", "OrderShipperID", lKey)
        ' On a miss every field and the key are reset, and any unsaved edits are lost.
        If rsTmp Is Nothing Then ClearData() : Return False
        lOrderShipperID = lKey
        ' SB_MyTrim makes a NULL column "" and trims spaces, for example " ABC " becomes "ABC".
        strShipper = G_objService.SB_MyTrim(rsTmp.Fields("Shipper").Value)
        strShipperPersonNo = G_objService.SB_MyTrim(rsTmp.Fields("ShipperPersonNo").Value)
        strShippertel = G_objService.SB_MyTrim(rsTmp.Fields("Shippertel").Value)
        strShipperFax = G_objService.SB_MyTrim(rsTmp.Fields("ShipperFax").Value)
        strConsignee = G_objService.SB_MyTrim(rsTmp.Fields("Consignee").Value)
        strConsigneePerson = G_objService.SB_MyTrim(rsTmp.Fields("ConsigneePerson").Value)
        strConsigneeTel = G_objService.SB_MyTrim(rsTmp.Fields("ConsigneeTel").Value)
        strConsigneeTax = G_objService.SB_MyTrim(rsTmp.Fields("ConsigneeTax").Value)
        ' The fields were set directly, not through the setters, so the object is marked CLEAN
        ' here and the loaded values are not saved back as changes.
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
        Return True
    End Function

    ''' <summary>Inserts a NEW row (the key is set), updates a DIRTY one, writes nothing for a CLEAN one.</summary>
    Public Function SaveToDB() As Boolean
        ' Names and values pair by index into @p0 to @p7, and an update adds the key as @p8.
        ' Reordering one array without the other writes values into the wrong columns.
        Return DB_SaveRow("SvcOrderShipper", "OrderShipperID", lOrderShipperID, New String() {"Shipper",
            "ShipperPersonNo", "Shippertel", "ShipperFax", "Consignee", "ConsigneePerson", "ConsigneeTel",
            "ConsigneeTax"}, New Object() {strShipper, strShipperPersonNo, strShippertel, strShipperFax,
            strConsignee, strConsigneePerson, strConsigneeTel, strConsigneeTax})
    End Function

    ''' <summary>
    ''' bCopy is ignored. NEW status with key -1 makes a later SaveToDB insert a new row rather than
    ''' touch the previously loaded one.
    ''' </summary>
    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lOrderShipperID = -1
        strShipper = ""
        strShipperPersonNo = ""
        strShippertel = ""
        strShipperFax = ""
        strConsignee = ""
        strConsigneePerson = ""
        strConsigneeTel = ""
        strConsigneeTax = ""
    End Sub
End Class
