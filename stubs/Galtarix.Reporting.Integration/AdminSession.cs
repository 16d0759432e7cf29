// Stand-in for the reporting service's client library Galtarix.Reporting.Integration: the admin
// session, which reports each change an administrator makes (one journal element per call).
using System.Xml.Linq;

namespace Galtarix.Reporting.Integration
{
    public interface IAdminSession
    {
        void Logon(string userId, string userName, bool successfulLogon);
        void Logoff();
        void BatchClassCreate(string batchClassName, string classDescription);
        void BatchClassExport(string batchClassName, string classDescription, string cabName);
        void BatchClassImport(string batchClassName, string classDescription, string cabName);
        void BatchClassInsertDocClass(string batchClassName, string classDescription, string docClassName);
        void BatchClassRemoveDocClass(string batchClassName, string classDescription, string docClassName);
        void BatchClassInsertFolderClass(string batchClassName, string classDescription, string folderClassName);
        void BatchClassRemoveFolderClass(string batchClassName, string classDescription, string folderClassName);
        void BatchClassInsertQueue(string batchClassName, string classDescription, string queueName);
        void BatchClassRemoveQueue(string batchClassName, string classDescription, string queueName);
        void BatchClassInsertWorkflowAgent(string batchClassName, string classDescription, string agentName);
        void BatchClassRemoveWorkflowAgent(string batchClassName, string classDescription, string agentName);
        void BatchClassPublish(string batchClassName, string classDescription);
        void BatchClassRemove(string batchClassName, string classDescription);
        void BatchClassRename(string originalName, string newName, string classDescription);
        void BatchClassSelectKtmMenu(string batchClassName, string classDescription, string menuText);
        void DocumentClassAddValidationScript(string docClassName);
        void DocumentClassEditValidationScript(string docClassName);
        void FolderClassAddValidationScript(string folderClassName);
        void FolderClassEditValidationScript(string folderClassName);
        void FieldTypeAddScript(string fieldTypeName);
        void FieldTypeEditScript(string fieldTypeName);
        void CustomModuleAdd(string name, string version);
        void CustomModuleRemove(string name, string version);
        void WorkflowAgentAdd(string name, string version);
        void WorkflowAgentRemove(string name, string version);
        void ExportConnectorAdd(string id, string name, string version);
        void ExportConnectorRemove(string id, string name, string version);
        void EnableUserProfiles();
        void DisableUserProfiles();
        void EnableSingleSignon();
        void DisableSingleSignon();
        void GroupAddAssignedClass(string groupId, string batchClassName);
        void GroupRemoveAssignedClass(string groupId, string batchClassName);
        void GroupAddAssignedModule(string groupId, string modId);
        void GroupRemoveAssignedModule(string groupId, string modId);
        void GroupCopy(string originalName, string newName);
        void GroupCreate(string groupId);
        void GroupRemove(string groupId);
        void GroupEditMembers(string groupId);
        void GroupEnableAdminAccess(string groupId);
        void GroupDisableAdminAccess(string groupId);
        void GroupImport(string groupId, string cabName);
        void GroupExport(string groupId, string cabName);
        void UserAllowProfileManagement(string userId);
        void UserForbidProfileManagement(string userId);
        void GroupAllowProfileManagement(string groupId);
        void GroupForbidProfileManagement(string groupId);
        void UserAddAssignedClass(string userId, string batchClassName);
        void UserRemoveAssignedClass(string userId, string batchClassName);
        void UserAddAssignedModule(string userId, string modId);
        void UserRemoveAssignedModule(string userId, string modId);
        void UserCopy(string originalName, string newName);
        void UserCreate(string userId);
        void UserRemove(string userId);
        void UserEnableAdminAccess(string userId);
        void UserDisableAdminAccess(string userId);
        void UserExport(string userId, string cabName);
        void UserImport(string userId, string cabName);
        void RecognitionProfileAddScript(string recogProfileName);
        void RecognitionProfileEditScript(string recogProfileName);
    }

    class AdminSession : IAdminSession
    {
        readonly string _session;
        internal AdminSession(string session) { _session = session; }

        void Report(string name, params string[] nameValues) =>
            Journal.Write(new XElement(name, new XAttribute("Session", _session), Journal.Attributes(nameValues)));

        public void Logon(string userId, string userName, bool successfulLogon) =>
            Report(nameof(Logon), "UserId", userId, "UserName", userName, "SuccessfulLogon", successfulLogon.ToString());
        public void Logoff() => Report(nameof(Logoff));
        public void BatchClassCreate(string batchClassName, string classDescription) =>
            Report(nameof(BatchClassCreate), "BatchClassName", batchClassName, "ClassDescription", classDescription);
        public void BatchClassExport(string batchClassName, string classDescription, string cabName) =>
            Report(nameof(BatchClassExport), "BatchClassName", batchClassName, "ClassDescription", classDescription, "CabName", cabName);
        public void BatchClassImport(string batchClassName, string classDescription, string cabName) =>
            Report(nameof(BatchClassImport), "BatchClassName", batchClassName, "ClassDescription", classDescription, "CabName", cabName);
        public void BatchClassInsertDocClass(string batchClassName, string classDescription, string docClassName) =>
            Report(nameof(BatchClassInsertDocClass), "BatchClassName", batchClassName, "ClassDescription", classDescription, "DocClassName", docClassName);
        public void BatchClassRemoveDocClass(string batchClassName, string classDescription, string docClassName) =>
            Report(nameof(BatchClassRemoveDocClass), "BatchClassName", batchClassName, "ClassDescription", classDescription, "DocClassName", docClassName);
        public void BatchClassInsertFolderClass(string batchClassName, string classDescription, string folderClassName) =>
            Report(nameof(BatchClassInsertFolderClass), "BatchClassName", batchClassName, "ClassDescription", classDescription, "FolderClassName", folderClassName);
        public void BatchClassRemoveFolderClass(string batchClassName, string classDescription, string folderClassName) =>
            Report(nameof(BatchClassRemoveFolderClass), "BatchClassName", batchClassName, "ClassDescription", classDescription, "FolderClassName", folderClassName);
        public void BatchClassInsertQueue(string batchClassName, string classDescription, string queueName) =>
            Report(nameof(BatchClassInsertQueue), "BatchClassName", batchClassName, "ClassDescription", classDescription, "QueueName", queueName);
        public void BatchClassRemoveQueue(string batchClassName, string classDescription, string queueName) =>
            Report(nameof(BatchClassRemoveQueue), "BatchClassName", batchClassName, "ClassDescription", classDescription, "QueueName", queueName);
        public void BatchClassInsertWorkflowAgent(string batchClassName, string classDescription, string agentName) =>
            Report(nameof(BatchClassInsertWorkflowAgent), "BatchClassName", batchClassName, "ClassDescription", classDescription, "AgentName", agentName);
        public void BatchClassRemoveWorkflowAgent(string batchClassName, string classDescription, string agentName) =>
            Report(nameof(BatchClassRemoveWorkflowAgent), "BatchClassName", batchClassName, "ClassDescription", classDescription, "AgentName", agentName);
        public void BatchClassPublish(string batchClassName, string classDescription) =>
            Report(nameof(BatchClassPublish), "BatchClassName", batchClassName, "ClassDescription", classDescription);
        public void BatchClassRemove(string batchClassName, string classDescription) =>
            Report(nameof(BatchClassRemove), "BatchClassName", batchClassName, "ClassDescription", classDescription);
        public void BatchClassRename(string originalName, string newName, string classDescription) =>
            Report(nameof(BatchClassRename), "OriginalName", originalName, "NewName", newName, "ClassDescription", classDescription);
        public void BatchClassSelectKtmMenu(string batchClassName, string classDescription, string menuText) =>
            Report(nameof(BatchClassSelectKtmMenu), "BatchClassName", batchClassName, "ClassDescription", classDescription, "MenuText", menuText);
        public void DocumentClassAddValidationScript(string docClassName) =>
            Report(nameof(DocumentClassAddValidationScript), "DocClassName", docClassName);
        public void DocumentClassEditValidationScript(string docClassName) =>
            Report(nameof(DocumentClassEditValidationScript), "DocClassName", docClassName);
        public void FolderClassAddValidationScript(string folderClassName) =>
            Report(nameof(FolderClassAddValidationScript), "FolderClassName", folderClassName);
        public void FolderClassEditValidationScript(string folderClassName) =>
            Report(nameof(FolderClassEditValidationScript), "FolderClassName", folderClassName);
        public void FieldTypeAddScript(string fieldTypeName) =>
            Report(nameof(FieldTypeAddScript), "FieldTypeName", fieldTypeName);
        public void FieldTypeEditScript(string fieldTypeName) =>
            Report(nameof(FieldTypeEditScript), "FieldTypeName", fieldTypeName);
        public void CustomModuleAdd(string name, string version) =>
            Report(nameof(CustomModuleAdd), "Name", name, "Version", version);
        public void CustomModuleRemove(string name, string version) =>
            Report(nameof(CustomModuleRemove), "Name", name, "Version", version);
        public void WorkflowAgentAdd(string name, string version) =>
            Report(nameof(WorkflowAgentAdd), "Name", name, "Version", version);
        public void WorkflowAgentRemove(string name, string version) =>
            Report(nameof(WorkflowAgentRemove), "Name", name, "Version", version);
        public void ExportConnectorAdd(string id, string name, string version) =>
            Report(nameof(ExportConnectorAdd), "Id", id, "Name", name, "Version", version);
        public void ExportConnectorRemove(string id, string name, string version) =>
            Report(nameof(ExportConnectorRemove), "Id", id, "Name", name, "Version", version);
        public void EnableUserProfiles() => Report(nameof(EnableUserProfiles));
        public void DisableUserProfiles() => Report(nameof(DisableUserProfiles));
        public void EnableSingleSignon() => Report(nameof(EnableSingleSignon));
        public void DisableSingleSignon() => Report(nameof(DisableSingleSignon));
        public void GroupAddAssignedClass(string groupId, string batchClassName) =>
            Report(nameof(GroupAddAssignedClass), "GroupId", groupId, "BatchClassName", batchClassName);
        public void GroupRemoveAssignedClass(string groupId, string batchClassName) =>
            Report(nameof(GroupRemoveAssignedClass), "GroupId", groupId, "BatchClassName", batchClassName);
        public void GroupAddAssignedModule(string groupId, string modId) =>
            Report(nameof(GroupAddAssignedModule), "GroupId", groupId, "ModId", modId);
        public void GroupRemoveAssignedModule(string groupId, string modId) =>
            Report(nameof(GroupRemoveAssignedModule), "GroupId", groupId, "ModId", modId);
        public void GroupCopy(string originalName, string newName) =>
            Report(nameof(GroupCopy), "OriginalName", originalName, "NewName", newName);
        public void GroupCreate(string groupId) => Report(nameof(GroupCreate), "GroupId", groupId);
        public void GroupRemove(string groupId) => Report(nameof(GroupRemove), "GroupId", groupId);
        public void GroupEditMembers(string groupId) => Report(nameof(GroupEditMembers), "GroupId", groupId);
        public void GroupEnableAdminAccess(string groupId) =>
            Report(nameof(GroupEnableAdminAccess), "GroupId", groupId);
        public void GroupDisableAdminAccess(string groupId) =>
            Report(nameof(GroupDisableAdminAccess), "GroupId", groupId);
        public void GroupImport(string groupId, string cabName) =>
            Report(nameof(GroupImport), "GroupId", groupId, "CabName", cabName);
        public void GroupExport(string groupId, string cabName) =>
            Report(nameof(GroupExport), "GroupId", groupId, "CabName", cabName);
        public void UserAllowProfileManagement(string userId) =>
            Report(nameof(UserAllowProfileManagement), "UserId", userId);
        public void UserForbidProfileManagement(string userId) =>
            Report(nameof(UserForbidProfileManagement), "UserId", userId);
        public void GroupAllowProfileManagement(string groupId) =>
            Report(nameof(GroupAllowProfileManagement), "GroupId", groupId);
        public void GroupForbidProfileManagement(string groupId) =>
            Report(nameof(GroupForbidProfileManagement), "GroupId", groupId);
        public void UserAddAssignedClass(string userId, string batchClassName) =>
            Report(nameof(UserAddAssignedClass), "UserId", userId, "BatchClassName", batchClassName);
        public void UserRemoveAssignedClass(string userId, string batchClassName) =>
            Report(nameof(UserRemoveAssignedClass), "UserId", userId, "BatchClassName", batchClassName);
        public void UserAddAssignedModule(string userId, string modId) =>
            Report(nameof(UserAddAssignedModule), "UserId", userId, "ModId", modId);
        public void UserRemoveAssignedModule(string userId, string modId) =>
            Report(nameof(UserRemoveAssignedModule), "UserId", userId, "ModId", modId);
        public void UserCopy(string originalName, string newName) =>
            Report(nameof(UserCopy), "OriginalName", originalName, "NewName", newName);
        public void UserCreate(string userId) => Report(nameof(UserCreate), "UserId", userId);
        public void UserRemove(string userId) => Report(nameof(UserRemove), "UserId", userId);
        public void UserEnableAdminAccess(string userId) => Report(nameof(UserEnableAdminAccess), "UserId", userId);
        public void UserDisableAdminAccess(string userId) => Report(nameof(UserDisableAdminAccess), "UserId", userId);
        public void UserExport(string userId, string cabName) =>
            Report(nameof(UserExport), "UserId", userId, "CabName", cabName);
        public void UserImport(string userId, string cabName) =>
            Report(nameof(UserImport), "UserId", userId, "CabName", cabName);
        public void RecognitionProfileAddScript(string recogProfileName) =>
            Report(nameof(RecognitionProfileAddScript), "RecogProfileName", recogProfileName);
        public void RecognitionProfileEditScript(string recogProfileName) =>
            Report(nameof(RecognitionProfileEditScript), "RecogProfileName", recogProfileName);
    }
}
