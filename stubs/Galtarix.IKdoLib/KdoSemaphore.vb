' Stand-in for the capture engine's database library (Galtarix.IKdoLib): database semaphores.
' A seized semaphore is a row of table KdoSemaphore; the row's name is unique, so a second
' holder, in this process or another, cannot insert it until the first one deletes it.
Imports System.Threading
Imports Mono.Data.Sqlite

Namespace Galtarix.IKdoLib

    Public Interface IKdoSemaphore
        Sub Seize(ByVal bWait As Boolean, ByVal nRetryCount As Integer, ByVal nRetryDelay As Integer)
        Sub Relinquish()
        ReadOnly Property IsSeized As Boolean
    End Interface

    Public Class KdoSemaphoreClass
        Implements IKdoSemaphore

        Private ReadOnly m_oDatabase As KdoDatabaseClass
        Private ReadOnly m_strName As String
        Private ReadOnly m_strOwner As String = Guid.NewGuid().ToString()

        Friend Sub New(ByVal oDatabase As KdoDatabaseClass, ByVal strName As String)
            m_oDatabase = oDatabase
            m_strName = strName
        End Sub

        ''' <summary>Tries once, and when bWait is set nRetryCount more times, nRetryDelay ms apart.</summary>
        Public Sub Seize(ByVal bWait As Boolean, ByVal nRetryCount As Integer, ByVal nRetryDelay As Integer) Implements IKdoSemaphore.Seize
            Dim nTry As Integer = 0
            Do
                Using oCommand As SqliteCommand = m_oDatabase.NewSqlCommand("INSERT OR IGNORE INTO KdoSemaphore (Name, Owner) VALUES (@Name, @Owner)")
                    oCommand.Parameters.AddWithValue("@Name", m_strName)
                    oCommand.Parameters.AddWithValue("@Owner", m_strOwner)
                    If oCommand.ExecuteNonQuery() = 1 Then Return
                End Using
                If Not bWait OrElse nTry >= nRetryCount Then Exit Do
                nTry += 1
                Thread.Sleep(nRetryDelay)
            Loop
            Throw New InvalidOperationException("The semaphore " & m_strName & " is held elsewhere.")
        End Sub

        Public Sub Relinquish() Implements IKdoSemaphore.Relinquish
            Using oCommand As SqliteCommand = m_oDatabase.NewSqlCommand("DELETE FROM KdoSemaphore WHERE Name = @Name AND Owner = @Owner")
                oCommand.Parameters.AddWithValue("@Name", m_strName)
                oCommand.Parameters.AddWithValue("@Owner", m_strOwner)
                oCommand.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>Whether this semaphore holds its row.</summary>
        Public ReadOnly Property IsSeized As Boolean Implements IKdoSemaphore.IsSeized
            Get
                Using oCommand As SqliteCommand = m_oDatabase.NewSqlCommand("SELECT COUNT(*) FROM KdoSemaphore WHERE Name = @Name AND Owner = @Owner")
                    oCommand.Parameters.AddWithValue("@Name", m_strName)
                    oCommand.Parameters.AddWithValue("@Owner", m_strOwner)
                    Return Convert.ToInt32(oCommand.ExecuteScalar()) > 0
                End Using
            End Get
        End Property
    End Class

End Namespace
