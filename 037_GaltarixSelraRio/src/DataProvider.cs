#region Using Directives

using System;
using System.Data;
using System.Linq;
using System.Reflection;
using Galtarix.IObroVia;

using Galtarix.ObroVia;
using Galtarix.ObroVia.Dbms.Oracle;

using Oracle.DataAccess.Client;
using Oracle.DataAccess.Types;
using Galtarix;
using System.Data.Common;

#endregion Using Directives

namespace Galtarix.SelraRio
{
    /// <summary>
    /// The Galtarix ELSDB data provider responsible for managing connections and
    /// transactions for an Oracle server.
    /// </summary>
    public class DataProvider : Galtarix.ObroVia.DataProvider, IOracleDataProvider
    {
        #region Public Properties

        /// <summary>
        /// An individual data provider will override this property to return
        /// the assembly that manages its connection to the database.
        /// </summary>
        public override Assembly Assembly
        {
            get { return Assembly.GetAssembly(typeof(OracleConnection)); }
        }

        /// <summary>
        /// This method checks to see if the ADO.NET data providers that are installed
        /// on this machine support this IObroViaManager class.
        /// </summary>
        public override bool IsSupportedDataProviderVersion
        {
            // Installed ODP.NET versions older than this minimum are reported as unsupported.
            get { return base.CheckSupportedDataProviderVersion("2.102.2.20", base.AppSettings.Oracle); }
        }        

        #endregion Public Properties


        #region Public Methods

        /// <summary>
        /// Create a new ADO.NET connection to a Oracle database.
        /// </summary>
        public override IDbConnection CreateConnection()
        {
            return new OracleConnection();
        }

        /// <summary>
        /// Create a new ADO.NET parameter.
        /// </summary>
        /// <returns>The newly created ADO.NET parameter.</returns>
        public override IDbDataParameter CreateParameter()
        {
            return new OracleParameter();
        }

        /// <summary>
        /// Create a new ADO.NET database column type enumeration.
        /// </summary>
        /// <returns>A database column type enumeration specific to the
        /// database type and data provider being used by this solution.
        /// </returns>
        public Enum CreateDbType()
        {
            return new OracleDbType();
        }

        /// <summary>
        /// Returns the System.Type object for a parameter property, which is
        /// specific to the data provider
        /// </summary>
        /// <returns>A parameter type of OracleParameter object.</returns>
        public Type GetParameterType()
        {
            return typeof(OracleParameter);
        }

        /// <summary>
        /// Returns an Oracle parameter based on the DorvolinParameter structure.
        /// </summary>
        /// <param name="oDorvolinParameter">Stored Procedure parameter.</param>
        /// <returns>An Oracle specific parameter.</returns>
        public IDbDataParameter CreateParameter(IDorvolinParameter oDorvolinParameter)
        {
            OracleParameter oOracleParameter = new OracleParameter();
            oOracleParameter.ParameterName = oDorvolinParameter.Name;

            object oValue = oDorvolinParameter.Value;
            // Handle conversion for DataTypes
            if (oValue is Boolean)
            {
                // Booleans are tested before the declared DataType, so a bool is always sent as
                // the number 1 or 0 even if the parameter is declared as DateTime. Oracle has no
                // boolean column type, so flags are stored numerically.
                oOracleParameter.Value = ((bool) oValue) ? 1 : 0;
            }
            else if (oDorvolinParameter.DataType == ObroViaDataTypeEnum.DateTime)
            {
                if ((oValue == null) || (oValue is DBNull))
                {
                    oOracleParameter.Value = OracleDate.Null;
                }
				else if (oValue as string == "SYSDATE")
				{
					oOracleParameter.Value = System.DateTime.Now;
				}
                else
                {
                    // The value is round-tripped through its string form, so a DateTime input is
                    // reformatted and parsed with the current culture; a string that does not
                    // parse throws FormatException.
                    oOracleParameter.Value = Convert.ToDateTime(oValue.ToString());
                }
                // Set after the value so that null, SYSDATE and parsed dates all bind as Oracle
                // DATE, which keeps no fractional seconds.
                oOracleParameter.OracleDbType = OracleDbType.Date;
            }
            else // Keep the resulting datatype as decided when DorvolinParameter structure was initialized
            {
                oOracleParameter.Value = oValue;
            }
            // Blob/Clob handled seperately
            if (oDorvolinParameter.DataType == ObroViaDataTypeEnum.Blob)
            {
                oOracleParameter.OracleDbType = OracleDbType.Blob;
            }
            else if (oDorvolinParameter.DataType == ObroViaDataTypeEnum.NClob)
            {
                oOracleParameter.OracleDbType = OracleDbType.NClob;
            }

            return oOracleParameter;
        }

        /// <summary>
        /// Replaces an OracleString value of the parameter with its plain value.
        /// </summary>
        /// <param name="oDbParameter">The parameter whose value is converted.</param>
        public void FormatParameterValue(IDbDataParameter oDbParameter)
        {
            OracleParameter oOracleParameter = oDbParameter as OracleParameter;
            if (oOracleParameter == null)
                return;

            // Output parameters come back as OracleString; unwrapping keeps callers from depending
            // on ODP.NET types. A null OracleString becomes a plain null, not DBNull.
            if (oOracleParameter.Value is OracleString)
            {
                OracleString oValue = (OracleString)oOracleParameter.Value;
                if (oValue.IsNull)
                    oDbParameter.Value = null;
                else
                    oDbParameter.Value = oValue.Value;
            }
        }

        /// <summary>
        /// Returns the Result Set parameter.
        /// </summary>
        /// <returns>The result set parameter.</returns>
        public IDbDataParameter CreateResultSetParameter()
        {
            // The name "resultSet" must match the ref cursor output argument of the stored
            // procedure being called.
            OracleParameter oOracleParameter = new OracleParameter("resultSet", DBNull.Value);
            oOracleParameter.Direction = ParameterDirection.Output;
            oOracleParameter.OracleDbType = OracleDbType.RefCursor;
            return oOracleParameter;
        }

        /// <summary>
        /// Returns a Command object for Oracle used for Bulk inserts/updates.
        /// </summary>
        /// <returns>An IDbCommand object.</returns>
        public IDbCommand CreateArrayBindCountCommand(IDbConnection oConnection, 
                                              String strCommandText, int nArrayBindCount)
        {
            OracleCommand oCommand = new OracleCommand(strCommandText,
                                                       (OracleConnection) oConnection);
            // Every array-bound parameter added to this command must hold exactly nArrayBindCount
            // elements; one execution then processes that many rows.
            oCommand.ArrayBindCount = nArrayBindCount;
            return oCommand;
        }

        /// <summary>
        /// Sets the NULL value for Oracle. This will be used to set Null values
        /// in a multi record insert/update scenario.
        /// </summary>
        /// <param name="oParameter">The insert / update parameter to be modified.</param>
        public void SetNullInsert(ref IDbDataParameter oParameter, int nArrayBindCount)
        {
            ((OracleParameter) oParameter).ArrayBindStatus = Enumerable.Repeat(
                OracleParameterStatus.NullInsert, nArrayBindCount).ToArray();
        }

        #endregion Public Methods
    }
}
