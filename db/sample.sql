-- Sample rows to try the page on. The start script fills in {Y} (this ROC year), {Y0} (the year before) and
-- {CY} (this calendar year) when it loads them.
INSERT INTO sysMenu VALUES ('ACT001', '預算執行');
INSERT INTO basTeam VALUES ('T1', '業務組'), ('T2', '行政組');
INSERT INTO basUnit VALUES ('D01', '企劃處', 'T1'), ('D02', '工務處', 'T1'), ('D03', '秘書室', 'T2');
INSERT INTO codAccKind VALUES ('1', '經常門'), ('2', '資本門');
INSERT INTO codBgtSource VALUES ({Y}, '0', '本年度預算'), ({Y}, '5', '第二預備金'), ({Y}, '80', '以前年度保留');
INSERT INTO codBiz VALUES ({Y}, 'B1', '一般行政', 'D01'), ({Y}, 'B2', '工程管理', 'D02');
INSERT INTO codPlanCode (codCodeVer, plnPlanCode, plnPlanName, plnLevel) VALUES ({Y}, 'A01', '施政計畫', 1),
    ({Y}, 'A0101', '資訊業務', 2), ({Y}, 'A0102', '研究發展', 2), ({Y}, 'C01', '工程計畫', 1), ({Y0}, 'P01', '前期計畫', 1);
INSERT INTO codOutlayCode VALUES ({Y}, '0201', '業務費'), ({Y}, '0301', '設備及投資'), ({Y0}, '0201', '業務費');
-- bgtNo, year, outlay year, department, paying department, source, 用途別, 事務, plan, outlay, kind, subkind,
-- money, frozen, saved, cut, date
INSERT INTO bgtBudget VALUES
    (1, {Y}, {Y}, 'D01', 'D01', '0', '1', 'B1', 'A0101', '0201', NULL, NULL, 1000000, 10000, 5000, 2000, '{CY}/01/05'),
    (2, {Y}, {Y}, 'D01', 'D01', '5', '1', 'B1', 'A0101', '0201', NULL, NULL, 200000, 0, 0, 0, '{CY}/03/01'),
    (3, {Y}, {Y}, 'D01', 'D01', '0', '1', 'B1', 'A0101', '0201', '4', '0', -50000, 0, 0, 0, '{CY}/04/01'),
    (4, {Y}, {Y}, 'D01', 'D01', '0', '1', 'B1', 'A0101', '0201', '4', '1', 30000, 0, 0, 0, '{CY}/05/01'),
    (5, {Y}, {Y}, 'D01', 'D01', '0', '1', 'B1', 'A0101', '0201', '1', NULL, 70000, 0, 0, 0, '{CY}/01/05'),
    (6, {Y}, {Y}, 'D01', 'D01', '0', '1', 'B1', 'A0101', '0201', '2', NULL, 80000, 0, 0, 0, '{CY}/01/05'),
    (7, {Y}, {Y}, 'D01', 'D02', '80', '1', 'B1', 'A0102', '0301', NULL, NULL, 100000, 0, 0, 0, '{CY}/09/01'),
    (8, {Y}, {Y}, 'D02', 'D02', '0', '2', 'B2', 'C01', '0301', NULL, NULL, 500000, 0, 0, 0, '{CY}/02/01'),
    (9, {Y}, {Y}, 'D03', 'D03', '0', '1', NULL, 'A0102', '0201', NULL, NULL, 300000, 0, 0, 0, '{CY}/02/01');
INSERT INTO bgtBudgetMonth VALUES (1, 1, 300000), (1, 12, 200000), (5, 1, 70000), (8, 1, 500000), (9, 1, 300000);
INSERT INTO actMain VALUES ({Y}, 1, 'D01', 'D01', '10', '{CY}/03/10'), ({Y}, 2, 'D01', 'D01', '1', '{CY}/04/10'),
    ({Y}, 3, '', 'D01', '60', '{CY}/05/10'), ({Y}, 4, 'D01', 'D02', '6', '{CY}/06/10'), ({Y}, 5, 'D01', 'D01', '6', '{CY}/07/10'),
    ({Y}, 6, 'D02', 'D02', '6', '{CY}/02/10'), ({Y}, 7, 'D03', 'D03', '6', '{CY}/02/10');
-- year, document, line, outlay year, source, 用途別, 事務, plan, outlay, paid, temporary, committed, awarded,
-- surplus, returned
INSERT INTO actVisa VALUES
    ({Y}, 1, 1, {Y}, '0', '1', 'B1', 'A0101', '0201', 0, 0, 300000, 100000, 20000, 0),
    ({Y}, 2, 1, {Y}, '0', '1', 'B1', 'A0101', '0201', 150000, 50000, 250000, 0, 0, 0),
    ({Y}, 3, 1, {Y}, '0', '2', 'B1', 'A0101', '0201', 80000, 0, 80000, 0, 0, 0),
    ({Y}, 4, 1, {Y}, '80', '1', 'B1', 'A0102', '0301', 40000, 0, 40000, 0, 0, 5000),
    ({Y}, 5, 1, {Y0}, '0', '1', 'B1', 'P01', '0201', 60000, 0, 60000, 0, 0, 0),
    ({Y}, 6, 1, {Y}, '0', '2', 'B2', 'C01', '0301', 100000, 0, 100000, 0, 0, 0),
    ({Y}, 7, 1, {Y}, '0', '1', NULL, 'A0102', '0201', 50000, 0, 50000, 0, 0, 0);
