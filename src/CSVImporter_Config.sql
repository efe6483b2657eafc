-- Schema of CSVImporter_Config.mdb, the jobs that frmDebug reads (ReadIniDatabase, ReadIniColumns).
-- One row of [Databases] a job; FiledFieldName names the column of [FieldsNames] that holds the
-- job's CSV header names, each mapped to the destination column in PBItem.
CREATE TABLE [Databases] (
    [Id] INTEGER PRIMARY KEY,
    [Enabled] BIT NOT NULL,
    [Name] TEXT,
    [CnnString] TEXT,
    [DestinationTable] TEXT,
    [FiledFieldName] TEXT,
    [Source] TEXT,
    [Separator] TEXT,
    [ValueBoundary] TEXT,
    [ConcatShortLines] BIT NOT NULL
);

-- Each job adds its own column here, named by its FiledFieldName.
CREATE TABLE [FieldsNames] (
    [FieldNumber] INTEGER PRIMARY KEY,
    [PBItem] TEXT,
    [ColumnName] TEXT
);
