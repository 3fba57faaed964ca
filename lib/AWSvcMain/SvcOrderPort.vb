''' <summary>The load and destination places of an order: a row of SvcOrderPort.</summary>
Public Class SvcOrderPort
    Inherits AWSysBase.SysBaseCargo

    ''' <summary>
    ''' Holds -1 until a row is loaded or inserted. DB_SaveRow takes it ByRef and stores the key the
    ''' database assigns, and LoadFromDB with no argument reloads it.
    ''' </summary>
    Private lOrderPortID As Integer
    ''' <summary>
    ''' The six place codes are loaded trimmed, and ClearData sets them to "", so a save never
    ''' writes Nothing from a freshly built object.
    ''' </summary>
    Private strLoadProvinceNo As String
    Private strLoadCityNo As String
    Private strLoadAreaNo As String
    Private strDestProvinceNo As String
    Private strDestCityNo As String
    Private strDestAreaNo As String

    ''' <summary>
    ''' Starting from ClearData leaves the object NEW with key -1, so its first SaveToDB inserts a
    ''' row.
    ''' </summary>
    Public Sub New()
        ClearData()
    End Sub

    Public ReadOnly Property OrderPortID() As Integer
        Get
            Return lOrderPortID
        End Get
    End Property

    Public Property LoadProvinceNo() As String
        Get
            Return strLoadProvinceNo
        End Get
        Set(ByVal value As String)
            ' In VB, string = treats Nothing and "" as equal. Assigning an equal value leaves a
            ' CLEAN object CLEAN, so SaveToDB writes nothing. A real change makes ChangeObjStatus
            ' turn CLEAN into DIRTY, while NEW stays NEW. The other five setters follow the same
            ' rule.
            If strLoadProvinceNo = value Then Exit Property
            strLoadProvinceNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property LoadCityNo() As String
        Get
            Return strLoadCityNo
        End Get
        Set(ByVal value As String)
            If strLoadCityNo = value Then Exit Property
            strLoadCityNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property LoadAreaNo() As String
        Get
            Return strLoadAreaNo
        End Get
        Set(ByVal value As String)
            If strLoadAreaNo = value Then Exit Property
            strLoadAreaNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property DestProvinceNo() As String
        Get
            Return strDestProvinceNo
        End Get
        Set(ByVal value As String)
            If strDestProvinceNo = value Then Exit Property
            strDestProvinceNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property DestCityNo() As String
        Get
            Return strDestCityNo
        End Get
        Set(ByVal value As String)
            If strDestCityNo = value Then Exit Property
            strDestCityNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property DestAreaNo() As String
        Get
            Return strDestAreaNo
        End Get
        Set(ByVal value As String)
            If strDestAreaNo = value Then Exit Property
            strDestAreaNo = value
            ChangeObjStatus()
        End Set
    End Property

    ''' <summary>-1 reloads the key held; when no row loads, the object is cleared and False returned.</summary>
    Public Function LoadFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        ' With no argument the held key is used. On a cleared object that key is -1, and
        ' DB_LoadRow returns Nothing for any negative key, so the call clears again and returns
        ' False.
        If lKey < 0 Then lKey = lOrderPortID
        Dim rsTmp As ADODB.Recordset = DB_LoadRow("SvcOrderPort", "OrderPortID", lKey)
        ' A missing row also drops the old key and any unsaved edits, not just the load.
        If rsTmp Is Nothing Then ClearData() : Return False
        lOrderPortID = lKey
        ' SB_MyTrim turns NULL into "" and strips surrounding spaces, so a stored " 110 " loads as
        ' "110".
        strLoadProvinceNo = G_objService.SB_MyTrim(rsTmp.Fields("LoadProvinceNo").Value)
        strLoadCityNo = G_objService.SB_MyTrim(rsTmp.Fields("LoadCityNo").Value)
        strLoadAreaNo = G_objService.SB_MyTrim(rsTmp.Fields("LoadAreaNo").Value)
        strDestProvinceNo = G_objService.SB_MyTrim(rsTmp.Fields("DestProvinceNo").Value)
        strDestCityNo = G_objService.SB_MyTrim(rsTmp.Fields("DestCityNo").Value)
        strDestAreaNo = G_objService.SB_MyTrim(rsTmp.Fields("DestAreaNo").Value)
        ' The fields are written directly rather than through the setters, so nothing marks them
        ' dirty. This line then sets CLEAN so the loaded values do not count as edits.
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
        Return True
    End Function

    ''' <summary>Inserts a NEW row (the key is set), updates a DIRTY one, writes nothing for a CLEAN one.</summary>
    Public Function SaveToDB() As Boolean
        ' Columns and values pair by position: entry i becomes parameter @pi. On an update the key
        ' is appended as @p6, so both arrays must stay the same length and order.
        Return DB_SaveRow("SvcOrderPort", "OrderPortID", lOrderPortID, New String() {"LoadProvinceNo",
            "LoadCityNo", "LoadAreaNo", "DestProvinceNo", "DestCityNo", "DestAreaNo"},
            New Object() {strLoadProvinceNo, strLoadCityNo, strLoadAreaNo, strDestProvinceNo, strDestCityNo,
            strDestAreaNo})
    End Function

    ''' <summary>
    ''' bCopy is not read here. Setting NEW and key -1 makes the next SaveToDB insert a fresh row
    ''' instead of updating the old one.
    ''' </summary>
    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lOrderPortID = -1
        strLoadProvinceNo = ""
        strLoadCityNo = ""
        strLoadAreaNo = ""
        strDestProvinceNo = ""
        strDestCityNo = ""
        strDestAreaNo = ""
    End Sub
End Class
