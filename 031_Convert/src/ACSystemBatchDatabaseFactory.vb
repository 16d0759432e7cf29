' Opens old batch databases through a system database that Init stores, rather than from separate
' files, so Init must run before GetDatabase. Each GetDatabase call builds a new KdoDatabaseRtc,
' applies the activate password and opens the requested batch ID against that stored system
' database. The interface members forward to the public methods.
Imports Galtarix.DBCopy
Imports Galtarix.DorvolinFileSys
Imports Galtarix.IObroVia
Imports Galtarix.DatabaseMaintenance
Imports Galtarix.IKdoLib.ACISControls

Friend Class ACSystemBatchDatabaseFactory
    Implements _BatchDatabaseFactory


    Dim m_oACSystemDatabase As Galtarix.IKdoLib.KdoDatabase


    Public Function BatchDatabaseFactory_GetDatabase(ByRef lBatchID As Integer,
                                        ByRef strActivatePassword As String) As Galtarix.IKdoLib.KdoDatabase Implements _BatchDatabaseFactory.GetDatabase

        Return GetDatabase(lBatchID, strActivatePassword)

    End Function

    Public Function BatchDatabaseFactory_IsCloseDatabaseAfterConvert() As Boolean Implements _BatchDatabaseFactory.IsCloseDatabaseAfterConvert
        Return IsCloseDatabaseAfterConvert()
    End Function

    Public Sub Init(ByRef oACSystemDatabase As Galtarix.IKdoLib.KdoDatabase)
        m_oACSystemDatabase = oACSystemDatabase
    End Sub

    Public Function GetDatabase(ByRef lBatchID As Integer,
                                ByRef strActivatePassword As String) As Galtarix.IKdoLib.KdoDatabase

        Dim oBatchDb As KdoDatabaseRtc = New KdoDatabaseRtc()
        oBatchDb.ActivatePassword = strActivatePassword
        oBatchDb.OpenOldBatch(m_oACSystemDatabase, lBatchID)
        Return oBatchDb
    End Function

    Public Function IsCloseDatabaseAfterConvert() As Boolean
        ' Callers such as BatchesConvert use this to decide whether to close the returned database
        ' after conversion, so databases from this factory stay open.
        Return False
    End Function

End Class
