-- Schema of the operations database stand-in (a SQLite file named by OpeSvrSQL in ComprasPOST.ini).
CREATE TABLE compras (
    id INTEGER PRIMARY KEY,
    folio TEXT NOT NULL,
    fecha TEXT NOT NULL,
    subtotal NUMERIC NOT NULL,
    iva NUMERIC NOT NULL,
    total NUMERIC NOT NULL
);
