-- The site's database, its user (as in web.config) and the tables that the jobs read and write.
CREATE DATABASE IF NOT EXISTS autoprov;
CREATE USER IF NOT EXISTS 'autoprov'@'localhost' IDENTIFIED BY 'autoprov';
CREATE USER IF NOT EXISTS 'autoprov'@'127.0.0.1' IDENTIFIED BY 'autoprov';
GRANT ALL ON autoprov.* TO 'autoprov'@'localhost', 'autoprov'@'127.0.0.1';
USE autoprov;
CREATE TABLE IF NOT EXISTS LicensesCodes (
    LicenseKey VARCHAR(20) NOT NULL PRIMARY KEY,
    ShopInvoiceGUID VARCHAR(36) NULL
);
CREATE TABLE IF NOT EXISTS LicensesCodesPhoneIDs (
    LicenseKey VARCHAR(20) NOT NULL,
    PhoneID VARCHAR(64) NOT NULL,
    PRIMARY KEY (LicenseKey, PhoneID)
);
CREATE TABLE IF NOT EXISTS Schemes (
    GUID VARCHAR(36) NOT NULL PRIMARY KEY,
    validUntil DATETIME NULL
);
CREATE TABLE IF NOT EXISTS LicenseErrorLog (
    ID INT AUTO_INCREMENT PRIMARY KEY,
    Created DATETIME NOT NULL,
    Status INT NOT NULL,
    SchemeGUID VARCHAR(36) NULL,
    CuNr VARCHAR(64) NULL,
    LicenseKey VARCHAR(64) NULL,
    LicID VARCHAR(64) NULL,
    BrandID INT NOT NULL
);
