-- The tables and functions that the program's stored-procedure calls reach, in PostgreSQL.
-- Loaded afresh by db/setup.sh.

-- Mapping rows, in insertion order. In the confirmation the action is the outbound path.
CREATE TABLE eai_transformation_mapping (
    mapping_id serial PRIMARY KEY,
    sender text NOT NULL,
    schema_type text NOT NULL,
    action text NOT NULL,
    process_name text NOT NULL,
    process_value text NOT NULL
);

CREATE FUNCTION usp_EAI_Select_Outbound_Confirmation(p_sender text, p_schema_type text, p_outbound_path text)
RETURNS TABLE (process_name text, process_value text) AS $$
    SELECT m.process_name, m.process_value FROM eai_transformation_mapping m
    WHERE m.sender = p_sender AND m.schema_type = p_schema_type AND m.action = p_outbound_path
    ORDER BY m.mapping_id
$$ LANGUAGE sql;

-- Branches, read by the DS*, SD*, ZS* and TS* rules.
CREATE TABLE branch (
    branch_code integer PRIMARY KEY,
    branch_name text,
    branch_phone text,
    branch_address1 text,
    branch_address2 text,
    branch_city text,
    branch_state text,
    branch_zip text
);

CREATE FUNCTION getbranch(p_branch_code integer) RETURNS SETOF branch AS $$
    SELECT * FROM branch WHERE branch_code = p_branch_code
$$ LANGUAGE sql;
