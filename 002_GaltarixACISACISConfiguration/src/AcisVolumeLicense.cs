/*
 * Holds one volume license's figures: an ID, a type name, an absolute available and maximum pair,
 * and a period with its own periodic available and maximum pair. Every value has a public setter.
 * No setter checks its range or compares available with maximum, so keeping them consistent is up
 * to callers.
 */
using System;
using Galtarix.ACLicDefsLib;

namespace Galtarix.ACIS.ACISConfiguration
{

	public class AcisVolumeLicense
	{
		private int			m_nLicenseID;

		private string		m_strLicenseType = "";

		private int			m_nAbsoluteAvailable;
		private int			m_nAbsoluteMaximum;

		/// <summary>
		/// Starts at -1 cast to the enum type, which the parameterless constructor keeps.
		/// </summary>
		private ACLicPeriodEnumTag	m_ePeriod = (ACLicPeriodEnumTag)(-1);
		private	int				m_nPeriodicAvailable;
		private	int				m_nPeriodicMaximum;
		
		public AcisVolumeLicense()
		{
		}
		
		/// <summary>
		/// Parameters come with the periodic pair before the absolute pair, the reverse of the
		/// field order, so swapped arguments compile without complaint.
		/// </summary>
		[CLSCompliant(false)]
		public AcisVolumeLicense( int nLicenseID, string strLicenseType, ACLicPeriodEnumTag ePeriod, int nPeriodicAvailable, int nPeriodicMaximum, int nAbsoluteAvailable, int nAbsoluteMaximum)
		{
			m_nLicenseID			= nLicenseID;
			m_strLicenseType		= strLicenseType;
			m_nAbsoluteAvailable	= nAbsoluteAvailable;
			m_nAbsoluteMaximum		= nAbsoluteMaximum;
			m_ePeriod				= ePeriod;
			m_nPeriodicAvailable	= nPeriodicAvailable;
			m_nPeriodicMaximum		= nPeriodicMaximum;
		}

		/// <summary>
		/// Copies every value from another instance, so later setter calls on either one do not
		/// affect the other.
		/// </summary>
		public AcisVolumeLicense( AcisVolumeLicense oLicense)
		{
			m_nLicenseID			= oLicense.LicenseID;
			m_strLicenseType		= oLicense.LicenseType;
			m_nAbsoluteAvailable	= oLicense.AbsoluteAvailable;
			m_nAbsoluteMaximum		= oLicense.AbsoluteMaximum;
			m_ePeriod				= oLicense.Period;
			m_nPeriodicAvailable	= oLicense.PeriodicAvailable;
			m_nPeriodicMaximum		= oLicense.PeriodicMaximum;
		}


		public int LicenseID
		{
			get{return m_nLicenseID; }
			set{ m_nLicenseID = value; }
		}

		public string LicenseType
		{
			get{return m_strLicenseType; }
			set{ m_strLicenseType = value; }
		}

		public int AbsoluteAvailable
		{
			get{return m_nAbsoluteAvailable; }
			set
			{
				m_nAbsoluteAvailable = value;
			}
		}

		public int AbsoluteMaximum
		{
			get{return m_nAbsoluteMaximum; }
			set{ m_nAbsoluteMaximum = value; }
		}

		[CLSCompliant(false)]
		public ACLicPeriodEnumTag Period
		{
			get{return m_ePeriod; }
			set{ m_ePeriod = value; }
		}

		public int PeriodicAvailable
		{
			get{return m_nPeriodicAvailable; }
			set{ m_nPeriodicAvailable = value; }
		}

		public int PeriodicMaximum
		{
			get{return m_nPeriodicMaximum; }
			set{ m_nPeriodicMaximum = value; }
		}


	}
}
