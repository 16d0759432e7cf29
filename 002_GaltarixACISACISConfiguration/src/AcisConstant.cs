using System;
using Galtarix.IKdoLib ;
using Galtarix.ACIS.ACISServer ;

namespace Galtarix.ACIS.ACISConfiguration
{
	/// <summary>
	/// contains structure for database field definition
	/// </summary>
	public struct AcisDBField
	{
		public AcisDBField (  string strName , 
								int		nOrdinal ,
								object	oValue )
		{
			FieldName = strName ;
			FieldOrdinal = nOrdinal ;
			DefaultValue = oValue ;
		}

		/// <summary>
		/// name of the field
		/// </summary>
		public string FieldName ;
		/// <summary>
		/// ordinal of the field - not 0-based
		/// </summary>
		public int FieldOrdinal ;
		/// <summary>
		/// default vaule of the field
		/// </summary>
		public object DefaultValue ;
	}

	/// <summary>
	/// Constants and helpers for the configuration profile database.
	/// </summary>
	public class AcisConstant
	{
		/// <summary>
		/// Used to identify which data type value to return for a null value.
		/// </summary>
		public enum DataTypeT 
		{
			STRING ,
			INTEGER ,
			DATETIME ,
			COLLECTION
		}

		/// <summary>
		/// test value if it is set to null value or empty value based on type
		/// </summary>
		/// <param name="oValue">Object contains the data value</param>
		/// <param name="nDataType">Contains the data type of the value</param>
		/// <returns>True if value is null value and False if value is not a null value or empty</returns>
		public static bool IsNull ( object oValue , AcisConstant.DataTypeT nDataType )
		{
			bool bNull  = false ;

			if ( nDataType == DataTypeT.STRING )
			{
				// A null value becomes an empty string here, so it is not seen as
				// STRING_NULL_VALUE.
				string strValue = Convert.ToString ( oValue ) ;
				bNull = strValue.Equals ( STRING_NULL_VALUE ) ;
			}
			else if ( nDataType == AcisConstant.DataTypeT.INTEGER )
			{
				// Convert.ToInt32 turns a null into 0, not -1, so a null value counts as not null
				// for INTEGER.
				int nValue = Convert.ToInt32 ( oValue ) ;
				bNull = ( nValue == INTEGER_NULL_VALUE ) ;			
			}
			else if ( nDataType == AcisConstant.DataTypeT.DATETIME )
			{
				DateTime oValue1 = Convert.ToDateTime ( oValue ) ;
				// The null date is the DateTime with zero ticks, which is also what
				// Convert.ToDateTime returns for null, so a null value counts as null here.
				bNull = oValue1 == new System.DateTime ( DATETIME_NULL_VALUE ) ;	
			}
			else if ( nDataType == DataTypeT.COLLECTION )
			{
				bNull = ( oValue == null ) ;	
			}

			return bNull ;
		}
		/// <summary>
		/// returns a value which represents the null value based on type
		/// </summary>
		/// <param name="nDataType">Contains the data type of the value</param>
		/// <returns>null value for the type</returns>
		public static object GetNullValue ( AcisConstant.DataTypeT nDataType )
		{
			if ( nDataType == DataTypeT.STRING )
			{
				return STRING_NULL_VALUE ;
			}
			else if ( nDataType == AcisConstant.DataTypeT.INTEGER )
			{
				return INTEGER_NULL_VALUE ;			
			}
			else if ( nDataType == AcisConstant.DataTypeT.DATETIME )
			{
				return new System.DateTime ( DATETIME_NULL_VALUE ) ;	
			}

			// COLLECTION, and any other type, uses a real null as its null value.
			return null ;
		}

		internal static System.DateTime GetDateTimeField ( IKdoRecordset oRecordset , string strFieldName )
		{
			object oValue = oRecordset.get_FieldValue ( strFieldName ) ;
			// Database nulls are read as zero ticks, which matches the null value that IsNull uses
			// for DATETIME.
			return ( oValue == null || oValue is System.DBNull ) ? new System.DateTime ( DATETIME_NULL_VALUE ) : (System.DateTime) oValue ;
		}

		public static void LogToConsole ( string strMsg )
		{
			System.Console.WriteLine ( System.DateTime.Now.ToLongTimeString () + ": " + strMsg ) ;
		}

		internal static string NewGuid ()
		{
			// The "B" format puts braces around the GUID, in the same form as
			// gc_strCentralSiteProfileGUID.
			return System.Guid.NewGuid ().ToString ( "B" ) ;
		}
		//constant definition for name for the Profile database.
		//all Site table field definition
		public static AcisDBField Site_Fld_SiteGUID = new AcisDBField ( "SiteGUID" , 0 , null ) ;
		public static AcisDBField Site_Fld_SiteName = new AcisDBField ( "SiteName" , 1  , null ) ;
		public static AcisDBField Site_Fld_SiteID = new AcisDBField ( "SiteID" , 2 , INTEGER_NULL_VALUE ) ;
		public static AcisDBField Site_Fld_ProfileID = new AcisDBField ( "ProfileID" , 3 , INTEGER_NULL_VALUE ) ;
		public static AcisDBField Site_Fld_Revision = new AcisDBField ( "Revision" , 4 , 1 ) ;
		public static AcisDBField Site_Fld_ACVersion = new AcisDBField ( "ACVersion" , 5 , null ) ;
		/// <summary>
		/// This field has ordinal 5, the same as ACVersion.
		/// </summary>
		public static AcisDBField Site_Fld_LastUpload = new AcisDBField ( "LastUpload" , 5 , new System.DateTime ( DATETIME_NULL_VALUE ) ) ;
		public static AcisDBField Site_Fld_LastDownloadStart = new AcisDBField ( "LastDownloadStart" , 6 , new System.DateTime ( DATETIME_NULL_VALUE ) ) ;
		public static AcisDBField Site_Fld_LastDownloadComplete = new AcisDBField ( "LastDownloadComplete" , 7 , new System.DateTime ( DATETIME_NULL_VALUE ) ) ;
		/// <summary>
		/// The field is named ACISAdminRevision, which differs from the constant's name.
		/// </summary>
		public static AcisDBField Site_Fld_LastACISAdminRevision = new AcisDBField ( "ACISAdminRevision" , 8 , 0 ) ;
		public static AcisDBField Site_Fld_BatchCatalogRevision = new AcisDBField ( "BatchCatalogRevision" , 9 , 0 ) ;
		public static AcisDBField Site_Fld_LicenseVersion = new AcisDBField ( "LicenseVersion" , 10 , 0 ) ;
		public static AcisDBField Site_Fld_OldLicenseActivation = new AcisDBField ( "OldLicenseActivation" , 11 , null ) ;
		public static AcisDBField Site_Fld_NewLicenseActivation = new AcisDBField ( "NewLicenseActivation" , 12 , null ) ;
		public static AcisDBField Site_Fld_DatabaseVersion = new AcisDBField ( "DatabaseVersion" , 13 , 0 ) ;

		//all profile table field definition
		public static AcisDBField Profile_Fld_ProfileID = new AcisDBField ( "ProfileID" , 0 , null ) ;
		public static AcisDBField Profile_Fld_Name = new AcisDBField ( "Name" , 1 , null ) ;
		public static AcisDBField Profile_Fld_SystemProfile = new AcisDBField ( "System" , 2 , 0 ) ;
		public static AcisDBField Profile_Fld_Revision = new AcisDBField ( "Revision" , 3 , 1 ) ;
		public static AcisDBField Profile_Fld_CentralControl = new AcisDBField ( "CentralControl" , 4 , false ) ;
		public static AcisDBField Profile_Fld_RSAPollingStart = new AcisDBField ( "RSAPollingStart" , 5 , new System.DateTime ( 0 ) ) ;
		/// <summary>
		/// The polling interval is in seconds: 24*60*60 is 86400, one day.
		/// </summary>
		public static AcisDBField Profile_Fld_RSAPollingInterval = new AcisDBField ( "RSAPollingInterval" , 6 , 24 * 60 * 60 ) ;
		/// <summary>
		/// A retry every 900 seconds (15 minutes), repeated for up to RSARetryUpto, which is 28800
		/// seconds (8 hours).
		/// </summary>
		public static AcisDBField Profile_Fld_RSARetryInterval = new AcisDBField ( "RSARetryInterval" , 7 , 15 * 60 ) ;
		public static AcisDBField Profile_Fld_RSARetryUpto = new AcisDBField ( "RSARetryUpto" , 8 , 8 * 60 * 60 ) ;
		/// <summary>
		/// The status poll runs every 300 seconds, that is every 5 minutes.
		/// </summary>
		public static AcisDBField Profile_Fld_RSAStatusPollingInterval = new AcisDBField ( "RSAStatusPollingInterval" , 9 , 5 * 60 ) ;
		public static AcisDBField Profile_Fld_InteractivePollingInterval = new AcisDBField ( "InteractivePollingInterval" , 10 , 10 ) ;
		public static AcisDBField Profile_Fld_AllBatchClasses = new AcisDBField ( "AllowAllBatchClasses" , 11 , true ) ;
		public static AcisDBField Profile_Fld_RescanLocation = new AcisDBField ( "RescanLocation" , 12 , ProfileProperties.RescanLocationDefault ) ;
		public static AcisDBField Profile_Fld_RetainImages = new AcisDBField ( "RetainImages" , 13 , true ) ;
		//all Process table field definition
		public static AcisDBField Process_Fld_ID = new AcisDBField ( "AcisCProcessID" , 0 , null ) ;
		public static AcisDBField Process_Fld_ProfileID = new AcisDBField ( "ProfileID" , 1 , null ) ;
		public static AcisDBField Process_Fld_UniqueID = new AcisDBField ( "UniqueID" , 2 , null ) ;
		public static AcisDBField Process_Fld_AcisCBatchClassID = new AcisDBField ( "AcisCBatchClassID" , 3 , null ) ;
		public static AcisDBField Process_Fld_Location = new AcisDBField ( "Location" , 4 , ProcessProperties.LocationDefault ) ;
		public static AcisDBField Process_Fld_SiteGUID = new AcisDBField ( "SiteGUID" , 5 , null ) ;
		//all BatchClass table field defintion
		public static AcisDBField Batch_Fld_ID = new AcisDBField ( "AcisCBatchClassID" , 0 , null ) ;
		public static AcisDBField Batch_Fld_ProfileID = new AcisDBField ( "ProfileID" , 1 , null ) ;
		public static AcisDBField Batch_Fld_BatchClassID = new AcisDBField ( "BatchClassID" , 2 , INTEGER_NULL_VALUE ) ;
		public static AcisDBField Batch_Fld_OverrideModuleID = new AcisDBField ( "OverrideModuleID" , 3 , null ) ;
		public static AcisDBField Batch_Fld_RescanLocation = new AcisDBField ( "RescanLocation" , 4 , BatchClassProperties.RescanLocationDefault ) ;
		public static AcisDBField Batch_Fld_RetainImages = new AcisDBField ( "RetainImages" , 5 , true ) ;
		//all license table field deinitions
		public static AcisDBField License_Fld_ID = new AcisDBField ( "AcisCLicenseID" , 0 , null ) ;
		public static AcisDBField License_Fld_ProfileID = new AcisDBField ( "ProfileID" , 1 , null ) ;
		public static AcisDBField License_Fld_LicenseID = new AcisDBField ( "LicenseID" , 2 , INTEGER_NULL_VALUE ) ;
		/// <summary>
		/// This field has ordinal 4; there is no field with ordinal 3 in this table.
		/// </summary>
		public static AcisDBField License_Fld_Count = new AcisDBField ( "Count" , 4 , 0 ) ;
		//all volume license field definition
		public static AcisDBField VolLicenseLimit_Fld_ID = new AcisDBField ( "AcisCVolLicenseLimitID" , 0 , null ) ;
		public static AcisDBField VolLicenseLimit_Fld_ProfileID = new AcisDBField ( "ProfileID" , 1 , null ) ;
		public static AcisDBField VolLicenseLimit_Fld_LicenseID = new AcisDBField ( "LicenseID" , 2 , INTEGER_NULL_VALUE ) ;
		public static AcisDBField VolLicenseLimit_Fld_Period = new AcisDBField ( "Period" , 3 , INTEGER_NULL_VALUE ) ;
		public static AcisDBField VolLicenseLimit_Fld_PeriodicLimit = new AcisDBField ( "PeriodicLimit" , 4 , 0 ) ;
		public static AcisDBField VolLicenseLimit_Fld_AbsoluteLimit = new AcisDBField ( "AbsoluteLimit" , 5 , 0 ) ;
		//all option table field definition
		public static AcisDBField Option_Fld_DefaultBehavior = new AcisDBField ( "DefaultBehavior" , 0 , 0 ) ;
		/// <summary>
		/// This field has ordinal 0, the same as DefaultBehavior.
		/// </summary>
		public static AcisDBField Option_Fld_LicenseCheckSum = new AcisDBField ( "LicenseCheckSum" , 0 , 0 ) ;
		/// <summary>
		/// By default, the central site profile ID is the constant GUID string.
		/// </summary>
		public static AcisDBField Option_Fld_CentralSiteProfileID = new AcisDBField ( "CentralSiteProfileID" , 2 , gc_strCentralSiteProfileGUID ) ;
		public static AcisDBField Option_Fld_AdminRevision = new AcisDBField ( "AdminRevision" , 3 , 0 ) ;
		//all alternate server table field definition
		public static AcisDBField Alt_Fld_SiteGuid = new AcisDBField ( "SiteGUID" , 0 , null ) ;
		public static AcisDBField Alt_Fld_SiteName = new AcisDBField ( "SiteName" , 1 , "" ) ;
		public static AcisDBField Alt_Fld_SiteURL = new AcisDBField ( "SiteURL" , 2 , "" ) ;
		//all priority list table field
		public static AcisDBField PriorityList_Fld_ID = new AcisDBField ( "AcisCSitePriorityListID" , 0 , null ) ;
		public static AcisDBField PriorityList_Fld_ProfileID = new AcisDBField ( "ProfileID" , 1 , null ) ;
		public static AcisDBField PriorityList_Fld_SiteGUID = new AcisDBField ( "SiteGUID" , 2 , null ) ;
		public static AcisDBField PriorityList_Fld_Priority = new AcisDBField ( "Priority" , 3 , 0 ) ;

		//constant definition for table name
		public const string Table_Site = "AcisCSite";
		public const string Table_Profile = "AcisCProfile";
		public const string Table_Process = "AcisCProcess";
		public const string Table_BatchClass = "AcisCBatchClass";
		public const string Table_License = "AcisCLicense";
		public const string Table_VolumeLicenseLimit = "AcisCVolLicenseLimit" ;
		public	const string Table_Option = "AcisCOptions";
		public const string Table_AcisRProperty = "AcisRProperty";
		public const string Table_AcisCFailoverSite = "AcisCFailoverSite" ;
		public const string Table_AcisCSitePriorityList = "AcisCSitePriorityList" ;


		/// <summary>
		/// constant for the central site profile GUID
		/// </summary>
		public const string gc_strCentralSiteProfileGUID = "{F5B31A9F-1511-49e5-AE47-D0C91C3AD2B3}" ;
		/// <summary>
		/// string value for null value
		/// </summary>
		public const string STRING_NULL_VALUE = "{null}";
		/// <summary>
		/// returns integer value for null value
		/// </summary>
		public const int INTEGER_NULL_VALUE = -1;
		/// <summary>
		/// ticks of the date time value for null value
		/// </summary>
		public const long DATETIME_NULL_VALUE = 0 ; // new System.DateTime ( 0 )
		/// <summary>
		/// Common constants
		/// </summary>
		public const string PrefixErr       = "IDS_";         //Prefix for error resource strings

		public	const string PrefixModule = "Module" ;
		public const string PrefixProfile = "Profile" ;
		public const string PrefixLicense = "License" ;

		//ACISAdmin extension constants
		/// <summary>
		/// name of key in Windows registry which control whether ACIS clients participate in central control
		/// </summary>
		public	const string ACIProp_CentralControl = "Central Control" ;
		/// <summary>
		/// defines time when RSA scheduling will start
		/// </summary>
		public	const string ACIProp_RSAPollingStart = "RSA Polling Start" ;
		/// <summary>
		/// defines interval in seconds for RSA polling
		/// </summary>
		public	const string ACIProp_RSAPollingInterval = "RSA Polling Interval" ;
		/// <summary>
		/// defines interval in seconds to retry RSA polling
		/// </summary>
		public	const string ACIProp_RSARetryInterval = "RSA Retry Interval" ;
		/// <summary>
		/// defines duration in seconds of period to retry RSA polling
		/// </summary>
		public	const string ACIProp_RSARetryUpto = "RSA Retry Max" ;
		/// <summary>
		/// defines interval in seconds for RSA polling of status alone (no download)
		/// </summary>
		public	const string ACIProp_RSAStatusPollingInterval = "RSA Status Polling Interval" ;

		public const string gc_strDatabasePassword = "<database-password>" ;
	}
}
