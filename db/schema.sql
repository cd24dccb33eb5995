-- Tables of ShowBudget1.aspx and its data layer: plain SQL that SQL Server and PostgreSQL both accept.
-- Dates are 'yyyy/MM/dd' text; years are ROC years (calendar year - 1911); codCodeVer is the code version (a year).
CREATE TABLE sysMenu (mnuMenuID varchar(20) NOT NULL PRIMARY KEY, mnuMenuName varchar(50));
CREATE TABLE basTeam (temTeamNo varchar(10) NOT NULL PRIMARY KEY, temTeamName varchar(50));
CREATE TABLE basUnit (untUnitNo varchar(10) NOT NULL PRIMARY KEY, untUnitName varchar(50), temTeamNo varchar(10));
-- 用途別, 科目來源, 事務 (of a department), plans (a child plan's code starts with its parent's) and outlay codes
CREATE TABLE codAccKind (ackAccKind varchar(10) NOT NULL PRIMARY KEY, ackAccKindName varchar(50));
CREATE TABLE codBgtSource (codCodeVer int NOT NULL, bgsBgtSourceCode varchar(10) NOT NULL, bgsBgtSourceName varchar(50),
    PRIMARY KEY (codCodeVer, bgsBgtSourceCode));
CREATE TABLE codBiz (codCodeVer int NOT NULL, bizBizCode varchar(10) NOT NULL, bizBizName varchar(50), untUnitNo varchar(10),
    PRIMARY KEY (codCodeVer, bizBizCode));
CREATE TABLE codPlanCode (codCodeVer int NOT NULL, plnPlanCode varchar(20) NOT NULL, plnPlanName varchar(50), plnLevel int,
    plnCreateDate varchar(10), plnStopFlag varchar(1), plnStopDate varchar(10), PRIMARY KEY (codCodeVer, plnPlanCode));
CREATE TABLE codOutlayCode (codCodeVer int NOT NULL, oulOutlayCode varchar(20) NOT NULL, oulOutlayName varchar(50),
    PRIMARY KEY (codCodeVer, oulOutlayCode));
-- Budget rows of work year bgtYear on code version bgtOutlayYear, and their monthly allocations
CREATE TABLE bgtBudget (bgtNo int NOT NULL PRIMARY KEY, bgtYear int NOT NULL, bgtOutlayYear int NOT NULL,
    bgtBgtUnitNo varchar(10), bgtWorkUnitNo varchar(10), bgtBgtSourceCode varchar(10), bgtAccKind varchar(10),
    bgtBizCode varchar(10), bgtPlanCode varchar(20), bgtOutlayCode varchar(20), bgtKind varchar(1), bgtSubKind varchar(1),
    bgtMoney decimal(14,0), bgtFreezeMoney decimal(14,0), bgtSavingMoney decimal(14,0), bgtCutMoney decimal(14,0),
    bgtDate varchar(10));
CREATE TABLE bgtBudgetMonth (bgtNo int NOT NULL, bgtmMonth int NOT NULL, bgtmMoney decimal(14,0), PRIMARY KEY (bgtNo, bgtmMonth));
-- Documents (acmStatus: 10/1 visa, 60/6 pay) and their visa lines with the amounts they carry
CREATE TABLE actMain (acmYear int NOT NULL, acmNo int NOT NULL, acmBgtUnitNo varchar(10), acmWorkUnitNo varchar(10),
    acmStatus varchar(2), acmDate varchar(10), PRIMARY KEY (acmYear, acmNo));
CREATE TABLE actVisa (acmYear int NOT NULL, acmNo int NOT NULL, acvSeq int NOT NULL, acvOutlayYear int,
    acvBgtSourceCode varchar(10), acvAccKind varchar(10), acvBizCode varchar(10), acvPlanCode varchar(20),
    acvOutlayCode varchar(20), acvPayMoney decimal(14,0), acvTempMoney decimal(14,0), acvSignMoney decimal(14,0),
    acvAwardMoney decimal(14,0), acvSurplusMoney decimal(14,0), acvReturnMoney decimal(14,0), PRIMARY KEY (acmYear, acmNo, acvSeq));
