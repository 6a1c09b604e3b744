CREATE DATABASE IF NOT EXISTS atualizacoes;

CREATE TABLE IF NOT EXISTS atualizacoes.arquivos_melbebex (
    arcoNome VARCHAR(255) NOT NULL,
    arcoDiretorio VARCHAR(255) NOT NULL DEFAULT '',
    arcoVersao INT NOT NULL,
    arcoArquivo LONGBLOB NOT NULL,
    arcoData DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    arcoDisponivel BOOLEAN NOT NULL DEFAULT TRUE,
    PRIMARY KEY (arcoDiretorio, arcoNome)
);
