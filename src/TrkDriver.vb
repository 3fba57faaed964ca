''' <summary>
''' Maps one row of the TrkDriver table to properties with change tracking: the driver's name,
''' mobile, plate, vehicle type, note, location and coordinates, linked to an order bill, a car bill
''' and a trace record. The status is NEW after construction, ClearData or a successful Delete, and
''' CLEAN after a successful load or save. A real change through most setters turns a CLEAN object
''' DIRTY. SaveToDB chooses an INSERT or an UPDATE from that status, using SQL built by GetInsertSQL
''' or GetUpdateSQL. SetService must succeed first, because every database method goes through
''' G_objService.
''' </summary>
Public Class TrkDriver
    Inherits AWSysBase.SysBaseCargo
    ''' <summary>
    ''' Lifecycle state. NEW means the next save inserts a row, CLEAN means there is nothing to
    ''' write, and DIRTY means the next save updates the row by TrkDriverID.
    ''' </summary>
    Private lObjStatus As AWSysBase.SysConst.SysObjStatusConstants
    Private strErrorMsg As String

    ''' <summary>
    ''' Holds -1 when no row is linked. LoadFromDB, CopyFromDB and Delete fall back to this value
    ''' when they are called without a key.
    ''' </summary>
    Private lTrkDriverID As Integer                 '子关联单编号
    Private lOrderBillID As Integer                 '所属城际订单票据标识
    Private lTrkCarBillID As Integer                '所属车级调车单标识
    Private lTrkTraceID As Integer                  '所属跟踪表TrkTrace关联键
    Private dtMakingDate As Date                    '制单日期
    Private strMakingPersonNo As String             '制单人代号
    Private strDriverName As String                 '司机名称
    Private strDriverMobile As String               '司机手机
    Private strDriverCarCode As String              '司机车牌号
    Private strDriverCarTypeNo As String            '司机车型代号
    Private strDriverNote As String                 '司机备注
    Private strMakingWX As String                   '制单微信号
    Private cDriverLongitude As Decimal             '司机实时经度
    Private cDriverLatitude As Decimal              '司机实时纬度
    Private strDriverLocation As String             '司机所在省市区
    Public Sub New()
        Me.SetDefaultNew()
    End Sub
    ''' <summary>
    ''' The server is stored only when it reports a live connection. A disconnected server leaves
    ''' G_objService unchanged and returns False.
    ''' </summary>
    Public Function SetService(ByVal objSvc As AWSysBase.SysServer) As Boolean
        If objSvc.DB_IsConnect Then
            G_objService = objSvc
            SetService = True
        Else
            SetService = False
        End If
    End Function
    ''' <summary>
    ''' The setter assigns directly without calling ChangeObjStatus. Callers can therefore force a
    ''' state, for example NEW so that SaveToDB inserts.
    ''' </summary>
    Public Property ObjStatus() As AWSysBase.SysConst.SysObjStatusConstants
        Get
            ObjStatus = lObjStatus
        End Get
        Set(ByVal value As AWSysBase.SysConst.SysObjStatusConstants)
            If lObjStatus = value Then Exit Property
            lObjStatus = value
        End Set
    End Property
    Public Property ErrorMessage() As String
        Get
            ErrorMessage = strErrorMsg
        End Get
        Set(ByVal Value As String)
            strErrorMsg = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting the key does not mark the object dirty. It only changes the row that GetUpdateSQL
    ''' targets and the default key used by LoadFromDB, CopyFromDB and Delete.
    ''' </summary>
    Public Property TrkDriverID() As Integer
        Get
            TrkDriverID = lTrkDriverID
        End Get
        Set(ByVal value As Integer)
            lTrkDriverID = value
        End Set
    End Property

    Public Property OrderBillID() As Integer
        Get
            OrderBillID = lOrderBillID
        End Get
        Set(ByVal value As Integer)
            ' An equal value exits early, so assigning an unchanged value leaves a CLEAN object
            ' CLEAN. Only a real change reaches ChangeObjStatus, and every setter below follows
            ' the same pattern.
            If lOrderBillID = value Then Exit Property
            lOrderBillID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TrkCarBillID() As Integer
        Get
            TrkCarBillID = lTrkCarBillID
        End Get
        Set(ByVal value As Integer)
            If lTrkCarBillID = value Then Exit Property
            lTrkCarBillID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TrkTraceID() As Integer
        Get
            TrkTraceID = lTrkTraceID
        End Get
        Set(ByVal value As Integer)
            If lTrkTraceID = value Then Exit Property
            lTrkTraceID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property MakingDate() As Date
        Get
            MakingDate = dtMakingDate
        End Get
        Set(ByVal value As Date)
            ' Dates are compared exactly, so a value that differs only by seconds still counts as
            ' a change.
            If dtMakingDate = value Then Exit Property
            dtMakingDate = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property MakingPersonNo() As String
        Get
            MakingPersonNo = strMakingPersonNo
        End Get
        Set(ByVal value As String)
            ' VB string equality treats Nothing and an empty string as equal, so assigning Nothing
            ' to an empty field is not a change. The same holds for the other string setters.
            If strMakingPersonNo = value Then Exit Property
            strMakingPersonNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property DriverName() As String
        Get
            DriverName = strDriverName
        End Get
        Set(ByVal value As String)
            If strDriverName = value Then Exit Property
            strDriverName = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property DriverMobile() As String
        Get
            DriverMobile = strDriverMobile
        End Get
        Set(ByVal value As String)
            If strDriverMobile = value Then Exit Property
            strDriverMobile = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property DriverCarCode() As String
        Get
            DriverCarCode = strDriverCarCode
        End Get
        Set(ByVal value As String)
            If strDriverCarCode = value Then Exit Property
            strDriverCarCode = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property DriverCarTypeNo() As String
        Get
            DriverCarTypeNo = strDriverCarTypeNo
        End Get
        Set(ByVal value As String)
            If strDriverCarTypeNo = value Then Exit Property
            strDriverCarTypeNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property DriverNote() As String
        Get
            DriverNote = strDriverNote
        End Get
        Set(ByVal value As String)
            If strDriverNote = value Then Exit Property
            strDriverNote = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property MakingWX() As String
        Get
            MakingWX = strMakingWX
        End Get
        Set(ByVal value As String)
            If strMakingWX = value Then Exit Property
            strMakingWX = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property DriverLongitude() As Decimal
        Get
            DriverLongitude = cDriverLongitude
        End Get
        Set(ByVal value As Decimal)
            If cDriverLongitude = value Then Exit Property
            cDriverLongitude = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property DriverLatitude() As Decimal
        Get
            DriverLatitude = cDriverLatitude
        End Get
        Set(ByVal value As Decimal)
            If cDriverLatitude = value Then Exit Property
            cDriverLatitude = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property DriverLocation() As String
        Get
            DriverLocation = strDriverLocation
        End Get
        Set(ByVal value As String)
            If strDriverLocation = value Then Exit Property
            strDriverLocation = value
            ChangeObjStatus()
        End Set
    End Property

    ''' <summary>
    ''' Without a key it reloads the current TrkDriverID, and if both are negative it returns False
    ''' with data and error text untouched. On success the status becomes CLEAN. Any failure,
    ''' including a missing row, clears all fields back to NEW and appends error text.
    ''' </summary>
    Public Function LoadFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        On Error GoTo L1

        If lKey < 0 Then lKey = lTrkDriverID
        If lKey < 0 Then LoadFromDB = False : Exit Function

        LoadFromDB = False

        If G_objService.DB_IsConnect Then
            ' The key is stored only after the row has been read successfully.
            If LoadDataFromDB(lKey) Then lTrkDriverID = lKey : LoadFromDB = True Else GoTo L1
        Else
            ErrorMessage = "没有数据库联结!"
            GoTo L1
        End If
        ' Reached only on success, because every failure path jumps past this line to the cleanup.
        lObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
        Exit Function
L1:
        Call ClearData()
        ErrorMessage = ErrorMessage & ErrorToString()
        LoadFromDB = False
    End Function
    '复制一份自己内容
    Public Function CopyFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lTrkDriverID
        If lKey < 0 Then CopyFromDB = False : Exit Function
        If lKey = lTrkDriverID And lObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN Then
            lObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
            CopyFromDB = True : Exit Function
        End If
        If LoadFromDB(lKey) Then
            lTrkDriverID = -1
            lObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
            CopyFromDB = True
        Else
            CopyFromDB = False
        End If
    End Function

    ''' <summary>
    ''' The action depends on the status. NEW inserts and takes the returned identity as
    ''' TrkDriverID, DIRTY runs an UPDATE by TrkDriverID, and CLEAN does nothing and returns True.
    ''' Any other status, such as RESERVED1, is an error. Every successful path leaves the object
    ''' CLEAN, and a failure keeps the status and appends to the message.
    ''' </summary>
    Public Function SaveToDB() As Boolean
        On Error GoTo L1
        If G_objService.DB_IsConnect Then
            Dim strSQL As String
            Select Case lObjStatus
                Case AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
                    strSQL = GetInsertSQL()
                    ' A returned ID of 0 or less is treated as a failed insert. lTrkDriverID keeps
                    ' that returned value, and the status stays NEW.
                    lTrkDriverID = G_objService.DB_GetInsertID(strSQL, False)
                    If lTrkDriverID > 0 Then lObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN : SaveToDB = True Else strErrorMsg = "新增数据错误!" : GoTo L1
                Case AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_DIRTY
                    strSQL = GetUpdateSQL()
                    If G_objService.DB_ExecUpdateSQL(strSQL, False) = True Then lObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN : SaveToDB = True Else strErrorMsg = "更新数据错误!" : GoTo L1
                Case AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
                    SaveToDB = True
                Case Else
                    strErrorMsg = "当前对象状态错误!"
                    GoTo L1
            End Select
        Else
            strErrorMsg = "没有数据库联结!"
            GoTo L1
        End If
        Exit Function
L1:
        strErrorMsg = strErrorMsg & ErrorToString()
        SaveToDB = False
    End Function

    ''' <summary>
    ''' Deletes by the given key, or by the current TrkDriverID when none is given. After a
    ''' successful delete the object is cleared to NEW with ID -1, even if the deleted key was a
    ''' different row. On failure the fields are kept and error text is appended.
    ''' </summary>
    Public Function Delete(Optional ByVal lKey As Integer = -1) As Boolean
        On Error GoTo L1

        If lKey < 0 Then lKey = lTrkDriverID
        If lKey < 0 Then Delete = False : strErrorMsg = "请输入编号!" : Exit Function

        Delete = False

        If G_objService.DB_IsConnect Then
            Dim strSQL As String
            strSQL = "Delete From TrkDriver Where TrkDriverID= " & lKey
            If G_objService.DB_ExecUpdateSQL(strSQL, False) = True Then lObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW : Delete = True Else strErrorMsg = "删除数据错误!" : GoTo L1
            Delete = True
        Else
            ErrorMessage = "没有数据库联结!"
            GoTo L1
        End If
        Call ClearData()
        Exit Function
L1:
        ErrorMessage = ErrorMessage & ErrorToString()
        Delete = False
    End Function
    ''' <summary>
    ''' Reads the first matching row. An empty result returns False without error text, and
    ''' LoadFromDB then clears the object. Fields are overwritten one by one, so an error midway
    ''' leaves some fields replaced; the False result makes LoadFromDB clear them all.
    ''' </summary>
    Private Function LoadDataFromDB(ByVal lKey As Integer) As Boolean
        On Error GoTo L0
        Dim strSQL As String
        Dim rsTmp As ADODB.Recordset

        ' The key is an Integer, so its text form is what gets concatenated into the statement.
        strSQL = "Select * From TrkDriver Where TrkDriverID = " & lKey

        rsTmp = G_objService.DB_ExecSelectSQL(strSQL, False)

        If rsTmp.EOF Then LoadDataFromDB = False : Exit Function

        LoadDataFromDB = True
        lTrkDriverID = G_objService.SB_MyVal(rsTmp.Fields("TrkDriverID").Value)
        lOrderBillID = G_objService.SB_MyVal(rsTmp.Fields("OrderBillID").Value)
        lTrkCarBillID = G_objService.SB_MyVal(rsTmp.Fields("TrkCarBillID").Value)
        lTrkTraceID = G_objService.SB_MyVal(rsTmp.Fields("TrkTraceID").Value)
        dtMakingDate = G_objService.DB_MyDate(rsTmp.Fields("MakingDate").Value)
        strMakingPersonNo = G_objService.SB_MyTrim(rsTmp.Fields("MakingPersonNo").Value)
        strDriverName = G_objService.SB_MyTrim(rsTmp.Fields("DriverName").Value)
        strDriverMobile = G_objService.SB_MyTrim(rsTmp.Fields("DriverMobile").Value)
        strDriverCarCode = G_objService.SB_MyTrim(rsTmp.Fields("DriverCarCode").Value)
        strDriverCarTypeNo = G_objService.SB_MyTrim(rsTmp.Fields("DriverCarTypeNo").Value)
        strDriverNote = G_objService.SB_MyTrim(rsTmp.Fields("DriverNote").Value)
        strMakingWX = G_objService.SB_MyTrim(rsTmp.Fields("MakingWX").Value)
        cDriverLongitude = G_objService.SB_MyVal(rsTmp.Fields("DriverLongitude").Value)
        cDriverLatitude = G_objService.SB_MyVal(rsTmp.Fields("DriverLatitude").Value)
        strDriverLocation = G_objService.SB_MyTrim(rsTmp.Fields("DriverLocation").Value)
        Exit Function
L0:
        strErrorMsg = strErrorMsg & ErrorToString()
        LoadDataFromDB = False
    End Function

    ''' <summary>
    ''' Builds an UPDATE of every column except the key and targets lTrkDriverID. Strings pass
    ''' through SB_FormatSQLString inside single quotes, and numbers are concatenated as they are.
    ''' For example, ID 7 with TrkCarBillID 12 gives "Update TrkDriver Set
    ''' OrderBillID=...,TrkCarBillID=12,... Where TrkDriverID=7".
    ''' </summary>
    Friend Function GetUpdateSQL() As String
        Dim strSQL As String
        strSQL = "Update TrkDriver Set "
        strSQL = strSQL & "OrderBillID=" & lOrderBillID & ","
        strSQL = strSQL & "TrkCarBillID=" & lTrkCarBillID & ","
        strSQL = strSQL & "TrkTraceID=" & lTrkTraceID & ","
        ' The 24-hour yyyy-MM-dd HH:mm:ss pattern keeps the time of day. The 1900-01-01 value set
        ' by ClearData is written as 1900-01-01 00:00:00.
        strSQL = strSQL & "MakingDate='" & Format(dtMakingDate, "yyyy-MM-dd HH:mm:ss") & "',"
        strSQL = strSQL & "MakingPersonNo='" & G_objService.SB_FormatSQLString(strMakingPersonNo) & "',"
        strSQL = strSQL & "DriverName='" & G_objService.SB_FormatSQLString(strDriverName) & "',"
        strSQL = strSQL & "DriverMobile='" & G_objService.SB_FormatSQLString(strDriverMobile) & "',"
        strSQL = strSQL & "DriverCarCode='" & G_objService.SB_FormatSQLString(strDriverCarCode) & "',"
        strSQL = strSQL & "DriverCarTypeNo='" & G_objService.SB_FormatSQLString(strDriverCarTypeNo) & "',"
        strSQL = strSQL & "DriverNote='" & G_objService.SB_FormatSQLString(strDriverNote) & "',"
        strSQL = strSQL & "MakingWX='" & G_objService.SB_FormatSQLString(strMakingWX) & "',"
        strSQL = strSQL & "DriverLongitude=" & cDriverLongitude & ","
        strSQL = strSQL & "DriverLatitude=" & cDriverLatitude & ","
        strSQL = strSQL & "DriverLocation='" & G_objService.SB_FormatSQLString(strDriverLocation) & "'"
        strSQL = strSQL & " Where TrkDriverID=" & lTrkDriverID
        GetUpdateSQL = strSQL
    End Function
    ''' <summary>
    ''' The column list and the value list must stay in the same order, because they are matched by
    ''' position. The key column is left out, and SaveToDB takes the new ID from DB_GetInsertID.
    ''' </summary>
    Friend Function GetInsertSQL() As String
        Dim strSQL As String
        strSQL = "Insert Into TrkDriver ("
        strSQL = strSQL & "OrderBillID,"
        strSQL = strSQL & "TrkCarBillID,"
        strSQL = strSQL & "TrkTraceID,"
        strSQL = strSQL & "MakingDate,"
        strSQL = strSQL & "MakingPersonNo,"
        strSQL = strSQL & "DriverName,"
        strSQL = strSQL & "DriverMobile,"
        strSQL = strSQL & "DriverCarCode,"
        strSQL = strSQL & "DriverCarTypeNo,"
        strSQL = strSQL & "DriverNote,"
        strSQL = strSQL & "MakingWX,"
        strSQL = strSQL & "DriverLongitude,"
        strSQL = strSQL & "DriverLatitude,"
        strSQL = strSQL & "DriverLocation"
        strSQL = strSQL & ") Values("
        strSQL = strSQL & lOrderBillID & ","
        strSQL = strSQL & lTrkCarBillID & ","
        strSQL = strSQL & lTrkTraceID & ","
        strSQL = strSQL & "'" & Format(dtMakingDate, "yyyy-MM-dd HH:mm:ss") & "',"
        strSQL = strSQL & "'" & G_objService.SB_FormatSQLString(strMakingPersonNo) & "',"
        strSQL = strSQL & "'" & G_objService.SB_FormatSQLString(strDriverName) & "',"
        strSQL = strSQL & "'" & G_objService.SB_FormatSQLString(strDriverMobile) & "',"
        strSQL = strSQL & "'" & G_objService.SB_FormatSQLString(strDriverCarCode) & "',"
        strSQL = strSQL & "'" & G_objService.SB_FormatSQLString(strDriverCarTypeNo) & "',"
        strSQL = strSQL & "'" & G_objService.SB_FormatSQLString(strDriverNote) & "',"
        strSQL = strSQL & "'" & G_objService.SB_FormatSQLString(strMakingWX) & "',"
        strSQL = strSQL & cDriverLongitude & ","
        strSQL = strSQL & cDriverLatitude & ","
        strSQL = strSQL & "'" & G_objService.SB_FormatSQLString(strDriverLocation) & "'"
        strSQL = strSQL & ")"
        GetInsertSQL = strSQL
    End Function
    '清除数据
    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        lObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lTrkDriverID = -1                           '子关联单编号
        lOrderBillID = -1                           '所属城际订单票据标识
        lTrkCarBillID = -1                          '所属车级调车单标识
        lTrkTraceID = -1                            '所属跟踪表TrkTrace关联键
        dtMakingDate = CDate("1900-01-01")          '制单日期
        strMakingPersonNo = ""                         '制单人代号
        strDriverName = ""                          '司机名称
        strDriverMobile = ""                        '司机手机
        strDriverCarCode = ""                       '司机车牌号
        strDriverCarTypeNo = ""                     '司机车型代号
        strDriverNote = ""                          '司机备注
        strMakingWX = ""                            '制单微信号
        cDriverLongitude = 0                        '司机实时经度
        cDriverLatitude = 0                         '司机实时纬度
        strDriverLocation = ""                      '司机所在省市区
    End Sub
    Private Sub SetDefaultNew()
        Call ClearData()
    End Sub
    ''' <summary>
    ''' Only CLEAN moves to DIRTY. NEW stays NEW, so a never-saved object still inserts, and DIRTY,
    ''' RESERVED1 and any other status are left unchanged. For example, after LoadFromDB sets CLEAN,
    ''' a new DriverMobile makes the object DIRTY and the next SaveToDB runs an UPDATE.
    ''' </summary>
    Private Sub ChangeObjStatus()
        Select Case lObjStatus
            Case AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW

            Case AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
                lObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_DIRTY
            Case AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_DIRTY

            Case AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_RESERVED1

        End Select
    End Sub

End Class
