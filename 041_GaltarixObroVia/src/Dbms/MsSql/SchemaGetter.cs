/*
 * Supplies the SQL Server text of the metadata queries that the shared SchemaGetter base runs for
 * foreign keys, tables, columns, primary keys, indexes, routines, parameters and triggers. Each
 * property returns a fixed query, and its ORDER BY sets the row order the base receives.
 */
using Galtarix.ObroVia;

namespace Galtarix.ObroVia.Dbms.MsSql
{
    internal class SchemaGetter : Galtarix.ObroVia.SchemaGetter
    {
        internal SchemaGetter(Connection oConnection)
            : base(oConnection)
        {
        }

        protected override string SqlSelectFKs
        {
            get
            {
                // Pairs each referencing column with the referenced key column of the same ordinal
                // position, so a two-column foreign key yields two rows, ordered by constraint
                // then position.
                return "SELECT rc.constraint_Name AS fk_Name,kcu.table_Name AS fkTable_Name,kcu.column_Name AS fkColumn_Name,"
                    + "kcup.table_Name AS pkTable_Name,kcup.column_Name AS pkColumn_Name,rc.update_Rule,rc.delete_Rule "
                    + "FROM INFORMATION_SCHEMA.Referential_Constraints rc,INFORMATION_SCHEMA.Key_Column_Usage kcu,"
                    + "INFORMATION_SCHEMA.Key_Column_Usage kcup "
                    + "WHERE rc.constraint_Name=kcu.constraint_Name AND rc.constraint_Schema=kcu.constraint_Schema AND rc.unique_Constraint_Name=kcup.constraint_Name AND rc.unique_Constraint_Schema=kcup.constraint_Schema AND kcu.ordinal_Position=kcup.ordinal_Position "
                    + "ORDER BY rc.constraint_Name, kcu.ordinal_Position";
            }
        }

        protected override string SqlSelectTables
        {
            get
            {
                // Lists only user tables (U) and views (V) on which the current user holds some
                // permission; TABLE_TYPE maps them to BASE TABLE and VIEW.
                return "SELECT DISTINCT db_name() AS TABLE_CATALOG,schema_name(o.schema_id) AS TABLE_SCHEMA,o.name AS TABLE_NAME,CASE o.type WHEN 'U' THEN 'BASE TABLE' WHEN 'V' THEN 'VIEW' END AS TABLE_TYPE,create_date AS DATE_CREATED, schema_id FROM sys.objects o WHERE o.type IN ('U', 'V') AND permissions(o.object_id) != 0 ORDER BY TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME";
            }
        }

        protected override string SqlSelectColumns
        {
            get
            {
                // Columns are ordered by name within each table, not by their position in the
                // table.
                return "SELECT TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME, COLUMN_NAME, COLUMN_DEFAULT, IS_NULLABLE, DATA_TYPE, CHARACTER_MAXIMUM_LENGTH, NUMERIC_SCALE, NUMERIC_PRECISION, CHARACTER_OCTET_LENGTH, CHARACTER_SET_CATALOG, CHARACTER_SET_SCHEMA, CHARACTER_SET_NAME, COLLATION_CATALOG, COLLATION_SCHEMA, COLLATION_NAME, DOMAIN_CATALOG, DOMAIN_SCHEMA, DOMAIN_NAME FROM INFORMATION_SCHEMA.COLUMNS ORDER BY TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME, COLUMN_NAME";
            }
        }

        protected override string SqlSelectPrimaryKeys
        {
            get
            {
                // Primary key columns come with ORDINAL taken from KEY_COLUMN_USAGE, and the join
                // matches the two views by constraint name.
                return "SELECT TC.TABLE_CATALOG, TC.TABLE_SCHEMA, TC.TABLE_NAME, TC.CONSTRAINT_NAME AS PK_NAME, KCU.COLUMN_NAME, KCU.ORDINAL_POSITION AS ORDINAL FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS TC JOIN INFORMATION_SCHEMA.KEY_COLUMN_USAGE KCU ON TC.CONSTRAINT_NAME = KCU.CONSTRAINT_NAME WHERE TC.CONSTRAINT_TYPE = 'PRIMARY KEY' ORDER BY TC.TABLE_CATALOG, TC.TABLE_SCHEMA, TC.TABLE_NAME, TC.CONSTRAINT_NAME";
            }
        }

        protected override string SqlSelectIndices
        {
            get
            {
                // Needs a dbo.GetIndexColumns function in the target database to build
                // COLUMN_LIST. Index ids are limited to 1 through 254, and statistics and
                // system-shipped objects are left out. The flag columns are the strings TRUE and
                // FALSE; PRIMARY_KEY is TRUE when a primary key constraint of the same name exists
                // on that table.
                return "SELECT \n   DB_NAME() AS INDEX_CATALOG, \n OBJECT_NAME(i.object_id) AS TABLE_NAME, \n i.name AS INDEX_NAME, \n dbo.GetIndexColumns(OBJECT_NAME(i.object_id), i.object_id, i.index_id) AS COLUMN_LIST, \n CASE INDEXPROPERTY(i.object_id, i.name, 'IsClustered') WHEN 1 THEN 'TRUE' ELSE 'FALSE' END AS IS_CLUSTERED, \n CASE INDEXPROPERTY(i.object_id, i.name, 'IsUnique') WHEN 1 THEN 'TRUE' ELSE 'FALSE' END AS IS_UNIQUE, \n CASE WHEN T.TABLE_NAME IS NOT NULL THEN 'TRUE' ELSE 'FALSE' END  AS PRIMARY_KEY\nFROM  \n sys.indexes i LEFT OUTER JOIN INFORMATION_SCHEMA.TABLE_CONSTRAINTS T \n      ON T.CONSTRAINT_NAME = i.name \n         AND T.TABLE_NAME = OBJECT_NAME(i.object_id) \n         AND T.CONSTRAINT_TYPE = 'PRIMARY KEY'\nWHERE \n   (i.index_id BETWEEN 1 AND 254) \n   And Coalesce(IndexProperty(i.object_id, i.name, 'IsStatistics'), 0) = 0 \n   AND OBJECTPROPERTY(i.object_id, 'IsMsShipped') = 0\nORDER BY INDEX_NAME;";
            }
        }

        protected override string SqlSelectStoredProcedures
        {
            get
            {
                // INFORMATION_SCHEMA.ROUTINES lists functions as well as procedures, ordered here
                // by name only.
                return "SELECT SPECIFIC_CATALOG, SPECIFIC_SCHEMA, SPECIFIC_NAME, ROUTINE_DEFINITION, CREATED, LAST_ALTERED FROM INFORMATION_SCHEMA.ROUTINES ORDER BY SPECIFIC_NAME";
            }
        }

        protected override string SqlSelectParemeters
        {
            get
            {
                // Parameters are ordered by name within each routine; ORDINAL_POSITION carries
                // their declared order.
                return "SELECT SPECIFIC_CATALOG, SPECIFIC_SCHEMA, SPECIFIC_NAME, PARAMETER_NAME, ORDINAL_POSITION, PARAMETER_MODE, IS_RESULT, DATA_TYPE, CHARACTER_MAXIMUM_LENGTH, NUMERIC_SCALE, NUMERIC_PRECISION, CHARACTER_OCTET_LENGTH FROM INFORMATION_SCHEMA.PARAMETERS ORDER BY SPECIFIC_CATALOG, SPECIFIC_SCHEMA, SPECIFIC_NAME, PARAMETER_NAME";
            }
        }

        protected override string SqlSelectTriggers
        {
            get
            {
                // Triggers are the TR objects, with their source taken from sys.sql_modules.
                return "SELECT sys.objects.name AS TRIGGER_NAME, sys.sql_modules.definition AS TRIGGER_DEFINITION FROM sys.objects INNER JOIN sys.sql_modules ON sys.objects.object_id = sys.sql_modules.object_id WHERE sys.objects.TYPE='TR' ORDER BY sys.objects.name;";
            }
        }
    }
}
