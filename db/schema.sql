-- The project's own database (MariaDB), behind the SQL Server stand-in in stubs/SqlServer.
-- Written from the callers: SQLDAL (procedures and the UPDATE of URL.cs:327) and the pages/services that use them.
-- Load: mysql searchengine < db/schema.sql   (tables are kept, procedures replaced, so it may be loaded again)
-- Parameter names are the SqlParameter names without '@'. A parameter named like a column hides that column
-- inside a procedure, so columns are always written with their table name or alias there.
--
-- Domain.Status: 0 waiting, 1 downloading, 2 stopped, 3 deleted, 4 download failed (Entity.EnumOption.DomainStatus);
-- p_web_DomainList takes 10 for all. A domain is due for download when Status = 0 and Lasttime + Periods days has
-- passed; p_my_DomainDownloadLoad hands it out once (Status 1) and the spider's end log sets Status 0, Lasttime now.
-- It is due for analysis when it is not downloading and was downloaded after LastAnalysTime; p_my_DomainAnalysisLoad
-- hands it out once (AnalysStatus 1) and the analysis end log sets AnalysStatus 0, LastAnalysTime now.
-- U_<domain> rows are handed out the same way: DownloadStatus / AnalysStatus 1 while out, Downloaded / Analysed 1 when done.

CREATE TABLE IF NOT EXISTS Admin (
  AdminID VARCHAR(20) NOT NULL PRIMARY KEY,
  Password CHAR(32) NOT NULL,
  Name VARCHAR(20) NOT NULL DEFAULT '',
  ParentID VARCHAR(50) NOT NULL DEFAULT '',
  StartID INT NOT NULL DEFAULT 0,
  Status TINYINT UNSIGNED NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS Domain (
  Domain VARCHAR(100) NOT NULL PRIMARY KEY,
  ParentDomain VARCHAR(100) NOT NULL DEFAULT '',
  Name VARCHAR(200) NOT NULL DEFAULT '',
  Status TINYINT UNSIGNED NOT NULL DEFAULT 0,
  Lasttime DATETIME NOT NULL DEFAULT '1900-01-01',
  TagName VARCHAR(100) NOT NULL DEFAULT '',
  Periods INT NOT NULL DEFAULT 0,
  Checkintime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  UpdateTagNum INT NOT NULL DEFAULT 0,
  SuccessNum INT NOT NULL DEFAULT 0,
  DivNum INT NOT NULL DEFAULT 0,
  IsFillCell TINYINT(1) NOT NULL DEFAULT 0,
  TableNum INT NOT NULL DEFAULT 0,
  PR TINYINT UNSIGNED NOT NULL DEFAULT 0,
  LastAnalysTime DATETIME NOT NULL DEFAULT '1900-01-01',
  AnalysStatus TINYINT UNSIGNED NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS DomainLog (
  LogID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  Domain VARCHAR(100) NOT NULL,
  LogType VARCHAR(10) NOT NULL,
  BeginTime DATETIME NOT NULL,
  EndTime DATETIME NULL,
  KEY (Domain, LogType)
);

CREATE TABLE IF NOT EXISTS ShieldDomain (
  Domain VARCHAR(100) NOT NULL PRIMARY KEY,
  Checkintime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE IF NOT EXISTS XMLFiles (
  FileID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  SavePath VARCHAR(100) NOT NULL,
  Type VARCHAR(100) NOT NULL,
  Status TINYINT UNSIGNED NOT NULL DEFAULT 0
);

-- Login admin / admin888; the hash is the code's own: CShared.MD5(lower(AdminID) + "PASSWORD_SALT_PLACEHOLDER" + password)
INSERT IGNORE INTO Admin (AdminID, Password, Name) VALUES ('admin', MD5('adminPASSWORD_SALT_PLACEHOLDERadmin888'), 'admin');

DELIMITER //

-- ---------------------------------------------------------------- Admin.cs
DROP PROCEDURE IF EXISTS p_my_AdminAdd //
CREATE PROCEDURE p_my_AdminAdd(Password CHAR(32), Name VARCHAR(20), ParentID VARCHAR(50), AdminID VARCHAR(20))
BEGIN
  INSERT INTO Admin (AdminID, Password, Name, ParentID) VALUES (AdminID, Password, Name, ParentID);
END //

DROP PROCEDURE IF EXISTS p_my_AdminUpdate //
CREATE PROCEDURE p_my_AdminUpdate(Password CHAR(32), StartID INT, Name VARCHAR(20), ParentID VARCHAR(50), AdminID VARCHAR(20))
BEGIN
  UPDATE Admin a SET a.Password = Password, a.StartID = StartID, a.Name = Name, a.ParentID = ParentID WHERE a.AdminID = AdminID;
END //

DROP PROCEDURE IF EXISTS p_my_AdminPasswordUpdate //
CREATE PROCEDURE p_my_AdminPasswordUpdate(Password CHAR(32), AdminID VARCHAR(20))
BEGIN
  UPDATE Admin a SET a.Password = Password WHERE a.AdminID = AdminID;
END //

DROP PROCEDURE IF EXISTS p_my_AdminDelete //
CREATE PROCEDURE p_my_AdminDelete(AdminID VARCHAR(20))
BEGIN
  DELETE FROM Admin WHERE Admin.AdminID = AdminID;
END //

DROP PROCEDURE IF EXISTS p_my_AdminLoad //
CREATE PROCEDURE p_my_AdminLoad(AdminID VARCHAR(20))
BEGIN
  SELECT * FROM Admin a WHERE a.AdminID = AdminID;
END //

DROP PROCEDURE IF EXISTS p_my_AdminList //
CREATE PROCEDURE p_my_AdminList(ParentID VARCHAR(50))
BEGIN
  SELECT * FROM Admin a WHERE a.ParentID = ParentID ORDER BY a.AdminID;
END //

-- ---------------------------------------------------------------- Domain.cs
-- Saves a domain: updates it when it exists (DomainAdd.aspx edits through here), else adds it with its URL table
-- U_<domain> and its home page as first URL (file <guid>.Html of type Html, as UrlParsing.GetSavePath names it).
DROP PROCEDURE IF EXISTS p_my_DomainAdd //
CREATE PROCEDURE p_my_DomainAdd(Periods INT, PR INT, Status TINYINT UNSIGNED, Name VARCHAR(200), TagName VARCHAR(100),
  Domain VARCHAR(100), IsFillCell TINYINT(1), ParentDomain VARCHAR(100))
BEGIN
  DECLARE t VARCHAR(210) DEFAULT CONCAT('`U_', REPLACE(Domain, '`', '``'), '`');
  DECLARE g VARCHAR(36) DEFAULT UUID();
  IF EXISTS (SELECT 1 FROM Domain d WHERE d.Domain = Domain) THEN
    UPDATE Domain d SET d.Periods = Periods, d.PR = PR, d.Status = Status, d.Name = Name, d.TagName = TagName,
      d.IsFillCell = IsFillCell, d.ParentDomain = ParentDomain WHERE d.Domain = Domain;
  ELSE
    INSERT INTO Domain (Domain, ParentDomain, Name, Status, TagName, Periods, IsFillCell, PR)
      VALUES (Domain, ParentDomain, Name, Status, TagName, Periods, IsFillCell, PR);
    EXECUTE IMMEDIATE CONCAT('CREATE TABLE IF NOT EXISTS ', t, ' (
      UrlID BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
      URL VARCHAR(1000) COLLATE utf8mb4_bin NOT NULL,
      Title VARCHAR(400) NULL,
      LinkTitle VARCHAR(400) NULL,
      ParentTitle VARCHAR(400) NULL,
      ParentID BIGINT NULL,
      SavePath VARCHAR(400) NOT NULL,
      FileType VARCHAR(20) NOT NULL,
      Depth INT NOT NULL DEFAULT 0,
      Type TINYINT UNSIGNED NOT NULL DEFAULT 0,
      Guid VARCHAR(36) NOT NULL,
      ParentGuid VARCHAR(36) NULL,
      ParentParsingType VARCHAR(30) NULL,
      ResponseTime INT NOT NULL DEFAULT 0,
      Status TINYINT UNSIGNED NOT NULL DEFAULT 0,
      Downloaded TINYINT UNSIGNED NOT NULL DEFAULT 0,
      DownloadStatus TINYINT UNSIGNED NOT NULL DEFAULT 0,
      Analysed TINYINT UNSIGNED NOT NULL DEFAULT 0,
      AnalysStatus TINYINT UNSIGNED NOT NULL DEFAULT 0,
      KEY (URL(255)), KEY (Downloaded, DownloadStatus), KEY (Analysed, AnalysStatus))');
    CALL p_my_URLAdd(Domain, '', CONCAT('http://', Domain, '/'), NULL, NULL, NULL, CONCAT(g, '.Html'), 'Html', 0, NULL, NULL, g);
  END IF;
END //

DROP PROCEDURE IF EXISTS p_my_DomainDelete //
CREATE PROCEDURE p_my_DomainDelete(Domain VARCHAR(100))
BEGIN
  DELETE FROM Domain WHERE Domain.Domain = Domain;
  EXECUTE IMMEDIATE CONCAT('DROP TABLE IF EXISTS `U_', REPLACE(Domain, '`', '``'), '`');
END //

DROP PROCEDURE IF EXISTS p_my_DomainLoad //
CREATE PROCEDURE p_my_DomainLoad(Domain VARCHAR(100))
BEGIN
  SELECT * FROM Domain d WHERE d.Domain = Domain;
END //

DROP PROCEDURE IF EXISTS p_my_DomainUpdate //
CREATE PROCEDURE p_my_DomainUpdate(IsFillCell TINYINT(1), Periods INT, PR INT, Status TINYINT UNSIGNED, Name VARCHAR(200),
  TagName VARCHAR(100), Domain VARCHAR(100))
BEGIN
  UPDATE Domain d SET d.IsFillCell = IsFillCell, d.Periods = Periods, d.PR = PR, d.Status = Status, d.Name = Name,
    d.TagName = TagName WHERE d.Domain = Domain;
END //

DROP PROCEDURE IF EXISTS p_my_DomainSearchList //
CREATE PROCEDURE p_my_DomainSearchList(AnalysStatus TINYINT UNSIGNED)
BEGIN
  SELECT * FROM Domain d WHERE d.AnalysStatus = AnalysStatus ORDER BY d.Domain;
END //

DROP PROCEDURE IF EXISTS p_my_DomainAnalysisLoad //
CREATE PROCEDURE p_my_DomainAnalysisLoad()
BEGIN
  DECLARE n VARCHAR(100) DEFAULT (SELECT d.Domain FROM Domain d WHERE d.AnalysStatus = 0 AND d.Status <> 1
    AND d.Lasttime > d.LastAnalysTime ORDER BY d.PR DESC, d.LastAnalysTime LIMIT 1);
  UPDATE Domain d SET d.AnalysStatus = 1 WHERE d.Domain = n;
  SELECT d.Domain FROM Domain d WHERE d.Domain = n;
END //

DROP PROCEDURE IF EXISTS p_my_DomainDownloadLoad //
CREATE PROCEDURE p_my_DomainDownloadLoad()
BEGIN
  DECLARE n VARCHAR(100) DEFAULT (SELECT d.Domain FROM Domain d WHERE d.Status = 0
    AND d.Lasttime <= NOW() - INTERVAL d.Periods DAY ORDER BY d.PR DESC, d.Lasttime LIMIT 1);
  UPDATE Domain d SET d.Status = 1 WHERE d.Domain = n;
  SELECT d.Domain FROM Domain d WHERE d.Domain = n;
END //

-- On service start: domains and URLs still handed out from a run that did not end go back to waiting.
DROP PROCEDURE IF EXISTS p_my_DomainAnalysStatusReset //
CREATE PROCEDURE p_my_DomainAnalysStatusReset()
BEGIN
  UPDATE Domain d SET d.AnalysStatus = 0 WHERE d.AnalysStatus = 1;
  FOR r IN (SELECT d.Domain FROM Domain d) DO
    EXECUTE IMMEDIATE CONCAT('UPDATE `U_', REPLACE(r.Domain, '`', '``'), '` SET AnalysStatus = 0 WHERE Analysed = 0 AND AnalysStatus = 1');
  END FOR;
END //

DROP PROCEDURE IF EXISTS p_my_DomainDownloadStatusReset //
CREATE PROCEDURE p_my_DomainDownloadStatusReset()
BEGIN
  UPDATE Domain d SET d.Status = 0 WHERE d.Status = 1;
  FOR r IN (SELECT d.Domain FROM Domain d) DO
    EXECUTE IMMEDIATE CONCAT('UPDATE `U_', REPLACE(r.Domain, '`', '``'), '` SET DownloadStatus = 0 WHERE Downloaded = 0 AND DownloadStatus = 1');
  END FOR;
END //

DROP PROCEDURE IF EXISTS p_my_DomainStatusUpdate //
CREATE PROCEDURE p_my_DomainStatusUpdate(Domain VARCHAR(100), Status TINYINT UNSIGNED, LastTime DATETIME)
BEGIN
  UPDATE Domain d SET d.Status = Status, d.Lasttime = LastTime WHERE d.Domain = Domain;
END //

DROP PROCEDURE IF EXISTS p_my_DomainLogDownloadBegin //
CREATE PROCEDURE p_my_DomainLogDownloadBegin(Domain VARCHAR(100))
BEGIN
  INSERT INTO DomainLog (Domain, LogType, BeginTime) VALUES (Domain, 'spider', NOW());
END //

DROP PROCEDURE IF EXISTS p_my_DomainLogDownloadEnd //
CREATE PROCEDURE p_my_DomainLogDownloadEnd(Domain VARCHAR(100))
BEGIN
  UPDATE Domain d SET d.Status = 0, d.Lasttime = NOW() WHERE d.Domain = Domain AND d.Status = 1;
  UPDATE DomainLog l SET l.EndTime = NOW() WHERE l.Domain = Domain AND l.LogType = 'spider' AND l.EndTime IS NULL;
END //

DROP PROCEDURE IF EXISTS p_my_DomainLogAnalysisBegin //
CREATE PROCEDURE p_my_DomainLogAnalysisBegin(Domain VARCHAR(100))
BEGIN
  INSERT INTO DomainLog (Domain, LogType, BeginTime) VALUES (Domain, 'analysis', NOW());
END //

DROP PROCEDURE IF EXISTS p_my_DomainLogAnalysisEnd //
CREATE PROCEDURE p_my_DomainLogAnalysisEnd(Domain VARCHAR(100))
BEGIN
  UPDATE Domain d SET d.AnalysStatus = 0, d.LastAnalysTime = NOW() WHERE d.Domain = Domain;
  UPDATE DomainLog l SET l.EndTime = NOW() WHERE l.Domain = Domain AND l.LogType = 'analysis' AND l.EndTime IS NULL;
END //

DROP PROCEDURE IF EXISTS p_my_DomainConfigUpdate //
CREATE PROCEDURE p_my_DomainConfigUpdate(Domain VARCHAR(100), TagName VARCHAR(100))
BEGIN
  UPDATE Domain d SET d.TagName = TagName, d.UpdateTagNum = d.UpdateTagNum + 1 WHERE d.Domain = Domain;
END //

-- Domain.cs sends @strSavePath/@type, XMLFile.cs @SavePath/@Type.
DROP PROCEDURE IF EXISTS p_my_xmlFilesAdd //
CREATE PROCEDURE p_my_xmlFilesAdd(SavePath VARCHAR(100), Type VARCHAR(100), strSavePath VARCHAR(100))
BEGIN
  INSERT INTO XMLFiles (SavePath, Type) VALUES (IFNULL(SavePath, strSavePath), Type);
END //

DROP PROCEDURE IF EXISTS p_web_DomainList //
CREATE PROCEDURE p_web_DomainList(Status TINYINT UNSIGNED)
BEGIN
  SELECT * FROM Domain d WHERE Status = 10 OR d.Status = Status ORDER BY d.Checkintime DESC;
END //

-- ---------------------------------------------------------------- ShieldDomain.cs
DROP PROCEDURE IF EXISTS p_web_ShieldDomainAdd //
CREATE PROCEDURE p_web_ShieldDomainAdd(Domain VARCHAR(100))
BEGIN
  INSERT INTO ShieldDomain (Domain) VALUES (Domain);
END //

DROP PROCEDURE IF EXISTS p_web_ShieldDomainList //
CREATE PROCEDURE p_web_ShieldDomainList(Keyword VARCHAR(100))
BEGIN
  SELECT * FROM ShieldDomain s WHERE s.Domain LIKE CONCAT('%', IFNULL(Keyword, ''), '%') ORDER BY s.Domain;
END //

DROP PROCEDURE IF EXISTS p_web_ShieldDomainDelete //
CREATE PROCEDURE p_web_ShieldDomainDelete(Domain VARCHAR(100))
BEGIN
  DELETE FROM ShieldDomain WHERE ShieldDomain.Domain = Domain;
END //

-- ---------------------------------------------------------------- URL.cs (table U_<domain>)
-- A URL already in the table is added again only with a ParentGuid, as UrlPoolCache.UrlAdd does in memory.
DROP PROCEDURE IF EXISTS p_my_URLAdd //
CREATE PROCEDURE p_my_URLAdd(Domain VARCHAR(100), Title VARCHAR(400), URL VARCHAR(1000), ParentID BIGINT, LinkTitle VARCHAR(400),
  ParentTitle VARCHAR(400), SavePath VARCHAR(400), FileType VARCHAR(20), Depth INT, ParentGuid VARCHAR(36),
  ParentParsingType VARCHAR(30), Guid VARCHAR(36))
BEGIN
  DECLARE t VARCHAR(210) DEFAULT CONCAT('`U_', REPLACE(Domain, '`', '``'), '`');
  EXECUTE IMMEDIATE CONCAT('INSERT INTO ', t, ' (URL, Title, ParentID, LinkTitle, ParentTitle, SavePath, FileType, Depth,
    ParentGuid, ParentParsingType, Guid) SELECT ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ? FROM DUAL
    WHERE ? <> '''' OR NOT EXISTS (SELECT 1 FROM ', t, ' WHERE URL = ?)')
    USING URL, Title, ParentID, LinkTitle, ParentTitle, SavePath, FileType, Depth, ParentGuid, ParentParsingType, Guid,
    IFNULL(ParentGuid, ''), URL;
END //

DROP PROCEDURE IF EXISTS p_my_URLDownloadList //
CREATE PROCEDURE p_my_URLDownloadList(Domain VARCHAR(100), DownloadNum INT)
BEGIN
  DECLARE t VARCHAR(210) DEFAULT CONCAT('`U_', REPLACE(Domain, '`', '``'), '`');
  DROP TEMPORARY TABLE IF EXISTS url_out;
  EXECUTE IMMEDIATE CONCAT('CREATE TEMPORARY TABLE url_out SELECT UrlID FROM ', t,
    ' WHERE Downloaded = 0 AND DownloadStatus = 0 ORDER BY UrlID LIMIT ?') USING DownloadNum;
  EXECUTE IMMEDIATE CONCAT('UPDATE ', t, ' u JOIN url_out o ON o.UrlID = u.UrlID SET u.DownloadStatus = 1');
  EXECUTE IMMEDIATE CONCAT('SELECT u.UrlID AS urlid, u.SavePath, u.FileType, u.URL, u.Guid, u.ParentGuid,
    u.ParentParsingType FROM ', t, ' u JOIN url_out o ON o.UrlID = u.UrlID ORDER BY u.UrlID');
  DROP TEMPORARY TABLE url_out;
END //

DROP PROCEDURE IF EXISTS p_my_URLDownloaded //
CREATE PROCEDURE p_my_URLDownloaded(UrlID BIGINT, Domain VARCHAR(100), ResponseTime INT, Status TINYINT UNSIGNED)
BEGIN
  EXECUTE IMMEDIATE CONCAT('UPDATE `U_', REPLACE(Domain, '`', '``'),
    '` SET Downloaded = 1, DownloadStatus = 0, ResponseTime = ?, Status = ? WHERE UrlID = ?') USING ResponseTime, Status, UrlID;
END //

-- Hands out downloaded URLs not yet analysed; URL.cs:327 marks them analysed (Analysed = 1, AnalysStatus = 0).
DROP PROCEDURE IF EXISTS p_my_URLAnalysisList //
CREATE PROCEDURE p_my_URLAnalysisList(Domain VARCHAR(100), AnalysisNum INT)
BEGIN
  DECLARE t VARCHAR(210) DEFAULT CONCAT('`U_', REPLACE(Domain, '`', '``'), '`');
  DROP TEMPORARY TABLE IF EXISTS url_out;
  EXECUTE IMMEDIATE CONCAT('CREATE TEMPORARY TABLE url_out SELECT UrlID FROM ', t,
    ' WHERE Downloaded = 1 AND Analysed = 0 AND AnalysStatus = 0 ORDER BY UrlID LIMIT ?') USING AnalysisNum;
  EXECUTE IMMEDIATE CONCAT('UPDATE ', t, ' u JOIN url_out o ON o.UrlID = u.UrlID SET u.AnalysStatus = 1');
  EXECUTE IMMEDIATE CONCAT('SELECT u.LinkTitle, u.Title, u.SavePath, u.FileType, u.URL, u.Depth, u.Type, u.UrlID AS urlid, u.Guid,
    u.ParentGuid, p.URL AS ParentUrl, u.ParentParsingType FROM ', t, ' u JOIN url_out o ON o.UrlID = u.UrlID
    LEFT JOIN ', t, ' p ON p.UrlID = u.ParentID ORDER BY u.UrlID');
  DROP TEMPORARY TABLE url_out;
END //

-- ---------------------------------------------------------------- XMLFile.cs
DROP PROCEDURE IF EXISTS p_my_xmlFilesDelete //
CREATE PROCEDURE p_my_xmlFilesDelete(FileID INT)
BEGIN
  DELETE FROM XMLFiles WHERE XMLFiles.FileID = FileID;
END //

DROP PROCEDURE IF EXISTS p_my_xmlFilesUpdate //
CREATE PROCEDURE p_my_xmlFilesUpdate(FileID INT, Status TINYINT UNSIGNED)
BEGIN
  UPDATE XMLFiles x SET x.Status = Status WHERE x.FileID = FileID;
END //

DROP PROCEDURE IF EXISTS p_my_xmlFilesListStatus //
CREATE PROCEDURE p_my_xmlFilesListStatus(Status TINYINT UNSIGNED)
BEGIN
  SELECT * FROM XMLFiles x WHERE x.Status = Status ORDER BY x.FileID;
END //

DELIMITER ;
