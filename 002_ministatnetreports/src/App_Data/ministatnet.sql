-- The reports database (SQLite). One row in PageHits a recorded hit; TEMP_SITE holds the site
-- whose hits the views count. The Total_* and Totals_Hits views are the Access queries; the
-- ministatnet_* views stand for the SQL Server stored procedures of the same names.
CREATE TABLE PageHits (
    IdKey INTEGER PRIMARY KEY AUTOINCREMENT,
    SiteKey INTEGER NOT NULL,
    RawUrl TEXT,
    RequestType TEXT,
    UrlReferrer TEXT,
    DomainReferrer TEXT,
    UserHostAddress TEXT,
    Platform TEXT,
    ServerName TEXT,
    Language TEXT,
    IsHTTPS TEXT,
    Browser TEXT,
    BrowserCrawler TEXT,
    MajorVersion TEXT,
    MinorVersion TEXT,
    BrowserType TEXT,
    SearchStr TEXT,
    DateEntered TEXT NOT NULL -- 'YYYY-MM-DD HH:MM:SS', local time
);
CREATE TABLE TEMP_SITE (SiteKey INTEGER);
INSERT INTO TEMP_SITE (SiteKey) VALUES (0);

CREATE VIEW SiteHits AS
    SELECT * FROM PageHits WHERE SiteKey = (SELECT SiteKey FROM TEMP_SITE);

CREATE VIEW Total_TopSearch AS
    SELECT COUNT(*) AS Hits, SearchStr FROM SiteHits
    WHERE SearchStr IS NOT NULL AND SearchStr <> '' AND SearchStr <> 'N/A'
    GROUP BY SearchStr ORDER BY Hits DESC, SearchStr;
CREATE VIEW Total_TopBrowser AS
    SELECT COUNT(*) AS Hits, Browser FROM SiteHits GROUP BY Browser ORDER BY Hits DESC, Browser;
CREATE VIEW Total_DomainReferral AS
    SELECT COUNT(*) AS Hits, DomainReferrer FROM SiteHits
    GROUP BY DomainReferrer ORDER BY Hits DESC, DomainReferrer;
CREATE VIEW Total_TopLanguages AS
    SELECT COUNT(*) AS Hits, Language FROM SiteHits GROUP BY Language ORDER BY Hits DESC, Language;
CREATE VIEW Total_TopPlatforms AS
    SELECT COUNT(*) AS Hits, Platform FROM SiteHits GROUP BY Platform ORDER BY Hits DESC, Platform;
CREATE VIEW Total_TopTotals14 AS
    SELECT date(DateEntered) AS Day, COUNT(*) AS Hits, COUNT(DISTINCT UserHostAddress) AS Visitors
    FROM SiteHits WHERE date(DateEntered) > date('now', 'localtime', '-14 days')
    GROUP BY date(DateEntered) ORDER BY Day DESC;
CREATE VIEW Total_SelectHitsX AS SELECT * FROM Total_TopTotals14;
CREATE VIEW Total_TopRecentVisitorsX AS
    SELECT DateEntered, RawUrl, UrlReferrer, UserHostAddress, Browser, Platform, Language, IsHTTPS,
        SearchStr
    FROM SiteHits ORDER BY DateEntered DESC, IdKey DESC LIMIT 10;
CREATE VIEW Total_TopSearchStringsX AS SELECT * FROM Total_TopSearch LIMIT 10;
CREATE VIEW Total_TopBrowsersX AS SELECT * FROM Total_TopBrowser LIMIT 10;
CREATE VIEW Total_TopDomainReferrersX AS SELECT * FROM Total_DomainReferral LIMIT 10;
CREATE VIEW Totals_Hits AS
    SELECT COUNT(*) AS Hits, COUNT(DISTINCT UserHostAddress) AS UniqueHits,
        MIN(DateEntered) AS Since,
        (SELECT COUNT(*) FROM SiteHits WHERE date(DateEntered) = date('now', 'localtime')) AS Today,
        (SELECT COUNT(DISTINCT UserHostAddress) FROM SiteHits
            WHERE date(DateEntered) = date('now', 'localtime')) AS TodayUnique,
        (SELECT MIN(DateEntered) FROM SiteHits
            WHERE date(DateEntered) = date('now', 'localtime')) AS TodaySince
    FROM SiteHits;

CREATE VIEW ministatnet_SelectSearchStrings AS SELECT * FROM Total_TopSearch;
CREATE VIEW ministatnet_SelectBrowsers AS SELECT * FROM Total_TopBrowser;
CREATE VIEW ministatnet_SelectDomainReferrers AS SELECT * FROM Total_DomainReferral;
CREATE VIEW ministatnet_SelectLanguages AS SELECT * FROM Total_TopLanguages;
CREATE VIEW ministatnet_SelectPlatforms AS SELECT * FROM Total_TopPlatforms;
CREATE VIEW ministatnet_SelectTotals14 AS SELECT * FROM Total_TopTotals14;
CREATE VIEW ministatnet_SelectRecentVisitorsX AS SELECT * FROM Total_TopRecentVisitorsX;
CREATE VIEW ministatnet_SelectSearchStringsX AS SELECT * FROM Total_TopSearchStringsX;
CREATE VIEW ministatnet_SelectBrowsersX AS SELECT * FROM Total_TopBrowsersX;
CREATE VIEW ministatnet_SelectDomainReferrersX AS SELECT * FROM Total_TopDomainReferrersX;
CREATE VIEW ministatnet_SelectHitsX AS SELECT * FROM Total_SelectHitsX;
CREATE VIEW ministatnet_SelectLanguagesX AS SELECT * FROM Total_TopLanguages;
CREATE VIEW ministatnet_SelectPlatformsX AS SELECT * FROM Total_TopPlatforms;
CREATE VIEW ministatnet_SelectTotals AS
    SELECT Hits, UniqueHits, Today, TodayUnique, Since, TodaySince FROM Totals_Hits;
