-- Sample lookup database for database validation (part 016), reached through ODBC DSN "DbvLookup"
-- (run.sh makes Lookup.db from this file and registers the DSN).
CREATE TABLE Customers (CustNo INTEGER PRIMARY KEY, Name TEXT NOT NULL, City TEXT NOT NULL, Since DATE, Balance REAL);
INSERT INTO Customers VALUES (1001, 'Acme Tools', 'Berlin', '2019-04-01', 1234.5), (1002, 'Bolt Supplies', 'Paris', '2021-09-15', 0);
CREATE TABLE Contacts (Name TEXT NOT NULL, Phone TEXT NOT NULL, CustNo INTEGER NOT NULL);
INSERT INTO Contacts VALUES ('Smith', '555-0101', 1001), ('Smith', '555-0199', 1002), ('Jones', '555-0150', 1002);
