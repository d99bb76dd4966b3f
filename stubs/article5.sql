-- Stand-in Article 5 database: an excerpt of the frequency allocation table (28-30.01 MHz and
-- 430-440 MHz, Regions 1, 2 and 3), in the tables and columns the program reads. SQLite reads it
-- through stubs/OleDb.vb; stubs/make-databases.sh adds the srs_ooak row of each edition.
CREATE TABLE alloctypes (alloctypeid INT PRIMARY KEY, alloctype TEXT(100));
CREATE TABLE freq (freqid INT PRIMARY KEY, freqregion INT, freq_min DOUBLE, freq_max DOUBLE);
CREATE TABLE freqalloc (freqallocid INT PRIMARY KEY, freqid INT, alloctypeid INT, isprimary YESNO);
CREATE TABLE notes (noteid INT PRIMARY KEY, notename TEXT(20), notetext MEMO);
CREATE TABLE freqallocnotes (freqallocnoteid INTEGER PRIMARY KEY, freqallocid INT, noteid INT, isfreqlevel YESNO);
CREATE TABLE srs_ooak (version_no INT, version_no_sub INT);

INSERT INTO alloctypes VALUES
 (1, 'Amateur'), (2, 'Amateur-satellite'), (3, 'Fixed'), (4, 'Mobile'),
 (5, 'Space operation (satellite identification)'), (6, 'Space research'),
 (7, 'Radiolocation'), (8, 'Earth exploration-satellite (active)');

-- freqid: region digit, then band number.
INSERT INTO freq VALUES
 (11, 1, 28, 29.7), (12, 1, 29.7, 30.005), (13, 1, 30.005, 30.01),
 (14, 1, 430, 432), (15, 1, 432, 438), (16, 1, 438, 440),
 (21, 2, 28, 29.7), (22, 2, 29.7, 30.005), (23, 2, 30.005, 30.01),
 (24, 2, 430, 432), (25, 2, 432, 440),
 (31, 3, 28, 29.7), (32, 3, 29.7, 30.005), (33, 3, 30.005, 30.01),
 (34, 3, 430, 432), (35, 3, 432, 440);

-- freqallocid: freqid, then the service's place in the band.
INSERT INTO freqalloc VALUES
 (111, 11, 1, 1), (112, 11, 2, 1), (121, 12, 3, 1), (122, 12, 4, 1),
 (131, 13, 5, 1), (132, 13, 3, 1), (133, 13, 4, 1), (134, 13, 6, 1),
 (141, 14, 1, 1), (142, 14, 7, 1),
 (151, 15, 1, 1), (152, 15, 7, 1), (153, 15, 8, 0),
 (161, 16, 1, 1), (162, 16, 7, 1),
 (211, 21, 1, 1), (212, 21, 2, 1), (221, 22, 3, 1), (222, 22, 4, 1),
 (231, 23, 5, 1), (232, 23, 3, 1), (233, 23, 4, 1), (234, 23, 6, 1),
 (241, 24, 7, 1), (242, 24, 1, 0),
 (251, 25, 7, 1), (252, 25, 1, 0), (253, 25, 8, 0),
 (311, 31, 1, 1), (312, 31, 2, 1), (321, 32, 3, 1), (322, 32, 4, 1),
 (331, 33, 5, 1), (332, 33, 3, 1), (333, 33, 4, 1), (334, 33, 6, 1),
 (341, 34, 7, 1), (342, 34, 1, 0),
 (351, 35, 7, 1), (352, 35, 1, 0), (353, 35, 8, 0);

-- noteid runs against the note order, so a page sorts its notes itself. 5.53 belongs to a band
-- outside this excerpt: no allocation here carries it.
INSERT INTO notes VALUES
 (1, '5.282', 'The amateur-satellite service may operate in parts of this band if it causes no harmful interference to other services.'),
 (2, '5.279A', 'Active spaceborne sensors in this band must meet the technical conditions of an ITU-R Recommendation.'),
 (3, '5.279', 'In one country parts of this band are also allocated to the land mobile service, subject to agreement with neighbours.'),
 (4, '5.278', 'In some countries of Region 2 the amateur service has primary status in this band.'),
 (5, '5.276', 'In a number of countries this band is also allocated to the fixed service on a primary basis.'),
 (6, '5.272', 'In one country the amateur service has a different category in part of this band.'),
 (7, '5.271', 'In some countries this band is also allocated to another service on a secondary basis.'),
 (8, '5.138', 'Parts of this band are designated for industrial, scientific and medical (ISM) applications, whose interference radio services must accept.'),
 (9, '5.53', 'Administrations authorizing frequencies below the lowest allocated band shall ensure that no harmful interference is caused.');

-- A frequency-level note (isfreqlevel 1) is linked to every allocation of its band, a
-- service-level note (isfreqlevel 0) to its service's allocation.
CREATE TEMP TABLE freqnotes (freqid INT, noteid INT);
INSERT INTO freqnotes VALUES
 (14, 7), (14, 6), (14, 5),
 (15, 8), (15, 7), (15, 5), (15, 1),
 (16, 7), (16, 5),
 (24, 7), (24, 5), (24, 4), (24, 3),
 (25, 7), (25, 5), (25, 4), (25, 3), (25, 1),
 (34, 7), (34, 5), (34, 4), (34, 3),
 (35, 7), (35, 5), (35, 4), (35, 3), (35, 1);
INSERT INTO freqallocnotes (freqallocid, noteid, isfreqlevel)
 SELECT freqalloc.freqallocid, freqnotes.noteid, 1 FROM freqnotes, freqalloc WHERE freqalloc.freqid = freqnotes.freqid;
INSERT INTO freqallocnotes (freqallocid, noteid, isfreqlevel) VALUES (153, 2, 0), (253, 2, 0), (353, 2, 0);
