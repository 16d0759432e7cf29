Option Explicit On

Friend Class clsSemaphoreFile
    Implements IDisposable
    ' Semaphore file object permits an object to obtain "ownership" of a named file
    ' to protect against reentrancy into a section of code that is not itself reentrant. 

    Private Const THIS_FILE As String = "clsSemFile"

    ' Passing True to the constructor deletes any existing file and recreates it.  
    ' Closing (clearing) the file with True deletes the file thus relinquishing its 
    ' ownership of the semaphore file.

    Private m_strFile As String
    Private m_oStreamWriter As System.IO.StreamWriter
    Private m_strOwner As String

    <System.Runtime.InteropServices.DllImport("kernel32", EntryPoint:="FormatMessage", CharSet:=System.Runtime.InteropServices.CharSet.Unicode)> _
    Private Shared Function FormatMessage(ByVal dwFlags As Integer, ByRef lpSource As Integer, _
        ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, _
            ByVal lpBuffer As String, ByVal nSize As Integer, ByRef Arguments As Integer) As Integer
    End Function
    Private Declare Function GetLastError Lib "kernel32" () As Integer

    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)


    Private Const FORMAT_MESSAGE_FROM_SYSTEM As Integer = &H1000
    Private Const MAX_MESSAGE_SIZE As Short = 1024

    ' Object Constructor.
    Public Sub New()
        MyBase.New()

        m_strFile = ""
    End Sub

    Public Property File() As String
        Get
            File = m_strFile
        End Get

        Set(ByVal Value As String)
            If Not System.IO.Path.IsPathRooted(Value) Then
                Throw New System.ArgumentException("Invalid path passed to clsSemFile.File", "Value")
            End If
            ' Setting the same path is a no-op, so a current seizure is kept.
            If m_strFile = Value Then Exit Property

            ' If siezed, relinquish the semaphore file
            If IsSiezed() Then
                Call Relinquish()
            End If

            m_strFile = Value
        End Set
    End Property

    Public Property Owner() As String
        Get
            Owner = m_strOwner
        End Get
        Set(ByVal value As String)
            m_strOwner = value
        End Set
    End Property

    ''' <summary>
    ''' True only while this instance holds the open writer. It says nothing about other holders of
    ''' the file.
    ''' </summary>
    Public Function IsSiezed() As Boolean
        Return (m_oStreamWriter IsNot Nothing)
    End Function

    Public Sub Relinquish()
        ' Cannot relinquish if not ours
        If Not IsSiezed() Then
            Exit Sub
        End If

        ' The writer must be closed before the file can be deleted.
        m_oStreamWriter.Dispose()
        m_oStreamWriter = Nothing

        System.IO.File.Delete(m_strFile)
    End Sub

    ''' <summary>
    ''' Makes nRetryCount + 1 attempts, sleeping lRetryDelay ms after each failure, then throws
    ''' TimeoutException. The defaults give 11 attempts and about 11 s of waiting. A negative count
    ''' throws at once.
    ''' </summary>
    Public Sub Sieze(Optional ByRef nRetryCount As Short = 10, Optional ByRef lRetryDelay As Integer = 1000)

        If IsSiezed() Then
            Throw New System.InvalidOperationException(String.Format("{0} semaphore file already siezed.", m_strFile))
        End If

        Dim i As Short
        For i = nRetryCount To 0 Step -1
            Try
                ' Sharing only Read makes a second opener in this process get an IOException; the lock
                ' on the file's first byte does so in another process. The file is emptied once it is
                ' held, while other processes can still read the owner line.
                Dim oFileStream As System.IO.FileStream = _
                    New System.IO.FileStream(m_strFile, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.Write, _
                                        System.IO.FileShare.Read)
                Try
                    oFileStream.Lock(0, 1)
                Catch
                    oFileStream.Dispose()
                    Throw
                End Try
                oFileStream.SetLength(0)

                m_oStreamWriter = New System.IO.StreamWriter(oFileStream)
                m_oStreamWriter.WriteLine(m_strOwner)
                ' Flushed so the owner name can be read while the file stays open.
                m_oStreamWriter.Flush()
                Return
            Catch ioException As System.IO.IOException
                ' Only IOException is retried. Any other exception, such as an access denial, ends
                ' the attempts at once.
                System.Threading.Thread.Sleep(lRetryDelay)
            End Try
        Next i

        Throw New TimeoutException()
    End Sub

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Later calls do nothing once disposed.
        If Not Me.disposedValue Then
            If disposing Then
                If IsSiezed() Then
                    Call Relinquish()
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
