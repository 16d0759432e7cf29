/*
 * Supplies the DB2 catalog queries that the base schema reader runs to read foreign keys, tables,
 * columns, primary keys, indexes, stored procedures and their parameters. Each query keeps only
 * rows from CURRENT SCHEMA, so results follow the schema the connection is set to. Several queries
 * join SYSIBM views with SYSCAT views to get columns that one set alone does not supply.
 */
using Galtarix.ObroVia.Dbms.IbmDb2;

namespace Galtarix.ObroVia.Dbms.IbmDb2
{
	internal class SchemaGetter : ObroVia.SchemaGetter
	{
		internal SchemaGetter(Connection oConnection) : base(oConnection)
		{
		}
		#region Property overriders
		/// <summary>
		/// Numeric rule codes 0 to 3 are turned into rule names, and any other code comes back as
		/// trimmed text. Ordering by constraint name and then key_seq keeps each composite key's
		/// columns together and in sequence.
		/// </summary>
		protected override string SqlSelectFKs
		{
			get
			{
				return
@"SELECT fk_Name,fkTable_Name,fkColumn_Name,pkTable_Name,pkColumn_Name,CASE update_Rule WHEN 0 THEN 'CASCADE' WHEN 1 THEN 'RESTRICT' WHEN 2 THEN 'SET NULL' WHEN 3 THEN 'NO ACTION' ELSE TRIM(CHAR(update_rule)) END update_rule,CASE delete_Rule WHEN 0 THEN 'CASCADE' WHEN 1 THEN 'RESTRICT' WHEN 2 THEN 'SET NULL' WHEN 3 THEN 'NO ACTION' ELSE TRIM(CHAR(update_rule)) END delete_rule FROM SYSIBM.SqlForeignKeys WHERE pkTable_Schem=CURRENT SCHEMA ORDER BY fk_name, key_seq"; ;
			}
		}
		/// <summary>
		/// The left join to SYSCAT.TABLES only supplies the creation date, so a table with no match
		/// there still appears with a null date_created. schema_ver is always the constant 1.
		/// </summary>
		protected override string SqlSelectTables
		{
			get
			{
				return
@"SELECT t.table_catalog,t.table_schema,t.table_name,t.table_type,DATE(c.create_time) date_created,1 schema_ver FROM sysIbm.tables t LEFT JOIN sysCat.tables c ON t.table_schema=c.tabSchema AND t.table_name=c.tabName WHERE t.table_schema=CURRENT SCHEMA ORDER BY t.table_type, t.table_name";
			}
		}
		/// <summary>
		/// Rows are sorted by table and then by column name, not by ordinal position.
		/// </summary>
		protected override string SqlSelectColumns
		{
			get
			{

				return
@"SELECT table_catalog,table_schema,table_name,column_name,column_default,is_nullable,data_type,character_maximum_length,numeric_scale,numeric_precision,character_octet_length,character_set_catalog,character_set_schema,character_set_name,collation_catalog,collation_schema,collation_name,domain_catalog,domain_schema,domain_name FROM sysIbm.columns WHERE table_schema=CURRENT SCHEMA ORDER BY table_name, column_name";
			}
		}
		/// <summary>
		/// The join to the columns view adds each key column's catalog and ordinal position. Rows
		/// are ordered by table name only, so column order within a key is not fixed by the query.
		/// </summary>
		protected override string SqlSelectPrimaryKeys
		{
			get
			{
				return
@"SELECT c.table_catalog,pk.table_schem table_schema,pk.table_name,pk.pk_name,pk.column_name,c.ordinal_position FROM sysIbm.sqlPrimaryKeys pk,sysIbm.columns c WHERE pk.table_schem=CURRENT SCHEMA AND pk.table_schem=c.table_schema AND pk.table_name=c.table_name AND pk.column_name=c.column_name ORDER BY pk.table_name";
			}
		}
		/// <summary>
		/// type is 3 when iid is above 1 and 1 otherwise. primary_key is TRUE only for a
		/// single-column index whose column matches a primary-key column, because the left join
		/// requires colCount=1. uniqueRule 'D' maps to not unique, and a negative clusterRatio maps
		/// to not clustered. DISTINCT collapses repeated rows.
		/// </summary>
		protected override string SqlSelectIndices
		{
			get
			{
				return
@"SELECT DISTINCT t.table_catalog,t.table_schema,t.table_name,t.table_catalog index_catalog,i.indName index_name,CASE WHEN i.iid>1 THEN 3 ELSE 1 END type,i.indSchema index_schema,CASE WHEN pk.key_seq IS NULL THEN 'FALSE' ELSE 'TRUE' END primary_key,c.column_name,CASE WHEN i.uniqueRule='D' THEN 'FALSE' ELSE 'TRUE' END unique,CASE WHEN i.clusterRatio<0 THEN 'FALSE' ELSE 'TRUE' END clustered,i.minPctUsed fill_factor,c.ordinal_position,ic.colSeq number FROM sysCat.indexes i JOIN sysCat.indexColUse ic ON i.indSchema=ic.indSchema AND i.indName=ic.indName JOIN sysIbm.tables t  ON i.tabSchema=t.table_schema AND i.tabName=t.table_name JOIN sysIbm.columns c ON i.tabSchema=c.table_schema AND i.tabName=c.table_name AND ic.colName=c.column_name LEFT JOIN sysIbm.sqlPrimaryKeys pk ON i.tabSchema=pk.table_schem AND i.tabName=pk.table_name AND i.colCount=1 AND ic.colName=pk.column_name WHERE i.tabSchema=CURRENT SCHEMA ORDER BY table_name, index_name, number";
			}
		}
		protected override string SqlSelectStoredProcedures
		{
			get
			{
				// routine_definition is the fixed text 'N/A', so no procedure body is read.
				// routine_name is returned under the specific_name alias.
				return "SELECT specific_catalog,specific_schema,routine_name specific_name,'N/A' routine_definition,created,last_altered FROM sysIbm.routines WHERE specific_schema=CURRENT SCHEMA ORDER BY specific_name";
			}
		}
		/// <summary>
		/// parameter_mode and is_result use the same CASE: TRUE for any mode other than IN, and,
		/// when no SYSPROCPARMS row matched, TRUE only for ordinal 0. character_octet_length adds a
		/// per-type amount to pp.length: VARCHAR of length 10 gives 12, DECIMAL of length 10 gives
		/// -5+10=5, and unlisted types give pp.length.
		/// </summary>
		protected override string SqlSelectParemeters
		{
			get
			{
				return
@"SELECT r.specific_catalog,r.specific_schema,r.routine_name specific_name,p.parmName parameter_name,p.ordinal ordinal_position,CASE WHEN pp.parm_mode='IN' THEN 'FALSE' WHEN pp.parm_mode IS NOT NULL THEN 'TRUE' WHEN p.ordinal=0 THEN 'TRUE' ELSE 'FALSE' END parameter_mode,CASE WHEN pp.parm_mode='IN' THEN 'FALSE' WHEN pp.parm_mode IS NOT NULL THEN 'TRUE' WHEN p.ordinal=0 THEN 'TRUE' ELSE 'FALSE' END is_result,pp.typeName data_type,CASE WHEN pp.typeName IN('CHARACTER','VARCHAR','GRAPHIC','VARGRAPHIC','CLOB','BLOB','DBCLOB','NUMBER') THEN pp.length END character_maximum_length,pp.scale numeric_scale,CASE pp.typeName WHEN 'TINYINT' THEN 2 WHEN 'SMALLINT' THEN 4 WHEN 'INTEGER' THEN 9 WHEN 'LONG' THEN 19 WHEN 'NUMBER' THEN pp.length WHEN 'DECIMAL' THEN pp.length END numeric_precision,CASE pp.typeName WHEN 'VARCHAR' THEN 2 WHEN 'GRAPHIC' THEN pp.length WHEN 'VARGRAPHIC' THEN pp.length+2 WHEN 'BLOB' THEN 4 WHEN 'CLOB' THEN 4 WHEN 'DBCLOB' THEN pp.length+4 WHEN 'DECIMAL' THEN -pp.length/2 ELSE 0 END+pp.length character_octet_length FROM sysIbm.routines r JOIN sysCat.routineParms p ON r.specific_schema=p.routineSchema AND r.specific_name=p.specificName LEFT JOIN sysIbm.sysProcParms pp ON r.specific_schema=pp.procSchema AND r.specific_name=pp.specificName AND p.parmName=pp.parmName WHERE r.specific_schema=CURRENT SCHEMA ORDER BY r.routine_name, p.parmName";
			}
		}
		#endregion Property overriders
	}
}
