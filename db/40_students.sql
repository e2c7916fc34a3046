SET check_function_bodies = off;
-- Students: student master, course lines, search, completion, status, student login, student report data.

-- text date as the pages send it: 'dd/mm/yyyy', ISO, or a .NET DateTime as text ('MM/dd/yyyy HH:mm:ss', as SQL Server's mdy reads it); '' = NULL
CREATE OR REPLACE FUNCTION stu_date(d citext) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN trim(coalesce(d, '')) = '' THEN NULL
              WHEN d ~ '^\d{4}-' THEN d::text::timestamp
              WHEN d ~ '^\d{1,2}/\d{1,2}/\d{4} \d' THEN to_timestamp(d::text, 'MM/DD/YYYY HH24:MI:SS')::timestamp
              ELSE to_date(split_part(trim(d), ' ', 1), 'DD/MM/YYYY') END $$;

-- the next generated Student ID
CREATE OR REPLACE FUNCTION com_student_id_get_sp(OUT i integer) LANGUAGE sql AS $$
  SELECT coalesce(max(Student_Id::text::integer), 10000) + 1 FROM COM_STUDENT_MST_T WHERE Student_Id ~ '^[0-9]{1,9}$' $$;

CREATE OR REPLACE FUNCTION com_prefix_mst_get_sp(loc_id integer DEFAULT 0)
RETURNS TABLE (lookup_value_name citext, lookup_value_id integer) LANGUAGE sql AS $$
  SELECT Lookup_Value_Name, Lookup_Value_Id FROM COM_LOOKUP_VALUES_MST_T WHERE Lookup_Id = 3 AND Status = 'Y'
    AND (coalesce(Location_Mst_Id, 0) IN (0, $1) OR Global_Status = 'Y') ORDER BY Lookup_Value_Order, Lookup_Value_Name $$;

-- misc number types shown on a screen
CREATE OR REPLACE FUNCTION com_mics_type_mst_get_screen_sp(loc_id integer DEFAULT 0, screen_id integer DEFAULT 0)
RETURNS TABLE (misc_number_type_id integer, misc_number_type citext, screen_misc_no_type_status citext, screen_mics_exp_status citext,
               prefix citext) LANGUAGE sql AS $$
  SELECT t.Misc_Number_Type_Id, t.Misc_Number_Type, coalesce(l.Screen_Misc_No_Type_Status, 'N'), coalesce(l.Screen_Mics_Exp_Status, 'N'),
         coalesce(t.Prefix, 'N')
  FROM COM_MISC_NUMBER_TYPE_MST_T t JOIN CTL_MISC_NO_TYPE_TO_SCR_MST_T l ON l.Misc_Number_Type_Id = t.Misc_Number_Type_Id
  WHERE l.Screen_Id = $2 AND coalesce(t.Status, 'Y') = 'Y' ORDER BY t.Misc_Number_Type_Id $$;

CREATE OR REPLACE FUNCTION com_location_get_sp()
RETURNS TABLE (location_name citext, location_mst_id integer) LANGUAGE sql AS $$
  SELECT Location_Name, Location_Mst_Id FROM COM_LOCATION_MST_T ORDER BY Location_Name $$;

-- ===== Student master =====
CREATE OR REPLACE FUNCTION com_student_mst_get_sp(studentid integer DEFAULT 0)
RETURNS SETOF COM_STUDENT_MST_T LANGUAGE sql AS $$
  SELECT * FROM COM_STUDENT_MST_T WHERE Student_Mst_Id = $1 $$;

CREATE OR REPLACE FUNCTION com_stu_company_history_get_sp(studentid integer DEFAULT 0)
RETURNS TABLE ("Company" citext, "Profession" citext, "VAT" citext, "Date" text) LANGUAGE sql AS $$
  SELECT Company_Name, Profession, Vat, to_char(Entered_On, 'DD/MM/YYYY') FROM COM_STU_COMPANY_HISTORY_MST_T
  WHERE Student_Mst_Id = $1 ORDER BY Stu_Company_History_Id DESC $$;

CREATE OR REPLACE FUNCTION com_stu_misc_no_detl_mst_t_get_sp(studentid integer DEFAULT 0, locationid integer DEFAULT 0)
RETURNS TABLE (miscno_type integer, student_miscno_id integer, number citext, comments citext, issue_date timestamp,
               expiry_date timestamp, record_modified_count integer) LANGUAGE sql AS $$
  SELECT MiscNo_Type_Id, Student_MiscNo_Id, Misc_Number, Comments, Issue_Date, Expiry_Date, coalesce(Record_Modified_Count, 0)
  FROM COM_STU_MISC_NO_DETL_MST_T WHERE Student_Mst_Id = $1 $$;

-- insert (m_student_miscno_id 0) or update a misc number; a blank number stores nothing, or removes the saved one; message = its id
CREATE OR REPLACE FUNCTION com_stu_misc_no_detl_mst_up_sp(m_student_miscno_id integer DEFAULT 0, m_student_mst_id integer DEFAULT NULL,
  m_location_mst_id integer DEFAULT NULL, m_miscno_type_id integer DEFAULT NULL, m_misc_number citext DEFAULT NULL,
  m_comments citext DEFAULT NULL, m_issue_date timestamp DEFAULT NULL, m_expiry_date timestamp DEFAULT NULL,
  m_record_modified_count integer DEFAULT 0, m_entered_by citext DEFAULT NULL, m_modified_by citext DEFAULT NULL,
  m_machine_name citext DEFAULT NULL, OUT message integer) LANGUAGE plpgsql AS $$
DECLARE id integer := coalesce(m_student_miscno_id, 0);
BEGIN
  IF trim(coalesce(m_misc_number, '')) = '' THEN
    DELETE FROM COM_STU_MISC_NO_DETL_MST_T WHERE Student_MiscNo_Id = id; message := 0; RETURN;
  END IF;
  IF id = 0 THEN
    INSERT INTO COM_STU_MISC_NO_DETL_MST_T (Student_Mst_Id, MiscNo_Type_Id, Entered_By) VALUES (m_student_mst_id, m_miscno_type_id, m_entered_by)
    RETURNING Student_MiscNo_Id INTO id;
  END IF;
  UPDATE COM_STU_MISC_NO_DETL_MST_T SET Location_Mst_Id = m_location_mst_id, MiscNo_Type_Id = m_miscno_type_id, Misc_Number = m_misc_number,
    Comments = m_comments, Issue_Date = m_issue_date, Expiry_Date = m_expiry_date, Record_Modified_Count = m_record_modified_count,
    Modified_By = m_modified_by, Modified_On = now(), Machine_Name = m_machine_name
  WHERE Student_MiscNo_Id = id;
  message := CASE WHEN FOUND THEN id ELSE -1 END;
END $$;

CREATE OR REPLACE FUNCTION com_stu_misc_no_detl_mst_ins_sp(m_student_miscno_id integer DEFAULT 0, m_student_mst_id integer DEFAULT NULL,
  m_location_mst_id integer DEFAULT NULL, m_miscno_type_id integer DEFAULT NULL, m_misc_number citext DEFAULT NULL,
  m_comments citext DEFAULT NULL, m_issue_date timestamp DEFAULT NULL, m_expiry_date timestamp DEFAULT NULL,
  m_record_modified_count integer DEFAULT 0, m_entered_by citext DEFAULT NULL, m_modified_by citext DEFAULT NULL,
  m_machine_name citext DEFAULT NULL, OUT message integer) LANGUAGE sql AS $$
  SELECT com_stu_misc_no_detl_mst_up_sp(0, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12) $$;

CREATE OR REPLACE FUNCTION com_stu_misc_no_detl_mst_t_del_sp(m_student_miscno_id integer DEFAULT 0, m_location_mst_id integer DEFAULT 0,
  OUT message integer) LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM COM_STU_MISC_NO_DETL_MST_T WHERE Student_MiscNo_Id = m_student_miscno_id;
  message := CASE WHEN FOUND THEN 1 ELSE -1 END;
END $$;

-- insert (m_student_mst_id 0) or update; message = Student_Mst_Id, -1 name missing, -2 duplicate Student ID
CREATE OR REPLACE FUNCTION com_student_mst_ins_sp(m_student_mst_id integer DEFAULT 0, m_location_mst_id integer DEFAULT NULL,
  m_prefix_name citext DEFAULT NULL, m_first_name citext DEFAULT NULL, m_last_name citext DEFAULT NULL, m_maiden_name citext DEFAULT NULL,
  m_sex citext DEFAULT NULL, m_birth_date citext DEFAULT NULL, m_company_name citext DEFAULT NULL, m_company_vat citext DEFAULT NULL,
  m_profession_title citext DEFAULT NULL, m_profession citext DEFAULT NULL, m_student_image citext DEFAULT NULL, m_language citext DEFAULT NULL,
  m_general_comments citext DEFAULT NULL, m_address1 citext DEFAULT NULL, m_address2 citext DEFAULT NULL, m_address3 citext DEFAULT NULL,
  m_zipcode citext DEFAULT NULL, m_city citext DEFAULT NULL, m_state citext DEFAULT NULL, m_country integer DEFAULT NULL,
  m_telephone1 citext DEFAULT NULL, m_telephone2 citext DEFAULT NULL, m_fax citext DEFAULT NULL, m_mobile citext DEFAULT NULL,
  m_email citext DEFAULT NULL, m_c_address1 citext DEFAULT NULL, m_c_address2 citext DEFAULT NULL, m_c_address3 citext DEFAULT NULL,
  m_c_zipcode citext DEFAULT NULL, m_c_city citext DEFAULT NULL, m_c_state citext DEFAULT NULL, m_c_country integer DEFAULT NULL,
  m_c_telephone1 citext DEFAULT NULL, m_c_telephone2 citext DEFAULT NULL, m_c_fax citext DEFAULT NULL, m_c_mobile citext DEFAULT NULL,
  m_c_email citext DEFAULT NULL, m_record_modified_count integer DEFAULT 0, m_entered_by citext DEFAULT NULL, m_modified_by citext DEFAULT NULL,
  m_machine_name citext DEFAULT NULL, m_student_id citext DEFAULT NULL, m_diploma_name_1 citext DEFAULT NULL, m_diploma_name_2 citext DEFAULT NULL,
  OUT message integer) LANGUAGE plpgsql AS $$
DECLARE id integer := coalesce(m_student_mst_id, 0); sid citext := nullif(trim(coalesce(m_student_id, '')), '');
BEGIN
  IF trim(coalesce(m_first_name, '')) = '' OR trim(coalesce(m_last_name, '')) = '' THEN message := -1; RETURN; END IF;
  IF sid IS NOT NULL AND EXISTS (SELECT 1 FROM COM_STUDENT_MST_T s WHERE s.Student_Id = sid AND s.Student_Mst_Id <> id) THEN
    message := -2; RETURN; END IF;
  IF id = 0 THEN
    INSERT INTO COM_STUDENT_MST_T (Location_Mst_Id, Student_Id, Entered_By) VALUES (m_location_mst_id,
      coalesce(sid, (SELECT i::text FROM com_student_id_get_sp())), m_entered_by) RETURNING Student_Mst_Id INTO id;
  END IF;
  UPDATE COM_STUDENT_MST_T SET Student_Id = coalesce(sid, Student_Id), Prefix_Name = nullif(trim(m_prefix_name), ''),
    First_Name = trim(m_first_name), Last_Name = trim(m_last_name), Maiden_Name = m_maiden_name, Sex = m_sex,
    Birth_Date = stu_date(m_birth_date), Company_Name = m_company_name, Company_VAT = m_company_vat,
    Profession_Title = m_profession_title, Profession = m_profession,
    Student_Image = CASE WHEN coalesce(m_student_image, '') = '' THEN Student_Image
                         WHEN m_student_image LIKE '.%' THEN 'STU_' || id || m_student_image ELSE m_student_image END,
    Language = m_language, General_Comments = m_general_comments, Address1 = m_address1, Address2 = m_address2, Address3 = m_address3,
    Zipcode = m_zipcode, City = m_city, State = m_state, Country = nullif(m_country, 0), Telephone1 = m_telephone1,
    Telephone2 = m_telephone2, Fax = m_fax, Mobile = m_mobile, Email = m_email, C_Address1 = m_c_address1, C_Address2 = m_c_address2,
    C_Address3 = m_c_address3, C_Zipcode = m_c_zipcode, C_City = m_c_city, C_State = m_c_state, C_Country = nullif(m_c_country, 0),
    C_Telephone1 = m_c_telephone1, C_Telephone2 = m_c_telephone2, C_Fax = m_c_fax, C_Mobile = m_c_mobile, C_Email = m_c_email,
    Diploma_Name_1 = m_diploma_name_1, Diploma_Name_2 = m_diploma_name_2, Record_Modified_Count = coalesce(m_record_modified_count, 0),
    Modified_By = m_modified_by, Modified_On = now(), Machine_Name = m_machine_name
  WHERE Student_Mst_Id = id;
  message := CASE WHEN FOUND THEN id ELSE -1 END;
END $$;

CREATE OR REPLACE FUNCTION com_student_mst_up_sp(m_student_mst_id integer DEFAULT 0, m_location_mst_id integer DEFAULT NULL,
  m_prefix_name citext DEFAULT NULL, m_first_name citext DEFAULT NULL, m_last_name citext DEFAULT NULL, m_maiden_name citext DEFAULT NULL,
  m_sex citext DEFAULT NULL, m_birth_date citext DEFAULT NULL, m_company_name citext DEFAULT NULL, m_company_vat citext DEFAULT NULL,
  m_profession_title citext DEFAULT NULL, m_profession citext DEFAULT NULL, m_student_image citext DEFAULT NULL, m_language citext DEFAULT NULL,
  m_general_comments citext DEFAULT NULL, m_address1 citext DEFAULT NULL, m_address2 citext DEFAULT NULL, m_address3 citext DEFAULT NULL,
  m_zipcode citext DEFAULT NULL, m_city citext DEFAULT NULL, m_state citext DEFAULT NULL, m_country integer DEFAULT NULL,
  m_telephone1 citext DEFAULT NULL, m_telephone2 citext DEFAULT NULL, m_fax citext DEFAULT NULL, m_mobile citext DEFAULT NULL,
  m_email citext DEFAULT NULL, m_c_address1 citext DEFAULT NULL, m_c_address2 citext DEFAULT NULL, m_c_address3 citext DEFAULT NULL,
  m_c_zipcode citext DEFAULT NULL, m_c_city citext DEFAULT NULL, m_c_state citext DEFAULT NULL, m_c_country integer DEFAULT NULL,
  m_c_telephone1 citext DEFAULT NULL, m_c_telephone2 citext DEFAULT NULL, m_c_fax citext DEFAULT NULL, m_c_mobile citext DEFAULT NULL,
  m_c_email citext DEFAULT NULL, m_record_modified_count integer DEFAULT 0, m_entered_by citext DEFAULT NULL, m_modified_by citext DEFAULT NULL,
  m_machine_name citext DEFAULT NULL, m_student_id citext DEFAULT NULL, m_diploma_name_1 citext DEFAULT NULL, m_diploma_name_2 citext DEFAULT NULL,
  OUT message integer) LANGUAGE sql AS $$
  SELECT com_student_mst_ins_sp($1, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12, $13, $14, $15, $16, $17, $18, $19, $20, $21, $22, $23,
    $24, $25, $26, $27, $28, $29, $30, $31, $32, $33, $34, $35, $36, $37, $38, $39, $40, $41, $42, $43, $44, $45, $46) $$;

-- a history row when company, profession or VAT changed
CREATE OR REPLACE FUNCTION com_stu_comapny_history_mst_ins_sp(m_student_mst_id integer DEFAULT NULL, m_company_name citext DEFAULT NULL,
  m_profession citext DEFAULT NULL, m_vat citext DEFAULT NULL, OUT message integer) LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(m_company_name, '') <> '' AND NOT EXISTS (SELECT 1 FROM (SELECT * FROM COM_STU_COMPANY_HISTORY_MST_T h
       WHERE h.Student_Mst_Id = m_student_mst_id ORDER BY h.Stu_Company_History_Id DESC LIMIT 1) l
       WHERE l.Company_Name IS NOT DISTINCT FROM m_company_name AND l.Profession IS NOT DISTINCT FROM nullif(m_profession, '')
         AND l.Vat IS NOT DISTINCT FROM nullif(m_vat, '')) THEN
    INSERT INTO COM_STU_COMPANY_HISTORY_MST_T (Student_Mst_Id, Company_Name, Profession, Vat)
    VALUES (m_student_mst_id, m_company_name, nullif(m_profession, ''), nullif(m_vat, ''));
  END IF;
  message := 1;
END $$;

-- message 1; -2 an invoice exists for the student
CREATE OR REPLACE FUNCTION com_student_mst_del_sp(m_student_mst_id integer DEFAULT NULL, OUT message integer) LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM SYTANIX_INVOICE_MST_T WHERE STUDENT_ID = m_student_mst_id) THEN message := -2; RETURN; END IF;
  DELETE FROM COM_STU_COURSE_MST_T WHERE Student_Mst_Id = m_student_mst_id;
  DELETE FROM COM_STU_MISC_NO_DETL_MST_T WHERE Student_Mst_Id = m_student_mst_id;
  DELETE FROM COM_STU_COMPANY_HISTORY_MST_T WHERE Student_Mst_Id = m_student_mst_id;
  DELETE FROM COM_STUDENT_MST_T WHERE Student_Mst_Id = m_student_mst_id;
  message := CASE WHEN FOUND THEN 1 ELSE -1 END;
END $$;

CREATE OR REPLACE FUNCTION com_student_mst_search(loc_id integer DEFAULT 0, name citext DEFAULT '', student_id citext DEFAULT '',
  profession citext DEFAULT '', company citext DEFAULT '', OUT rs refcursor) LANGUAGE plpgsql AS $$
DECLARE n citext := replace(coalesce($2, ''), '''''', '''');
BEGIN
  rs := 'rs'; OPEN rs FOR SELECT s.First_Name || ' ' || s.Last_Name AS name, s.Student_Mst_Id, s.First_Name, s.Last_Name, s.Maiden_Name,
         s.Company_Name, s.Student_Id, s.Profession, s.Diploma_Name_1, to_char(s.Birth_Date, 'DD/MM/YYYY') AS birth_date
  FROM COM_STUDENT_MST_T s
  WHERE s.Location_Mst_Id = $1
    AND (n = '' OR s.First_Name LIKE '%' || n || '%' OR s.Last_Name LIKE '%' || n || '%' OR s.Maiden_Name LIKE '%' || n || '%'
         OR (s.First_Name || ' ' || s.Last_Name)::citext LIKE '%' || n || '%')
    AND (coalesce($3, '') = '' OR s.Student_Id LIKE '%' || $3 || '%')
    AND (coalesce($4, '') = '' OR s.Profession LIKE '%' || $4 || '%')
    AND (coalesce($5, '') = '' OR s.Company_Name LIKE '%' || $5 || '%')
  ORDER BY s.Entered_On DESC;
END $$;

-- ===== Course lines =====
-- courses of a school (0 = all) with their price: Total_amt = amount + VAT
CREATE OR REPLACE FUNCTION com_stu_couse_schedule_cousrs_get_sp(sch_id integer DEFAULT 0, OUT rs refcursor) LANGUAGE plpgsql AS $$
BEGIN
  rs := 'rs'; OPEN rs FOR SELECT coalesce(s.SCHOOL_LOC, s.SCHOOL_NAME) AS school_loc, c.Sch_Mst_Id AS sch_id, c.Course_Name, c.Course_Mst_Id, c.Diploma,
         coalesce(c.Schedule_Flag, 'Y') AS schedule_flag,
         round(coalesce(c.Amount, 0) * (1 + CASE WHEN c.Vat_Flag = 'Y' THEN coalesce(c.Vat_Value, 0) / 100 ELSE 0 END), 2) AS total_amt,
         coalesce(c.Currency_Id, 0) AS currency_id, coalesce(c.Amount, 0) AS course_amt,
         CASE WHEN c.Vat_Flag = 'Y' THEN coalesce(c.Vat_Value, 0) ELSE 0 END AS vat
  FROM COM_COURSE_MST_T c LEFT JOIN COM_SYTANIX_SCHOOL_MST_T s ON s.SCH_MST_ID = c.Sch_Mst_Id
  WHERE coalesce($1, 0) = 0 OR c.Sch_Mst_Id = $1 ORDER BY c.Course_Name;
END $$;

-- schedules with their price (the schedule's own amount/VAT, else the course's)
CREATE OR REPLACE FUNCTION stu_schedules(sid integer, cid integer, lid integer, venue citext, school integer)
RETURNS TABLE (venue_name citext, course_schedule_id integer, start_date citext, course_amt numeric, total_amt numeric, vat numeric,
               currency_id integer) LANGUAGE sql AS $$
  SELECT x.Venue_Name, x.Course_Schedule_Id, x.Start_Date, x.amt, round(x.amt * (1 + x.vat / 100), 2), x.vat, x.cur FROM (
    SELECT d.Venue_Name, d.Course_Schedule_Id, d.Start_Date, coalesce(d.Amount, c.Amount, 0) amt,
           CASE WHEN coalesce(d.Vat_Flag, c.Vat_Flag) = 'Y' THEN coalesce(d.Vat_Value, c.Vat_Value, 0) ELSE 0 END vat,
           coalesce(d.Currency_Id, c.Currency_Id, 0) cur, stu_date(d.Start_Date) sd
    FROM COM_COURSE_SCHEDULE_MST_T d JOIN COM_COURSE_MST_T c ON c.Course_Mst_Id = d.Course_Mst_Id
    WHERE (coalesce($1, 0) = 0 OR d.Course_Schedule_Id = $1) AND (coalesce($2, 0) = 0 OR d.Course_Mst_Id = $2)
      AND (coalesce($3, 0) = 0 OR coalesce(d.Location_Mst_Id, $3) = $3) AND (coalesce($4, '') = '' OR d.Venue_Name = $4)
      AND (coalesce($5, 0) = 0 OR d.Sch_ID = $5)) x ORDER BY x.sd, x.Course_Schedule_Id $$;

CREATE OR REPLACE FUNCTION com_course_schedule_mst_get2_sp(course_schedule_id integer DEFAULT 0, courseid integer DEFAULT 0,
  locationid integer DEFAULT 0, coursevenue citext DEFAULT '', school_id integer DEFAULT 0, OUT rs refcursor) LANGUAGE plpgsql AS $$
BEGIN rs := 'rs'; OPEN rs FOR SELECT * FROM stu_schedules($1, $2, $3, $4, $5); END $$;

CREATE OR REPLACE FUNCTION com_course_schedule_get_sp(course_schedule_id integer DEFAULT 0, courseid integer DEFAULT 0,
  locationid integer DEFAULT 0, school_id integer DEFAULT 0, OUT rs refcursor) LANGUAGE plpgsql AS $$
BEGIN rs := 'rs'; OPEN rs FOR SELECT x.start_date, x.course_schedule_id FROM stu_schedules($1, $2, $3, '', $4) x; END $$;

CREATE OR REPLACE FUNCTION com_stu_course_mst_get_sp(m_student_mst_id integer DEFAULT 0, m_location_mst_id integer DEFAULT 0)
RETURNS TABLE (sch_id integer, student_course_id integer, course_mst_id integer, course_schedule_id integer, venue_name citext,
               course_complete citext, record_modified_count integer, total_amt numeric, paid_amt numeric, bal_amt numeric,
               currency_symbol citext, currency_id integer, enrolled_date text, payment_type integer, diploma citext, discount numeric,
               dics_type integer, course_amt numeric, vat numeric) LANGUAGE sql AS $$
  SELECT coalesce(l.Sch_Id, c.Sch_Mst_Id, 0), l.Student_Course_Id, l.Course_Mst_Id, coalesce(l.Course_Schedule_Id, 0), l.Venue_Name,
         coalesce(nullif(l.Course_Complete, ''), 'N'), coalesce(l.Record_Modified_Count, 0), coalesce(l.Amount, 0), coalesce(l.Paid_Amt, 0),
         coalesce(l.Amount, 0) - coalesce(l.Paid_Amt, 0), cu.Currency_Symbol, coalesce(l.Currency_Id, 0),
         to_char(l.Enrolled_Date, 'DD/MM/YYYY'), coalesce(l.Pay_Type, 1), c.Diploma, coalesce(l.Discount, 0), coalesce(l.Disc_Type, 0),
         coalesce(l.Course_Amt, 0), coalesce(l.Vat_Value, 0)
  FROM COM_STU_COURSE_MST_T l JOIN COM_COURSE_MST_T c ON c.Course_Mst_Id = l.Course_Mst_Id
  LEFT JOIN COM_CURRENCY_MST_T cu ON cu.Currency_Id = l.Currency_Id
  WHERE l.Student_Mst_Id = $1 ORDER BY l.Student_Course_Id $$;

-- insert (m_student_course_id 0) or update a course line; message = line id, -4 invoiced line changed, -1 no such course
CREATE OR REPLACE FUNCTION com_stu_course_mst_up_sp(m_student_course_id integer DEFAULT 0, m_student_mst_id integer DEFAULT NULL,
  m_course_mst_id integer DEFAULT NULL, m_course_schedule_id integer DEFAULT 0, m_location_mst_id integer DEFAULT NULL,
  m_course_complete citext DEFAULT NULL, m_amount numeric DEFAULT 0, m_paid_amt numeric DEFAULT 0, m_pay_type integer DEFAULT 1,
  m_currency_id integer DEFAULT 0, m_enrolled_date citext DEFAULT NULL, m_record_modified_count integer DEFAULT 0,
  m_entered_by citext DEFAULT NULL, m_modified_by citext DEFAULT NULL, m_machine_name citext DEFAULT NULL, m_disc numeric DEFAULT 0,
  m_disc_type integer DEFAULT 0, m_venue citext DEFAULT NULL, OUT message integer) LANGUAGE plpgsql AS $$
DECLARE id integer := coalesce(m_student_course_id, 0); p record;
BEGIN
  SELECT coalesce(d.Sch_ID, c.Sch_Mst_Id) sch, coalesce(d.Amount, c.Amount) amt, d.Venue_Name venue,
         CASE WHEN coalesce(d.Vat_Flag, c.Vat_Flag) = 'Y' THEN coalesce(d.Vat_Value, c.Vat_Value, 0) ELSE 0 END vat INTO p
  FROM COM_COURSE_MST_T c LEFT JOIN COM_COURSE_SCHEDULE_MST_T d ON d.Course_Schedule_Id = m_course_schedule_id
  WHERE c.Course_Mst_Id = m_course_mst_id;
  IF NOT FOUND THEN message := -1; RETURN; END IF;
  IF id > 0 AND EXISTS (SELECT 1 FROM COM_STU_COURSE_MST_T l JOIN SYTANIX_INVOICE_MST_T i ON i.STUDENT_COURSE_ID = l.Student_Course_Id
       WHERE l.Student_Course_Id = id AND (l.Course_Mst_Id <> m_course_mst_id OR coalesce(l.Course_Schedule_Id, 0) <> coalesce(m_course_schedule_id, 0)
         OR coalesce(l.Amount, 0) <> coalesce(m_amount, 0))) THEN
    message := -4; RETURN; END IF;
  IF id = 0 THEN
    INSERT INTO COM_STU_COURSE_MST_T (Student_Mst_Id, Course_Mst_Id, Enrolled_Date, Entered_By)
    VALUES (m_student_mst_id, m_course_mst_id, coalesce(stu_date(m_enrolled_date), current_date), m_entered_by) RETURNING Student_Course_Id INTO id;
  ELSE
    UPDATE COM_STU_COURSE_MST_T SET Enrolled_Date = stu_date(m_enrolled_date) WHERE Student_Course_Id = id;
  END IF;
  UPDATE COM_STU_COURSE_MST_T SET Course_Mst_Id = m_course_mst_id, Course_Schedule_Id = nullif(m_course_schedule_id, 0), Sch_Id = p.sch,
    Location_Mst_Id = m_location_mst_id, Course_Complete = nullif(m_course_complete, ''), Amount = m_amount, Course_Amt = p.amt,
    Vat_Value = p.vat, No_Vat = CASE WHEN p.vat > 0 AND m_amount = p.amt THEN 'Y' ELSE 'N' END, Paid_Amt = coalesce(m_paid_amt, 0),
    Pay_Type = m_pay_type, Currency_Id = nullif(m_currency_id, 0), Discount = coalesce(m_disc, 0), Disc_Type = m_disc_type,
    Venue_Name = coalesce(nullif(m_venue, ''), p.venue), Record_Modified_Count = m_record_modified_count,
    Modified_By = m_modified_by, Modified_On = now(), Machine_Name = m_machine_name
  WHERE Student_Course_Id = id;
  message := id;
END $$;

CREATE OR REPLACE FUNCTION com_stu_course_mst_ins_sp(m_student_course_id integer DEFAULT 0, m_student_mst_id integer DEFAULT NULL,
  m_course_mst_id integer DEFAULT NULL, m_course_schedule_id integer DEFAULT 0, m_location_mst_id integer DEFAULT NULL,
  m_course_complete citext DEFAULT NULL, m_amount numeric DEFAULT 0, m_paid_amt numeric DEFAULT 0, m_pay_type integer DEFAULT 1,
  m_currency_id integer DEFAULT 0, m_enrolled_date citext DEFAULT NULL, m_record_modified_count integer DEFAULT 0,
  m_entered_by citext DEFAULT NULL, m_modified_by citext DEFAULT NULL, m_machine_name citext DEFAULT NULL, m_disc numeric DEFAULT 0,
  m_disc_type integer DEFAULT 0, m_venue citext DEFAULT NULL, OUT message integer) LANGUAGE sql AS $$
  SELECT com_stu_course_mst_up_sp(0, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12, $13, $14, $15, $16, $17, $18) $$;

-- the line m_student_course_id, or (when 0) the comma list ids; -2 when a line is invoiced
CREATE OR REPLACE FUNCTION com_stu_course_mst_del_sp(m_student_course_id integer DEFAULT 0, ids citext DEFAULT '', OUT message integer)
LANGUAGE plpgsql AS $$
DECLARE l integer[] := CASE WHEN coalesce(m_student_course_id, 0) > 0 THEN ARRAY[m_student_course_id]
  ELSE (SELECT coalesce(array_agg(trim(x)::integer), '{}') FROM unnest(string_to_array(ids::text, ',')) x WHERE trim(x) ~ '^[0-9]+$') END;
BEGIN
  IF EXISTS (SELECT 1 FROM SYTANIX_INVOICE_MST_T WHERE STUDENT_COURSE_ID = ANY (l)) THEN message := -2; RETURN; END IF;
  DELETE FROM COM_STU_COURSE_MST_T WHERE Student_Course_Id = ANY (l);
  message := 1;
END $$;

-- the student's course lines for the enrolment mail; Course_Complete 'Y' when passed, else 'N'
CREATE OR REPLACE FUNCTION com_student_v_get_sp(loc integer DEFAULT 0, student_mst_id integer DEFAULT 0)
RETURNS TABLE (student_course_id integer, course_mst_id integer, course_schedule_id integer, venue_name citext, course_complete text,
               course_name citext, start citext, student_id citext, birth text) LANGUAGE sql AS $$
  SELECT l.Student_Course_Id, l.Course_Mst_Id, coalesce(l.Course_Schedule_Id, 0), l.Venue_Name,
         CASE WHEN l.Course_Complete IN ('Y', 'P') THEN 'Y' ELSE 'N' END, c.Course_Name, d.Start_Date, s.Student_Id,
         to_char(s.Birth_Date, 'DD/MM/YYYY')
  FROM COM_STU_COURSE_MST_T l JOIN COM_STUDENT_MST_T s ON s.Student_Mst_Id = l.Student_Mst_Id
  JOIN COM_COURSE_MST_T c ON c.Course_Mst_Id = l.Course_Mst_Id
  LEFT JOIN COM_COURSE_SCHEDULE_MST_T d ON d.Course_Schedule_Id = l.Course_Schedule_Id
  WHERE l.Student_Mst_Id = $2 AND (coalesce($1, 0) = 0 OR coalesce(l.Location_Mst_Id, $1) = $1) ORDER BY l.Student_Course_Id $$;

-- ===== Course completion =====
CREATE OR REPLACE FUNCTION com_stu_schedule_cousrs_loc_get_sp(loc_id integer DEFAULT 0)
RETURNS TABLE (course_name citext, course_mst_id integer) LANGUAGE sql AS $$
  SELECT Course_Name, Course_Mst_Id FROM COM_COURSE_MST_T WHERE coalesce($1, 0) = 0 OR coalesce(Location_Mst_Id, $1) = $1 ORDER BY Course_Name $$;

-- lines of a location/course whose schedule lies between the dates; Course_Complete 'Y' when passed
CREATE OR REPLACE FUNCTION com_stu_course_complete_get_sp(m_course_mst_id integer DEFAULT 0, m_location_mst_id integer DEFAULT 0,
  startdate citext DEFAULT '', enddate citext DEFAULT '')
RETURNS TABLE (student_course_id integer, course_complete text, student_id citext, student_name citext, course_name citext,
               start_date citext, end_date citext, location_name citext) LANGUAGE sql AS $$
  SELECT l.Student_Course_Id, CASE WHEN l.Course_Complete IN ('Y', 'P') THEN 'Y' ELSE 'N' END, s.Student_Id,
         s.First_Name || ' ' || s.Last_Name, c.Course_Name, d.Start_Date, d.End_Date, lo.Location_Name
  FROM COM_STU_COURSE_MST_T l JOIN COM_STUDENT_MST_T s ON s.Student_Mst_Id = l.Student_Mst_Id
  JOIN COM_COURSE_MST_T c ON c.Course_Mst_Id = l.Course_Mst_Id
  LEFT JOIN COM_COURSE_SCHEDULE_MST_T d ON d.Course_Schedule_Id = l.Course_Schedule_Id
  LEFT JOIN COM_LOCATION_MST_T lo ON lo.Location_Mst_Id = l.Location_Mst_Id
  WHERE (coalesce($1, 0) = 0 OR l.Course_Mst_Id = $1) AND (coalesce($2, 0) = 0 OR l.Location_Mst_Id = $2)
    AND (stu_date($3) IS NULL OR stu_date(d.Start_Date) >= stu_date($3))
    AND (stu_date($4) IS NULL OR coalesce(stu_date(d.End_Date), stu_date(d.Start_Date)) <= stu_date($4))
  ORDER BY stu_date(d.Start_Date), s.Last_Name, l.Student_Course_Id $$;

-- 'Y' marks the line passed, 'N' open again
CREATE OR REPLACE FUNCTION com_stu_course_complete_up_sp(student_course_id integer DEFAULT NULL, course_complete citext DEFAULT NULL,
  OUT messege integer) LANGUAGE plpgsql AS $$
BEGIN
  UPDATE COM_STU_COURSE_MST_T l SET Course_Complete = CASE WHEN $2 = 'Y' THEN 'P' END,
    Completion_Date = CASE WHEN $2 = 'Y' THEN now() END, Record_Modified_Count = coalesce(l.Record_Modified_Count, 0) + 1
  WHERE l.Student_Course_Id = $1;
  messege := CASE WHEN FOUND THEN 1 ELSE -1 END;
END $$;

-- ===== Student status =====
CREATE OR REPLACE FUNCTION com_student_v_detail_get_sp(course_mst_id bigint DEFAULT 0, school_mst_id bigint DEFAULT 0,
  enr_dt_to citext DEFAULT NULL, enr_dt_from citext DEFAULT NULL, scedl_dt_from citext DEFAULT NULL, student_name citext DEFAULT '',
  stu_id citext DEFAULT '')
RETURNS TABLE (student_course_id integer, student_id citext, name citext, school_loc citext, course_name citext, diploma citext,
               start_date citext, end_date citext, enrolled_date text, active citext, course_complete citext, invoice_mst_id integer,
               invoice_type integer, diploma_cert citext, sch_id integer, record_modified_count integer, paid_amt numeric,
               total_amt numeric) LANGUAGE sql AS $$
  SELECT l.Student_Course_Id, s.Student_Id, s.First_Name || ' ' || s.Last_Name, coalesce(sc.SCHOOL_LOC, sc.SCHOOL_NAME), c.Course_Name,
         c.Diploma, d.Start_Date, d.End_Date, to_char(l.Enrolled_Date, 'DD/MM/YYYY'), coalesce(l.Active, 'Y'), l.Course_Complete,
         coalesce(i.INVOICE_MST_ID, 0), coalesce(i.INVOICE_TYPE, 0), c.Diploma_Cert, coalesce(l.Sch_Id, c.Sch_Mst_Id, 0),
         coalesce(l.Record_Modified_Count, 0), coalesce(l.Paid_Amt, 0), coalesce(l.Amount, 0)
  FROM COM_STU_COURSE_MST_T l JOIN COM_STUDENT_MST_T s ON s.Student_Mst_Id = l.Student_Mst_Id
  JOIN COM_COURSE_MST_T c ON c.Course_Mst_Id = l.Course_Mst_Id
  LEFT JOIN COM_COURSE_SCHEDULE_MST_T d ON d.Course_Schedule_Id = l.Course_Schedule_Id
  LEFT JOIN COM_SYTANIX_SCHOOL_MST_T sc ON sc.SCH_MST_ID = coalesce(l.Sch_Id, c.Sch_Mst_Id)
  LEFT JOIN LATERAL (SELECT v.INVOICE_MST_ID, v.INVOICE_TYPE FROM SYTANIX_INVOICE_MST_T v WHERE v.STUDENT_COURSE_ID = l.Student_Course_Id
                     ORDER BY v.INVOICE_MST_ID DESC LIMIT 1) i ON true
  WHERE (coalesce($1, 0) = 0 OR l.Course_Mst_Id = $1) AND (coalesce($2, 0) = 0 OR coalesce(l.Sch_Id, c.Sch_Mst_Id) = $2)
    AND (stu_date($3) IS NULL OR l.Enrolled_Date <= stu_date($3)) AND (stu_date($4) IS NULL OR l.Enrolled_Date >= stu_date($4))
    AND (stu_date($5) IS NULL OR stu_date(d.Start_Date) >= stu_date($5))
    AND (coalesce($6, '') = '' OR (s.First_Name || ' ' || s.Last_Name)::citext LIKE '%' || $6 || '%')
    AND (coalesce($7, '') = '' OR s.Student_Id LIKE '%' || $7 || '%')
  ORDER BY l.Student_Course_Id DESC $$;

CREATE OR REPLACE FUNCTION com_stud_export_get_sp(course_mst_id bigint DEFAULT 0, school_mst_id bigint DEFAULT 0,
  enr_dt_to citext DEFAULT NULL, enr_dt_from citext DEFAULT NULL, scedl_dt_from citext DEFAULT NULL, student_name citext DEFAULT '',
  stu_id citext DEFAULT '')
RETURNS TABLE (student_id citext, name citext, course_name citext, diploma citext, end_date citext) LANGUAGE sql AS $$
  SELECT student_id, name, course_name, diploma, end_date FROM com_student_v_detail_get_sp($1, $2, $3, $4, $5, $6, $7) $$;

CREATE OR REPLACE FUNCTION com_stu_course_paid_up_sp(m_student_course_id integer DEFAULT NULL, m_paid_amt numeric DEFAULT 0,
  m_course_complete citext DEFAULT NULL, m_record_modified_count integer DEFAULT 0, m_modified_by citext DEFAULT NULL,
  m_machine_name citext DEFAULT NULL, m_active citext DEFAULT NULL, OUT message integer) LANGUAGE plpgsql AS $$
BEGIN
  UPDATE COM_STU_COURSE_MST_T SET Paid_Amt = coalesce(m_paid_amt, 0),
    Course_Complete = nullif(m_course_complete::text, ''),
    Active = coalesce(nullif(m_active::text, ''), Active), Record_Modified_Count = m_record_modified_count,
    Modified_By = m_modified_by, Modified_On = now(), Machine_Name = m_machine_name
  WHERE Student_Course_Id = m_student_course_id;
  message := CASE WHEN FOUND THEN 1 ELSE -1 END;
END $$;

-- ===== Student login and the student's own page =====
-- user name = Student ID; password = birth date as dd/mm/yyyy or ddmmyyyy
CREATE OR REPLACE FUNCTION get_loginuser_details_client(user_name citext DEFAULT '', user_pwd citext DEFAULT '')
RETURNS TABLE (student_id citext, student_mst_id integer) LANGUAGE sql AS $$
  SELECT Student_Id, Student_Mst_Id FROM COM_STUDENT_MST_T
  WHERE Student_Id = trim($1)::citext AND trim($2) IN (to_char(Birth_Date, 'DD/MM/YYYY'), to_char(Birth_Date, 'DDMMYYYY')) $$;

CREATE OR REPLACE FUNCTION get_loginuser_details_client_with_name(user_fname citext DEFAULT '', user_lname citext DEFAULT '',
  user_pwd citext DEFAULT '')
RETURNS TABLE (student_id citext, student_mst_id integer) LANGUAGE sql AS $$
  SELECT Student_Id, Student_Mst_Id FROM COM_STUDENT_MST_T
  WHERE First_Name = trim($1)::citext AND Last_Name = trim($2)::citext AND trim($3) IN (to_char(Birth_Date, 'DD/MM/YYYY'), to_char(Birth_Date, 'DDMMYYYY'))
  ORDER BY Student_Mst_Id LIMIT 1 $$;

CREATE OR REPLACE FUNCTION com_student_mst_v_sp(stud_id integer DEFAULT 0)
RETURNS TABLE (first_name citext, last_name citext, student_id citext, dob text) LANGUAGE sql AS $$
  SELECT coalesce(First_Name, ''), coalesce(Last_Name, ''), Student_Id, coalesce(to_char(Birth_Date, 'DD/MM/YYYY'), '')
  FROM COM_STUDENT_MST_T WHERE Student_Mst_Id = $1 $$;

CREATE OR REPLACE FUNCTION com_stu_course_details_get_sp(m_student_mst_id integer DEFAULT 0)
RETURNS TABLE (student_course_id integer, course_complete citext, diploma_cert citext, invoice_mst_id integer, course_name citext,
               school_loc citext, start_date citext, end_date citext, venue_name citext, result text) LANGUAGE sql AS $$
  SELECT l.Student_Course_Id, l.Course_Complete, c.Diploma_Cert, coalesce((SELECT max(i.INVOICE_MST_ID) FROM SYTANIX_INVOICE_MST_T i
           WHERE i.STUDENT_COURSE_ID = l.Student_Course_Id), 0),
         c.Course_Name, coalesce(sc.SCHOOL_LOC, sc.SCHOOL_NAME), d.Start_Date, d.End_Date, coalesce(l.Venue_Name, d.Venue_Name),
         CASE l.Course_Complete WHEN 'P' THEN 'Passed' WHEN 'F' THEN 'Failed' ELSE '' END
  FROM COM_STU_COURSE_MST_T l JOIN COM_COURSE_MST_T c ON c.Course_Mst_Id = l.Course_Mst_Id
  LEFT JOIN COM_COURSE_SCHEDULE_MST_T d ON d.Course_Schedule_Id = l.Course_Schedule_Id
  LEFT JOIN COM_SYTANIX_SCHOOL_MST_T sc ON sc.SCH_MST_ID = coalesce(l.Sch_Id, c.Sch_Mst_Id)
  WHERE l.Student_Mst_Id = $1 ORDER BY l.Student_Course_Id $$;

-- ===== Seed: one student with one passed course line =====
INSERT INTO COM_STUDENT_MST_T (Student_Mst_Id, Location_Mst_Id, Student_Id, Prefix_Name, First_Name, Last_Name, Sex, Birth_Date, Company_Name,
  Profession, Address1, City, Country, Telephone1, Email, Diploma_Name_1, Entered_By)
VALUES (1, 1, '10001', 'Mr', 'Jan', 'Peeters', 'M', '1985-03-14', 'Diamant NV', 'Grader', 'Hoveniersstraat 2', 'Antwerpen', 1,
  '32-3-2345678', 'jan.peeters@example.com', 'Jan Peeters', 'admin') ON CONFLICT DO NOTHING;
INSERT INTO COM_STU_COURSE_MST_T (Student_Mst_Id, Course_Mst_Id, Course_Schedule_Id, Sch_Id, Location_Mst_Id, Course_Complete, Amount,
  Course_Amt, Vat_Value, Paid_Amt, Pay_Type, Currency_Id, Enrolled_Date, Discount, Disc_Type, Venue_Name, Record_Modified_Count, Entered_By)
SELECT s.Student_Mst_Id, c.Course_Mst_Id, (SELECT min(d.Course_Schedule_Id) FROM COM_COURSE_SCHEDULE_MST_T d WHERE d.Course_Mst_Id = c.Course_Mst_Id),
  c.Sch_Mst_Id, 1, 'P', round(coalesce(c.Amount, 0) * (1 + CASE WHEN c.Vat_Flag = 'Y' THEN coalesce(c.Vat_Value, 0) / 100 ELSE 0 END), 2),
  coalesce(c.Amount, 0), CASE WHEN c.Vat_Flag = 'Y' THEN coalesce(c.Vat_Value, 0) ELSE 0 END, 0, 1, c.Currency_Id, '2024-01-15', 0, 1, NULL, 1, 'admin'
FROM COM_STUDENT_MST_T s, COM_COURSE_MST_T c WHERE s.Student_Mst_Id = 1 AND c.Course_Mst_Id = 1
  AND NOT EXISTS (SELECT 1 FROM COM_STU_COURSE_MST_T WHERE Student_Mst_Id = 1);
SELECT setval(pg_get_serial_sequence('com_student_mst_t', 'student_mst_id'), (SELECT max(Student_Mst_Id) FROM COM_STUDENT_MST_T));
INSERT INTO COM_MISC_NUMBER_TYPE_MST_T (Location_Mst_Id, Misc_Number_Type, Issue_Authority, Prefix, Entered_By)
SELECT 1, v.t, v.a, v.p, 'admin' FROM (VALUES ('VAT Number', 'Tax office', 'Y'), ('Passport', 'Government', 'N')) v(t, a, p)
WHERE NOT EXISTS (SELECT 1 FROM COM_MISC_NUMBER_TYPE_MST_T WHERE Misc_Number_Type = v.t);
INSERT INTO CTL_MISC_NO_TYPE_TO_SCR_MST_T (Misc_Number_Type_Id, Screen_Id, Location_Mst_Id, Screen_Misc_No_Type_Status, Screen_Mics_Exp_Status)
SELECT t.Misc_Number_Type_Id, 2100, 1, 'N', CASE WHEN t.Prefix = 'Y' THEN 'N' ELSE 'Y' END FROM COM_MISC_NUMBER_TYPE_MST_T t
WHERE t.Misc_Number_Type IN ('VAT Number', 'Passport')
  AND NOT EXISTS (SELECT 1 FROM CTL_MISC_NO_TYPE_TO_SCR_MST_T l WHERE l.Misc_Number_Type_Id = t.Misc_Number_Type_Id AND l.Screen_Id = 2100);
