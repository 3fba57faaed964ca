''' <summary>
''' The base of every data class: the service it works through, its status (NEW, CLEAN, DIRTY),
''' its last error, and the row reads and writes that the data classes share. A class that
''' declares its own SetService, ObjStatus or ErrorMessage keeps it.
''' </summary>
Public Class SysBaseCargo
    Public G_objService As SysServer
    Private lObjStatus As SysConst.SysObjStatusConstants = SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
    Private strErrorMsg As String = ""

    ''' <summary>Keeps the service only when it is connected.</summary>
    Public Function SetService(ByVal objSvc As SysServer) As Boolean
        If objSvc Is Nothing OrElse Not objSvc.DB_IsConnect Then Return False
        G_objService = objSvc
        Return True
    End Function

    Public Property ObjStatus() As SysConst.SysObjStatusConstants
        Get
            Return lObjStatus
        End Get
        Set(ByVal value As SysConst.SysObjStatusConstants)
            lObjStatus = value
        End Set
    End Property

    Public Property ErrorMessage() As String
        Get
            Return strErrorMsg
        End Get
        Set(ByVal value As String)
            strErrorMsg = value
        End Set
    End Property

    ''' <summary>Only CLEAN moves to DIRTY; a NEW object stays NEW so that it is still inserted.</summary>
    Protected Sub ChangeObjStatus()
        If lObjStatus = SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN Then lObjStatus = SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_DIRTY
    End Sub

    ''' <summary>The row of strTable whose strKeyCol is lKey; Nothing when there is none.</summary>
    Protected Function DB_LoadRow(ByVal strTable As String, ByVal strKeyCol As String, ByVal lKey As Integer) As ADODB.Recordset
        If lKey < 0 Or G_objService Is Nothing Then Return Nothing
        Dim rs As ADODB.Recordset = G_objService.DB_ExecSelectSQL("Select * From " & strTable & " Where " & strKeyCol & "=@p0", False, New Object() {lKey})
        If rs.EOF Then ErrorMessage = "没有找到数据!" : Return Nothing
        Return rs
    End Function

    ''' <summary>
    ''' Inserts a NEW object (lKey gets the new key), updates a DIRTY one, writes nothing for a
    ''' CLEAN one; the object is CLEAN afterwards. Any other status is refused.
    ''' </summary>
    Protected Function DB_SaveRow(ByVal strTable As String, ByVal strKeyCol As String, ByRef lKey As Integer, ByVal strCols() As String, ByVal oValues() As Object) As Boolean
        If G_objService Is Nothing OrElse Not G_objService.DB_IsConnect Then ErrorMessage = "没有数据库联结!" : Return False
        Dim strParas(strCols.Length - 1) As String
        For i As Integer = 0 To strCols.Length - 1
            strParas(i) = "@p" & i
        Next
        Select Case lObjStatus
            Case SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
                Dim lNewKey As Integer = G_objService.DB_GetInsertID("Insert Into " & strTable & " (" & String.Join(",", strCols) & ") Values (" & String.Join(",", strParas) & ")", False, oValues)
                If lNewKey <= 0 Then ErrorMessage = "新增数据错误!" & G_objService.ErrorMessage : Return False
                lKey = lNewKey
            Case SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_DIRTY
                Dim strSets(strCols.Length - 1) As String
                For i As Integer = 0 To strCols.Length - 1
                    strSets(i) = strCols(i) & "=" & strParas(i)
                Next
                Dim oAll As New List(Of Object)(oValues)
                oAll.Add(lKey)
                If Not G_objService.DB_ExecUpdateSQL("Update " & strTable & " Set " & String.Join(",", strSets) & " Where " & strKeyCol & "=@p" & strCols.Length, False, oAll.ToArray()) Then
                    ErrorMessage = "更新数据错误!" & G_objService.ErrorMessage : Return False
                End If
            Case SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
            Case Else
                ErrorMessage = "当前对象状态错误!" : Return False
        End Select
        lObjStatus = SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
        Return True
    End Function

    ''' <summary>Deletes the row of strTable whose strKeyCol is lKey.</summary>
    Protected Function DB_DeleteRow(ByVal strTable As String, ByVal strKeyCol As String, ByVal lKey As Integer) As Boolean
        If lKey < 0 Then ErrorMessage = "请输入编号!" : Return False
        If G_objService Is Nothing OrElse Not G_objService.DB_IsConnect Then ErrorMessage = "没有数据库联结!" : Return False
        If Not G_objService.DB_ExecUpdateSQL("Delete From " & strTable & " Where " & strKeyCol & "=@p0", False, New Object() {lKey}) Then
            ErrorMessage = "删除数据错误!" & G_objService.ErrorMessage : Return False
        End If
        lObjStatus = SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        Return True
    End Function
End Class
