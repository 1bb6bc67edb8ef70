CREATE TABLE DatabaseVersion (MajorVersionNumber int NOT NULL, MinorVersionNumber int NOT NULL, BuildVersionNumber int NOT NULL, RevisionVersionNumber int NOT NULL)
GO
INSERT INTO DatabaseVersion (MajorVersionNumber, MinorVersionNumber, BuildVersionNumber, RevisionVersionNumber) VALUES (0, 95, 0, 9484)
GO
CREATE TABLE TimeZoneDstData (TimeZoneId tinyint NOT NULL PRIMARY KEY, DisplayName nvarchar(100) NOT NULL, StandardName nvarchar(100) NOT NULL, DaylightName nvarchar(100) NOT NULL, IsDSTUsed bit NOT NULL, Bias smallint NOT NULL, DstBias smallint NOT NULL, DstMonth tinyint NOT NULL, DstWeek tinyint NOT NULL, DstDayofWeek tinyint NOT NULL, DstHour tinyint NOT NULL, DstMinute tinyint NOT NULL, DstSecond tinyint NOT NULL, StandardMonth tinyint NOT NULL, StandardWeek tinyint NOT NULL, StandardDayofWeek tinyint NOT NULL, StandardHour tinyint NOT NULL, StandardMinute tinyint NOT NULL, StandardSecond tinyint NOT NULL)
GO
INSERT INTO TimeZoneDstData (TimeZoneId, DisplayName, StandardName, DaylightName, IsDSTUsed, Bias, DstBias, DstMonth, DstWeek, DstDayofWeek, DstHour, DstMinute, DstSecond, StandardMonth, StandardWeek, StandardDayofWeek, StandardHour, StandardMinute, StandardSecond) VALUES (1, '(UTC-05:00) Eastern Time (US & Canada)', 'Eastern Standard Time', 'Eastern Daylight Time', 1, 300, -60, 3, 2, 0, 2, 0, 0, 11, 1, 0, 2, 0, 0)
GO
INSERT INTO TimeZoneDstData (TimeZoneId, DisplayName, StandardName, DaylightName, IsDSTUsed, Bias, DstBias, DstMonth, DstWeek, DstDayofWeek, DstHour, DstMinute, DstSecond, StandardMonth, StandardWeek, StandardDayofWeek, StandardHour, StandardMinute, StandardSecond) VALUES (2, '(UTC-07:00) Mountain Time (US & Canada)', 'Mountain Standard Time', 'Mountain Daylight Time', 1, 420, -60, 3, 2, 0, 2, 0, 0, 11, 1, 0, 2, 0, 0)
GO
INSERT INTO TimeZoneDstData (TimeZoneId, DisplayName, StandardName, DaylightName, IsDSTUsed, Bias, DstBias, DstMonth, DstWeek, DstDayofWeek, DstHour, DstMinute, DstSecond, StandardMonth, StandardWeek, StandardDayofWeek, StandardHour, StandardMinute, StandardSecond) VALUES (3, '(UTC-09:00) Alaska', 'Alaskan Standard Time', 'Alaskan Daylight Time', 1, 540, -60, 3, 2, 0, 2, 0, 0, 11, 1, 0, 2, 0, 0)
GO
INSERT INTO TimeZoneDstData (TimeZoneId, DisplayName, StandardName, DaylightName, IsDSTUsed, Bias, DstBias, DstMonth, DstWeek, DstDayofWeek, DstHour, DstMinute, DstSecond, StandardMonth, StandardWeek, StandardDayofWeek, StandardHour, StandardMinute, StandardSecond) VALUES (4, '(UTC-06:00) Central Time (US & Canada)', 'Central Standard Time', 'Central Daylight Time', 1, 360, -60, 3, 2, 0, 2, 0, 0, 11, 1, 0, 2, 0, 0)
GO
INSERT INTO TimeZoneDstData (TimeZoneId, DisplayName, StandardName, DaylightName, IsDSTUsed, Bias, DstBias, DstMonth, DstWeek, DstDayofWeek, DstHour, DstMinute, DstSecond, StandardMonth, StandardWeek, StandardDayofWeek, StandardHour, StandardMinute, StandardSecond) VALUES (5, '(UTC-08:00) Pacific Time (US & Canada)', 'Pacific Standard Time', 'Pacific Daylight Time', 1, 480, -60, 3, 2, 0, 2, 0, 0, 11, 1, 0, 2, 0, 0)
GO
INSERT INTO TimeZoneDstData (TimeZoneId, DisplayName, StandardName, DaylightName, IsDSTUsed, Bias, DstBias, DstMonth, DstWeek, DstDayofWeek, DstHour, DstMinute, DstSecond, StandardMonth, StandardWeek, StandardDayofWeek, StandardHour, StandardMinute, StandardSecond) VALUES (6, '(UTC+08:00) Beijing, Chongqing, Hong Kong, Urumqi', 'China Standard Time', 'China Daylight Time', 0, -480, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0)
GO
INSERT INTO TimeZoneDstData (TimeZoneId, DisplayName, StandardName, DaylightName, IsDSTUsed, Bias, DstBias, DstMonth, DstWeek, DstDayofWeek, DstHour, DstMinute, DstSecond, StandardMonth, StandardWeek, StandardDayofWeek, StandardHour, StandardMinute, StandardSecond) VALUES (7, '(UTC-10:00) Hawaii', 'Hawaiian Standard Time', 'Hawaiian Daylight Time', 0, 600, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0)
GO
INSERT INTO TimeZoneDstData (TimeZoneId, DisplayName, StandardName, DaylightName, IsDSTUsed, Bias, DstBias, DstMonth, DstWeek, DstDayofWeek, DstHour, DstMinute, DstSecond, StandardMonth, StandardWeek, StandardDayofWeek, StandardHour, StandardMinute, StandardSecond) VALUES (8, '(UTC-06:00) Guadalajara, Mexico City, Monterrey', 'Central Standard Time (Mexico)', 'Central Daylight Time (Mexico)', 0, 360, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0)
GO
INSERT INTO TimeZoneDstData (TimeZoneId, DisplayName, StandardName, DaylightName, IsDSTUsed, Bias, DstBias, DstMonth, DstWeek, DstDayofWeek, DstHour, DstMinute, DstSecond, StandardMonth, StandardWeek, StandardDayofWeek, StandardHour, StandardMinute, StandardSecond) VALUES (9, '(UTC-05:00) Indiana (East)', 'US Eastern Standard Time', 'US Eastern Daylight Time', 1, 300, -60, 3, 2, 0, 2, 0, 0, 11, 1, 0, 2, 0, 0)
GO
INSERT INTO TimeZoneDstData (TimeZoneId, DisplayName, StandardName, DaylightName, IsDSTUsed, Bias, DstBias, DstMonth, DstWeek, DstDayofWeek, DstHour, DstMinute, DstSecond, StandardMonth, StandardWeek, StandardDayofWeek, StandardHour, StandardMinute, StandardSecond) VALUES (10, '(UTC-07:00) Arizona', 'US Mountain Standard Time', 'US Mountain Daylight Time', 0, 420, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0)
GO
INSERT INTO TimeZoneDstData (TimeZoneId, DisplayName, StandardName, DaylightName, IsDSTUsed, Bias, DstBias, DstMonth, DstWeek, DstDayofWeek, DstHour, DstMinute, DstSecond, StandardMonth, StandardWeek, StandardDayofWeek, StandardHour, StandardMinute, StandardSecond) VALUES (11, '(UTC+09:00) Seoul', 'Korea Standard Time', 'Korea Daylight Time', 0, -540, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0)
GO
INSERT INTO TimeZoneDstData (TimeZoneId, DisplayName, StandardName, DaylightName, IsDSTUsed, Bias, DstBias, DstMonth, DstWeek, DstDayofWeek, DstHour, DstMinute, DstSecond, StandardMonth, StandardWeek, StandardDayofWeek, StandardHour, StandardMinute, StandardSecond) VALUES (12, '(UTC-04:00) Atlantic Time (Canada)', 'Atlantic Standard Time', 'Atlantic Daylight Time', 1, 240, -60, 3, 2, 0, 2, 0, 0, 11, 1, 0, 2, 0, 0)
GO
INSERT INTO TimeZoneDstData (TimeZoneId, DisplayName, StandardName, DaylightName, IsDSTUsed, Bias, DstBias, DstMonth, DstWeek, DstDayofWeek, DstHour, DstMinute, DstSecond, StandardMonth, StandardWeek, StandardDayofWeek, StandardHour, StandardMinute, StandardSecond) VALUES (13, '(UTC-03:30) Newfoundland', 'Newfoundland Standard Time', 'Newfoundland Daylight Time', 1, 210, -60, 3, 2, 0, 2, 0, 0, 11, 1, 0, 2, 0, 0)
GO
CREATE TABLE CityAstronomicalData (CityId smallint NOT NULL PRIMARY KEY, CityName nvarchar(100) NOT NULL, Latitude smallint NOT NULL, SunriseHour tinyint NOT NULL, SunriseMinute tinyint NOT NULL, SunsetHour tinyint NOT NULL, SunsetMinute tinyint NOT NULL, SRSSDate datetime NOT NULL)
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (1, 'Albany NY', 43, 7, 25, 16, 31, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (2, 'Albuquerque NM', 35, 7, 14, 17, 5, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (3, 'Anchorage AK', 61, 10, 14, 15, 51, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (4, 'Atlanta GA', 34, 7, 42, 17, 39, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (5, 'Austin TX', 30, 7, 27, 17, 41, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (6, 'Baltimore MD', 39, 7, 26, 16, 53, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (7, 'Billings MT', 46, 7, 55, 16, 39, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (8, 'Birmingham AL', 34, 6, 51, 16, 49, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (9, 'Bismarck ND', 47, 8, 28, 17, 4, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (10, 'Boise ID', 44, 8, 18, 17, 17, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (11, 'Boston MA', 42, 7, 13, 16, 21, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (12, 'Buffalo NY', 43, 7, 46, 16, 51, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (13, 'Calgary AB', 51, 8, 40, 16, 39, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (14, 'Charleston SC', 33, 7, 22, 17, 23, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (15, 'Charleston WV', 38, 7, 43, 17, 16, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (16, 'Charlotte NC', 35, 7, 32, 17, 21, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (17, 'Cheyenne WY', 41, 7, 24, 16, 40, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (18, 'Chicago IL', 42, 7, 18, 16, 29, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (19, 'Cincinnati OH', 39, 7, 57, 17, 25, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (20, 'Cleveland OH', 42, 7, 53, 17, 6, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (21, 'Columbia SC', 34, 7, 29, 17, 25, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (22, 'Columbus OH', 40, 7, 53, 17, 16, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (23, 'Dallas TX', 33, 7, 29, 17, 31, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (24, 'Denver CO', 40, 7, 21, 16, 45, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (25, 'Des Moines IA', 42, 7, 41, 16, 54, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (26, 'Detroit MI', 42, 8, 1, 17, 9, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (27, 'Duluth MN', 47, 7, 53, 16, 29, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (28, 'Edmonton AB', 54, 8, 50, 16, 23, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (29, 'El Paso TX', 32, 7, 6, 17, 12, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (30, 'Fairbanks AK', 65, 10, 55, 14, 52, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (31, 'Fargo ND', 47, 8, 12, 16, 48, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (32, 'Halifax NS', 45, 7, 51, 16, 43, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (33, 'Hartford CT', 42, 7, 18, 16, 30, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (34, 'Honolulu HI', 21, 7, 9, 18, 0, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (35, 'Houston TX', 30, 7, 16, 17, 32, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (36, 'Indianapolis IN', 40, 8, 6, 17, 30, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (37, 'Jackson MS', 32, 7, 2, 17, 6, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (38, 'Jacksonville FL', 30, 7, 23, 17, 36, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (39, 'Juneau AK', 58, 8, 46, 15, 16, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (40, 'Kansas City MO', 39, 7, 37, 17, 5, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (41, 'Knoxville TN', 36, 7, 46, 17, 31, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (42, 'Las Vegas NV', 36, 6, 51, 16, 36, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (43, 'Little Rock AR', 35, 7, 16, 17, 8, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (44, 'Los Angeles CA', 34, 6, 58, 16, 54, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (45, 'Louisville KY', 38, 7, 59, 17, 32, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (46, 'Memphis TN', 35, 7, 8, 16, 58, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (47, 'Mexico City', 19, 7, 10, 18, 9, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (48, 'Miami FL', 26, 7, 7, 17, 40, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (49, 'Milwaukee WI', 43, 7, 23, 16, 26, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (50, 'Minneapolis MN', 45, 7, 51, 16, 41, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (51, 'Montreal QC', 46, 7, 34, 16, 20, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (52, 'Nashville TN', 36, 6, 58, 16, 42, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (53, 'New Orleans LA', 30, 6, 56, 17, 11, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (54, 'New York NY', 41, 7, 20, 16, 38, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (55, 'Norfolk VA', 37, 7, 18, 16, 58, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (56, 'Oklahoma City OK', 35, 7, 39, 17, 27, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (57, 'Omaha NE', 41, 7, 49, 17, 4, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (58, 'Orlando FL', 29, 7, 18, 17, 39, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (59, 'Ottawa ON', 45, 7, 42, 16, 29, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (60, 'Philadelphia PA', 40, 7, 22, 16, 45, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (61, 'Phoenix AZ', 33, 7, 32, 17, 30, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (62, 'Pittsburgh PA', 40, 7, 43, 17, 3, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (63, 'Portland ME', 44, 7, 14, 16, 14, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (64, 'Portland OR', 46, 7, 51, 16, 37, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (65, 'Providence RI', 42, 7, 13, 16, 24, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (66, 'Raleigh NC', 36, 7, 24, 17, 11, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (67, 'Reno NV', 40, 7, 19, 16, 45, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (68, 'Richmond VA', 38, 7, 24, 17, 1, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (69, 'Sacramento CA', 39, 7, 23, 16, 54, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (70, 'Salt Lake City UT', 41, 7, 51, 17, 9, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (71, 'San Antonio TX', 29, 7, 28, 17, 46, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (72, 'San Diego CA', 33, 6, 51, 16, 53, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (73, 'San Francisco CA', 38, 7, 25, 17, 0, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (74, 'Seattle WA', 48, 7, 57, 16, 27, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (75, 'Seoul', 38, 7, 47, 17, 23, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (76, 'Shanghai', 31, 6, 52, 17, 2, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (77, 'Sioux Falls SD', 44, 8, 0, 17, 0, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (78, 'Spokane WA', 48, 7, 38, 16, 7, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (79, 'St. John''s NL', 48, 7, 49, 16, 19, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (80, 'St. Louis MO', 39, 7, 18, 16, 49, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (81, 'Tampa FL', 28, 7, 21, 17, 45, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (82, 'Toronto ON', 44, 7, 51, 16, 50, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (83, 'Tucson AZ', 32, 7, 25, 17, 29, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (84, 'Tulsa OK', 36, 7, 35, 17, 19, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (85, 'Vancouver BC', 49, 8, 8, 16, 23, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (86, 'Washington DC', 39, 7, 27, 16, 56, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (87, 'Wichita KS', 38, 7, 44, 17, 20, '2001-01-01')
GO
INSERT INTO CityAstronomicalData (CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, SunsetMinute, SRSSDate) VALUES (88, 'Winnipeg MB', 50, 8, 26, 16, 36, '2001-01-01')
