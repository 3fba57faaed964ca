' Extends the base pallet type with the steps for loading a cargo item onto a pallet. MakePallet
' checks how much of the item is still unpalleted, creates the pallet when no ID is given, then
' adds or increases the detail row for that item. Every detail save runs MakeTotal through
' TrkPalletDtl.SaveToDB, which rewrites the pallet's piece total and its cargo number and name
' strings from the stored rows.
Imports System
Imports ADODB
Imports Fennoza.AWSysBase
Imports Fennoza.AWTruckBase
Imports Fennoza.AWSysPrevlige
Public Class TrkPallet
    Inherits Fennoza.AWTruckBase.TrkPallet
    ' -----------------------------------------------------------------------------
    Public Function SaveToDB() As Boolean
        ' Only a new object with no flow code gets one generated, so a caller's flow code or a
        ' saved pallet keeps its value.
        If ObjStatus = SysConst.SysObjStatusConstants.SS_NewObj Then
            If PalletFlowCode.Length = 0 Then
                PalletFlowCode = G_objService.FL_GenerateFlowNo(1005, "")
            End If
        End If
        If MyBase.SaveToDB() Then
            Return True
        Else
            Return False
        End If
    End Function
	Public Function MakePallet(lMyTrkPalletID As Integer, lMyTrkCargoItemID As Integer, strPltBarCode As String, lQty As Decimal, strLocationNo As String) As Boolean
		'装单
		If lQty <= 0 Then
			ErrorMessage = "件数不能为0!"
			Return False
		End If
		'检查定单明细是否已经全部入库
		Dim myTrkCargoItem As New TrkCargoItem
		Dim myPallet As TrkPallet, myPalletDtl As TrkPalletDtl
		myTrkCargoItem.SetService(G_objService)
		If Not myTrkCargoItem.LoadFromDB(lMyTrkCargoItemID) Then
			ErrorMessage = "货物InItemID=" & lMyTrkCargoItemID & "未找到!"
			Return False
		End If
		'计算入库明细已输入的件数
		Dim lTotalQty As Decimal = SubTrkGetQtyPalletDtl(G_objService, " And TrkCargoItemID=" & lMyTrkCargoItemID.ToString())
		' Example: CargoItemQty 100 with 80 already palleted leaves 20, so 25 is rejected while 20
		' passes.
		If (myTrkCargoItem.CargoItemQty - lTotalQty) < lQty Then
			ErrorMessage = "装托件数不能大于此货物未装托件数!(InQty=" & myTrkCargoItem.CargoItemQty & " PalletQty=" & lTotalQty & " Qty=" & lQty & ")"
			Return False
		End If
		myPallet = New TrkPallet
		myPallet.SetService(G_objService)
		myPalletDtl = New TrkPalletDtl
		myPalletDtl.SetService(G_objService)
		' A negative ID asks for a new pallet built from the cargo item; being new, its save also
		' supplies a flow code.
		If lMyTrkPalletID < 0 Then
			'P.生成入库单
			myPallet.ClearData(False)
			'托盘表
			myPallet.OrderBillID = myTrkCargoItem.OrderBillID
			myPallet.PalletCargoNos = myTrkCargoItem.TrkCargoNo
			myPallet.PalletCargoNames = myTrkCargoItem.TrkCargoName
			myPallet.PalletBarCode = strPltBarCode
			myPallet.LocationNo = strLocationNo
			myPallet.MakingDate = Now()
			myPallet.MakingPersonNo = G_objService.LG_GetParaStr(SysConst.SysSvrConstants.SS_LoginName)

			If myPallet.SaveToDB Then lMyTrkPalletID = myPallet.TrkPalletID
		End If
		If lMyTrkPalletID < 0 Then
			ErrorMessage = "生成托盘错误!"
			Return False
		End If
		'T.生成入库单明细
		Dim strSQL As String = "Select TrkPalletDtlID From TrkPalletDtl Where TrkPalletID=" & lMyTrkPalletID & " And TrkCargoItemID=" & lMyTrkCargoItemID
		Dim objRecordset As Recordset = G_objService.DB_ExecSelectSQL(strSQL, False)
		If objRecordset.EOF Then
			myPalletDtl.ClearData(False)
			'明细表
			myPalletDtl.TrkCargoItemID = myTrkCargoItem.TrkCargoItemID
			myPalletDtl.TrkPalletID = lMyTrkPalletID
			myPalletDtl.PalletDtlQty = lQty
			myPalletDtl.MakingDate = Now()
			myPalletDtl.MakingPersonNo = G_objService.LG_GetParaStr(SysConst.SysSvrConstants.SS_LoginName)
			If myTrkCargoItem.CargoItemQty > 0 Then
				' Packages follow the share of pieces, rounded up: 10 packages for 100 pieces with
				' 25 palleted gives 2.5, stored as 3; the zero check avoids dividing by zero.
				myPalletDtl.PalletDtlPkgQty = Math.Ceiling(myTrkCargoItem.CargoItemPkgQty * (lQty / myTrkCargoItem.CargoItemQty))
			End If

			If Not myPalletDtl.SaveToDB() Then
				ErrorMessage = myPalletDtl.ErrorMessage
				Return False
			End If
		Else
			'已生成此明细，则要更新
			If myPalletDtl.LoadFromDB(CInt(objRecordset.Fields("TrkPalletDtlID").Value)) Then
				myPalletDtl.PalletDtlQty = myPalletDtl.PalletDtlQty + lQty
				' Recomputing from the new total avoids piling up rounding: with 10 packages per
				' 100 pieces, 5 and then 5 more give 1 package, not 1 plus 1.
				If myTrkCargoItem.CargoItemQty > 0 Then myPalletDtl.PalletDtlPkgQty = Math.Ceiling(myTrkCargoItem.CargoItemPkgQty * (myPalletDtl.PalletDtlQty / myTrkCargoItem.CargoItemQty))
				If Not myPalletDtl.SaveToDB() Then
					ErrorMessage = myPalletDtl.ErrorMessage
					Return False
				End If
			End If
		End If
		Return True
	End Function
	
	Public Sub MakeTotal(lMyTrkPalletID As Integer)
		Dim myPallet As New TrkPallet
		myPallet.SetService(G_objService)
		'更新托盘上的明细总数
		If Not myPallet.LoadFromDB(lMyTrkPalletID) Then Exit Sub
		' The correlated subquery totals this pallet's detail quantities, counting a null quantity
		' as 0.
		Dim strSQL As String = "Update TrkPallet Set PalletPcsQty=(Select SUM(ISNULL(PalletDtlQty,0)) From TrkPalletDtl Where TrkPalletDtl.TrkPalletID=TrkPallet.TrkPalletID)"
		strSQL = strSQL & " Where TrkPallet.TrkPalletID=" & lMyTrkPalletID
		G_objService.DB_ExecUpdateSQL(strSQL, False)
		'更新托盘上的货物名称
		Dim strCargoNo As String = ""	''货号串
		Dim strCargoName As String = ""	'货名串
		strSQL = "Select TrkCargoItem.TrkCargoNo,MTMaterial.MaterialNameC From TrkPalletDtl,TrkCargoItem LEFT JOIN MTMaterial ON TrkCargoItem.TrkCargoNo=MTMaterial.MaterialNo"
		strSQL = strSQL & " Where TrkPalletDtl.TrkCargoItemID=TrkCargoItem.TrkCargoItemID And TrkPalletDtl.TrkPalletID=" & lMyTrkPalletID
		Dim objRecordset As Recordset = G_objService.DB_ExecSelectSQL(strSQL, False)
		' Each value is appended after two spaces, so rows A1 and B2 give "  A1  B2"; the LEFT
		' JOIN keeps items with no matching material row.
		Do While Not objRecordset.EOF
			strCargoNo = strCargoNo & "  " & G_objService.SB_MyTrim(objRecordset.Fields("TrkCargoNo").Value)
			strCargoName = strCargoName & "  " & G_objService.SB_MyTrim(objRecordset.Fields("MaterialNameC").Value)
			objRecordset.MoveNext()
		Loop
		' Cutting to 128 and 512 characters drops the tail of long lists before they are written.
		strCargoNo = Microsoft.VisualBasic.Left(strCargoNo, 128)
		strCargoName = Microsoft.VisualBasic.Left(strCargoName, 512)
		strSQL = "Update TrkPallet Set PalletCargoNos='" & G_objService.SB_FormatSQLString(strCargoNo) & "',PalletCargoNames='" & G_objService.SB_FormatSQLString(strCargoName) & "' Where TrkPalletID=" & lMyTrkPalletID 
		G_objService.DB_ExecUpdateSQL(strSQL, False)

	End Sub
	
	''' <summary>
	''' Adds the caller's conditions to a SUM of detail quantities and returns 0 when no row comes
	''' back, using the service passed in rather than the instance's own.
	''' </summary>
	Public Function SubTrkGetQtyPalletDtl(ByVal G_objService As AWSysBase.SysServer, ByVal strAttSQL As String) As Decimal
		Dim objRecordset As Recordset = G_objService.DB_ExecSelectSQL(G_objService.SB_AddSQLString("Select Sum(PalletDtlQty) from TrkPalletDtl", strAttSQL), False)
		If Not objRecordset.EOF Then
			Return G_objService.SB_MyVal(objRecordset.Fields(0).Value)
		Else
			Return 0
		End If
	End Function
End Class
