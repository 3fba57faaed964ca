' Maps one row of the TsObjAddressContact table onto private fields with plain accessors, and
' tracks through ObjStatus whether the row is new, changed or in step with the database.
' LoadFromDB reads a row by key through LoadDataFromDB and marks it 正常; SaveToDB inserts when
' 新增未存, updates when 更新未存 and does nothing when 正常; Delete removes the row and resets the fields
' through ClearData. SetService must supply a connected service first. Setting a property leaves
' ObjStatus alone, so a caller editing a loaded contact must set 更新未存 for SaveToDB to write it.
Imports Fennoza.AWSysBase

Public Class TsObjAddressContact
    Inherits AWSysBase.SysBaseCargo
    ''' <summary>
    ''' Selects the branch SaveToDB takes; ClearData resets it to 新增未存, and successful loads and
    ''' saves set it to 正常.
    ''' </summary>
    Private lObjStatus As Fennoza.AWSysBase.SysConst.SysObjStatusConstants
    Private strErrorMsg As String
    ''' <summary>
    ''' -1 marks a contact with no stored row; ClearData sets it and an insert in SaveToDB replaces
    ''' it with the returned ID.
    ''' </summary>
    Private lTsObjAddressContactID As Integer
    Private lTsObjAddressID As Integer
    Private strContactNo As String
    Private strContactName As String
    Private strContactTel As String
    Private strContactMail As String
    Private strContactMobile As String
    Private lContactType As Integer
    Private dtMakingDate As Date
    Private strMakingPersonNo As String
    Private lValidFlag As Integer
    Private lDeleteFlag As Integer

    ''' <summary>
    ''' A new instance starts with the ClearData defaults and status 新增未存, with no service until
    ''' SetService is called.
    ''' </summary>
    Public Sub New()
        Me.SetDefaultNew()
    End Sub
    Public Function SetService(ByVal objSvc As AWSysBase.SysServer) As Boolean
        ' When the service is not connected it is not stored, and G_objService stays as it was.
        If objSvc.DB_IsConnect Then
            Me.G_objService = objSvc
            Return True
        Else
            Return False
        End If
    End Function
    Public Property ObjStatus() As Fennoza.AWSysBase.SysConst.SysObjStatusConstants
        Get
            Return Me.lObjStatus
        End Get
        Set(ByVal value As Fennoza.AWSysBase.SysConst.SysObjStatusConstants)
            If Me.lObjStatus <> value Then
                Me.lObjStatus = value
            End If
        End Set
    End Property
    Public Property ErrorMessage() As String
        Get
            Return Me.strErrorMsg
        End Get
        Set(ByVal value As String)
            Me.strErrorMsg = value
        End Set
    End Property
    Public Property TsObjAddressContactID() As Integer
        Get
            Return Me.lTsObjAddressContactID
        End Get
        Set(ByVal value As Integer)
            Me.lTsObjAddressContactID = value
        End Set
    End Property
    Public Property TsObjAddressID() As Integer
        Get
            Return Me.lTsObjAddressID
        End Get
        Set(ByVal value As Integer)
            Me.lTsObjAddressID = value
        End Set
    End Property
    Public Property ContactNo() As String
        Get
            Return Me.strContactNo
        End Get
        Set(ByVal value As String)
            Me.strContactNo = value
        End Set
    End Property
    Public Property ContactName() As String
        Get
            Return Me.strContactName
        End Get
        Set(ByVal value As String)
            Me.strContactName = value
        End Set
    End Property
    Public Property ContactTel() As String
        Get
            Return Me.strContactTel
        End Get
        Set(ByVal value As String)
            Me.strContactTel = value
        End Set
    End Property
    Public Property ContactMail() As String
        Get
            Return Me.strContactMail
        End Get
        Set(ByVal value As String)
            Me.strContactMail = value
        End Set
    End Property
    Public Property ContactMobile() As String
        Get
            Return Me.strContactMobile
        End Get
        Set(ByVal value As String)
            Me.strContactMobile = value
        End Set
    End Property
    Public Property ContactType() As Integer
        Get
            Return Me.lContactType
        End Get
        Set(ByVal value As Integer)
            Me.lContactType = value
        End Set
    End Property
    Public Property MakingDate() As Date
        Get
            Return Me.dtMakingDate
        End Get
        Set(ByVal value As Date)
            Me.dtMakingDate = value
        End Set
    End Property
    Public Property MakingPersonNo() As String
        Get
            Return Me.strMakingPersonNo
        End Get
        Set(ByVal value As String)
            Me.strMakingPersonNo = value
        End Set
    End Property
    Public Property ValidFlag() As Integer
        Get
            Return Me.lValidFlag
        End Get
        Set(ByVal value As Integer)
            Me.lValidFlag = value
        End Set
    End Property
    Public Property DeleteFlag() As Integer
        Get
            Return Me.lDeleteFlag
        End Get
        Set(ByVal value As Integer)
            Me.lDeleteFlag = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True and sets 正常 only when the row is found; a missing row or a runtime error jumps
    ''' to L1, which clears the fields back to a new object.
    ''' </summary>
    Public Function LoadFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        On Error GoTo L1
        Dim bResult As Boolean = False

        ' A negative key falls back to the current ID; if that is also negative, as after
        ' ClearData, False comes back with the fields untouched.
        If lKey < 0 Then lKey = Me.lTsObjAddressContactID
        If lKey < 0 Then Return False
        If Me.G_objService.DB_IsConnect() Then
            If Me.LoadDataFromDB(lKey) Then
                Me.lTsObjAddressContactID = lKey
                bResult = True
            Else
                GoTo L1
            End If
        Else
            Me.strErrorMsg = "没有数据库联结!"

            GoTo L1
        End If
        Me.lObjStatus = Fennoza.AWSysBase.SysConst.SysObjStatusConstants.正常
        Return bResult

        '错误处理
L1:
        Me.ClearData(False)
        ' strErrorMsg is appended to, never reset here, so text from earlier failures stays in
        ' front; ErrorToString adds the current runtime error's text, if any.
        Me.strErrorMsg = Me.strErrorMsg & ErrorToString()
        Return False
    End Function

    ''' <summary>
    ''' Turns the object into an unsaved copy of a stored contact, so the next SaveToDB inserts a
    ''' new row.
    ''' </summary>
    Public Function CopyFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = Me.lTsObjAddressContactID
        If lKey < 0 Then Return False
        ' When the key is the one already loaded and unchanged, no query runs and only the status
        ' flips; the old ID is left for the insert to overwrite. Example: a contact loaded as 7,
        ' CopyFromDB(7) returns True at once and the next save gets a fresh ID.
        If lKey = Me.lTsObjAddressContactID And Me.lObjStatus = SysConst.SysObjStatusConstants.正常 Then
            Me.lObjStatus = SysConst.SysObjStatusConstants.新增未存
            Return True
        Else
            If Me.LoadFromDB(lKey) Then
                ' Clearing the ID means Delete and LoadFromDB called without a key no longer reach
                ' the source row.
                Me.lTsObjAddressContactID = -1
                Me.lObjStatus = SysConst.SysObjStatusConstants.新增未存

                Return True
            Else
                Return False
            End If
        End If
    End Function
    Public Function SaveToDB() As Boolean
        On Error GoTo L1
        If Me.G_objService.DB_IsConnect Then

            Dim strSQL As String
            ' Each status gets one action; 正常 returns True without touching the database, and any
            ' other status, such as 删除未存, is an error.
            Select Case Me.lObjStatus
                Case SysConst.SysObjStatusConstants.新增未存
                    strSQL = Me.GetInsertSQL()
                    ' The insert leaves out the key column; success means a returned ID above 0,
                    ' and on failure the status stays 新增未存 while the ID keeps whatever came back.
                    Me.lTsObjAddressContactID = Me.G_objService.DB_GetInsertID(strSQL)
                    If Me.lTsObjAddressContactID > 0 Then
                        Me.lObjStatus = SysConst.SysObjStatusConstants.正常
                        Return True
                    Else
                        Me.strErrorMsg = "新增数据错误!"

                        GoTo L1
                    End If
                Case SysConst.SysObjStatusConstants.更新未存
                    strSQL = Me.GetUpdateSQL()
                    If Me.G_objService.DB_ExecUpdateSQL(strSQL) Then
                        Me.lObjStatus = SysConst.SysObjStatusConstants.正常
                        Return True
                    Else
                        Me.strErrorMsg = "更新数据错误!"

                        GoTo L1
                    End If
                Case SysConst.SysObjStatusConstants.正常
                    Return True
                Case Else
                    Me.strErrorMsg = "当前对象状态错误!"

                    GoTo L1
            End Select
        Else
            Me.strErrorMsg = "没有数据库联结!"

            GoTo L1
        End If

        '错误处理
L1:
        ' Same appending rule as LoadFromDB; the fields are not cleared here, so a failed save
        ' keeps the values for another attempt.
        Me.strErrorMsg = Me.strErrorMsg & ErrorToString()
        Return False
    End Function

    ''' <summary>
    ''' Deletes by the given key or, when none is given, by the current ID; a negative result sets
    ''' an error without touching the database.
    ''' </summary>
    Public Function Delete(Optional ByVal lKey As Integer = -1) As Boolean
        On Error GoTo L1
        Dim bResult As Boolean
        If lKey < 0 Then lKey = Me.lTsObjAddressContactID
        If lKey < 0 Then
            Me.strErrorMsg = "请输入编号!"
            Return False
        End If
        bResult = False
        If Me.G_objService.DB_IsConnect() Then
            Dim strSQL As String
            strSQL = "Delete From TsObjAddressContact Where TsObjAddressContactID= " & lKey
            If Me.G_objService.DB_ExecUpdateSQL(strSQL) Then
                ' After a successful delete ClearData resets the object to a blank 新增未存 contact,
                ' so saving it again would insert a new row of defaults.
                Me.lObjStatus = SysConst.SysObjStatusConstants.新增未存
                bResult = True
            Else
                Me.strErrorMsg = "删除数据错误!"

                GoTo L1
            End If
            bResult = True
        Else
            Me.strErrorMsg = "没有数据库联结!"

            GoTo L1
        End If

        Me.ClearData(False)
        Return bResult

        '错误处理
L1:
        ' Failures keep the loaded fields; only the error text grows.
        Me.strErrorMsg = Me.strErrorMsg & ErrorToString()
        Return False
    End Function

    ''' <summary>
    ''' Returns False with the fields untouched when the key matches no row; a runtime error partway
    ''' through may leave some fields overwritten, which LoadFromDB then clears through its own L1
    ''' path.
    ''' </summary>
    Private Function LoadDataFromDB(ByVal lKey As Integer) As Boolean
        On Error GoTo L0

        Dim rsTmp As ADODB.Recordset
        rsTmp = Me.G_objService.DB_ExecSelectSQL("Select * From TsObjAddressContact Where TsObjAddressContactID = " & lKey)
        If rsTmp.EOF Then
            Return False
        End If
        Dim bResult As Boolean
        bResult = True
        ' SB_MyVal, SB_MyTrim and DB_MyDate turn each field value into the type of its private
        ' field.
        Me.lTsObjAddressContactID = Me.G_objService.SB_MyVal(rsTmp.Fields("TsObjAddressContactID").Value)
        Me.lTsObjAddressID = Me.G_objService.SB_MyVal(rsTmp.Fields("TsObjAddressID").Value)
        Me.strContactNo = Me.G_objService.SB_MyTrim(rsTmp.Fields("ContactNo").Value)
        Me.strContactName = Me.G_objService.SB_MyTrim(rsTmp.Fields("ContactName").Value)
        Me.strContactTel = Me.G_objService.SB_MyTrim(rsTmp.Fields("ContactTel").Value)
        Me.strContactMail = Me.G_objService.SB_MyTrim(rsTmp.Fields("ContactMail").Value)
        Me.strContactMobile = Me.G_objService.SB_MyTrim(rsTmp.Fields("ContactMobile").Value)
        Me.lContactType = Me.G_objService.SB_MyVal(rsTmp.Fields("ContactType").Value)
        Me.dtMakingDate = Me.G_objService.DB_MyDate(rsTmp.Fields("MakingDate").Value)
        Me.strMakingPersonNo = Me.G_objService.SB_MyTrim(rsTmp.Fields("MakingPersonNo").Value)
        Me.lValidFlag = Me.G_objService.SB_MyVal(rsTmp.Fields("ValidFlag").Value)
        Me.lDeleteFlag = Me.G_objService.SB_MyVal(rsTmp.Fields("DeleteFlag").Value)
        Return bResult

        '错误处理
L0:
        Me.strErrorMsg = Me.strErrorMsg & ErrorToString()
        Return False
    End Function

    ''' <summary>
    ''' Every column, numeric ones included, is written as a quoted literal passed through
    ''' SB_FormatSQLString, except MakingDate, which is formatted directly; only the key in the
    ''' Where clause is unquoted.
    ''' </summary>
    Friend Function GetUpdateSQL() As String
        Dim strSQL As String
        strSQL = "Update TsObjAddressContact Set "
        strSQL = strSQL & "TsObjAddressID='" & Me.G_objService.SB_FormatSQLString(Me.lTsObjAddressID) & "',"
        strSQL = strSQL & "ContactNo='" & Me.G_objService.SB_FormatSQLString(Me.strContactNo) & "',"
        strSQL = strSQL & "ContactName='" & Me.G_objService.SB_FormatSQLString(Me.strContactName) & "',"
        strSQL = strSQL & "ContactTel='" & Me.G_objService.SB_FormatSQLString(Me.strContactTel) & "',"
        strSQL = strSQL & "ContactMail='" & Me.G_objService.SB_FormatSQLString(Me.strContactMail) & "',"
        strSQL = strSQL & "ContactMobile='" & Me.G_objService.SB_FormatSQLString(Me.strContactMobile) & "',"
        strSQL = strSQL & "ContactType='" & Me.G_objService.SB_FormatSQLString(Me.lContactType) & "',"
        ' With the ClearData default the date is written as '1900-01-01 00:00:00'.
        strSQL = strSQL & "MakingDate='" & Format(Me.dtMakingDate, "yyyy-MM-dd HH:mm:ss") & "',"
        strSQL = strSQL & "MakingPersonNo='" & Me.G_objService.SB_FormatSQLString(Me.strMakingPersonNo) & "',"
        strSQL = strSQL & "ValidFlag='" & Me.G_objService.SB_FormatSQLString(Me.lValidFlag) & "',"
        strSQL = strSQL & "DeleteFlag='" & Me.G_objService.SB_FormatSQLString(Me.lDeleteFlag) & "'"
        strSQL = strSQL & " Where TsObjAddressContactID=" & Me.lTsObjAddressContactID
        Return strSQL
    End Function

    ''' <summary>
    ''' The column list and the values list must keep the same order, eleven entries each; the key
    ''' column is left out and SaveToDB takes the new ID from DB_GetInsertID.
    ''' </summary>
    Friend Function GetInsertSQL() As String
        Dim strSQL As String
        strSQL = "Insert Into TsObjAddressContact ("
        strSQL = strSQL & "TsObjAddressID,"
        strSQL = strSQL & "ContactNo,"
        strSQL = strSQL & "ContactName,"
        strSQL = strSQL & "ContactTel,"
        strSQL = strSQL & "ContactMail,"
        strSQL = strSQL & "ContactMobile,"
        strSQL = strSQL & "ContactType,"
        strSQL = strSQL & "MakingDate,"
        strSQL = strSQL & "MakingPersonNo,"
        strSQL = strSQL & "ValidFlag,"
        strSQL = strSQL & "DeleteFlag"
        strSQL = strSQL & ") Values("
        strSQL = strSQL & "'" & Me.G_objService.SB_FormatSQLString(Me.lTsObjAddressID) & "',"
        strSQL = strSQL & "'" & Me.G_objService.SB_FormatSQLString(Me.strContactNo) & "',"
        strSQL = strSQL & "'" & Me.G_objService.SB_FormatSQLString(Me.strContactName) & "',"
        strSQL = strSQL & "'" & Me.G_objService.SB_FormatSQLString(Me.strContactTel) & "',"
        strSQL = strSQL & "'" & Me.G_objService.SB_FormatSQLString(Me.strContactMail) & "',"
        strSQL = strSQL & "'" & Me.G_objService.SB_FormatSQLString(Me.strContactMobile) & "',"
        strSQL = strSQL & "'" & Me.G_objService.SB_FormatSQLString(Me.lContactType) & "',"
        strSQL = strSQL & "'" & Format(Me.dtMakingDate, "yyyy-MM-dd HH:mm:ss") & "',"
        strSQL = strSQL & "'" & Me.G_objService.SB_FormatSQLString(Me.strMakingPersonNo) & "',"
        strSQL = strSQL & "'" & Me.G_objService.SB_FormatSQLString(Me.lValidFlag) & "',"
        strSQL = strSQL & "'" & Me.G_objService.SB_FormatSQLString(Me.lDeleteFlag) & "'"
        strSQL = strSQL & ")"
        Return strSQL
    End Function

    ''' <summary>
    ''' Resets the status to 新增未存 and every field to its blank default: both IDs, ContactType and
    ''' DeleteFlag become -1, ValidFlag 1, MakingDate 1900-01-01, strings empty.
    ''' </summary>
    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        Me.lObjStatus = SysConst.SysObjStatusConstants.新增未存
        Me.lTsObjAddressContactID = -1
        Me.lTsObjAddressID = -1
        Me.strContactNo = ""
        Me.strContactName = ""
        Me.strContactTel = ""
        Me.strContactMail = ""
        Me.strContactMobile = ""
        Me.lContactType = -1
        Me.dtMakingDate = CDate("1900-01-01")
        Me.strMakingPersonNo = ""
        Me.lValidFlag = 1
        Me.lDeleteFlag = -1
    End Sub

    Private Sub SetDefaultNew()
        Me.ClearData(False)
    End Sub
    ''' <summary>
    ''' Moves a 正常 object to 更新未存 and leaves the other states as they are.
    ''' </summary>
    Private Sub ChangeObjStatus()
        ' 对象状态转换
        Select Case Me.lObjStatus
            Case SysConst.SysObjStatusConstants.新增未存
            Case SysConst.SysObjStatusConstants.更新未存
            Case SysConst.SysObjStatusConstants.正常
                Me.lObjStatus = SysConst.SysObjStatusConstants.更新未存
            Case SysConst.SysObjStatusConstants.删除未存
        End Select

    End Sub

End Class
