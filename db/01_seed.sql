-- CALRIVEX base seed: location, lookups, countries, currencies, modules, screens, actions, super-user role 39, admin user.
INSERT INTO COM_LOCATION_MST_T (Location_Mst_Id, Location_Name, Location_Code, Entered_By) VALUES (1, 'Head Office', 'HO', 'admin');

INSERT INTO COM_COUNTRY_MST_T (Country_Id, Country_Name, Country_Code, Phone_Code, Vat_Prefix) VALUES
 (1, 'Belgium', 'BE', '32', 'BE'), (2, 'Netherlands', 'NL', '31', 'NL'), (3, 'France', 'FR', '33', 'FR'),
 (4, 'Germany', 'DE', '49', 'DE'), (5, 'United Kingdom', 'GB', '44', 'GB'), (6, 'India', 'IN', '91', 'IN'),
 (7, 'United States', 'US', '1', 'US');

INSERT INTO COM_CURRENCY_MST_T (Currency_Id, Location_Mst_Id, Currency_Name, Currency_Unit, Currency_Sub_Unit, Currency_Symbol, Entered_By) VALUES
 (1, 1, 'Euro', 'Euro', 'Cent', 'EUR', 'admin'), (2, 1, 'US Dollar', 'Dollar', 'Cent', 'USD', 'admin'),
 (3, 1, 'Pound Sterling', 'Pound', 'Penny', 'GBP', 'admin'), (4, 1, 'Indian Rupee', 'Rupee', 'Paisa', 'INR', 'admin');

-- lookups (ids from ModComm.LookupMst where named)
INSERT INTO COM_LOOKUP_MST_T (Lookup_Id, Lookup_Name, Lookup_Global_Status, Lookup_Editable_Status, Lookup_Code_Length, Lookup_UK_Length, Lookup_Short_Name_Length, Lookup_Value_Length, Location_Mst_Id) VALUES
 (1, 'User Status', 'Y', 'N', 10, 50, 10, 50, 1),
 (2, 'Screen Type', 'Y', 'N', 10, 50, 10, 50, 1),
 (3, 'Prefix', 'N', 'Y', 10, 50, 10, 50, 1),
 (14, 'Diamond Shape', 'N', 'Y', 10, 50, 10, 50, 1),
 (29, 'Diamond Job', 'N', 'Y', 10, 50, 10, 50, 1),
 (36, 'Comments Type', 'N', 'Y', 10, 50, 10, 50, 1),
 (50, 'Invoice Type', 'Y', 'N', 10, 50, 10, 50, 1);

INSERT INTO COM_LOOKUP_VALUES_MST_T (Lookup_Value_Id, Lookup_Id, Location_Mst_Id, Lookup_Name_Code, Lookup_Value_Name, Lookup_Value_Order, Global_Status, Entered_By) VALUES
 (1, 1, 1, 'ACT', 'Active', 1, 'Y', 'admin'), (2, 1, 1, 'INA', 'Inactive', 2, 'Y', 'admin'),
 (3, 2, 1, 'ENT', 'Entry', 1, 'Y', 'admin'), (4, 2, 1, 'SRC', 'Search', 2, 'Y', 'admin'), (5, 2, 1, 'REP', 'Report', 3, 'Y', 'admin'),
 (6, 3, 1, 'MR', 'Mr', 1, 'N', 'admin'), (7, 3, 1, 'MRS', 'Mrs', 2, 'N', 'admin'), (8, 3, 1, 'MS', 'Ms', 3, 'N', 'admin'), (9, 3, 1, 'DR', 'Dr', 4, 'N', 'admin'),
 (10, 36, 1, 'INV', 'Invoice Comment', 1, 'N', 'admin'), (11, 36, 1, 'CERT', 'Certificate Comment', 2, 'N', 'admin'), (12, 36, 1, 'MAIL', 'E-mail Comment', 3, 'N', 'admin'),
 (13, 29, 1, 'GR', 'Grading Report', 1, 'N', 'admin'), (14, 29, 1, 'ID', 'Identification Report', 2, 'N', 'admin'),
 (51, 50, 1, 'PRO', 'Proforma Invoice', 2, 'Y', 'admin'), (52, 50, 1, 'INV', 'Invoice', 1, 'Y', 'admin'), (179, 50, 1, 'CN', 'Credit Note', 3, 'Y', 'admin'),
 (1001, 14, 1, 'RB', 'Round Brilliant', 1, 'N', 'admin'), (1003, 14, 1, 'OV', 'Oval', 2, 'N', 'admin'),
 (1005, 14, 1, 'EM', 'Emerald', 3, 'N', 'admin'), (1009, 14, 1, 'PR', 'Princess Cut', 4, 'N', 'admin');

INSERT INTO CTL_CONFIG_MST_T (Config_Mst_Id, Config_Name, Config_Value, Location_Mst_Id) VALUES
 (11, 'Invoice E-mail Subject', 'Your invoice', 1),
 (12, 'Invoice E-mail Body', 'Please find your invoice attached.', 1),
 (14, 'Invoice E-mail Footer', 'Kind regards', 1);

INSERT INTO CTL_TAX_MST_T (Location_Mst_Id, Tax_Name, Tax_Percent) VALUES (1, 'VAT', 21.00);

INSERT INTO COM_DEPARTMENT_MST_T (Dept_Mst_Id, Location_Mst_Id, Dept_Code, Dept_Name, Default_Flag, Dept_Order, Entered_By) VALUES
 (1, 1, 'ADM', 'Administration', 'Y', 1, 'admin'), (2, 1, 'EDU', 'Education', 'Y', 2, 'admin');

-- security
INSERT INTO SEC_MODULE_MST_T (Module_Id, Module_Name, Module_Order) VALUES
 (1000, 'Setup', 1), (2000, 'Master', 2), (3000, 'Transaction', 3), (4000, 'Reports', 4), (6000, 'Security', 5), (9000, 'Utility', 6);

INSERT INTO SEC_ACTION_MST_T (Action_Id, Action_Name, Action_Order) VALUES (1, 'View', 1), (2, 'New', 2), (3, 'Edit', 3), (4, 'Delete', 4);

-- Screen_Type_Id: 3 Entry, 4 Search, 5 Report. Sub_Module = menu heading; Group_Id = menu group.
INSERT INTO SEC_SCREEN_MST_T (Screen_Id, Screen_Name, Form_Name, Module_Id, Sub_Module, Group_Id, Screen_Order, Screen_Type_Id, Menu_Status, Misc_Status) VALUES
 (6100, 'User Group', 'User_Group.aspx', 6000, 1000, 1, 1, 3, 'Y', 'N'),
 (6200, 'User', 'User.aspx', 6000, 1000, 1, 2, 3, 'Y', 'N'),
 (6300, 'User Group Rights', 'UserGroup_Rights.aspx', 6000, 1000, 1, 3, 3, 'Y', 'N'),
 (1700, 'Currency', 'Currency.aspx', 1000, 1000, 2, 1, 3, 'Y', 'N'),
 (5200, 'Config Comments', 'Config_Comments.aspx', 1000, 1000, 2, 2, 3, 'Y', 'N'),
 (1800, 'Misc. No. Type', 'MiscNoType.aspx', 1000, 1000, 2, 3, 3, 'Y', 'N'),
 (1400, 'Parameter', 'Parameter.aspx?srvr=N', 1000, 1000, 2, 4, 3, 'Y', 'N'),
 (1410, 'Parameter (Global)', 'Parameter.aspx?srvr=Y', 1000, 1000, 2, 5, 3, 'Y', 'N'),
 (2910, 'Diamond Picture', 'Diamond_Picture.aspx', 1000, 1000, 2, 6, 3, 'Y', 'N'),
 (1300, 'Department', 'department.aspx', 1000, 1000, 2, 7, 3, 'N', 'N'),
 (2100, 'Student', 'Student.aspx', 2000, 2000, 1, 1, 3, 'Y', 'Y'),
 (2110, 'Search Student', 'Search_student.aspx', 2000, 2000, 1, 2, 4, 'Y', 'N'),
 (2450, 'Student Status', 'Student_Status.aspx', 2000, 2000, 1, 3, 3, 'Y', 'N'),
 (2400, 'Course Completion', 'CourseCompletion.aspx', 2000, 2000, 1, 4, 3, 'Y', 'N'),
 (1600, 'Course', 'Course.aspx', 2000, 2000, 2, 1, 3, 'Y', 'N'),
 (2200, 'Course Schedule', 'Course_schedule.aspx', 2000, 2000, 2, 2, 3, 'Y', 'N'),
 (2210, 'Search Schedule', 'Search_Schedule.aspx', 2000, 2000, 2, 3, 4, 'Y', 'N'),
 (2300, 'School', 'SYTANIX_School.aspx', 2000, 2000, 3, 1, 3, 'Y', 'N'),
 (2310, 'Search School', 'Search_School.aspx', 2000, 2000, 3, 2, 4, 'Y', 'N'),
 (2500, 'Invoice', 'Invoice.aspx', 3000, 3000, 1, 1, 3, 'Y', 'N'),
 (2510, 'Search Invoice', 'Search_Invoice.aspx', 3000, 3000, 1, 2, 4, 'Y', 'N'),
 (4100, 'MIS Invoice', 'MisInvoice.aspx', 4000, 4000, 1, 1, 5, 'Y', 'N'),
 (4200, 'Check Report No', 'Check_Report_No.aspx', 4000, 4000, 1, 2, 5, 'Y', 'N'),
 (4300, 'Report Tool', 'ReportTool.aspx', 4000, 4000, 1, 3, 5, 'Y', 'N'),
 (9200, 'Custom Search Student', 'Search_utility.aspx?FormID=2100', 9000, 9000, 1, 1, 4, 'Y', 'N'),
 (9300, 'Custom Search Invoice', 'Search_utility.aspx?FormID=3930', 9000, 9000, 1, 2, 4, 'Y', 'N'),
 (9500, 'Change Password', 'Change_Password.aspx', 6000, 9000, 2, 1, 3, 'Y', 'N');

INSERT INTO SEC_ACTION_TO_SCREEN_MST_T (Screen_Id, Action_Id, Action_Status)
 SELECT s.Screen_Id, a.Action_Id, 'Y' FROM SEC_SCREEN_MST_T s CROSS JOIN SEC_ACTION_MST_T a;

INSERT INTO SEC_USER_ROLE_MST_T (User_Role_Id, User_Role_Name, User_Role_Description, User_Role_System, Location_Mst_Id, Entered_By)
 VALUES (39, 'Super User', 'All rights on every screen', 'Y', 1, 'admin');

INSERT INTO SEC_USER_ROLE_ACTION_MST_T (User_Role_Id, Screen_Id, Action_Id, Location_Mst_Id, Entered_By)
 SELECT 39, Screen_Id, Action_Id, 1, 'admin' FROM SEC_ACTION_TO_SCREEN_MST_T;

-- ADMIN_PASSWORD: ModComm.Encrypt("admin")
INSERT INTO SEC_USER_MST_T (User_Id, User_Login_Name, User_Login_Password, Username, User_Status_Type_Id, Default_Screen, Location_Mst_Id, Entered_By)
 VALUES (1, 'admin', 'W3V4y4YRwOM=', 'Administrator', 1, 0, 1, 'admin');
INSERT INTO SEC_USER_TO_USER_ROLE_MST_T (User_Id, User_Role_Id, User_User_Role_Status, Location_Mst_Id, Entered_By) VALUES (1, 39, 'Y', 1, 'admin');

-- identity counters past the explicit ids
DO $$ DECLARE r record; BEGIN
 FOR r IN SELECT table_name t, column_name c FROM information_schema.columns WHERE table_schema = 'public' AND is_identity = 'YES' LOOP
  EXECUTE format('SELECT setval(pg_get_serial_sequence(%L, %L), coalesce((SELECT max(%I) FROM %I), 0) + 1, false)', r.t, r.c, r.c, r.t);
 END LOOP; END $$;
