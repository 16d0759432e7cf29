-- Schema of the site's database (SQLite), made by the IKdoLib stand-in from db/*.sql in name order.
-- Named stored procedures and queries: their SQL text, run with the caller's parameters (@name).
CREATE TABLE KdoProcedure (Name TEXT PRIMARY KEY COLLATE NOCASE, Body TEXT NOT NULL);
-- Seized database semaphores, one row each.
CREATE TABLE KdoSemaphore (Name TEXT PRIMARY KEY COLLATE NOCASE, Owner TEXT NOT NULL);
