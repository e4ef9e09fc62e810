-- Stand-in for the Oracle built-ins that mclsEOSCD's SQL uses, made on PostgreSQL.
CREATE FUNCTION NVL(anycompatible, anycompatible) RETURNS anycompatible
    LANGUAGE sql IMMUTABLE AS 'SELECT COALESCE($1, $2)';

CREATE VIEW USER_TAB_COLUMNS AS
    SELECT UPPER(table_name) AS TABLE_NAME, UPPER(column_name) AS COLUMN_NAME, ordinal_position AS COLUMN_ID
      FROM information_schema.columns
     WHERE table_schema = current_schema();
