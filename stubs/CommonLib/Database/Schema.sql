-- Stand-in schema of the company database: request rows, stored request and response XML, and
-- error descriptions. Run whenever a connection opens; it only creates what is missing.
CREATE TABLE IF NOT EXISTS Request (
    Request_Id INTEGER PRIMARY KEY,
    Request_Status INTEGER NOT NULL,
    Request_ProcessTime TEXT,
    Request_CompleteTime TEXT
);

CREATE TABLE IF NOT EXISTS RequestResponseXML (
    Id INTEGER PRIMARY KEY AUTOINCREMENT,
    Request_Id INTEGER NOT NULL,
    XML_Type INTEGER NOT NULL,
    XML_Data TEXT NOT NULL,
    Created_Time TEXT NOT NULL
);

CREATE TABLE IF NOT EXISTS ErrorCode (
    RespCode TEXT PRIMARY KEY,
    ErrorDesc TEXT NOT NULL
);

INSERT OR IGNORE INTO ErrorCode (RespCode, ErrorDesc) VALUES
    ('CommunicationFailed', 'Communication with the back office failed'),
    ('XMLTransformation', 'The back office reply could not be transformed'),
    ('DefaultError', 'An unexpected error occurred');
