SET check_function_bodies = off;
-- Sign-in, menu, users, user groups and group rights.

-- role ids from a comma list ("39,41")
CREATE OR REPLACE FUNCTION sec_role_list(roles citext) RETURNS integer[] LANGUAGE sql IMMUTABLE AS $$
  SELECT coalesce(array_agg(trim(x)::integer), '{}') FROM unnest(string_to_array(roles::text, ',')) x WHERE trim(x) ~ '^[0-9]+$' $$;

-- screens of a module (and of a screen type given by its name, when one is given)
CREATE OR REPLACE FUNCTION sec_module_screens(moduleid bigint, screentype citext) RETURNS SETOF integer LANGUAGE sql STABLE AS $$
  SELECT s.Screen_Id FROM SEC_SCREEN_MST_T s LEFT JOIN COM_LOOKUP_VALUES_MST_T t ON t.Lookup_Value_Id = s.Screen_Type_Id
  WHERE s.Module_Id = moduleid AND (coalesce(screentype, '') = '' OR t.Lookup_Value_Name = screentype) $$;

-- ===== Login, master page, rights =====
CREATE OR REPLACE FUNCTION get_loginuser_details(user_name citext DEFAULT NULL, user_pwd citext DEFAULT NULL)
RETURNS TABLE (user_id integer, username citext, user_login_name citext, user_role_id text, school_mst_id text,
               user_status_type_id integer, form_name citext, record_modified_count integer) LANGUAGE sql AS $$
  SELECT u.User_Id, coalesce(u.Username, u.User_Login_Name), u.User_Login_Name,
         (SELECT coalesce(string_agg(r.User_Role_Id::text, ',' ORDER BY r.User_Role_Id), '') FROM SEC_USER_TO_USER_ROLE_MST_T r WHERE r.User_Id = u.User_Id),
         (SELECT coalesce(string_agg(s.Sch_Mst_Id::text, '_' ORDER BY s.Sch_Mst_Id), '') FROM SEC_USER_TO_SCHOOL_MST_T s WHERE s.User_Id = u.User_Id),
         u.User_Status_Type_Id, sc.Form_Name, coalesce(u.Record_Modified_Count, 0)
  FROM SEC_USER_MST_T u LEFT JOIN SEC_SCREEN_MST_T sc ON sc.Screen_Id = u.Default_Screen
  WHERE u.User_Login_Name = user_name AND u.User_Login_Password = user_pwd $$;

CREATE OR REPLACE FUNCTION sec_user_role_for_user_get_sp(user_id bigint DEFAULT 0)
RETURNS TABLE (user_role_id integer) LANGUAGE sql AS $$
  SELECT r.User_Role_Id FROM SEC_USER_TO_USER_ROLE_MST_T r WHERE r.User_Id = $1 ORDER BY r.User_Role_Id $$;

CREATE OR REPLACE FUNCTION get_loginuser_screens(user_role citext DEFAULT NULL)
RETURNS TABLE (sub_module integer, group_id integer, form_name citext, screen_name citext) LANGUAGE sql AS $$
  SELECT s.Sub_Module, s.Group_Id, s.Form_Name, s.Screen_Name FROM SEC_SCREEN_MST_T s
  WHERE s.Menu_Status = 'Y' AND EXISTS (SELECT 1 FROM SEC_USER_ROLE_ACTION_MST_T a
        WHERE a.Screen_Id = s.Screen_Id AND a.User_Role_Id = ANY (sec_role_list(user_role)))
  ORDER BY s.Sub_Module, s.Group_Id, s.Screen_Order, s.Screen_Id $$;

CREATE OR REPLACE FUNCTION sec_user_role_action_mst_get(screen_id bigint DEFAULT 0, user_role_id citext DEFAULT NULL)
RETURNS TABLE (action_id integer) LANGUAGE sql AS $$
  SELECT DISTINCT a.Action_Id FROM SEC_USER_ROLE_ACTION_MST_T a
  WHERE a.Screen_Id = $1 AND a.User_Role_Id = ANY (sec_role_list($2)) ORDER BY 1 $$;

CREATE OR REPLACE FUNCTION sec_user_pwd_up_sp(m_user_id integer DEFAULT NULL, m_login_password citext DEFAULT NULL, m_rmc integer DEFAULT NULL,
  m_modified_by citext DEFAULT NULL, m_location_mst_id integer DEFAULT NULL, m_machine_name citext DEFAULT NULL, OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  UPDATE SEC_USER_MST_T SET User_Login_Password = m_login_password, Record_Modified_Count = m_rmc, Modified_By = m_modified_by,
         Modified_On = now(), Machine_Name = m_machine_name WHERE User_Id = m_user_id;
  message := CASE WHEN FOUND THEN m_user_id ELSE 0 END;
END $$;

-- ===== User.aspx =====
DROP TYPE IF EXISTS sec_user_row CASCADE;
CREATE TYPE sec_user_row AS (user_id integer, user_login_name citext);
DROP TYPE IF EXISTS sec_user_dtl_row CASCADE;
CREATE TYPE sec_user_dtl_row AS (user_id integer, user_login_name citext, user_login_password citext, user_status_type_id integer,
  default_screen integer, default_tab integer, rmc integer, school_mst_id text);
DROP TYPE IF EXISTS sec_user_role_row CASCADE;
CREATE TYPE sec_user_role_row AS (userroleid integer, userrolename citext, userroledescription citext, rmc integer);
CREATE OR REPLACE FUNCTION sec_user_mst_search_sp(username citext DEFAULT '', user_id bigint DEFAULT 0, status integer DEFAULT 0)
RETURNS SETOF sec_user_row LANGUAGE sql AS $$
  SELECT u.User_Id, u.User_Login_Name FROM SEC_USER_MST_T u
  WHERE (coalesce($1, '') = '' OR u.User_Login_Name LIKE $1 || '%') AND (coalesce($2, 0) = 0 OR u.User_Id = $2)
    AND (coalesce($3, 0) = 0 OR u.User_Status_Type_Id = $3)
  ORDER BY u.User_Login_Name $$;

CREATE OR REPLACE FUNCTION sec_user_mst_get_sp(username citext DEFAULT '', user_id bigint DEFAULT 0, status integer DEFAULT 0)
RETURNS SETOF sec_user_dtl_row LANGUAGE sql AS $$
  SELECT u.User_Id, u.User_Login_Name, u.User_Login_Password, u.User_Status_Type_Id, u.Default_Screen, coalesce(u.Default_Tab, 0),
         coalesce(u.Record_Modified_Count, 0),
         (SELECT coalesce(string_agg(s.Sch_Mst_Id::text, '_' ORDER BY s.Sch_Mst_Id), '') FROM SEC_USER_TO_SCHOOL_MST_T s WHERE s.User_Id = u.User_Id)
  FROM SEC_USER_MST_T u
  WHERE (coalesce($1, '') = '' OR u.User_Login_Name = $1) AND (coalesce($2, 0) = 0 OR u.User_Id = $2)
    AND (coalesce($3, 0) = 0 OR u.User_Status_Type_Id = $3)
  ORDER BY u.User_Id $$;

CREATE OR REPLACE FUNCTION sp_sec_screen_mst_get_sp() RETURNS TABLE (screen_name citext, screen_id integer) LANGUAGE sql AS $$
  SELECT s.Screen_Name, s.Screen_Id FROM SEC_SCREEN_MST_T s WHERE s.Menu_Status = 'Y' ORDER BY s.Screen_Name $$;

CREATE OR REPLACE FUNCTION sec_user_role_mst_id_get_sp(userroleid bigint DEFAULT 0)
RETURNS TABLE (user_role_id integer, user_role_name citext, selected integer) LANGUAGE sql AS $$
  SELECT r.User_Role_Id, r.User_Role_Name, 0 FROM SEC_USER_ROLE_MST_T r
  WHERE coalesce($1, 0) = 0 OR r.User_Role_Id = $1 ORDER BY r.User_Role_Name $$;

CREATE OR REPLACE FUNCTION user_to_user_role_for_user_mst_get_sp(user_id bigint DEFAULT 0)
RETURNS TABLE (user_role_id integer, user_role_name citext, selected integer) LANGUAGE sql AS $$
  SELECT r.User_Role_Id, r.User_Role_Name,
         CASE WHEN EXISTS (SELECT 1 FROM SEC_USER_TO_USER_ROLE_MST_T x WHERE x.User_Role_Id = r.User_Role_Id AND x.User_Id = $1) THEN 1 ELSE 0 END
  FROM SEC_USER_ROLE_MST_T r ORDER BY r.User_Role_Name $$;

CREATE OR REPLACE FUNCTION sec_user_to_department_mst_get_sp(user_id bigint DEFAULT 0, departmentid bigint DEFAULT 0)
RETURNS TABLE (department_id integer, department_name citext, selected integer, default_flag integer, rmc integer) LANGUAGE sql AS $$
  SELECT d.Dept_Mst_Id, d.Dept_Name, CASE WHEN x.User_Id IS NULL THEN 0 ELSE 1 END, CASE WHEN x.Default_Flag = 'Y' THEN 1 ELSE 0 END,
         coalesce(x.Record_Modified_Count, 0)
  FROM COM_DEPARTMENT_MST_T d LEFT JOIN SEC_USER_TO_DEPARTMENT_MST_T x ON x.Dept_Mst_Id = d.Dept_Mst_Id AND x.User_Id = $1
  WHERE coalesce($2, 0) = 0 OR d.Dept_Mst_Id = $2 ORDER BY d.Dept_Order, d.Dept_Name $$;

-- users already holding this login name (or this employee)
CREATE OR REPLACE FUNCTION sec_user_emp_check_sp(empid citext DEFAULT '', location_mst_id integer DEFAULT 0, login_name citext DEFAULT '')
RETURNS TABLE ("count" integer) LANGUAGE sql AS $$
  SELECT count(*)::integer FROM SEC_USER_MST_T u
  WHERE u.User_Login_Name = $3 OR (coalesce($1, '') ~ '^[0-9]+$' AND u.Employee_Id = $1::text::integer) $$;

CREATE OR REPLACE FUNCTION sec_user_schools_set(uid integer, sch_mst_id citext) RETURNS void LANGUAGE sql AS $$
  DELETE FROM SEC_USER_TO_SCHOOL_MST_T t WHERE t.User_Id = $1;
  INSERT INTO SEC_USER_TO_SCHOOL_MST_T (User_Id, Sch_Mst_Id)
  SELECT DISTINCT $1, trim(x)::integer FROM unnest(string_to_array(coalesce($2, '')::text, '_')) x WHERE trim(x) ~ '^[0-9]+$' $$;

CREATE OR REPLACE FUNCTION sec_user_mst_ins_sp(login_name citext DEFAULT NULL, login_password citext DEFAULT NULL, user_status_id integer DEFAULT NULL,
  grp_id citext DEFAULT NULL, entered_by citext DEFAULT NULL, modified_by citext DEFAULT NULL, machine_name citext DEFAULT NULL,
  rmc integer DEFAULT 1, location_id integer DEFAULT NULL, default_screen integer DEFAULT 0, sch_mst_id citext DEFAULT NULL, OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  -- a default page must be a screen the chosen groups have rights on
  IF coalesce(default_screen, 0) <> 0 AND NOT EXISTS (SELECT 1 FROM SEC_USER_ROLE_ACTION_MST_T a
       WHERE a.Screen_Id = default_screen AND a.User_Role_Id = ANY (sec_role_list(grp_id))) THEN
    message := -999; RETURN;
  END IF;
  INSERT INTO SEC_USER_MST_T (User_Login_Name, User_Login_Password, Username, User_Status_Type_Id, Default_Screen, Location_Mst_Id,
         Record_Modified_Count, Entered_By, Modified_By, Modified_On, Machine_Name)
  VALUES (login_name, login_password, login_name, coalesce(user_status_id, 1), coalesce(default_screen, 0), location_id,
         rmc, entered_by, modified_by, now(), machine_name)
  RETURNING User_Id INTO message;
  PERFORM sec_user_schools_set(message, sch_mst_id);
END $$;

CREATE OR REPLACE FUNCTION sec_user_mst_up_s_sp(user_id integer DEFAULT NULL, login_name citext DEFAULT NULL, user_status_id citext DEFAULT NULL,
  modified_by citext DEFAULT NULL, rmc integer DEFAULT NULL, location_id integer DEFAULT NULL, default_screen integer DEFAULT 0,
  sch_mst_id citext DEFAULT NULL, OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  UPDATE SEC_USER_MST_T u SET User_Login_Name = coalesce(login_name, u.User_Login_Name),
         User_Status_Type_Id = coalesce(nullif(user_status_id, '')::text::integer, u.User_Status_Type_Id),
         Default_Screen = coalesce(default_screen, 0), Record_Modified_Count = rmc, Location_Mst_Id = location_id,
         Modified_By = modified_by, Modified_On = now()
  WHERE u.User_Id = $1;
  IF NOT FOUND THEN message := -1; RETURN; END IF;
  PERFORM sec_user_schools_set($1, sch_mst_id);
  message := $1;
END $$;

CREATE OR REPLACE FUNCTION sec_user_mst_up_sp(user_id integer DEFAULT NULL, login_name citext DEFAULT NULL, login_password citext DEFAULT NULL,
  user_status_id citext DEFAULT NULL, modified_by citext DEFAULT NULL, rmc integer DEFAULT NULL, location_id integer DEFAULT NULL,
  default_screen integer DEFAULT 0, sch_mst_id citext DEFAULT NULL, OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  message := sec_user_mst_up_s_sp($1, login_name, user_status_id, modified_by, rmc, location_id, default_screen, sch_mst_id);
  IF message > 0 AND coalesce(login_password, '') <> '' THEN
    UPDATE SEC_USER_MST_T u SET User_Login_Password = login_password WHERE u.User_Id = $1;
  END IF;
END $$;

CREATE OR REPLACE FUNCTION sec_user_mst_del_sp(user_id citext DEFAULT NULL, OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
DECLARE uid integer := nullif($1, '')::text::integer; BEGIN
  DELETE FROM SEC_USER_TO_SCHOOL_MST_T t WHERE t.User_Id = uid;
  DELETE FROM SEC_USER_TO_DEPARTMENT_MST_T t WHERE t.User_Id = uid;
  DELETE FROM SEC_USER_MST_T t WHERE t.User_Id = uid;
  message := CASE WHEN FOUND THEN uid ELSE 0 END;
END $$;

CREATE OR REPLACE FUNCTION sec_user_to_user_role_mst_del1_sp(user_id citext DEFAULT NULL, OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  DELETE FROM SEC_USER_TO_USER_ROLE_MST_T t WHERE t.User_Id = nullif($1, '')::text::integer;
  GET DIAGNOSTICS message = ROW_COUNT;
END $$;

CREATE OR REPLACE FUNCTION sec_user_to_user_role_mst_ins_sp(user_role_id integer DEFAULT NULL, user_id integer DEFAULT NULL,
  user_user_role_status citext DEFAULT 'Y', entered_by citext DEFAULT NULL, modified_by citext DEFAULT NULL, location_id integer DEFAULT NULL,
  machine_name citext DEFAULT NULL, OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  INSERT INTO SEC_USER_TO_USER_ROLE_MST_T (User_Role_Id, User_Id, User_User_Role_Status, Location_Mst_Id, Entered_By, Modified_By, Modified_On, Machine_Name)
  VALUES ($1, $2, user_user_role_status, location_id, entered_by, modified_by, now(), machine_name)
  RETURNING User_User_Role_Id INTO message;
END $$;

-- ===== User_Group.aspx =====
CREATE OR REPLACE FUNCTION user_role_mst_get_sp(userroleid bigint DEFAULT 0, username citext DEFAULT '')
RETURNS SETOF sec_user_role_row LANGUAGE sql AS $$
  SELECT r.User_Role_Id, r.User_Role_Name, coalesce(r.User_Role_Description, ''), coalesce(r.Record_Modified_Count, 0)
  FROM SEC_USER_ROLE_MST_T r
  WHERE (coalesce($1, 0) = 0 OR r.User_Role_Id = $1) AND (coalesce($2, '') = '' OR r.User_Role_Name = $2)
  ORDER BY r.User_Role_Name $$;

-- 0: every user (unticked); a role: the users of that role
CREATE OR REPLACE FUNCTION user_to_user_role_mst_get_sp(user_role_id bigint DEFAULT 0)
RETURNS TABLE (userid integer, username citext, selected integer) LANGUAGE sql AS $$
  SELECT u.User_Id, u.User_Login_Name, CASE WHEN coalesce($1, 0) = 0 THEN 0 ELSE 1 END FROM SEC_USER_MST_T u
  WHERE coalesce($1, 0) = 0 OR EXISTS (SELECT 1 FROM SEC_USER_TO_USER_ROLE_MST_T x WHERE x.User_Id = u.User_Id AND x.User_Role_Id = $1)
  ORDER BY u.User_Login_Name $$;

CREATE OR REPLACE FUNCTION sec_user_role_mst_ins_sp(user_role_name citext DEFAULT NULL, user_role_description citext DEFAULT NULL,
  entered_by citext DEFAULT NULL, modified_by citext DEFAULT NULL, machine_name citext DEFAULT NULL, user_role_system citext DEFAULT 'N',
  location_id integer DEFAULT NULL, rmc integer DEFAULT 1, OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  INSERT INTO SEC_USER_ROLE_MST_T (User_Role_Name, User_Role_Description, User_Role_System, Location_Mst_Id, Record_Modified_Count,
         Entered_By, Modified_By, Modified_On, Machine_Name)
  VALUES ($1, $2, coalesce($6, 'N'), location_id, rmc, entered_by, modified_by, now(), machine_name)
  RETURNING User_Role_Id INTO message;
END $$;

CREATE OR REPLACE FUNCTION sec_user_role_mst_upd_sp(user_role_id integer DEFAULT NULL, user_role_name citext DEFAULT NULL,
  user_role_description citext DEFAULT NULL, entered_by citext DEFAULT NULL, modified_by citext DEFAULT NULL,
  user_role_system citext DEFAULT NULL, rmc integer DEFAULT NULL, OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  UPDATE SEC_USER_ROLE_MST_T r SET User_Role_Name = coalesce($2, r.User_Role_Name), User_Role_Description = $3,
         Record_Modified_Count = rmc, Modified_By = modified_by, Modified_On = now()
  WHERE r.User_Role_Id = $1;
  message := CASE WHEN FOUND THEN $1 ELSE -1 END;
END $$;

CREATE OR REPLACE FUNCTION sec_user_to_user_role_mst_del_sp(user_role_id citext DEFAULT NULL, OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  DELETE FROM SEC_USER_TO_USER_ROLE_MST_T t WHERE t.User_Role_Id = nullif($1, '')::text::integer;
  GET DIAGNOSTICS message = ROW_COUNT;
END $$;

CREATE OR REPLACE FUNCTION sec_user_role_action_del_sp(user_role_id citext DEFAULT NULL, OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  DELETE FROM SEC_USER_ROLE_ACTION_MST_T t WHERE t.User_Role_Id = nullif($1, '')::text::integer;
  GET DIAGNOSTICS message = ROW_COUNT;
END $$;

-- a system group (the super user) is not deleted
CREATE OR REPLACE FUNCTION sec_user_role_mst_del_sp(user_role_id citext DEFAULT NULL, OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
DECLARE rid integer := nullif($1, '')::text::integer; BEGIN
  DELETE FROM SEC_USER_ROLE_MST_T t WHERE t.User_Role_Id = rid AND coalesce(t.User_Role_System, 'N') <> 'Y';
  message := CASE WHEN FOUND THEN rid ELSE -1 END;
END $$;

-- ===== UserGroup_Rights.aspx =====
CREATE OR REPLACE FUNCTION sec_module_mst_get_sp() RETURNS TABLE (module_name citext, module_id integer) LANGUAGE sql AS $$
  SELECT m.Module_Name, m.Module_Id FROM SEC_MODULE_MST_T m WHERE m.Status = 'Y' ORDER BY m.Module_Order, m.Module_Id $$;

CREATE OR REPLACE FUNCTION com_lookup_values_get_sp(lookupid integer DEFAULT 0)
RETURNS TABLE (lookupvaluename citext, lookupvalueid integer) LANGUAGE sql AS $$
  SELECT v.Lookup_Value_Name, v.Lookup_Value_Id FROM COM_LOOKUP_VALUES_MST_T v
  WHERE v.Lookup_Id = $1 AND v.Status = 'Y' ORDER BY v.Lookup_Value_Order, v.Lookup_Value_Id $$;

CREATE OR REPLACE FUNCTION sec_action_to_screen_mst_get_sp(moduleid bigint DEFAULT 0, screentype citext DEFAULT NULL)
RETURNS TABLE (actionname citext) LANGUAGE sql AS $$
  SELECT a.Action_Name FROM SEC_ACTION_MST_T a
  WHERE EXISTS (SELECT 1 FROM SEC_ACTION_TO_SCREEN_MST_T x WHERE x.Action_Id = a.Action_Id AND x.Screen_Id IN (SELECT sec_module_screens($1, $2)))
  ORDER BY a.Action_Id $$;

CREATE OR REPLACE FUNCTION sec_user_role_to_action_to_screen_mst_get_sp(moduleid bigint DEFAULT 0, screentype citext DEFAULT NULL, userroleid bigint DEFAULT 0)
RETURNS TABLE (screen_id integer, screen_name citext, action_id integer, action_status citext, role_status citext) LANGUAGE sql AS $$
  SELECT s.Screen_Id, s.Screen_Name, x.Action_Id, coalesce(x.Action_Status, 'Y'),
         CASE WHEN EXISTS (SELECT 1 FROM SEC_USER_ROLE_ACTION_MST_T r WHERE r.User_Role_Id = $3 AND r.Screen_Id = s.Screen_Id
                           AND r.Action_Id = x.Action_Id) THEN 'Y' ELSE 'N' END::citext
  FROM SEC_SCREEN_MST_T s JOIN SEC_ACTION_TO_SCREEN_MST_T x ON x.Screen_Id = s.Screen_Id
  WHERE s.Screen_Id IN (SELECT sec_module_screens($1, $2))
  ORDER BY s.Screen_Id, x.Action_Id $$;

CREATE OR REPLACE FUNCTION sec_user_role_action_count_sp(moduleid bigint DEFAULT 0, screentype citext DEFAULT NULL, userroleid bigint DEFAULT 0)
RETURNS TABLE (cnt integer) LANGUAGE sql AS $$
  SELECT count(*)::integer FROM SEC_USER_ROLE_ACTION_MST_T r
  WHERE r.User_Role_Id = $3 AND r.Screen_Id IN (SELECT sec_module_screens($1, $2)) $$;

CREATE OR REPLACE FUNCTION sec_user_role_action_mst_del_sp(roleid integer DEFAULT NULL, moduleid integer DEFAULT NULL, screentype citext DEFAULT NULL,
  OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  DELETE FROM SEC_USER_ROLE_ACTION_MST_T r WHERE r.User_Role_Id = roleid AND r.Screen_Id IN (SELECT sec_module_screens(moduleid, screentype));
  GET DIAGNOSTICS message = ROW_COUNT;
END $$;

CREATE OR REPLACE FUNCTION sec_user_role_action_mst_ins(m_user_role_id integer DEFAULT NULL, m_screen_id integer DEFAULT NULL,
  m_action_id integer DEFAULT NULL, m_entered_by citext DEFAULT NULL, m_modified_by citext DEFAULT NULL, machine_name citext DEFAULT NULL,
  location_mst_id integer DEFAULT NULL, OUT message integer)
LANGUAGE plpgsql AS $$ #variable_conflict use_variable
BEGIN
  INSERT INTO SEC_USER_ROLE_ACTION_MST_T (User_Role_Id, Screen_Id, Action_Id, Location_Mst_Id, Entered_By, Modified_By, Modified_On, Machine_Name)
  VALUES (m_user_role_id, m_screen_id, m_action_id, location_mst_id, m_entered_by, m_modified_by, now(), machine_name)
  RETURNING User_Role_Action_Id INTO message;
END $$;

-- a school for the users' school list (id clear of other seeds)
INSERT INTO COM_SYTANIX_SCHOOL_MST_T (SCH_MST_ID, Location_Mst_Id, SCHOOL_NAME, SCHOOL_LOC, Entered_By)
VALUES (901, 1, 'Head Office School', 'Head Office', 'admin') ON CONFLICT DO NOTHING;
