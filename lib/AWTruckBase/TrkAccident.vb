Imports Fennoza.AWSysBase

''' <summary>
''' An accident record. Its close columns are kept in private fields only: the project closes it by SQL.
''' One row of TrkAccident (key TrkAccidentID), by the pattern of the project's TrkDriver: setters mark a loaded
''' object DIRTY, SaveToDB inserts NEW, updates DIRTY and writes nothing for CLEAN.
''' </summary>
Public Class TrkAccident
    Inherits SysBaseCargo

    Private lTrkAccidentID As Integer
    Private dtAcdOverDate As Date
    Private lAcdOverFlag As Integer
    Private strAcdOverPersonNo As String
    Private lAcdStatusType As Integer

    ''' <summary>A new object is NEW with every key at -1.</summary>
    Public Sub New()
        ClearData()
    End Sub

    ''' <summary>
    ''' Loads the row of lKey; the default -1 reloads the key held. A negative key returns False and
    ''' keeps the contents; a missing row or a read error clears the object and returns False.
    ''' </summary>
    Public Function LoadFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lTrkAccidentID
        If lKey < 0 Then Return False
        Try
            Dim rs As ADODB.Recordset = DB_LoadRow("TrkAccident", "TrkAccidentID", lKey)
            If rs Is Nothing Then ClearData() : Return False
            lTrkAccidentID = G_objService.SB_MyVal(rs.Fields("TrkAccidentID").Value)
            dtAcdOverDate = G_objService.DB_MyDate(rs.Fields("AcdOverDate").Value)
            lAcdOverFlag = G_objService.SB_MyVal(rs.Fields("AcdOverFlag").Value)
            strAcdOverPersonNo = G_objService.SB_MyTrim(rs.Fields("AcdOverPersonNo").Value)
            lAcdStatusType = G_objService.SB_MyVal(rs.Fields("AcdStatusType").Value)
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
        Return DB_SaveRow("TrkAccident", "TrkAccidentID", lTrkAccidentID,
            New String() {"AcdOverDate", "AcdOverFlag", "AcdOverPersonNo", "AcdStatusType"},
            New Object() {dtAcdOverDate, lAcdOverFlag, strAcdOverPersonNo, lAcdStatusType})
    End Function

    ''' <summary>Deletes the row of lKey (default: the key held), then clears the object.</summary>
    Public Function Delete(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lTrkAccidentID
        If Not DB_DeleteRow("TrkAccident", "TrkAccidentID", lKey) Then Return False
        ClearData()
        Return True
    End Function

    ''' <summary>NEW, keys -1, dates 1900-01-01, strings "", numbers 0.</summary>
    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lTrkAccidentID = -1
        dtAcdOverDate = CDate("1900-01-01")
        lAcdOverFlag = 0
        strAcdOverPersonNo = ""
        lAcdStatusType = 0
    End Sub
End Class
