Imports Fennoza.AWSysBase

''' <summary>
''' A stop of a liner (route), ordered by LinerSiteIdx.
''' One row of TsLinerSite (key LinerSiteID), by the pattern of the project's TrkDriver: setters mark a loaded
''' object DIRTY, SaveToDB inserts NEW, updates DIRTY and writes nothing for CLEAN.
''' </summary>
Public Class TsLinerSite
    Inherits SysBaseCargo

    Private lLinerSiteID As Integer
    Private strLinerNo As String
    Private strLinerSiteNo As String
    Private lLinerSiteIdx As Integer

    ''' <summary>A new object is NEW with every key at -1.</summary>
    Public Sub New()
        ClearData()
    End Sub

    Public Property LinerNo() As String
        Get
            Return strLinerNo
        End Get
        Set(ByVal value As String)
            If strLinerNo = value Then Exit Property
            strLinerNo = value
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

    ''' <summary>
    ''' Loads the row of lKey; the default -1 reloads the key held. A negative key returns False and
    ''' keeps the contents; a missing row or a read error clears the object and returns False.
    ''' </summary>
    Public Function LoadFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lLinerSiteID
        If lKey < 0 Then Return False
        Try
            Dim rs As ADODB.Recordset = DB_LoadRow("TsLinerSite", "LinerSiteID", lKey)
            If rs Is Nothing Then ClearData() : Return False
            lLinerSiteID = G_objService.SB_MyVal(rs.Fields("LinerSiteID").Value)
            strLinerNo = G_objService.SB_MyTrim(rs.Fields("LinerNo").Value)
            strLinerSiteNo = G_objService.SB_MyTrim(rs.Fields("LinerSiteNo").Value)
            lLinerSiteIdx = G_objService.SB_MyVal(rs.Fields("LinerSiteIdx").Value)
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
        Return DB_SaveRow("TsLinerSite", "LinerSiteID", lLinerSiteID,
            New String() {"LinerNo", "LinerSiteNo", "LinerSiteIdx"},
            New Object() {strLinerNo, strLinerSiteNo, lLinerSiteIdx})
    End Function

    ''' <summary>Deletes the row of lKey (default: the key held), then clears the object.</summary>
    Public Function Delete(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lLinerSiteID
        If Not DB_DeleteRow("TsLinerSite", "LinerSiteID", lKey) Then Return False
        ClearData()
        Return True
    End Function

    ''' <summary>NEW, keys -1, dates 1900-01-01, strings "", numbers 0.</summary>
    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lLinerSiteID = -1
        strLinerNo = ""
        strLinerSiteNo = ""
        lLinerSiteIdx = 0
    End Sub
End Class
