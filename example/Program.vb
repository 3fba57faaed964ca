''' <summary>
''' The host's part: a fresh database, a connected and logged-in SysServer, then one order taken
''' from booking to a closed car bill through the project's classes.
''' </summary>
Module Program
    Sub Main()
        ' The database file sits in the temp folder under a fixed name, so every run reuses the
        ' same path.
        Dim strFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "awtruck-example.db")
        ' File.Delete does not throw when the file is absent, so the first run and every later run
        ' start from an empty database.
        IO.File.Delete(strFile)
        Dim objSvc As New SysServer
        objSvc.DB_Connect("Data Source=" & strFile & ";Pooling=False")
        ' The schema script from the program's own folder must run before any insert below, since
        ' all later statements need its tables.
        objSvc.DB_ExecUpdateSQL(IO.File.ReadAllText(IO.Path.Combine(AppContext.BaseDirectory, "schema.sql")))
        objSvc.LG_SetParaStr(SysConst.LGParaType.PerNo, "P01")
        ' SH01 is also inserted into MTSite below and used for the stock-in, so the logged-in site
        ' and the stock site agree.
        objSvc.LG_SetParaStr(SysConst.LGParaType.LocSiteNo, "SH01")
        ' Master rows a user keys in elsewhere.
        objSvc.DB_ExecUpdateSQL("Insert Into MTCity (CityNo, ProvinceNo, CityNameC) Values ('SH', 'P31', '上海'), ('BJ', 'P11', '北京');" &
            "Insert Into MTSite (SiteNo, SiteNameC) Values ('SH01', '上海仓'), ('0002', '中转仓');" &
            "Insert Into SysSystemValue (ParaID, ParaValue) Values (26010, 'PRE'), (26011, 'RCV')")

        Dim objOrder As New TrkOrderBill
        objOrder.SetService(objSvc)
        objOrder.Obj_Port.LoadCityNo = "SH"
        objOrder.Obj_Port.DestCityNo = "BJ"
        objOrder.Obj_Shipper.Shipper = "ACME"
        objOrder.SaveToDB()
        ' The ID is read only after SaveToDB, when the order row and its key exist.
        Dim lOrderBillID As Integer = objOrder.Obj_OrderBill.OrderBillID
        ' These updates go straight to the tables, so the values objOrder holds in memory do not
        ' see them.
        objSvc.DB_ExecUpdateSQL("Update SvcOrderBill Set OBLInnerType=182 Where OrderBillID=" & lOrderBillID & ";" &
            "Update SvcOrderShipper Set ShipperNo='C001' Where OrderShipperID=" & objOrder.Obj_OrderBill.OrderShipperID)

        Dim objCargo As New TrkCargoItem
        objCargo.SetService(objSvc)
        objCargo.OrderBillID = lOrderBillID
        objCargo.CargoItemQty = 10
        objCargo.CargoItemWT = 500
        objCargo.CargoItemVol = 2
        objCargo.SaveToDB()
        ' Arguments are evaluated left to right, so MakeStatusCommit runs after the code and
        ' provinces for this line are read.
        Console.WriteLine("Order {0} ({1}), province {2} -> {3}, committed: {4}", lOrderBillID, objOrder.Obj_OrderBill.OrderBillCode,
            objOrder.Obj_Port.LoadProvinceNo, objOrder.Obj_Port.DestProvinceNo, objOrder.MakeStatusCommit(lOrderBillID))

        Dim objStock As New TrkStock
        objStock.SetService(objSvc)
        Console.WriteLine("Stock-in at SH01: {0}", objStock.SubMakeStkInCargoItem("SH01", 0, objCargo.TrkCargoItemID, -1, -1, -1, -1))
        ' Takes the key of the first TrkStock row the query returns for SH01; in the fresh
        ' database that is the row the stock-in above produced.
        Dim lTrkStockID As Integer = objSvc.SB_MyVal(objSvc.DB_ExecSelectSQL("Select TrkStockID From TrkStock Where StockSiteNo='SH01'").Fields(0).Value)

        Dim objCarBill As New TrkCarBill_Status
        objCarBill.SetService(objSvc)
        Dim lTrkCarBillID As Integer = objCarBill.MakeCarStock(CStr(lTrkStockID))
        For Each lStatus As Integer In New Integer() {5, 35, 80, 200}
            ' ErrorMessage is read after MakeCarStowage in the same call, so it shows the message
            ' left by that status step.
            Console.WriteLine("Car bill {0} to status {1}: {2} {3}", lTrkCarBillID, lStatus, objCarBill.MakeCarStowage(lTrkCarBillID, lStatus), objCarBill.ErrorMessage)
        Next
        Console.WriteLine("Closed: {0} {1}", objCarBill.SubCarBillClose(lTrkCarBillID, 1), objCarBill.ErrorMessage)

        ' Reloading makes CarBillStatus reflect what the status steps and the close wrote to the
        ' database.
        objCarBill.LoadFromDB(lTrkCarBillID)
        Dim rs As ADODB.Recordset = objSvc.DB_ExecSelectSQL("Select CarBillFlowNo, CarTotalQty, CarTotalWT, CarTotalVol From TrkCarBill Where TrkCarBillID=" & lTrkCarBillID)
        Console.WriteLine("Car bill {0}: flow {1}, status {2}, totals {3} pcs {4} kg {5} m3", lTrkCarBillID, rs.Fields("CarBillFlowNo").Value,
            objCarBill.CarBillStatus, rs.Fields("CarTotalQty").Value, rs.Fields("CarTotalWT").Value, rs.Fields("CarTotalVol").Value)
        ' Reads the order's status from the table once the car bill is closed.
        rs = objSvc.DB_ExecSelectSQL("Select StatusOrderBillType From SvcOrderBill Where OrderBillID=" & lOrderBillID)
        Console.WriteLine("Order {0} status: {1}", lOrderBillID, rs.Fields(0).Value)
    End Sub
End Module
