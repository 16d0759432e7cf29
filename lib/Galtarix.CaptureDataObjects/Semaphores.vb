' The admin locks of the capture data objects. Each one is a database semaphore of the site's
' database, so it keeps out every other holder, in this process or another, until Relinquish
' or Dispose.
Imports Galtarix.IKdoLib

Namespace Galtarix.CaptureDataObjects

    ''' <summary>
    ''' Subclasses supply only the semaphore name. One instance holds at most one semaphore at a
    ''' time.
    ''' </summary>
    Public MustInherit Class DatabaseSemaphore
        Implements IDisposable

        ''' <summary>A busy lock is tried again this many times, this many ms apart, before Seize fails.</summary>
        Private Const cm_nRetryCount As Integer = 10
        ''' <summary>
        ''' With these settings, a busy lock is waited on for about 10 × 200 ms = 2 s in delays
        ''' before Seize gives up.
        ''' </summary>
        Private Const cm_nRetryDelay As Integer = 200

        Private m_oDatabase As IKdoDatabase
        Private m_oSemaphore As IKdoSemaphore

        Protected Sub SeizeNamed(ByVal strName As String)
            If m_oSemaphore IsNot Nothing Then Throw New InvalidOperationException("The semaphore is already seized.")
            ' Each seize opens its own database connection and keeps it open for as long as the
            ' lock is held.
            Dim oDatabase As IKdoDatabase = New KdoDatabaseClass()
            oDatabase.Open()
            Try
                Dim oSemaphore As IKdoSemaphore = oDatabase.GetSemaphore(SemaphoreType.kdoCustom, strName)
                oSemaphore.Seize(True, cm_nRetryCount, cm_nRetryDelay)
                ' The fields are set only after Seize succeeds, so a failed attempt leaves the
                ' instance unseized.
                m_oSemaphore = oSemaphore
                m_oDatabase = oDatabase
            Catch
                ' The connection is closed on failure and the exception is rethrown, so nothing is
                ' held and the instance can try again.
                oDatabase.Close()
                Throw
            End Try
        End Sub

        Public Sub Relinquish()
            ' Does nothing when no lock is held, so calling it again, or calling Dispose after it,
            ' has no effect.
            If m_oSemaphore Is Nothing Then Return
            Try
                m_oSemaphore.Relinquish()
            Finally
                ' Runs even if Relinquish throws, so the connection is always closed and the
                ' instance returns to the unseized state.
                m_oDatabase.Close()
                m_oSemaphore = Nothing
                m_oDatabase = Nothing
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Relinquish()
        End Sub
    End Class

    Public Class AdminSemaphore
        Inherits DatabaseSemaphore

        Public Sub Seize()
            SeizeNamed("Admin")
        End Sub
    End Class

    Public Class BatchClassSemaphore
        Inherits DatabaseSemaphore

        Public Sub Seize(ByVal nBatchClassID As Integer)
            ' The ID is part of the name, so each batch class locks on its own. For example, ID 7
            ' gives "BatchClass:7". The prefixes keep names of different kinds from colliding.
            SeizeNamed("BatchClass:" & nBatchClassID)
        End Sub
    End Class

    Public Class DocumentClassSemaphore
        Inherits DatabaseSemaphore

        Public Sub Seize(ByVal nDocumentClassID As Integer)
            SeizeNamed("DocumentClass:" & nDocumentClassID)
        End Sub
    End Class

    Public Class FolderClassSemaphore
        Inherits DatabaseSemaphore

        Public Sub Seize(ByVal nFolderClassID As Integer)
            SeizeNamed("FolderClass:" & nFolderClassID)
        End Sub
    End Class

    Public Class FieldTypeSemaphore
        Inherits DatabaseSemaphore

        Public Sub Seize(ByVal nFieldTypeID As Integer)
            SeizeNamed("FieldType:" & nFieldTypeID)
        End Sub
    End Class

    Public Class PublishSemaphore
        Inherits DatabaseSemaphore

        Public Sub Seize(ByVal strName As String)
            ' strName is appended as given; Nothing yields just "Publish:".
            SeizeNamed("Publish:" & strName)
        End Sub
    End Class

End Namespace
