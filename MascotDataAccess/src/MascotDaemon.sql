-- Schema of the task database (version 2.5.0.2) read and written by MascotDataAccess and MascotLib.
-- Plain SQL for an SQLite file, used by both paths: the embedded engine (stubs/VistaDB) and ODBC
-- (unixODBC with the SQLite3 driver). Create a database with, for example:
--   python3 -c "import sqlite3,sys; sqlite3.connect(sys.argv[1]).executescript(open(sys.argv[2]).read())" tasks.vdb5 MascotDaemon.sql

CREATE TABLE Mascot_Daemon_Version (
    db_version VARCHAR(20) NOT NULL
);
INSERT INTO Mascot_Daemon_Version (db_version) VALUES ('2.5.0.2');

CREATE TABLE Mascot_Daemon_Tasks (
    task_UID INT NOT NULL PRIMARY KEY,
    task_label VARCHAR(255),
    parameter_set VARCHAR(255),
    import_filter VARCHAR(255),
    filter_options VARCHAR(255),
    schedule_type VARCHAR(50),
    new_files_only BIT,
    start_time DATETIME,
    monitor_directory VARCHAR(255),
    monitor_filename VARCHAR(255),
    follow_up SMALLINT,
    fu_score INT,
    fu_repeat BIT,
    fu_number INT,
    fu_interval VARCHAR(50),
    fu_move BIT,
    fu_discard BIT,
    fu_task VARCHAR(255),
    task_status VARCHAR(50),
    sub_directories BIT,
    user_name VARCHAR(255),
    computer_name VARCHAR(255),
    auto_print BIT,
    pre_task_command VARCHAR(255),
    pre_task_wait BIT,
    pre_task_halt BIT,
    pre_search_command VARCHAR(255),
    pre_search_wait BIT,
    pre_search_halt BIT,
    post_search_command VARCHAR(255),
    post_search_wait BIT,
    post_search_halt BIT,
    post_task_command VARCHAR(255),
    post_task_wait BIT,
    post_task_halt BIT,
    action_request VARCHAR(50),
    action_response VARCHAR(255),
    merge_data_files BIT,
    search_priority SMALLINT,
    mascot_user_id VARCHAR(255),
    filter_fields VARCHAR(4000),
    export_fields VARCHAR(4000)
);

CREATE TABLE Mascot_Daemon_Files (
    file_number INT NOT NULL PRIMARY KEY,
    task_UID INT,
    file_name VARCHAR(255),
    file_size INT,
    size_checked DATETIME,
    next_action DATETIME,
    mascot_task_id VARCHAR(255),
    intermediate VARCHAR(4000),
    file_comment VARCHAR(255),
    peak_list VARCHAR(255),
    sample_number INT
);

CREATE TABLE Mascot_Daemon_Results (
    result_number INT NOT NULL PRIMARY KEY,
    task_UID INT,
    accession VARCHAR(255),
    hit_mass INT,
    hit_score INT,
    title_text VARCHAR(255),
    seq_database VARCHAR(255),
    input_data_file VARCHAR(255),
    result_url VARCHAR(1000),
    submitted DATETIME,
    returned DATETIME,
    result_comment VARCHAR(255),
    auto_print BIT,
    distiller_project VARCHAR(255)
);

CREATE TABLE Mascot_Daemon_Parameters (
    parameter_set_label VARCHAR(255) NOT NULL PRIMARY KEY,
    COM VARCHAR(255),
    SEG REAL,
    TOL REAL,
    TOLU VARCHAR(50),
    ITOL REAL,
    ITOLU VARCHAR(50),
    PFA INT,
    DB VARCHAR(255),
    MODS VARCHAR(1000),
    MASS VARCHAR(50),
    CLE VARCHAR(255),
    SEARCH VARCHAR(50),
    USERNAME VARCHAR(255),
    USEREMAIL VARCHAR(255),
    CHARGE VARCHAR(50),
    REPORT INT,
    OVERVIEW VARCHAR(50),
    FORMAT VARCHAR(255),
    IT_MODS VARCHAR(1000),
    PRECURSOR REAL,
    TAXONOMY VARCHAR(255),
    REPTYPE VARCHAR(50),
    ICAT VARCHAR(50),
    INSTRUMENT VARCHAR(255),
    QUANTITATION VARCHAR(255),
    PEP_ISOTOPE_ERROR INT,
    DECOY VARCHAR(50),
    ERRORTOLERANT VARCHAR(50),
    last_modified DATETIME
);

CREATE TABLE Mascot_Daemon_Heartbeat (
    row_number INTEGER PRIMARY KEY,
    computer_name VARCHAR(255),
    last_modified DATETIME
);

CREATE TABLE Daemon_Event (
    event_number INTEGER PRIMARY KEY,
    user_name VARCHAR(255),
    computer_name VARCHAR(255),
    event_type VARCHAR(20),
    date_time DATETIME,
    task_number INT,
    task_label VARCHAR(255),
    data_file VARCHAR(255),
    message VARCHAR(4000)
);
