-- Schema of the payee-batch (應付批次) application, T-SQL as SQL Server takes it.
-- actPayeeMain: one batch a row (aceYear is the ROC year); actPayeeDtl: its payments;
-- ZTempActPayeeDtlSelect/UnSelect: the edit buffers that the pages name by table name + "Select"/"UnSelect".

CREATE TABLE actPayeeMain (
    aceYear smallint NOT NULL
    , aceNo int NOT NULL
    , aceWordNum varchar(20) NULL
    , aceKind varchar(2) NULL
    , aceSDate datetime NULL
    , aceEDate datetime NULL
    , aceMemo nvarchar(200) NULL
    , aceDataCnt int NULL
    , aceMoney decimal(18, 2) NULL
    , acePassFlag varchar(1) NULL DEFAULT '0'
    , acePassDate datetime NULL
    , acePassUser nvarchar(50) NULL
    , acePassDTime varchar(20) NULL
    , acePassMemo nvarchar(200) NULL
    , aceLockFlag varchar(1) NULL DEFAULT '0'
    , aceVoucherNo varchar(30) NULL
    , aceTransferFlag varchar(1) NULL DEFAULT '0'
    , aceTransferDate datetime NULL
    , aceAccountFlag varchar(1) NULL DEFAULT '0'
    , aceAccountDate datetime NULL
    , PRIMARY KEY (aceYear, aceNo)
)
GO

CREATE TABLE actPayeeDtl (
    aceYear smallint NOT NULL
    , aceNo int NOT NULL
    , acdNo smallint NOT NULL
    , acnDepositor nvarchar(50) NULL
    , acnDepositorNo varchar(30) NULL
    , acnBankName nvarchar(50) NULL
    , acnBankCode varchar(10) NULL
    , acnBranchCode varchar(10) NULL
    , acnPayName nvarchar(50) NULL
    , acnMoney decimal(18, 2) NULL
    , acnTransferMoney decimal(18, 2) NULL
    , acnPayFeeFlag varchar(1) NULL
    , acnPayFeeMoney decimal(18, 2) NULL
    , acnPayTaxMoney decimal(18, 2) NULL
    , acnDepositorType varchar(2) NULL
    , acnPayCode varchar(20) NULL
    , acnPayMethod varchar(2) NULL
    , acnPayID varchar(20) NULL
    , acnPayKind varchar(2) NULL
    , acnInvoiceNo varchar(20) NULL
    , acnEMail varchar(100) NULL
    , acnAddress nvarchar(200) NULL
    , acnAreaCode varchar(10) NULL
    , acnTel varchar(30) NULL
    , acnDepCode varchar(10) NULL
    , acnDepName nvarchar(50) NULL
    , acnEmpCode varchar(20) NULL
    , acnEmpName nvarchar(50) NULL
    , acnMemo nvarchar(200) NULL
    , acvOutlayYear smallint NULL
    , acvPlanCode varchar(30) NULL
    , acvOutlayCode varchar(30) NULL
    , acnSubKind varchar(2) NULL
    , acnInputSourFlag varchar(1) NULL
    , acnRejectFlag varchar(1) NULL
    , PRIMARY KEY (aceYear, aceNo, acdNo)
)
GO

-- The edit buffers: the detail columns, without keys, and a row number.
SELECT * INTO ZTempActPayeeDtlSelect FROM actPayeeDtl WHERE 1 = 0
GO
ALTER TABLE ZTempActPayeeDtlSelect ADD AutoDataNo int IDENTITY(1, 1) NOT NULL
GO
SELECT * INTO ZTempActPayeeDtlUnSelect FROM actPayeeDtl WHERE 1 = 0
GO
ALTER TABLE ZTempActPayeeDtlUnSelect ADD AutoDataNo int IDENTITY(1, 1) NOT NULL
GO

CREATE TABLE codActPayeeKind (
    pekCode varchar(2) NOT NULL PRIMARY KEY
    , pekName nvarchar(50) NULL
    , pekLevel smallint NULL
)
GO

-- The batches of one year, under the names that the remittance pages select.
CREATE FUNCTION dbo.fn_GetActPayeeDataDT(@parAceYear smallint)
RETURNS TABLE
AS
RETURN (
    SELECT aceYear AS [年度], aceNo AS [系統號], Month(aceSDate) AS [月份], aceSDate AS [開始日期]
        , aceWordNum AS [批號], aceMemo AS [備註], aceDataCnt AS [資料數量], aceMoney AS [應付總金額]
        , aceVoucherNo AS [傳票號碼], aceLockFlag AS [檢核旗標], acePassFlag AS [是否審核]
        , aceKind AS [費用種類代碼], aceTransferFlag AS [是否匯款], aceTransferDate AS [匯款日期]
        , aceAccountFlag AS [是否入帳], aceAccountDate AS [入帳日期]
    FROM actPayeeMain
    WHERE aceYear = @parAceYear
)
GO

-- Marks one batch as checked (檢核).
CREATE PROCEDURE sp_UpdateActPayeeMain_ChkeckFlag @parAceYear smallint, @parAceNo int
AS
UPDATE actPayeeMain SET aceLockFlag = '1' WHERE aceYear = @parAceYear AND aceNo = @parAceNo
GO
