SET check_function_bodies = off;
-- Invoices, customer bills, report numbers, MIS invoices and the report data sets (invoice, certificates).

-- 'mm/dd/yyyy' text as the pages send it ('11/11/1900' = none, '' = none) -> date
CREATE OR REPLACE FUNCTION inv_mdy(t citext) RETURNS date LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN coalesce(trim(t), '') IN ('', '11/11/1900') THEN NULL ELSE to_date(trim(t), 'MM/DD/YYYY') END $$;

-- 'dd/mm/yyyy' text as typed ('' = none) -> date
CREATE OR REPLACE FUNCTION inv_dmy(t citext) RETURNS date LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN coalesce(trim(t), '') IN ('', '11/11/1900') THEN NULL ELSE to_date(trim(t), 'DD/MM/YYYY') END $$;

-- the school ids of a session SCHOOL value ('1_2', '1,2'; '0' or '' = all)
CREATE OR REPLACE FUNCTION inv_schools(t citext) RETURNS integer[] LANGUAGE sql IMMUTABLE AS $$
  SELECT coalesce(array_agg(trim(x)::integer), '{}') FROM unnest(string_to_array(replace(coalesce(t, '')::text, '_', ','), ',')) x
  WHERE trim(x) ~ '^[0-9]+$' AND trim(x)::integer <> 0 $$;

-- ===== Lookups =====
CREATE OR REPLACE FUNCTION com__inv_school_search(sch_id integer DEFAULT 0)
RETURNS TABLE (sch_mst_id integer, school_loc text) LANGUAGE sql AS $$
  SELECT s.SCH_MST_ID, s.SCHOOL_NAME || coalesce(' - ' || s.SCHOOL_LOC, '') FROM COM_SYTANIX_SCHOOL_MST_T s
  WHERE coalesce($1, 0) = 0 OR s.SCH_MST_ID = $1 ORDER BY s.SCH_MST_ID $$;

-- course_id 0: the student's courses at the school (COURSE_NAME1, STUDENT_COURSE_ID); else that student course's invoice lines
CREATE OR REPLACE FUNCTION com_inv_course_get_sp(school_id integer DEFAULT 0, student_id integer DEFAULT 0, course_id integer DEFAULT 0)
RETURNS TABLE (course_name1 text, student_course_id integer, currency_s integer, course_name citext, diploma citext, start_date text,
               discount text, discount_value numeric, amount numeric, vat_value numeric, paid_amt numeric) LANGUAGE sql AS $$
  SELECT c.Course_Name || coalesce(' - ' || cs.Start_Date, ''), sc.Student_Course_Id, coalesce(sc.Currency_Id, c.Currency_Id),
         c.Course_Name, coalesce(c.Diploma, ''), cs.Start_Date || coalesce(' - ' || cs.End_Date, ''),
         CASE WHEN coalesce(sc.Discount, 0) <> 0 THEN 'Discount' || CASE WHEN sc.Disc_Type = 1 THEN ' ' || sc.Discount || '%' ELSE '' END END,
         CASE WHEN coalesce(sc.Discount, 0) <> 0 THEN -round(CASE WHEN sc.Disc_Type = 1 THEN coalesce(sc.Course_Amt, c.Amount) * sc.Discount / 100 ELSE sc.Discount END, 2) END,
         coalesce(sc.Course_Amt, c.Amount, 0),
         CASE WHEN sc.No_Vat = 'Y' THEN 0 ELSE round((coalesce(sc.Course_Amt, c.Amount, 0) - CASE WHEN sc.Disc_Type = 1
           THEN coalesce(sc.Course_Amt, c.Amount, 0) * coalesce(sc.Discount, 0) / 100 ELSE coalesce(sc.Discount, 0) END) * coalesce(sc.Vat_Value, 0) / 100, 2) END,
         coalesce(sc.Paid_Amt, 0)
  FROM COM_STU_COURSE_MST_T sc JOIN COM_COURSE_MST_T c ON c.Course_Mst_Id = sc.Course_Mst_Id
  LEFT JOIN COM_COURSE_SCHEDULE_MST_T cs ON cs.Course_Schedule_Id = sc.Course_Schedule_Id
  WHERE sc.Student_Mst_Id = $2 AND coalesce(sc.Sch_Id, c.Sch_Mst_Id) = $1 AND (coalesce($3, 0) = 0 OR sc.Student_Course_Id = $3)
  ORDER BY sc.Student_Course_Id $$;

CREATE OR REPLACE FUNCTION sytanix_invoice_default_comment_sp(location_id integer DEFAULT 0)
RETURNS TABLE (config_comment_id integer, comment_name citext, comment_desc citext) LANGUAGE sql AS $$
  SELECT c.Config_Comment_Id, c.Comment_Name, c.Comment_Desc FROM CTL_CONFIG_COMMENT_MST_T c
  WHERE c.Comment_Type = 10 AND c.Default_Flag = 'Y' AND (c.Global_Flag = 'Y' OR c.Location_Mst_Id = $1) $$;

CREATE OR REPLACE FUNCTION get_location_details()
RETURNS TABLE (location_mst_id integer, location_name citext) LANGUAGE sql AS $$
  SELECT l.Location_Mst_Id, l.Location_Name FROM COM_LOCATION_MST_T l ORDER BY l.Location_Name $$;

CREATE OR REPLACE FUNCTION sytanix_tax_calc_sp(m_amount double precision DEFAULT 0, location integer DEFAULT 0)
RETURNS TABLE (tax_name citext, tax_percent numeric, tax_amount numeric, total_amount numeric) LANGUAGE sql AS $$
  SELECT t.Tax_Name, t.Tax_Percent, round(coalesce($1, 0)::numeric * t.Tax_Percent / 100, 2),
         round(coalesce($1, 0)::numeric * (100 + t.Tax_Percent) / 100, 2)
  FROM CTL_TAX_MST_T t WHERE t.Status = 'Y' AND t.Location_Mst_Id = $2 $$;

-- ===== Invoice reads =====
CREATE OR REPLACE FUNCTION sytanix_invoice_get_sp(invoice_id integer DEFAULT 0)
RETURNS TABLE (invoice_mst_id integer, student_name text, student_id integer, paid_amt numeric, invoice_type integer, invoice_ref_no citext,
               invoice_date text, invoice_due_date text, service_tax numeric, currency_id integer, course_sch integer,
               student_course_id integer, record_modified_count integer) LANGUAGE sql AS $$
  SELECT i.INVOICE_MST_ID, concat_ws(' ', s.First_Name, s.Last_Name), i.STUDENT_ID, coalesce(i.PAID_AMT, 0), i.INVOICE_TYPE, i.INVOICE_REF_NO,
         to_char(i.INVOICE_DATE, 'DD/MM/YYYY'), coalesce(to_char(i.INVOICE_DUE_DATE, 'DD/MM/YYYY'), '11/11/1900'), i.SERVICE_TAX,
         i.CURRENCY_ID, i.SCHOOL_MST_ID, coalesce(i.STUDENT_COURSE_ID, 0), coalesce(i.RECORD_MODIFIED_COUNT, 0)
  FROM SYTANIX_INVOICE_MST_T i LEFT JOIN COM_STUDENT_MST_T s ON s.Student_Mst_Id = i.STUDENT_ID
  WHERE i.INVOICE_MST_ID = $1 $$;

-- invoice_mst_id > 0: that invoice's lines; else the invoices matching the filters
CREATE OR REPLACE FUNCTION sytanix_invoice_search_sp(invrefno citext DEFAULT '', fromdate citext DEFAULT '11/11/1900', todate citext DEFAULT '11/11/1900',
  stud_id integer DEFAULT 0, invoice_mst_id integer DEFAULT 0, sch_id citext DEFAULT '0', OUT rs refcursor)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  rs := 'rs';
  IF coalesce(invoice_mst_id, 0) > 0 THEN
    OPEN rs FOR SELECT d.INVOICE_DTL_ID, d.DESCRIPTION, d.VALUE FROM SYTANIX_INVOICE_DTL_T d
      WHERE d.INVOICE_MST_ID = invoice_mst_id ORDER BY d.INVOICE_DTL_ID;
  ELSE
    OPEN rs FOR SELECT i.INVOICE_MST_ID, i.INVOICE_REF_NO, i.STUDENT_ID, concat_ws(' ', s.First_Name, s.Last_Name) AS student_name,
        i.AMOUNT, i.TOTAL_AMOUNT, i.BALANCE_AMOUNT, to_char(i.INVOICE_DATE, 'DD/MM/YYYY') AS invoice_date,
        to_char(i.INVOICE_DUE_DATE, 'DD/MM/YYYY') AS invoice_due_date, i.PAID_FLAG, i.ENTERED_ON
      FROM SYTANIX_INVOICE_MST_T i LEFT JOIN COM_STUDENT_MST_T s ON s.Student_Mst_Id = i.STUDENT_ID
      WHERE (coalesce(invrefno, '') IN ('', '0') OR i.INVOICE_REF_NO = invrefno)
        AND (inv_mdy(fromdate) IS NULL OR i.INVOICE_DATE::date >= inv_mdy(fromdate))
        AND (inv_mdy(todate) IS NULL OR i.INVOICE_DATE::date <= inv_mdy(todate))
        AND (coalesce(stud_id, 0) = 0 OR i.STUDENT_ID = stud_id)
        AND (cardinality(inv_schools(sch_id)) = 0 OR i.SCHOOL_MST_ID = ANY (inv_schools(sch_id)))
      ORDER BY i.ENTERED_ON DESC;
  END IF;
END $$;

-- report lines of the customer's open bills (bill_id: comma list of BILL_IDs, '' = all), or of the bills taken into an invoice
CREATE OR REPLACE FUNCTION sytanix_invoice_get_bill_details_sp(cust_id integer DEFAULT 0, bill_id citext DEFAULT '', invoice_mst_id integer DEFAULT 0)
RETURNS TABLE (bill_mst_id integer, bill_no citext, report_number citext, description citext, quantity numeric, rate citext, per_text citext, value numeric)
LANGUAGE sql AS $$
  SELECT b.BILL_ID, b.BILL_NO, d.REPORT_NUMBER, d.DESCRIPTION, coalesce(d.QUANTITY, 0), d.RATE, coalesce(d.PER_TEXT, ''), coalesce(d.VALUE, 0)
  FROM SYTANIX_BILL_MST_T b JOIN SYTANIX_BILL_DTL_T d ON d.BILL_ID = b.BILL_ID
  WHERE CASE WHEN coalesce($3, 0) > 0 THEN b.INVOICE_MST_ID = $3
        ELSE b.CUSTOMER_MST_ID = $1 AND b.INVOICE_MST_ID IS NULL AND (cardinality(inv_schools($2)) = 0 OR b.BILL_ID = ANY (inv_schools($2))) END
  ORDER BY b.BILL_ID, d.BILL_DTL_ID $$;

CREATE OR REPLACE FUNCTION sytanix_invoice_cust_dtl_sp(cust_id integer DEFAULT 0, bill_id citext DEFAULT '', hfbill_id citext DEFAULT '', invoice_mst_id integer DEFAULT 0)
RETURNS TABLE (customer_mst_id integer, customer_name text, bill_mst_id integer, bill_no citext, bill_date text, bill_currency_id integer, reports bigint, bill_value numeric)
LANGUAGE sql AS $$
  SELECT b.CUSTOMER_MST_ID, concat_ws(' ', s.First_Name, s.Last_Name), b.BILL_ID, b.BILL_NO, to_char(b.BILL_DATE, 'DD/MM/YYYY'),
         coalesce(b.BILL_CURRENCY_ID, 1), (SELECT count(*) FROM SYTANIX_BILL_DTL_T d WHERE d.BILL_ID = b.BILL_ID),
         (SELECT coalesce(sum(d.VALUE), 0) FROM SYTANIX_BILL_DTL_T d WHERE d.BILL_ID = b.BILL_ID)
  FROM SYTANIX_BILL_MST_T b LEFT JOIN COM_STUDENT_MST_T s ON s.Student_Mst_Id = b.CUSTOMER_MST_ID
  WHERE CASE WHEN coalesce($4, 0) > 0 THEN b.INVOICE_MST_ID = $4
        ELSE b.CUSTOMER_MST_ID = $1 AND b.INVOICE_MST_ID IS NULL AND (cardinality(inv_schools($2)) = 0 OR b.BILL_ID = ANY (inv_schools($2))) END
  ORDER BY b.BILL_ID $$;

-- one invoice line per open bill of the customer
CREATE OR REPLACE FUNCTION sytanix_invoice_bill_summary_sp(cust_id integer DEFAULT 0, bill_id citext DEFAULT '')
RETURNS TABLE (invoice_dtl_id integer, description text, value numeric) LANGUAGE sql AS $$
  SELECT 0, 'Bill ' || b.BILL_NO || ': ' || count(d.*) || ' report(s)', coalesce(sum(d.VALUE), 0)
  FROM SYTANIX_BILL_MST_T b JOIN SYTANIX_BILL_DTL_T d ON d.BILL_ID = b.BILL_ID
  WHERE b.CUSTOMER_MST_ID = $1 AND b.INVOICE_MST_ID IS NULL AND (cardinality(inv_schools($2)) = 0 OR b.BILL_ID = ANY (inv_schools($2)))
  GROUP BY b.BILL_ID, b.BILL_NO ORDER BY b.BILL_ID $$;

CREATE OR REPLACE FUNCTION sytanix_invoice_history_get_sp(invoice_mst_id integer DEFAULT 0, location_id integer DEFAULT 0)
RETURNS TABLE (action citext, modified_on text, modified_by citext, amount numeric, service_tax numeric, total_amount numeric,
               balance_amount numeric, record_modified_count integer, cnt integer) LANGUAGE sql AS $$
  SELECT h.ACTION, to_char(h.MODIFIED_ON, 'DD/MM/YYYY HH24:MI'), h.MODIFIED_BY, h.AMOUNT, h.SERVICE_TAX, h.TOTAL_AMOUNT,
         h.BALANCE_AMOUNT, h.RECORD_MODIFIED_COUNT, 0
  FROM SYTANIX_INVOICE_HISTORY_T h
  WHERE h.INVOICE_MST_ID = $1 AND (coalesce($2, 0) = 0 OR coalesce(h.LOCATION_MST_ID, $2) = $2)
  ORDER BY h.INVOICE_HISTORY_ID DESC $$;

-- ===== Invoice writes (LINQ to SQL: RETURN value = return_value) =====
CREATE OR REPLACE FUNCTION inv_history(id integer, act text, who citext, machine citext) RETURNS void LANGUAGE sql AS $$
  INSERT INTO SYTANIX_INVOICE_HISTORY_T (INVOICE_MST_ID, LOCATION_MST_ID, ACTION, INVOICE_REF_NO, AMOUNT, SERVICE_TAX, TOTAL_AMOUNT,
    BALANCE_AMOUNT, RECORD_MODIFIED_COUNT, MODIFIED_BY, MACHINE_NAME)
  SELECT i.INVOICE_MST_ID, i.LOCATION_MST_ID, act, i.INVOICE_REF_NO, i.AMOUNT, i.SERVICE_TAX, i.TOTAL_AMOUNT, i.BALANCE_AMOUNT,
         i.RECORD_MODIFIED_COUNT, who, machine FROM SYTANIX_INVOICE_MST_T i WHERE i.INVOICE_MST_ID = id $$;

-- -2: an invoice (type 52) for this student course already exists
CREATE OR REPLACE FUNCTION sytanix_invoice_mst_ins_sp(m_school_mst_id integer DEFAULT NULL, m_invoice_date citext DEFAULT NULL,
  m_invoice_due_date citext DEFAULT NULL, m_student_id integer DEFAULT NULL, m_student_course_id integer DEFAULT NULL,
  m_currency_id integer DEFAULT NULL, m_amount numeric DEFAULT 0, m_service_tax numeric DEFAULT 0, m_total_amount numeric DEFAULT 0,
  m_paid_flag citext DEFAULT 'N', m_balance_amount numeric DEFAULT 0, m_entered_by citext DEFAULT NULL, m_modified_by citext DEFAULT NULL,
  m_machine_name citext DEFAULT NULL, m_record_modified_count integer DEFAULT 1, m_invoice_type integer DEFAULT 52,
  INOUT message integer DEFAULT NULL, OUT return_value integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
DECLARE id integer;
BEGIN
  IF coalesce(m_invoice_type, 52) = 52 AND coalesce(m_student_course_id, 0) > 0 AND EXISTS (SELECT 1 FROM SYTANIX_INVOICE_MST_T i
      WHERE i.STUDENT_COURSE_ID = m_student_course_id AND i.INVOICE_TYPE = 52) THEN
    message := -2; return_value := -2; RETURN;
  END IF;
  INSERT INTO SYTANIX_INVOICE_MST_T (SCHOOL_MST_ID, LOCATION_MST_ID, INVOICE_TYPE, INVOICE_DATE, INVOICE_DUE_DATE, STUDENT_ID, STUDENT_COURSE_ID,
    CURRENCY_ID, AMOUNT, SERVICE_TAX, TOTAL_AMOUNT, PAID_AMT, BALANCE_AMOUNT, PAID_FLAG, RECORD_MODIFIED_COUNT, ENTERED_BY, MODIFIED_BY, MACHINE_NAME)
  SELECT m_school_mst_id, s.Location_Mst_Id, coalesce(m_invoice_type, 52), coalesce(inv_mdy(m_invoice_date), current_date), inv_mdy(m_invoice_due_date),
    m_student_id, nullif(m_student_course_id, 0), m_currency_id, coalesce(m_amount, 0), coalesce(m_service_tax, 0), coalesce(m_total_amount, 0),
    coalesce(m_total_amount, 0) - coalesce(m_balance_amount, 0), coalesce(m_balance_amount, 0), coalesce(m_paid_flag, 'N'),
    coalesce(m_record_modified_count, 1), m_entered_by, m_modified_by, m_machine_name
  FROM (SELECT 1) x LEFT JOIN COM_SYTANIX_SCHOOL_MST_T s ON s.SCH_MST_ID = m_school_mst_id
  RETURNING INVOICE_MST_ID INTO id;
  UPDATE SYTANIX_INVOICE_MST_T i SET INVOICE_REF_NO = coalesce(nullif(s.INV_PREFIX, ''), 'INV') || '-' || lpad(id::text, 5, '0')
  FROM (SELECT 1) x LEFT JOIN COM_SYTANIX_SCHOOL_MST_T s ON s.SCH_MST_ID = m_school_mst_id WHERE i.INVOICE_MST_ID = id;
  PERFORM inv_history(id, 'INSERT', m_entered_by, m_machine_name);
  message := id; return_value := id;
END $$;

CREATE OR REPLACE FUNCTION sytanix_invoice_dtl_ins_sp(m_invoice_mst_id integer DEFAULT NULL, m_description citext DEFAULT NULL,
  m_value numeric DEFAULT 0, m_entered_by citext DEFAULT NULL, INOUT message integer DEFAULT NULL, OUT return_value integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  INSERT INTO SYTANIX_INVOICE_DTL_T (INVOICE_MST_ID, DESCRIPTION, VALUE, ENTERED_BY)
  VALUES (m_invoice_mst_id, m_description, coalesce(m_value, 0), m_entered_by) RETURNING INVOICE_DTL_ID INTO return_value;
  message := return_value;
END $$;

-- 0: the invoice was changed by someone else since it was read (record count)
CREATE OR REPLACE FUNCTION sytanix_invoice_mst_upd_sp(m_invoice_mst_id integer DEFAULT NULL, m_school_mst_id integer DEFAULT NULL,
  m_invoice_due_date citext DEFAULT NULL, m_amount numeric DEFAULT 0, m_service_tax numeric DEFAULT 0, m_total_amount numeric DEFAULT 0,
  m_balance_amount integer DEFAULT 0, m_modified_by citext DEFAULT NULL, m_machine_name citext DEFAULT NULL,
  m_record_modified_count integer DEFAULT NULL, INOUT message integer DEFAULT NULL, OUT return_value integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  UPDATE SYTANIX_INVOICE_MST_T i SET SCHOOL_MST_ID = coalesce(m_school_mst_id, i.SCHOOL_MST_ID), INVOICE_DUE_DATE = inv_mdy(m_invoice_due_date),
    AMOUNT = coalesce(m_amount, 0), SERVICE_TAX = coalesce(m_service_tax, 0), TOTAL_AMOUNT = coalesce(m_total_amount, 0),
    BALANCE_AMOUNT = coalesce(m_total_amount, 0) - coalesce(i.PAID_AMT, 0), RECORD_MODIFIED_COUNT = m_record_modified_count,
    MODIFIED_BY = m_modified_by, MODIFIED_ON = now(), MACHINE_NAME = m_machine_name
  WHERE i.INVOICE_MST_ID = m_invoice_mst_id AND coalesce(i.RECORD_MODIFIED_COUNT, 0) = coalesce(m_record_modified_count, 1) - 1;
  IF FOUND THEN
    PERFORM inv_history(m_invoice_mst_id, 'UPDATE', m_modified_by, m_machine_name);
    return_value := m_invoice_mst_id;
  ELSE
    return_value := 0;
  END IF;
  message := return_value;
END $$;

CREATE OR REPLACE FUNCTION sytanix_invoice_dtl_upd_sp(m_invoice_dtl_id integer DEFAULT NULL, m_description citext DEFAULT NULL,
  m_value numeric DEFAULT 0, INOUT message integer DEFAULT NULL, OUT return_value integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  UPDATE SYTANIX_INVOICE_DTL_T d SET DESCRIPTION = m_description, VALUE = coalesce(m_value, 0) WHERE d.INVOICE_DTL_ID = m_invoice_dtl_id;
  return_value := CASE WHEN FOUND THEN m_invoice_dtl_id ELSE 0 END; message := return_value;
END $$;

CREATE OR REPLACE FUNCTION sytanix_invoice_dtl_del_sp(m_invoice_dtl_id integer DEFAULT NULL, INOUT message integer DEFAULT NULL, OUT return_value integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  DELETE FROM SYTANIX_INVOICE_DTL_T d WHERE d.INVOICE_DTL_ID = m_invoice_dtl_id;
  return_value := CASE WHEN FOUND THEN 1 ELSE 0 END; message := return_value;
END $$;

CREATE OR REPLACE FUNCTION sytanix_invoice_mst_del_sp(m_invoice_mst_id integer DEFAULT NULL, INOUT message integer DEFAULT NULL, OUT return_value integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  PERFORM inv_history(m_invoice_mst_id, 'DELETE', NULL, NULL);
  DELETE FROM SYTANIX_INVOICE_DTL_T d WHERE d.INVOICE_MST_ID = m_invoice_mst_id;
  UPDATE SYTANIX_BILL_MST_T b SET INVOICE_MST_ID = NULL WHERE b.INVOICE_MST_ID = m_invoice_mst_id;
  DELETE FROM SYTANIX_INVOICE_MST_T i WHERE i.INVOICE_MST_ID = m_invoice_mst_id;
  return_value := CASE WHEN FOUND THEN 1 ELSE 0 END; message := return_value;
END $$;

-- ===== MIS invoices, report numbers =====
CREATE OR REPLACE FUNCTION sytanix_invoice_mis_get_sp(school_id integer DEFAULT 0, enr_fr_date citext DEFAULT '', enr_to_date citext DEFAULT '',
  inv_fr_date citext DEFAULT '', inv_to_date citext DEFAULT '', venue citext DEFAULT '')
RETURNS TABLE (invoice_ref_no citext, invoice_date text, student_name text, course_name citext, venue_name citext, enrolled_date text,
               currency citext, amount numeric, service_tax numeric, total_amount numeric, paid_amt numeric, balance_amount numeric)
LANGUAGE sql AS $$
  SELECT i.INVOICE_REF_NO, to_char(i.INVOICE_DATE, 'DD/MM/YYYY'), concat_ws(' ', s.First_Name, s.Last_Name), c.Course_Name,
         coalesce(sc.Venue_Name, cs.Venue_Name), to_char(sc.Enrolled_Date, 'DD/MM/YYYY'), cu.Currency_Symbol,
         i.AMOUNT, i.SERVICE_TAX, i.TOTAL_AMOUNT, i.PAID_AMT, i.BALANCE_AMOUNT
  FROM SYTANIX_INVOICE_MST_T i LEFT JOIN COM_STUDENT_MST_T s ON s.Student_Mst_Id = i.STUDENT_ID
  LEFT JOIN COM_STU_COURSE_MST_T sc ON sc.Student_Course_Id = i.STUDENT_COURSE_ID
  LEFT JOIN COM_COURSE_MST_T c ON c.Course_Mst_Id = sc.Course_Mst_Id
  LEFT JOIN COM_COURSE_SCHEDULE_MST_T cs ON cs.Course_Schedule_Id = sc.Course_Schedule_Id
  LEFT JOIN COM_CURRENCY_MST_T cu ON cu.Currency_Id = i.CURRENCY_ID
  WHERE (coalesce($1, 0) = 0 OR i.SCHOOL_MST_ID = $1)
    AND (inv_dmy($2) IS NULL OR sc.Enrolled_Date::date >= inv_dmy($2)) AND (inv_dmy($3) IS NULL OR sc.Enrolled_Date::date <= inv_dmy($3))
    AND (inv_dmy($4) IS NULL OR i.INVOICE_DATE::date >= inv_dmy($4)) AND (inv_dmy($5) IS NULL OR i.INVOICE_DATE::date <= inv_dmy($5))
    AND (coalesce($6, '') = '' OR coalesce(sc.Venue_Name, cs.Venue_Name) LIKE '%' || $6 || '%')
  ORDER BY i.INVOICE_DATE, i.INVOICE_MST_ID $$;

CREATE OR REPLACE FUNCTION get_report_nos_1(location integer DEFAULT 0, report_no citext DEFAULT '')
RETURNS TABLE (report_number citext, location_name citext, status text, bill_no citext, entered_on timestamp, available bigint) LANGUAGE sql AS $$
  SELECT r.REPORT_NUMBER, l.Location_Name, CASE r.STATUS WHEN 'A' THEN 'Available' WHEN 'U' THEN 'Used' WHEN 'R' THEN 'Returned' ELSE r.STATUS END,
         (SELECT b.BILL_NO FROM SYTANIX_BILL_DTL_T d JOIN SYTANIX_BILL_MST_T b ON b.BILL_ID = d.BILL_ID WHERE d.REPORT_NUMBER = r.REPORT_NUMBER LIMIT 1),
         r.REPORT_DATE, count(*) FILTER (WHERE r.STATUS = 'A') OVER ()
  FROM SYTANIX_REPORT_NO_T r LEFT JOIN COM_LOCATION_MST_T l ON l.Location_Mst_Id = r.LOCATION_MST_ID
  WHERE (coalesce($1, 0) = 0 OR r.LOCATION_MST_ID = $1) AND (coalesce($2, '') = '' OR r.REPORT_NUMBER LIKE $2 || '%')
  ORDER BY r.REPORT_NUMBER $$;

-- ===== Report data sets (Reports/*.rdlx) =====
CREATE OR REPLACE FUNCTION sytanix_invoice_report_get_sp(invoice_id integer DEFAULT 0)
RETURNS TABLE (invoice_ref_no citext, invoice_date text, school_name citext, student_name text, description citext, value numeric,
               currency_symbol citext, amount numeric, service_tax numeric, total_amount numeric) LANGUAGE sql AS $$
  SELECT i.INVOICE_REF_NO, to_char(i.INVOICE_DATE, 'DD/MM/YYYY'), sch.SCHOOL_NAME, concat_ws(' ', s.First_Name, s.Last_Name),
         d.DESCRIPTION, d.VALUE, cu.Currency_Symbol, i.AMOUNT, i.SERVICE_TAX, i.TOTAL_AMOUNT
  FROM SYTANIX_INVOICE_MST_T i JOIN SYTANIX_INVOICE_DTL_T d ON d.INVOICE_MST_ID = i.INVOICE_MST_ID
  LEFT JOIN COM_STUDENT_MST_T s ON s.Student_Mst_Id = i.STUDENT_ID
  LEFT JOIN COM_SYTANIX_SCHOOL_MST_T sch ON sch.SCH_MST_ID = i.SCHOOL_MST_ID
  LEFT JOIN COM_CURRENCY_MST_T cu ON cu.Currency_Id = i.CURRENCY_ID
  WHERE i.INVOICE_MST_ID = $1 AND coalesce(d.DESCRIPTION, '') <> '' ORDER BY d.INVOICE_DTL_ID $$;

CREATE OR REPLACE FUNCTION sytanix_certificate_get_sp(student_course_id integer DEFAULT 0, duplicate citext DEFAULT 'N')
RETURNS TABLE (certificate text, student_name text, course_name citext, diploma citext, start_date citext, end_date citext,
               school_name citext, issue_date text) LANGUAGE sql AS $$
  SELECT CASE WHEN c.Diploma_Cert = 'D' THEN 'Diploma' ELSE 'Certificate' END || CASE WHEN $2 = 'Y' THEN ' (Duplicate)' ELSE '' END,
         concat_ws(' ', s.First_Name, s.Last_Name), c.Course_Name, c.Diploma, cs.Start_Date, cs.End_Date, sch.SCHOOL_NAME,
         to_char(coalesce(sc.Completion_Date, now()), 'DD/MM/YYYY')
  FROM COM_STU_COURSE_MST_T sc JOIN COM_STUDENT_MST_T s ON s.Student_Mst_Id = sc.Student_Mst_Id
  JOIN COM_COURSE_MST_T c ON c.Course_Mst_Id = sc.Course_Mst_Id
  LEFT JOIN COM_COURSE_SCHEDULE_MST_T cs ON cs.Course_Schedule_Id = sc.Course_Schedule_Id
  LEFT JOIN COM_SYTANIX_SCHOOL_MST_T sch ON sch.SCH_MST_ID = coalesce(sc.Sch_Id, c.Sch_Mst_Id)
  WHERE sc.Student_Course_Id = $1 $$;

-- ===== Seed: customers' e-mail (reception), report numbers of location 1, one open bill of student 10001 =====
INSERT INTO SYTANIX_RECEPTION_MST_T (CUSTOMER_MST_ID, LOCATION_MST_ID, EMAIL)
SELECT s.Student_Mst_Id, s.Location_Mst_Id, s.Email FROM COM_STUDENT_MST_T s WHERE coalesce(s.Email, '') <> '';

INSERT INTO SYTANIX_REPORT_NO_T (LOCATION_MST_ID, REPORT_NUMBER, STATUS, REPORT_DATE)
SELECT 1, 'R25' || lpad(n::text, 4, '0'), CASE WHEN n <= 3 THEN 'U' ELSE 'A' END, timestamp '2025-01-06' + n * interval '1 day'
FROM generate_series(1, 45) n;

INSERT INTO SYTANIX_BILL_MST_T (CUSTOMER_MST_ID, LOCATION_MST_ID, BILL_NO, BILL_DATE, BILL_CURRENCY_ID)
SELECT s.Student_Mst_Id, 1, 'B-0001', '2025-01-08', 1 FROM COM_STUDENT_MST_T s WHERE s.Student_Id = '10001';
INSERT INTO SYTANIX_BILL_DTL_T (BILL_ID, REPORT_NUMBER, DESCRIPTION, QUANTITY, RATE, PER_TEXT, VALUE)
SELECT b.BILL_ID, 'R25' || lpad(n::text, 4, '0'), 'Grading report', n, '25.00', '/ct', 25 * n
FROM SYTANIX_BILL_MST_T b, generate_series(1, 3) n WHERE b.BILL_NO = 'B-0001';

-- twelve proforma invoices of 2019 (school 1, student 10001) for searching, paging and the MIS grid
INSERT INTO SYTANIX_INVOICE_MST_T (INVOICE_REF_NO, SCHOOL_MST_ID, LOCATION_MST_ID, INVOICE_TYPE, INVOICE_DATE, INVOICE_DUE_DATE, STUDENT_ID,
  STUDENT_COURSE_ID, CURRENCY_ID, AMOUNT, SERVICE_TAX, TOTAL_AMOUNT, PAID_AMT, BALANCE_AMOUNT, PAID_FLAG, RECORD_MODIFIED_COUNT, ENTERED_BY, ENTERED_ON)
SELECT 'PRO-19' || lpad(n::text, 2, '0'), 1, 1, 51, make_date(2019, n, 10), make_date(2019, n, 25), sc.Student_Mst_Id, sc.Student_Course_Id,
  1 + n % 2, 100 * n, 21 * n, 121 * n, CASE WHEN n <= 4 THEN 121 * n ELSE 0 END, CASE WHEN n <= 4 THEN 0 ELSE 121 * n END,
  CASE WHEN n <= 4 THEN 'Y' ELSE 'N' END, 1, 'admin', make_date(2019, n, 10)
FROM generate_series(1, 12) n, COM_STU_COURSE_MST_T sc JOIN COM_STUDENT_MST_T s ON s.Student_Mst_Id = sc.Student_Mst_Id
WHERE s.Student_Id = '10001' AND sc.Course_Mst_Id = 1;
INSERT INTO SYTANIX_INVOICE_DTL_T (INVOICE_MST_ID, DESCRIPTION, VALUE, ENTERED_BY)
SELECT i.INVOICE_MST_ID, 'Course Name - Diamond Grading (part)', i.AMOUNT, 'admin' FROM SYTANIX_INVOICE_MST_T i WHERE i.INVOICE_REF_NO LIKE 'PRO-19%';
