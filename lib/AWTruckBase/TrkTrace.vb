Imports Fennoza.AWSysBase

''' <summary>
''' A trace entry of an order or a car bill: where it was, when, by whom and at which statuses.
''' One row of TrkTrace (key TrkTraceID), by the pattern of the project's TrkDriver: setters mark a loaded
''' object DIRTY, SaveToDB inserts NEW, updates DIRTY and writes nothing for CLEAN.
''' </summary>
Public Class TrkTrace
    Inherits SysBaseCargo

    ''' <summary>
    ''' Holds one trace row in private fields, reads it with LoadFromDB, writes it with SaveToDB and
    ''' removes it with Delete, passing the row work to helpers inherited from SysBaseCargo. Each
    ''' public setter compares first and calls ChangeObjStatus only on a real change. LoadFromDB and
    ''' ClearData write the fields directly and then set the status themselves, so a load ends CLEAN
    ''' and a clear ends NEW. The key lTrkTraceID has no property: within this class only LoadFromDB
    ''' and ClearData assign it, and SaveToDB hands it to DB_SaveRow. MakeCopy moves part of one
    ''' trace into another through the setters.
    ''' </summary>
    Private lTrkTraceID As Integer
    Private lOrderBillID As Integer
    Private lTrkCarBillID As Integer
    Private lCurrOBLStatus As Integer
    Private lCurrCBLStatus As Integer
    Private lTraceFromType As Integer
    Private strTraceAddress As String
    Private strTraceNote As String
    Private cTrcLongitude As Decimal
    Private cTrcLatitude As Decimal
    Private lTraceVisType As Integer
    Private dtShowDate As Date
    Private dtMakingDate As Date
    Private strMakingPersonNo As String
    Private strMakingWX As String

    ''' <summary>A new object is NEW with every key at -1.</summary>
    Public Sub New()
        ' ClearData sets the start state. Without it the strings would be Nothing, the dates the
        ' Date default and the key 0. LoadFromDB would treat a key of 0 as real, because 0 is not
        ' below zero.
        ClearData()
    End Sub

    Public Property OrderBillID() As Integer
        Get
            Return lOrderBillID
        End Get
        Set(ByVal value As Integer)
            ' The guard keeps an unchanged assignment from reaching ChangeObjStatus, so writing
            ' back the values just loaded leaves the status as it was; every setter below follows
            ' the same pattern.
            If lOrderBillID = value Then Exit Property
            lOrderBillID = value
            ChangeObjStatus()
        End Set
    End Property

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

    Public Property CurrOBLStatus() As Integer
        Get
            Return lCurrOBLStatus
        End Get
        Set(ByVal value As Integer)
            If lCurrOBLStatus = value Then Exit Property
            lCurrOBLStatus = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property CurrCBLStatus() As Integer
        Get
            Return lCurrCBLStatus
        End Get
        Set(ByVal value As Integer)
            If lCurrCBLStatus = value Then Exit Property
            lCurrCBLStatus = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TraceFromType() As Integer
        Get
            Return lTraceFromType
        End Get
        Set(ByVal value As Integer)
            If lTraceFromType = value Then Exit Property
            lTraceFromType = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TraceAddress() As String
        Get
            Return strTraceAddress
        End Get
        Set(ByVal value As String)
            ' VB string equality treats Nothing and "" as equal, so assigning Nothing while the
            ' address is "" exits here and the field stays "".
            If strTraceAddress = value Then Exit Property
            strTraceAddress = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TraceNote() As String
        Get
            Return strTraceNote
        End Get
        Set(ByVal value As String)
            If strTraceNote = value Then Exit Property
            strTraceNote = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TrcLongitude() As Decimal
        Get
            Return cTrcLongitude
        End Get
        Set(ByVal value As Decimal)
            ' Decimal equality ignores trailing zeros, so setting 12.50 while 12.5 is held exits
            ' here and marks nothing.
            If cTrcLongitude = value Then Exit Property
            cTrcLongitude = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TrcLatitude() As Decimal
        Get
            Return cTrcLatitude
        End Get
        Set(ByVal value As Decimal)
            If cTrcLatitude = value Then Exit Property
            cTrcLatitude = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TraceVisType() As Integer
        Get
            Return lTraceVisType
        End Get
        Set(ByVal value As Integer)
            If lTraceVisType = value Then Exit Property
            lTraceVisType = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property ShowDate() As Date
        Get
            Return dtShowDate
        End Get
        Set(ByVal value As Date)
            ' Dates compare down to the time part, so the same day with a different time counts as
            ' a change.
            If dtShowDate = value Then Exit Property
            dtShowDate = value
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

    Public Property MakingWX() As String
        Get
            Return strMakingWX
        End Get
        Set(ByVal value As String)
            If strMakingWX = value Then Exit Property
            strMakingWX = value
            ChangeObjStatus()
        End Set
    End Property

    ''' <summary>
    ''' Loads the row of lKey; the default -1 reloads the key held. A negative key returns False and
    ''' keeps the contents; a missing row or a read error clears the object and returns False.
    ''' </summary>
    Public Function LoadFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        ' With the default -1 the held key is used. A fresh or cleared object holds -1, so
        ' LoadFromDB() returns False at the next line without calling DB_LoadRow, while
        ' LoadFromDB(7) reads row 7.
        If lKey < 0 Then lKey = lTrkTraceID
        If lKey < 0 Then Return False
        Try
            Dim rs As ADODB.Recordset = DB_LoadRow("TrkTrace", "TrkTraceID", lKey)
            ' Both statements after Then belong to the single-line If, so ClearData and Return
            ' False run only when DB_LoadRow gives Nothing.
            If rs Is Nothing Then ClearData() : Return False
            ' Fields are written directly and not through the setters, so the load triggers no
            ' ChangeObjStatus calls; the status is set once, after the last field.
            lTrkTraceID = G_objService.SB_MyVal(rs.Fields("TrkTraceID").Value)
            lOrderBillID = G_objService.SB_MyVal(rs.Fields("OrderBillID").Value)
            lTrkCarBillID = G_objService.SB_MyVal(rs.Fields("TrkCarBillID").Value)
            lCurrOBLStatus = G_objService.SB_MyVal(rs.Fields("CurrOBLStatus").Value)
            lCurrCBLStatus = G_objService.SB_MyVal(rs.Fields("CurrCBLStatus").Value)
            lTraceFromType = G_objService.SB_MyVal(rs.Fields("TraceFromType").Value)
            strTraceAddress = G_objService.SB_MyTrim(rs.Fields("TraceAddress").Value)
            strTraceNote = G_objService.SB_MyTrim(rs.Fields("TraceNote").Value)
            cTrcLongitude = G_objService.SB_MyVal(rs.Fields("TrcLongitude").Value)
            cTrcLatitude = G_objService.SB_MyVal(rs.Fields("TrcLatitude").Value)
            lTraceVisType = G_objService.SB_MyVal(rs.Fields("TraceVisType").Value)
            dtShowDate = G_objService.DB_MyDate(rs.Fields("ShowDate").Value)
            dtMakingDate = G_objService.DB_MyDate(rs.Fields("MakingDate").Value)
            strMakingPersonNo = G_objService.SB_MyTrim(rs.Fields("MakingPersonNo").Value)
            strMakingWX = G_objService.SB_MyTrim(rs.Fields("MakingWX").Value)
            ' Reached only when every field was read without an exception. A throw partway hands
            ' control to the Catch, which clears the half-filled fields instead of leaving them
            ' marked CLEAN.
            ObjStatus = SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
            Return True
        Catch ex As Exception
            ClearData()
            ' Appends rather than replaces, so text from earlier failed calls stays in
            ' ErrorMessage ahead of this message.
            ErrorMessage = ErrorMessage & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>Inserts a NEW object (its key is then set), updates a DIRTY one, skips a CLEAN one.</summary>
    Public Function SaveToDB() As Boolean
        ' The two arrays pair by position, 14 entries each: column i receives value i. The key
        ' goes in separately as the third argument and is not among the columns. A new field needs
        ' its name and value here at the same index, plus a read in LoadFromDB and a default in
        ' ClearData.
        Return DB_SaveRow("TrkTrace", "TrkTraceID", lTrkTraceID,
            New String() {"OrderBillID", "TrkCarBillID", "CurrOBLStatus", "CurrCBLStatus", "TraceFromType", "TraceAddress", "TraceNote", "TrcLongitude", "TrcLatitude", "TraceVisType", "ShowDate", "MakingDate", "MakingPersonNo", "MakingWX"},
            New Object() {lOrderBillID, lTrkCarBillID, lCurrOBLStatus, lCurrCBLStatus, lTraceFromType, strTraceAddress, strTraceNote, cTrcLongitude, cTrcLatitude, lTraceVisType, dtShowDate, dtMakingDate, strMakingPersonNo, strMakingWX})
    End Function

    ''' <summary>Deletes the row of lKey (default: the key held), then clears the object.</summary>
    Public Function Delete(Optional ByVal lKey As Integer = -1) As Boolean
        ' A fresh object holds -1, so Delete() with no argument then passes -1 on to DB_DeleteRow.
        If lKey < 0 Then lKey = lTrkTraceID
        ' When DB_DeleteRow reports failure, the object keeps its contents and status.
        If Not DB_DeleteRow("TrkTrace", "TrkTraceID", lKey) Then Return False
        ' This runs for whichever key was deleted. Delete(9) on an object holding row 4 also
        ' empties this object.
        ClearData()
        Return True
    End Function

    ''' <summary>NEW, keys -1, dates 1900-01-01, strings "", numbers 0.</summary>
    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        ' LoadFromDB and Delete read a negative key as "no key held", so after a clear
        ' LoadFromDB() returns False without a database call.
        lTrkTraceID = -1
        lOrderBillID = -1
        lTrkCarBillID = -1
        lCurrOBLStatus = 0
        lCurrCBLStatus = 0
        lTraceFromType = 0
        strTraceAddress = ""
        strTraceNote = ""
        cTrcLongitude = 0
        cTrcLatitude = 0
        lTraceVisType = 0
        ' Both dates start at 1900-01-01, not at the Date default. A trace saved without setting
        ' them passes that value to DB_SaveRow.
        dtShowDate = CDate("1900-01-01")
        dtMakingDate = CDate("1900-01-01")
        strMakingPersonNo = ""
        strMakingWX = ""
    End Sub

    ''' <summary>
    ''' Copies the fields that the project's TrkTrace.MakeCopy copies; keys and links of oDest stay.
    ''' </summary>
    Public Sub MakeCopy(ByVal oSource As TrkTrace, ByVal oDest As TrkTrace)
        ' Copying goes through oDest's setters, so its ChangeObjStatus runs only for fields that
        ' differ. Copying onto an identical trace leaves its status as it was. OrderBillID,
        ' TrkCarBillID, CurrOBLStatus, CurrCBLStatus and ShowDate are not copied either. The
        ' instance MakeCopy is called on takes no part; both ends come from the arguments.
        oDest.TraceFromType = oSource.TraceFromType
        oDest.TraceNote = oSource.TraceNote
        oDest.TrcLongitude = oSource.TrcLongitude
        oDest.TrcLatitude = oSource.TrcLatitude
        oDest.TraceAddress = oSource.TraceAddress
        oDest.MakingDate = oSource.MakingDate
        oDest.MakingPersonNo = oSource.MakingPersonNo
        oDest.MakingWX = oSource.MakingWX
        oDest.TraceVisType = oSource.TraceVisType
    End Sub
End Class
