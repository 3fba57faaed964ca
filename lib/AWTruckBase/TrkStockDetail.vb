Imports Fennoza.AWSysBase

''' <summary>
''' One stock movement (in 0 / out 1) of a cargo item in a stock item, maybe tied to a trans item.
''' One row of TrkStockDetail (key TrkStockDetailID), by the pattern of the project's TrkDriver: setters mark a loaded
''' object DIRTY, SaveToDB inserts NEW, updates DIRTY and writes nothing for CLEAN.
''' </summary>
Public Class TrkStockDetail
    Inherits SysBaseCargo

    ''' <summary>
    ''' Row key of this movement: -1 until loaded or inserted, and the fallback for LoadFromDB and
    ''' Delete when they get no key.
    ''' </summary>
    Private lTrkStockDetailID As Integer
    ''' <summary>
    ''' Ids of the stock, stock item, cargo item and trans item rows. ClearData sets each to -1, the
    ''' same value it gives the key, and the setters accept any integer.
    ''' </summary>
    Private lTrkStockID As Integer
    Private lTrkStockItemID As Integer
    Private lTrkCargoItemID As Integer
    Private lTrkTransItemID As Integer
    ''' <summary>
    ''' FromStockDetailID is another id column, also -1 after ClearData; the class only stores and
    ''' saves it.
    ''' </summary>
    Private lFromStockDetailID As Integer
    ''' <summary>
    ''' The in/out type, detail type and conversion flag reset to 0, not -1. By the class summary 0
    ''' is the in direction, so a cleared object reads as an in movement.
    ''' </summary>
    Private lStockDtlInOutType As Integer
    Private lStockDtlType As Integer
    Private lStockCvtFlag As Integer
    ''' <summary>
    ''' Quantity, weight and volume, then their bad counterparts: six separate Decimals, each stored
    ''' and saved as given, with no sum or link between good and bad figures computed here.
    ''' </summary>
    Private cStockDtlQty As Decimal
    Private cStockDtlWT As Decimal
    Private cStockDtlVol As Decimal
    Private cStockDtlBadQty As Decimal
    Private cStockDtlBadWT As Decimal
    Private cStockDtlBadVol As Decimal
    Private dtMakingDate As Date
    Private strMakingPersonNo As String

    ''' <summary>A new object is NEW with every key at -1.</summary>
    Public Sub New()
        ' ClearData runs first, so every setter guard compares against its defaults: setting
        ' StockDtlQty to 0 on a new object exits at once.
        ClearData()
    End Sub

    ''' <summary>The key: setting it does not mark the object dirty.</summary>
    Public Property TrkStockDetailID() As Integer
        Get
            Return lTrkStockDetailID
        End Get
        Set(ByVal value As Integer)
            ' The key setter skips ChangeObjStatus; setting 15 on a NEW object leaves it NEW, so
            ' whether SaveToDB inserts or updates still follows ObjStatus.
            lTrkStockDetailID = value
        End Set
    End Property

    Public Property TrkStockID() As Integer
        Get
            Return lTrkStockID
        End Get
        Set(ByVal value As Integer)
            ' Same-value assignments return early, so copying loaded values back through the
            ' properties keeps a CLEAN object CLEAN and SaveToDB writes nothing.
            If lTrkStockID = value Then Exit Property
            lTrkStockID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TrkStockItemID() As Integer
        Get
            Return lTrkStockItemID
        End Get
        Set(ByVal value As Integer)
            If lTrkStockItemID = value Then Exit Property
            lTrkStockItemID = value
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

    Public Property TrkTransItemID() As Integer
        Get
            Return lTrkTransItemID
        End Get
        Set(ByVal value As Integer)
            If lTrkTransItemID = value Then Exit Property
            lTrkTransItemID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property FromStockDetailID() As Integer
        Get
            Return lFromStockDetailID
        End Get
        Set(ByVal value As Integer)
            If lFromStockDetailID = value Then Exit Property
            lFromStockDetailID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property StockDtlInOutType() As Integer
        Get
            Return lStockDtlInOutType
        End Get
        Set(ByVal value As Integer)
            ' Any integer is accepted; the setter only tests for a change before marking the
            ' object.
            If lStockDtlInOutType = value Then Exit Property
            lStockDtlInOutType = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property StockDtlType() As Integer
        Get
            Return lStockDtlType
        End Get
        Set(ByVal value As Integer)
            If lStockDtlType = value Then Exit Property
            lStockDtlType = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property StockCvtFlag() As Integer
        Get
            Return lStockCvtFlag
        End Get
        Set(ByVal value As Integer)
            If lStockCvtFlag = value Then Exit Property
            lStockCvtFlag = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property StockDtlQty() As Decimal
        Get
            Return cStockDtlQty
        End Get
        Set(ByVal value As Decimal)
            ' Decimal comparison is by value: with 12.50 loaded, assigning 12.5 exits here and the
            ' object stays CLEAN.
            If cStockDtlQty = value Then Exit Property
            cStockDtlQty = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property StockDtlWT() As Decimal
        Get
            Return cStockDtlWT
        End Get
        Set(ByVal value As Decimal)
            If cStockDtlWT = value Then Exit Property
            cStockDtlWT = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property StockDtlVol() As Decimal
        Get
            Return cStockDtlVol
        End Get
        Set(ByVal value As Decimal)
            If cStockDtlVol = value Then Exit Property
            cStockDtlVol = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property StockDtlBadQty() As Decimal
        Get
            Return cStockDtlBadQty
        End Get
        Set(ByVal value As Decimal)
            If cStockDtlBadQty = value Then Exit Property
            cStockDtlBadQty = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property StockDtlBadWT() As Decimal
        Get
            Return cStockDtlBadWT
        End Get
        Set(ByVal value As Decimal)
            If cStockDtlBadWT = value Then Exit Property
            cStockDtlBadWT = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property StockDtlBadVol() As Decimal
        Get
            Return cStockDtlBadVol
        End Get
        Set(ByVal value As Decimal)
            If cStockDtlBadVol = value Then Exit Property
            cStockDtlBadVol = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property MakingDate() As Date
        Get
            Return dtMakingDate
        End Get
        Set(ByVal value As Date)
            ' Date equality includes the time of day, so the same date with a different time marks
            ' the object.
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
            ' VB's = on strings treats Nothing as "", so assigning Nothing over "" counts as no
            ' change.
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
        ' The default -1 falls back to the held key. A fresh object still has -1 there, so the
        ' next line returns False with the fields and ErrorMessage untouched.
        If lKey < 0 Then lKey = lTrkStockDetailID
        If lKey < 0 Then Return False
        Try
            Dim rs As ADODB.Recordset = DB_LoadRow("TrkStockDetail", "TrkStockDetailID", lKey)
            ' A missing row clears the object, so the key becomes -1 and the status NEW; saving it
            ' afterwards inserts a row rather than updating row lKey.
            If rs Is Nothing Then ClearData() : Return False
            ' Private fields are assigned directly, so no ChangeObjStatus fires during the load,
            ' and the key is taken from the row. Each column is read by name, and a name the
            ' recordset lacks throws into the Catch.
            lTrkStockDetailID = G_objService.SB_MyVal(rs.Fields("TrkStockDetailID").Value)
            lTrkStockID = G_objService.SB_MyVal(rs.Fields("TrkStockID").Value)
            lTrkStockItemID = G_objService.SB_MyVal(rs.Fields("TrkStockItemID").Value)
            lTrkCargoItemID = G_objService.SB_MyVal(rs.Fields("TrkCargoItemID").Value)
            lTrkTransItemID = G_objService.SB_MyVal(rs.Fields("TrkTransItemID").Value)
            lFromStockDetailID = G_objService.SB_MyVal(rs.Fields("FromStockDetailID").Value)
            lStockDtlInOutType = G_objService.SB_MyVal(rs.Fields("StockDtlInOutType").Value)
            lStockDtlType = G_objService.SB_MyVal(rs.Fields("StockDtlType").Value)
            lStockCvtFlag = G_objService.SB_MyVal(rs.Fields("StockCvtFlag").Value)
            cStockDtlQty = G_objService.SB_MyVal(rs.Fields("StockDtlQty").Value)
            cStockDtlWT = G_objService.SB_MyVal(rs.Fields("StockDtlWT").Value)
            cStockDtlVol = G_objService.SB_MyVal(rs.Fields("StockDtlVol").Value)
            cStockDtlBadQty = G_objService.SB_MyVal(rs.Fields("StockDtlBadQty").Value)
            cStockDtlBadWT = G_objService.SB_MyVal(rs.Fields("StockDtlBadWT").Value)
            cStockDtlBadVol = G_objService.SB_MyVal(rs.Fields("StockDtlBadVol").Value)
            dtMakingDate = G_objService.DB_MyDate(rs.Fields("MakingDate").Value)
            strMakingPersonNo = G_objService.SB_MyTrim(rs.Fields("MakingPersonNo").Value)
            ' CLEAN is set only once all seventeen columns have been read; a throw before this
            ' point ends in the Catch, which leaves the object NEW and cleared.
            ObjStatus = SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
            Return True
        Catch ex As Exception
            ClearData()
            ' Appending keeps earlier failure text in ErrorMessage, so the message grows until a
            ' caller resets it.
            ErrorMessage = ErrorMessage & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>Inserts a NEW object (its key is then set), updates a DIRTY one, skips a CLEAN one.</summary>
    Public Function SaveToDB() As Boolean
        ' The sixteen column names and sixteen values pair up by position, with the key passed
        ' separately; a column added to one array needs its value at the same index in the other.
        Return DB_SaveRow("TrkStockDetail", "TrkStockDetailID", lTrkStockDetailID,
            New String() {"TrkStockID", "TrkStockItemID", "TrkCargoItemID", "TrkTransItemID", "FromStockDetailID", "StockDtlInOutType", "StockDtlType", "StockCvtFlag", "StockDtlQty", "StockDtlWT", "StockDtlVol", "StockDtlBadQty", "StockDtlBadWT", "StockDtlBadVol", "MakingDate", "MakingPersonNo"},
            New Object() {lTrkStockID, lTrkStockItemID, lTrkCargoItemID, lTrkTransItemID, lFromStockDetailID, lStockDtlInOutType, lStockDtlType, lStockCvtFlag, cStockDtlQty, cStockDtlWT, cStockDtlVol, cStockDtlBadQty, cStockDtlBadWT, cStockDtlBadVol, dtMakingDate, strMakingPersonNo})
    End Function

    ''' <summary>Deletes the row of lKey (default: the key held), then clears the object.</summary>
    Public Function Delete(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lTrkStockDetailID
        ' A failed delete returns before ClearData, so the object keeps its key and fields.
        If Not DB_DeleteRow("TrkStockDetail", "TrkStockDetailID", lKey) Then Return False
        ' After a delete the object is NEW with key -1, so saving it again inserts a new row.
        ClearData()
        Return True
    End Function

    ''' <summary>NEW, keys -1, dates 1900-01-01, strings "", numbers 0.</summary>
    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ' The fields are set directly, not through the properties, so no guard or ChangeObjStatus
        ' runs and the status ends NEW.
        ObjStatus = SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lTrkStockDetailID = -1
        lTrkStockID = -1
        lTrkStockItemID = -1
        lTrkCargoItemID = -1
        lTrkTransItemID = -1
        lFromStockDetailID = -1
        lStockDtlInOutType = 0
        lStockDtlType = 0
        lStockCvtFlag = 0
        cStockDtlQty = 0
        cStockDtlWT = 0
        cStockDtlVol = 0
        cStockDtlBadQty = 0
        cStockDtlBadWT = 0
        cStockDtlBadVol = 0
        ' SaveToDB passes this field as it stands, so a cleared object that is saved writes
        ' 1900-01-01 to MakingDate.
        dtMakingDate = CDate("1900-01-01")
        strMakingPersonNo = ""
    End Sub
End Class
