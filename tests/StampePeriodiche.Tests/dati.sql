-- The tests' data: three employees, two jobs, four schedules (Ferie counted in days, Notturno unused)
-- and time records of January to March 2030.
TRUNCATE ore, dipendenti, commesse, orari;
INSERT INTO dipendenti (codice, cognome, nome) VALUES (1, 'Rossi', 'Mario'), (2, 'Bianchi', 'Anna'), (3, 'Verdi', 'Luca');
INSERT INTO commesse (codice, descrizione) VALUES (10, 'Cantiere'), (20, 'Ufficio');
INSERT INTO orari (codice, descrizione, colore_sfondo, colore_testo, giorni) VALUES
    (1, 'Ordinario', -3342388, -16777216, false), (2, 'Straordinario', -13312, -65536, false),
    (3, 'Ferie', -16711681, -16776961, true), (4, 'Notturno', -1, -16777216, false);
INSERT INTO ore (data, dipendente, commessa, orario, ore, minuti, giorni, costo, ricavo) VALUES
    ('2030-01-31', 1, 10, 1, 8, 0, 0, 160, 240),
    ('2030-02-01', 1, 10, 1, 7, 45, 0, 155, 230),
    ('2030-02-28', 1, 10, 2, 1, 30, 0, 45, 60),
    ('2030-02-10', 1, 20, 1, 0, 50, 0, 20, 30),
    ('2030-02-03', 2, 20, 1, 6, 40, 0, 120, 200),
    ('2030-02-04', 2, 0, 3, 0, 0, 1, 100, 0),
    ('2030-03-01', 3, 10, 2, 2, 50, 0, 80, 100);
