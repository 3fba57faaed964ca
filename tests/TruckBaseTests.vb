Imports BaseStock = Fennoza.AWTruckBase.TrkStock
Imports Status = Fennoza.AWSysBase.SysConst.SysObjStatusConstants

''' <summary>The save cycle that every AWTruckBase data class shares, through TrkStock.</summary>
Public Class TruckBaseTests
    <Fact>
    Public Sub SaveCycleInsertsUpdatesSkipsCleanLoadsAndDeletes()
        Dim objSvc = NewServer()
        Dim strRow As String = "Select StockSiteNo From TrkStock Where TrkStockID="

        ' A new object inserts and gets the key the database gave it.
        Dim oStock As New BaseStock
        Assert.True(oStock.SetService(objSvc))
        Assert.Equal(Status.SYS_OBJ_STATUS_NEW, oStock.ObjStatus)
        Assert.Equal(-1, oStock.TrkStockID)
        oStock.OrderBillID = 7
        oStock.StockSiteNo = "S01"
        oStock.StockInDate = #2026-01-02 03:04:05#
        Assert.True(oStock.SaveToDB(), oStock.ErrorMessage)
        Dim lKey As Integer = oStock.TrkStockID
        Assert.True(lKey > 0)
        Assert.Equal(Status.SYS_OBJ_STATUS_CLEAN, oStock.ObjStatus)

        ' Another object loads the row back, CLEAN.
        Dim oLoaded As New BaseStock
        oLoaded.SetService(objSvc)
        Assert.True(oLoaded.LoadFromDB(lKey), oLoaded.ErrorMessage)
        Assert.Equal(Status.SYS_OBJ_STATUS_CLEAN, oLoaded.ObjStatus)
        Assert.Equal(7, oLoaded.OrderBillID)
        Assert.Equal("S01", oLoaded.StockSiteNo)
        Assert.Equal(#2026-01-02 03:04:05#, oLoaded.StockInDate)

        ' A changed property makes it DIRTY and SaveToDB updates the row.
        oLoaded.StockSiteNo = "S02"
        Assert.Equal(Status.SYS_OBJ_STATUS_DIRTY, oLoaded.ObjStatus)
        Assert.True(oLoaded.SaveToDB(), oLoaded.ErrorMessage)
        Assert.Equal("S02", CStr(Scalar(objSvc, strRow & lKey)))
        Assert.Equal(1L, Scalar(objSvc, "Select Count(*) From TrkStock"))

        ' An unchanged (CLEAN) object writes nothing: a change made behind its back stays.
        Exec(objSvc, "Update TrkStock Set StockSiteNo='X' Where TrkStockID=" & lKey)
        oLoaded.StockSiteNo = "S02"
        Assert.Equal(Status.SYS_OBJ_STATUS_CLEAN, oLoaded.ObjStatus)
        Assert.True(oLoaded.SaveToDB())
        Assert.Equal("X", CStr(Scalar(objSvc, strRow & lKey)))

        ' A missing key loads nothing and leaves a cleared object.
        Dim oMissing As New BaseStock
        oMissing.SetService(objSvc)
        Assert.False(oMissing.LoadFromDB(lKey + 100))
        Assert.Equal(-1, oMissing.TrkStockID)
        Assert.Equal(Status.SYS_OBJ_STATUS_NEW, oMissing.ObjStatus)

        ' Delete removes the row and clears the object.
        Assert.True(oLoaded.Delete(), oLoaded.ErrorMessage)
        Assert.Null(Scalar(objSvc, strRow & lKey))
        Assert.Equal(-1, oLoaded.TrkStockID)
        Assert.Equal(Status.SYS_OBJ_STATUS_NEW, oLoaded.ObjStatus)
        Assert.False(oStock.LoadFromDB())
    End Sub
End Class
