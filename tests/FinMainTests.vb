Imports Fennoza.AWFinMain

Public Class FinMainTests
    <Fact>
    Public Sub FinFeeSavesConfirmsAndDeletesFeeWithItsAccount()
        Dim objSvc = NewServer()
        Dim objFin As New FinFee
        Assert.True(objFin.SetService(objSvc))
        objFin.Obj_Acc.FeeTypeNo = "12"
        Assert.True(objFin.SaveToDBNew(), objFin.ErrorMessage)
        ' ClearData resets the fee so the second save writes a second fee and account pair. The
        ' counts after the delete rely on there having been two.
        objFin.ClearData()
        objFin.Obj_Acc.FeeTypeNo = "13"
        Assert.True(objFin.SaveToDBNew(), objFin.ErrorMessage)
        Const strJoin As String = "From SvcOrderFee Inner Join SvcAccount On SvcOrderFee.AccountID=SvcAccount.AccountID "
        ' The fee ID is found by joining to its account by FeeTypeNo, because the saved object's
        ' IDs are not read back here.
        Dim lFeeID = CInt(Scalar(objSvc, "Select OrderFeeID " & strJoin & "Where SvcAccount.FeeTypeNo='12'"))

        Assert.True(objFin.ChangeConfirmFlag(lFeeID, 1), objFin.ErrorMessage)
        ' Only the account of fee 12 may carry ConfirmFlag 1, or the scalar would be ambiguous.
        Assert.Equal("12", CStr(Scalar(objSvc, "Select FeeTypeNo From SvcAccount Where ConfirmFlag=1")))

        ' The other fee and its account stay.
        Assert.True(objFin.Delete(lFeeID), objFin.ErrorMessage)
        Assert.Equal("13", CStr(Scalar(objSvc, "Select SvcAccount.FeeTypeNo " & strJoin)))
        Assert.Equal(1, CInt(Scalar(objSvc, "Select Count(*) From SvcAccount")))
        Assert.Equal(1, CInt(Scalar(objSvc, "Select Count(*) From SvcOrderFee")))
        ' Deleting an ID that is already gone returns False.
        Assert.False(objFin.Delete(lFeeID))
    End Sub

    <Fact>
    Public Sub FeeAmountIsUnitTimesPriceButAtLeastMinFee()
        Dim objSvc = NewServer()
        Exec(objSvc, "Insert Into MTFeeGroup (FeeGroupNo) Values ('G1');" &
             "Insert Into TsInputFee (FeeGroupNo, FeeTypeNo, UnitType, UnitPrice, MinFee) Values ('G1', '1', 2, 0.5, 100), ('G1', '2', 1, 3, 100);" &
             "Insert Into TrkCargoItem (OrderBillID, CargoItemQty, CargoItemWT) Values (5, 4, 1000), (5, 6, 200), (6, 50, 50)")
        Dim objMake As New FunMakeFee
        objMake.SetService(objSvc)
        ' Only order 5's cargo is summed, so order 6's 50 pieces are ignored. UnitType 2 prices
        ' weight (1000+200) and UnitType 1 prices pieces (4+6).
        Assert.True(objMake.LoadFromFMSFeeGroup("G1", 0, 5), objMake.ErrorMessage)
        ' Weight 1200 x 0.5 = 600; 10 pieces x 3 = 30 is lifted to the minimum fee.
        Assert.Equal({600D, 100D}, objMake.PriceFeeItems.Select(Function(o) o.FeeAmount).ToArray())
        Assert.Equal(10D, objMake.PriceFeeItems(1).Unit)
        ' An unknown group returns False and sets a message.
        Assert.False(objMake.LoadFromFMSFeeGroup("NONE", 0, 5))
        Assert.NotEqual("", objMake.ErrorMessage)
    End Sub
End Class
