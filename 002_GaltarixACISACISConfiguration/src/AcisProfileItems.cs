/*
 * Defines the rows a site profile is made of: modules that override routing, batch classes,
 * feature licences and volume-licence limits, plus the licence server's view of a feature licence.
 * Each row type can be built from its parts or read from the current row of an IKdoRecordset, and
 * the module and batch-class types can also be copied. The two licence types write themselves back
 * through Update, which gives the row a new ID every time it is called. A batch class owns the
 * list of its overriding modules. AddOverriddenModule stamps each module with the batch class's
 * ID, so the module row points back at its owner.
 */
using System;
using System.Collections;
using Galtarix.IKdoLib;
using Galtarix.ACLicDefsLib;
using Galtarix.ACIS.ACISInterface;

namespace Galtarix.ACIS.ACISConfiguration
{
	/// <summary>
	/// A module in a profile (a row of AcisCProcess): where it runs, and for an overridden batch
	/// class, that batch class and the site the batch is routed to.
	/// </summary>
	public class AcisProfileModule : ACModule
	{
		private string m_strProfileID = "";
		private string m_strAcisCBatchClassID = "";
		private string m_strSiteGUID = "";
		private ACIProcessLocationEnum m_eLocation = (ACIProcessLocationEnum)AcisConstant.Process_Fld_Location.DefaultValue;

		public AcisProfileModule(ACModule oModule, string strAcisCBatchClassID, string strProfileID, ACIProcessLocationEnum eLocation, string strSiteGUID)
			: base(oModule)
		{
			// A null batch-class ID or site GUID becomes "", so an unset link reads as an empty
			// string rather than null. The profile ID is kept exactly as given, null included.
			m_strAcisCBatchClassID = strAcisCBatchClassID ?? "";
			m_strProfileID = strProfileID;
			m_eLocation = eLocation;
			m_strSiteGUID = strSiteGUID ?? "";
		}

		/// <summary>
		/// Passes the source module twice: once as the ACModule that base(oModule) is built from,
		/// and once as the source of the four profile fields.
		/// </summary>
		public AcisProfileModule(AcisProfileModule oModule)
			: this(oModule, oModule.AcisCBatchClassID, oModule.ProfileID, oModule.Location, oModule.SiteGUID)
		{
		}

		/// <summary>
		/// The location column is cast to the enum without a range check, so a number with no
		/// matching member is kept as it is.
		/// </summary>
		internal AcisProfileModule(IKdoRecordset oRecordset, ACModule oModule)
			: this(oModule,
				oRecordset.get_FieldValueString(AcisConstant.Process_Fld_AcisCBatchClassID.FieldName),
				oRecordset.get_FieldValueString(AcisConstant.Process_Fld_ProfileID.FieldName),
				(ACIProcessLocationEnum)oRecordset.get_FieldValueLong(AcisConstant.Process_Fld_Location.FieldName),
				oRecordset.get_FieldValueString(AcisConstant.Process_Fld_SiteGUID.FieldName))
		{
		}

		public string ProfileID { get { return m_strProfileID; } set { m_strProfileID = value; } }
		public string AcisCBatchClassID { get { return m_strAcisCBatchClassID; } set { m_strAcisCBatchClassID = value; } }
		public string SiteGUID { get { return m_strSiteGUID; } set { m_strSiteGUID = value; } }
		public ACIProcessLocationEnum Location { get { return m_eLocation; } set { m_eLocation = value; } }
	}

	/// <summary>
	/// A batch class in a profile (a row of AcisCBatchClass) with the modules whose routing it
	/// overrides.
	/// </summary>
	public class AcisProfileBatchClass
	{
		/// <summary>
		/// Each new object gets its own GUID as its row ID. The copy and recordset constructors
		/// overwrite it.
		/// </summary>
		private string m_strID = AcisConstant.NewGuid();
		private string m_strProfileID = "";
		private int m_nBatchClassID = AcisConstant.INTEGER_NULL_VALUE;
		private string m_strBatchClassName = "";
		private string m_strDescription = "";
		private ACIProcessLocationEnum m_eRescanLocation = (ACIProcessLocationEnum)AcisConstant.Batch_Fld_RescanLocation.DefaultValue;
		private bool m_bRetainImages = true;
		private ArrayList m_oOverriddenModuleList = new ArrayList();

		/// <summary>
		/// Takes identity, name and description from the catalog batch class, and rescan location
		/// and image retention from the profile. A new batch class therefore starts with the
		/// profile's settings and no overridden modules.
		/// </summary>
		public AcisProfileBatchClass(ACBatchClass oBatchClass, IAcisSiteProfile oProfile)
		{
			m_strProfileID = oProfile.ProfileID;
			m_nBatchClassID = oBatchClass.BatchClassID;
			m_strBatchClassName = oBatchClass.BatchClassName;
			m_strDescription = oBatchClass.Description;
			m_eRescanLocation = oProfile.RescanLocation;
			m_bRetainImages = oProfile.RetainImages;
		}

		/// <summary>A copy with its own overridden-module list (the modules are copied too).</summary>
		public AcisProfileBatchClass(AcisProfileBatchClass oBatchClass)
		{
			// Keeps the source's ID, so the copy stands for the same row.
			m_strID = oBatchClass.ID;
			m_strProfileID = oBatchClass.ProfileID;
			m_nBatchClassID = oBatchClass.BatchClassID;
			m_strBatchClassName = oBatchClass.BatchClassName;
			m_strDescription = oBatchClass.Description;
			m_eRescanLocation = oBatchClass.RescanLocation;
			m_bRetainImages = oBatchClass.RetainImages;
			// Each module is copied rather than shared, so changing the copy's modules leaves the
			// source's modules alone.
			foreach (AcisProfileModule oModule in oBatchClass.OverriddenModuleList)
			{
				m_oOverriddenModuleList.Add(new AcisProfileModule(oModule));
			}
		}

		/// <summary>
		/// Name and description are not read here and stay empty until UpdateWithAdminData fills
		/// them. The retain flag reads true for any non-zero value. The overridden-module list
		/// starts empty.
		/// </summary>
		internal AcisProfileBatchClass(IKdoRecordset oRecordset)
		{
			m_strID = oRecordset.get_FieldValueString(AcisConstant.Batch_Fld_ID.FieldName);
			m_strProfileID = oRecordset.get_FieldValueString(AcisConstant.Batch_Fld_ProfileID.FieldName);
			m_nBatchClassID = oRecordset.get_FieldValueLong(AcisConstant.Batch_Fld_BatchClassID.FieldName);
			m_eRescanLocation = (ACIProcessLocationEnum)oRecordset.get_FieldValueLong(AcisConstant.Batch_Fld_RescanLocation.FieldName);
			m_bRetainImages = oRecordset.get_FieldValueLong(AcisConstant.Batch_Fld_RetainImages.FieldName) != 0;
		}

		public string ID { get { return m_strID; } }
		public string ProfileID { get { return m_strProfileID; } set { m_strProfileID = value; } }
		public int BatchClassID { get { return m_nBatchClassID; } }
		public string BatchClassName { get { return m_strBatchClassName; } }
		public string Description { get { return m_strDescription; } }
		public ACIProcessLocationEnum RescanLocation { get { return m_eRescanLocation; } set { m_eRescanLocation = value; } }
		public bool RetainImages { get { return m_bRetainImages; } set { m_bRetainImages = value; } }
		/// <summary>
		/// Exposes the live list, but only as an ICollection, so additions go through
		/// AddOverriddenModule and each module is stamped with this batch class's ID.
		/// </summary>
		public ICollection OverriddenModuleList { get { return m_oOverriddenModuleList; } }

		/// <summary>
		/// One overridden module is enough for the batch class to count as overriding routing.
		/// </summary>
		public bool IsOverriden()
		{
			return m_oOverriddenModuleList.Count > 0;
		}

		public void AddOverriddenModule(AcisProfileModule oModule)
		{
			// Changes the module in place, replacing whatever batch-class ID it held. The list
			// does not check for duplicates, so adding the same module twice lists it twice.
			oModule.AcisCBatchClassID = m_strID;
			m_oOverriddenModuleList.Add(oModule);
		}

		/// <summary>Takes the name and description the batch catalog holds now.</summary>
		public void UpdateWithAdminData(ACBatchClass oBatchClass, IAcisSiteProfile oProfile)
		{
			// Refreshes the two fields the recordset constructor leaves empty and moves the batch
			// class to oProfile's ID. Rescan location, the retain flag and the module list are
			// kept.
			m_strBatchClassName = oBatchClass.BatchClassName;
			m_strDescription = oBatchClass.Description;
			m_strProfileID = oProfile.ProfileID;
		}
	}

	/// <summary>A feature licence a profile hands each of its sites (a row of AcisCLicense).</summary>
	public class AcisProfileFeatureLicense
	{
		private int m_nLicenseID;
		private string m_strLicenseName = "";
		private int m_nCount;

		public AcisProfileFeatureLicense(int nLicenseID, string strLicenseName, int nCount)
		{
			m_nLicenseID = nLicenseID;
			m_strLicenseName = strLicenseName;
			m_nCount = nCount;
		}

		/// <summary>
		/// The row holds no name, so LicenseName stays empty until it is set through the property.
		/// </summary>
		internal AcisProfileFeatureLicense(IKdoRecordset oRecordset)
		{
			m_nLicenseID = oRecordset.get_FieldValueLong(AcisConstant.License_Fld_LicenseID.FieldName);
			m_nCount = oRecordset.get_FieldValueLong(AcisConstant.License_Fld_Count.FieldName);
		}

		public int LicenseID { get { return m_nLicenseID; } }
		public string LicenseName { get { return m_strLicenseName; } set { m_strLicenseName = value; } }
		public int Count { get { return m_nCount; } set { m_nCount = value; } }

		/// <summary>
		/// Each call writes a new GUID as the row ID and oProfile's ID as the owner, so writing the
		/// same licence twice gives two different IDs. The name is not written.
		/// </summary>
		internal void Update(IKdoRecordset oRs, IAcisSiteProfile oProfile)
		{
			oRs.set_FieldValue(AcisConstant.License_Fld_ID.FieldName, AcisConstant.NewGuid());
			oRs.set_FieldValue(AcisConstant.License_Fld_ProfileID.FieldName, oProfile.ProfileID);
			oRs.set_FieldValue(AcisConstant.License_Fld_LicenseID.FieldName, m_nLicenseID);
			oRs.set_FieldValue(AcisConstant.License_Fld_Count.FieldName, m_nCount);
		}
	}

	/// <summary>A profile's limit on a volume licence (a row of AcisCVolLicenseLimit).</summary>
	public class AcisProfileVolLicenseLimit
	{
		private int m_nLicenseID;
		private ACLicPeriodEnumTag m_ePeriod;
		private int m_nPeriodicLimit;
		private int m_nAbsoluteLimit;

		[CLSCompliant(false)]
		public AcisProfileVolLicenseLimit(int nLicenseID, ACLicPeriodEnumTag ePeriod, int nPeriodicLimit, int nAbsoluteLimit)
		{
			m_nLicenseID = nLicenseID;
			m_ePeriod = ePeriod;
			m_nPeriodicLimit = nPeriodicLimit;
			m_nAbsoluteLimit = nAbsoluteLimit;
		}

		/// <summary>
		/// The period column is cast to ACLicPeriodEnumTag without a range check.
		/// </summary>
		internal AcisProfileVolLicenseLimit(IKdoRecordset oRecordset)
		{
			m_nLicenseID = oRecordset.get_FieldValueLong(AcisConstant.VolLicenseLimit_Fld_LicenseID.FieldName);
			m_ePeriod = (ACLicPeriodEnumTag)oRecordset.get_FieldValueLong(AcisConstant.VolLicenseLimit_Fld_Period.FieldName);
			m_nPeriodicLimit = oRecordset.get_FieldValueLong(AcisConstant.VolLicenseLimit_Fld_PeriodicLimit.FieldName);
			m_nAbsoluteLimit = oRecordset.get_FieldValueLong(AcisConstant.VolLicenseLimit_Fld_AbsoluteLimit.FieldName);
		}

		public int LicenseID { get { return m_nLicenseID; } }
		[CLSCompliant(false)]
		public ACLicPeriodEnumTag Period { get { return m_ePeriod; } set { m_ePeriod = value; } }
		public int PeriodicLimit { get { return m_nPeriodicLimit; } set { m_nPeriodicLimit = value; } }
		public int AbsoluteLimit { get { return m_nAbsoluteLimit; } set { m_nAbsoluteLimit = value; } }

		/// <summary>
		/// Works like the feature licence's Update: a new GUID as the row ID, oProfile's ID as the
		/// owner, and the period written as its int value, which is the form the recordset
		/// constructor reads back.
		/// </summary>
		internal void Update(IKdoRecordset oRs, IAcisSiteProfile oProfile)
		{
			oRs.set_FieldValue(AcisConstant.VolLicenseLimit_Fld_ID.FieldName, AcisConstant.NewGuid());
			oRs.set_FieldValue(AcisConstant.VolLicenseLimit_Fld_ProfileID.FieldName, oProfile.ProfileID);
			oRs.set_FieldValue(AcisConstant.VolLicenseLimit_Fld_LicenseID.FieldName, m_nLicenseID);
			oRs.set_FieldValue(AcisConstant.VolLicenseLimit_Fld_Period.FieldName, (int)m_ePeriod);
			oRs.set_FieldValue(AcisConstant.VolLicenseLimit_Fld_PeriodicLimit.FieldName, m_nPeriodicLimit);
			oRs.set_FieldValue(AcisConstant.VolLicenseLimit_Fld_AbsoluteLimit.FieldName, m_nAbsoluteLimit);
		}
	}

	/// <summary>A feature licence of the licence server: how many remain of its maximum (-1: no limit).</summary>
	public class AcisFeatureLicense
	{
		private int m_nLicenseID;
		private string m_strLicenseType = "";
		private int m_nAvailable;
		private int m_nMaximum;

		public AcisFeatureLicense(int nLicenseID, string strLicenseType, int nAvailable, int nMaximum)
		{
			m_nLicenseID = nLicenseID;
			m_strLicenseType = strLicenseType;
			m_nAvailable = nAvailable;
			m_nMaximum = nMaximum;
		}

		public int LicenseID { get { return m_nLicenseID; } }
		public string LicenseType { get { return m_strLicenseType; } }
		/// <summary>
		/// Only Available can change after construction; the ID, type and maximum are fixed.
		/// </summary>
		public int Available { get { return m_nAvailable; } set { m_nAvailable = value; } }
		public int Maximum { get { return m_nMaximum; } }
	}
}
