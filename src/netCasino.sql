-- Esquema de la base de dades del gestor (SQLite)
CREATE TABLE partides (
    id INTEGER PRIMARY KEY,
    jocid INTEGER,
    estat TEXT,
    multijugador INTEGER DEFAULT 0,
    njugadors INTEGER DEFAULT 0,
    n INTEGER DEFAULT 1,
    dataAposta TEXT,
    dataFi TEXT,
    idpl1 INTEGER, saldopl1 INTEGER DEFAULT 0, jugapl1 INTEGER DEFAULT 0,
    tipusApostapl1 INTEGER DEFAULT 0, valorApostapl1 INTEGER DEFAULT 0, quantApostapl1 INTEGER DEFAULT 0,
    idpl2 INTEGER, saldopl2 INTEGER DEFAULT 0, jugapl2 INTEGER DEFAULT 0,
    tipusApostapl2 INTEGER DEFAULT 0, valorApostapl2 INTEGER DEFAULT 0, quantApostapl2 INTEGER DEFAULT 0,
    idpl3 INTEGER, saldopl3 INTEGER DEFAULT 0, jugapl3 INTEGER DEFAULT 0,
    tipusApostapl3 INTEGER DEFAULT 0, valorApostapl3 INTEGER DEFAULT 0, quantApostapl3 INTEGER DEFAULT 0,
    idpl4 INTEGER, saldopl4 INTEGER DEFAULT 0, jugapl4 INTEGER DEFAULT 0,
    tipusApostapl4 INTEGER DEFAULT 0, valorApostapl4 INTEGER DEFAULT 0, quantApostapl4 INTEGER DEFAULT 0,
    result1 INTEGER DEFAULT 0,
    result2 INTEGER DEFAULT 0,
    partidesSenseApostes INTEGER DEFAULT 0
);

CREATE TABLE aux_partides (
    idPartida INTEGER,
    valor INTEGER
);
