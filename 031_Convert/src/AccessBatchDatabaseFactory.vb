' Opens the Access database of one batch for conversion, using a server path and version stored
' once by Init. GetDatabase builds the file path from the stored server path and the batch ID. It
' then creates a database object in utility mode, gives it the activation password and opens the
' old batch file. The interface members only forward to the public methods. Init must run first,
' or the path starts from an empty string and the version is 0.
Option Strict Off
Option Explicit On


Friend Class AccessBatchDatabaseFactory
    Implements _BatchDatabaseFactory

    Private m_strServerPath As String = ""
    Private m_eVersion As Galtarix.IObroVia.ACVersionsEnum = 0

    Public Function BatchDatabaseFactory_GetDatabase(ByRef lBatchID As Integer, ByRef strActivatePassword As String) As Galtarix.IKdoLib.KdoDatabase Implements _BatchDatabaseFactory.GetDatabase
        Return GetDatabase(lBatchID, strActivatePassword)
    End Function


    Public Function BatchDatabaseFactory_IsCloseDatabaseAfterConvert() As Boolean Implements _BatchDatabaseFactory.IsCloseDatabaseAfterConvert
        Return IsCloseDatabaseAfterConvert()
    End Function

    Public Sub Init(ByRef strServerPath As String, ByRef eVersion As Galtarix.IObroVia.ACVersionsEnum)
        m_strServerPath = strServerPath
        m_eVersion = eVersion
    End Sub

    Public Function GetDatabase(ByRef lBatchID As Integer, ByRef strActivatePassword As String) As Galtarix.IKdoLib.KdoDatabase
        Dim oDatabase As KdoDatabaseRtc
        Dim strDbName As String

        ' No separator is added, so a server path of "C:\AC\" and batch 255 give
        ' "C:\AC\BatchDB\000000FF.mdb".
        strDbName = GetBatchDBPath(m_strServerPath, lBatchID)
        oDatabase = New KdoDatabaseRtc
        oDatabase.ActivatePassword = strActivatePassword
        oDatabase.OpenOldBatchMdb(strDbName, m_eVersion)
        Return oDatabase
    End Function


    ''' <summary>
    ''' Always True, so callers are told to close each database this factory opens.
    ''' </summary>
    Public Function IsCloseDatabaseAfterConvert() As Boolean
        Return True
    End Function

End Class
