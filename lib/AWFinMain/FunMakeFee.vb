''' <summary>Expands a fee template (MTFeeGroup and its TsInputFee rows) for one order.</summary>
Public Class FunMakeFee
    Inherits AWSysBase.SysBaseCargo
    Private objItems As New List(Of PriceFeeItem)

    Public ReadOnly Property PriceFeeItems() As List(Of PriceFeeItem)
        Get
            Return objItems
        End Get
    End Property

    ''' <summary>
    ''' One item per template row of strFeeGroupNo, priced for order lOrderBillID: Unit is the order's
    ''' measure that the row's UnitType names (0 for none), FeeAmount = Unit x UnitPrice but at least
    ''' MinFee. A group without rows gives False and ErrorMessage. lShareType and lOption are not used.
    ''' </summary>
    Public Function LoadFromFMSFeeGroup(ByVal strFeeGroupNo As String, ByVal lShareType As Integer, ByVal lOrderBillID As Integer, Optional ByVal lOption As Integer = 0) As Boolean
        objItems.Clear()
        Dim dtFee As DataTable = G_objService.DB_ExecSelectSQLTable("Select TsInputFee.* From MTFeeGroup Inner Join TsInputFee On MTFeeGroup.FeeGroupNo=TsInputFee.FeeGroupNo" &
            " Where MTFeeGroup.FeeGroupNo=@p0 Order By TsInputFee.TsInputFeeID", False, New Object() {strFeeGroupNo})
        If dtFee Is Nothing OrElse dtFee.Rows.Count = 0 Then ErrorMessage = "费用模板" & strFeeGroupNo & "没有费用项目!" : Return False

        ' The order's measures by unit type: 1 pieces, 2 weight, 3 volume over its cargo items; Stock days in stock.
        Const lStock As Integer = AWSvcMain.SvcCbMain.SvcUnitTypeConstants.Stock
        Dim cUnits(lStock) As Decimal
        Dim rsTmp As ADODB.Recordset = G_objService.DB_ExecSelectSQL("Select Sum(CargoItemQty) As Qty, Sum(CargoItemWT) As WT, Sum(CargoItemVol) As Vol From TrkCargoItem Where OrderBillID=@p0", False, New Object() {lOrderBillID})
        cUnits(1) = G_objService.SB_MyVal(rsTmp.Fields("Qty").Value)
        cUnits(2) = G_objService.SB_MyVal(rsTmp.Fields("WT").Value)
        cUnits(3) = G_objService.SB_MyVal(rsTmp.Fields("Vol").Value)
        rsTmp = G_objService.DB_ExecSelectSQL("Select Max(StockDate) As InDate, Max(StockOutDate) As OutDate From SvcOrderStock Inner Join SvcOrderBill" &
            " On SvcOrderBill.OrderStockID=SvcOrderStock.OrderStockID Where SvcOrderBill.OrderBillID=@p0", False, New Object() {lOrderBillID})
        Dim dtIn As Date = G_objService.DB_MyDate(rsTmp.Fields("InDate").Value)
        Dim dtOut As Date = G_objService.DB_MyDate(rsTmp.Fields("OutDate").Value)
        ' Goods not yet out are counted up to now.
        If dtOut.Year = 1900 Then dtOut = Now
        If dtIn.Year > 1900 Then cUnits(lStock) = DateDiff(DateInterval.Day, dtIn, dtOut)

        For Each drRow As DataRow In dtFee.Rows
            Dim objItem As New PriceFeeItem With {
                .FeeObjectNo = G_objService.SB_MyTrim(drRow("FeeObjectNo")),
                .FeeTypeNo = G_objService.SB_MyTrim(drRow("FeeTypeNo")),
                .UnitPrice = G_objService.SB_MyVal(drRow("UnitPrice")),
                .CurrencyType = G_objService.SB_MyVal(drRow("CurrencyType")),
                .AccountType = G_objService.SB_MyVal(drRow("AccountType")),
                .FeeNote = G_objService.SB_MyTrim(drRow("FeeNote")),
                .FeePayType = G_objService.SB_MyVal(drRow("FeePayType")),
                .ClassNo = G_objService.SB_MyTrim(drRow("ClassNo")),
                .TaxAmount = G_objService.SB_MyVal(drRow("TaxAmount")),
                .UnitType = G_objService.SB_MyVal(drRow("UnitType")),
                .CreditDebitType = G_objService.SB_MyVal(drRow("CreditDebitType")),
                .ProfitCenterNo = G_objService.SB_MyTrim(drRow("ProfitCenterNo")),
                .StkFromDayCount = G_objService.SB_MyVal(drRow("StkFromDayCount")),
                .StkToDayCount = G_objService.SB_MyVal(drRow("StkToDayCount"))}
            If objItem.UnitType > 0 And objItem.UnitType <= lStock Then objItem.Unit = cUnits(objItem.UnitType)
            objItem.FeeAmount = Math.Max(objItem.Unit * objItem.UnitPrice, CDec(G_objService.SB_MyVal(drRow("MinFee"))))
            objItems.Add(objItem)
        Next
        Return True
    End Function
End Class
