-- The tables that UI.VelvaVio.Web reads and writes (T-SQL).
CREATE TABLE codDepartName (
    dptCode VARCHAR(10) NOT NULL PRIMARY KEY,
    dptName NVARCHAR(50) NOT NULL
);

-- A case (document), with the top and source documents it answers.
CREATE TABLE actMain (
    acmYear SMALLINT NOT NULL,
    acmNo INT NOT NULL,
    acmWordNum VARCHAR(50) NOT NULL,
    acmTopWordNum VARCHAR(50) NULL,
    acmSourWordNum VARCHAR(50) NULL,
    acmKidNum VARCHAR(10) NULL,
    acmActKind VARCHAR(1) NULL,
    PRIMARY KEY (acmYear, acmNo)
);

CREATE TABLE actMain1 (
    acmYear SMALLINT NOT NULL,
    acmNo INT NOT NULL,
    acmNo1 INT NOT NULL,
    acmWorkUnitNo VARCHAR(10) NULL,
    acmWorkUserNo VARCHAR(20) NULL,
    acmMoney DECIMAL(14, 2) NULL,
    acmMemo NVARCHAR(500) NULL,
    PRIMARY KEY (acmYear, acmNo, acmNo1)
);

-- The acceptance records of an actMain1 case.
CREATE TABLE actMain1Ass (
    acmYear SMALLINT NOT NULL,
    acmNo INT NOT NULL,
    acmNo1 INT NOT NULL,
    assNo INT NOT NULL,
    acmMoney DECIMAL(14, 2) NULL,
    assMoney DECIMAL(14, 2) NULL,
    assWorkUnitNo VARCHAR(10) NULL,
    assWorkUserNo VARCHAR(20) NULL,
    assMemo NVARCHAR(500) NULL,
    assModifyDTime VARCHAR(20) NULL,
    assModifyUser NVARCHAR(50) NULL,
    PRIMARY KEY (acmYear, acmNo, acmNo1, assNo)
);

-- The source (and top) case number that an actMain1 case is grouped under.
CREATE TABLE actMain1Group (
    acmYear SMALLINT NOT NULL,
    acmNo INT NOT NULL,
    acmNo1 INT NOT NULL,
    acmTopNo1 INT NULL,
    acmSourNo1 INT NOT NULL,
    grpModifyUser NVARCHAR(50) NULL,
    grpModifyDTime VARCHAR(20) NULL,
    PRIMARY KEY (acmYear, acmNo, acmNo1)
);
