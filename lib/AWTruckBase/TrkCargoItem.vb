Imports Fennoza.AWSysBase

''' <summary>
''' One cargo line of an order: goods number and name, pieces, weight, volume and packages.
''' One row of TrkCargoItem (key TrkCargoItemID), by the pattern of the project's TrkDriver: setters mark a loaded
''' object DIRTY, SaveToDB inserts NEW, updates DIRTY and writes nothing for CLEAN.
''' </summary>
Public Class TrkCargoItem
    Inherits SysBaseCargo

    Private lTrkCargoItemID As Integer
    Private lOrderBillID As Integer
    Private strTrkCargoNo As String
    Private strTrkCargoName As String
    Private cCargoItemQty As Decimal
    Private cCargoItemWT As Decimal
    Private cCargoItemVol As Decimal
    Private cCargoItemPkgQty As Decimal

    ''' <summary>A new object is NEW with every key at -1.</summary>
    Public Sub New()
        ClearData()
    End Sub

    ''' <summary>The key: setting it does not mark the object dirty.</summary>
    Public Property TrkCargoItemID() As Integer
        Get
            Return lTrkCargoItemID
        End Get
        Set(ByVal value As Integer)
            lTrkCargoItemID = value
        End Set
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

    Public Property TrkCargoNo() As String
        Get
            Return strTrkCargoNo
        End Get
        Set(ByVal value As String)
            If strTrkCargoNo = value Then Exit Property
            strTrkCargoNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TrkCargoName() As String
        Get
            Return strTrkCargoName
        End Get
        Set(ByVal value As String)
            If strTrkCargoName = value Then Exit Property
            strTrkCargoName = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property CargoItemQty() As Decimal
        Get
            Return cCargoItemQty
        End Get
        Set(ByVal value As Decimal)
            If cCargoItemQty = value Then Exit Property
            cCargoItemQty = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property CargoItemWT() As Decimal
        Get
            Return cCargoItemWT
        End Get
        Set(ByVal value As Decimal)
            If cCargoItemWT = value Then Exit Property
            cCargoItemWT = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property CargoItemVol() As Decimal
        Get
            Return cCargoItemVol
        End Get
        Set(ByVal value As Decimal)
            If cCargoItemVol = value Then Exit Property
            cCargoItemVol = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property CargoItemPkgQty() As Decimal
        Get
            Return cCargoItemPkgQty
        End Get
        Set(ByVal value As Decimal)
            If cCargoItemPkgQty = value Then Exit Property
            cCargoItemPkgQty = value
            ChangeObjStatus()
        End Set
    End Property

    ''' <summary>
    ''' Loads the row of lKey; the default -1 reloads the key held. A negative key returns False and
    ''' keeps the contents; a missing row or a read error clears the object and returns False.
    ''' </summary>
    Public Function LoadFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lTrkCargoItemID
        If lKey < 0 Then Return False
        Try
            Dim rs As ADODB.Recordset = DB_LoadRow("TrkCargoItem", "TrkCargoItemID", lKey)
            If rs Is Nothing Then ClearData() : Return False
            lTrkCargoItemID = G_objService.SB_MyVal(rs.Fields("TrkCargoItemID").Value)
            lOrderBillID = G_objService.SB_MyVal(rs.Fields("OrderBillID").Value)
            strTrkCargoNo = G_objService.SB_MyTrim(rs.Fields("TrkCargoNo").Value)
            strTrkCargoName = G_objService.SB_MyTrim(rs.Fields("TrkCargoName").Value)
            cCargoItemQty = G_objService.SB_MyVal(rs.Fields("CargoItemQty").Value)
            cCargoItemWT = G_objService.SB_MyVal(rs.Fields("CargoItemWT").Value)
            cCargoItemVol = G_objService.SB_MyVal(rs.Fields("CargoItemVol").Value)
            cCargoItemPkgQty = G_objService.SB_MyVal(rs.Fields("CargoItemPkgQty").Value)
            ObjStatus = SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
            Return True
        Catch ex As Exception
            ClearData()
            ErrorMessage = ErrorMessage & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>Inserts a NEW object (its key is then set), updates a DIRTY one, skips a CLEAN one.</summary>
    Public Function SaveToDB() As Boolean
        Return DB_SaveRow("TrkCargoItem", "TrkCargoItemID", lTrkCargoItemID,
            New String() {"OrderBillID", "TrkCargoNo", "TrkCargoName", "CargoItemQty", "CargoItemWT", "CargoItemVol", "CargoItemPkgQty"},
            New Object() {lOrderBillID, strTrkCargoNo, strTrkCargoName, cCargoItemQty, cCargoItemWT, cCargoItemVol, cCargoItemPkgQty})
    End Function

    ''' <summary>Deletes the row of lKey (default: the key held), then clears the object.</summary>
    Public Function Delete(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lTrkCargoItemID
        If Not DB_DeleteRow("TrkCargoItem", "TrkCargoItemID", lKey) Then Return False
        ClearData()
        Return True
    End Function

    ''' <summary>NEW, keys -1, dates 1900-01-01, strings "", numbers 0.</summary>
    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lTrkCargoItemID = -1
        lOrderBillID = -1
        strTrkCargoNo = ""
        strTrkCargoName = ""
        cCargoItemQty = 0
        cCargoItemWT = 0
        cCargoItemVol = 0
        cCargoItemPkgQty = 0
    End Sub
End Class
