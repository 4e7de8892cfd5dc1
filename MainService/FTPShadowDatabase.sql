-- The database that SqlFtpAccountStore (DBMode 1) reads and writes: the proxy accounts and the
-- permanent block list. FTP's columns stand in the order of SqlFtpAccountStore.Insert's VALUES.
CREATE TABLE [FTP] (
    [UserID] nvarchar(50) NOT NULL PRIMARY KEY,
    [PasswordHashed] nvarchar(50) NOT NULL,
    [IP] nvarchar(255) NOT NULL,
    [Port] int NOT NULL,
    [AccessID] nvarchar(255) NOT NULL,
    [AccessPass] nvarchar(255) NOT NULL,
    [Path] nvarchar(255) NOT NULL,
    [LocalIP] nvarchar(50) NOT NULL,
    [LimitExt] nvarchar(255) NOT NULL,
    [ReadOnly] bit NOT NULL,
    [NeedRedirection] bit NOT NULL,
    [MaxCount] int NOT NULL,
    [MaxCountPerIP] int NOT NULL,
    [Enabled] bit NOT NULL
);

CREATE TABLE [PermanenceBlock] (
    [IP] nvarchar(50) NOT NULL PRIMARY KEY
);
