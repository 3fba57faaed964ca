' Adds a closing step and a mail check to the inherited TrkAccident record. Both methods reject a
' non-positive ID and a record that LoadFromDB cannot find, setting ErrorMessage and returning
' False. MakeCloseAccident then marks the row finished in one update.
Imports ADODB

Imports AWSysBase
Imports AWSvcMain
Imports Fennoza.AWTruckBase
Public Class TrkAccident
    Inherits AWTruckBase.TrkAccident

    Public Function MakeCloseAccident(ByVal lMyAccidentID As Integer) As Boolean
        Dim strSQL As String

        If lMyAccidentID <= 0 Then
            ErrorMessage = "异常ID不能为空！"
            Return False
        End If
        If LoadFromDB(lMyAccidentID) = True Then
            strSQL = ""
            strSQL = strSQL & vbCrLf & "Update"
            strSQL = strSQL & vbCrLf & "	TrkAccident"
            strSQL = strSQL & vbCrLf & "Set "
            ' The finish time comes from the database server's GETDATE, not the client clock. The
            ' person number comes from the login parameter list, and AcdStatusType is set to 30
            ' together with the finish flag.
            strSQL = strSQL & vbCrLf & "	AcdOverDate=GETDATE()"
            strSQL = strSQL & vbCrLf & "	,AcdOverFlag=1"
            strSQL = strSQL & vbCrLf & "	,AcdOverPersonNo='" & G_objService.LG_GetParaStr(LG_ParaCList.PersonNo) & "'"
            strSQL = strSQL & vbCrLf & "	,AcdStatusType=30"
            strSQL = strSQL & vbCrLf & "Where "
            strSQL = strSQL & vbCrLf & "	TrkAccident.TrkAccidentID=" & lMyAccidentID
            strSQL = strSQL & vbCrLf & ""
            If G_objService.DB_ExecUpdateSQL(strSQL, False) = False Then
                ErrorMessage = "提交异常关闭失败！"
                Return False
            End If
        Else
            ErrorMessage = "未查询到异常记录！"
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Runs only the ID and existence checks shared with MakeCloseAccident and returns True when
    ''' both pass.
    ''' </summary>
    Public Function MakeSendAccidentMail(ByVal lMyAccidentID As Integer) As Boolean
        If lMyAccidentID <= 0 Then
            ErrorMessage = "异常ID不能为空！"
            Return False
        End If
        If LoadFromDB(lMyAccidentID) = False Then
            ErrorMessage = "为查询到异常记录！"
            Return False
        End If

        Return True
    End Function

End Class
