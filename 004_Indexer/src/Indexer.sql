-- The Indexer's database: one row a record in dataentry (f4 holds the name of whoever has the
-- record open for editing, '' when nobody has); tblImageDetail gives a record's file details.
CREATE TABLE dataentry (
    recordid INTEGER PRIMARY KEY,
    filename VARCHAR(260) NOT NULL DEFAULT '',
    name VARCHAR(100) NOT NULL DEFAULT '',
    year VARCHAR(10) NOT NULL DEFAULT '',
    comments VARCHAR(1000) NOT NULL DEFAULT '',
    userfieldaname VARCHAR(50) NOT NULL DEFAULT '',
    userfieldavalue VARCHAR(100) NOT NULL DEFAULT '',
    userfieldbname VARCHAR(50) NOT NULL DEFAULT '',
    userfieldbvalue VARCHAR(100) NOT NULL DEFAULT '',
    userfieldcname VARCHAR(50) NOT NULL DEFAULT '',
    userfieldcvalue VARCHAR(100) NOT NULL DEFAULT '',
    f4 VARCHAR(50) NOT NULL DEFAULT ''
);
CREATE VIEW tblImageDetail AS
    SELECT recordid AS RecordID, filename AS Filename, userfieldavalue AS UserFieldA,
        userfieldbvalue AS UserFieldB, userfieldcvalue AS UserFieldC, year AS Year
    FROM dataentry;
