SET check_function_bodies = off;
-- Masters: currency, config comments, misc number types, parameters (lookups) and their order, departments' order, diamond pictures.

-- ===== Currency =====
CREATE OR REPLACE FUNCTION com_currency_mst_get_all_sp(locationid bigint DEFAULT 0, currency_id bigint DEFAULT 0)
RETURNS TABLE (currency_id integer, location_mst_id integer, currency_name citext, currency_unit citext, currency_sub_unit citext, currency_symbol citext)
LANGUAGE sql AS $$
  SELECT c.Currency_Id, c.Location_Mst_Id, c.Currency_Name, c.Currency_Unit, c.Currency_Sub_Unit, c.Currency_Symbol FROM COM_CURRENCY_MST_T c
  WHERE (coalesce($1, 0) = 0 OR c.Location_Mst_Id = $1) AND (coalesce($2, 0) = 0 OR c.Currency_Id = $2) ORDER BY c.Currency_Name $$;

CREATE OR REPLACE FUNCTION com_currency_mst_get_sp(currency_id integer DEFAULT 0, locationid integer DEFAULT 0)
RETURNS TABLE (currency_name citext, currency_unit citext, currency_sub_unit citext, currency_symbol citext) LANGUAGE sql AS $$
  SELECT c.Currency_Name, c.Currency_Unit, c.Currency_Sub_Unit, c.Currency_Symbol FROM COM_CURRENCY_MST_T c WHERE c.Currency_Id = $1 $$;

-- message: new id; -2 the name exists; -1 no name
CREATE OR REPLACE FUNCTION com_currency_mst_ins_sp(m_location_mst_id integer DEFAULT NULL, m_currency_name citext DEFAULT NULL, m_currency_unit citext DEFAULT NULL,
  m_currency_sub_unit citext DEFAULT NULL, m_currency_symbol citext DEFAULT NULL, OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  IF trim(coalesce(m_currency_name, '')) = '' THEN message := -1; RETURN; END IF;
  IF EXISTS (SELECT 1 FROM COM_CURRENCY_MST_T c WHERE c.Currency_Name = trim(m_currency_name)::citext) THEN message := -2; RETURN; END IF;
  INSERT INTO COM_CURRENCY_MST_T AS c (Location_Mst_Id, Currency_Name, Currency_Unit, Currency_Sub_Unit, Currency_Symbol)
  VALUES (m_location_mst_id, trim(m_currency_name), m_currency_unit, m_currency_sub_unit, m_currency_symbol) RETURNING c.Currency_Id INTO message;
END $$;

CREATE OR REPLACE FUNCTION com_currency_mst_up_sp(m_currency_id integer DEFAULT NULL, m_location_mst_id integer DEFAULT NULL, m_currency_name citext DEFAULT NULL,
  m_currency_unit citext DEFAULT NULL, m_currency_sub_unit citext DEFAULT NULL, m_currency_symbol citext DEFAULT NULL, OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  IF trim(coalesce(m_currency_name, '')) = '' THEN message := -1; RETURN; END IF;
  IF EXISTS (SELECT 1 FROM COM_CURRENCY_MST_T c WHERE c.Currency_Name = trim(m_currency_name)::citext AND c.Currency_Id <> m_currency_id) THEN message := -2; RETURN; END IF;
  UPDATE COM_CURRENCY_MST_T c SET Currency_Name = trim(m_currency_name), Currency_Unit = m_currency_unit, Currency_Sub_Unit = m_currency_sub_unit,
         Currency_Symbol = m_currency_symbol, Record_Modified_Count = coalesce(c.Record_Modified_Count, 0) + 1, Modified_On = now()
  WHERE c.Currency_Id = m_currency_id RETURNING c.Currency_Id INTO message;
  message := coalesce(message, 0);
END $$;

-- message: 1 deleted; -1 the currency is used by a course, schedule, course line or invoice
CREATE OR REPLACE FUNCTION com_currency_mst_del_sp(m_currency_id integer DEFAULT NULL, m_location_mst_id integer DEFAULT NULL, OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  IF EXISTS (SELECT 1 FROM COM_COURSE_MST_T x WHERE x.Currency_Id = m_currency_id)
     OR EXISTS (SELECT 1 FROM COM_COURSE_SCHEDULE_MST_T x WHERE x.Currency_Id = m_currency_id)
     OR EXISTS (SELECT 1 FROM COM_STU_COURSE_MST_T x WHERE x.Currency_Id = m_currency_id)
     OR EXISTS (SELECT 1 FROM SYTANIX_INVOICE_MST_T x WHERE x.CURRENCY_ID = m_currency_id) THEN
    message := -1; RETURN;
  END IF;
  DELETE FROM COM_CURRENCY_MST_T c WHERE c.Currency_Id = m_currency_id;
  message := CASE WHEN FOUND THEN 1 ELSE -1 END;
END $$;

-- ===== Config comments (comment types are lookup 36) =====
CREATE OR REPLACE FUNCTION com_lookup__values_mst_get_sp(lookupid integer DEFAULT 0, locationid integer DEFAULT 0)
RETURNS TABLE (lookup_value_name citext, lookup_value_id integer) LANGUAGE sql AS $$
  SELECT v.Lookup_Value_Name, v.Lookup_Value_Id FROM COM_LOOKUP_VALUES_MST_T v
  WHERE v.Lookup_Id = $1 AND v.Status = 'Y' ORDER BY v.Lookup_Value_Order, v.Lookup_Value_Id $$;

CREATE OR REPLACE FUNCTION ctl_config_comment_get_sp(confgcomm_id integer DEFAULT 0)
RETURNS TABLE (config_comment_id integer, comment_name citext, comment_desc citext, default_flag citext) LANGUAGE sql AS $$
  SELECT c.Config_Comment_Id, c.Comment_Name, c.Comment_Desc, c.Default_Flag FROM CTL_CONFIG_COMMENT_MST_T c
  WHERE c.Comment_Type = $1 ORDER BY c.Config_Comment_Id $$;

-- return_value (read by the page): new id; -2 the name exists in this type; -1 no name
CREATE OR REPLACE FUNCTION ctl_config_comment_ins_sp(m_location_mst_id integer DEFAULT NULL, m_comment_type integer DEFAULT NULL, m_comment_name citext DEFAULT NULL,
  m_comment_desc citext DEFAULT NULL, m_default_flag citext DEFAULT 'N', m_entered_by citext DEFAULT NULL, m_modified_by citext DEFAULT NULL,
  m_machine_name citext DEFAULT NULL, m_global_flag citext DEFAULT 'Y', INOUT message integer DEFAULT 0, OUT return_value integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  IF trim(coalesce(m_comment_name, '')) = '' THEN message := -1; return_value := -1; RETURN; END IF;
  IF EXISTS (SELECT 1 FROM CTL_CONFIG_COMMENT_MST_T c WHERE c.Comment_Type = m_comment_type AND c.Comment_Name = trim(m_comment_name)::citext) THEN
    message := -2; return_value := -2; RETURN;
  END IF;
  IF m_default_flag = 'Y' THEN UPDATE CTL_CONFIG_COMMENT_MST_T c SET Default_Flag = 'N' WHERE c.Comment_Type = m_comment_type AND c.Default_Flag = 'Y'; END IF;
  INSERT INTO CTL_CONFIG_COMMENT_MST_T AS c (Location_Mst_Id, Comment_Type, Comment_Name, Comment_Desc, Default_Flag, Global_Flag, Entered_By, Modified_By, Modified_On, Machine_Name)
  VALUES (m_location_mst_id, m_comment_type, trim(m_comment_name), m_comment_desc, coalesce(m_default_flag, 'N'), m_global_flag, m_entered_by, m_modified_by, now(), m_machine_name)
  RETURNING c.Config_Comment_Id INTO message;
  return_value := message;
END $$;

-- return_value: the id; -1 no name, the name exists in this type, or no such comment
CREATE OR REPLACE FUNCTION ctl_config_comment_up_sp(m_config_comment_id integer DEFAULT NULL, m_location_mst_id integer DEFAULT NULL, m_comment_type integer DEFAULT NULL,
  m_comment_name citext DEFAULT NULL, m_comment_desc citext DEFAULT NULL, m_default_flag citext DEFAULT 'N', m_modified_by citext DEFAULT NULL,
  m_machine_name citext DEFAULT NULL, m_global_flag citext DEFAULT 'Y', INOUT message integer DEFAULT 0, OUT return_value integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  IF trim(coalesce(m_comment_name, '')) = '' OR EXISTS (SELECT 1 FROM CTL_CONFIG_COMMENT_MST_T c
       WHERE c.Comment_Type = m_comment_type AND c.Comment_Name = trim(m_comment_name)::citext AND c.Config_Comment_Id <> m_config_comment_id) THEN
    message := -1; return_value := -1; RETURN;
  END IF;
  IF m_default_flag = 'Y' THEN
    UPDATE CTL_CONFIG_COMMENT_MST_T c SET Default_Flag = 'N' WHERE c.Comment_Type = m_comment_type AND c.Default_Flag = 'Y' AND c.Config_Comment_Id <> m_config_comment_id;
  END IF;
  UPDATE CTL_CONFIG_COMMENT_MST_T c SET Location_Mst_Id = m_location_mst_id, Comment_Type = m_comment_type, Comment_Name = trim(m_comment_name),
         Comment_Desc = m_comment_desc, Default_Flag = coalesce(m_default_flag, 'N'), Global_Flag = m_global_flag, Modified_By = m_modified_by,
         Modified_On = now(), Machine_Name = m_machine_name, Record_Modified_Count = coalesce(c.Record_Modified_Count, 0) + 1
  WHERE c.Config_Comment_Id = m_config_comment_id RETURNING c.Config_Comment_Id INTO message;
  message := coalesce(message, -1);
  return_value := message;
END $$;

-- ids: comma list. message: 1 deleted; 0 a default comment is among them (nothing deleted)
CREATE OR REPLACE FUNCTION ctl_config_comment_del_sp(ids citext DEFAULT '', OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
DECLARE idl integer[] := (SELECT coalesce(array_agg(trim(x)::integer), '{}') FROM unnest(string_to_array(ids::text, ',')) x WHERE trim(x) ~ '^[0-9]+$');
BEGIN
  IF EXISTS (SELECT 1 FROM CTL_CONFIG_COMMENT_MST_T c WHERE c.Config_Comment_Id = ANY (idl) AND c.Default_Flag = 'Y') THEN message := 0; RETURN; END IF;
  DELETE FROM CTL_CONFIG_COMMENT_MST_T c WHERE c.Config_Comment_Id = ANY (idl);
  message := CASE WHEN FOUND THEN 1 ELSE 0 END;
END $$;

-- ===== Misc number types =====
CREATE OR REPLACE FUNCTION com_mics_type_mst_get_all_sp(loc_id integer DEFAULT 0)
RETURNS TABLE (misc_number_type citext, misc_number_type_id integer) LANGUAGE sql AS $$
  SELECT t.Misc_Number_Type, t.Misc_Number_Type_Id FROM COM_MISC_NUMBER_TYPE_MST_T t
  WHERE coalesce($1, 0) = 0 OR t.Location_Mst_Id = $1 ORDER BY t.Misc_Number_Type $$;

-- screens that can hold misc numbers
CREATE OR REPLACE FUNCTION com_scrren_mst_get_sp()
RETURNS TABLE (screen_id integer, screen_name citext) LANGUAGE sql AS $$
  SELECT s.Screen_Id, s.Screen_Name FROM SEC_SCREEN_MST_T s WHERE s.Misc_Status = 'Y' ORDER BY s.Screen_Name $$;

CREATE OR REPLACE FUNCTION com_mics_type_get_filter_sp(mics_number_type citext DEFAULT '', location_id integer DEFAULT 0)
RETURNS TABLE (col1 integer, col2 citext) LANGUAGE sql AS $$
  SELECT t.Misc_Number_Type_Id, t.Misc_Number_Type FROM COM_MISC_NUMBER_TYPE_MST_T t
  WHERE t.Misc_Number_Type LIKE coalesce($1, '') || '%' ORDER BY t.Misc_Number_Type $$;

-- one row per linked screen; one row with a null SCREEN_ID when the type has none
CREATE OR REPLACE FUNCTION com_mics_type_get_screen_sp(misc_number_type_id integer DEFAULT 0)
RETURNS TABLE (misc_number_type citext, issue_authority citext, screen_id integer, record_modified_count integer,
               screen_misc_no_type_status citext, screen_mics_exp_status citext) LANGUAGE sql AS $$
  SELECT t.Misc_Number_Type, t.Issue_Authority, l.Screen_Id, l.Record_Modified_Count, l.Screen_Misc_No_Type_Status, l.Screen_Mics_Exp_Status
  FROM COM_MISC_NUMBER_TYPE_MST_T t LEFT JOIN CTL_MISC_NO_TYPE_TO_SCR_MST_T l ON l.Misc_Number_Type_Id = t.Misc_Number_Type_Id
  WHERE t.Misc_Number_Type_Id = $1 ORDER BY l.Screen_Id $$;

CREATE OR REPLACE FUNCTION com_misc_type_get_prefix_sp(misc_type_id citext DEFAULT '', location_id integer DEFAULT 0)
RETURNS TABLE (prefix citext) LANGUAGE sql AS $$
  SELECT t.Prefix FROM COM_MISC_NUMBER_TYPE_MST_T t WHERE t.Misc_Number_Type_Id::text = trim($1::text) $$;

-- inserts a type. message: new id; -2 the name exists; -1 no name
CREATE OR REPLACE FUNCTION com_mics_number_t_up_sp(m_location_mst_id integer DEFAULT NULL, m_misc_number_type citext DEFAULT NULL, m_issue_authority citext DEFAULT NULL,
  m_prefix citext DEFAULT 'N', m_status citext DEFAULT 'Y', m_editable_status citext DEFAULT 'Y', m_record_modified_count integer DEFAULT 0,
  m_entered_by citext DEFAULT NULL, m_machine_name citext DEFAULT NULL, OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  IF trim(coalesce(m_misc_number_type, '')) = '' THEN message := -1; RETURN; END IF;
  IF EXISTS (SELECT 1 FROM COM_MISC_NUMBER_TYPE_MST_T t WHERE t.Misc_Number_Type = trim(m_misc_number_type)::citext) THEN message := -2; RETURN; END IF;
  INSERT INTO COM_MISC_NUMBER_TYPE_MST_T AS t (Location_Mst_Id, Misc_Number_Type, Issue_Authority, Prefix, Status, Editable_Status, Record_Modified_Count, Entered_By, Machine_Name)
  VALUES (m_location_mst_id, trim(m_misc_number_type), m_issue_authority, m_prefix, m_status, m_editable_status, m_record_modified_count, m_entered_by, m_machine_name)
  RETURNING t.Misc_Number_Type_Id INTO message;
END $$;

CREATE OR REPLACE FUNCTION com_mics_number_t_update_issue(misc_number_type_id integer DEFAULT NULL, issue_authority citext DEFAULT NULL, m_prefix citext DEFAULT 'N', OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  UPDATE COM_MISC_NUMBER_TYPE_MST_T t SET Issue_Authority = issue_authority, Prefix = m_prefix, Modified_On = now(),
         Record_Modified_Count = coalesce(t.Record_Modified_Count, 0) + 1
  WHERE t.Misc_Number_Type_Id = misc_number_type_id;
  message := CASE WHEN FOUND THEN 1 ELSE 0 END;
END $$;

-- links a screen to a type (or refreshes the link). message: 1
CREATE OR REPLACE FUNCTION ctl_misc_no_type_to_scr_mst_ins_sp(m_misc_number_type_id integer DEFAULT NULL, location_mst_id integer DEFAULT NULL, screen_id integer DEFAULT NULL,
  m_screen_misc_no_type_status citext DEFAULT 'N', screen_mics_exp_status citext DEFAULT 'N', m_record_modified_count integer DEFAULT 0,
  m_entered_by citext DEFAULT NULL, m_modified_by citext DEFAULT NULL, m_machine_name citext DEFAULT NULL, OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  UPDATE CTL_MISC_NO_TYPE_TO_SCR_MST_T l SET Screen_Misc_No_Type_Status = m_screen_misc_no_type_status, Screen_Mics_Exp_Status = screen_mics_exp_status,
         Record_Modified_Count = coalesce(l.Record_Modified_Count, 0) + 1, Modified_By = m_modified_by, Modified_On = now(), Machine_Name = m_machine_name
  WHERE l.Misc_Number_Type_Id = m_misc_number_type_id AND l.Screen_Id = screen_id;
  IF NOT FOUND THEN
    INSERT INTO CTL_MISC_NO_TYPE_TO_SCR_MST_T (Misc_Number_Type_Id, Screen_Id, Location_Mst_Id, Screen_Misc_No_Type_Status, Screen_Mics_Exp_Status,
           Record_Modified_Count, Entered_By, Modified_By, Machine_Name)
    VALUES (m_misc_number_type_id, screen_id, location_mst_id, m_screen_misc_no_type_status, screen_mics_exp_status, 0, m_entered_by, m_modified_by, m_machine_name);
  END IF;
  message := 1;
END $$;

CREATE OR REPLACE FUNCTION ctl_misc_no_type_to_scr_mst_up_sp(m_misc_number_type_id integer DEFAULT NULL, location_mst_id integer DEFAULT NULL, screen_id integer DEFAULT NULL,
  m_screen_misc_no_type_status citext DEFAULT 'N', screen_mics_exp_status citext DEFAULT 'N', m_record_modified_count integer DEFAULT 0,
  m_entered_by citext DEFAULT NULL, m_modified_by citext DEFAULT NULL, m_machine_name citext DEFAULT NULL, OUT message integer)
LANGUAGE sql AS $$
  SELECT ctl_misc_no_type_to_scr_mst_ins_sp($1, $2, $3, $4, $5, $6, $7, $8, $9) $$;

-- always runs its DELETE: the page reads the rows-affected count (0 is fine)
CREATE OR REPLACE FUNCTION ctl_misc_no_type_to_scr_mst_del_sp(m_misc_number_type_id integer DEFAULT NULL, screen_id integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
  DELETE FROM CTL_MISC_NO_TYPE_TO_SCR_MST_T l WHERE l.Misc_Number_Type_Id = $1 AND l.Screen_Id = $2 $$;

-- message: 1 deleted; 0 students hold numbers of this type
CREATE OR REPLACE FUNCTION com_misc_number_type_mst_del_sp(m_misc_number_type_id integer DEFAULT NULL, m_location_mst_id integer DEFAULT NULL, OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  IF EXISTS (SELECT 1 FROM COM_STU_MISC_NO_DETL_MST_T d WHERE d.MiscNo_Type_Id = m_misc_number_type_id) THEN message := 0; RETURN; END IF;
  DELETE FROM CTL_MISC_NO_TYPE_TO_SCR_MST_T l WHERE l.Misc_Number_Type_Id = m_misc_number_type_id;
  DELETE FROM COM_MISC_NUMBER_TYPE_MST_T t WHERE t.Misc_Number_Type_Id = m_misc_number_type_id;
  message := CASE WHEN FOUND THEN 1 ELSE 0 END;
END $$;

-- ===== Parameters (lookups) =====
-- valuefield: "id~Editable~CodeLocked~UKLocked~ShortLocked~Global"
CREATE OR REPLACE FUNCTION com_lookup_valuefield(l COM_LOOKUP_MST_T) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT concat_ws('~', l.Lookup_Id, coalesce(l.Lookup_Editable_Status, 'Y'), coalesce(l.Lookup_Code_Locked, 'N'), coalesce(l.Lookup_UK_Locked, 'N'),
                   coalesce(l.Lookup_Short_Locked, 'N'), coalesce(l.Lookup_Global_Status, 'N')) $$;

-- the global lookups
CREATE OR REPLACE FUNCTION com_lookup_mst_global_get_all()
RETURNS TABLE (lookup_name citext, valuefield text) LANGUAGE sql AS $$
  SELECT l.Lookup_Name, com_lookup_valuefield(l) FROM COM_LOOKUP_MST_T l
  WHERE l.Status = 'Y' AND l.Lookup_Global_Status = 'Y' ORDER BY l.Lookup_Name $$;

CREATE OR REPLACE FUNCTION com_lookup_mst_get_all_sp(loc_id integer DEFAULT 0)
RETURNS TABLE (lookup_name citext, valuefield text, lookup_global_status citext, lookup_editable_status citext) LANGUAGE sql AS $$
  SELECT l.Lookup_Name, com_lookup_valuefield(l), coalesce(l.Lookup_Global_Status, 'N'), coalesce(l.Lookup_Editable_Status, 'Y') FROM COM_LOOKUP_MST_T l
  WHERE l.Status = 'Y' AND (coalesce($1, 0) = 0 OR l.Location_Mst_Id IS NULL OR l.Location_Mst_Id = $1) ORDER BY l.Lookup_Name $$;

CREATE OR REPLACE FUNCTION com_lookup_values_mst_get_col_sp(lookup_id integer DEFAULT 0)
RETURNS TABLE (lookup_code_length integer, lookup_uk_length integer, lookup_short_name_length integer, lookup_value_length integer,
               lookup_name citext, lookup_id integer) LANGUAGE sql AS $$
  SELECT l.Lookup_Code_Length, l.Lookup_UK_Length, l.Lookup_Short_Name_Length, l.Lookup_Value_Length, l.Lookup_Name, l.Lookup_Id
  FROM COM_LOOKUP_MST_T l WHERE l.Lookup_Id = $1 $$;

CREATE OR REPLACE FUNCTION com_lookup_values_get(lookup_name_id integer DEFAULT 0)
RETURNS TABLE (lookup_value_id integer, record_modified_count integer, location_mst_id integer, lookup_name_code citext, lookup_value_name citext,
               lookup_uk_spelling citext, lookup_short_name citext, status citext) LANGUAGE sql AS $$
  SELECT v.Lookup_Value_Id, coalesce(v.Record_Modified_Count, 0), v.Location_Mst_Id, v.Lookup_Name_Code, v.Lookup_Value_Name,
         v.Lookup_UK_Spelling, v.Lookup_Short_Name, coalesce(v.Status, 'Y')
  FROM COM_LOOKUP_VALUES_MST_T v WHERE v.Lookup_Id = $1 ORDER BY v.Lookup_Value_Order, v.Lookup_Value_Id $$;

CREATE OR REPLACE FUNCTION com_lookup_mst_get_group_id(m_lookup_id integer DEFAULT 0)
RETURNS TABLE (lookup_group_id integer) LANGUAGE sql AS $$
  SELECT coalesce(l.Lookup_Group_Id, 0) FROM COM_LOOKUP_MST_T l WHERE l.Lookup_Id = $1 $$;

-- message: the value id; -2 the code exists in this lookup; -1 no name
CREATE OR REPLACE FUNCTION com_lookup_values_mst_ins_sp(m_lookup_value_id integer DEFAULT 0, m_location_mst_id integer DEFAULT NULL, m_lookup_name_code citext DEFAULT NULL,
  m_lookup_id integer DEFAULT NULL, m_lookup_value_name citext DEFAULT NULL, m_lookup_uk_spelling citext DEFAULT NULL, m_lookup_short_name citext DEFAULT NULL,
  m_record_modified_count integer DEFAULT 1, m_modified_by citext DEFAULT NULL, m_machine_name citext DEFAULT NULL, m_entered_by citext DEFAULT NULL,
  global_status citext DEFAULT 'Y', status citext DEFAULT 'Y', OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  IF trim(coalesce(m_lookup_value_name, '')) = '' THEN message := -1; RETURN; END IF;
  IF trim(coalesce(m_lookup_name_code, '')) <> '' AND EXISTS (SELECT 1 FROM COM_LOOKUP_VALUES_MST_T v
       WHERE v.Lookup_Id = m_lookup_id AND v.Lookup_Name_Code = trim(m_lookup_name_code)::citext) THEN message := -2; RETURN; END IF;
  INSERT INTO COM_LOOKUP_VALUES_MST_T AS v (Lookup_Id, Location_Mst_Id, Lookup_Name_Code, Lookup_Value_Name, Lookup_UK_Spelling, Lookup_Short_Name,
         Lookup_Value_Order, Global_Status, Status, Record_Modified_Count, Entered_By, Modified_By, Modified_On, Machine_Name)
  VALUES (m_lookup_id, m_location_mst_id, trim(m_lookup_name_code), trim(m_lookup_value_name), m_lookup_uk_spelling, m_lookup_short_name,
         (SELECT coalesce(max(x.Lookup_Value_Order), 0) + 1 FROM COM_LOOKUP_VALUES_MST_T x WHERE x.Lookup_Id = m_lookup_id),
         coalesce(global_status, 'N'), coalesce(status, 'Y'), coalesce(m_record_modified_count, 1), m_entered_by, m_modified_by, now(), m_machine_name)
  RETURNING v.Lookup_Value_Id INTO message;
END $$;

CREATE OR REPLACE FUNCTION com_lookup_values_mst_up_sp(m_lookup_value_id integer DEFAULT 0, m_location_mst_id integer DEFAULT NULL, m_lookup_name_code citext DEFAULT NULL,
  m_lookup_id integer DEFAULT NULL, m_lookup_value_name citext DEFAULT NULL, m_lookup_uk_spelling citext DEFAULT NULL, m_lookup_short_name citext DEFAULT NULL,
  m_record_modified_count integer DEFAULT 1, m_modified_by citext DEFAULT NULL, m_machine_name citext DEFAULT NULL, m_entered_by citext DEFAULT NULL,
  global_status citext DEFAULT NULL, status citext DEFAULT 'Y', OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  IF trim(coalesce(m_lookup_value_name, '')) = '' THEN message := -1; RETURN; END IF;
  IF trim(coalesce(m_lookup_name_code, '')) <> '' AND EXISTS (SELECT 1 FROM COM_LOOKUP_VALUES_MST_T v
       WHERE v.Lookup_Id = m_lookup_id AND v.Lookup_Name_Code = trim(m_lookup_name_code)::citext AND v.Lookup_Value_Id <> m_lookup_value_id) THEN message := -2; RETURN; END IF;
  UPDATE COM_LOOKUP_VALUES_MST_T v SET Lookup_Name_Code = trim(m_lookup_name_code), Lookup_Value_Name = trim(m_lookup_value_name),
         Lookup_UK_Spelling = m_lookup_uk_spelling, Lookup_Short_Name = m_lookup_short_name, Status = coalesce(status, 'Y'),
         Record_Modified_Count = coalesce(m_record_modified_count, coalesce(v.Record_Modified_Count, 0) + 1), Modified_By = m_modified_by,
         Modified_On = now(), Machine_Name = m_machine_name
  WHERE v.Lookup_Value_Id = m_lookup_value_id RETURNING v.Lookup_Value_Id INTO message;
  message := coalesce(message, 0);
END $$;

-- ===== Order of lookup values and departments =====
CREATE OR REPLACE FUNCTION com_lookup_values_index_get(lookup_name_id integer DEFAULT 0)
RETURNS TABLE (lookup_value_name citext, lookup_value_id_new text) LANGUAGE sql AS $$
  SELECT v.Lookup_Value_Name, v.Lookup_Value_Id || '~' || coalesce(v.Record_Modified_Count, 0) FROM COM_LOOKUP_VALUES_MST_T v
  WHERE v.Lookup_Id = $1 ORDER BY v.Lookup_Value_Order, v.Lookup_Value_Id $$;

CREATE OR REPLACE FUNCTION com_lookup_values_index_sp(lookup_value_id integer DEFAULT NULL, lookup_value_order integer DEFAULT 0, record_modified_count integer DEFAULT NULL,
  modified_by citext DEFAULT NULL, machine_name citext DEFAULT NULL, OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  UPDATE COM_LOOKUP_VALUES_MST_T v SET Lookup_Value_Order = lookup_value_order, Record_Modified_Count = coalesce(record_modified_count, v.Record_Modified_Count),
         Modified_By = modified_by, Modified_On = now(), Machine_Name = machine_name
  WHERE v.Lookup_Value_Id = lookup_value_id;
  message := CASE WHEN FOUND THEN 1 ELSE 0 END;
END $$;

CREATE OR REPLACE FUNCTION com_department_order_up_sp(dept_mst_id integer DEFAULT NULL, dept_order integer DEFAULT 0, record_modified_count integer DEFAULT NULL,
  modified_by citext DEFAULT NULL, machine_name citext DEFAULT NULL, OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  UPDATE COM_DEPARTMENT_MST_T d SET Dept_Order = dept_order, Record_Modified_Count = coalesce(record_modified_count, d.Record_Modified_Count),
         Modified_By = modified_by, Modified_On = now(), Machine_Name = machine_name
  WHERE d.Dept_Mst_Id = dept_mst_id;
  message := CASE WHEN FOUND THEN 1 ELSE 0 END;
END $$;

-- ===== Diamond pictures (shapes are lookup 14 values; Shape_Code_Mst_Id = Lookup_Value_Id) =====
-- one row per picture image; a shape without a picture gives one row with Diamond_Picture_Mst_Id 0
CREATE OR REPLACE FUNCTION com_diamond_picture_mst_get_sp(lookup_name_code citext DEFAULT '')
RETURNS TABLE (diamond_picture_mst_id integer, record_modified_count integer, ctl_image_id integer, lookup_name_code citext, lookup_value_name citext,
               shape_code_mst_id integer, shape_1_name citext, shape_2_name citext, special_shape citext, cut_grade citext, angle citext,
               top_flag citext, default_flag citext, image_name citext) LANGUAGE sql AS $$
  SELECT coalesce(p.Diamond_Picture_Mst_Id, 0), coalesce(p.Record_Modified_Count, 0), i.CTL_Image_Id, v.Lookup_Name_Code, v.Lookup_Value_Name,
         v.Lookup_Value_Id, p.Shape_1_Name, p.Shape_2_Name, p.Special_Shape, p.Cut_Grade, p.Angle, i.Top_Flag, i.Default_Flag, i.Image_Name
  FROM COM_LOOKUP_VALUES_MST_T v
  LEFT JOIN COM_DIAMOND_PICTURE_MST_T p ON p.Shape_Code_Mst_Id = v.Lookup_Value_Id
  LEFT JOIN CTL_SHAPE_IMAGE_T i ON i.Diamond_Picture_Mst_Id = p.Diamond_Picture_Mst_Id
  WHERE v.Lookup_Id = 14 AND v.Lookup_Name_Code = $1 ORDER BY i.CTL_Image_Id $$;

-- message: new id; -2 the shape already has a picture
CREATE OR REPLACE FUNCTION com_diamond_picture_mst_ins_sp(m_entered_by citext DEFAULT NULL, m_shape_code_mst_id integer DEFAULT NULL, m_special_shape citext DEFAULT 'N',
  m_cut_grade citext DEFAULT 'N', m_angle citext DEFAULT 'N', m_diamond_name citext DEFAULT NULL, m_shape_1_name citext DEFAULT NULL, m_shape_2_name citext DEFAULT NULL,
  m_shape_3_name citext DEFAULT NULL, m_location_mst_id integer DEFAULT NULL, m_record_modified_count integer DEFAULT 0, m_modified_by citext DEFAULT NULL,
  m_machine_name citext DEFAULT NULL, OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  IF EXISTS (SELECT 1 FROM COM_DIAMOND_PICTURE_MST_T p WHERE p.Shape_Code_Mst_Id = m_shape_code_mst_id) THEN message := -2; RETURN; END IF;
  INSERT INTO COM_DIAMOND_PICTURE_MST_T AS p (Shape_Code_Mst_Id, Location_Mst_Id, Special_Shape, Cut_Grade, Angle, Diamond_Name, Shape_1_Name, Shape_2_Name,
         Shape_3_Name, Record_Modified_Count, Entered_By, Modified_By, Modified_On, Machine_Name)
  VALUES (m_shape_code_mst_id, m_location_mst_id, m_special_shape, m_cut_grade, m_angle, m_diamond_name, nullif(m_shape_1_name, ''), nullif(m_shape_2_name, ''),
         nullif(m_shape_3_name, ''), m_record_modified_count, m_entered_by, m_modified_by, now(), m_machine_name)
  RETURNING p.Diamond_Picture_Mst_Id INTO message;
END $$;

-- message: the id
CREATE OR REPLACE FUNCTION com_diamond_picture_mst_up_sp(m_diamond_picture_mst_id integer DEFAULT NULL, m_shape_code_mst_id integer DEFAULT NULL, m_special_shape citext DEFAULT 'N',
  m_cut_grade citext DEFAULT 'N', m_angle citext DEFAULT 'N', m_diamond_name citext DEFAULT NULL, m_shape_1_name citext DEFAULT NULL, m_shape_2_name citext DEFAULT NULL,
  m_shape_3_name citext DEFAULT NULL, m_location_mst_id integer DEFAULT NULL, m_record_modified_count integer DEFAULT 0, m_modified_by citext DEFAULT NULL,
  m_machine_name citext DEFAULT NULL, OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  UPDATE COM_DIAMOND_PICTURE_MST_T p SET Special_Shape = m_special_shape, Cut_Grade = m_cut_grade, Angle = m_angle,
         Diamond_Name = m_diamond_name, Shape_1_Name = nullif(m_shape_1_name, ''), Shape_2_Name = nullif(m_shape_2_name, ''), Shape_3_Name = nullif(m_shape_3_name, ''),
         Location_Mst_Id = m_location_mst_id, Record_Modified_Count = m_record_modified_count, Modified_By = m_modified_by, Modified_On = now(), Machine_Name = m_machine_name
  WHERE p.Diamond_Picture_Mst_Id = m_diamond_picture_mst_id RETURNING p.Diamond_Picture_Mst_Id INTO message;
  message := coalesce(message, 0);
END $$;

-- adds a picture image. message: new id; 0 no image name (nothing added)
CREATE OR REPLACE FUNCTION ctl_shape_image_t_sp(m_image_name citext DEFAULT NULL, m_top_flag citext DEFAULT 'Y', m_diamond_picture_mst_id integer DEFAULT NULL,
  m_shape_code_mst_id integer DEFAULT NULL, m_location_mst_id integer DEFAULT NULL, m_shape citext DEFAULT NULL, m_default_flag citext DEFAULT 'N', OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  IF trim(coalesce(m_image_name, '')) = '' THEN message := 0; RETURN; END IF;
  IF m_default_flag = 'Y' THEN
    UPDATE CTL_SHAPE_IMAGE_T i SET Default_Flag = 'N' WHERE i.Diamond_Picture_Mst_Id = m_diamond_picture_mst_id AND i.Top_Flag = m_top_flag;
  END IF;
  INSERT INTO CTL_SHAPE_IMAGE_T AS i (Diamond_Picture_Mst_Id, Shape_Code_Mst_Id, Location_Mst_Id, Image_Name, Shape, Top_Flag, Default_Flag)
  VALUES (m_diamond_picture_mst_id, m_shape_code_mst_id, m_location_mst_id, m_image_name, m_shape, coalesce(m_top_flag, 'Y'), coalesce(m_default_flag, 'N'))
  RETURNING i.CTL_Image_Id INTO message;
END $$;

CREATE OR REPLACE FUNCTION ctl_shape_image_up_sp(m_ctl_image_id integer DEFAULT NULL, m_diamond_picture_mst_id integer DEFAULT NULL, m_shape_code_mst_id integer DEFAULT NULL,
  m_location_mst_id integer DEFAULT NULL, m_shape citext DEFAULT NULL, m_default_flag citext DEFAULT 'N', OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  UPDATE CTL_SHAPE_IMAGE_T i SET Default_Flag = coalesce(m_default_flag, 'N'), Shape = coalesce(m_shape, i.Shape)
  WHERE i.CTL_Image_Id = m_ctl_image_id RETURNING i.CTL_Image_Id INTO message;
  message := coalesce(message, 0);
END $$;

-- ===== Seed rows for these screens ===== (once)
DO $seed$ BEGIN IF NOT EXISTS (SELECT 1 FROM COM_LOOKUP_MST_T WHERE Lookup_Id = 60) THEN
UPDATE SEC_SCREEN_MST_T SET Misc_Status = 'Y' WHERE Screen_Id IN (2100, 2300);
UPDATE SEC_SCREEN_MST_T SET Menu_Status = 'Y' WHERE Screen_Id = 1300;

INSERT INTO COM_LOOKUP_MST_T (Lookup_Id, Lookup_Name, Lookup_Global_Status, Lookup_Editable_Status, Lookup_Code_Locked, Lookup_Code_Length, Lookup_UK_Length, Lookup_Short_Name_Length, Lookup_Value_Length, Location_Mst_Id) VALUES
 (60, 'Course Level', 'N', 'Y', 'N', 10, 50, 10, 50, 1),
 (61, 'Document Type', 'Y', 'Y', 'N', 10, 50, 10, 50, 1);
PERFORM setval(pg_get_serial_sequence('com_lookup_mst_t', 'lookup_id'), (SELECT max(Lookup_Id) FROM COM_LOOKUP_MST_T));
INSERT INTO COM_LOOKUP_VALUES_MST_T (Lookup_Id, Location_Mst_Id, Lookup_Name_Code, Lookup_Value_Name, Lookup_Short_Name, Lookup_Value_Order, Global_Status, Entered_By) VALUES
 (60, 1, 'BAS', 'Basic', 'B', 1, 'N', 'admin'), (60, 1, 'ADV', 'Advanced', 'A', 2, 'N', 'admin'), (60, 1, 'EXP', 'Expert', 'E', 3, 'N', 'admin'),
 (61, 1, 'PAS', 'Passport', 'P', 1, 'Y', 'admin'), (61, 1, 'IDC', 'Identity Card', 'I', 2, 'Y', 'admin');

INSERT INTO COM_DEPARTMENT_MST_T (Location_Mst_Id, Dept_Code, Dept_Name, Default_Flag, Mobile, Dept_Order, Entered_By) VALUES
 (1, 'SAL', 'Sales', 'Y', '0470 11 22 33', 3, 'admin');

INSERT INTO CTL_CONFIG_COMMENT_MST_T (Location_Mst_Id, Comment_Type, Comment_Name, Comment_Desc, Default_Flag, Entered_By) VALUES
 (1, 10, 'Standard', E'Payment within 30 days.\r\nThank you for your order.\r\n\r\n', 'Y', 'admin'),
 (1, 10, 'Reminder', E'This invoice is overdue.\r\nPlease pay now.\r\n\r\n', 'N', 'admin'),
 (1, 11, 'Certificate', E'Awarded for completing the course.\r\n\r\n\r\n', 'Y', 'admin');

INSERT INTO COM_MISC_NUMBER_TYPE_MST_T (Location_Mst_Id, Misc_Number_Type, Issue_Authority, Prefix, Entered_By) VALUES
 (1, 'Passport No', 'Government', 'N', 'admin'), (1, 'Driving Licence', 'Transport Authority', 'Y', 'admin');
INSERT INTO CTL_MISC_NO_TYPE_TO_SCR_MST_T (Misc_Number_Type_Id, Screen_Id, Location_Mst_Id, Screen_Misc_No_Type_Status, Screen_Mics_Exp_Status, Entered_By)
 SELECT t.Misc_Number_Type_Id, 2100, 1, 'Y', 'Y', 'admin' FROM COM_MISC_NUMBER_TYPE_MST_T t WHERE t.Misc_Number_Type = 'Passport No';

INSERT INTO COM_DIAMOND_PICTURE_MST_T (Shape_Code_Mst_Id, Location_Mst_Id, Special_Shape, Cut_Grade, Angle, Shape_1_Name, Shape_2_Name, Entered_By) VALUES
 (1001, 1, 'N', 'Y', 'Y', 'RB_top.swf', 'RB_bottom.swf', '1'), (1003, 1, 'N', 'N', 'N', 'OV_top.swf', 'OV_bottom.swf', '1'),
 (1005, 1, 'N', 'Y', 'N', 'EM_top.swf', 'EM_bottom.swf', '1');
INSERT INTO CTL_SHAPE_IMAGE_T (Diamond_Picture_Mst_Id, Shape_Code_Mst_Id, Location_Mst_Id, Image_Name, Shape, Top_Flag, Default_Flag)
 SELECT p.Diamond_Picture_Mst_Id, p.Shape_Code_Mst_Id, 1, x.n, v.Lookup_Value_Name, x.t, 'Y'
 FROM COM_DIAMOND_PICTURE_MST_T p JOIN COM_LOOKUP_VALUES_MST_T v ON v.Lookup_Value_Id = p.Shape_Code_Mst_Id
 CROSS JOIN LATERAL (VALUES (p.Shape_1_Name, 'Y'), (p.Shape_2_Name, 'N')) x(n, t) ORDER BY p.Diamond_Picture_Mst_Id, x.t DESC;
END IF; END $seed$;
