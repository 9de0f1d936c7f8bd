-- Rep1's tables and procedures (MariaDB / MySQL). Loaded by setup.sh.
DROP TABLE IF EXISTS ame_sys_sign, ame_sys_pro_pri_1, ame_sys_pro_pri_2, ame_sys_custom_rep, ame_sys_config, ame_sys_grid, ame_mt_emp;

-- Signature rows of a module (var_id) and template line; int_line 0 holds the shared rows.
CREATE TABLE ame_sys_sign (
  var_id VARCHAR(20) NOT NULL, int_line INT NOT NULL, int_sortor INT NOT NULL,
  var_desc1 VARCHAR(100), var_desc2 VARCHAR(100), var_empid VARCHAR(20),
  tin_display TINYINT(1) NOT NULL DEFAULT 0, tin_per1 TINYINT(1) NOT NULL DEFAULT 0,
  tin_per2 TINYINT(1) NOT NULL DEFAULT 0, tin_per3 TINYINT(1) NOT NULL DEFAULT 0,
  PRIMARY KEY (var_id, int_line, int_sortor));

-- Print templates; var_desc is the form's MyCondition string, tin_per lets the user change the options.
CREATE TABLE ame_sys_pro_pri_2 (
  var_modid VARCHAR(20) NOT NULL, int_line INT NOT NULL, var_name VARCHAR(100) NOT NULL,
  var_desc VARCHAR(500), tin_per TINYINT(1) NOT NULL DEFAULT 0,
  PRIMARY KEY (var_modid, int_line));

-- Who gets which template: a user's row (var_roleid '') or a role's row (var_userid '').
CREATE TABLE ame_sys_pro_pri_1 (
  var_modid VARCHAR(20) NOT NULL, int_line INT NOT NULL,
  var_userid VARCHAR(20) NOT NULL DEFAULT '', var_roleid VARCHAR(20) NOT NULL DEFAULT '',
  tin_per1 TINYINT(1) NOT NULL DEFAULT 0, tin_focus TINYINT(1) NOT NULL DEFAULT 0,
  PRIMARY KEY (var_modid, int_line, var_userid, var_roleid));

-- A client's own reports; var_id is the file under File\RPT\CUSTOM\.
CREATE TABLE ame_sys_custom_rep (
  var_cusid VARCHAR(20) NOT NULL, var_modid VARCHAR(20) NOT NULL, int_line INT NOT NULL,
  var_id VARCHAR(100) NOT NULL, var_name VARCHAR(100),
  PRIMARY KEY (var_cusid, var_modid, int_line));

CREATE TABLE ame_sys_config (var_id VARCHAR(50) NOT NULL PRIMARY KEY, var_name VARCHAR(500));

-- Grid definitions for GridProperty: one row a column, in int_col order.
CREATE TABLE ame_sys_grid (
  var_gridid VARCHAR(50) NOT NULL, var_modid VARCHAR(20) NOT NULL, int_col INT NOT NULL,
  var_name VARCHAR(50) NOT NULL, var_type VARCHAR(10) NOT NULL DEFAULT 'TEXT', int_width INT NOT NULL DEFAULT 100,
  tin_visible TINYINT(1) NOT NULL DEFAULT 1, tin_readonly TINYINT(1) NOT NULL DEFAULT 0, tin_button TINYINT(1) NOT NULL DEFAULT 0,
  PRIMARY KEY (var_gridid, var_modid, int_col));

-- Employees; var_userid links an employee to a user of the program.
CREATE TABLE ame_mt_emp (
  var_empid VARCHAR(20) NOT NULL PRIMARY KEY, var_name VARCHAR(100) NOT NULL,
  tin_active TINYINT(1) NOT NULL DEFAULT 1, var_userid VARCHAR(20));

DROP PROCEDURE IF EXISTS AME_PRO_LOAD_FL_USER_PRO_PRI_1;
DROP PROCEDURE IF EXISTS AME_PRO_DIALOG_MT_EMP;
DELIMITER //
-- P1 module, P2 role, P3 user, P4 the form's Tag. Result 1: the module's templates given to the
-- user or role (all of them when adding or editing a template), with the user's flags, else the
-- role's, else 0, as numbers. Result 2: the module's signature rows in the grid's column order.
CREATE PROCEDURE AME_PRO_LOAD_FL_USER_PRO_PRI_1(P1 VARCHAR(20), P2 VARCHAR(20), P3 VARCHAR(20), P4 VARCHAR(20))
BEGIN
  SELECT T.int_line, T.var_name, T.var_desc,
         COALESCE(U.tin_per1, R.tin_per1, 0) + 0 AS tin_per1, T.tin_per + 0 AS tin_per2,
         COALESCE(U.tin_focus, R.tin_focus, 0) + 0 AS tin_focus
  FROM ame_sys_pro_pri_2 T
  LEFT JOIN ame_sys_pro_pri_1 U ON U.var_modid = T.var_modid AND U.int_line = T.int_line AND U.var_userid = P3
  LEFT JOIN ame_sys_pro_pri_1 R ON R.var_modid = T.var_modid AND R.int_line = T.int_line AND R.var_roleid = P2
  WHERE T.var_modid = P1 AND (P4 IN ('ADD', 'EDIT') OR U.int_line IS NOT NULL OR R.int_line IS NOT NULL)
  ORDER BY T.int_line;
  SELECT tin_display, var_desc1, var_desc2, var_empid, tin_per1, tin_per2, tin_per3, int_line
  FROM ame_sys_sign WHERE var_id = P1 ORDER BY int_line, int_sortor;
END //
-- P1 the employee id in the cell (listed first), P2 'TRUE' for active employees only, P3 true for
-- employees linked to a user only. Id first, then name.
CREATE PROCEDURE AME_PRO_DIALOG_MT_EMP(P1 VARCHAR(20), P2 VARCHAR(10), P3 TINYINT)
BEGIN
  SELECT var_empid AS `Employee ID`, var_name AS `Name` FROM ame_mt_emp
  WHERE (P2 <> 'TRUE' OR tin_active = 1) AND (NOT P3 OR COALESCE(var_userid, '') <> '')
  ORDER BY var_empid = P1 DESC, var_empid;
END //
DELIMITER ;
