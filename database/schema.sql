-- Schema of Stampe Periodiche: employees, jobs, schedules, time records and the texts of the forms.
-- Safe to load twice.
CREATE TABLE IF NOT EXISTS dipendenti (
    codice integer PRIMARY KEY,
    cognome text NOT NULL,
    nome text NOT NULL
);

CREATE TABLE IF NOT EXISTS commesse (
    codice integer PRIMARY KEY,
    descrizione text NOT NULL
);

-- colore_sfondo and colore_testo are ARGB colours as integers; giorni: the schedule is counted in days.
CREATE TABLE IF NOT EXISTS orari (
    codice integer PRIMARY KEY,
    descrizione text NOT NULL,
    colore_sfondo integer NOT NULL DEFAULT -1,
    colore_testo integer NOT NULL DEFAULT -16777216,
    giorni boolean NOT NULL DEFAULT false
);

-- One time record: commessa 0 is no job; costo and ricavo are the record's cost and revenue.
CREATE TABLE IF NOT EXISTS ore (
    id serial PRIMARY KEY,
    data date NOT NULL,
    dipendente integer NOT NULL REFERENCES dipendenti,
    commessa integer NOT NULL DEFAULT 0,
    orario integer NOT NULL REFERENCES orari,
    ore integer NOT NULL DEFAULT 0,
    minuti integer NOT NULL DEFAULT 0,
    giorni double precision NOT NULL DEFAULT 0,
    costo double precision NOT NULL DEFAULT 0,
    ricavo double precision NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS testi (
    indice integer NOT NULL,
    lingua text NOT NULL,
    descrizione text NOT NULL,
    PRIMARY KEY (indice, lingua)
);

INSERT INTO testi (indice, lingua, descrizione) VALUES
    (1, 'ITALIANO', 'Versione'), (1, 'ENGLISH', 'Version'),
    (3, 'ITALIANO', 'Guida'), (3, 'ENGLISH', 'Help'),
    (9, 'ITALIANO', 'Chiudi'), (9, 'ENGLISH', 'Close'),
    (82, 'ITALIANO', 'Mese'), (82, 'ENGLISH', 'Month'),
    (83, 'ITALIANO', 'Anno'), (83, 'ENGLISH', 'Year'),
    (301, 'ITALIANO', 'Dipendente'), (301, 'ENGLISH', 'Employee'),
    (303, 'ITALIANO', 'Totale'), (303, 'ENGLISH', 'Total'),
    (701, 'ITALIANO', 'Ore'), (701, 'ENGLISH', 'Hours'),
    (702, 'ITALIANO', 'Minuti'), (702, 'ENGLISH', 'Minutes'),
    (724, 'ITALIANO', 'Giorni'), (724, 'ENGLISH', 'Days'),
    (733, 'ITALIANO', 'Dal mese'), (733, 'ENGLISH', 'From month'),
    (734, 'ITALIANO', 'Al mese'), (734, 'ENGLISH', 'To month'),
    (735, 'ITALIANO', 'Anno'), (735, 'ENGLISH', 'Year'),
    (737, 'ITALIANO', 'Visualizza'), (737, 'ENGLISH', 'Show'),
    (749, 'ITALIANO', 'Esporta in Excel'), (749, 'ENGLISH', 'Export to Excel'),
    (751, 'ITALIANO', 'Totali per dipendente'), (751, 'ENGLISH', 'Totals per employee'),
    (795, 'ITALIANO', 'Totali per commessa'), (795, 'ENGLISH', 'Totals per job'),
    (796, 'ITALIANO', 'Dipendente'), (796, 'ENGLISH', 'Employee'),
    (797, 'ITALIANO', 'Commessa'), (797, 'ENGLISH', 'Job'),
    (846, 'ITALIANO', 'Costo'), (846, 'ENGLISH', 'Cost'),
    (847, 'ITALIANO', 'Ricavo'), (847, 'ENGLISH', 'Revenue'),
    (897, 'ITALIANO', 'Totali giornalieri'), (897, 'ENGLISH', 'Daily totals'),
    (905, 'ITALIANO', 'Suddividi per orario'), (905, 'ENGLISH', 'Split by schedule'),
    (907, 'ITALIANO', 'Suddividi per commessa'), (907, 'ENGLISH', 'Split by job')
ON CONFLICT DO NOTHING;
