-- The tables and columns that the site's SQL names.
CREATE TABLE [aspnet_Users] (
    [UserId] uniqueidentifier NOT NULL PRIMARY KEY,
    [UserName] nvarchar(256) NOT NULL,
    [LoweredUserName] nvarchar(256) NOT NULL
);

CREATE TABLE [aspnet_Membership] (
    [UserId] uniqueidentifier NOT NULL PRIMARY KEY REFERENCES [aspnet_Users] ([UserId]),
    [IsEmailVerified] bit NOT NULL DEFAULT 0,
    [DefaultCompanyID] int NULL,
    [AccessLevel] nvarchar(50) NULL,
    [LogginCount] int NOT NULL DEFAULT 0
);

CREATE TABLE [Companies] (
    [ID] int IDENTITY(1,1) PRIMARY KEY,
    [CompanyName] nvarchar(100) NOT NULL,
    [IsActive] bit NOT NULL DEFAULT 1,
    [USERID] uniqueidentifier NOT NULL REFERENCES [aspnet_Users] ([UserId])
);

CREATE TABLE [Categories] (
    [ID] int IDENTITY(1,1) PRIMARY KEY,
    [CompanyID] int NOT NULL REFERENCES [Companies] ([ID]),
    [CategoryName] nvarchar(50) NOT NULL,
    [shortdesc] nvarchar(255) NULL,
    [description] ntext NULL,
    [subof] int NOT NULL DEFAULT 0,
    [FeaturedImage] nvarchar(160) NULL
);

CREATE TABLE [Departments] (
    [ID] int IDENTITY(1,1) PRIMARY KEY,
    [CompanyID] int NOT NULL REFERENCES [Companies] ([ID]),
    [DepartmentName] nvarchar(50) NOT NULL,
    [shortdesc] nvarchar(255) NULL,
    [description] ntext NULL,
    [subof] int NOT NULL DEFAULT 0
);
