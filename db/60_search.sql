SET check_function_bodies = off;
-- Custom search: screen metadata, saved reports, autocomplete lookups; the searchable screens' fields.

-- ===== Search framework =====
CREATE OR REPLACE FUNCTION udf_find_screen_fetch_sp(screen_id integer DEFAULT 0)
RETURNS TABLE (screen_primary_key_field citext, screen_table_or_view_name citext, form_name citext) LANGUAGE sql AS $$
  SELECT m.Screen_Primary_Key_Field,
         (m.Screen_Table_OR_View_Name || coalesce((SELECT ' ' || string_agg(j.Join_Text, ' ' ORDER BY j.Join_Order)
            FROM UDF_FIND_SCREEN_JOIN_T j WHERE j.Screen_Id = m.Screen_Id), ''))::citext, m.Form_Name
  FROM UDF_FIND_SCREEN_MST_T m WHERE m.Screen_Id = $1 $$;

-- purpose: 'S' display, 'W' filter, 'O' sort
CREATE OR REPLACE FUNCTION udf_find_screen_get_sp(screen_id integer DEFAULT 0, purpose citext DEFAULT 'S')
RETURNS TABLE (field_name citext, field_display_name citext, field_default_status citext, field_data_type citext,
               field_lookup_status citext, field_query citext) LANGUAGE sql AS $$
  SELECT Field_Name, Field_Display_Name, Field_Default_Status, Field_Data_Type, Field_Lookup_Status, Field_Query
  FROM UDF_FIND_SCREEN_FIELD_T WHERE Screen_Id = $1 AND Purpose = $2 ORDER BY Field_Order, Field_Id $$;

CREATE OR REPLACE FUNCTION sytanix_report_mst_get_sp(screen_id integer DEFAULT 0)
RETURNS TABLE (report_id integer, report_name citext, quary_i citext, quary_ii citext) LANGUAGE sql AS $$
  SELECT Report_Id, Report_Name, Quary_I, Quary_II FROM SYTANIX_REPORT_MST_T WHERE Screen_Id = $1 ORDER BY Report_Name $$;

-- message: the new Report_Id; -1 when the screen already has a report of that name
CREATE OR REPLACE FUNCTION sytanix_report_mst_ins_sp(report_name citext DEFAULT NULL, screen_id integer DEFAULT 0,
  quary_i citext DEFAULT NULL, quary_ii citext DEFAULT NULL, entered_by citext DEFAULT NULL, machine_name citext DEFAULT NULL,
  INOUT message integer DEFAULT NULL) LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM SYTANIX_REPORT_MST_T r WHERE r.Screen_Id = $2 AND r.Report_Name = trim($1)) THEN
    message := -1; RETURN;
  END IF;
  INSERT INTO SYTANIX_REPORT_MST_T (Screen_Id, Report_Name, Quary_I, Quary_II, Entered_By, Machine_Name)
  VALUES ($2, trim($1), $3, coalesce($4, ''), $5, $6) RETURNING Report_Id INTO message;
END $$;

-- ===== Autocomplete (Auto_Fill_Search.asmx): COL1 value, COL2 text =====
CREATE OR REPLACE FUNCTION udf_lookup_values(lookup integer, location integer, prefix citext)
RETURNS TABLE (col1 integer, col2 citext) LANGUAGE sql AS $$
  SELECT Lookup_Value_Id, Lookup_Value_Name FROM COM_LOOKUP_VALUES_MST_T
  WHERE Lookup_Id = $1 AND Status = 'Y' AND ($2 IS NULL OR Location_Mst_Id = $2 OR Global_Status = 'Y')
    AND Lookup_Value_Name LIKE coalesce($3, '') || '%'
  ORDER BY Lookup_Value_Order, Lookup_Value_Name LIMIT 20 $$;

CREATE OR REPLACE FUNCTION com_lookup_mst_diam_shp_t(lookup_id integer DEFAULT 14, shapename citext DEFAULT '')
RETURNS TABLE (col1 integer, col2 citext) LANGUAGE sql AS $$ SELECT * FROM udf_lookup_values($1, NULL, $2) $$;
CREATE OR REPLACE FUNCTION com_lookup_mst_diam_shp_t_for_grading(lookup_id integer DEFAULT 14, shapename citext DEFAULT '')
RETURNS TABLE (col1 integer, col2 citext) LANGUAGE sql AS $$ SELECT * FROM udf_lookup_values($1, NULL, $2) $$;
CREATE OR REPLACE FUNCTION com_lookup_mst_color_stone_species_t(lookup_id integer DEFAULT 20, shapename citext DEFAULT '')
RETURNS TABLE (col1 integer, col2 citext) LANGUAGE sql AS $$ SELECT * FROM udf_lookup_values($1, NULL, $2) $$;
CREATE OR REPLACE FUNCTION com_lookup_mst_color_stone_variety_t(lookup_id integer DEFAULT 21, shapename citext DEFAULT '')
RETURNS TABLE (col1 integer, col2 citext) LANGUAGE sql AS $$ SELECT * FROM udf_lookup_values($1, NULL, $2) $$;
CREATE OR REPLACE FUNCTION com_lookup_mst_color_stone_colorquality_t(lookup_id integer DEFAULT 17, shapename citext DEFAULT '')
RETURNS TABLE (col1 integer, col2 citext) LANGUAGE sql AS $$ SELECT * FROM udf_lookup_values($1, NULL, $2) $$;
CREATE OR REPLACE FUNCTION com_lvalues_get_sp(lookupid integer DEFAULT 0, locationid integer DEFAULT 0, lookupvalue citext DEFAULT '')
RETURNS TABLE (col1 integer, col2 citext) LANGUAGE sql AS $$ SELECT * FROM udf_lookup_values($1, $2, $3) $$;

-- colour-stone lookups and the diamond jobs of location 3 (the location getDiamond_Jobs asks for)
INSERT INTO COM_LOOKUP_MST_T (Lookup_Id, Lookup_Name, Location_Mst_Id) VALUES
 (17, 'Colour Quality', 1), (20, 'Colour Stone Species', 1), (21, 'Colour Stone Variety', 1) ON CONFLICT DO NOTHING;
SELECT setval(pg_get_serial_sequence('com_lookup_values_mst_t', 'lookup_value_id'), (SELECT max(Lookup_Value_Id) FROM COM_LOOKUP_VALUES_MST_T));
INSERT INTO COM_LOOKUP_VALUES_MST_T (Lookup_Id, Location_Mst_Id, Lookup_Name_Code, Lookup_Value_Name, Lookup_Value_Order, Entered_By)
SELECT * FROM (VALUES (17, 1, 'VIV', 'Vivid', 1, 'admin'), (17, 1, 'INT', 'Intense', 2, 'admin'), (17, 1, 'MED', 'Medium', 3, 'admin'),
 (20, 1, 'COR', 'Corundum', 1, 'admin'), (20, 1, 'BER', 'Beryl', 2, 'admin'), (20, 1, 'CHR', 'Chrysoberyl', 3, 'admin'),
 (21, 1, 'RUB', 'Ruby', 1, 'admin'), (21, 1, 'SAP', 'Sapphire', 2, 'admin'), (21, 1, 'EME', 'Emerald', 3, 'admin'),
 (29, 3, 'GR', 'Grading Report', 1, 'admin'), (29, 3, 'ID', 'Identification Report', 2, 'admin')) v(l, loc, c, n, o, e)
WHERE NOT EXISTS (SELECT 1 FROM COM_LOOKUP_VALUES_MST_T x WHERE x.Lookup_Id = v.l AND x.Location_Mst_Id = v.loc AND x.Lookup_Value_Name = v.n);

-- ===== Searchable screens =====
-- Search_Result hides the first two result columns, so each screen has exactly two key fields; the first is the
-- query-string name its entry page reads.
CREATE OR REPLACE VIEW udf_find_schedule_v AS
  SELECT d.Course_Schedule_Id AS SchId, d.Course_Mst_Id, c.Course_Name, sc.SCHOOL_NAME, d.Start_Date, d.End_Date,
         d.Venue_Name, d.Venue_City, d.Amount
  FROM COM_COURSE_SCHEDULE_MST_T d JOIN COM_COURSE_MST_T c ON c.Course_Mst_Id = d.Course_Mst_Id
  LEFT JOIN COM_SYTANIX_SCHOOL_MST_T sc ON sc.SCH_MST_ID = coalesce(d.Sch_ID, c.Sch_Mst_Id);

CREATE OR REPLACE VIEW udf_find_school_v AS
  SELECT s.SCH_MST_ID AS Sch_Id, s.Location_Mst_Id, s.SCHOOL_NAME, s.SCHOOL_LOC, s.CITY, c.Country_Name, s.TELEPHONE1, s.EMAIL, s.VAT
  FROM COM_SYTANIX_SCHOOL_MST_T s LEFT JOIN COM_COUNTRY_MST_T c ON c.Country_Id = s.COUNTRY_ID;

INSERT INTO UDF_FIND_SCREEN_MST_T (Screen_Id, Screen_Name, Screen_Primary_Key_Field, Screen_Table_OR_View_Name, Form_Name) VALUES
 (2100, 'Student', 'STUDENT_MST_ID,STUDENT_ID', 'COM_STUDENT_MST_T S', 'Student.aspx'),
 (3930, 'Invoice', 'INVOICE_MST_ID,INVOICE_REF_NO', 'SYTANIX_INVOICE_MST_T I', 'Invoice.aspx'),
 (2200, 'Course Schedule', 'SCHID,COURSE_MST_ID', 'UDF_FIND_SCHEDULE_V', 'Course_schedule.aspx'),
 (2300, 'School', 'SCH_ID,LOCATION_MST_ID', 'UDF_FIND_SCHOOL_V', 'SYTANIX_School.aspx') ON CONFLICT DO NOTHING;

INSERT INTO UDF_FIND_SCREEN_JOIN_T (Screen_Id, Join_Text, Join_Order)
SELECT * FROM (VALUES (2100, 'LEFT JOIN COM_COUNTRY_MST_T C ON C.COUNTRY_ID = S.COUNTRY', 1),
 (3930, 'LEFT JOIN COM_STUDENT_MST_T S ON S.STUDENT_MST_ID = I.STUDENT_ID', 1),
 (3930, 'LEFT JOIN COM_SYTANIX_SCHOOL_MST_T SC ON SC.SCH_MST_ID = I.SCHOOL_MST_ID', 2)) v(s, j, o)
WHERE NOT EXISTS (SELECT 1 FROM UDF_FIND_SCREEN_JOIN_T x WHERE x.Screen_Id = v.s);

-- fields: screen, purpose, field, display name, default shown, data type, lookup ('O' list or query, 'Y' query), query, order
INSERT INTO UDF_FIND_SCREEN_FIELD_T (Screen_Id, Purpose, Field_Name, Field_Display_Name, Field_Default_Status, Field_Data_Type,
  Field_Lookup_Status, Field_Query, Field_Order)
SELECT f.s, p.p, f.n, f.d, CASE WHEN p.p = 'S' THEN f.y ELSE 'N' END, f.t, f.l, f.q, f.o
FROM (VALUES
 (2100, 'S.STUDENT_ID', 'Student No', 'Y', 'STRING', 'N', NULL, 1, 'SWO'),
 (2100, 'S.FIRST_NAME', 'First Name', 'Y', 'STRING', 'N', NULL, 2, 'SWO'),
 (2100, 'S.LAST_NAME', 'Last Name', 'Y', 'STRING', 'N', NULL, 3, 'SWO'),
 (2100, 'S.SEX', 'Gender', 'N', 'STRING', 'O', 'M|M~F|F', 4, 'SWO'),
 (2100, 'S.CITY', 'Student City', 'Y', 'STRING', 'N', NULL, 5, 'SWO'),
 (2100, 'C.COUNTRY_NAME', 'Country', 'N', 'STRING', 'Y', 'SELECT COUNTRY_ID, COUNTRY_NAME FROM COM_COUNTRY_MST_T ORDER BY COUNTRY_NAME', 6, 'SWO'),
 (2100, 'S.COMPANY_NAME', 'Company', 'N', 'STRING', 'N', NULL, 7, 'SWO'),
 (2100, 'S.EMAIL', 'E-mail', 'N', 'STRING', 'N', NULL, 8, 'SW'),
 (2100, 'S.STUDENT_MST_ID', 'Student Ref', 'N', 'NUMBER', 'N', NULL, 9, 'SWO'),
 (3930, 'I.INVOICE_REF_NO', 'Invoice No', 'Y', 'STRING', 'N', NULL, 1, 'SWO'),
 (3930, 'I.INVOICE_DATE', 'Invoice Date', 'Y', 'DATE', 'N', NULL, 2, 'SO'),
 (3930, 'S.FIRST_NAME', 'Student First Name', 'Y', 'STRING', 'N', NULL, 3, 'SWO'),
 (3930, 'S.LAST_NAME', 'Student Last Name', 'Y', 'STRING', 'N', NULL, 4, 'SWO'),
 (3930, 'SC.SCHOOL_NAME', 'School', 'N', 'STRING', 'Y', 'SELECT SCH_MST_ID, SCHOOL_NAME FROM COM_SYTANIX_SCHOOL_MST_T ORDER BY SCHOOL_NAME', 5, 'SWO'),
 (3930, 'I.TOTAL_AMOUNT', 'Total Amount', 'Y', 'NUMBER', 'N', NULL, 6, 'SWO'),
 (3930, 'I.BALANCE_AMOUNT', 'Balance Amount', 'N', 'NUMBER', 'N', NULL, 7, 'SWO'),
 (3930, 'I.PAID_FLAG', 'Paid Flag', 'N', 'STRING', 'O', 'Y|Y~N|N', 8, 'SWO'),
 (2200, 'COURSE_NAME', 'Course Name', 'Y', 'STRING', 'Y', 'SELECT COURSE_MST_ID, COURSE_NAME FROM COM_COURSE_MST_T ORDER BY COURSE_NAME', 1, 'SWO'),
 (2200, 'SCHOOL_NAME', 'School Name', 'Y', 'STRING', 'Y', 'SELECT SCH_MST_ID, SCHOOL_NAME FROM COM_SYTANIX_SCHOOL_MST_T ORDER BY SCHOOL_NAME', 2, 'SWO'),
 (2200, 'START_DATE', 'Start Date', 'Y', 'STRING', 'N', NULL, 3, 'SW'),
 (2200, 'END_DATE', 'End Date', 'Y', 'STRING', 'N', NULL, 4, 'SW'),
 (2200, 'VENUE_NAME', 'Venue Name', 'N', 'STRING', 'N', NULL, 5, 'SWO'),
 (2200, 'VENUE_CITY', 'Venue City', 'Y', 'STRING', 'N', NULL, 6, 'SWO'),
 (2200, 'AMOUNT', 'Course Amount', 'N', 'NUMBER', 'N', NULL, 7, 'SWO'),
 (2300, 'SCHOOL_NAME', 'School Name', 'Y', 'STRING', 'N', NULL, 1, 'SWO'),
 (2300, 'SCHOOL_LOC', 'School Location', 'Y', 'STRING', 'N', NULL, 2, 'SWO'),
 (2300, 'CITY', 'School City', 'Y', 'STRING', 'N', NULL, 3, 'SWO'),
 (2300, 'COUNTRY_NAME', 'Country Name', 'N', 'STRING', 'Y', 'SELECT COUNTRY_ID, COUNTRY_NAME FROM COM_COUNTRY_MST_T ORDER BY COUNTRY_NAME', 4, 'SWO'),
 (2300, 'TELEPHONE1', 'Telephone No', 'N', 'STRING', 'N', NULL, 5, 'SW'),
 (2300, 'EMAIL', 'E-mail', 'N', 'STRING', 'N', NULL, 6, 'SW'),
 (2300, 'VAT', 'VAT No', 'N', 'STRING', 'N', NULL, 7, 'SW')
) AS f(s, n, d, y, t, l, q, o, ps)
JOIN (VALUES ('S'), ('W'), ('O')) AS p(p) ON strpos(f.ps, p.p) > 0
WHERE NOT EXISTS (SELECT 1 FROM UDF_FIND_SCREEN_FIELD_T x WHERE x.Screen_Id = f.s);

-- menu entries for the schedule and school searches, with the super-user role's rights
INSERT INTO SEC_SCREEN_MST_T (Screen_Id, Screen_Name, Form_Name, Module_Id, Sub_Module, Group_Id, Screen_Order, Screen_Type_Id, Menu_Status, Misc_Status) VALUES
 (9210, 'Custom Search Schedule', 'Search_utility.aspx?FormID=2200', 9000, 9000, 1, 3, 4, 'Y', 'N'),
 (9220, 'Custom Search School', 'Search_utility.aspx?FormID=2300', 9000, 9000, 1, 4, 4, 'Y', 'N') ON CONFLICT DO NOTHING;
INSERT INTO SEC_ACTION_TO_SCREEN_MST_T (Screen_Id, Action_Id, Action_Status)
 SELECT s, a.Action_Id, 'Y' FROM (VALUES (9210), (9220)) v(s) CROSS JOIN SEC_ACTION_MST_T a ON CONFLICT DO NOTHING;
INSERT INTO SEC_USER_ROLE_ACTION_MST_T (User_Role_Id, Screen_Id, Action_Id, Location_Mst_Id, Entered_By)
 SELECT 39, t.Screen_Id, t.Action_Id, 1, 'admin' FROM SEC_ACTION_TO_SCREEN_MST_T t
 WHERE t.Screen_Id IN (9210, 9220) AND NOT EXISTS (SELECT 1 FROM SEC_USER_ROLE_ACTION_MST_T r WHERE r.User_Role_Id = 39 AND r.Screen_Id = t.Screen_Id AND r.Action_Id = t.Action_Id);
