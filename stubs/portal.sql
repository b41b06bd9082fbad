/* Stand-in for the DotNetNuke portal's and the DMX module's tables (MariaDB), with sample rows:
   users with their roles, module permissions and settings, and DMX entries. */

CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}Users (
    UserID int PRIMARY KEY, Username nvarchar(100) NOT NULL UNIQUE, DisplayName nvarchar(128) NOT NULL,
    Email nvarchar(255) NOT NULL, Website nvarchar(255) NULL, Roles nvarchar(255) NOT NULL);
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}ModulePermissions (
    ModuleID int NOT NULL, PermissionKey nvarchar(50) NOT NULL, RoleName nvarchar(50) NOT NULL,
    PRIMARY KEY (ModuleID, PermissionKey, RoleName));
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}ModuleSettings (
    ModuleID int NOT NULL, SettingName nvarchar(50) NOT NULL, SettingValue nvarchar(2000) NULL,
    PRIMARY KEY (ModuleID, SettingName));
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}DMX_Entries (
    EntryId int PRIMARY KEY, Version int NOT NULL, EntryType nvarchar(100) NOT NULL,
    Title nvarchar(255) NOT NULL, Owner int NOT NULL);

REPLACE INTO {databaseOwner}{objectQualifier}Users VALUES
    (1, 'admin', 'Administrator', 'admin@example.com', NULL, 'Administrators,Registered Users'),
    (2, 'alice', 'Alice', 'alice@example.com', 'alice.example.com', 'Registered Users');
/* Module 1: registered users comment, administrators moderate. Module 2: anyone comments. */
REPLACE INTO {databaseOwner}{objectQualifier}ModulePermissions VALUES
    (1, 'ADD', 'Registered Users'), (1, 'MODERATE', 'Administrators'),
    (2, 'ADD', 'All Users'), (2, 'MODERATE', 'Administrators');
INSERT IGNORE INTO {databaseOwner}{objectQualifier}ModuleSettings VALUES
    (1, 'ShowGravatars', 'True'), (1, 'GravatarImageWidth', '40'), (1, 'GravatarRating', 'G'),
    (1, 'ShowCommentTitle', 'True'), (1, 'ShowWebsite', 'True'), (1, 'DateFormat', 'yyyy-MM-dd HH:mm'),
    (1, 'EmailNotification', 'True'), (1, 'ShowSocialBookmarks', 'True'),
    (2, 'MustApproveAnonymous', 'True'), (2, 'UseCaptcha', 'True'), (2, 'ShowGravatars', 'True'), (2, 'GravatarImageWidth', '40');
REPLACE INTO {databaseOwner}{objectQualifier}DMX_Entries VALUES
    (1, 2, 'Document', 'Getting started', 2),
    (2, 1, 'Link', 'Portal home', 1);
