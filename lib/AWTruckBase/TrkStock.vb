Imports Fennoza.AWSysBase

''' <summary>
''' A stock slot of an order at a site, with its in and out totals.
''' One row of TrkStock (key TrkStockID), by the pattern of the project's TrkDriver: setters mark a loaded
''' object DIRTY, SaveToDB inserts NEW, updates DIRTY and writes nothing for CLEAN.
''' </summary>
Public Class TrkStock
    Inherits SysBaseCargo

    ''' <summary>
    ''' Row key: -1 until a load or an insert fills it. LoadFromDB and Delete fall back to it when
    ''' called without a key, and SaveToDB passes it to DB_SaveRow apart from the column list.
    ''' </summary>
    Private lTrkStockID As Integer
    Private lOrderBillID As Integer
    ''' <summary>
    ''' Unlike the id fields, ClearData resets the site index and site type to 0, not -1, so a
    ''' cleared object looks the same as one loaded with 0 in these columns.
    ''' </summary>
    Private lStockSiteIdx As Integer
    Private strStockSiteNo As String
    Private lStockSiteType As Integer
    Private strStockCompanyNo As String
    Private strStockFlowNo As String
    ''' <summary>
    ''' Dates start at 1900-01-01 after ClearData. The setters compare the full Date value, so
    ''' assigning the same day with a different time of day counts as a change.
    ''' </summary>
    Private dtStockInDate As Date
    Private cStockInQty As Decimal
    Private cStockOutQty As Decimal
    Private dtMakingDate As Date
    Private strMakingPersonNo As String

    ''' <summary>A new object is NEW with every key at -1.</summary>
    Public Sub New()
        ClearData()
    End Sub

    ''' <summary>The key: setting it does not mark the object dirty.</summary>
    Public Property TrkStockID() As Integer
        Get
            Return lTrkStockID
        End Get
        Set(ByVal value As Integer)
            ' No ChangeObjStatus here, so the status stays as it was; whether SaveToDB inserts or
            ' updates follows ObjStatus, not this value.
            lTrkStockID = value
        End Set
    End Property

    Public Property OrderBillID() As Integer
        Get
            Return lOrderBillID
        End Get
        Set(ByVal value As Integer)
            ' Equal values exit early, so writing back what was loaded keeps a CLEAN object CLEAN:
            ' with OrderBillID 42 loaded, setting 42 again leaves SaveToDB with nothing to write.
            ' On a fresh object, setting -1 likewise changes nothing.
            If lOrderBillID = value Then Exit Property
            lOrderBillID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property StockSiteIdx() As Integer
        Get
            Return lStockSiteIdx
        End Get
        Set(ByVal value As Integer)
            If lStockSiteIdx = value Then Exit Property
            lStockSiteIdx = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property StockSiteNo() As String
        Get
            Return strStockSiteNo
        End Get
        Set(ByVal value As String)
            ' VB string equality treats Nothing and "" as equal, so assigning Nothing to a field
            ' holding "" exits here and the field keeps "".
            If strStockSiteNo = value Then Exit Property
            strStockSiteNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property StockSiteType() As Integer
        Get
            Return lStockSiteType
        End Get
        Set(ByVal value As Integer)
            If lStockSiteType = value Then Exit Property
            lStockSiteType = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property StockCompanyNo() As String
        Get
            Return strStockCompanyNo
        End Get
        Set(ByVal value As String)
            If strStockCompanyNo = value Then Exit Property
            strStockCompanyNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property StockFlowNo() As String
        Get
            Return strStockFlowNo
        End Get
        Set(ByVal value As String)
            If strStockFlowNo = value Then Exit Property
            strStockFlowNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property StockInDate() As Date
        Get
            Return dtStockInDate
        End Get
        Set(ByVal value As Date)
            If dtStockInDate = value Then Exit Property
            dtStockInDate = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property StockInQty() As Decimal
        Get
            Return cStockInQty
        End Get
        Set(ByVal value As Decimal)
            ' Decimal equality is by value, so 5 and 5.00 compare equal and do not mark the object
            ' dirty.
            If cStockInQty = value Then Exit Property
            cStockInQty = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property StockOutQty() As Decimal
        Get
            Return cStockOutQty
        End Get
        Set(ByVal value As Decimal)
            If cStockOutQty = value Then Exit Property
            cStockOutQty = value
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
        ' With the default -1 the held key is used. On a fresh object that is also -1, so the call
        ' returns False below without touching the fields or ErrorMessage.
        If lKey < 0 Then lKey = lTrkStockID
        If lKey < 0 Then Return False
        Try
            Dim rs As ADODB.Recordset = DB_LoadRow("TrkStock", "TrkStockID", lKey)
            ' Clearing on a missing row resets the key to -1 and the status to NEW, so a later
            ' SaveToDB inserts a fresh row instead of updating key lKey.
            If rs Is Nothing Then ClearData() : Return False
            ' The fields are written directly, not through the properties, so no ChangeObjStatus
            ' runs mid-load, and the key comes from the row, not from lKey. Columns are read by
            ' name, so a missing column throws into the Catch below.
            lTrkStockID = G_objService.SB_MyVal(rs.Fields("TrkStockID").Value)
            lOrderBillID = G_objService.SB_MyVal(rs.Fields("OrderBillID").Value)
            lStockSiteIdx = G_objService.SB_MyVal(rs.Fields("StockSiteIdx").Value)
            strStockSiteNo = G_objService.SB_MyTrim(rs.Fields("StockSiteNo").Value)
            lStockSiteType = G_objService.SB_MyVal(rs.Fields("StockSiteType").Value)
            strStockCompanyNo = G_objService.SB_MyTrim(rs.Fields("StockCompanyNo").Value)
            strStockFlowNo = G_objService.SB_MyTrim(rs.Fields("StockFlowNo").Value)
            dtStockInDate = G_objService.DB_MyDate(rs.Fields("StockInDate").Value)
            cStockInQty = G_objService.SB_MyVal(rs.Fields("StockInQty").Value)
            cStockOutQty = G_objService.SB_MyVal(rs.Fields("StockOutQty").Value)
            dtMakingDate = G_objService.DB_MyDate(rs.Fields("MakingDate").Value)
            strMakingPersonNo = G_objService.SB_MyTrim(rs.Fields("MakingPersonNo").Value)
            ' CLEAN is set only after every column has been read; a read that throws leaves
            ' through the Catch, which clears the object instead.
            ObjStatus = SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
            Return True
        Catch ex As Exception
            ClearData()
            ' The message is appended, not assigned, so text from earlier failures stays in
            ' ErrorMessage until a caller resets it.
            ErrorMessage = ErrorMessage & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>Inserts a NEW object (its key is then set), updates a DIRTY one, skips a CLEAN one.</summary>
    Public Function SaveToDB() As Boolean
        ' The name and value arrays are matched by position, eleven each, with the key passed
        ' apart from them. A new column must go in both arrays at the same index, or values land
        ' in the wrong columns.
        Return DB_SaveRow("TrkStock", "TrkStockID", lTrkStockID,
            New String() {"OrderBillID", "StockSiteIdx", "StockSiteNo", "StockSiteType", "StockCompanyNo", "StockFlowNo", "StockInDate", "StockInQty", "StockOutQty", "MakingDate", "MakingPersonNo"},
            New Object() {lOrderBillID, lStockSiteIdx, strStockSiteNo, lStockSiteType, strStockCompanyNo, strStockFlowNo, dtStockInDate, cStockInQty, cStockOutQty, dtMakingDate, strMakingPersonNo})
    End Function

    ''' <summary>Deletes the row of lKey (default: the key held), then clears the object.</summary>
    Public Function Delete(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lTrkStockID
        If Not DB_DeleteRow("TrkStock", "TrkStockID", lKey) Then Return False
        ' Clearing afterwards sets NEW and key -1, so a SaveToDB on this object after a delete
        ' inserts a new row rather than updating the removed one.
        ClearData()
        Return True
    End Function

    ''' <summary>NEW, keys -1, dates 1900-01-01, strings "", numbers 0.</summary>
    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lTrkStockID = -1
        lOrderBillID = -1
        lStockSiteIdx = 0
        strStockSiteNo = ""
        lStockSiteType = 0
        strStockCompanyNo = ""
        strStockFlowNo = ""
        dtStockInDate = CDate("1900-01-01")
        cStockInQty = 0
        cStockOutQty = 0
        dtMakingDate = CDate("1900-01-01")
        strMakingPersonNo = ""
    End Sub
End Class
