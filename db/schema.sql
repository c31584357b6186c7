CREATE TABLE IF NOT EXISTS ProductLevel (
  ProductLevelID INT PRIMARY KEY,
  ProductLevelCode VARCHAR(20) NOT NULL,
  ProductLevelName VARCHAR(100) NOT NULL
);

CREATE TABLE IF NOT EXISTS ComputerName (
  ComputerID INT PRIMARY KEY,
  ComputerName VARCHAR(100) NOT NULL,
  ProductLevelID INT NOT NULL REFERENCES ProductLevel (ProductLevelID)
);

CREATE TABLE IF NOT EXISTS BuzzeBeeComputerConfig (
  ComputerID INT PRIMARY KEY REFERENCES ComputerName (ComputerID),
  BuzzeBee_TerminalID VARCHAR(50) NOT NULL,
  UpdateStaffID INT NOT NULL,
  UpdateDate DATETIME NOT NULL
);
