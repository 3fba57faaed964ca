' Reorders the stops of a truck bill by swapping LinerSiteIdx values between two TrkCarLiner rows
' that share a TrkCarBillID. A move first loads this object's own row, rewrites its index and
' saves it. It then reloads the same object with the neighbour's row and saves that row with the
' other index, so the object ends up holding the neighbour's data.
Imports System.Data.SqlClient
Imports ADODB

Imports Fennoza

Public Class TrkCarLiner
Inherits AWTruckBase.TrkCarLiner

    Public Function MakeUp(ByVal lMyTrkCarLinerID As Integer) As Boolean
        Dim rsCheck As Recordset

        If LoadFromDB(lMyTrkCarLinerID) = True Then
            ' Index 1 is the top stop, so an index of 1 or lower cannot move up.
            If LinerSiteIdx <= 1 Then
                ErrorMessage = "不可上移!"
                Return False
            End If
            ' The neighbour must sit at exactly LinerSiteIdx-1, so a gap fails: with indexes 1 and
            ' 3, the stop at 3 cannot move up.
            rsCheck = G_objService.DB_ExecSelectSQL("Select TrkCarLinerID From TrkCarLiner Where TrkCarBillID=" & TrkCarBillID & " And LinerSiteIdx=" & LinerSiteIdx - 1, False)
            If rsCheck.EOF = True Then
                ErrorMessage = "未找到上一个站点!"
                Return False
            End If
            LinerSiteIdx = LinerSiteIdx - 1
            SaveToDB()
            LoadFromDB(rsCheck.Fields("TrkCarLinerID").Value)
            LinerSiteIdx = LinerSiteIdx + 1
            SaveToDB()
            Return True
        End If
        ErrorMessage = "操作数据错误!"
        Return False
    End Function


    Public Function MakeDown(ByVal lMyLinerSiteID As Integer) As Boolean

        Dim rsCheck As Recordset

        If LoadFromDB(lMyLinerSiteID) = True Then
            ' Unlike MakeUp, this takes the nearest higher index, so gaps are bridged: with
            ' indexes 2 and 5, the stop at 2 takes 5 and the other stop takes 2.
            rsCheck = G_objService.DB_ExecSelectSQL("Select TrkCarLinerID,LinerSiteIdx From TrkCarLiner Where TrkCarBillID=" & TrkCarBillID & " And LinerSiteIdx>" & LinerSiteIdx & " Order By LinerSiteIdx", False)
            If rsCheck.EOF = True Then
                ErrorMessage = "不可下移!"
                Return False
            End If
            ' The own index is kept here because the object is reloaded with the neighbour's row
            ' below, which then receives it.
            Dim lMyIdx As Integer = LinerSiteIdx
            LinerSiteIdx = G_objService.SB_MyVal(rsCheck.Fields("LinerSiteIdx").Value)
            SaveToDB()
            LoadFromDB(rsCheck.Fields("TrkCarLinerID").Value)
            LinerSiteIdx = lMyIdx
            SaveToDB()
            Return True
        End If
        ErrorMessage = "操作数据错误!"
        Return False
    End Function

    Private Function SubMakeNextIdx(ByVal strMyLinerNo As String) As Integer
        Dim lMaxSN As Integer

        ' Quotes in the liner number are doubled before the number goes into the filter, and any
        ' result below 1 is raised to 1.
        lMaxSN = CInt(G_objService.SB_MyVal(G_objService.SB_GetNextIndex("TsLinerSite", "LinerSiteIdx", " And (TsLinerSite.LinerNo='" & Replace(strMyLinerNo, "'", "''") & "')", "1")))
        If lMaxSN < 1 Then
            lMaxSN = 1
        End If
        Return lMaxSN

    End Function

End Class
