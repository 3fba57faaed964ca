''' <summary>A fee: its account (SvcAccount) and its fee row (SvcOrderFee), saved and removed together.</summary>
Public Class FinFee
    Inherits AWSysBase.SysBaseCargo
    Private objAcc As New SvcAccount
    Private objFee As New SvcOrderFee

    Public ReadOnly Property Obj_Acc() As SvcAccount
        Get
            Return objAcc
        End Get
    End Property

    Public ReadOnly Property Obj_Fee() As SvcOrderFee
        Get
            Return objFee
        End Get
    End Property

    ''' <summary>Hands the service to both parts as well.</summary>
    Public Shadows Function SetService(ByVal objSvc As AWSysBase.SysServer) As Boolean
        objAcc.SetService(objSvc)
        objFee.SetService(objSvc)
        Return MyBase.SetService(objSvc)
    End Function

    Public Sub ClearData()
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        objAcc.ClearData()
        objFee.ClearData()
    End Sub

    ''' <summary>Saves the account, then the fee row, linked to it through AccountID.</summary>
    Public Function SaveToDBNew() As Boolean
        If Not objAcc.SaveToDB() Then ErrorMessage = objAcc.ErrorMessage : Return False
        objFee.AccountID = objAcc.AccountID
        If Not objFee.SaveToDB() Then ErrorMessage = objFee.ErrorMessage : Return False
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
        Return True
    End Function

    ''' <summary>Deletes the fee row lOrderFeeID and its account.</summary>
    Public Function Delete(ByVal lOrderFeeID As Integer) As Boolean
        If Not LoadFee(lOrderFeeID) Then Return False
        If Not DB_DeleteRow("SvcAccount", "AccountID", objFee.AccountID) OrElse Not DB_DeleteRow("SvcOrderFee", "OrderFeeID", lOrderFeeID) Then Return False
        ClearData()
        Return True
    End Function

    ''' <summary>Sets the ConfirmFlag of the account of fee row lOrderFeeID to lFlag.</summary>
    Public Function ChangeConfirmFlag(ByVal lOrderFeeID As Integer, ByVal lFlag As Integer) As Boolean
        If Not LoadFee(lOrderFeeID) Then Return False
        If objAcc.LoadFromDB(objFee.AccountID) Then
            objAcc.ConfirmFlag = lFlag
            If objAcc.SaveToDB() Then Return True
        End If
        ErrorMessage = objAcc.ErrorMessage
        Return False
    End Function

    ''' <summary>The rate of lCurrencyType on dtDate from MTExchRate (its latest rate up to then); 1 when it has none.</summary>
    Public Shared Function GetExchRate(ByVal objSvc As AWSysBase.SysServer, ByVal lOption As Integer, ByVal lCurrencyType As Integer, ByVal dtDate As Date, ByVal strDepNo As String) As Decimal
        Dim rsTmp As ADODB.Recordset = objSvc.DB_ExecSelectSQL("Select Top 1 ExchRate From MTExchRate Where CurrencyType=@p0 And RateDate<=@p1 Order By RateDate Desc", False, New Object() {lCurrencyType, dtDate})
        If rsTmp.EOF Then Return 1
        Return objSvc.SB_MyVal(rsTmp.Fields("ExchRate").Value)
    End Function

    ''' <summary>Clears and loads fee row lOrderFeeID; False with ErrorMessage when there is none.</summary>
    Private Function LoadFee(ByVal lOrderFeeID As Integer) As Boolean
        ClearData()
        If objFee.LoadFromDB(lOrderFeeID) Then Return True
        ErrorMessage = "没有找到费用" & lOrderFeeID & "!"
        Return False
    End Function
End Class
