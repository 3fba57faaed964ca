Imports Fennoza.AWSysBase

''' <summary>
''' One cargo item on a pallet: pieces and packages.
''' One row of TrkPalletDtl (key TrkPalletDtlID), by the pattern of the project's TrkDriver: setters mark a loaded
''' object DIRTY, SaveToDB inserts NEW, updates DIRTY and writes nothing for CLEAN.
''' </summary>
Public Class TrkPalletDtl
    Inherits SysBaseCargo

    Private lTrkPalletDtlID As Integer
    Private lTrkPalletID As Integer
    Private lTrkCargoItemID As Integer
    Private cPalletDtlQty As Decimal
    Private cPalletDtlPkgQty As Decimal
    Private dtMakingDate As Date
    Private strMakingPersonNo As String

    ''' <summary>A new object is NEW with every key at -1.</summary>
    Public Sub New()
        ClearData()
    End Sub

    Public Property TrkPalletID() As Integer
        Get
            Return lTrkPalletID
        End Get
        Set(ByVal value As Integer)
            If lTrkPalletID = value Then Exit Property
            lTrkPalletID = value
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

    Public Property PalletDtlQty() As Decimal
        Get
            Return cPalletDtlQty
        End Get
        Set(ByVal value As Decimal)
            If cPalletDtlQty = value Then Exit Property
            cPalletDtlQty = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property PalletDtlPkgQty() As Decimal
        Get
            Return cPalletDtlPkgQty
        End Get
        Set(ByVal value As Decimal)
            If cPalletDtlPkgQty = value Then Exit Property
            cPalletDtlPkgQty = value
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
        If lKey < 0 Then lKey = lTrkPalletDtlID
        If lKey < 0 Then Return False
        Try
            Dim rs As ADODB.Recordset = DB_LoadRow("TrkPalletDtl", "TrkPalletDtlID", lKey)
            If rs Is Nothing Then ClearData() : Return False
            lTrkPalletDtlID = G_objService.SB_MyVal(rs.Fields("TrkPalletDtlID").Value)
            lTrkPalletID = G_objService.SB_MyVal(rs.Fields("TrkPalletID").Value)
            lTrkCargoItemID = G_objService.SB_MyVal(rs.Fields("TrkCargoItemID").Value)
            cPalletDtlQty = G_objService.SB_MyVal(rs.Fields("PalletDtlQty").Value)
            cPalletDtlPkgQty = G_objService.SB_MyVal(rs.Fields("PalletDtlPkgQty").Value)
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
        Return DB_SaveRow("TrkPalletDtl", "TrkPalletDtlID", lTrkPalletDtlID,
            New String() {"TrkPalletID", "TrkCargoItemID", "PalletDtlQty", "PalletDtlPkgQty", "MakingDate", "MakingPersonNo"},
            New Object() {lTrkPalletID, lTrkCargoItemID, cPalletDtlQty, cPalletDtlPkgQty, dtMakingDate, strMakingPersonNo})
    End Function

    ''' <summary>Deletes the row of lKey (default: the key held), then clears the object.</summary>
    Public Function Delete(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lTrkPalletDtlID
        If Not DB_DeleteRow("TrkPalletDtl", "TrkPalletDtlID", lKey) Then Return False
        ClearData()
        Return True
    End Function

    ''' <summary>NEW, keys -1, dates 1900-01-01, strings "", numbers 0.</summary>
    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lTrkPalletDtlID = -1
        lTrkPalletID = -1
        lTrkCargoItemID = -1
        cPalletDtlQty = 0
        cPalletDtlPkgQty = 0
        dtMakingDate = CDate("1900-01-01")
        strMakingPersonNo = ""
    End Sub
End Class
