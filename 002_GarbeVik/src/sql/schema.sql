-- The tables and the procedure that clsMyAppParent's database helpers use (SQL Server T-SQL).
CREATE TABLE SYSPARA (
    SYSPARAID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Code nvarchar(100) NOT NULL,
    VELNONEXString nvarchar(4000),
    VELNONEXNumber float,
    MA_DV nvarchar(50)
)
GO
CREATE TABLE sysuserlog (
    sysuserlogID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Username nvarchar(100),
    ThaoTac nvarchar(100),
    MucViec nvarchar(1000),
    ChungTu nvarchar(1000),
    ThoiGian datetime,
    GhiChu nvarchar(1000),
    PCName nvarchar(100),
    SessionID nvarchar(100)
)
GO
CREATE TABLE DCONFIG_XACTHUC (
    MA_SO_THUE nvarchar(50) NOT NULL PRIMARY KEY,
    PRE_SYSTEMCODE nvarchar(50),
    CHUOI_BAO_MAT nvarchar(200),
    MAX_INV int,
    SYSTEM_CODE nvarchar(50)
)
GO
CREATE TABLE SERVERMAIL (
    MA_DV nvarchar(50) NOT NULL PRIMARY KEY,
    ServerMailIP nvarchar(100),
    ServerMailAddress nvarchar(200),
    ServerMailPassword nvarchar(200),
    ServerMailPort int
)
GO
CREATE PROCEDURE ReIndexAll
AS
BEGIN
    SET NOCOUNT ON;
    ALTER INDEX ALL ON SYSPARA REBUILD;
    ALTER INDEX ALL ON sysuserlog REBUILD;
    ALTER INDEX ALL ON DCONFIG_XACTHUC REBUILD;
    ALTER INDEX ALL ON SERVERMAIL REBUILD;
END
GO
