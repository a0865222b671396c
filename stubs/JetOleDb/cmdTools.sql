-- The table of the stand-in's cmdTools.MDB (the command channel with the main program).
USE cmdTools;
CREATE TABLE cmdTools (
  ID INTEGER PRIMARY KEY,
  Toolname VARCHAR(50),
  CmdName VARCHAR(50),
  CmdPar TEXT,
  Erledigt BOOLEAN
);
