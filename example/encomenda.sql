-- One sample order, code ENC0001: a header and its two lines.
INSERT INTO isi_GA_EnovaCab (UserId, Nome, Morada, CodPostal, DesPostal, Pais, Telefone, AoCuidado, QuantasEtiquetas, Peso, email, Doc)
VALUES ('ENC0001', 'Cliente Exemplo', 'Avenida da Liberdade 100', '1250-001', 'Lisboa', 'PT', '210000000', 'Ana Silva', 2, '3,2', 'cliente@example.com', 'FT 2026/1');

INSERT INTO isi_GA_EnovaLin (Id, UserId, Comprimento, Altura, Largura, Nome)
VALUES (LAST_INSERT_ID(), 'ENC0001', 30, 20, 10, 'Caixa 1'), (LAST_INSERT_ID(), 'ENC0001', 20, 20, 20, 'Caixa 2');
