-- The GaldaRio database (SQLite, read through the Jet OLE DB stand-in). Text compares without case, as in Jet.
CREATE TABLE Account (
    AccountID INTEGER PRIMARY KEY AUTOINCREMENT,
    AccountName TEXT COLLATE NOCASE
);
CREATE TABLE TwoWayAccount (
    TwoWayAccountID INTEGER PRIMARY KEY AUTOINCREMENT,
    TwoWayAccountName TEXT COLLATE NOCASE,
    InboundURL TEXT COLLATE NOCASE,
    VodacomNumber TEXT COLLATE NOCASE,
    MTNNumber TEXT COLLATE NOCASE,
    CellCNumber TEXT COLLATE NOCASE,
    OutboundURL TEXT COLLATE NOCASE,
    OutboundEmail TEXT COLLATE NOCASE
);
CREATE TABLE SecurityUser (
    SecurityUserID INTEGER PRIMARY KEY AUTOINCREMENT,
    SecurityUserName TEXT COLLATE NOCASE,
    SecurityUserLongName TEXT COLLATE NOCASE,
    SecurityUserWord TEXT,
    SecurityUserEmailAddress TEXT COLLATE NOCASE,
    SecurityUserCellNumber TEXT COLLATE NOCASE,
    IsActive INTEGER
);
CREATE TABLE SecurityUserAccount (
    SecurityUserAccountID INTEGER PRIMARY KEY AUTOINCREMENT,
    SecurityUserID INTEGER,
    AccountName TEXT COLLATE NOCASE
);
CREATE TABLE SecurityUserTwoWayAccount (
    SecurityUserTwoWayAccountID INTEGER PRIMARY KEY AUTOINCREMENT,
    SecurityUserID INTEGER,
    TwoWayAccountName TEXT COLLATE NOCASE
);
CREATE TABLE SMS (
    SeqNum INTEGER PRIMARY KEY AUTOINCREMENT,
    AccountName TEXT COLLATE NOCASE,
    Originator TEXT,
    CellPhone TEXT,
    Message TEXT,
    SMSSentInd INTEGER DEFAULT 0
);
CREATE TABLE TwoWaySMS (
    SeqNum INTEGER PRIMARY KEY AUTOINCREMENT,
    TwoWayAccountName TEXT COLLATE NOCASE,
    CellPhone TEXT,
    Message TEXT,
    DateReceived DATETIME DEFAULT (datetime('now', 'localtime')),
    SMSSentInd INTEGER
);
-- ADMINUSER, password Gald@Rio1 (encrypted with the key SecurityUserDetail uses).
INSERT INTO SecurityUser (SecurityUserName, SecurityUserLongName, SecurityUserWord, SecurityUserEmailAddress, SecurityUserCellNumber, IsActive)
VALUES ('ADMINUSER', 'Administrator', '1EF3B1A7ADC3762598B58096B05F6B8C9EDAB0FA7FB1A46FE0B4C58480049113', '', '', 1);
