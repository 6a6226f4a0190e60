-- Schema of contacts.vdb5 (My.Settings.ConnectionString): RecordSet's Sheet1, the contacts.
CREATE TABLE Sheet1 (
    RecordNumber INTEGER PRIMARY KEY AUTOINCREMENT,
    FirstName TEXT,
    LastName TEXT,
    Title TEXT,
    DateOfBirth DATETIME);
