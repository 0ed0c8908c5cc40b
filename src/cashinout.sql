-- Tables of the cash paid in and out of the till, as ClsCashInOut reads and writes them.
CREATE TABLE IF NOT EXISTS cashoutproductdept (
  ProductDeptID INT NOT NULL PRIMARY KEY,
  ProductDeptCode VARCHAR(50) NOT NULL DEFAULT '',
  ProductDeptName VARCHAR(200) NOT NULL DEFAULT '',
  CashMovement INT NOT NULL DEFAULT 0,
  ProductDeptOrdering INT NOT NULL DEFAULT 0,
  Deleted TINYINT NOT NULL DEFAULT 0
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS cashoutproducts (
  ProductID INT NOT NULL PRIMARY KEY,
  ProductDeptID INT NOT NULL DEFAULT 0,
  ProductCode VARCHAR(50) NOT NULL DEFAULT '',
  ProductName VARCHAR(200) NOT NULL DEFAULT '',
  CashoutType INT NOT NULL DEFAULT 0,
  InsertDate DATETIME NULL,
  UpdateDate DATETIME NULL,
  ProductOrdering INT NOT NULL DEFAULT 0,
  ProductDesp VARCHAR(500) NOT NULL DEFAULT '',
  Deleted TINYINT NOT NULL DEFAULT 0
) DEFAULT CHARSET=utf8mb4;
