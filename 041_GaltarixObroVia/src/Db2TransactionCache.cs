/*
 * Sends DB2 stored-procedure calls into the shared multi-transaction cache. A call whose parameter
 * list has an output parameter is stored as a stored-procedure cache item and added directly.
 * Every other call goes through the base class's handling.
 */
using System.Data;
using Galtarix.IObroVia;
using Microsoft.Win32;

namespace Galtarix.ObroVia
{
	namespace Dbms.IbmDb2
	{
		internal class Db2TransactionCache : ObroViaMultiTransactionCache
		{
			public
				Db2TransactionCache(
					IDorvolinConnectionMethods oConnectionMethods,
					string strBatchDelimiter) :
					base(oConnectionMethods, strBatchDelimiter) {
			}

			override protected void
				AddProcedureToCache(
					string strProcedure,
					IDorvolinParameterList oParameterList,
					bool bAsReader,
					bool bPartialFlushOccurred) {
					// In this branch, bAsReader is not passed to the cache item, so the item holds
					// only the procedure name, the command type and the parameter list.
					if (oParameterList.HasOutParameter) {
						TransactionCacheItem oTransactionCacheItem =
							new TransactionCacheItem(strProcedure, CommandType.StoredProcedure, oParameterList);
						// Add the new item.
						AddCachedItem(oTransactionCacheItem, bPartialFlushOccurred);
					} else {
						base.AddProcedureToCache(strProcedure, oParameterList, bAsReader, bPartialFlushOccurred);
					}
				}

		};

	}

}
