Imports Fennoza.AWSysBase

''' <summary>
''' One cargo item of a trans bill: loaded, arrived and bad amounts.
''' One row of TrkTransItem (key TrkTransItemID), by the pattern of the project's TrkDriver: setters mark a loaded
''' object DIRTY, SaveToDB inserts NEW, updates DIRTY and writes nothing for CLEAN.
''' </summary>
Public Class TrkTransItem
    Inherits SysBaseCargo

    ''' <summary>
    ''' Holds one TrkTransItem row, linking a trans bill to a cargo item and carrying three sets of
    ''' quantity, weight and volume: as loaded, as arrived and as bad. The setters skip unchanged
    ''' values before calling ChangeObjStatus. LoadFromDB and ClearData write the fields directly
    ''' and then set CLEAN or NEW. The key has its own property that bypasses the guard, so
    ''' assigning it and then calling LoadFromDB() reads that row. Nothing here ties the arrived or
    ''' bad amounts to the loaded ones; each is stored as given.
    ''' </summary>
    Private lTrkTransItemID As Integer
    Private lTrkTransBillID As Integer
    Private lTrkCargoItemID As Integer
    Private cTransItemQty As Decimal
    Private cTransItemWT As Decimal
    Private cTransItemVol As Decimal
    Private cTransArriQty As Decimal
    Private cTransArriWT As Decimal
    Private cTransArriVol As Decimal
    Private cTransItemBadQty As Decimal
    Private cTransItemBadWT As Decimal
    Private cTransItemBadVol As Decimal
    Private dtMakingDate As Date
    Private strMakingPersonNo As String

    ''' <summary>A new object is NEW with every key at -1.</summary>
    Public Sub New()
        ' The cleared state puts every key and link at -1 and every amount at 0, so a new item
        ' reads as empty until loaded or filled.
        ClearData()
    End Sub

    ''' <summary>The key: setting it does not mark the object dirty.</summary>
    Public Property TrkTransItemID() As Integer
        Get
            Return lTrkTransItemID
        End Get
        Set(ByVal value As Integer)
            ' Sets the field only. For example, TrkTransItemID = 30 then LoadFromDB() reads row
            ' 30, since LoadFromDB falls back to this field when given no key.
            lTrkTransItemID = value
        End Set
    End Property

    Public Property TrkTransBillID() As Integer
        Get
            Return lTrkTransBillID
        End Get
        Set(ByVal value As Integer)
            ' A value equal to the held one exits before ChangeObjStatus; every setter below uses
            ' the same guard.
            If lTrkTransBillID = value Then Exit Property
            lTrkTransBillID = value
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

    Public Property TransItemQty() As Decimal
        Get
            Return cTransItemQty
        End Get
        Set(ByVal value As Decimal)
            ' Decimal equality ignores scale, so 3.0 against a held 3 exits here and marks
            ' nothing.
            If cTransItemQty = value Then Exit Property
            cTransItemQty = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TransItemWT() As Decimal
        Get
            Return cTransItemWT
        End Get
        Set(ByVal value As Decimal)
            If cTransItemWT = value Then Exit Property
            cTransItemWT = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TransItemVol() As Decimal
        Get
            Return cTransItemVol
        End Get
        Set(ByVal value As Decimal)
            If cTransItemVol = value Then Exit Property
            cTransItemVol = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TransArriQty() As Decimal
        Get
            Return cTransArriQty
        End Get
        Set(ByVal value As Decimal)
            ' Arrived amounts are not checked against the loaded ones. An arrived quantity of 12
            ' against a loaded 10 is stored as is.
            If cTransArriQty = value Then Exit Property
            cTransArriQty = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TransArriWT() As Decimal
        Get
            Return cTransArriWT
        End Get
        Set(ByVal value As Decimal)
            If cTransArriWT = value Then Exit Property
            cTransArriWT = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TransArriVol() As Decimal
        Get
            Return cTransArriVol
        End Get
        Set(ByVal value As Decimal)
            If cTransArriVol = value Then Exit Property
            cTransArriVol = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TransItemBadQty() As Decimal
        Get
            Return cTransItemBadQty
        End Get
        Set(ByVal value As Decimal)
            ' Bad amounts are kept on their own and are not subtracted from the arrived or loaded
            ' figures anywhere in this class.
            If cTransItemBadQty = value Then Exit Property
            cTransItemBadQty = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TransItemBadWT() As Decimal
        Get
            Return cTransItemBadWT
        End Get
        Set(ByVal value As Decimal)
            If cTransItemBadWT = value Then Exit Property
            cTransItemBadWT = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TransItemBadVol() As Decimal
        Get
            Return cTransItemBadVol
        End Get
        Set(ByVal value As Decimal)
            If cTransItemBadVol = value Then Exit Property
            cTransItemBadVol = value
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
        ' LoadFromDB() falls back to the held key. A held -1 makes the next line return False with
        ' no database call.
        If lKey < 0 Then lKey = lTrkTransItemID
        If lKey < 0 Then Return False
        Try
            Dim rs As ADODB.Recordset = DB_LoadRow("TrkTransItem", "TrkTransItemID", lKey)
            ' Both statements follow Then on one line, so ClearData and the False return happen
            ' together, only when no row comes back.
            If rs Is Nothing Then ClearData() : Return False
            ' Writing fields directly keeps the setters' ChangeObjStatus out of the load; the
            ' status is fixed once at the end.
            lTrkTransItemID = G_objService.SB_MyVal(rs.Fields("TrkTransItemID").Value)
            lTrkTransBillID = G_objService.SB_MyVal(rs.Fields("TrkTransBillID").Value)
            lTrkCargoItemID = G_objService.SB_MyVal(rs.Fields("TrkCargoItemID").Value)
            cTransItemQty = G_objService.SB_MyVal(rs.Fields("TransItemQty").Value)
            cTransItemWT = G_objService.SB_MyVal(rs.Fields("TransItemWT").Value)
            cTransItemVol = G_objService.SB_MyVal(rs.Fields("TransItemVol").Value)
            cTransArriQty = G_objService.SB_MyVal(rs.Fields("TransArriQty").Value)
            cTransArriWT = G_objService.SB_MyVal(rs.Fields("TransArriWT").Value)
            cTransArriVol = G_objService.SB_MyVal(rs.Fields("TransArriVol").Value)
            cTransItemBadQty = G_objService.SB_MyVal(rs.Fields("TransItemBadQty").Value)
            cTransItemBadWT = G_objService.SB_MyVal(rs.Fields("TransItemBadWT").Value)
            cTransItemBadVol = G_objService.SB_MyVal(rs.Fields("TransItemBadVol").Value)
            dtMakingDate = G_objService.DB_MyDate(rs.Fields("MakingDate").Value)
            strMakingPersonNo = G_objService.SB_MyTrim(rs.Fields("MakingPersonNo").Value)
            ' Reached only if all fourteen reads succeed. Otherwise the Catch clears whatever was
            ' partly filled.
            ObjStatus = SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
            Return True
        Catch ex As Exception
            ClearData()
            ' The message is appended, so ErrorMessage can hold text from several failed calls in
            ' a row.
            ErrorMessage = ErrorMessage & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>Inserts a NEW object (its key is then set), updates a DIRTY one, skips a CLEAN one.</summary>
    Public Function SaveToDB() As Boolean
        ' 13 column names paired by index with 13 values, the key given separately. Any field
        ' added to the class needs a matching name and value here, a read in LoadFromDB and a
        ' default in ClearData.
        Return DB_SaveRow("TrkTransItem", "TrkTransItemID", lTrkTransItemID,
            New String() {"TrkTransBillID", "TrkCargoItemID", "TransItemQty", "TransItemWT", "TransItemVol", "TransArriQty", "TransArriWT", "TransArriVol", "TransItemBadQty", "TransItemBadWT", "TransItemBadVol", "MakingDate", "MakingPersonNo"},
            New Object() {lTrkTransBillID, lTrkCargoItemID, cTransItemQty, cTransItemWT, cTransItemVol, cTransArriQty, cTransArriWT, cTransArriVol, cTransItemBadQty, cTransItemBadWT, cTransItemBadVol, dtMakingDate, strMakingPersonNo})
    End Function

    ''' <summary>Deletes the row of lKey (default: the key held), then clears the object.</summary>
    Public Function Delete(Optional ByVal lKey As Integer = -1) As Boolean
        ' With no argument the held key is used; for an item never loaded that is -1.
        If lKey < 0 Then lKey = lTrkTransItemID
        ' A failed delete leaves the fields and status as they were.
        If Not DB_DeleteRow("TrkTransItem", "TrkTransItemID", lKey) Then Return False
        ' The object is cleared for whichever key was deleted, including a key passed in that it
        ' did not hold.
        ClearData()
        Return True
    End Function

    ''' <summary>NEW, keys -1, dates 1900-01-01, strings "", numbers 0.</summary>
    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        ' -1 marks "no key held" for LoadFromDB and Delete; the two links start at -1 as well.
        lTrkTransItemID = -1
        lTrkTransBillID = -1
        lTrkCargoItemID = -1
        ' All nine amounts start at 0, so a saved item whose amounts were never set passes zeros
        ' for each of them.
        cTransItemQty = 0
        cTransItemWT = 0
        cTransItemVol = 0
        cTransArriQty = 0
        cTransArriWT = 0
        cTransArriVol = 0
        cTransItemBadQty = 0
        cTransItemBadWT = 0
        cTransItemBadVol = 0
        ' An item saved without a making date passes 1900-01-01 to DB_SaveRow.
        dtMakingDate = CDate("1900-01-01")
        strMakingPersonNo = ""
    End Sub
End Class
