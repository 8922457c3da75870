-- The database settings that MySetting.SqlSaveSetting, SqlGetSetting, SqlDeleteSetting and
-- SqlCopySetting keep: one row per user id and key. User id 0 holds the program-wide settings.
CREATE TABLE DataBaseSetting (
    SettingUserId INT NOT NULL,
    SettingKey NVARCHAR(255) NOT NULL,
    SettingValue NVARCHAR(4000) NULL,
    CONSTRAINT PK_DataBaseSetting PRIMARY KEY (SettingUserId, SettingKey)
)
GO
CREATE PROCEDURE stpcreatedatabasesetting @keyname NVARCHAR(255), @keyvalue NVARCHAR(4000), @userid INT
AS
    UPDATE DataBaseSetting SET KeyValue = @keyvalue WHERE UserId = @userid AND KeyName = @keyname
    IF @@ROWCOUNT = 0
        INSERT INTO DataBaseSetting (UserId, KeyName, KeyValue) VALUES (@userid, @keyname, @keyvalue)
GO
CREATE PROCEDURE stpGetdatabasesetting @keyname NVARCHAR(255), @userid INT, @keyvalue NVARCHAR(4000) OUTPUT
AS
    SET @keyvalue = NULL
    SELECT @keyvalue = KeyValue FROM DataBaseSetting WHERE UserId = @userid AND KeyName = @keyname
GO
CREATE PROCEDURE STPDeleteDataBaseSetting @Pattern NVARCHAR(255), @UserId INT
AS
    DELETE FROM DataBaseSetting WHERE UserId = @UserId AND KeyName LIKE @Pattern
GO
CREATE PROCEDURE STPCopyDataBaseSettingGroup @Pattern NVARCHAR(255), @FromUserId INT, @ToUserId INT
AS
    DELETE FROM DataBaseSetting WHERE UserId = @ToUserId AND KeyName IN
        (SELECT KeyName FROM DataBaseSetting WHERE UserId = @FromUserId AND KeyName LIKE @Pattern)
    INSERT INTO DataBaseSetting (UserId, KeyName, KeyValue)
        SELECT @ToUserId, KeyName, KeyValue FROM DataBaseSetting WHERE UserId = @FromUserId AND KeyName LIKE @Pattern
GO
