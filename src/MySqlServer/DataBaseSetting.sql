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
    UPDATE DataBaseSetting SET SettingValue = @keyvalue WHERE SettingUserId = @userid AND SettingKey = @keyname
    IF @@ROWCOUNT = 0
        INSERT INTO DataBaseSetting (SettingUserId, SettingKey, SettingValue) VALUES (@userid, @keyname, @keyvalue)
GO
CREATE PROCEDURE stpGetdatabasesetting @keyname NVARCHAR(255), @userid INT, @keyvalue NVARCHAR(4000) OUTPUT
AS
    SET @keyvalue = NULL
    SELECT @keyvalue = SettingValue FROM DataBaseSetting WHERE SettingUserId = @userid AND SettingKey = @keyname
GO
CREATE PROCEDURE STPDeleteDataBaseSetting @Pattern NVARCHAR(255), @UserId INT
AS
    DELETE FROM DataBaseSetting WHERE SettingUserId = @UserId AND SettingKey LIKE @Pattern
GO
CREATE PROCEDURE STPCopyDataBaseSettingGroup @Pattern NVARCHAR(255), @FromUserId INT, @ToUserId INT
AS
    DELETE FROM DataBaseSetting WHERE SettingUserId = @ToUserId AND SettingKey IN
        (SELECT SettingKey FROM DataBaseSetting WHERE SettingUserId = @FromUserId AND SettingKey LIKE @Pattern)
    INSERT INTO DataBaseSetting (SettingUserId, SettingKey, SettingValue)
        SELECT @ToUserId, SettingKey, SettingValue FROM DataBaseSetting WHERE SettingUserId = @FromUserId AND SettingKey LIKE @Pattern
GO
