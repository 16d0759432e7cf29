''' <summary>
''' Writes the import's log file: one line per entry with the date, time and text. The program
''' adds it to its log for errors; the processor writes its events and errors to the same file.
''' </summary>
Public Class LogTraceListener
	Inherits TraceListener

	Private Shared ReadOnly sm_oLock As New Object
	Private m_strLine As String = ""

	''' <summary>
	''' The log file, CL_LOGFILE_DEFAULT unless the command line gives /log:file.
	''' </summary>
	Public Shared Property LogFileName() As String = CL_LOGFILE_DEFAULT

	Public Sub New(ByVal strName As String)
		MyBase.New(strName)
	End Sub

	Public Overrides Sub Write(ByVal strMessage As String)
		m_strLine &= strMessage
	End Sub

	Public Overrides Sub WriteLine(ByVal strMessage As String)
		WriteEntry(m_strLine & strMessage)
		m_strLine = ""
	End Sub

	''' <summary>
	''' Appends one entry; a log that cannot be written is skipped.
	''' </summary>
	Public Shared Sub WriteEntry(ByVal strText As String)
		SyncLock sm_oLock
			Try
				File.AppendAllText(LogFileName, Format(Now, "yyyy-MM-dd HH:mm:ss") & "  " & strText & vbCrLf)
			Catch ex As Exception
			End Try
		End SyncLock
	End Sub
End Class
