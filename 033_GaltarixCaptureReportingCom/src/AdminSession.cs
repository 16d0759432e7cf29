/*
 * Relays administration events, such as logons, batch class edits, user and group changes and
 * script edits, from a COM caller to an admin session of the reporting library. Open must run
 * first: it keeps the session info and opens the reporting admin session only when that info
 * reports reporting as enabled. Each event method checks both the enabled flag and that a
 * reporting session exists, and does nothing otherwise. Events are therefore dropped while
 * reporting is off or after Close, but calling any member before Open throws, because the stored
 * info is still null. Close shuts reporting down and clears the session reference.
 */
using System;
using System.Runtime.InteropServices;
using Galtarix.Capture.ReportingCom.Interfaces;
using Galtarix.Reporting.Integration;
using Guid = System.Runtime.InteropServices.GuidAttribute;

namespace Galtarix.Capture.ReportingCom
{
    /// <summary>
    /// With ClassInterfaceType.None, COM clients reach this class only through IAdminSession, and
    /// the ProgId lets late-bound callers create it by name.
    /// </summary>
    [GuidAttribute("B2FC7EA0-8FCA-4579-B400-FCEDC4EEED2C")]
    [ClassInterface(ClassInterfaceType.None)]
    [ProgId("Galtarix.Capture.ReportingCom.AdminSession")]
    [ComVisible(true)]
    public class AdminSession : Interfaces.IAdminSession
    {
        #region Methods

        /// <summary>
        /// Stores info before checking the flag, so Close and every event method can read the flag
        /// later even when reporting stays off. The info must be this library's SessionInfo class,
        /// because its Implementation is handed to the reporting library; any other ISessionInfo
        /// implementation causes an InvalidCastException. A second call with reporting enabled
        /// replaces the earlier session.
        /// </summary>
        public void Open(Interfaces.ISessionInfo info)
        {
            _info = info;
            // Returning here leaves _implementation null, which turns every event method into a
            // no-op for this object.
            if (!_info.ReportingEnabled)                 // not enabled, so quit
                return;
            // The session is opened only after the enabled check, so this method never touches the
            // reporting library while reporting is off.
            _implementation = Galtarix.Reporting.Integration.Reporting.OpenAdminSession(((SessionInfo)_info).Implementation);
        }

        /// <summary>
        /// Requires Open to have run, since _info is dereferenced without a null check. When
        /// reporting is disabled nothing was opened, so nothing is closed and _implementation is
        /// left as it is.
        /// </summary>
        public void Close()
        {
            if (!_info.ReportingEnabled)                 // not enabled, so quit
                return;
            // Closes through the static Reporting entry point rather than through _implementation,
            // and swallows any exception it throws, so Close itself does not fail on this step.
            try
            {
                Galtarix.Reporting.Integration.Reporting.Close();
            }
            catch
            {
                // ignore: may cause closing reporting service
            }
            // Clearing the reference makes later event calls on this object no-ops even though
            // ReportingEnabled is still true. Open must be called again to resume reporting.
            _implementation = null;
        }
        #endregion

        #region IAdminSessionEvents Members

        /// <summary>
        /// Forwards the attempt unchanged, including failed logons flagged by bSuccessfulLogon.
        /// Like every event method below, it needs Open to have run first and silently does nothing
        /// when reporting is off or no session is open.
        /// </summary>
        public void Logon(string strUserId, string strUserName, bool bSuccessfulLogon)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.Logon(strUserId, strUserName, bSuccessfulLogon);
        }

        public void Logoff()
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.Logoff();
        }

        /// <summary>
        /// Every batch-class event from here to BatchClassSelectKtmMenu supplies a fixed empty
        /// string for one extra reporting parameter, and callers cannot set it. For all except
        /// BatchClassRename, it comes right after the batch class name.
        /// </summary>
        public void BatchClassCreate(string batchClassName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.BatchClassCreate(batchClassName, "");
        }

        /// <summary>
        /// The cab name is forwarded unchanged after the fixed empty argument, so the reporting
        /// call's argument order is not this method's order.
        /// </summary>
        public void BatchClassExport(string batchClassName, string cabName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.BatchClassExport(batchClassName, "", cabName);
        }

        public void BatchClassImport(string batchClassName, string cabName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.BatchClassImport(batchClassName, "", cabName);
        }

        /// <summary>
        /// The insert and remove pairs for document classes, folder classes, queues and workflow
        /// agents all share this shape: batch class name, fixed empty argument, then the member
        /// name.
        /// </summary>
        public void BatchClassInsertDocClass(string batchClassName, string docClassName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.BatchClassInsertDocClass(batchClassName, "", docClassName);
        }

        public void BatchClassRemoveDocClass(string batchClassName, string docClassName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.BatchClassRemoveDocClass(batchClassName, "", docClassName);
        }

        public void BatchClassInsertFolderClass(string batchClassName, string folderClassName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.BatchClassInsertFolderClass(batchClassName, "", folderClassName);
        }

        public void BatchClassRemoveFolderClass(string batchClassName, string folderClassName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.BatchClassRemoveFolderClass(batchClassName, "", folderClassName);
        }

        public void BatchClassInsertQueue(string batchClassName, string queueName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.BatchClassInsertQueue(batchClassName, "", queueName);
        }

        public void BatchClassRemoveQueue(string batchClassName, string queueName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.BatchClassRemoveQueue(batchClassName, "", queueName);
        }

        public void BatchClassInsertWorkflowAgent(string batchClassName, string agentName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.BatchClassInsertWorkflowAgent(batchClassName, "", agentName);
        }

        public void BatchClassRemoveWorkflowAgent(string batchClassName, string agentName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.BatchClassRemoveWorkflowAgent(batchClassName, "", agentName);
        }

        public void BatchClassPublish(string batchClassName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.BatchClassPublish(batchClassName, "");
        }

        public void BatchClassRemove(string batchClassName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.BatchClassRemove(batchClassName, "");
        }

        /// <summary>
        /// Here the fixed empty argument comes third, after both the original and the new name.
        /// </summary>
        public void BatchClassRename(string originalName, string newName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.BatchClassRename(originalName, newName, "");
        }

        public void BatchClassSelectKtmMenu(string batchClassName, string menuText)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.BatchClassSelectKtmMenu(batchClassName, "", menuText);
        }

        /// <summary>
        /// The script events for document classes, folder classes, field types and recognition
        /// profiles forward only the one name, with no extra argument.
        /// </summary>
        public void DocumentClassAddValidationScript(string docClassName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.DocumentClassAddValidationScript(docClassName);
        }

        public void DocumentClassEditValidationScript(string docClassName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.DocumentClassEditValidationScript(docClassName);
        }

        public void FolderClassAddValidationScript(string folderClassName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.FolderClassAddValidationScript(folderClassName);
        }

        public void FolderClassEditValidationScript(string folderClassName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.FolderClassEditValidationScript(folderClassName);
        }

        public void FieldTypeAddScript(string fieldTypeName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.FieldTypeAddScript(fieldTypeName);
        }

        public void FieldTypeEditScript(string fieldTypeName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.FieldTypeEditScript(fieldTypeName);
        }

        /// <summary>
        /// The id parameter is accepted for the COM interface but is not forwarded; only name and
        /// version reach the reporting library, so two modules that differ only by id are reported
        /// alike.
        /// </summary>
        public void CustomModuleAdd(string id, string name, string version)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.CustomModuleAdd(name, version);
        }

        /// <summary>
        /// As in CustomModuleAdd, id is dropped and only name and version are sent.
        /// </summary>
        public void CustomModuleRemove(string id, string name, string version)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.CustomModuleRemove(name, version);
        }

        /// <summary>
        /// Workflow agent events have no id parameter at all, unlike the custom module and export
        /// connector events.
        /// </summary>
        public void WorkflowAgentAdd(string name, string version)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.WorkflowAgentAdd(name, version);
        }

        public void WorkflowAgentRemove(string name, string version)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.WorkflowAgentRemove(name, version);
        }

        /// <summary>
        /// Unlike the custom module events, the export connector events forward the id together
        /// with name and version.
        /// </summary>
        public void ExportConnectorAdd(string id, string name, string version)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.ExportConnectorAdd(id, name, version);
        }

        public void ExportConnectorRemove(string id, string name, string version)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.ExportConnectorRemove(id, name, version);
        }

        /// <summary>
        /// The enable and disable pairs for user profiles and single sign-on carry no arguments;
        /// only the switch itself is reported.
        /// </summary>
        public void EnableUserProfiles()
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.EnableUserProfiles();
        }

        public void DisableUserProfiles()
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.DisableUserProfiles();
        }

        public void EnableSingleSignon()
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.EnableSingleSignon();
        }

        public void DisableSingleSignon()
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.DisableSingleSignon();
        }

        /// <summary>
        /// Group and user events pass identifiers and names straight through as given, without the
        /// GUID normalization that the batch edit session applies to its ids.
        /// </summary>
        public void GroupAddAssignedClass(string groupId, string batchClassName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.GroupAddAssignedClass(groupId, batchClassName);
        }

        public void GroupRemoveAssignedClass(string groupId, string batchClassName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.GroupRemoveAssignedClass(groupId, batchClassName);
        }

        public void GroupAddAssignedModule(string groupId, string modId)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.GroupAddAssignedModule(groupId, modId);
        }

        public void GroupRemoveAssignedModule(string groupId, string modId)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.GroupRemoveAssignedModule(groupId, modId);
        }

        /// <summary>
        /// The source name goes first and the new name second, the same order the reporting call
        /// takes.
        /// </summary>
        public void GroupCopy(string originalName, string newName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.GroupCopy(originalName, newName);
        }

        public void GroupCreate(string groupId)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.GroupCreate(groupId);
        }

        public void GroupRemove(string groupId)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.GroupRemove(groupId);
        }

        /// <summary>
        /// Only the group id is reported; which members were added or removed is not passed.
        /// </summary>
        public void GroupEditMembers(string groupId)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.GroupEditMembers(groupId);
        }

        public void GroupEnableAdminAccess(string groupId)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.GroupEnableAdminAccess(groupId);
        }

        public void GroupDisableAdminAccess(string groupId)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.GroupDisableAdminAccess(groupId);
        }

        /// <summary>
        /// Group import and export send the cab name directly after the group id, with no fixed
        /// empty argument, unlike the batch-class import and export.
        /// </summary>
        public void GroupImport(string groupId, string cabName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.GroupImport(groupId, cabName);
        }

        public void GroupExport(string groupId, string cabName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.GroupExport(groupId, cabName);
        }

        /// <summary>
        /// Permission to manage profiles is reported separately for single users and for groups,
        /// through distinct reporting calls.
        /// </summary>
        public void UserAllowProfileManagement(string userId)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.UserAllowProfileManagement(userId);
        }

        public void UserForbidProfileManagement(string userId)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.UserForbidProfileManagement(userId);
        }

        public void GroupAllowProfileManagement(string groupId)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.GroupAllowProfileManagement(groupId);
        }

        public void GroupForbidProfileManagement(string groupId)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.GroupForbidProfileManagement(groupId);
        }

        public void UserAddAssignedClass(string userId, string batchClassName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.UserAddAssignedClass(userId, batchClassName);
        }

        public void UserRemoveAssignedClass(string userId, string batchClassName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.UserRemoveAssignedClass(userId, batchClassName);
        }

        public void UserAddAssignedModule(string userId, string modId)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.UserAddAssignedModule(userId, modId);
        }

        public void UserRemoveAssignedModule(string userId, string modId)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.UserRemoveAssignedModule(userId, modId);
        }

        /// <summary>
        /// Mirrors GroupCopy for users: original name first, then the new name.
        /// </summary>
        public void UserCopy(string originalName, string newName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.UserCopy(originalName, newName);
        }

        public void UserCreate(string userId)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.UserCreate(userId);
        }

        public void UserRemove(string userId)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.UserRemove(userId);
        }

        public void UserEnableAdminAccess(string userId)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.UserEnableAdminAccess(userId);
        }

        public void UserDisableAdminAccess(string userId)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.UserDisableAdminAccess(userId);
        }

        /// <summary>
        /// User import and export take the same two values as the group pair, user id then cab
        /// name.
        /// </summary>
        public void UserExport(string userId, string cabName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.UserExport(userId, cabName);
        }

        public void UserImport(string userId, string cabName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.UserImport(userId, cabName);
        }

        /// <summary>
        /// Follows the same single-name pattern as the other script events.
        /// </summary>
        public void RecognitionProfileAddScript(string recogProfileName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.RecognitionProfileAddScript(recogProfileName);
        }

        public void RecognitionProfileEditScript(string recogProfileName)
        {
            if (_info.ReportingEnabled && _implementation != null)
                _implementation.RecognitionProfileEditScript(recogProfileName);
        }

        #endregion

        #region Private Variables
        /// <summary>
        /// Null until Open succeeds with reporting enabled, and null again after Close; every event
        /// method tests it before use.
        /// </summary>
        private Galtarix.Reporting.Integration.IAdminSession _implementation; // Reporting Lib object
        /// <summary>
        /// Assigned by each Open call, whether or not reporting is enabled, and read by Close and
        /// all event methods.
        /// </summary>
        private Interfaces.ISessionInfo _info;        // abs object that cointains reporting info
        #endregion
    }
}
