Imports Fennoza.AWSysBase

''' <summary>
''' A pallet of an order, with its flow code, bar code, place and cargo lists.
''' One row of TrkPallet (key TrkPalletID), by the pattern of the project's TrkDriver: setters mark a loaded
''' object DIRTY, SaveToDB inserts NEW, updates DIRTY and writes nothing for CLEAN.
''' </summary>
Public Class TrkPallet
    Inherits SysBaseCargo

    Private lTrkPalletID As Integer
    Private lOrderBillID As Integer
    Private strPalletFlowCode As String
    Private strPalletBarCode As String
    Private strPalletCargoNos As String
    Private strPalletCargoNames As String
    Private strLocationNo As String
    Private dtMakingDate As Date
    Private strMakingPersonNo As String

    ''' <summary>A new object is NEW with every key at -1.</summary>
    Public Sub New()
        ClearData()
    End Sub

    ''' <summary>The key: setting it does not mark the object dirty.</summary>
    Public Property TrkPalletID() As Integer
        Get
            Return lTrkPalletID
        End Get
        Set(ByVal value As Integer)
            lTrkPalletID = value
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

    Public Property PalletFlowCode() As String
        Get
            Return strPalletFlowCode
        End Get
        Set(ByVal value As String)
            If strPalletFlowCode = value Then Exit Property
            strPalletFlowCode = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property PalletBarCode() As String
        Get
            Return strPalletBarCode
        End Get
        Set(ByVal value As String)
            If strPalletBarCode = value Then Exit Property
            strPalletBarCode = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property PalletCargoNos() As String
        Get
            Return strPalletCargoNos
        End Get
        Set(ByVal value As String)
            If strPalletCargoNos = value Then Exit Property
            strPalletCargoNos = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property PalletCargoNames() As String
        Get
            Return strPalletCargoNames
        End Get
        Set(ByVal value As String)
            If strPalletCargoNames = value Then Exit Property
            strPalletCargoNames = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property LocationNo() As String
        Get
            Return strLocationNo
        End Get
        Set(ByVal value As String)
            If strLocationNo = value Then Exit Property
            strLocationNo = value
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
        If lKey < 0 Then lKey = lTrkPalletID
        If lKey < 0 Then Return False
        Try
            Dim rs As ADODB.Recordset = DB_LoadRow("TrkPallet", "TrkPalletID", lKey)
            If rs Is Nothing Then ClearData() : Return False
            lTrkPalletID = G_objService.SB_MyVal(rs.Fields("TrkPalletID").Value)
            lOrderBillID = G_objService.SB_MyVal(rs.Fields("OrderBillID").Value)
            strPalletFlowCode = G_objService.SB_MyTrim(rs.Fields("PalletFlowCode").Value)
            strPalletBarCode = G_objService.SB_MyTrim(rs.Fields("PalletBarCode").Value)
            strPalletCargoNos = G_objService.SB_MyTrim(rs.Fields("PalletCargoNos").Value)
            strPalletCargoNames = G_objService.SB_MyTrim(rs.Fields("PalletCargoNames").Value)
            strLocationNo = G_objService.SB_MyTrim(rs.Fields("LocationNo").Value)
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
        Return DB_SaveRow("TrkPallet", "TrkPalletID", lTrkPalletID,
            New String() {"OrderBillID", "PalletFlowCode", "PalletBarCode", "PalletCargoNos", "PalletCargoNames", "LocationNo", "MakingDate", "MakingPersonNo"},
            New Object() {lOrderBillID, strPalletFlowCode, strPalletBarCode, strPalletCargoNos, strPalletCargoNames, strLocationNo, dtMakingDate, strMakingPersonNo})
    End Function

    ''' <summary>Deletes the row of lKey (default: the key held), then clears the object.</summary>
    Public Function Delete(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lTrkPalletID
        If Not DB_DeleteRow("TrkPallet", "TrkPalletID", lKey) Then Return False
        ClearData()
        Return True
    End Function

    ''' <summary>NEW, keys -1, dates 1900-01-01, strings "", numbers 0.</summary>
    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lTrkPalletID = -1
        lOrderBillID = -1
        strPalletFlowCode = ""
        strPalletBarCode = ""
        strPalletCargoNos = ""
        strPalletCargoNames = ""
        strLocationNo = ""
        dtMakingDate = CDate("1900-01-01")
        strMakingPersonNo = ""
    End Sub
End Class
