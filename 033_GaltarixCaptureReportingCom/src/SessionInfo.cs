/*
 * Holds session settings for COM callers and decides at construction whether reporting is on, from
 * an Enable attribute on a Reporting element in configuration XML. When reporting is on, a
 * reporting session-info object is created and all properties except IsInteractive read and write
 * through it; when it is off, that object stays null, setters do nothing and getters return
 * defaults.
 */
using System;
using System.Runtime.InteropServices;
using Galtarix.Reporting.Integration;
using Galtarix.RENLETEC.Xml;
using Galtarix.RENLETEC.Configuration;
using Galtarix.ACConfiguration;

namespace Galtarix.Capture.ReportingCom;

[ClassInterface(ClassInterfaceType.None)]
[Guid("32661FB9-6918-4079-9ECE-318ECBD3A1B8")]
[ComVisible(true)]
[ProgId("Galtarix.Capture.ReportingCom.SessionInfo")]
public class SessionInfo : Interfaces.ISessionInfo {
  internal ISessionInfo Implementation;
  bool m_bReportingEnabled = false;
  bool m_bIsInteractive = false;

  public bool ReportingEnabled {
    // True is ignored while no implementation exists, so reporting stays off until one is created.
    set { if (Implementation != null) m_bReportingEnabled = value; }
    get { if (Implementation == null) return false;
          else return m_bReportingEnabled;
        }
  }

  /// <summary>
  /// Stored in its own field, so it works whether reporting is on or off.
  /// </summary>
  public bool IsInteractive {
    get { return m_bIsInteractive; }
    set { m_bIsInteractive = value; }
  }

  public SessionInfo()
  {
    // Defaults to on: if reading the configuration throws or finds no Reporting element, reporting
    // is enabled.
    string strOn = "1";

    // determine if reporting is on
    try
    {
      IACConfig pConfig = new ACConfig();
      pConfig.Initialize(AscentInfo.ServerPath, AscentInfo.LocalPath);

      DataElement rootElement = new DataElement();
      rootElement.SetXmlString(pConfig.Read());

      DataElement pReporting = rootElement.FindChildElementByName("Reporting");
      if (pReporting != null && !pReporting.IsNull())
        strOn = pReporting.GetStringAttribute("Enable");
    }
    catch (Exception ex)
    {}

    // Trim lets a padded " 1 " count as on; any other value, such as "0", leaves reporting off.
    if (strOn.Trim() == "1")
    {
      Implementation = Galtarix.Reporting.Integration.Reporting.CreateSessionInfo();
      // Must follow the assignment above, since the setter ignores values while Implementation is
      // null.
      ReportingEnabled = true;
    }

    // set the flag to indicate if it is interactive or not
    // (Mono always answers false; a session with a display counts as interactive there)
    IsInteractive = System.Environment.UserInteractive || !string.IsNullOrEmpty(System.Environment.GetEnvironmentVariable("DISPLAY"));
  }

  public int SiteId {
    set { if (Implementation != null) Implementation.SiteId = value; }
    // Returns -1 when reporting is off; the string properties return an empty string instead.
    get { if (Implementation == null) return -1;
          else return Implementation.SiteId;
        }
  }

  public string SiteName {
    set	{ if (Implementation != null) Implementation.SiteName = value; }
    get	{ if (Implementation == null) return "";
          else return Implementation.SiteName;
        }
  }

  public string Station {
    set { if (Implementation != null) Implementation.Station = value; }
    get { if (Implementation == null) return "";
          else return Implementation.Station;
        }
  }

  public string ModuleId {
    set { if (Implementation != null) Implementation.ModuleId = value; }
    get { if (Implementation == null) return "";
          else return Implementation.ModuleId;
        }
  }

  public string ModuleName {
    set { if (Implementation != null) Implementation.ModuleName = value; }
    get { if (Implementation == null) return "";
          else return Implementation.ModuleName;
        }
  }

  public string UserId {
    set {
      if (Implementation != null) Implementation.UserId = value;
    }
    get {
      if (Implementation == null) return "";
      else return Implementation.UserId;
    }
  }

  public string UserName {
    set { if (Implementation != null) Implementation.UserName = value; }
    get { if (Implementation == null) return "";
          else return Implementation.UserName;
        }
  }

}
