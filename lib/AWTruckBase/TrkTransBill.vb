Imports Fennoza.AWSysBase

''' <summary>
''' The part of an order that rides on one car bill, with its status and totals.
''' One row of TrkTransBill (key TrkTransBillID), by the pattern of the project's TrkDriver: setters mark a loaded
''' object DIRTY, SaveToDB inserts NEW, updates DIRTY and writes nothing for CLEAN.
''' </summary>
Public Class TrkTransBill
    Inherits SysBaseCargo

    ''' <summary>
    ''' Holds one TrkTransBill row: links to an order and a car bill, a type, site and flow numbers,
    ''' a status, and quantity, weight and volume totals. Changes made through the setters pass a
    ''' compare guard before ChangeObjStatus. LoadFromDB and ClearData fill the fields directly and
    ''' set the status at the end. Unlike TrkTrace, the key is exposed as a property, so a caller
    ''' can point the object at a row and then call LoadFromDB() with no argument. SaveToDB and
    ''' Delete take the key from the field and leave the row work to inherited helpers.
    ''' </summary>
    Private lTrkTransBillID As Integer
    Private lOrderBillID As Integer
    Private lTrkCarBillID As Integer
    Private lTransBillType As Integer
    Private strTransSiteNo As String
    Private strTransBillFlowNo As String
    Private lTransBillStatus As Integer
    Private cTransBillQty As Decimal
    Private cTransBillWT As Decimal
    Private cTransBillVol As Decimal
    Private dtMakingDate As Date
    Private strMakingPersonNo As String

    ''' <summary>A new object is NEW with every key at -1.</summary>
    Public Sub New()
        ' ClearData gives the key -1, so LoadFromDB() on a fresh object returns False until a key
        ' is assigned or passed in.
        ClearData()
    End Sub

    ''' <summary>The key: setting it does not mark the object dirty.</summary>
    Public Property TrkTransBillID() As Integer
        Get
            Return lTrkTransBillID
        End Get
        Set(ByVal value As Integer)
            ' No guard and no ChangeObjStatus here. For example, TrkTransBillID = 12 followed by
            ' LoadFromDB() reads row 12, because LoadFromDB falls back to this field. Assigning a
            ' key after a load changes which row SaveToDB and Delete address, while the status
            ' stays what the load set.
            lTrkTransBillID = value
        End Set
    End Property

    Public Property OrderBillID() As Integer
        Get
            Return lOrderBillID
        End Get
        Set(ByVal value As Integer)
            ' An equal value exits before ChangeObjStatus, so reassigning loaded values leaves the
            ' status alone; the remaining setters work the same way.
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

    Public Property TransBillType() As Integer
        Get
            Return lTransBillType
        End Get
        Set(ByVal value As Integer)
            If lTransBillType = value Then Exit Property
            lTransBillType = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TransSiteNo() As String
        Get
            Return strTransSiteNo
        End Get
        Set(ByVal value As String)
            ' Nothing and "" compare equal under VB string equality, so assigning Nothing to an
            ' empty site number exits here without a change.
            If strTransSiteNo = value Then Exit Property
            strTransSiteNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TransBillFlowNo() As String
        Get
            Return strTransBillFlowNo
        End Get
        Set(ByVal value As String)
            If strTransBillFlowNo = value Then Exit Property
            strTransBillFlowNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TransBillStatus() As Integer
        Get
            Return lTransBillStatus
        End Get
        Set(ByVal value As Integer)
            ' The status is a plain integer. Any value is stored as given, with no range or
            ' transition check in this class.
            If lTransBillStatus = value Then Exit Property
            lTransBillStatus = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TransBillQty() As Decimal
        Get
            Return cTransBillQty
        End Get
        Set(ByVal value As Decimal)
            ' The three totals are set independently; nothing here keeps quantity, weight and
            ' volume consistent with each other or with the items.
            If cTransBillQty = value Then Exit Property
            cTransBillQty = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TransBillWT() As Decimal
        Get
            Return cTransBillWT
        End Get
        Set(ByVal value As Decimal)
            If cTransBillWT = value Then Exit Property
            cTransBillWT = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TransBillVol() As Decimal
        Get
            Return cTransBillVol
        End Get
        Set(ByVal value As Decimal)
            If cTransBillVol = value Then Exit Property
            cTransBillVol = value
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
        ' Same fallback as TrkTrace: LoadFromDB() uses the held key, and a held -1 returns False
        ' at the next line without reading anything.
        If lKey < 0 Then lKey = lTrkTransBillID
        If lKey < 0 Then Return False
        Try
            Dim rs As ADODB.Recordset = DB_LoadRow("TrkTransBill", "TrkTransBillID", lKey)
            ' The single-line If covers both statements, so the object is cleared and False
            ' returned only when DB_LoadRow gives Nothing.
            If rs Is Nothing Then ClearData() : Return False
            ' Direct field writes bypass the setters, so no ChangeObjStatus calls happen during
            ' the load.
            lTrkTransBillID = G_objService.SB_MyVal(rs.Fields("TrkTransBillID").Value)
            lOrderBillID = G_objService.SB_MyVal(rs.Fields("OrderBillID").Value)
            lTrkCarBillID = G_objService.SB_MyVal(rs.Fields("TrkCarBillID").Value)
            lTransBillType = G_objService.SB_MyVal(rs.Fields("TransBillType").Value)
            strTransSiteNo = G_objService.SB_MyTrim(rs.Fields("TransSiteNo").Value)
            strTransBillFlowNo = G_objService.SB_MyTrim(rs.Fields("TransBillFlowNo").Value)
            lTransBillStatus = G_objService.SB_MyVal(rs.Fields("TransBillStatus").Value)
            cTransBillQty = G_objService.SB_MyVal(rs.Fields("TransBillQty").Value)
            cTransBillWT = G_objService.SB_MyVal(rs.Fields("TransBillWT").Value)
            cTransBillVol = G_objService.SB_MyVal(rs.Fields("TransBillVol").Value)
            dtMakingDate = G_objService.DB_MyDate(rs.Fields("MakingDate").Value)
            strMakingPersonNo = G_objService.SB_MyTrim(rs.Fields("MakingPersonNo").Value)
            ' Set only after all twelve fields were read. An exception before this point lands in
            ' the Catch, which clears the partial data.
            ObjStatus = SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
            Return True
        Catch ex As Exception
            ClearData()
            ' ErrorMessage accumulates: this text is added after whatever earlier failures left
            ' there.
            ErrorMessage = ErrorMessage & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>Inserts a NEW object (its key is then set), updates a DIRTY one, skips a CLEAN one.</summary>
    Public Function SaveToDB() As Boolean
        ' Column names and values match by index, 11 of each. The key is passed apart from them.
        ' Adding a field means a name and value here at the same index, a read in LoadFromDB and a
        ' default in ClearData.
        Return DB_SaveRow("TrkTransBill", "TrkTransBillID", lTrkTransBillID,
            New String() {"OrderBillID", "TrkCarBillID", "TransBillType", "TransSiteNo", "TransBillFlowNo", "TransBillStatus", "TransBillQty", "TransBillWT", "TransBillVol", "MakingDate", "MakingPersonNo"},
            New Object() {lOrderBillID, lTrkCarBillID, lTransBillType, strTransSiteNo, strTransBillFlowNo, lTransBillStatus, cTransBillQty, cTransBillWT, cTransBillVol, dtMakingDate, strMakingPersonNo})
    End Function

    ''' <summary>Deletes the row of lKey (default: the key held), then clears the object.</summary>
    Public Function Delete(Optional ByVal lKey As Integer = -1) As Boolean
        ' With no argument the held key is used, which is -1 on an object never loaded.
        If lKey < 0 Then lKey = lTrkTransBillID
        ' On a failed delete the object is left untouched.
        If Not DB_DeleteRow("TrkTransBill", "TrkTransBillID", lKey) Then Return False
        ' The object is cleared even when the deleted key was passed in and differs from the one
        ' it held.
        ClearData()
        Return True
    End Function

    ''' <summary>NEW, keys -1, dates 1900-01-01, strings "", numbers 0.</summary>
    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        ' A negative key is what LoadFromDB and Delete treat as "none held", so a cleared object
        ' will not reload by itself.
        lTrkTransBillID = -1
        lOrderBillID = -1
        lTrkCarBillID = -1
        lTransBillType = 0
        strTransSiteNo = ""
        strTransBillFlowNo = ""
        lTransBillStatus = 0
        cTransBillQty = 0
        cTransBillWT = 0
        cTransBillVol = 0
        ' A bill saved without a making date passes 1900-01-01 to DB_SaveRow.
        dtMakingDate = CDate("1900-01-01")
        strMakingPersonNo = ""
    End Sub
End Class
