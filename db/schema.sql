-- The database of Fennoza.AWTruckMain, in plain SQL that the SQLite stand-in runs.
-- Keys are assigned by the database; numbers default to 0, text to '', dates to '1900-01-01'.

-- System tables that SysServer reads and writes.
create table SysSystemValue (ParaID integer primary key, ParaValue text default '');
create table SysFlowNo (FlowType integer primary key, LastNo integer default 0);
create table SysConstant (ConstType integer, ConstValue integer, ConstName text default '', primary key (ConstType, ConstValue));

-- Display names of the car-bill statuses (8000000) and the order statuses (8000001).
insert into SysConstant (ConstType, ConstValue, ConstName) values
 (8000000, 0, '未装车'), (8000000, 5, '已配载'), (8000000, 10, '已准备装车'), (8000000, 30, '开始装车'),
 (8000000, 20, '完成装车'), (8000000, 25, '已完成出门单'), (8000000, 35, '已起运'), (8000000, 50, '在途'),
 (8000000, 90, '卸货'), (8000000, 215, '完成'), (8000000, 220, '作废'),
 (8000001, 0, '保存未提交'), (8000001, 5, '已接单'), (8000001, 10, '货物已装车'), (8000001, 15, '货物已起运'),
 (8000001, 20, '货物已到达'), (8000001, 25, '货物已装车'), (8000001, 30, '已装车完成'), (8000001, 40, '到达中转仓库'),
 (8000001, 45, '提货车辆已到达，准备卸货'), (8000001, 50, '货物已起运'), (8000001, 55, '货物已到达目的地仓库'),
 (8000001, 60, '未创建配送调度单'), (8000001, 65, '已创建配送调度单'), (8000001, 74, '已创建配送调度单'),
 (8000001, 75, '提货车辆已到达目的仓库'), (8000001, 85, '货物已配载'), (8000001, 90, '配送车辆起运到客户'),
 (8000001, 95, '配送车辆到达客户目的地'), (8000001, 100, '配送车辆卸货开始'), (8000001, 105, '配送车辆卸货结束'),
 (8000001, 199, '部分确认签收'), (8000001, 200, '确认签收'), (8000001, 215, '订单完全完成'), (8000001, 300, '订单作废');

-- The TMS log (modSysLog.G_MakeLogTMS).
create table TrkLogTMS (TrkLogTMSID integer primary key, LogType integer default 0, LogNote text default '', OrderBillID integer default 0,
 TrkCarBillID integer default 0, TrkProcessID integer default 0, TrkTransBillID integer default 0, LogPersonNo text default '', LogDate text default '1900-01-01');

-- The truck tables (lib/AWTruckBase and the project's TrkDriver, TsObjAddressContact): every column
-- that the project's SQL names and those behind the data-class properties.
create table TrkCarBill (TrkCarBillID integer primary key, CarBillStatus integer default 0,
 CarBillType integer default 0, CarBillOpType integer default 0, CarBillFlowNo text default '',
 CarBillBarCode text default '', CarBillLinerNo text default '', LocDestNo text default '',
 LocLoadNo text default '', OPNote text default '', TruckCarrierNo text default '',
 ReceiptType integer default 0, CarTypeNo integer default 0, CarTotalWT numeric default 0,
 OrderBillID integer default 0, CarBillSiteNo text default '', CarTotalQty numeric default 0,
 CarTotalVol numeric default 0, CarSealCode text default '', CarActDepartDate text default '1900-01-01',
 CarActArrDate text default '1900-01-01', CarOverFlag integer default 0,
 CarOverDate text default '1900-01-01', CarOverPersonNo text default '', CarBillNote text default '');
create table TrkCarLiner (TrkCarLinerID integer primary key, TrkCarBillID integer default 0,
 LinerSiteIdx integer default 0, LinerSiteNo text default '', LinerSiteType integer default 0,
 MakingDate text default '1900-01-01', MakingPersonNo text default '');
create table TrkCargoItem (TrkCargoItemID integer primary key, OrderBillID integer default 0,
 TrkCargoNo text default '', TrkCargoName text default '', CargoItemQty numeric default 0,
 CargoItemWT numeric default 0, CargoItemVol numeric default 0, CargoItemPkgQty numeric default 0,
 CargoItemPerWT numeric default 0, CargoItemPerVol numeric default 0, CargoItemCodeNo text default '',
 CargoItemGetQty numeric default 0, CargoItemOverQty numeric default 0, CargoItemBadQty numeric default 0,
 CargoItemBadWT numeric default 0, CargoItemBadVol numeric default 0);
create table TrkPallet (TrkPalletID integer primary key, OrderBillID integer default 0,
 PalletFlowCode text default '', PalletBarCode text default '', PalletCargoNos text default '',
 PalletCargoNames text default '', LocationNo text default '', MakingDate text default '1900-01-01',
 MakingPersonNo text default '', PalletPcsQty numeric default 0);
create table TrkPalletDtl (TrkPalletDtlID integer primary key, TrkPalletID integer default 0,
 TrkCargoItemID integer default 0, PalletDtlQty numeric default 0, PalletDtlPkgQty numeric default 0,
 MakingDate text default '1900-01-01', MakingPersonNo text default '');
create table TrkStock (TrkStockID integer primary key, OrderBillID integer default 0,
 StockSiteIdx integer default 0, StockSiteNo text default '', StockSiteType integer default 0,
 StockCompanyNo text default '', StockFlowNo text default '', StockInDate text default '1900-01-01',
 StockInQty numeric default 0, StockOutQty numeric default 0, MakingDate text default '1900-01-01',
 MakingPersonNo text default '');
create table TrkStockDetail (TrkStockDetailID integer primary key, TrkStockID integer default 0,
 TrkStockItemID integer default 0, TrkCargoItemID integer default 0, TrkTransItemID integer default 0,
 FromStockDetailID integer default 0, StockDtlInOutType integer default 0, StockDtlType integer default 0,
 StockCvtFlag integer default 0, StockDtlQty numeric default 0, StockDtlWT numeric default 0,
 StockDtlVol numeric default 0, StockDtlBadQty numeric default 0, StockDtlBadWT numeric default 0,
 StockDtlBadVol numeric default 0, MakingDate text default '1900-01-01', MakingPersonNo text default '');
create table TrkStockItem (TrkStockItemID integer primary key, TrkStockID integer default 0,
 TrkCargoItemID integer default 0, StockItemStkType integer default 0, StockItemInQty numeric default 0,
 StockItemInWT numeric default 0, StockItemInVol numeric default 0, StockItemOutQty numeric default 0,
 StockItemOutWT numeric default 0, MakingDate text default '1900-01-01', MakingPersonNo text default '',
 StockItemOutVol numeric default 0, StockItemBadInQty numeric default 0, StockItemBadInQWT numeric default 0,
 StockItemBadInVol numeric default 0);
create table TrkTrace (TrkTraceID integer primary key, OrderBillID integer default 0,
 TrkCarBillID integer default 0, CurrOBLStatus integer default 0, CurrCBLStatus integer default 0,
 TraceFromType integer default 0, TraceAddress text default '', TraceNote text default '',
 TrcLongitude numeric default 0, TrcLatitude numeric default 0, TraceVisType integer default 0,
 ShowDate text default '1900-01-01', MakingDate text default '1900-01-01', MakingPersonNo text default '',
 MakingWX text default '');
create table TrkTransBill (TrkTransBillID integer primary key, OrderBillID integer default 0,
 TrkCarBillID integer default 0, TransBillType integer default 0, TransSiteNo text default '',
 TransBillFlowNo text default '', TransBillStatus integer default 0, TransBillQty numeric default 0,
 TransBillWT numeric default 0, TransBillVol numeric default 0, MakingDate text default '1900-01-01',
 MakingPersonNo text default '', TransDepartDate text default '1900-01-01',
 TransBillArriQty numeric default 0, TransBillArriWT numeric default 0, TransBillArriVol numeric default 0,
 TansBillBadQty numeric default 0, TansBillBadWT numeric default 0, TansBillBadVol numeric default 0);
create table TrkTransItem (TrkTransItemID integer primary key, TrkTransBillID integer default 0,
 TrkCargoItemID integer default 0, TransItemQty numeric default 0, TransItemWT numeric default 0,
 TransItemVol numeric default 0, TransArriQty numeric default 0, TransArriWT numeric default 0,
 TransArriVol numeric default 0, TransItemBadQty numeric default 0, TransItemBadWT numeric default 0,
 TransItemBadVol numeric default 0, MakingDate text default '1900-01-01', MakingPersonNo text default '');
create table TsLinerSite (LinerSiteID integer primary key, LinerNo text default '',
 LinerSiteNo text default '', LinerSiteIdx integer default 0, LinerSiteType integer default 0);
create table TrkAccident (TrkAccidentID integer primary key, AcdOverDate text default '1900-01-01',
 AcdOverFlag integer default 0, AcdOverPersonNo text default '', AcdStatusType integer default 0);
create table TrkCarVerify (TrkCarVerifyID integer primary key, TrkCarBillID integer default 0);
create table TrkCargoBarCode (TrkCargoBarCodeID integer primary key, TrkCargoItemID integer default 0);
create table TrkDriver (TrkDriverID integer primary key, OrderBillID integer default 0, TrkCarBillID integer default 0,
 TrkTraceID integer default 0, MakingDate text default '1900-01-01', MakingPersonNo text default '',
 DriverName text default '', DriverMobile text default '', DriverCarCode text default '', DriverCarTypeNo text default '',
 DriverNote text default '', MakingWX text default '', DriverLongitude numeric default 0, DriverLatitude numeric default 0,
 DriverLocation text default '');
create table TsObjAddressContact (TsObjAddressContactID integer primary key, TsObjAddressID integer default 0,
 ContactNo text default '', ContactName text default '', ContactTel text default '', ContactMail text default '',
 ContactMobile text default '', ContactType integer default 0, MakingDate text default '1900-01-01',
 MakingPersonNo text default '', ValidFlag integer default 0, DeleteFlag integer default 0);

-- Orders and their parts (Fennoza.AWSvcMain).
create table SvcOrderBill (OrderBillID integer primary key, OrderBillCode text default '', SalesNo text default '',
 HBillID integer default 0, TruckBillID integer default 0, OrderCargoNameID integer default 0,
 OrderCustomID integer default 0, OrderCustomerID integer default 0, OrderQuantityID integer default 0,
 OrderSubQtyID integer default 0, OrderProfitID integer default 0, OrderShipperID integer default 0,
 OrderPortID integer default 0, OrderDangerID integer default 0, OrderStockID integer default 0,
 OrderDisVslvoyageID integer default 0, OrderSeaID integer default 0, OrderAirID integer default 0,
 OrderOperateID integer default 0, MstPayModeType integer default 0, MstPayModeName text default '',
 WholePartType integer default 0, AirSeaType integer default 0, StatusOrderBillType integer default 0,
 OBLInnerType integer default 0, ClassNo text default '', SubDepNo text default '', CusAgentNo text default '',
 MakingDate text default '1900-01-01', MBLNote text default '', VANType integer default 0, MOut1ID integer default 0,
 SingleType integer default 0);
create table SvcOrderCargoName (OrderCargoNameID integer primary key);
create table SvcOrderCustom (OrderCustomID integer primary key);
create table SvcOrderQuantity (OrderQuantityID integer primary key);
create table SvcOrderProfit (OrderProfitID integer primary key);
create table SvcOrderAir (OrderAirID integer primary key);
create table SvcOrderSea (OrderSeaID integer primary key);
create table SvcOrderDanger (OrderDangerID integer primary key);
create table SvcDisVslvoyage (OrderDisVslvoyageID integer primary key);
create table SvcOrderCustomer (OrderCustomerID integer primary key, FixDocIndex integer default 0);
create table SvcOrderShipper (OrderShipperID integer primary key, ShipperNo text default '', Shipper text default '',
 ShipperPersonNo text default '', Shippertel text default '', ShipperFax text default '', Consignee text default '',
 ConsigneePerson text default '', ConsigneeTel text default '', ConsigneeTax text default '');
create table SvcOrderPort (OrderPortID integer primary key, LoadProvinceNo text default '',
 LoadCityNo text default '', LoadAreaNo text default '', DestProvinceNo text default '', DestCityNo text default '',
 DestAreaNo text default '');
create table SvcOrderStock (OrderStockID integer primary key, StockNote text default '',
 StockDate text default '1900-01-01', StockOutDate text default '1900-01-01');
create table SvcHBill (HBillID integer primary key, BLSalesNo text default '', HBillNote text default '');
create table SvcTruckBill (TruckBillID integer primary key, TruckBillCode text default '',
 TrkQtyCount numeric default 0, TrkWeightCount numeric default 0, TrkVolumnCount numeric default 0);
create table SvcTruckConBill (TruckConBillID integer primary key, TruckBillID integer default 0,
 TruckConBillQty numeric default 0, TruckConBillWt numeric default 0, TruckConBillVol numeric default 0);
create table SvcOrderOperate (OrderOperateID integer primary key, OP1Flag integer default 0,
 OP1Date text default '1900-01-01', OP1PersonNo text default '', OP2Flag integer default 0,
 OP2Date text default '1900-01-01', OP2PersonNo text default '', OP3Flag integer default 0,
 OP3Date text default '1900-01-01', OP3PersonNo text default '', OP4Flag integer default 0,
 OP4Date text default '1900-01-01', OP4PersonNo text default '', OP5Flag integer default 0,
 OP5Date text default '1900-01-01', OP5PersonNo text default '', OP6Flag integer default 0,
 OP6Date text default '1900-01-01', OP6PersonNo text default '', OP7Flag integer default 0,
 OP7Date text default '1900-01-01', OP7PersonNo text default '', OP8Flag integer default 0,
 OP8Date text default '1900-01-01', OP8PersonNo text default '', OP9Flag integer default 0,
 OP9Date text default '1900-01-01', OP9PersonNo text default '', OP10Flag integer default 0,
 OP10Date text default '1900-01-01', OP10PersonNo text default '', OP11Flag integer default 0,
 OP11Date text default '1900-01-01', OP11PersonNo text default '', OP12Flag integer default 0,
 OP12Date text default '1900-01-01', OP12PersonNo text default '', OP13Flag integer default 0,
 OP13Date text default '1900-01-01', OP13PersonNo text default '', OP14Flag integer default 0,
 OP14Date text default '1900-01-01', OP14PersonNo text default '', OP15Flag integer default 0,
 OP15Date text default '1900-01-01', OP15PersonNo text default '', OP16Flag integer default 0,
 OP16Date text default '1900-01-01', OP16PersonNo text default '', OP17Flag integer default 0,
 OP17Date text default '1900-01-01', OP17PersonNo text default '', OP18Flag integer default 0,
 OP18Date text default '1900-01-01', OP18PersonNo text default '', OP19Flag integer default 0,
 OP19Date text default '1900-01-01', OP19PersonNo text default '', OP20Flag integer default 0,
 OP20Date text default '1900-01-01', OP20PersonNo text default '');
create table SvcOrderNode (OrderNodeID integer primary key, OrderBillID integer default 0,
 TrkCarBillID integer default 0, OrderNodeActualDate text default '1900-01-01', OrderNode1Flag integer default 0,
 OrderNode1PersonNo text default '', OrderNode1Date text default '1900-01-01', OrderNode2Flag integer default 0,
 OrderNode2PersonNo text default '', OrderNode2Date text default '1900-01-01',
 OrderNode2ActualDate text default '1900-01-01', OrderNode3Flag integer default 0,
 OrderNode3PersonNo text default '', OrderNode3Date text default '1900-01-01',
 OrderNode3ActualDate text default '1900-01-01', OrderNode4Flag integer default 0,
 OrderNode4PersonNo text default '', OrderNode4Date text default '1900-01-01',
 OrderNode4ActualDate text default '1900-01-01', OrderNode5Flag integer default 0,
 OrderNode5PersonNo text default '', OrderNode5Date text default '1900-01-01',
 OrderNode5ActualDate text default '1900-01-01', OrderNode6Flag integer default 0,
 OrderNode6PersonNo text default '', OrderNode6Date text default '1900-01-01',
 OrderNode6ActualDate text default '1900-01-01', OrderNode7Flag integer default 0,
 OrderNode7PersonNo text default '', OrderNode7Date text default '1900-01-01',
 OrderNode7ActualDate text default '1900-01-01', OrderNode8Flag integer default 0,
 OrderNode8PersonNo text default '', OrderNode8Date text default '1900-01-01',
 OrderNode8ActualDate text default '1900-01-01', OrderNode9Flag integer default 0,
 OrderNode9PersonNo text default '', OrderNode9Date text default '1900-01-01',
 OrderNode9ActualDate text default '1900-01-01', OrderNode10Flag integer default 0,
 OrderNode10PersonNo text default '', OrderNode10Date text default '1900-01-01',
 OrderNode10ActualDate text default '1900-01-01');
create table TsObjAddress (TsObjAddressID integer primary key, AddressContact text default '',
 AddressTel text default '', AddressMobile text default '', ProvinceNo text default '', CityNo text default '',
 AreaNo text default '', DeliverAddress text default '');

-- Fees and accounts (Fennoza.AWFinMain); SvcAccount has no TrkCarBillID. MTExchRate holds currency rates by date.
create table SvcAccount (AccountID integer primary key, OrderBillID integer default 0, InnerType integer default 0,
 SectionNo text default '', FeeObjectNo text default '', FeeTypeNo text default '', UnitPrice numeric default 0,
 Unit numeric default 0, UnitType integer default 0, TotalFeeAmount numeric default 0, TaxRateType integer default 0,
 TotalTaxAmount numeric default 0, TaxAmount numeric default 0, CurrencyType integer default 0,
 ExchangeRate numeric default 0, AccountType integer default 0, AccountNote text default '',
 CreditDebitType integer default 0, Costcenter text default '', ExternalAuthority integer default 0,
 ConfirmFlag integer default 0, ConfirmDate text default '1900-01-01', ConfirmPersonNo text default '',
 LatestDate text default '1900-01-01', LatestPersonNo text default '', MakingDate text default '1900-01-01',
 MakingPersonNo text default '', DepartmentNo text default '', FinCloseFlag integer default 0);
create table SvcOrderFee (OrderFeeID integer primary key, AccountID integer default 0, OrderBillID integer default 0,
 TrkCarBillID integer default 0, FeeObjectNo text default '', FeeTypeNo text default '', UnitPrice numeric default 0,
 Unit numeric default 0, FeeAmount numeric default 0, InitAmount numeric default 0, CurrencyType integer default 0,
 AccountType integer default 0, FeeNote text default '', FeePayType integer default 0, ClassNo text default '',
 CreditDebitType integer default 0, LatestDate text default '1900-01-01', LatestPersonNo text default '',
 MakingDate text default '1900-01-01', MakingPersonNo text default '', DepartmentNo text default '');
create table MTExchRate (MTExchRateID integer primary key, CurrencyType integer default 0,
 RateDate text default '1900-01-01', ExchRate numeric default 0);
create table TsInputFee (TsInputFeeID integer primary key, FeeGroupNo text default '', FeeObjectNo text default '',
 FeeTypeNo text default '', UnitType integer default 0, UnitPrice numeric default 0, UnitPriceCC numeric default 0,
 MinFee numeric default 0, TaxAmount numeric default 0, StkFromDayCount numeric default 0,
 StkToDayCount numeric default 0, CurrencyType integer default 0, AccountType integer default 0,
 FeeNote text default '', FeePayType integer default 0, ClassNo text default '', CreditDebitType integer default 0,
 ProfitCenterNo text default '');

-- Master tables, keyed by their codes.
create table MTProvince (ProvinceNo text primary key, ProvinceNameC text default '');
create table MTCity (CityNo text primary key, ProvinceNo text default '', CityNameC text default '');
create table MTArea (AreaNo text primary key, AreaNameC text default '');
create table MTSite (SiteNo text primary key, SiteNameC text default '');
create table MTMaterial (MaterialNo text primary key, MaterialNameC text default '');
create table MTObject (ObjectNo text primary key, ObjectNameC text default '', ValidFlag integer default 0);
create table MTFeeType (FeeTypeNo text primary key, FeeTypeNameC text default '', ValidFlag integer default 0, InnerType integer default 0);
create table MTLiner (LinerNo text primary key, LinerNameC text default '');
create table MTFeeGroup (FeeGroupNo text primary key, LinerNo text default '', CustomerNo text default '', InnerType integer default 0, FeeGroupType integer default 0);
