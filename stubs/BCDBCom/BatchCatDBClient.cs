// Stand-in for the capture engine's batch-catalog client (BCDBCom): the catalog's processes
// (modules), users and groups and their rights, read from the site's database through the IKdoLib
// stand-in (table Processes of db/002_acis_configuration.sql; the users, groups, memberships and
// rights are the user-profile tables Profile, ProfileMember, ProfileRight of db/050_profiles.sql).
using System;
using System.Collections.Generic;
using Galtarix.IKdoLib;

namespace BCDBCom
{
	/// <summary>Kinds of rights a user or group holds (ProfileRight.TableType).</summary>
	public enum RightType
	{
		Modules = 2,
		BatchClasses = 3
	}

	/// <summary>A process (module) of the batch catalog.</summary>
	public class ProcessRow
	{
		public int ProcessID;
		public string UniqueID;
		public string Name;
		public string Description;
		public bool Deleted;
	}

	/// <summary>A user of the batch catalog.</summary>
	public class UserRow
	{
		public int ProfilePrimaryKey;
		public string UserID;
		public string Name;
		public string Description;
		public bool Linked;
	}

	/// <summary>A group that a user belongs to.</summary>
	public class GroupRow
	{
		public int ProfilePrimaryKey;
		public string Name;
	}

	/// <summary>A right: a module's ProcessID as text, or a batch class's name.</summary>
	public class RightsRow
	{
		public string RightID;
		public bool Deleted;
	}

	public class BatchCatDBClient : IDisposable
	{
		private IKdoDatabase m_oDatabase;

		public bool DisabledResourceLookup { get; set; }

		public bool IsDatabaseOpen()
		{
			return m_oDatabase != null && m_oDatabase.IsOpen;
		}

		public void OpenDatabase()
		{
			if (m_oDatabase == null)
			{
				m_oDatabase = new KdoDatabaseClass();
			}
			m_oDatabase.Open();
		}

		public void CloseDatabase()
		{
			if (m_oDatabase != null)
			{
				m_oDatabase.Close();
			}
		}

		public Array GetFunctionProcessesArr()
		{
			List<ProcessRow> oRows = new List<ProcessRow>();
			IKdoRecordset oRs = Query("SELECT ProcessID, UniqueID, Name, Description, Deleted FROM Processes WHERE PublishedBatchDefID = 0 ORDER BY ProcessID");
			for (; !oRs.EOF; oRs.MoveNext())
			{
				oRows.Add(new ProcessRow
				{
					ProcessID = oRs.get_FieldValueLong("ProcessID"),
					UniqueID = oRs.get_FieldValueString("UniqueID"),
					Name = oRs.get_FieldValueString("Name"),
					Description = oRs.get_FieldValueString("Description"),
					Deleted = oRs.get_FieldValueLong("Deleted") != 0
				});
			}
			return oRows.ToArray();
		}

		public Array GetUsersArr()
		{
			List<UserRow> oRows = new List<UserRow>();
			IKdoRecordset oRs = Query("SELECT * FROM Profile WHERE IsGroup = 0 ORDER BY ProfilePrimaryKey");
			for (; !oRs.EOF; oRs.MoveNext())
			{
				oRows.Add(new UserRow
				{
					ProfilePrimaryKey = oRs.get_FieldValueLong("ProfilePrimaryKey"),
					UserID = oRs.get_FieldValueString("UserID"),
					Name = oRs.get_FieldValueString("Name"),
					Description = oRs.get_FieldValueString("Description"),
					Linked = oRs.get_FieldValueLong("Linked") != 0
				});
			}
			return oRows.ToArray();
		}

		public Array GetAssignedRightsArr(int nProfilePrimaryKey, RightType eType)
		{
			List<RightsRow> oRows = new List<RightsRow>();
			IKdoRecordset oRs = Query("SELECT r.RightID, COALESCE(i.Deleted, 0) AS Deleted FROM ProfileRight r LEFT JOIN ProfileRightItem i ON i.TableType = r.TableType AND i.RightID = r.RightID WHERE r.ProfilePrimaryKey = @nKey AND r.TableType = @nType",
				"nKey", nProfilePrimaryKey, "nType", (int)eType);
			for (; !oRs.EOF; oRs.MoveNext())
			{
				oRows.Add(new RightsRow { RightID = oRs.get_FieldValueString("RightID"), Deleted = oRs.get_FieldValueLong("Deleted") != 0 });
			}
			return oRows.ToArray();
		}

		/// <summary>The user's groups: those it is a member of, and Everyone (key 2), whose rights every user holds.</summary>
		public Array GetMemberGroupsArr(int nProfilePrimaryKey)
		{
			List<GroupRow> oRows = new List<GroupRow>();
			IKdoRecordset oRs = Query("SELECT ProfilePrimaryKey, Name FROM Profile WHERE IsGroup = 1 AND (ProfilePrimaryKey IN (SELECT GroupKey FROM ProfileMember WHERE UserKey = @nKey) OR ProfilePrimaryKey = 2)",
				"nKey", nProfilePrimaryKey);
			for (; !oRs.EOF; oRs.MoveNext())
			{
				oRows.Add(new GroupRow { ProfilePrimaryKey = oRs.get_FieldValueLong("ProfilePrimaryKey"), Name = oRs.get_FieldValueString("Name") });
			}
			return oRows.ToArray();
		}

		/// <summary>Deletes the user, its rights and its group memberships.</summary>
		public void DeleteUser(int nProfilePrimaryKey)
		{
			foreach (string strSQL in new[] {
				"DELETE FROM ProfileRight WHERE ProfilePrimaryKey = @nKey",
				"DELETE FROM ProfileMember WHERE UserKey = @nKey",
				"DELETE FROM Profile WHERE ProfilePrimaryKey = @nKey" })
			{
				IKdoCommand oCommand = Database.GetNewCommand(strSQL, CommandType.kdoCmdSQLText);
				oCommand.AddParameter("nKey", nProfilePrimaryKey, 0);
				oCommand.Execute(false);
			}
		}

		public void Dispose()
		{
			CloseDatabase();
			m_oDatabase = null;
		}

		private IKdoDatabase Database
		{
			get
			{
				if (!IsDatabaseOpen())
				{
					throw new InvalidOperationException("The batch catalog is not open.");
				}
				return m_oDatabase;
			}
		}

		private IKdoRecordset Query(string strSQL, params object[] aoNamesAndValues)
		{
			IKdoCommand oCommand = Database.GetNewCommand(strSQL, CommandType.kdoCmdSQLText);
			for (int i = 0; i < aoNamesAndValues.Length; i += 2)
			{
				oCommand.AddParameter((string)aoNamesAndValues[i], aoNamesAndValues[i + 1], 0);
			}
			return oCommand.OpenRecordset();
		}
	}
}
