Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>The part's strings (My/Resources.resx).</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("DbValPlugin.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property DataBaseTypeSharePoint() As String
            Get
                Return ResourceManager.GetString("DataBaseTypeSharePoint")
            End Get
        End Property

        Friend ReadOnly Property NoSharePointConnection() As String
            Get
                Return ResourceManager.GetString("NoSharePointConnection")
            End Get
        End Property

        Friend ReadOnly Property SharePointUrl() As String
            Get
                Return ResourceManager.GetString("SharePointUrl")
            End Get
        End Property

        Friend ReadOnly Property SharePointValidateTableText() As String
            Get
                Return ResourceManager.GetString("SharePointValidateTableText")
            End Get
        End Property

        Friend ReadOnly Property strAccess2010Missing() As String
            Get
                Return ResourceManager.GetString("strAccess2010Missing")
            End Get
        End Property

        Friend ReadOnly Property strAccessDatabases() As String
            Get
                Return ResourceManager.GetString("strAccessDatabases")
            End Get
        End Property

        Friend ReadOnly Property strAccessFilename() As String
            Get
                Return ResourceManager.GetString("strAccessFilename")
            End Get
        End Property

        Friend ReadOnly Property strAllFiles() As String
            Get
                Return ResourceManager.GetString("strAllFiles")
            End Get
        End Property

        Friend ReadOnly Property strCancelSave() As String
            Get
                Return ResourceManager.GetString("strCancelSave")
            End Get
        End Property

        Friend ReadOnly Property strCannotExtractTableName() As String
            Get
                Return ResourceManager.GetString("strCannotExtractTableName")
            End Get
        End Property

        Friend ReadOnly Property strDataSourceName() As String
            Get
                Return ResourceManager.GetString("strDataSourceName")
            End Get
        End Property

        Friend ReadOnly Property strDatabaseColumn() As String
            Get
                Return ResourceManager.GetString("strDatabaseColumn")
            End Get
        End Property

        Friend ReadOnly Property strDatabaseConnectionError() As String
            Get
                Return ResourceManager.GetString("strDatabaseConnectionError")
            End Get
        End Property

        Friend ReadOnly Property strDatabaseValidation() As String
            Get
                Return ResourceManager.GetString("strDatabaseValidation")
            End Get
        End Property

        Friend ReadOnly Property strIndexFieldMultiplyMatched() As String
            Get
                Return ResourceManager.GetString("strIndexFieldMultiplyMatched")
            End Get
        End Property

        Friend ReadOnly Property strIndexFieldNotFound() As String
            Get
                Return ResourceManager.GetString("strIndexFieldNotFound")
            End Get
        End Property

        Friend ReadOnly Property strInvalidDatabaseCharacters() As String
            Get
                Return ResourceManager.GetString("strInvalidDatabaseCharacters")
            End Get
        End Property

        Friend ReadOnly Property strLookupFailure() As String
            Get
                Return ResourceManager.GetString("strLookupFailure")
            End Get
        End Property

        Friend ReadOnly Property strMissingColumn() As String
            Get
                Return ResourceManager.GetString("strMissingColumn")
            End Get
        End Property

        Friend ReadOnly Property strMissingIndexField() As String
            Get
                Return ResourceManager.GetString("strMissingIndexField")
            End Get
        End Property

        Friend ReadOnly Property strMissingSetupIndexField() As String
            Get
                Return ResourceManager.GetString("strMissingSetupIndexField")
            End Get
        End Property

        Friend ReadOnly Property strMultipleMatch() As String
            Get
                Return ResourceManager.GetString("strMultipleMatch")
            End Get
        End Property

        Friend ReadOnly Property strNameRequired() As String
            Get
                Return ResourceManager.GetString("strNameRequired")
            End Get
        End Property

        Friend ReadOnly Property strNoAccessConnection() As String
            Get
                Return ResourceManager.GetString("strNoAccessConnection")
            End Get
        End Property

        Friend ReadOnly Property strNoMatch() As String
            Get
                Return ResourceManager.GetString("strNoMatch")
            End Get
        End Property

        Friend ReadOnly Property strNoODBCConnection() As String
            Get
                Return ResourceManager.GetString("strNoODBCConnection")
            End Get
        End Property

        Friend ReadOnly Property strOkToChangeDb() As String
            Get
                Return ResourceManager.GetString("strOkToChangeDb")
            End Get
        End Property

        Friend ReadOnly Property strSelectIndexField() As String
            Get
                Return ResourceManager.GetString("strSelectIndexField")
            End Get
        End Property

        Friend ReadOnly Property strSelectMatchColumn() As String
            Get
                Return ResourceManager.GetString("strSelectMatchColumn")
            End Get
        End Property

        Friend ReadOnly Property strSelectTable() As String
            Get
                Return ResourceManager.GetString("strSelectTable")
            End Get
        End Property

        Friend ReadOnly Property strUnableToConnect() As String
            Get
                Return ResourceManager.GetString("strUnableToConnect")
            End Get
        End Property

        Friend ReadOnly Property strUserCancel() As String
            Get
                Return ResourceManager.GetString("strUserCancel")
            End Get
        End Property

        Friend ReadOnly Property strWorkgroupFiles() As String
            Get
                Return ResourceManager.GetString("strWorkgroupFiles")
            End Get
        End Property
    End Module
End Namespace
