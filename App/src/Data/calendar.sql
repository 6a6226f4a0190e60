-- Schema of calendar.vdb5 (My.Settings.ConnectionString3): the tables of EventDataSet.
-- Appointments: EventStatusTableAdapter (firstText = subject, secondText = description,
-- thirdText = location, flag = all-day event).
CREATE TABLE Appointments (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    firstText TEXT,
    startDate DATETIME NOT NULL,
    endDate DATETIME NOT NULL,
    secondText TEXT,
    MasterEventID INT,
    thirdText TEXT,
    fourthText TEXT,
    BackgroundID INT,
    StatusID INT,
    ParentID INT,
    fifthText TEXT,
    flag BOOLEAN NOT NULL DEFAULT 0);
-- AppointmentsResources: EventTableAdapter.
CREATE TABLE AppointmentsResources (
    firstValue INT NOT NULL,
    secondValue INT NOT NULL,
    PRIMARY KEY (firstValue, secondValue));
-- EmailAttachments: RecordTableAdapter.
CREATE TABLE EmailAttachments (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    EmailID TEXT NOT NULL,
    FileName TEXT NOT NULL,
    AttachmentID INT);
