' Maintains the ordered stops of a line: each row pairs a LinerNo with a LinerSiteNo and carries a
' position in LinerSiteIdx. Saving a new stop rejects empty fields and duplicates and takes its
' index from SubMakeNextIdx; deleting a stop renumbers the rest from 1; MakeUp and MakeDown swap a
' stop's index with a neighbour's. The moves reuse Me as a cursor through MyBase.LoadFromDB, so
' afterwards Me holds the neighbour stop.
Imports Fennoza.AWSysBase

Public Class TsLinerSite
    Inherits Fennoza.AWTruckBase.TsLinerSite
    Public Function SaveToDB() As Boolean
        If Me.LinerNo.Length = 0 Then
            Me.ErrorMessage = "线路编号不能为空!"
            Return False
        ElseIf Me.LinerSiteNo.Length = 0 Then
            Me.ErrorMessage = "站点不能为空!"
            Return False
        ElseIf Me.ObjStatus = SysConst.SysObjStatusConstants.新增未存 Then
            ' The duplicate check runs only for unsaved new stops and matches the LinerNo and
            ' LinerSiteNo pair together.
            Dim rsChk As ADODB.Recordset = Me.G_objService.DB_ExecSelectSQL("Select LinerSiteID From TsLinerSite Where LinerNo='" & Replace(Me.LinerNo, "'", "''") & "' And LinerSiteNo='" & Replace(Me.LinerSiteNo, "'", "''") & "'")
            If Not rsChk.EOF Then
                Me.ErrorMessage = "站点不能重复!"
                Return False
            Else
                ' The index is assigned only here, on first save; later saves keep the stored
                ' index.
                Me.LinerSiteIdx = SubMakeNextIdx(Me.LinerNo)
            End If
        End If
        Return MyBase.SaveToDB()
    End Function

    Public Function Delete(ByVal lMyLinerSiteID As Integer) As Boolean
        If MyBase.LoadFromDB(lMyLinerSiteID) = True Then
            Dim strMyLinerNo As String = Me.LinerNo
            Dim strMyUpdateSQL As String = ""
            Dim nSiteIdx As Integer = 0
            If MyBase.Delete(lMyLinerSiteID) = True Then
                ' Remaining stops are renumbered in their old order, closing the gap: indices
                ' 1,3,4 become 1,2,3, sent as one semicolon-joined batch.
                Dim rsChk As ADODB.Recordset = Me.G_objService.DB_ExecSelectSQL("Select LinerSiteID From TsLinerSite Where LinerNo='" & Replace(strMyLinerNo, "'", "''") & "' Order By LinerSiteIdx")
                While Not rsChk.EOF
                    nSiteIdx += 1
                    strMyUpdateSQL &= "Update TsLinerSite Set LinerSiteIdx=" & nSiteIdx & " Where LinerSiteID=" & rsChk.Fields("LinerSiteID").Value & ";"
                    rsChk.MoveNext()
                End While
                If strMyUpdateSQL.Length > 0 Then
                    Me.G_objService.DB_ExecUpdateSQL(strMyUpdateSQL)
                End If
                Return True
            End If
        End If
        ' Reached when the load or the base delete fails.
        Me.ErrorMessage = "操作数据错误!"
        Return False
    End Function

    Public Function MakeUp(ByVal lMyLinerSiteID As Integer) As Boolean
        If MyBase.LoadFromDB(lMyLinerSiteID) Then
            ' The first stop cannot move up, and unlike MakeDown the neighbour must sit at exactly
            ' LinerSiteIdx-1, so a gap in the numbering makes the move fail.
            If Me.LinerSiteIdx <= 1 Then
                Me.ErrorMessage = "不可上移!"
                Return False
            End If
            Dim rsMy As ADODB.Recordset = Me.G_objService.DB_ExecSelectSQL("Select LinerSiteID From TsLinerSite Where LinerNo='" & Replace(Me.LinerNo, "'", "''") & "' And LinerSiteIdx=" & Me.LinerSiteIdx - 1)
            If rsMy.EOF Then
                Me.ErrorMessage = "未找到上一个站点!"
                Return False
            End If
            ' Swap in two saves: Me takes the lower index, then is reloaded as the neighbour and
            ' takes the higher one; neither save result is checked.
            Me.LinerSiteIdx = Me.LinerSiteIdx - 1
            MyBase.SaveToDB()
            MyBase.LoadFromDB(rsMy.Fields("LinerSiteID").Value)
            Me.LinerSiteIdx = Me.LinerSiteIdx + 1
            MyBase.SaveToDB()
            Return True
        Else
            Me.ErrorMessage = "操作数据错误!"
            Return False
        End If
    End Function
    ''' <summary>
    ''' Takes the nearest stop with a higher index, and the two stops swap their indices.
    ''' </summary>
    Public Function MakeDown(ByVal lMyLinerSiteID As Integer) As Boolean
        If MyBase.LoadFromDB(lMyLinerSiteID) Then
            Dim rsMy As ADODB.Recordset = Me.G_objService.DB_ExecSelectSQL("Select LinerSiteID,LinerSiteIdx From TsLinerSite Where LinerNo='" & Replace(Me.LinerNo, "'", "''") & "' And LinerSiteIdx>" & Me.LinerSiteIdx & " Order By LinerSiteIdx")
            If rsMy.EOF Then
                Me.ErrorMessage = "不可下移!"
                Return False
            End If
            Dim lMyIdx As Integer = Me.LinerSiteIdx
            ' Example: a stop at 2 whose next stop is at 5 gets 5, and that stop gets 2.
            Me.LinerSiteIdx = Me.G_objService.SB_MyVal(rsMy.Fields("LinerSiteIdx").Value)
            MyBase.SaveToDB()
            MyBase.LoadFromDB(rsMy.Fields("LinerSiteID").Value)
            Me.LinerSiteIdx = lMyIdx
            MyBase.SaveToDB()
            Return True
        Else
            Me.ErrorMessage = "操作数据错误!"
            Return False
        End If
    End Function
    Private Function SubMakeNextIdx(ByVal strMyLinerNo As String) As Integer
        ' The LinerNo filter keeps numbering per line; any result below 1, such as 0, becomes 1.
        Dim iMyMax As Integer = Me.G_objService.SB_MyVal(Me.G_objService.SB_GetNextIndex("TsLinerSite", "LinerSiteIdx", " And (TsLinerSite.LinerNo='" & Replace(strMyLinerNo, "'", "''") & "')", "1"))
        If iMyMax < 1 Then iMyMax = 1
        Return iMyMax
    End Function
End Class
