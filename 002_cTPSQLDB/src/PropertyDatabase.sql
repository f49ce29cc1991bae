-- Schema of the host's SQLite property database, as cTPSQLDB reads it (every column by position;
-- column 0 is an ID that is never read). One example catalog table of each kind is shown: a
-- catalog row (Name, TableName) points at the tables [MATL-<TableName>], [SURF-<TableName>],
-- [FLUORES-<TableName>] and [SURFSRC-<TableName>]. For dye and source catalogs Name must equal
-- TableName. Wavelengths are in micrometres, angles in degrees. Types: SpectralType 0 Rectangular,
-- 1 Gaussian, 2 Solar, 3 Table; AngularType 0 Lambertian, 1 Uniform, 2 Gaussian, 3 Solar, 4 Table.
CREATE TABLE [MaterialCatalogs]      (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, TableName TEXT NOT NULL);
CREATE TABLE [SurfaceCatalogs]       (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, TableName TEXT NOT NULL);
CREATE TABLE [FluoresCatalogs]       (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, TableName TEXT NOT NULL);
CREATE TABLE [SurfaceSourceCatalogs] (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, TableName TEXT NOT NULL);
CREATE TABLE [MATL-Glass]        (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL);
CREATE TABLE [SurfaceProperties] (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL);
CREATE TABLE [SURF-Paints]       (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL);
CREATE TABLE [FLUORES-Dyes] (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, Description TEXT NOT NULL DEFAULT '',
   Unread3 REAL, Unread4 REAL, PeakExtinction REAL NOT NULL, QuantumEfficiency REAL NOT NULL);
CREATE TABLE [FLUORES-Dyes-EmissionData]   (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, Temperature REAL NOT NULL,
   Wavelength REAL NOT NULL, RelativeEmission REAL NOT NULL);
CREATE TABLE [FLUORES-Dyes-ExcitationData] (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, Temperature REAL NOT NULL,
   Wavelength REAL NOT NULL, RelativeAbsorption REAL NOT NULL, RelativeExcitation REAL NOT NULL);
CREATE TABLE [SURFSRC-LEDs] (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, Description TEXT NOT NULL DEFAULT '',
   SpectralType INTEGER NOT NULL, AngularType INTEGER NOT NULL, Photometric INTEGER NOT NULL DEFAULT 0,
   PerArea INTEGER NOT NULL DEFAULT 0, TotalEmission REAL NOT NULL DEFAULT 1, Wavelength1 REAL NOT NULL DEFAULT 0,
   Wavelength2 REAL NOT NULL DEFAULT 0, Angle1 REAL NOT NULL DEFAULT 0, Angle2 REAL NOT NULL DEFAULT 0);
CREATE TABLE [SURFSRC-LEDs-Data] (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, Temperature REAL NOT NULL,
   Wavelength REAL NOT NULL, PolarAngle REAL NOT NULL, AziAngle REAL NOT NULL, Emissivity REAL NOT NULL);
