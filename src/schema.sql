-- The order tables that enovo.LerDoc reads: one header row per label, its lines by header Id.
CREATE TABLE IF NOT EXISTS isi_GA_EnovaCab (
    Id INT AUTO_INCREMENT PRIMARY KEY,
    UserId VARCHAR(50),
    Nome VARCHAR(255),
    Morada VARCHAR(255),
    CodPostal VARCHAR(20),
    DesPostal VARCHAR(255),
    Pais VARCHAR(50),
    Telefone VARCHAR(255),
    AoCuidado VARCHAR(255),
    QuantasEtiquetas INT,
    Peso VARCHAR(20),
    email VARCHAR(255),
    Doc VARCHAR(255)
);

CREATE TABLE IF NOT EXISTS isi_GA_EnovaLin (
    Id INT,
    UserId VARCHAR(50),
    Comprimento DECIMAL(10, 2),
    Altura DECIMAL(10, 2),
    Largura DECIMAL(10, 2),
    Nome VARCHAR(255)
);
