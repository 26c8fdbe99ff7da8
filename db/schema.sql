-- The tables that the search page reads and writes (MariaDB). The head office's database has the same schema.
CREATE TABLE IF NOT EXISTS productlevel (
    ProductLevelID INT NOT NULL PRIMARY KEY,
    ProductLevelName VARCHAR(100) NOT NULL
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE IF NOT EXISTS staffroleinventory (
    StaffRoleID INT NOT NULL,
    DocumentTypeID INT NOT NULL,
    InventoryID INT NOT NULL,
    PRIMARY KEY (StaffRoleID, DocumentTypeID, InventoryID)
);

CREATE TABLE IF NOT EXISTS inventoryview (
    DocumentTypeID INT NOT NULL,
    InventoryID INT NOT NULL,
    ToInventoryID INT NOT NULL,
    PRIMARY KEY (DocumentTypeID, InventoryID, ToInventoryID)
);

CREATE TABLE IF NOT EXISTS document (
    DocumentID INT NOT NULL,
    ShopID INT NOT NULL,
    DocumentTypeID INT NOT NULL,
    DocumentNumber VARCHAR(50) NOT NULL,
    DocumentDate DATE NOT NULL,
    DeliveryDate DATE NULL,
    DocumentStatus INT NOT NULL,
    InventoryID INT NOT NULL,
    ToInventoryID INT NOT NULL,
    DocumentNote VARCHAR(255) NOT NULL DEFAULT '',
    RefDocumentID INT NULL,
    RefDocumentShopID INT NULL,
    PRIMARY KEY (DocumentID, ShopID)
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE IF NOT EXISTS documentbatch (
    DocumentBatchID INT NOT NULL,
    ShopID INT NOT NULL,
    DocumentTypeID INT NOT NULL,
    BatchNumber VARCHAR(50) NOT NULL,
    BatchDate DATE NOT NULL,
    BatchStatus INT NOT NULL,
    InventoryID INT NOT NULL,
    BatchNote VARCHAR(255) NOT NULL DEFAULT '',
    PRIMARY KEY (DocumentBatchID, ShopID)
) DEFAULT CHARSET = utf8mb4;

-- A document is in one batch at most.
CREATE TABLE IF NOT EXISTS documentbatchdetail (
    DocumentBatchID INT NOT NULL,
    BatchShopID INT NOT NULL,
    DocumentID INT NOT NULL,
    DocumentShopID INT NOT NULL,
    PRIMARY KEY (DocumentID, DocumentShopID)
);

CREATE TABLE IF NOT EXISTS ipconnection (
    ShopID INT NOT NULL PRIMARY KEY,
    IPConnection VARCHAR(100) NOT NULL,
    DatabaseName VARCHAR(100) NOT NULL
);

CREATE TABLE IF NOT EXISTS programproperty (
    PropertyID INT NOT NULL PRIMARY KEY,
    PropertyValue INT NOT NULL
);
