-- Rep1's rows: the signature grid's definition, which the forms need, then sample templates,
-- signature rows, employees and custom reports that the example opens. Loaded again by the tests.
DELETE FROM ame_sys_grid;
DELETE FROM ame_sys_sign;
DELETE FROM ame_sys_pro_pri_1;
DELETE FROM ame_sys_pro_pri_2;
DELETE FROM ame_sys_custom_rep;
DELETE FROM ame_mt_emp;

INSERT INTO ame_sys_grid (var_gridid, var_modid, int_col, var_name, var_type, int_width, tin_visible, tin_readonly, tin_button) VALUES
 ('SIGNATURE', 'RPT', 0, 'Display', 'CHECK', 55, 1, 0, 0),
 ('SIGNATURE', 'RPT', 1, 'Description 1', 'TEXT', 150, 1, 0, 0),
 ('SIGNATURE', 'RPT', 2, 'Description 2', 'TEXT', 150, 1, 0, 0),
 ('SIGNATURE', 'RPT', 3, 'Employee ID', 'TEXT', 110, 1, 0, 1),
 ('SIGNATURE', 'RPT', 4, 'Option 1', 'CHECK', 60, 1, 0, 0),
 ('SIGNATURE', 'RPT', 5, 'Option 2', 'CHECK', 60, 1, 0, 0),
 ('SIGNATURE', 'RPT', 6, 'Option 3', 'CHECK', 60, 1, 0, 0),
 ('SIGNATURE', 'RPT', 7, 'Line', 'TEXT', 50, 0, 1, 0);

INSERT INTO ame_sys_pro_pri_2 (var_modid, int_line, var_name, var_desc, tin_per) VALUES
 ('AR-PY-SD', 1, 'Schedule', '0|0|1|1|1|logo.png|-1', 1),
 ('AR-PY-SD', 2, 'Schedule on letter head', '0|2|2|0|0||-1', 0),
 ('AR-IN', 1, 'Tax invoice', '0|0|0|1|1|0|0|1|0|1|1|0|0|1|0|1|logo.png|-1|0', 1),
 ('AR-IN', 2, 'Invoice A5', '0|1|3|0|0|3|3|0|1|0|0|1|1|0|1|0||-1|1', 1);

INSERT INTO ame_sys_pro_pri_1 (var_modid, int_line, var_userid, var_roleid, tin_per1, tin_focus) VALUES
 ('AR-PY-SD', 1, 'admin', '', 1, 1),
 ('AR-PY-SD', 2, '', 'ADMIN', 0, 0),
 ('AR-IN', 1, 'admin', '', 1, 1),
 ('AR-IN', 2, '', 'ADMIN', 1, 0);

INSERT INTO ame_sys_sign (var_id, int_line, int_sortor, var_desc1, var_desc2, var_empid, tin_display, tin_per1, tin_per2, tin_per3) VALUES
 ('AR-PY-SD', 0, 1, 'Prepared by', 'Accountant', 'E002', 1, 1, 0, 0),
 ('AR-PY-SD', 0, 2, 'Received by', 'Customer', '', 1, 0, 0, 0),
 ('AR-PY-SD', 1, 1, 'Prepared by', 'Sales', 'E001', 1, 1, 1, 0),
 ('AR-PY-SD', 1, 2, 'Approved by', 'Manager', 'E002', 1, 0, 1, 0),
 ('AR-PY-SD', 1, 3, 'Received by', 'Customer', '', 0, 0, 0, 1),
 ('AR-IN', 0, 1, 'Issued by', 'Cashier', 'E001', 1, 0, 0, 0),
 ('AR-IN', 1, 1, 'Prepared by', 'Sales', 'E001', 1, 1, 0, 0),
 ('AR-IN', 1, 2, 'Approved by', 'Manager', 'E002', 1, 0, 1, 1);

INSERT INTO ame_mt_emp (var_empid, var_name, tin_active, var_userid) VALUES
 ('E001', 'Dara Sok', 1, 'admin'),
 ('E002', 'Vanna Chan', 1, 'vanna'),
 ('E003', 'Sophal Kim', 0, 'sophal'),
 ('E004', 'Rithy Meas', 1, NULL);

INSERT INTO ame_sys_custom_rep (var_cusid, var_modid, int_line, var_id, var_name) VALUES
 ('C01', 'AR-PY-SD', 1, 'PY_SD_C01.RPT', 'Payment schedule (C01)'),
 ('C01', 'AR-IN', 1, 'IN_C01.RPT', 'Invoice (C01)');
