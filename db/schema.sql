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

CREATE FUNCTION usp_EAI_GetTransformationMapping(p_sender text, p_schema_type text, p_action text)
RETURNS TABLE (process_name text, process_value text) AS $$
    SELECT * FROM usp_EAI_Select_Outbound_Confirmation(p_sender, p_schema_type, p_action)
$$ LANGUAGE sql;

-- The senders and bound types that are set up for a salvage response.
CREATE TABLE eai_salvage_response (
    sender text NOT NULL,
    bound_type text NOT NULL,
    iflag integer NOT NULL
);

CREATE FUNCTION usp_EAI_CheckForSalvageResponse(p_sender text, p_xml text, p_bound_type text)
RETURNS TABLE (iFlag integer) AS $$
    SELECT r.iflag FROM eai_salvage_response r WHERE r.sender = p_sender AND r.bound_type = p_bound_type
$$ LANGUAGE sql;

-- Process rules, read by the TB* rule (by process name) and the IF* LK and CH rules (by process
-- value). An empty argument does not narrow the match.
CREATE TABLE eai_transform_process_rule (
    process_rule_id serial PRIMARY KEY,
    sender text NOT NULL,
    action text NOT NULL,
    process_name text NOT NULL,
    process_value text NOT NULL
);

CREATE FUNCTION usp_EAI_Get_Transform_ProcessRule(p_sender text, p_process_value text, p_action text, p_process_name text)
RETURNS TABLE (Process_Value text, Process_Name text) AS $$
    SELECT r.process_value, r.process_name FROM eai_transform_process_rule r
    WHERE (p_sender = '' OR r.sender = p_sender) AND (p_process_value = '' OR r.process_value = p_process_value)
      AND (p_action = '' OR r.action = p_action) AND (p_process_name = '' OR r.process_name = p_process_name)
    ORDER BY r.process_rule_id LIMIT 1
$$ LANGUAGE sql;

-- The web page's data: its built-in sample (Default.aspx.vb) is sender ESUR, schema InboundXml,
-- path Out, branch 746.
INSERT INTO branch (branch_code, branch_name, branch_phone, branch_address1, branch_address2, branch_city, branch_state, branch_zip)
VALUES (746, 'Concord', '7045550102', '100 Example Rd', '', 'Concord', 'NC', '280270000');

INSERT INTO eai_transformation_mapping (sender, schema_type, action, process_name, process_value) VALUES
    ('ESUR', 'InboundXml', 'Out', 'RootNode', 'VendorAssignmentConfirmation'),
    ('ESUR', 'InboundXml', 'Out', 'Assignment/StockNumber', 'stock_no'),
    ('ESUR', 'InboundXml', 'Out', 'version', '1.0'),
    ('ESUR', 'InboundXml', 'Out', 'Assignment/ReferenceNumber', 'REFERENCE_NUMBER'),
    ('ESUR', 'InboundXml', 'Out', 'Assignment/Vehicle/Year', 'VEH_YEAR'),
    ('ESUR', 'InboundXml', 'Out', 'Assignment/Vehicle/Vin', 'VIN'),
    ('ESUR', 'InboundXml', 'Out', 'Assignment/Branch/Name', 'DS*,branch_name'),
    ('ESUR', 'InboundXml', 'Out', 'Assignment/Branch/Zip', 'ZS*,branch_zip'),
    ('ESUR', 'InboundXml', 'Out', 'Assignment/AdjusterEmail', 'ADJUSTER_EMAIL');
