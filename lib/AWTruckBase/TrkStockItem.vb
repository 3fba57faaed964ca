Imports Fennoza.AWSysBase

''' <summary>
''' A cargo item held in a stock slot under one stock type, with its in and out totals.
''' One row of TrkStockItem (key TrkStockItemID), by the pattern of the project's TrkDriver: setters mark a loaded
''' object DIRTY, SaveToDB inserts NEW, updates DIRTY and writes nothing for CLEAN.
''' </summary>
Public Class TrkStockItem
    Inherits SysBaseCargo

    Private lTrkStockItemID As Integer
    Private lTrkStockID As Integer
    Private lTrkCargoItemID As Integer
    Private lStockItemStkType As Integer
    Private cStockItemInQty As Decimal
    Private cStockItemInWT As Decimal
    Private cStockItemInVol As Decimal
    Private cStockItemOutQty As Decimal
    Private cStockItemOutWT As Decimal
    Private dtMakingDate As Date
    Private strMakingPersonNo As String

    ''' <summary>A new object is NEW with every key at -1.</summary>
    Public Sub New()
        ClearData()
    End Sub

    ''' <summary>The key: setting it does not mark the object dirty.</summary>
    Public Property TrkStockItemID() As Integer
        Get
            Return lTrkStockItemID
        End Get
        Set(ByVal value As Integer)
            lTrkStockItemID = value
        End Set
    End Property

    Public Property TrkStockID() As Integer
        Get
            Return lTrkStockID
        End Get
        Set(ByVal value As Integer)
            If lTrkStockID = value Then Exit Property
            lTrkStockID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TrkCargoItemID() As Integer
        Get
            Return lTrkCargoItemID
        End Get
        Set(ByVal value As Integer)
            If lTrkCargoItemID = value Then Exit Property
            lTrkCargoItemID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property StockItemStkType() As Integer
        Get
            Return lStockItemStkType
        End Get
        Set(ByVal value As Integer)
            If lStockItemStkType = value Then Exit Property
            lStockItemStkType = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property StockItemInQty() As Decimal
        Get
            Return cStockItemInQty
        End Get
        Set(ByVal value As Decimal)
            If cStockItemInQty = value Then Exit Property
            cStockItemInQty = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property StockItemInWT() As Decimal
        Get
            Return cStockItemInWT
        End Get
        Set(ByVal value As Decimal)
            If cStockItemInWT = value Then Exit Property
            cStockItemInWT = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property StockItemInVol() As Decimal
        Get
            Return cStockItemInVol
        End Get
        Set(ByVal value As Decimal)
            If cStockItemInVol = value Then Exit Property
            cStockItemInVol = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property StockItemOutQty() As Decimal
        Get
            Return cStockItemOutQty
        End Get
        Set(ByVal value As Decimal)
            If cStockItemOutQty = value Then Exit Property
            cStockItemOutQty = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property StockItemOutWT() As Decimal
        Get
            Return cStockItemOutWT
        End Get
        Set(ByVal value As Decimal)
            If cStockItemOutWT = value Then Exit Property
            cStockItemOutWT = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property MakingDate() As Date
        Get
            Return dtMakingDate
        End Get
        Set(ByVal value As Date)
            If dtMakingDate = value Then Exit Property
            dtMakingDate = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property MakingPersonNo() As String
        Get
            Return strMakingPersonNo
        End Get
        Set(ByVal value As String)
            If strMakingPersonNo = value Then Exit Property
            strMakingPersonNo = value
            ChangeObjStatus()
        End Set
    End Property

    ''' <summary>
    ''' Loads the row of lKey; the default -1 reloads the key held. A negative key returns False and
    ''' keeps the contents; a missing row or a read error clears the object and returns False.
    ''' </summary>
    Public Function LoadFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lTrkStockItemID
        If lKey < 0 Then Return False
        Try
            Dim rs As ADODB.Recordset = DB_LoadRow("TrkStockItem", "TrkStockItemID", lKey)
            If rs Is Nothing Then ClearData() : Return False
            lTrkStockItemID = G_objService.SB_MyVal(rs.Fields("TrkStockItemID").Value)
            lTrkStockID = G_objService.SB_MyVal(rs.Fields("TrkStockID").Value)
            lTrkCargoItemID = G_objService.SB_MyVal(rs.Fields("TrkCargoItemID").Value)
            lStockItemStkType = G_objService.SB_MyVal(rs.Fields("StockItemStkType").Value)
            cStockItemInQty = G_objService.SB_MyVal(rs.Fields("StockItemInQty").Value)
            cStockItemInWT = G_objService.SB_MyVal(rs.Fields("StockItemInWT").Value)
            cStockItemInVol = G_objService.SB_MyVal(rs.Fields("StockItemInVol").Value)
            cStockItemOutQty = G_objService.SB_MyVal(rs.Fields("StockItemOutQty").Value)
            cStockItemOutWT = G_objService.SB_MyVal(rs.Fields("StockItemOutWT").Value)
            dtMakingDate = G_objService.DB_MyDate(rs.Fields("MakingDate").Value)
            strMakingPersonNo = G_objService.SB_MyTrim(rs.Fields("MakingPersonNo").Value)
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
        Return DB_SaveRow("TrkStockItem", "TrkStockItemID", lTrkStockItemID,
            New String() {"TrkStockID", "TrkCargoItemID", "StockItemStkType", "StockItemInQty", "StockItemInWT", "StockItemInVol", "StockItemOutQty", "StockItemOutWT", "MakingDate", "MakingPersonNo"},
            New Object() {lTrkStockID, lTrkCargoItemID, lStockItemStkType, cStockItemInQty, cStockItemInWT, cStockItemInVol, cStockItemOutQty, cStockItemOutWT, dtMakingDate, strMakingPersonNo})
    End Function

    ''' <summary>Deletes the row of lKey (default: the key held), then clears the object.</summary>
    Public Function Delete(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lTrkStockItemID
        If Not DB_DeleteRow("TrkStockItem", "TrkStockItemID", lKey) Then Return False
        ClearData()
        Return True
    End Function

    ''' <summary>NEW, keys -1, dates 1900-01-01, strings "", numbers 0.</summary>
    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lTrkStockItemID = -1
        lTrkStockID = -1
        lTrkCargoItemID = -1
        lStockItemStkType = 0
        cStockItemInQty = 0
        cStockItemInWT = 0
        cStockItemInVol = 0
        cStockItemOutQty = 0
        cStockItemOutWT = 0
        dtMakingDate = CDate("1900-01-01")
        strMakingPersonNo = ""
    End Sub
End Class
