-- Sample rows for the example: technician 100 (Max Monteur) works Mon-Fri 07:00-12:00 and 12:30-16:00;
-- 2026-12-24 is a paid holiday from 07:00 to 12:00.
INSERT INTO RegelArbeitsZeit (ID, MonVon1, MonBis1, MonVon2, MonBis2, DieVon1, DieBis1, DieVon2, DieBis2,
  MitVon1, MitBis1, MitVon2, MitBis2, DonVon1, DonBis1, DonVon2, DonBis2, FreVon1, FreBis1, FreVon2, FreBis2)
VALUES (1, '07:00', '12:00', '12:30', '16:00', '07:00', '12:00', '12:30', '16:00', '07:00', '12:00', '12:30', '16:00',
  '07:00', '12:00', '12:30', '16:00', '07:00', '12:00', '12:30', '16:00');
INSERT INTO Personal (PersonalNr, fkRegelarbeitszeit, Name) VALUES (100, 1, 'Max Monteur');
INSERT INTO FeierTage (Datum, Art, vonUhrzeit, bisUhrzeit) VALUES ('20261224', '1', '07:00', '12:00');
