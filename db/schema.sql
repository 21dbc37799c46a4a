-- The tables that the annual and monthly sheets read, with only the columns that their SQL names.
-- Dates are text such as 2025年05月03日, amounts whole yen, codes two characters; shi_kouza is 口座 or 現金.
CREATE TABLE m_syunyu (
    syu_date NATIONAL CHARACTER VARYING(11),
    syu_name NATIONAL CHARACTER VARYING(50),
    syu_kin INTEGER
);

CREATE TABLE m_shisyutu (
    shi_date NATIONAL CHARACTER VARYING(11),
    CD1 NATIONAL CHARACTER(2),
    CD2 NATIONAL CHARACTER(2),
    CD3 NATIONAL CHARACTER(2),
    shi_kin INTEGER,
    shi_kouza NATIONAL CHARACTER VARYING(2)
);

CREATE TABLE m_kamoku3 (
    CD1 NATIONAL CHARACTER(2),
    CD2 NATIONAL CHARACTER(2),
    CD3 NATIONAL CHARACTER(2),
    CD3_name NATIONAL CHARACTER VARYING(50)
);

CREATE TABLE m_tucho (
    tu_date NATIONAL CHARACTER VARYING(11),
    tu_name NATIONAL CHARACTER VARYING(50),
    tu_kin INTEGER
);
