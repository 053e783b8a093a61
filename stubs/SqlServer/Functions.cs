// Stand-in for Microsoft SQL Server: helper functions the translated SQL calls inside MariaDB.
namespace SqlServer;

public static class Functions
{
    // tsql_date(text): a date as SQL Server reads text (ISO, m/d/yyyy [h:mm[:ss] [AM|PM]], yyyymmdd); NULL if none.
    public const string TsqlDate = @"CREATE FUNCTION IF NOT EXISTS tsql_date(s VARCHAR(100)) RETURNS DATETIME(3) DETERMINISTIC
BEGIN
  DECLARE d DATETIME(3) DEFAULT NULL;
  DECLARE CONTINUE HANDLER FOR SQLEXCEPTION, SQLWARNING SET d = NULL;
  SET s = TRIM(s);
  IF s IS NULL OR s = '' THEN RETURN NULL; END IF;
  IF s REGEXP '^[0-9]{4}-[0-9]{1,2}-[0-9]{1,2}([ T][0-9]{1,2}:[0-9]{2}(:[0-9]{2}([.][0-9]+)?)?)?$' THEN
    SET d = CAST(REPLACE(s, 'T', ' ') AS DATETIME(3));
    RETURN d;
  END IF;
  IF s REGEXP '^[0-9]{1,2}/[0-9]{1,2}/[0-9]{2,4}' THEN
    IF s REGEXP '[AaPp][Mm]$' THEN
      SET d = STR_TO_DATE(s, IF(LENGTH(s) - LENGTH(REPLACE(s, ':', '')) = 2, '%m/%d/%Y %h:%i:%s %p', '%m/%d/%Y %h:%i %p'));
    ELSEIF s LIKE '% %' THEN
      SET d = STR_TO_DATE(s, IF(LENGTH(s) - LENGTH(REPLACE(s, ':', '')) = 2, '%m/%d/%Y %H:%i:%s', '%m/%d/%Y %H:%i'));
    ELSEIF s REGEXP '/[0-9]{4}$' THEN
      SET d = STR_TO_DATE(s, '%m/%d/%Y');
    ELSE
      SET d = STR_TO_DATE(s, '%m/%d/%y');
    END IF;
    RETURN d;
  END IF;
  IF s REGEXP '^[0-9]{8}$' THEN SET d = STR_TO_DATE(s, '%Y%m%d'); RETURN d; END IF;
  IF s REGEXP '^[A-Za-z]{3} +[0-9]{1,2} +[0-9]{4}' THEN SET d = STR_TO_DATE(s, '%b %e %Y'); RETURN d; END IF;
  RETURN NULL;
END";
}
