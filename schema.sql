-- The database, its user and the tables that the page reads; start.sh loads it on every start.
CREATE DATABASE IF NOT EXISTS inventory;
CREATE USER IF NOT EXISTS 'inventory'@'localhost' IDENTIFIED BY 'inventory';
GRANT SELECT ON inventory.* TO 'inventory'@'localhost';
USE inventory;
CREATE TABLE IF NOT EXISTS materials (
    materialid INT AUTO_INCREMENT PRIMARY KEY,
    materialcode VARCHAR(50) NOT NULL
);
-- Staging table of imported receive-from-order lines.
CREATE TABLE IF NOT EXISTS import_receivefromorder (
    po_date DATE,
    po_no VARCHAR(50),
    invoice_no VARCHAR(50),
    invoice_date DATE,
    batch_no VARCHAR(50),
    vendor_code VARCHAR(50),
    vendor_name VARCHAR(200),
    materialcode VARCHAR(50),
    materialcode_ext VARCHAR(50),
    qty DECIMAL(18,2),
    netprice DECIMAL(18,2),
    vattype INT
);
