-- The dynamic-page data recorded for each patient visit, one row a field.
CREATE TABLE emr_dynamic_page_data (
    ho_code text,
    visit_no text NOT NULL,
    mode text NOT NULL,
    visit_date date NOT NULL,
    do_code text,
    opn_key text,
    page_name text NOT NULL,
    page_order integer NOT NULL,
    field_name text NOT NULL,
    field_order integer NOT NULL,
    field_value text
);
