/*
 * Declares the administrative session interface for COM callers: open it with session info, record
 * logon and logoff, then make calls that each name the batch class, document or folder class,
 * field type, group, user, module, connector or recognition profile being acted on. Because the
 * interface is dual, member order fixes the vtable slots, so inserting or reordering members
 * breaks clients compiled against it; add new members at the end instead.
 */
using System.Runtime.InteropServices;

namespace Galtarix.Capture.ReportingCom.Interfaces;

[ComVisible(true)]
[Guid("7200AD38-65BF-4389-BB98-90A8DAD8CDFB")]
[InterfaceType(ComInterfaceType.InterfaceIsDual)]
public interface IAdminSession { 
  /// <summary>
  /// Takes the same ISessionInfo type that IRuntimeSession.OpenSession takes.
  /// </summary>
  void Open(ISessionInfo info);
  void Close();
  /// <summary>
  /// The flag distinguishes a failed logon from a successful one for the same user id and name.
  /// </summary>
  void Logon(string strUserId, string strUserName, bool bSuccessfulLogon);
  void Logoff();
  void BatchClassCreate(string batchClassName);
  /// <summary>
  /// Export and import take the batch class name together with a cab name, the same shape used for
  /// groups and users.
  /// </summary>
  void BatchClassExport(string batchClassName, string cabName);
  void BatchClassImport(string batchClassName, string cabName);
  void BatchClassInsertDocClass(string batchClassName, string docClassName);
  void BatchClassRemoveDocClass(string batchClassName, string docClassName);
  void BatchClassInsertFolderClass(string batchClassName, string folderClassName);
  void BatchClassRemoveFolderClass(string batchClassName, string folderClassName);
  void BatchClassInsertQueue(string batchClassName, string queueName);
  void BatchClassRemoveQueue(string batchClassName, string queueName);
  void BatchClassInsertWorkflowAgent(string batchClassName, string agentName);
  void BatchClassRemoveWorkflowAgent(string batchClassName, string agentName);
  void BatchClassPublish(string batchClassName);
  void BatchClassRemove(string batchClassName);
  /// <summary>
  /// Old name first, new name second; GroupCopy and UserCopy use the same order.
  /// </summary>
  void BatchClassRename(string originalName, string newName);
  void BatchClassSelectKtmMenu(string batchClassName, string menuText);
  void DocumentClassAddValidationScript(string docClassName);
  void DocumentClassEditValidationScript(string docClassName);
  void FolderClassAddValidationScript(string folderClassName);
  void FolderClassEditValidationScript(string folderClassName);
  void FieldTypeAddScript(string fieldTypeName);
  void FieldTypeEditScript(string fieldTypeName);
  /// <summary>
  /// Custom modules and export connectors are identified by id, name and version, workflow agents
  /// by name and version only.
  /// </summary>
  void CustomModuleAdd(string id, string name, string version);
  void CustomModuleRemove(string id, string name, string version);
  void WorkflowAgentAdd(string name, string version);
  void WorkflowAgentRemove(string name, string version);
  void ExportConnectorAdd(string id, string name, string version);
  void ExportConnectorRemove(string id, string name, string version);
  void EnableUserProfiles();
  void DisableUserProfiles();
  void EnableSingleSignon();
  void DisableSingleSignon();
  /// <summary>
  /// Group and user assignment calls come in add and remove pairs with matching parameter lists,
  /// taking either a batch class name or a module id.
  /// </summary>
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
