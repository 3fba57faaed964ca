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
