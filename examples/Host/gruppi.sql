-- Example data for the "gruppi" job of the host example: applied after stubs/schema.sql to make
-- the SQLite file that stands for the host's .mdb. Two groups: one of a company, one of an agency.
INSERT INTO CAMERE VALUES (1, 'Doppia'), (2, 'Tripla');
INSERT INTO DESCRIZ_DATI VALUES (1, 'Mezza pensione'), (2, 'Pensione completa');
INSERT INTO NOMI_LISTINI_PR VALUES (1, 'Estate');
INSERT INTO DITTE_AGENZIE VALUES (5, 50, 'Rossi Viaggi Srl', 'D'), (0, 3, 'Agenzia Sole', 'A');

-- Gruppo ROSSI, ditta 5: two periods (50 from 01/08, 60 from 05/08), departure 08/08.
INSERT INTO SCHEDE (GRUPPO_APPART, DATA_A_GEN, DATA_P_GEN, COD_CAMERA, TRATT_GIORN, COD_LIST_PR,
    CODICE_DITTA, N_VOUCHER, N_CAMERA, PERSONE_INT, PACCHETTO, DAL_1, RETTA_1, DAL_2, RETTA_2)
VALUES
 ('ROSSI', '2024-08-01 00:00:00', '2024-08-08 00:00:00', 1, 1, 1, 5, 'V-101', '101', 2, 0,
  '2024-08-01 00:00:00', 50, '2024-08-05 00:00:00', 60),
 ('ROSSI', '2024-08-01 00:00:00', '2024-08-08 00:00:00', 2, 2, 1, 5, 'V-101', '102', 3, 0,
  '2024-08-01 00:00:00', 70, '2024-08-05 00:00:00', 80);

-- Gruppo GITA SCUOLA, agenzia 3: a package price for the whole stay.
INSERT INTO SCHEDE (GRUPPO_APPART, DATA_A_GEN, DATA_P_GEN, COD_CAMERA, TRATT_GIORN, COD_LIST_PR,
    COD_LIST_AGE, N_VOUCHER, N_CAMERA, PERSONE_INT, PACCHETTO, DAL_1, RETTA_1, LISTINO_1)
VALUES
 ('GITA SCUOLA', '2024-09-10 00:00:00', '2024-09-13 00:00:00', 2, 2, 1, 3, 'A-7', '201', 3, 1,
  '2024-09-10 00:00:00', 300, 320),
 ('GITA SCUOLA', '2024-09-10 00:00:00', '2024-09-13 00:00:00', 2, 2, 1, 3, 'A-7', '202', 3, 1,
  '2024-09-10 00:00:00', 300, 320);
