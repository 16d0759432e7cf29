/*
 * Opens a reporting session, derives a session type from the module and interactivity, and hands
 * out batch sessions. OpenSession must come first, because the batch methods read its stored info
 * and session type; with reporting off they return a BatchSession built with null.
 */
using System.Runtime.InteropServices;
using Kr = Galtarix.Reporting;
using Galtarix.Capture.ReportingCom.Interfaces;

namespace Galtarix.Capture.ReportingCom;

[ClassInterface(ClassInterfaceType.None)]
[Guid("E66741E2-38A6-4E1E-8627-4EDB4995AB62")]
[ComVisible(true)]
[ProgId("Galtarix.Capture.ReportingCom.RuntimeSession")]
public class RuntimeSession : Interfaces.IRuntimeSession {
  Kr.Integration.ISession Implementation;
  Kr.Integration.ISessionType SessionType;
  Interfaces.ISessionInfo _sessionInfo;

  public void OpenSession(ISessionInfo info) {
    _sessionInfo = info;
    SessionType = Kr.Integration.Reporting.CreateSessionType();
    SessionType.IsAutomaticClassification = false;
    SessionType.IsCorrection = false;
    SessionType.IsRecognition = false;
    SessionType.IsValidation = false;
    SessionType.IsAttended = info.IsInteractive;
    // Lowercasing makes the match case-insensitive, so "Index.EXE" turns on validation; any other
    // module id leaves all four flags false.
    switch (info.ModuleId.ToLower()) {
      case "index.exe": SessionType.IsValidation = true; break;
      case "fp.exe": SessionType.IsRecognition = true; break;
    }
    // The session type is built before this return because the batch methods read IsAttended even
    // when reporting is off.
    if (!_sessionInfo.ReportingEnabled) return;
    // The cast requires info to be this assembly's SessionInfo.
    Implementation = Kr.Integration.Reporting.Open(((SessionInfo)_sessionInfo).Implementation);
  }

  public void CloseSession() {
    // Does nothing if the session was never opened, if reporting is off, or once it is already
    // closed.
    if (_sessionInfo == null || !_sessionInfo.ReportingEnabled || Implementation == null)
        return;
    try {
      Kr.Integration.Reporting.Close();
    } catch {}
    Implementation = null;    
  }

  public Interfaces.IBatchSession CreateBatch(IBatchInfo info) {
    Interfaces.IBatchSession ret = null;
    if (_sessionInfo.ReportingEnabled && Implementation != null) {
      ret = new BatchSession(Implementation.CreateBatch(((BatchInfo)info).Implementation, SessionType), SessionType.IsAttended);
    } else ret = new BatchSession(null, SessionType.IsAttended);
    return ret;
  }

  public Interfaces.IBatchSession OpenBatch(IBatchInfo info) {
    Interfaces.IBatchSession ret = null;
    if (_sessionInfo.ReportingEnabled && Implementation != null) {
      ret = new BatchSession(Implementation.OpenBatch(((BatchInfo)info).Implementation, SessionType), SessionType.IsAttended);
    } else ret = new BatchSession(null, SessionType.IsAttended);
    return ret;
  }
}
