-- RegExLibrary.mde: the RegEx library and its match log. The build makes RegExLibrary.mde (a SQLite
-- file) from this.
CREATE TABLE tblRegExGroups (GroupID INTEGER PRIMARY KEY, GroupName TEXT, GroupDescription TEXT);
CREATE TABLE tblRegExPatterns (GroupID INT, RegExPattern TEXT, RegExDescription TEXT, Enabled BIT);
CREATE VIEW qryRegExPatternsWithGroup AS
  SELECT g.GroupName, g.GroupDescription, p.RegExPattern, p.RegExDescription, p.Enabled
  FROM tblRegExPatterns p INNER JOIN tblRegExGroups g ON g.GroupID = p.GroupID;
CREATE TABLE tblRegExMatchLog ([Path] TEXT, [Workbook] TEXT, [Module] TEXT, [Procedure] TEXT, [Pattern] TEXT,
  [Match] TEXT, [MatchLong] TEXT, [ReviewType] TEXT);

INSERT INTO tblRegExGroups VALUES (1, 'Connections', 'Database connections and queries');
INSERT INTO tblRegExGroups VALUES (2, 'File Paths', 'Drive letters and network shares');
INSERT INTO tblRegExGroups VALUES (3, 'Credentials', 'Passwords and user names');
INSERT INTO tblRegExPatterns VALUES (1, 'Provider=|Driver=|DSN=', 'Connection string', 1);
INSERT INTO tblRegExPatterns VALUES (1, '\bSELECT\b.+\bFROM\b', 'SQL query', 1);
INSERT INTO tblRegExPatterns VALUES (1, 'ADODB\.', 'ADO object', 0);
INSERT INTO tblRegExPatterns VALUES (2, '[A-Z]:\\', 'Drive letter path', 1);
INSERT INTO tblRegExPatterns VALUES (2, '\\\\[\w.-]+\\', 'UNC path', 1);
INSERT INTO tblRegExPatterns VALUES (3, 'password\s*=', 'Password', 1);
INSERT INTO tblRegExPatterns VALUES (3, '(user\s*id|uid)\s*=', 'User ID', 0);
