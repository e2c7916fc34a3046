SET check_function_bodies = off;
-- Courses, course schedules, schools and their banks; country and currency lookups; seed schools, courses, schedules.

-- ===== Lookups =====
CREATE OR REPLACE FUNCTION com_country_mst_get_sp(country_name citext DEFAULT '', OUT rs refcursor) LANGUAGE plpgsql AS $$
BEGIN
  OPEN rs FOR SELECT c.Country_Name, c.Country_Id FROM COM_COUNTRY_MST_T c
    WHERE coalesce($1, '') = '' OR c.Country_Name LIKE $1 || '%' ORDER BY c.Country_Name;
END $$;

CREATE OR REPLACE FUNCTION com_country_code_get_sp(countryid integer DEFAULT 0)
RETURNS TABLE (phone_code citext, vat_prefix citext) LANGUAGE sql AS $$
  SELECT Phone_Code, Vat_Prefix FROM COM_COUNTRY_MST_T WHERE Country_Id = $1 $$;

CREATE OR REPLACE FUNCTION stp_fetch_currency() RETURNS TABLE (currency_symbol citext, currency_id integer) LANGUAGE sql AS $$
  SELECT Currency_Symbol, Currency_Id FROM COM_CURRENCY_MST_T ORDER BY Currency_Id $$;

-- ===== Schools =====
CREATE OR REPLACE FUNCTION com_school_mst_search(country_id integer DEFAULT 0, name citext DEFAULT '')
RETURNS TABLE (sch_mst_id integer, school_loc citext, school_name citext, telephone1 citext, contact_person citext, email citext)
LANGUAGE sql AS $$
  SELECT s.SCH_MST_ID, s.SCHOOL_LOC, s.SCHOOL_NAME, s.TELEPHONE1,
    concat_ws('<Br/>', nullif(trim(concat_ws(' ', s.CONTACT_FIRST_NAME1, s.CONTACT_LAST_NAME1)), ''),
                       nullif(trim(concat_ws(' ', s.CONTACT_FIRST_NAME2, s.CONTACT_LAST_NAME2)), ''),
                       nullif(trim(concat_ws(' ', s.CONTACT_FIRST_NAME3, s.CONTACT_LAST_NAME3)), ''))::citext,
    s.EMAIL
  FROM COM_SYTANIX_SCHOOL_MST_T s
  WHERE (coalesce($1, 0) = 0 OR s.COUNTRY_ID = $1) AND (coalesce($2, '') = '' OR s.SCHOOL_LOC LIKE '%' || $2 || '%')
  ORDER BY s.SCH_MST_ID $$;

CREATE OR REPLACE FUNCTION com_school_mst_get_sp(school_id integer DEFAULT 0)
RETURNS TABLE (school_name citext, school_loc citext, contact_first_name1 citext, contact_first_name2 citext, contact_first_name3 citext,
  contact_last_name1 citext, contact_last_name2 citext, contact_last_name3 citext, vat citext, address1 citext, address2 citext,
  address3 citext, zip_code citext, city citext, state citext, country_id integer, telephone1 citext, telephone2 citext, fax citext,
  mobile citext, email citext, inv_school integer, inv_prefix citext, instructor_flag citext, discount_flag citext, record_modified_count integer)
LANGUAGE sql AS $$
  SELECT s.SCHOOL_NAME, s.SCHOOL_LOC, s.CONTACT_FIRST_NAME1, s.CONTACT_FIRST_NAME2, s.CONTACT_FIRST_NAME3,
    s.CONTACT_LAST_NAME1, s.CONTACT_LAST_NAME2, s.CONTACT_LAST_NAME3, s.VAT, s.ADDRESS1, s.ADDRESS2, s.ADDRESS3, s.ZIP_CODE,
    s.CITY, s.STATE, s.COUNTRY_ID, s.TELEPHONE1, s.TELEPHONE2, s.FAX, s.MOBILE, s.EMAIL, coalesce(nullif(s.INV_SCHOOL, 0), s.SCH_MST_ID),
    s.INV_PREFIX, s.INSTRUCTOR_FLAG, s.DISCOUNT_FLAG, coalesce(s.Record_Modified_Count, 0)
  FROM COM_SYTANIX_SCHOOL_MST_T s WHERE s.SCH_MST_ID = $1 $$;

-- insert (m_school_mst_id = 0) or update; message: school id, -2 duplicate location, 0 missing name/location
CREATE OR REPLACE FUNCTION school_save(m_school_mst_id integer, m_school_name citext, m_school_loc citext,
  m_contact_first_name1 citext, m_contact_last_name1 citext, m_contact_first_name2 citext, m_contact_last_name2 citext,
  m_contact_first_name3 citext, m_contact_last_name3 citext, m_vat citext, m_address1 citext, m_address2 citext, m_address3 citext,
  m_zip_code citext, m_city citext, m_state citext, m_country_id integer, m_telephone1 citext, m_telephone2 citext, m_fax citext,
  m_mobile citext, m_email citext, m_inv_sch integer, m_inv_pre citext, m_instr citext, m_disc citext, m_record_modified_count integer,
  m_entered_by citext, m_modified_by citext, m_machine_name citext) RETURNS integer LANGUAGE plpgsql AS $$
DECLARE id integer := coalesce(m_school_mst_id, 0);
BEGIN
  IF trim(coalesce(m_school_name, '')) = '' OR trim(coalesce(m_school_loc, '')) = '' THEN RETURN 0; END IF;
  IF EXISTS (SELECT 1 FROM COM_SYTANIX_SCHOOL_MST_T s WHERE s.SCHOOL_LOC = trim(m_school_loc) AND s.SCH_MST_ID <> id) THEN RETURN -2; END IF;
  IF id = 0 THEN
    INSERT INTO COM_SYTANIX_SCHOOL_MST_T (SCHOOL_NAME, Location_Mst_Id, Entered_By, Entered_On) VALUES (trim(m_school_name), 1, m_entered_by, now())
      RETURNING SCH_MST_ID INTO id;
  END IF;
  UPDATE COM_SYTANIX_SCHOOL_MST_T SET SCHOOL_NAME = trim(m_school_name), SCHOOL_LOC = trim(m_school_loc),
    CONTACT_FIRST_NAME1 = m_contact_first_name1, CONTACT_LAST_NAME1 = m_contact_last_name1,
    CONTACT_FIRST_NAME2 = m_contact_first_name2, CONTACT_LAST_NAME2 = m_contact_last_name2,
    CONTACT_FIRST_NAME3 = m_contact_first_name3, CONTACT_LAST_NAME3 = m_contact_last_name3, VAT = trim(m_vat),
    ADDRESS1 = m_address1, ADDRESS2 = m_address2, ADDRESS3 = m_address3, ZIP_CODE = m_zip_code, CITY = m_city, STATE = m_state,
    COUNTRY_ID = nullif(m_country_id, 0), TELEPHONE1 = m_telephone1, TELEPHONE2 = m_telephone2, FAX = m_fax, MOBILE = m_mobile,
    EMAIL = m_email, INV_SCHOOL = coalesce(nullif(m_inv_sch, 0), id), INV_PREFIX = m_inv_pre,
    INSTRUCTOR_FLAG = coalesce(m_instr, 'N'), DISCOUNT_FLAG = coalesce(m_disc, 'N'), Record_Modified_Count = coalesce(m_record_modified_count, 0),
    Modified_By = m_modified_by, Modified_On = now(), Machine_Name = m_machine_name
  WHERE SCH_MST_ID = id;
  IF NOT FOUND THEN RETURN 0; END IF;
  RETURN id;
END $$;

CREATE OR REPLACE FUNCTION com_sytanix_school_mst_ins_sp(m_school_mst_id integer DEFAULT 0, m_school_name citext DEFAULT NULL, m_school_loc citext DEFAULT NULL,
  m_contact_first_name1 citext DEFAULT NULL, m_contact_last_name1 citext DEFAULT NULL, m_contact_first_name2 citext DEFAULT NULL, m_contact_last_name2 citext DEFAULT NULL,
  m_contact_first_name3 citext DEFAULT NULL, m_contact_last_name3 citext DEFAULT NULL, m_vat citext DEFAULT NULL, m_address1 citext DEFAULT NULL,
  m_address2 citext DEFAULT NULL, m_address3 citext DEFAULT NULL, m_zip_code citext DEFAULT NULL, m_city citext DEFAULT NULL, m_state citext DEFAULT NULL,
  m_country_id integer DEFAULT NULL, m_telephone1 citext DEFAULT NULL, m_telephone2 citext DEFAULT NULL, m_fax citext DEFAULT NULL, m_mobile citext DEFAULT NULL,
  m_email citext DEFAULT NULL, m_inv_sch integer DEFAULT 0, m_inv_pre citext DEFAULT NULL, m_instr citext DEFAULT 'N', m_disc citext DEFAULT 'N',
  m_record_modified_count integer DEFAULT 0, m_entered_by citext DEFAULT NULL, m_modified_by citext DEFAULT NULL, m_machine_name citext DEFAULT NULL,
  OUT message integer) LANGUAGE sql AS $$
  SELECT school_save(0, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12, $13, $14, $15, $16, $17, $18, $19, $20, $21, $22, $23, $24, $25, $26, $27, $28, $29, $30) $$;

CREATE OR REPLACE FUNCTION com_sytanix_school_mst_up_sp(m_school_mst_id integer DEFAULT 0, m_school_name citext DEFAULT NULL, m_school_loc citext DEFAULT NULL,
  m_contact_first_name1 citext DEFAULT NULL, m_contact_last_name1 citext DEFAULT NULL, m_contact_first_name2 citext DEFAULT NULL, m_contact_last_name2 citext DEFAULT NULL,
  m_contact_first_name3 citext DEFAULT NULL, m_contact_last_name3 citext DEFAULT NULL, m_vat citext DEFAULT NULL, m_address1 citext DEFAULT NULL,
  m_address2 citext DEFAULT NULL, m_address3 citext DEFAULT NULL, m_zip_code citext DEFAULT NULL, m_city citext DEFAULT NULL, m_state citext DEFAULT NULL,
  m_country_id integer DEFAULT NULL, m_telephone1 citext DEFAULT NULL, m_telephone2 citext DEFAULT NULL, m_fax citext DEFAULT NULL, m_mobile citext DEFAULT NULL,
  m_email citext DEFAULT NULL, m_inv_sch integer DEFAULT 0, m_inv_pre citext DEFAULT NULL, m_instr citext DEFAULT 'N', m_disc citext DEFAULT 'N',
  m_record_modified_count integer DEFAULT 0, m_entered_by citext DEFAULT NULL, m_modified_by citext DEFAULT NULL, m_machine_name citext DEFAULT NULL,
  OUT message integer) LANGUAGE sql AS $$
  SELECT CASE WHEN coalesce($1, 0) = 0 THEN 0 ELSE
    school_save($1, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12, $13, $14, $15, $16, $17, $18, $19, $20, $21, $22, $23, $24, $25, $26, $27, $28, $29, $30) END $$;

-- message: 1 deleted, -2 the school has courses, schedules, course lines or invoices, or invoices other schools
CREATE OR REPLACE FUNCTION com_school_mst_del_sp(m_sch_mst_id integer DEFAULT 0, OUT message integer) LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM COM_COURSE_MST_T WHERE Sch_Mst_Id = m_sch_mst_id)
     OR EXISTS (SELECT 1 FROM COM_COURSE_SCHEDULE_MST_T WHERE Sch_ID = m_sch_mst_id)
     OR EXISTS (SELECT 1 FROM COM_STU_COURSE_MST_T WHERE Sch_Id = m_sch_mst_id)
     OR EXISTS (SELECT 1 FROM SYTANIX_INVOICE_MST_T WHERE SCHOOL_MST_ID = m_sch_mst_id)
     OR EXISTS (SELECT 1 FROM COM_SYTANIX_SCHOOL_MST_T WHERE INV_SCHOOL = m_sch_mst_id AND SCH_MST_ID <> m_sch_mst_id) THEN
    message := -2; RETURN;
  END IF;
  DELETE FROM COM_COMPANY_BANK_MST_T WHERE SCH_MST_ID = m_sch_mst_id;
  DELETE FROM SEC_USER_TO_SCHOOL_MST_T WHERE Sch_Mst_Id = m_sch_mst_id;
  DELETE FROM COM_SYTANIX_SCHOOL_MST_T WHERE SCH_MST_ID = m_sch_mst_id;
  message := CASE WHEN FOUND THEN 1 ELSE 0 END;
END $$;

-- ===== School banks (BANK_NO 1 and 2) =====
CREATE OR REPLACE FUNCTION com_company_bank_mst_get_sp(m_company_mst_id integer DEFAULT 0, m_location_mst_id integer DEFAULT 0)
RETURNS TABLE (sch_bank_id integer, bank_name citext, bank_address1 citext, bank_address2 citext, bank_address3 citext, bank_pincode citext,
  bank_city citext, account1 citext, account2 citext, swift citext, iban citext) LANGUAGE sql AS $$
  SELECT b.SCH_BANK_ID, b.BANK_NAME, b.BANK_ADDRESS1, b.BANK_ADDRESS2, b.BANK_ADDRESS3, b.BANK_PINCODE, b.BANK_CITY, b.ACCOUNT1, b.ACCOUNT2, b.SWIFT, b.IBAN
  FROM COM_COMPANY_BANK_MST_T b WHERE b.SCH_MST_ID = $1 AND (coalesce($2, 0) = 0 OR b.LOCATION_MST_ID = $2)
  ORDER BY b.BANK_NO, b.SCH_BANK_ID $$;

-- insert (m_sch_bank_id 0) or update one bank slot; returns the bank row id, -1 when the row or school is missing
CREATE OR REPLACE FUNCTION bank_save(m_sch_bank_id integer, m_bank_no integer, m_sch_mst_id integer, m_location_mst_id integer, m_name citext,
  m_a1 citext, m_a2 citext, m_a3 citext, m_pin citext, m_city citext, m_acc1 citext, m_acc2 citext, m_swift citext, m_iban citext)
RETURNS integer LANGUAGE plpgsql AS $$
DECLARE id integer := coalesce(m_sch_bank_id, 0);
BEGIN
  IF NOT EXISTS (SELECT 1 FROM COM_SYTANIX_SCHOOL_MST_T WHERE SCH_MST_ID = m_sch_mst_id) THEN RETURN -1; END IF;
  IF id = 0 THEN
    INSERT INTO COM_COMPANY_BANK_MST_T (SCH_MST_ID, BANK_NO) VALUES (m_sch_mst_id, m_bank_no) RETURNING SCH_BANK_ID INTO id;
  END IF;
  UPDATE COM_COMPANY_BANK_MST_T SET SCH_MST_ID = m_sch_mst_id, LOCATION_MST_ID = m_location_mst_id, BANK_NAME = m_name,
    BANK_ADDRESS1 = m_a1, BANK_ADDRESS2 = m_a2, BANK_ADDRESS3 = m_a3, BANK_PINCODE = m_pin, BANK_CITY = m_city,
    ACCOUNT1 = m_acc1, ACCOUNT2 = m_acc2, SWIFT = m_swift, IBAN = m_iban
  WHERE SCH_BANK_ID = id;
  RETURN CASE WHEN FOUND THEN id ELSE -1 END;
END $$;

CREATE OR REPLACE FUNCTION com_company_bank_mst_ins_sp(m_sch_mst_id integer DEFAULT NULL, m_location_mst_id integer DEFAULT NULL,
  m_bank_name citext DEFAULT NULL, m_bank_address1 citext DEFAULT NULL, m_bank_address2 citext DEFAULT NULL, m_bank_address3 citext DEFAULT NULL,
  m_bank_pincode citext DEFAULT NULL, m_bank_city citext DEFAULT NULL, m_account1 citext DEFAULT NULL, m_account2 citext DEFAULT NULL,
  m_swift citext DEFAULT NULL, m_iban citext DEFAULT NULL, OUT message integer) LANGUAGE sql AS $$
  SELECT bank_save(0, 1, $1, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12) $$;

CREATE OR REPLACE FUNCTION com_company_bank_mst_up_sp(m_sch_bank_id integer DEFAULT NULL, m_sch_mst_id integer DEFAULT NULL, m_location_mst_id integer DEFAULT NULL,
  m_bank_name citext DEFAULT NULL, m_bank_address1 citext DEFAULT NULL, m_bank_address2 citext DEFAULT NULL, m_bank_address3 citext DEFAULT NULL,
  m_bank_pincode citext DEFAULT NULL, m_bank_city citext DEFAULT NULL, m_account1 citext DEFAULT NULL, m_account2 citext DEFAULT NULL,
  m_swift citext DEFAULT NULL, m_iban citext DEFAULT NULL, OUT message integer) LANGUAGE sql AS $$
  SELECT CASE WHEN coalesce($1, 0) = 0 THEN -1 ELSE bank_save($1, 1, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12, $13) END $$;

CREATE OR REPLACE FUNCTION com_company_bank2_mst_ins_sp(m_sch_mst_id integer DEFAULT NULL, m_location_mst_id integer DEFAULT NULL,
  m_bank2_name citext DEFAULT NULL, m_bank2_address1 citext DEFAULT NULL, m_bank2_address2 citext DEFAULT NULL, m_bank2_address3 citext DEFAULT NULL,
  m_bank2_pincode citext DEFAULT NULL, m_bank2_city citext DEFAULT NULL, m_2account1 citext DEFAULT NULL, m_2account2 citext DEFAULT NULL,
  m_2swift citext DEFAULT NULL, m_2iban citext DEFAULT NULL, OUT message integer) LANGUAGE sql AS $$
  SELECT bank_save(0, 2, $1, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12) $$;

CREATE OR REPLACE FUNCTION com_company_bank2_mst_up_sp(m_sch_bank_id integer DEFAULT NULL, m_sch_mst_id integer DEFAULT NULL, m_location_mst_id integer DEFAULT NULL,
  m_bank2_name citext DEFAULT NULL, m_bank2_address1 citext DEFAULT NULL, m_bank2_address2 citext DEFAULT NULL, m_bank2_address3 citext DEFAULT NULL,
  m_bank2_pincode citext DEFAULT NULL, m_bank2_city citext DEFAULT NULL, m_2account1 citext DEFAULT NULL, m_2account2 citext DEFAULT NULL,
  m_2swift citext DEFAULT NULL, m_2iban citext DEFAULT NULL, OUT message integer) LANGUAGE sql AS $$
  SELECT CASE WHEN coalesce($1, 0) = 0 THEN -1 ELSE bank_save($1, 2, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12, $13) END $$;

-- ===== Courses =====
CREATE OR REPLACE FUNCTION com_course_mst_get_all_sp(locationid bigint DEFAULT 0, courseid bigint DEFAULT 0, sch_id bigint DEFAULT 0)
RETURNS TABLE (course_mst_id integer, location_mst_id integer, course_name citext, diploma citext, amount numeric, currency_symbol citext,
  vat numeric, vat_flag citext, schedule_flag citext, diploma_cert citext, sch_mst_id integer, school_loc citext,
  city citext, contact citext, venue citext, state citext, country_id integer) LANGUAGE sql AS $$
  SELECT c.Course_Mst_Id, c.Location_Mst_Id, c.Course_Name, c.Diploma, c.Amount, cu.Currency_Symbol, c.Vat_Value, c.Vat_Flag,
    c.Schedule_Flag, c.Diploma_Cert, c.Sch_Mst_Id, s.SCHOOL_LOC, s.CITY,
    nullif(trim(concat_ws(' ', s.CONTACT_FIRST_NAME1, s.CONTACT_LAST_NAME1)), '')::citext,
    nullif(concat_ws(', ', s.ADDRESS1, s.ADDRESS2, s.ADDRESS3), '')::citext, s.STATE, s.COUNTRY_ID
  FROM COM_COURSE_MST_T c LEFT JOIN COM_SYTANIX_SCHOOL_MST_T s ON s.SCH_MST_ID = c.Sch_Mst_Id
    LEFT JOIN COM_CURRENCY_MST_T cu ON cu.Currency_Id = c.Currency_Id
  WHERE (coalesce($1, 0) = 0 OR c.Location_Mst_Id = $1) AND (coalesce($2, 0) = 0 OR c.Course_Mst_Id = $2)
    AND (coalesce($3, 0) = 0 OR c.Sch_Mst_Id = $3)
  ORDER BY c.Course_Name $$;

CREATE OR REPLACE FUNCTION com_course_mst_get_sp(courseid integer DEFAULT 0, locationid integer DEFAULT 0)
RETURNS TABLE (sch_id integer, currency integer, course_name citext, diploma citext, record_modified_count integer, amount numeric,
  vat numeric, vat_flag citext, diploma_cert citext, schedule_flag citext) LANGUAGE sql AS $$
  SELECT c.Sch_Mst_Id, c.Currency_Id, c.Course_Name, c.Diploma, coalesce(c.Record_Modified_Count, 0), c.Amount, c.Vat_Value,
    c.Vat_Flag, c.Diploma_Cert, c.Schedule_Flag
  FROM COM_COURSE_MST_T c WHERE c.Course_Mst_Id = $1 AND (coalesce($2, 0) = 0 OR c.Location_Mst_Id = $2) $$;

-- insert (m_course_mst_id 0) or update; message: course id, -2 duplicate name in the school, 0 no name / no row
CREATE OR REPLACE FUNCTION course_save(m_course_mst_id integer, m_location_mst_id integer, m_sch_mst_id integer, m_course_name citext,
  m_diploma citext, m_amount numeric, m_currency_id integer, m_vat_value numeric, m_vat_flag citext, m_schd_flag citext, m_dip_cer citext,
  m_record_modified_count integer, m_entered_by citext, m_modified_by citext, m_machine_name citext) RETURNS integer LANGUAGE plpgsql AS $$
DECLARE id integer := coalesce(m_course_mst_id, 0);
BEGIN
  IF trim(coalesce(m_course_name, '')) = '' THEN RETURN 0; END IF;
  IF EXISTS (SELECT 1 FROM COM_COURSE_MST_T c WHERE c.Course_Name = trim(m_course_name) AND c.Sch_Mst_Id IS NOT DISTINCT FROM nullif(m_sch_mst_id, 0)
             AND c.Course_Mst_Id <> id) THEN RETURN -2; END IF;
  IF id = 0 THEN
    INSERT INTO COM_COURSE_MST_T (Course_Name, Entered_By, Entered_On) VALUES (trim(m_course_name), m_entered_by, now()) RETURNING Course_Mst_Id INTO id;
  END IF;
  UPDATE COM_COURSE_MST_T SET Location_Mst_Id = m_location_mst_id, Sch_Mst_Id = nullif(m_sch_mst_id, 0), Course_Name = trim(m_course_name),
    Diploma = m_diploma, Amount = m_amount, Currency_Id = nullif(m_currency_id, 0), Vat_Value = m_vat_value,
    Vat_Flag = coalesce(m_vat_flag, 'N'), Schedule_Flag = coalesce(m_schd_flag, 'Y'), Diploma_Cert = coalesce(m_dip_cer, 'C'),
    Record_Modified_Count = coalesce(m_record_modified_count, 0), Modified_By = m_modified_by, Modified_On = now(), Machine_Name = m_machine_name
  WHERE Course_Mst_Id = id;
  RETURN CASE WHEN FOUND THEN id ELSE 0 END;
END $$;

CREATE OR REPLACE FUNCTION com_course_mst_ins_sp(m_location_mst_id integer DEFAULT NULL, m_sch_mst_id integer DEFAULT NULL, m_course_name citext DEFAULT NULL,
  m_diploma citext DEFAULT NULL, m_amount numeric DEFAULT NULL, m_currency_id integer DEFAULT NULL, m_vat_value numeric DEFAULT NULL,
  m_vat_flag citext DEFAULT 'N', m_schd_flag citext DEFAULT 'Y', m_dip_cer citext DEFAULT 'C', m_record_modified_count integer DEFAULT 0,
  m_entered_by citext DEFAULT NULL, m_modified_by citext DEFAULT NULL, m_machine_name citext DEFAULT NULL, OUT message integer) LANGUAGE sql AS $$
  SELECT course_save(0, $1, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12, $13, $14) $$;

CREATE OR REPLACE FUNCTION com_course_mst_up_sp(m_course_mst_id integer DEFAULT 0, m_location_mst_id integer DEFAULT NULL, m_sch_mst_id integer DEFAULT NULL,
  m_amount numeric DEFAULT NULL, m_currency_id integer DEFAULT NULL, m_vat_value numeric DEFAULT NULL, m_vat_flag citext DEFAULT 'N',
  m_schd_flag citext DEFAULT 'Y', m_dip_cer citext DEFAULT 'C', m_course_name citext DEFAULT NULL, m_diploma citext DEFAULT NULL,
  m_record_modified_count integer DEFAULT 0, m_modified_by citext DEFAULT NULL, m_machine_name citext DEFAULT NULL, m_entered_by citext DEFAULT NULL,
  OUT message integer) LANGUAGE sql AS $$
  SELECT CASE WHEN coalesce($1, 0) = 0 THEN 0 ELSE course_save($1, $2, $3, $10, $11, $4, $5, $6, $7, $8, $9, $12, $15, $13, $14) END $$;

-- message: 1 deleted, 0 no such course, -1 the course has schedules or student course lines
CREATE OR REPLACE FUNCTION com_course_mst_del_sp(m_course_mst_id integer DEFAULT 0, m_location_mst_id integer DEFAULT 0, OUT message integer) LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM COM_COURSE_SCHEDULE_MST_T WHERE Course_Mst_Id = m_course_mst_id)
     OR EXISTS (SELECT 1 FROM COM_STU_COURSE_MST_T WHERE Course_Mst_Id = m_course_mst_id) THEN
    message := -1; RETURN;
  END IF;
  DELETE FROM COM_COURSE_MST_T WHERE Course_Mst_Id = m_course_mst_id;
  message := CASE WHEN FOUND THEN 1 ELSE 0 END;
END $$;

-- ===== Course schedules (Start_Date / End_Date kept as 'dd/mm/yyyy' text) =====
CREATE OR REPLACE FUNCTION sch_date(d citext) RETURNS date LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN trim(coalesce(d, '')) = '' THEN NULL ELSE to_date(trim(d), 'DD/MM/YYYY') END $$;

CREATE OR REPLACE FUNCTION get_course_schedule(course_schedule_id integer DEFAULT 0, location_id bigint DEFAULT 0, course_mst_id integer DEFAULT 0,
  start_date citext DEFAULT '', end_date citext DEFAULT '', city_id citext DEFAULT '', OUT rs refcursor) LANGUAGE plpgsql AS $$
BEGIN
  OPEN rs FOR SELECT b.Sch_ID AS sch_id, a.Course_Name, b.Course_Mst_Id, b.Start_Date, b.End_Date, b.Duration,
    nullif(b.Venue_Name, '') AS venue_name, nullif(b.Venue_Address, '') AS venue_address, b.Hours,
    nullif(b.Venue_City, '') AS venue_city_name, nullif(b.Venue_State, '') AS venue_state, nullif(b.Venue_Country, 0) AS venue_country,
    nullif(b.Contact_Person, '') AS contact_person, coalesce(b.Vat_Value, a.Vat_Value) AS vat_value, coalesce(b.Amount, a.Amount) AS amount,
    coalesce(b.Currency_Id, a.Currency_Id) AS currency_id, coalesce(b.Vat_Flag, a.Vat_Flag, 'N') AS vat_flag,
    coalesce(b.Record_Modified_Count, 0) AS record_modified_count
  FROM COM_COURSE_SCHEDULE_MST_T b JOIN COM_COURSE_MST_T a ON a.Course_Mst_Id = b.Course_Mst_Id
  WHERE (coalesce($1, 0) = 0 OR b.Course_Schedule_Id = $1) AND (coalesce($2, 0) = 0 OR b.Location_Mst_Id = $2)
    AND (coalesce($3, 0) = 0 OR b.Course_Mst_Id = $3) AND (coalesce($4, '') = '' OR sch_date(b.Start_Date) = sch_date($4))
    AND (coalesce($5, '') = '' OR sch_date(b.End_Date) = sch_date($5)) AND (coalesce($6, '') = '' OR b.Venue_City = $6)
  ORDER BY sch_date(b.Start_Date);
END $$;

CREATE OR REPLACE FUNCTION course_schedule_search(stdate citext, enddate citext, city citext, courseid integer, school_id integer)
RETURNS TABLE (course_schedule_id integer, course_name citext, h_f_day citext, school_name citext, start_date citext, end_date citext,
  hour1 citext, hour2 citext, record_modified_count integer, duration citext, school_loc citext) LANGUAGE sql AS $$
  SELECT b.Course_Schedule_Id, a.Course_Name, b.H_F_Day, s.SCHOOL_NAME, b.Start_Date, b.End_Date,
    split_part(b.Hours, '-', 1)::citext, CASE WHEN strpos(b.Hours, '-') > 0 THEN substr(b.Hours, strpos(b.Hours, '-') + 1) ELSE b.Hours END::citext,
    coalesce(b.Record_Modified_Count, 0), b.Duration, s.SCHOOL_LOC
  FROM COM_COURSE_MST_T a JOIN COM_COURSE_SCHEDULE_MST_T b ON b.Course_Mst_Id = a.Course_Mst_Id AND b.Location_Mst_Id = a.Location_Mst_Id
    LEFT JOIN COM_SYTANIX_SCHOOL_MST_T s ON s.SCH_MST_ID = b.Sch_ID
  WHERE (coalesce($5, 0) = 0 OR b.Sch_ID = $5) AND (coalesce($4, 0) = 0 OR b.Course_Mst_Id = $4)
    AND (coalesce($1, '') = '' OR sch_date(b.Start_Date) = sch_date($1)) AND (coalesce($2, '') = '' OR sch_date(b.End_Date) = sch_date($2))
    AND (coalesce($3, '') = '' OR b.Venue_City = $3)
  ORDER BY a.Course_Name, sch_date(b.Start_Date) $$;

CREATE OR REPLACE FUNCTION com_course_schedule_search_sp(stdate citext DEFAULT '', enddate citext DEFAULT '', city citext DEFAULT '',
  courseid integer DEFAULT 0, school_id integer DEFAULT 0, OUT sqlquery citext, OUT rs refcursor) LANGUAGE plpgsql AS $$
BEGIN
  sqlquery := '';
  OPEN rs FOR SELECT * FROM course_schedule_search($1, $2, $3, $4, $5);
END $$;

CREATE OR REPLACE FUNCTION com_course_schedule_search_sp1(stdate citext DEFAULT '', enddate citext DEFAULT '', city citext DEFAULT '',
  courseid integer DEFAULT 0, school_id integer DEFAULT 0, OUT sqlquery citext, OUT rs refcursor) LANGUAGE plpgsql AS $$
BEGIN
  sqlquery := '';
  OPEN rs FOR SELECT * FROM course_schedule_search($1, $2, $3, $4, $5);
END $$;

-- insert (m_course_schedule_id 0) or update one schedule line; message: line id, 0 no such line; a bad date raises
CREATE OR REPLACE FUNCTION schedule_save(m_course_schedule_id integer, m_location_mst_id integer, m_course_mst_id integer, m_sch_id integer,
  m_start_date citext, m_end_date citext, m_duration citext, m_hours citext, m_venue_name citext, m_venue_address citext, m_venue_city citext,
  m_venue_state citext, m_venue_country integer, m_contact_person citext, m_record_modified_count integer, m_entered_by citext,
  m_modified_by citext, m_machine_name citext, m_h_f citext, m_amount numeric, m_currency_id integer, m_vat_value numeric, m_vat_flag citext)
RETURNS integer LANGUAGE plpgsql AS $$
DECLARE id integer := coalesce(m_course_schedule_id, 0);
BEGIN
  IF id = 0 THEN
    INSERT INTO COM_COURSE_SCHEDULE_MST_T (Course_Mst_Id, Entered_By, Entered_On) VALUES (m_course_mst_id, m_entered_by, now())
      RETURNING Course_Schedule_Id INTO id;
  END IF;
  UPDATE COM_COURSE_SCHEDULE_MST_T SET Location_Mst_Id = m_location_mst_id, Course_Mst_Id = m_course_mst_id, Sch_ID = nullif(m_sch_id, 0),
    Start_Date = to_char(sch_date(m_start_date), 'DD/MM/YYYY'), End_Date = to_char(sch_date(m_end_date), 'DD/MM/YYYY'),
    Duration = m_duration, Hours = m_hours, H_F_Day = coalesce(m_h_f, H_F_Day, 'F'),
    Venue_Name = m_venue_name, Venue_Address = m_venue_address, Venue_City = m_venue_city, Venue_State = m_venue_state,
    Venue_Country = nullif(m_venue_country, 0), Contact_Person = m_contact_person,
    Amount = coalesce(m_amount, Amount), Currency_Id = coalesce(nullif(m_currency_id, 0), Currency_Id),
    Vat_Value = coalesce(m_vat_value, Vat_Value), Vat_Flag = coalesce(m_vat_flag, Vat_Flag),
    Record_Modified_Count = coalesce(m_record_modified_count, 0), Modified_By = m_modified_by, Modified_On = now(), Machine_Name = m_machine_name
  WHERE Course_Schedule_Id = id;
  RETURN CASE WHEN FOUND THEN id ELSE 0 END;
END $$;

CREATE OR REPLACE FUNCTION com_course_schedule_mst_ins_sp(m_course_schedule_id integer DEFAULT 0, m_location_mst_id integer DEFAULT NULL,
  m_course_mst_id integer DEFAULT NULL, m_sch_id integer DEFAULT NULL, m_start_date citext DEFAULT NULL, m_end_date citext DEFAULT NULL,
  m_duration citext DEFAULT NULL, m_hours citext DEFAULT NULL, m_venue_name citext DEFAULT NULL, m_venue_address citext DEFAULT NULL,
  m_venue_city citext DEFAULT NULL, m_venue_state citext DEFAULT NULL, m_venue_country integer DEFAULT NULL, m_contact_person citext DEFAULT NULL,
  m_record_modified_count integer DEFAULT 1, m_entered_by citext DEFAULT NULL, m_modified_by citext DEFAULT NULL, m_machine_name citext DEFAULT NULL,
  m_h_f citext DEFAULT 'F', m_amount numeric DEFAULT NULL, m_currency_id integer DEFAULT NULL, m_vat_value numeric DEFAULT NULL,
  m_vat_flag citext DEFAULT NULL, OUT message integer) LANGUAGE sql AS $$
  SELECT schedule_save(0, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12, $13, $14, $15, $16, $17, $18, $19, $20, $21, $22, $23) $$;

CREATE OR REPLACE FUNCTION com_course_schedule_mst_up_sp(m_course_schedule_id integer DEFAULT 0, m_location_mst_id integer DEFAULT NULL,
  m_course_mst_id integer DEFAULT NULL, m_sch_id integer DEFAULT NULL, m_start_date citext DEFAULT NULL, m_end_date citext DEFAULT NULL,
  m_duration citext DEFAULT NULL, m_hours citext DEFAULT NULL, m_venue_name citext DEFAULT NULL, m_venue_address citext DEFAULT NULL,
  m_venue_city citext DEFAULT NULL, m_venue_state citext DEFAULT NULL, m_venue_country integer DEFAULT NULL, m_contact_person citext DEFAULT NULL,
  m_record_modified_count integer DEFAULT 1, m_entered_by citext DEFAULT NULL, m_modified_by citext DEFAULT NULL, m_machine_name citext DEFAULT NULL,
  m_h_f citext DEFAULT NULL, m_amount numeric DEFAULT NULL, m_currency_id integer DEFAULT NULL, m_vat_value numeric DEFAULT NULL,
  m_vat_flag citext DEFAULT NULL, OUT message integer) LANGUAGE sql AS $$
  SELECT CASE WHEN coalesce($1, 0) = 0 THEN 0 ELSE
    schedule_save($1, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12, $13, $14, $15, $16, $17, $18, $19, $20, $21, $22, $23) END $$;

-- message: 1 deleted, -2 students are on the schedule, -1 no such schedule
CREATE OR REPLACE FUNCTION com_course_schedule_mst_del_sp(m_course_schedule_id integer DEFAULT 0, m_location_mst_id integer DEFAULT 0,
  OUT message integer) LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM COM_STU_COURSE_MST_T WHERE Course_Schedule_Id = m_course_schedule_id) THEN message := -2; RETURN; END IF;
  DELETE FROM COM_COURSE_SCHEDULE_MST_T WHERE Course_Schedule_Id = m_course_schedule_id;
  message := CASE WHEN FOUND THEN 1 ELSE -1 END;
END $$;

-- ===== Seed: two schools (school 1 invoices for both, prefix SYA), their banks, courses 1..3, schedule dates =====
INSERT INTO COM_SYTANIX_SCHOOL_MST_T (SCH_MST_ID, Location_Mst_Id, SCHOOL_NAME, SCHOOL_LOC, CONTACT_FIRST_NAME1, CONTACT_LAST_NAME1, VAT,
  ADDRESS1, ZIP_CODE, CITY, STATE, COUNTRY_ID, TELEPHONE1, EMAIL, INV_SCHOOL, INV_PREFIX, INSTRUCTOR_FLAG, DISCOUNT_FLAG, Entered_By) VALUES
 (1, 1, 'Sytanix Diamond School', 'Antwerp', 'Anna', 'Peeters', 'BE0123456789', 'Hoveniersstraat 22', '2018', 'Antwerp', 'Antwerpen', 1,
  '32-3-2345678', 'antwerp@sytanix.test', 1, 'SYA', 'Y', 'N', 'admin'),
 (2, 1, 'Sytanix Gem Academy', 'London', 'James', 'Carter', 'GB123456789', '12 Hatton Garden', 'EC1N 8AN', 'London', 'Greater London', 5,
  '44-20-71234567', 'london@sytanix.test', 1, 'SYA', 'N', 'Y', 'admin') ON CONFLICT DO NOTHING;

INSERT INTO COM_COMPANY_BANK_MST_T (SCH_BANK_ID, SCH_MST_ID, LOCATION_MST_ID, BANK_NO, BANK_NAME, BANK_ADDRESS1, BANK_PINCODE, BANK_CITY, ACCOUNT1, SWIFT, IBAN) VALUES
 (1, 1, 1, 1, 'KBC Bank', 'Meir 1', '2000', 'Antwerp', '414-0000000-01', 'KREDBEBB', 'BE68539007547034'),
 (2, 1, 1, 2, 'BNP Paribas Fortis', 'Kipdorp 10', '2000', 'Antwerp', '001-0000000-02', 'GEBABEBB', 'BE71096123456769'),
 (3, 2, 1, 1, 'Barclays', '1 Churchill Place', 'E14 5HP', 'London', '20-00-00 12345678', 'BARCGB22', 'GB29NWBK60161331926819'),
 (4, 2, 1, 2, 'HSBC', '8 Canada Square', 'E14 5HQ', 'London', '40-00-00 87654321', 'HBUKGB4B', 'GB82WEST12345698765432') ON CONFLICT DO NOTHING;

INSERT INTO COM_COURSE_MST_T (Course_Mst_Id, Location_Mst_Id, Sch_Mst_Id, Course_Name, Diploma, Amount, Currency_Id, Vat_Value, Vat_Flag,
  Schedule_Flag, Diploma_Cert, Entered_By) VALUES
 (1, 1, 1, 'Diamond Grading', 'Diamond Grader', 1500.00, 1, 21.00, 'Y', 'Y', 'D', 'admin'),
 (2, 1, 1, 'Gemmology', 'Gemmologist', 2000.00, 1, 21.00, 'Y', 'Y', 'C', 'admin'),
 (3, 1, 2, 'Pearl Course', 'Pearl Expert', 800.00, 3, 20.00, 'N', 'Y', 'C', 'admin') ON CONFLICT DO NOTHING;

INSERT INTO COM_COURSE_SCHEDULE_MST_T (Course_Schedule_Id, Location_Mst_Id, Course_Mst_Id, Sch_ID, Start_Date, End_Date, Duration, Hours, H_F_Day, Entered_By) VALUES
 (1, 1, 1, 1, '10/03/2025', '14/03/2025', '5 Day/s', '09:00-17:00', 'F', 'admin'),
 (2, 1, 1, 1, '07/04/2025', '11/04/2025', '5 Day/s', '09:00-17:00', 'F', 'admin'),
 (3, 1, 2, 1, '05/05/2025', '16/05/2025', '2 Week/s', '09:00-17:00', 'F', 'admin'),
 (4, 1, 3, 2, '02/06/2025', '04/06/2025', '3 Day/s', '09:00-13:00', 'H', 'admin') ON CONFLICT DO NOTHING;

INSERT INTO SEC_USER_TO_SCHOOL_MST_T (User_Id, Sch_Mst_Id) VALUES (1, 1), (1, 2) ON CONFLICT DO NOTHING;

SELECT setval(pg_get_serial_sequence('com_sytanix_school_mst_t', 'sch_mst_id'), (SELECT max(SCH_MST_ID) FROM COM_SYTANIX_SCHOOL_MST_T));
SELECT setval(pg_get_serial_sequence('com_company_bank_mst_t', 'sch_bank_id'), (SELECT max(SCH_BANK_ID) FROM COM_COMPANY_BANK_MST_T));
SELECT setval(pg_get_serial_sequence('com_course_mst_t', 'course_mst_id'), (SELECT max(Course_Mst_Id) FROM COM_COURSE_MST_T));
SELECT setval(pg_get_serial_sequence('com_course_schedule_mst_t', 'course_schedule_id'), (SELECT max(Course_Schedule_Id) FROM COM_COURSE_SCHEDULE_MST_T));
