-- One brand's product database (ProductData\<Brand>_sqlite.db), as ProductDataBase reads it.
-- Brands: one row per brand; Compatibility below 2 makes GetDBConnection delete the file.
CREATE TABLE Brands (Name TEXT NOT NULL, Created TEXT, Modified TEXT, Compatibility INTEGER NOT NULL);
-- Structure: the product families.
CREATE TABLE Structure (FamilyID INTEGER PRIMARY KEY, Family TEXT);
-- Files: thumbnails, images, spec sheets and models; URL is where a file missing here is fetched.
CREATE TABLE Files (FileID INTEGER PRIMARY KEY, FileBlob BLOB, Extension TEXT, URL TEXT);
-- Photometry: one row per product; the *ID columns point at Files.FileID.
CREATE TABLE Photometry (PhotometryID INTEGER PRIMARY KEY, PhotometryGUID TEXT, LumCat TEXT, Manufac TEXT,
  FamilyID INTEGER REFERENCES Structure (FamilyID), ImageSmallID INTEGER, ImageLargeID INTEGER,
  SpecSheetID INTEGER, ModelID INTEGER);
