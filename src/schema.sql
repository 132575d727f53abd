CREATE DATABASE IF NOT EXISTS gestao;
CREATE USER IF NOT EXISTS 'atualiza'@'localhost' IDENTIFIED BY 'atualiza';
GRANT ALL ON gestao.* TO 'atualiza'@'localhost';
USE gestao;

CREATE TABLE IF NOT EXISTS usuarios (
    ID INT PRIMARY KEY,
    Nome VARCHAR(60)
);
INSERT IGNORE INTO usuarios (ID, Nome) VALUES (1, 'Administrador');
CREATE TABLE IF NOT EXISTS equipamentos_modelos (
    ID INT AUTO_INCREMENT PRIMARY KEY,
    Marca VARCHAR(60),
    Modelo VARCHAR(60),
    ProgramaConfiguracao VARCHAR(255),
    ProgramaDigitais VARCHAR(255),
    ProgramaEnvio VARCHAR(255),
    ProgramaColeta VARCHAR(255),
    NomeJanelaColeta VARCHAR(100),
    BuscaDiretorio BOOLEAN,
    NomeArquivoColeta VARCHAR(255),
    MatriculaInicio INT,
    MatricualTamanho INT,
    DataInicio INT,
    DataTamanho INT,
    HoraInicio INT,
    HoraTamanho INT
);
