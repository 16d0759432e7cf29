// Stand-in for the central site's side of remote synchronization (part 013's agent): the
// operations "upload", "status", "classes", "batches", "downloaded", "admin" and "volume", each a
// GET with the remote site's GUID as "site", kept in the central site's own SQLite database
// (created from central.sql beside this program).
using System;
using System.IO;
using System.Net;
using System.Security;
using System.Text;
using Mono.Data.Sqlite;

namespace AcisCentralSite
{
	public partial class CentralSiteServer
	{
		private SqliteConnection m_oDatabase;

		/// <summary>Opens (or makes) the central site's database and adds the synchronization operations.</summary>
		public void OpenSyncDatabase(string strFile)
		{
			bool bNew = !File.Exists(strFile);
			m_oDatabase = new SqliteConnection("Data Source=" + strFile + ";Version=3");
			m_oDatabase.Open();
			if (bNew)
			{
				Run(File.ReadAllText(Path.Combine(Path.GetDirectoryName(typeof(CentralSiteServer).Assembly.Location), "central.sql")));
			}
			Operations["upload"] = oContext =>
			{
				Run("INSERT INTO CBatch (BatchGUID, Name, BatchClassID, FromSite) VALUES (@batch, @name, @class, @site)", oContext, "batch", "name", "class", "site");
				return string.Format("<Batch BatchGUID=\"{0}\" SiteID=\"{1}\"/>", SecurityElement.Escape(Arg(oContext, "batch")), SiteID);
			};
			Operations["status"] = oContext => Convert.ToInt32(Scalar("SELECT COUNT(*) FROM CBatch WHERE BatchGUID = @batch", oContext, "batch")) > 0 ? "0" : "1";
			Operations["classes"] = oContext => Rows("BatchClasses", "BatchClass", "SELECT BatchClassID AS ID, Name FROM CBatchClass ORDER BY BatchClassID", oContext);
			Operations["batches"] = oContext => Rows("Batches", "Batch", "SELECT BatchGUID, Name, BatchClassID, @siteid AS SiteID FROM CBatch WHERE ForSite = @site AND Downloaded = 0", oContext, "site");
			Operations["downloaded"] = oContext =>
			{
				Run("UPDATE CBatch SET Downloaded = 1 WHERE BatchGUID = @batch AND ForSite = @site", oContext, "batch", "site");
				return "OK";
			};
			Operations["admin"] = oContext =>
			{
				StringBuilder oAdmin = new StringBuilder("<Admin");
				using (SqliteCommand oCommand = new SqliteCommand("SELECT Name, Value FROM CAdmin", m_oDatabase))
				using (SqliteDataReader oReader = oCommand.ExecuteReader())
				{
					while (oReader.Read())
					{
						oAdmin.AppendFormat(" {0}=\"{1}\"", oReader.GetString(0), SecurityElement.Escape(oReader.GetString(1)));
					}
				}
				return oAdmin.Append("/>").ToString();
			};
			Operations["volume"] = oContext =>
			{
				Run("INSERT INTO CVolume (SiteGUID, Reported, Count) VALUES (@site, datetime('now'), @count)", oContext, "site", "count");
				return "OK";
			};
		}

		/// <summary>Runs SQL on the central site's database (its tables: central.sql).</summary>
		public object Scalar(string strSQL, params object[] aoArgs)
		{
			lock (m_oDatabase)
			{
				using (SqliteCommand oCommand = new SqliteCommand(strSQL, m_oDatabase))
				{
					for (int i = 0; i + 1 < aoArgs.Length; i += 2)
					{
						oCommand.Parameters.AddWithValue("@" + aoArgs[i], aoArgs[i + 1]);
					}
					return oCommand.ExecuteScalar();
				}
			}
		}

		private void Run(string strSQL, params object[] aoArgs)
		{
			Scalar(strSQL, aoArgs);
		}

		private static string Arg(HttpListenerContext oContext, string strName)
		{
			return oContext.Request.QueryString[strName] ?? string.Empty;
		}

		private object Scalar(string strSQL, HttpListenerContext oContext, params string[] astrArgs)
		{
			object[] aoArgs = new object[astrArgs.Length * 2];
			for (int i = 0; i < astrArgs.Length; i++)
			{
				aoArgs[2 * i] = astrArgs[i];
				aoArgs[2 * i + 1] = Arg(oContext, astrArgs[i]);
			}
			return Scalar(strSQL, aoArgs);
		}

		private void Run(string strSQL, HttpListenerContext oContext, params string[] astrArgs)
		{
			Scalar(strSQL, oContext, astrArgs);
		}

		private string Rows(string strList, string strRow, string strSQL, HttpListenerContext oContext, params string[] astrArgs)
		{
			StringBuilder oRows = new StringBuilder("<" + strList + ">");
			lock (m_oDatabase)
			{
				using (SqliteCommand oCommand = new SqliteCommand(strSQL, m_oDatabase))
				{
					foreach (string strArg in astrArgs)
					{
						oCommand.Parameters.AddWithValue("@" + strArg, Arg(oContext, strArg));
					}
					oCommand.Parameters.AddWithValue("@siteid", SiteID);
					using (SqliteDataReader oReader = oCommand.ExecuteReader())
					{
						while (oReader.Read())
						{
							oRows.Append("<" + strRow);
							for (int i = 0; i < oReader.FieldCount; i++)
							{
								oRows.AppendFormat(" {0}=\"{1}\"", oReader.GetName(i), SecurityElement.Escape(Convert.ToString(oReader.GetValue(i))));
							}
							oRows.Append("/>");
						}
					}
				}
			}
			return oRows.Append("</" + strList + ">").ToString();
		}
	}
}
