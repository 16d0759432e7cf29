namespace Galtarix.AdminDialogs
{
    /// <summary>One release setup with its plain user name and password while the dialog is open.</summary>
    public struct ReleaseSetupInfo
    {
        public int m_nRelSetupID;
        public int m_nBatchDefID;
        public string m_strUser;
        public string m_strPassword;
        public string m_strSetupProgID;
        public string m_strObjectID;
        public bool m_bEnableEncryption;
        public string m_strRelSetupName;
        public string m_strRelSetupType;
        public string m_strBatchClassName;
        public string m_strDocClassName;
        public bool m_bModified;
    }

    /// <summary>How a release setup's credentials are encrypted.</summary>
    public struct EncryptionInfo
    {
        public string m_strObjectID;
        public bool m_bEnableEncryption;
        public string m_strSetupProgID;
    }

    /// <summary>One history row of table ExportCredentials, decoded.</summary>
    public struct ExportCredentialsInfo
    {
        public int m_nExportCredentialsID;
        public string m_strBatchClass;
        public string m_strUserName;
        public string m_strPassword;
        public string m_strConnectorType;
        public string m_strConnectorName;
    }

    /// <summary>One grid row: a user name with a connector type.</summary>
    public struct UserInfo
    {
        public string m_strUserName;
        public string m_strPassword;
        public string m_strRelSetupType;
    }

    /// <summary>The values typed into one grid row, kept while the grid is rebuilt.</summary>
    public struct CredentialsManagementFormHistory
    {
        public string m_strUserName;
        public string m_strRelSetupType;
        public string m_strUserNameHistory;
        public string m_strPasswordHistory;
        public string m_strConfirmPasswordHistory;
    }
}
