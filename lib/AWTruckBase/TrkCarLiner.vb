Imports Fennoza.AWSysBase

''' <summary>
''' One stop of a car bill's route, copied from the liner's sites (TsLinerSite).
''' One row of TrkCarLiner (key TrkCarLinerID), by the pattern of the project's TrkDriver: setters mark a loaded
''' object DIRTY, SaveToDB inserts NEW, updates DIRTY and writes nothing for CLEAN.
''' </summary>
Public Class TrkCarLiner
    Inherits SysBaseCargo

    Private lTrkCarLinerID As Integer
    Private lTrkCarBillID As Integer
    Private lLinerSiteIdx As Integer
    Private strLinerSiteNo As String
    Private lLinerSiteType As Integer
    Private dtMakingDate As Date
    Private strMakingPersonNo As String

    ''' <summary>A new object is NEW with every key at -1.</summary>
    Public Sub New()
        ClearData()
    End Sub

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

    Public Property LinerSiteIdx() As Integer
        Get
            Return lLinerSiteIdx
        End Get
        Set(ByVal value As Integer)
            If lLinerSiteIdx = value Then Exit Property
            lLinerSiteIdx = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property LinerSiteNo() As String
        Get
            Return strLinerSiteNo
        End Get
        Set(ByVal value As String)
            If strLinerSiteNo = value Then Exit Property
            strLinerSiteNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property LinerkSiteType() As Integer
        Get
            Return lLinerSiteType
        End Get
        Set(ByVal value As Integer)
            If lLinerSiteType = value Then Exit Property
            lLinerSiteType = value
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
        If lKey < 0 Then lKey = lTrkCarLinerID
        If lKey < 0 Then Return False
        Try
            Dim rs As ADODB.Recordset = DB_LoadRow("TrkCarLiner", "TrkCarLinerID", lKey)
            If rs Is Nothing Then ClearData() : Return False
            lTrkCarLinerID = G_objService.SB_MyVal(rs.Fields("TrkCarLinerID").Value)
            lTrkCarBillID = G_objService.SB_MyVal(rs.Fields("TrkCarBillID").Value)
            lLinerSiteIdx = G_objService.SB_MyVal(rs.Fields("LinerSiteIdx").Value)
            strLinerSiteNo = G_objService.SB_MyTrim(rs.Fields("LinerSiteNo").Value)
            lLinerSiteType = G_objService.SB_MyVal(rs.Fields("LinerSiteType").Value)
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
        Return DB_SaveRow("TrkCarLiner", "TrkCarLinerID", lTrkCarLinerID,
            New String() {"TrkCarBillID", "LinerSiteIdx", "LinerSiteNo", "LinerSiteType", "MakingDate", "MakingPersonNo"},
            New Object() {lTrkCarBillID, lLinerSiteIdx, strLinerSiteNo, lLinerSiteType, dtMakingDate, strMakingPersonNo})
    End Function

    ''' <summary>Deletes the row of lKey (default: the key held), then clears the object.</summary>
    Public Function Delete(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lTrkCarLinerID
        If Not DB_DeleteRow("TrkCarLiner", "TrkCarLinerID", lKey) Then Return False
        ClearData()
        Return True
    End Function

    ''' <summary>NEW, keys -1, dates 1900-01-01, strings "", numbers 0.</summary>
    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lTrkCarLinerID = -1
        lTrkCarBillID = -1
        lLinerSiteIdx = 0
        strLinerSiteNo = ""
        lLinerSiteType = 0
        dtMakingDate = CDate("1900-01-01")
        strMakingPersonNo = ""
    End Sub
End Class
