-- Workspace.mde: the program's own tables. The build makes Workspace.mde (a SQLite file) from this.
CREATE TABLE tblProcessIDs (ProcessID INT);
CREATE TABLE tblLastWebResponse (WebResponse TEXT);
CREATE TABLE tblAdHocPatterns (RegExPattern TEXT);
