-- Database, user and tables of HamLog. Load as the MariaDB root user: mysql < src/hamlog.sql
CREATE DATABASE IF NOT EXISTS `hamlog`;
CREATE USER IF NOT EXISTS 'hamlog'@'localhost' IDENTIFIED BY 'hamlog';
GRANT ALL ON `hamlog`.* TO 'hamlog'@'localhost';
USE `hamlog`;

CREATE TABLE IF NOT EXISTS `hamlog` (
  `id` INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  `LogDate` VARCHAR(32),
  `band` FLOAT,
  `TxRx` VARCHAR(8),
  `ft8` VARCHAR(8),
  `db` FLOAT,
  `dt` FLOAT,
  `freq` INT,
  `call` VARCHAR(32),
  `from` VARCHAR(32),
  `act1` VARCHAR(32),
  `act2` VARCHAR(32),
  `call_sign` VARCHAR(32)
);

CREATE TABLE IF NOT EXISTS `hamlog2` (
  `id` INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  `CallSign` VARCHAR(32),
  `LogDate` VARCHAR(32),
  `Band` FLOAT,
  `RxDb` FLOAT,
  `TxDb` FLOAT,
  `FT8` VARCHAR(8),
  `Note` VARCHAR(255)
);
