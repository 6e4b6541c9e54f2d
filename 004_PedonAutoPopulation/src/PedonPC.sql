-- Pedon PC tables that PedonAutoPopulation reads and writes, with the columns it uses (SQLite).
-- Access types: Long Integer -> INTEGER, Double -> DOUBLE, Text -> TEXT, Date/Time -> DATETIME.
-- The part picks new ids itself (MAX(id) + 1), so the id columns are plain INTEGER PRIMARY KEYs.
-- Make a database: see stubs/AccessDb/README.md.

CREATE TABLE site (
    siteiid INTEGER PRIMARY KEY,
    sdbiidref INTEGER,
    usiteid TEXT,
    horizdatnm INTEGER,
    latstddecimaldegrees DOUBLE,
    longstddecimaldegrees DOUBLE,
    latdegrees INTEGER,
    latminutes INTEGER,
    latseconds DOUBLE,
    latdir INTEGER,
    longdegrees INTEGER,
    longminutes INTEGER,
    longseconds DOUBLE,
    longdir INTEGER,
    utmzone INTEGER,
    utmnorthing DOUBLE,
    utmeasting DOUBLE
);

CREATE TABLE siteobs (
    siteobsiid INTEGER PRIMARY KEY,
    siteiidref INTEGER,
    obsdate DATETIME,
    obsdatekind INTEGER
);

CREATE TABLE pedon (
    peiid INTEGER PRIMARY KEY,
    upedonid TEXT,
    siteobsiidref INTEGER,
    pedbiidref INTEGER
);

CREATE TABLE area (
    areaiid INTEGER PRIMARY KEY,
    areasymbol TEXT,
    areatypeiidref INTEGER
);

CREATE TABLE siteaoverlap (
    sareaoviid INTEGER PRIMARY KEY,
    siteiidref INTEGER,
    areaiidref INTEGER,
    UNIQUE (siteiidref, areaiidref)
);

-- Not a standard Pedon PC table: the results table of "Convert to NAD83".
CREATE TABLE SiteNad83 (
    siteiid INTEGER PRIMARY KEY,
    Latitude DOUBLE,
    Longitude DOUBLE,
    description INTEGER
);
