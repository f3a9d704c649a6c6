-- Oracle part of the database replacement: MariaDB in Oracle mode runs the page's SQL, which was
-- written for an Oracle server, but lacks TO_DATE and TRUNC. These stored functions stand in for them,
-- for the uses the SQL makes: TO_DATE(text, mask) with dd, mm, yyyy, hh24, mi and ss in the mask,
-- and TRUNC(date), which drops the time.
SET sql_mode='ORACLE';
DELIMITER //
CREATE OR REPLACE FUNCTION TO_DATE(p_text VARCHAR2, p_mask VARCHAR2) RETURN DATE DETERMINISTIC AS
BEGIN
  RETURN STR_TO_DATE(p_text, REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(UPPER(p_mask),
    'HH24', '%H'), 'MI', '%i'), 'SS', '%s'), 'MM', '%m'), 'DD', '%d'), 'YYYY', '%Y'));
END;
//
CREATE OR REPLACE FUNCTION TRUNC(p_date DATE) RETURN DATE DETERMINISTIC AS
BEGIN
  RETURN CAST(CAST(p_date AS DATE) AS DATETIME);
END;
//
DELIMITER ;
