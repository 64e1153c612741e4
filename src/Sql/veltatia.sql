-- Database, login and settings table of the BancoDados module (MariaDB / MySQL).
-- ConectaBanco logs in as db_user; Config_VeltaTia reads and writes configpn.
CREATE DATABASE IF NOT EXISTS veltatia;
CREATE USER IF NOT EXISTS 'db_user'@'localhost' IDENTIFIED BY 'SENHA_AQUI';
CREATE USER IF NOT EXISTS 'db_user'@'127.0.0.1' IDENTIFIED BY 'SENHA_AQUI';
GRANT ALL ON veltatia.* TO 'db_user'@'localhost';
GRANT ALL ON veltatia.* TO 'db_user'@'127.0.0.1';
CREATE TABLE IF NOT EXISTS veltatia.configpn (
  CodigoLoja VARCHAR(20) NOT NULL,
  N_Terminal VARCHAR(20) NOT NULL,
  Codigo VARCHAR(60) NOT NULL,
  Valor VARCHAR(255),
  DataUsuIND VARCHAR(8),
  Descricao VARCHAR(255),
  Modulo VARCHAR(60),
  PRIMARY KEY (CodigoLoja, N_Terminal, Codigo)
);
