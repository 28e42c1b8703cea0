-- Stand-in for the other accounting system's code and master tables that this application reads
-- (plans, outlays, departments, banks, payees and their accounts, payee kinds), with sample rows,
-- and sample rows of this application's own codActPayeeKind. Not part of the product.

CREATE TABLE codPlanCode (codCodeVer smallint NOT NULL, plnPlanCode varchar(30) NOT NULL, plnPlanName nvarchar(100) NULL, plnCategory varchar(10) NULL, PRIMARY KEY (codCodeVer, plnPlanCode))
GO
CREATE TABLE codOutlayCode (codCodeVer smallint NOT NULL, oulOutlayCode varchar(30) NOT NULL, oulOutlayName nvarchar(100) NULL, PRIMARY KEY (codCodeVer, oulOutlayCode))
GO
CREATE TABLE codDepartName (dptCode varchar(10) NOT NULL PRIMARY KEY, dptName nvarchar(50) NULL)
GO
CREATE TABLE codBankName (bnkBankNo varchar(10) NOT NULL PRIMARY KEY, bnkBankName nvarchar(50) NULL)
GO
CREATE TABLE basPayName (payCode varchar(20) NOT NULL PRIMARY KEY, payName nvarchar(50) NULL, payID varchar(20) NULL, payKind varchar(2) NULL, payEMail varchar(100) NULL, payAddress nvarchar(200) NULL, payTel1 varchar(30) NULL, dptCode varchar(10) NULL)
GO
CREATE TABLE basPayBank (payCode varchar(20) NOT NULL, paydDepositor nvarchar(50) NULL, paydDepositorNo varchar(30) NULL, paydBankName nvarchar(50) NULL, paydBankNo varchar(10) NULL, paydBankSubNo varchar(10) NULL)
GO
CREATE TABLE basPayKindName (payKind varchar(2) NOT NULL PRIMARY KEY, payKindName nvarchar(50) NULL)
GO
INSERT INTO codPlanCode VALUES (115, 'A1001', N'一般行政', '12'), (115, 'A2001', N'研究發展', '22'), (115, 'B1001', N'建教合作', '22'), (115, 'A3001', N'設備購置', '11'), (114, 'A1001', N'一般行政', '12')
GO
INSERT INTO codOutlayCode VALUES (115, '5101', N'薪資'), (115, '5102', N'工讀金'), (115, '6101', N'雜支'), (114, '5101', N'薪資')
GO
INSERT INTO codDepartName VALUES ('D01', N'會計室'), ('D02', N'資訊中心')
GO
INSERT INTO codBankName VALUES ('004', N'臺灣銀行'), ('700', N'中華郵政'), ('012', N'台北富邦銀行')
GO
INSERT INTO basPayName VALUES ('E001', N'王小明', 'A123456789', '1', 'wang@example.com', N'臺北市中正區重慶南路一段1號', '02-23456789', 'D01'),
    ('E002', N'李美麗', 'B223456789', '2', 'lee@example.com', N'新北市板橋區文化路1號', '02-29876543', 'D02'),
    ('E003', N'陳大文', 'C123456789', '3', 'chen@example.com', N'臺中市西區民生路1號', '04-22223333', 'D02')
GO
INSERT INTO basPayBank VALUES ('E001', N'王小明', '0041234567890', N'臺灣銀行', '004', '0012'), ('E002', N'李美麗', '70000123456', '', '700', '0001'),
    ('E002', N'李美麗', '70000654321', '', '700', '0002')
GO
INSERT INTO basPayKindName VALUES ('1', N'專任人員'), ('2', N'兼任人員'), ('3', N'學生')
GO
INSERT INTO codActPayeeKind VALUES ('01', N'薪資', 1), ('02', N'工讀金', 1), ('03', N'講座鐘點費', 2), ('04', N'出席費', 2)
GO
