-- Stand-in for the SQL Server database of the AtomFeedDataset sample: schema and seed data,
-- loaded into SQLite by the SQL Server stand-in (stubs/SqlServer) when it starts.
CREATE TABLE Feed (
  Title   TEXT,
  Link    TEXT,
  Updated TEXT,
  Author  TEXT,
  Id      TEXT
);
INSERT INTO Feed (Title, Link, Updated, Author, Id) VALUES
  ('Feeds from the database', 'http://127.0.0.1:8082/index.html', '2026-12-01T10:00:00', 'Database Author', 'http://127.0.0.1:8082/db/feed');

CREATE TABLE Entries (
  Title   TEXT,
  Link    TEXT,
  Updated TEXT,
  Summary TEXT,
  Id      TEXT
);
INSERT INTO Entries (Title, Link, Updated, Summary, Id) VALUES
  ('First database entry',  'http://127.0.0.1:8082/db/entries/1.html', '2026-12-01T10:00:00', 'Summary of the first database entry',  'http://127.0.0.1:8082/db/entries/1'),
  ('Second database entry', 'http://127.0.0.1:8082/db/entries/2.html', '2026-11-30T15:30:00', 'Summary of the second database entry', 'http://127.0.0.1:8082/db/entries/2'),
  ('Third database entry',  'http://127.0.0.1:8082/db/entries/3.html', '2026-11-29T08:15:00', 'Summary of the third database entry',  'http://127.0.0.1:8082/db/entries/3');
