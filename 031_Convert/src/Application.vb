' Runs an upgrade of an installation's administrative data from a previous version, or, when
' started with /KTMUpgrade, only refreshes the KTM batch filter flags and writes a status file.
' The normal path is strict in order: InitACPaths loads the paths that every later file name is
' built from, CreateSemaphoreFile takes the administrative lock, OpenLogFile opens the log, the
' old database is opened, Login checks admin rights, and DoConversion runs the schema update,
' batch backup and conversion, XML exports and filter conversion. Each progress, warning and error
' line goes through AddMessage into both the log file and the form's text box. The BatchesConvert
' event handlers share m_lWarnings, m_lErrors and m_bCancel with the summary in DisplayResults.
' Dispose in the outer Finally releases the lock and the profile object on every exit path.
Imports KD = Galtarix.IKdoLib
Imports DBC = Galtarix.CaptureDataObjects
Imports Dorvolin = Galtarix.ConvertEngine
Imports IKFX = Galtarix.IObroVia
Imports OBROVIA = Galtarix.ObroVia
Imports Galtarix.RENLETEC.[Error]
Imports System.IO
Imports System.Runtime.InteropServices

Module Application
    ''' <summary>
    ''' AddMessage keeps only the last 32767 characters of the form's text, dropping older text from
    ''' the front.
    ''' </summary>
    Private Const MAX_MSG_LENGTH As Int32 = 32767

    Private Const MAX_PATH As Short = 260
    ''' <summary>
    ''' Given as the activation password to the old-version info, the system database and the
    ''' configuration object opened in this module.
    ''' </summary>
    Private Const KDOLIB_ACTIVATE_PASSWORD As String = "<KDOLIB_ACTIVATE_PASSWORD>"
    Private Const BATCHCAT_DB As String = "BatchDB\Catalog\BatchCat.mdb"
    Private Const CONVERSION_LOG As String = "Logs\Convert.log"
    Private Const ADMIN_SEMAPHOR_FILE As String = "\AdminDB\AdminLK.sem"
    Private Const ADMIN_LOCK_ID_FILE As String = "\AdminDB\AdminLID.sem"
    Private Const MAX_OWNERNAME_LENGTH As Integer = 64

    Private Const ACIS_CONVERSION As String = "ACISConversion"
    ''' <summary>
    ''' Created when the module loads, so AddMessage can write to it even in silent mode, where the
    ''' form is never shown.
    ''' </summary>
    Private m_logForm As New frmLog


    ''' <summary>
    ''' Declared WithEvents so that Status and Warning raised during ConvertBatches reach the
    ''' handlers below; it holds an object only while ConvertBatches runs.
    ''' </summary>
    Private WithEvents m_oBatchesConvert As BatchesConvert
    Private m_strAscentLocalPath As String
    Private m_strExePath As String
    Private m_strServerPath As String
    Private m_strStationID As String
    Private m_lWarnings As Integer
    Private m_lErrors As Integer
    ''' <summary>
    ''' Set by Cancel and passed back to BatchesConvert through the ByRef bCancel argument of each
    ''' event; DisplayResults reports a cancelled run when it is set.
    ''' </summary>
    Private m_bCancel As Boolean
    ''' <summary>
    ''' File number from FreeFile that AddMessage prints to; DoConversion closes it when it
    ''' finishes.
    ''' </summary>
    Private m_hLogFile As Integer
    Private m_oProfiles As Galtarix.PFCapture.ProfileCapture
    Private m_oSemaphoreFile As clsSemaphoreFile
    ''' <summary>
    ''' Path taken from the /logfile switch; only WriteStatusToFile uses it, and only in KTMUpgrade
    ''' mode.
    ''' </summary>
    Private m_strLogFile As String

    Public Sub Main()
        ' Failures are routed by type below: a TimeoutException names the lock owner, an
        ' OperationCanceledException (log overwrite declined, or login not completed) ends
        ' quietly, and any other exception is shown in a message box.
        Try
            InitACPaths()
            ' A quoted value keeps spaces, so /logfile:"C:\a b.txt" yields C:\a b.txt. An unquoted
            ' value stops at the first non-word character, so -logfile=out.txt yields just out.
            Dim matcher As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(Command, "[-/]logfile[:=](""(?<param>.*?)""|(?<param>\w*))", Text.RegularExpressions.RegexOptions.IgnoreCase)
            If matcher.Success Then
                m_strLogFile = matcher.Groups("param").Value
            End If

            ' KTMUpgrade mode returns before any lock, log file or login is set up.
            If ExecuteCommandLine() Then
                Exit Sub    '-If /KTMUpgrade switch issued, then the return flag will be forced to True.
            End If

            ' After a successful seize, SetLastFileOwner records this station in the lock-id file;
            ' the TimeoutException handler reads that file to name who holds the lock.
            CreateSemaphoreFile()
            OpenLogFile()

            Dim objOldVersionInfo As New Dorvolin.OldVersionInfo(m_strServerPath, KDOLIB_ACTIVATE_PASSWORD)
            Dim oOldDatabase As KD.KdoDatabase = Nothing
            Try
                oOldDatabase = objOldVersionInfo.OpenDatabase(True)
                Login()
                If (Not Silent) Then
                    ' In unattended mode the user gets no Cancel button, so m_bCancel stays False.
                    m_logForm.btnCancel.Visible = Not UnattendedMode
                    m_logForm.Show()
                End If

                DoConversion(objOldVersionInfo, oOldDatabase)
                ' Application.Run blocks until the user closes the form, so the results stay on
                ' screen. Silent and unattended runs go straight to cleanup.
                If Not Silent And Not UnattendedMode Then
                    System.Windows.Forms.Application.Run(m_logForm)
                End If
            Finally
                ' The database is closed and its COM wrapper released here even when login or
                ' conversion throws.
                If oOldDatabase IsNot Nothing Then
                    If oOldDatabase.IsOpen Then
                        oOldDatabase.Close()
                    End If

                    If Marshal.IsComObject(oOldDatabase) Then Marshal.FinalReleaseComObject(oOldDatabase)
                End If
            End Try
        Catch e As TimeoutException
            Dim strOwner As String = GetLastFileOwner()
            ' ReadLine returns Nothing for an empty lock-id file and Len(Nothing) is 0, so that
            ' case shows the unknown-owner message.
            If Len(strOwner) > 0 Then
                MsgBox(DorvolinResourceManager.ReplaceProductTokens(My.Resources.strCantCreateSemaphore) & " " & strOwner, MsgBoxStyle.Critical, DorvolinResourceManager.ReplaceProductTokens(My.Resources.strApplicationName))
            Else
                MsgBox(DorvolinResourceManager.ReplaceProductTokens(DorvolinResourceManager.ReplaceProductTokens(My.Resources.strCantCreateSemaphoreUnknownId)), MsgBoxStyle.Critical, DorvolinResourceManager.ReplaceProductTokens(My.Resources.strApplicationName))
            End If
        Catch oe As OperationCanceledException
            'do nothing
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, DorvolinResourceManager.ReplaceProductTokens(My.Resources.strApplicationName))
        Finally
            Dispose()
        End Try
    End Sub

    Private ReadOnly Property Silent() As Boolean
        Get
            ' Matches /s or -s anywhere in the command line, ignoring case, so any switch that
            ' begins with s counts.
            Return Text.RegularExpressions.Regex.IsMatch(Command, "[/-]s", Text.RegularExpressions.RegexOptions.IgnoreCase)
        End Get
    End Property

    Private ReadOnly Property UnattendedMode() As Boolean
        Get
            ' Same rule as Silent, for a switch that begins with a.
            Return Text.RegularExpressions.Regex.IsMatch(Command, "[/-]a", Text.RegularExpressions.RegexOptions.IgnoreCase)
        End Get
    End Property

    ''' <summary>
    ''' Returns True only when /KTMUpgrade is present, and does so even if the upgrade failed.
    ''' Failures are written to the status file instead of being thrown, so Main simply exits.
    ''' </summary>
    Private Function ExecuteCommandLine() As Boolean
        Const ExecutedSuccessFully As Boolean = True
        If Text.RegularExpressions.Regex.IsMatch(Command, "[-/]KTMUpgrade", Text.RegularExpressions.RegexOptions.IgnoreCase) Then
            Try
                Dim oSystemDatabase As KD.KdoDatabase = New KdoDatabaseRtc()

                Using cDb As New DBC.KcDatabase(oSystemDatabase)
                    oSystemDatabase.ActivatePassword = KDOLIB_ACTIVATE_PASSWORD
                    oSystemDatabase.Open()

                    Call UpgradeFilterFlagsForKTMBatches(oSystemDatabase)

                    oSystemDatabase.Close()
                End Using

                ' SUCCESS is written only with /logStatus, while failures below are written
                ' whenever a /logfile path was given.
                If Text.RegularExpressions.Regex.IsMatch(Command, "[-/]logStatus", Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                    WriteStatusToFile(0, "SUCCESS")
                End If
            Catch dorvolinExc As OBROVIA.ObroViaException
                ' A failure while writing the status is swallowed so that this mode still exits
                ' without a dialog.
                Try
                    WriteStatusToFile(dorvolinExc.ErrorCode, dorvolinExc.Message)
                Catch
                End Try
            Catch exc As Exception
                Try
                    WriteStatusToFile(-1, exc.Message)
                Catch
                End Try
            End Try

            Return ExecutedSuccessFully
        End If

        Return False
    End Function

    ''' <summary>
    ''' Any exception from the steps below skips the remaining steps and is counted as one error.
    ''' DisplayResults, closing the log and deleting BatchCat.dat still run afterwards.
    ''' </summary>
    Private Sub DoConversion(ByVal oOldVersionInfo As Galtarix.ConvertEngine.OldVersionInfo, ByVal oOldDatabase As KD.KdoDatabase)
        Dim strSrcPath As String = oOldVersionInfo.Folder

        Dim strStartMsg As String = String.Format("{0}:{1}", Now, My.Resources.strStarted)
        AddMessage(strStartMsg)

        Try
            Dim oSystemDatabaseUpdater As New Galtarix.DatabaseMaintenance.Updater(oOldDatabase)
            ' The old database's schema is brought up to date first, so the later steps read the
            ' current table layout.
            oSystemDatabaseUpdater.Update(oOldVersionInfo.SchemaVersion)

            ' Old batch files are backed up and converted only when batches are kept in Access
            ' under a SQL Server installation.
            If AreBatchesInAccess() Then
                BackupPreviousBatchFiles(strSrcPath)
                ConvertBatches(oOldVersionInfo, oOldDatabase, strSrcPath)
            End If
            ExportBatchCatalogXML()

            '-Export SetupXML for each published batch class
            Call XMLExportBatchClasses(oOldDatabase)
            ConvertBatchClassFilter(oOldDatabase)
            Call UpgradeFilterFlagsForKTMBatches(oOldDatabase)

        Catch oExc As Exception
            Dim strDescription As String = oExc.Message
            ' Long messages are cut to their first 1024 characters; for example, a 3000-character
            ' message keeps characters 0 to 1023.
            strDescription = strDescription.Substring(0, Math.Min(1024, strDescription.Length))
            strStartMsg = My.Resources.strError & Err.Number & " - " & strDescription
            AddMessage(strStartMsg)
            m_lErrors = m_lErrors + 1
        End Try
        DisplayResults()

        ' AddMessage prints to this file number, so nothing may be logged after this point.
        FileClose(m_hLogFile)
        DeleteBatchCatDat()
    End Sub

    Private Function AreBatchesInAccess() As Boolean
        Dim oGaltarixConfig As IKFX.IDorvolinConfig = New Galtarix.ObroVia.DorvolinConfig()
        oGaltarixConfig.Password = KDOLIB_ACTIVATE_PASSWORD

        ' Returns True only for SQL Server with BatchStorageOption False. BatchStorageOption True,
        ' or any other DBMS, gives False.
        Dim BatchesInAccess As Boolean = Not oGaltarixConfig.BatchStorageOption
        Dim IsSqlServer = oGaltarixConfig.IsDBMSSqlServer
        Return IsSqlServer And BatchesInAccess
    End Function

    Private Sub DisplayResults()
        'list results

        m_logForm.Cursor = Cursors.Default
        ' The Cancel button becomes the OK button once the work is over; it is hidden in
        ' unattended mode.
        m_logForm.btnCancel.Text = My.Resources.strOK

        Dim strResults As String
        Dim strMsg As String = My.Resources.strSeparator
        AddMessage(strMsg)

        If m_bCancel Then
            strMsg = String.Format("{0}:{1}{2}{3}", Now, My.Resources.strCompleted, My.Resources.strFailed, My.Resources.strCancelled)
            AddMessage(strMsg)
        Else
            ' For example, 2 warnings and 0 errors reports success with 2 warnings and 0 errors; a
            ' single error turns the result into failed.
            If m_lErrors = 0 Then
                strResults = My.Resources.strSuccess
            Else
                strResults = My.Resources.strFailed
            End If

            strMsg = String.Format("{0}:{1}{2}{3}{4}{5}{6}{7}{8}", Now, My.Resources.strCompleted, strResults, My.Resources.strWith, m_lWarnings, My.Resources.strWarnings, My.Resources.strAnd, m_lErrors, My.Resources.strErrors)
            AddMessage(strMsg)
        End If
    End Sub

    ''' <summary>
    ''' Removes BatchCat.dat from the user's temp folder if it exists there.
    ''' </summary>
    Private Sub DeleteBatchCatDat()
        Dim strTempPath As String = Path.GetTempPath()
        Dim strFileName As String = Path.Combine(strTempPath, "BatchCat.dat")
        If File.Exists(strFileName) Then
            File.Delete(strFileName)
        End If
    End Sub

    ''' <summary>
    ''' Used both in KTMUpgrade mode and as the last step of a normal conversion; the stored
    ''' procedure does the actual work.
    ''' </summary>
    Private Sub UpgradeFilterFlagsForKTMBatches(ByVal oSystemDatabase As KD.KdoDatabase)
        Dim cmdUpgradeFilterFlags As KD.KdoCommand = oSystemDatabase.GetNewCommand("procUpgradeFilterFlags", KD.CommandType.KD_COMMAND)
        Using cCmd As New DBC.KcCommand(cmdUpgradeFilterFlags)
            cmdUpgradeFilterFlags.Execute(False)
        End Using
    End Sub

    Private Sub ConvertBatchClassFilter(ByVal oSystemDatabase As KD.KdoDatabase)
        Dim rsFilters As KD.KdoRecordset = oSystemDatabase.OpenRecordset("SELECT * FROM BatchFilter")
        Dim bHasFilters As Boolean
        Using rs As New DBC.KcRecordset(rsFilters)
            ' If BatchFilter already has any row the method returns, so rerunning the conversion
            ' adds no second set of filters.
            bHasFilters = Not rsFilters.EOF
            rsFilters.Close()
            If bHasFilters Then
                Return
            End If
        End Using

        '-Indicate begining
        Dim strMsg As String = My.Resources.strConvertBatchFilter
        AddMessage(strMsg)

        ' Holds one entry per BatchClassFilter row: user id, batch class name and process id.
        Dim lstClassFilter As New List(Of Galtarix.BatchFilter.BatchClassFilterRow)

        Dim rsBatchClassFilter As KD.KdoRecordset = oSystemDatabase.OpenRecordset("SELECT * FROM BatchClassFilter")
        Using cRs As New DBC.KcRecordset(rsBatchClassFilter)
            If rsBatchClassFilter.EOF = False Then
                While rsBatchClassFilter.EOF = False
                    Dim refBatchClassFilterRow As New Galtarix.BatchFilter.BatchClassFilterRow( _
                                rsBatchClassFilter.FieldValueString("UserID"), _
                                 rsBatchClassFilter.FieldValueString("BatchClassName"), _
                                 rsBatchClassFilter.FieldValueLong("ProcessID"))

                    lstClassFilter.Add(refBatchClassFilterRow)

                    rsBatchClassFilter.MoveNext()
                End While   '-While rsBatchClassFilter.EOF = False
            End If  '-If rsBatchClassFilter.EOF = False Then
        End Using
        '-Skip storing if no user filters exist
        If lstClassFilter.Count <= 0 Then
            Return
        End If

        Dim objFilterConvert As New Galtarix.BatchFilter.BatchFilterUpgrade
        ' BatchFilterUpgrade turns the per-class rows into BatchFilterRow items. Each item is
        ' stored below with FilterID fixed to "default".
        Dim aryBatchFilterRows As Galtarix.BatchFilter.BatchFilterRow() = objFilterConvert.GetBatchFilters(lstClassFilter)
        For Each refBatchFilterRow As Galtarix.BatchFilter.BatchFilterRow In aryBatchFilterRows
            Dim cmdAddBatchFilter As KD.KdoCommand = oSystemDatabase.GetNewCommand("procAddBatchFilter", KD.CommandType.KD_COMMAND)
            Using cCmd As New DBC.KcCommand(cmdAddBatchFilter)
                Using cPar As New DBC.KcParameter(cmdAddBatchFilter.AddParameter("UserID", refBatchFilterRow.UserID, 255, KD.ParameterType.KD_INPUT))
                    Using cPar1 As New DBC.KcParameter(cmdAddBatchFilter.AddParameter("ProcessID", refBatchFilterRow.ProcessID, 0, KD.ParameterType.KD_INPUT))
                        Using cPar2 As New DBC.KcParameter(cmdAddBatchFilter.AddParameter("FilterID", "default", 32, KD.ParameterType.KD_INPUT))
                            Using cPar3 As New DBC.KcParameter(cmdAddBatchFilter.AddParameter("BatchFilter", refBatchFilterRow.FilterXmlString, 0, KD.ParameterType.KD_INPUT))
                                cmdAddBatchFilter.Execute(True)
                            End Using
                        End Using
                    End Using
                End Using
            End Using
        Next
    End Sub

    Private Sub ConvertBatches(ByVal oOldVersionInfo As Galtarix.ConvertEngine.OldVersionInfo, ByVal oSystemDatabase As KD.KdoDatabase, ByVal strSrcPath As String)
        Dim bAcisUpgrade As Boolean
        Dim lServicePackNumber As Long
        '-If batches are stored in access, migrate them
        If AreBatchesInAccess() Then
            bAcisUpgrade = IsAcisUpgrade()
            Dim oRs As KD.KdoRecordset = oSystemDatabase.OpenRecordset("SELECT * FROM DatabaseVars WHERE DatabaseID=1")
            Try
                ' ServicePackNum stays 0 when DatabaseVars has no row with DatabaseID 1, or the
                ' field is missing.
                If Not oRs.EOF Then
                    Try
                        lServicePackNumber = oRs.FieldValueLong("ServicePackNum")
                    Catch e As COMException
                        'Only catch Field not found error; otherwise let errors escape
                        If e.ErrorCode <> -2147217450 Then
                            Throw
                        End If
                    End Try
                End If
            Finally
                ' The recordset is closed and released even when another COM error is rethrown.
                oRs.Close()
                If Marshal.IsComObject(oRs) Then Marshal.FinalReleaseComObject(oRs)
            End Try

            m_oBatchesConvert = New BatchesConvert
            m_oBatchesConvert.Init(m_strAscentLocalPath, m_strServerPath, strSrcPath, bAcisUpgrade, oOldVersionInfo.Version, lServicePackNumber)
            ' The same database is passed for both database arguments. Status and Warning events
            ' fire during this call.
            m_oBatchesConvert.ConvertBatches(oSystemDatabase, oSystemDatabase, True)
            ' Clearing the WithEvents field detaches the Status and Warning handlers.
            m_oBatchesConvert = Nothing
        End If
    End Sub

    Public Sub Cancel()
        m_bCancel = True
    End Sub

    ''' <summary>
    ''' Logs the status and hands the current cancel flag back to the converter.
    ''' </summary>
    Private Sub m_oBatchesConvert_Status(ByVal strStatus As String, ByRef bCancel As Boolean) Handles m_oBatchesConvert.Status
        AddMessage(strStatus)
        bCancel = m_bCancel
    End Sub

    ''' <summary>
    ''' Each warning is logged with the warning prefix and counted for the summary.
    ''' </summary>
    Private Sub m_oBatchesConvert_Warning(ByVal strWarning As String, ByRef bCancel As Boolean) Handles m_oBatchesConvert.Warning
        Dim strMsg As String
        strMsg = My.Resources.strWarning + strWarning
        AddMessage(strMsg)
        m_lWarnings += 1
        bCancel = m_bCancel
    End Sub

    Private Sub InitACPaths()
        ' A backslash is appended so that relative names such as CONVERSION_LOG can be joined by
        ' plain concatenation.
        m_strExePath = Galtarix.RENLETEC.Configuration.AscentInfo.ExePath + "\"
        m_strServerPath = Galtarix.RENLETEC.Configuration.AscentInfo.ServerPath + "\"
        m_strStationID = Galtarix.RENLETEC.Configuration.AscentInfo.StationID
        m_strAscentLocalPath = Galtarix.RENLETEC.Configuration.AscentInfo.LocalPath

        If m_strServerPath = "" Or m_strExePath = "" Or m_strStationID = "" Then
            Throw New InvalidOperationException(My.Resources.strRegistryError)
        End If
    End Sub

    Private Sub OpenLogFile()
        If File.Exists(m_strServerPath & CONVERSION_LOG) Then
            ' Only the slash forms /a and /s, matched case-sensitively, delete an existing log
            ' without asking.
            If InStr(Command(), "/a") > 0 Or InStr(Command(), "/s") > 0 Then
                'remove log file
                File.Delete(m_strServerPath & CONVERSION_LOG)
            Else
                ' The dialog defaults to No. Answering No throws OperationCanceledException, which
                ' Main swallows while still releasing the lock through Dispose.
                If MsgBox(My.Resources.strLogFile + m_strServerPath + CONVERSION_LOG + My.Resources.strAlreadyExists + ControlChars.CrLf + _
                            My.Resources.strAskOverwrite + ControlChars.CrLf + ControlChars.CrLf + _
                            My.Resources.strOverwriteInstructions, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, DorvolinResourceManager.ReplaceProductTokens(My.Resources.strApplicationName)) = MsgBoxResult.Yes Then
                    'remove log file
                    File.Delete(m_strServerPath & CONVERSION_LOG)
                Else
                    Throw New OperationCanceledException
                End If
            End If
        End If

        ' Opened for append, but any earlier log has already been deleted above, so each run
        ' starts a fresh file.
        m_hLogFile = FreeFile()
        FileOpen(m_hLogFile, m_strServerPath & CONVERSION_LOG, OpenMode.Append)
    End Sub

    ''' <summary>
    ''' Each message goes to the log file and to the form. The text is trimmed with Right, so if it
    ''' would reach 32800 characters, the first 33 are dropped.
    ''' </summary>
    Private Sub AddMessage(ByRef strMsg As String)
        PrintLine(m_hLogFile, strMsg)
        m_logForm.txtMsg.Text = Right(m_logForm.txtMsg.Text + strMsg + ControlChars.CrLf, MAX_MSG_LENGTH)
        ' The caret is moved to the end and scrolled into view, so the newest line stays visible.
        m_logForm.txtMsg.Select(m_logForm.txtMsg.TextLength - 1, 0)
        m_logForm.txtMsg.ScrollToCaret()
        ' The work runs before Application.Run starts a message loop, so an explicit Update is
        ' needed for the form to repaint between messages.
        m_logForm.Update()
    End Sub

    Private Sub Login()
        m_oProfiles = New Galtarix.PFCapture.ProfileCapture
        m_oProfiles.InitProfileCapture()

        'The /i command line option bypasses logging in.
        If InStr(Command(), "/i") > 0 Then
            'This allows automated installations by other modules to perform
            'unattended upgrades. Cross-module login is not possible when other
            'modules are upgraded first, so the upgrade wizard prompt for the
            'administrative password would be displayed in this scenario.
            'If the /i switch is present then the assumption is that some
            'other means of restricting access is in place.
        Else
            ' A False result from ValidateUser ends the run as a cancellation. A valid user
            ' without the node admin right gets an AccessViolationException, which Main shows in a
            ' message box.
            If m_oProfiles.ValidateUser(True, "", "") Then
                If Not m_oProfiles.HasRight(Galtarix.PFCapture.TableType.NODE_PROFILE, Galtarix.PFCapture.ProfileRight.ADMIN_RIGHT) Then
                    Throw New AccessViolationException(My.Resources.strNoRights)
                End If
            Else
                Throw New OperationCanceledException
            End If
        End If
    End Sub

    ''' <summary>
    ''' The lock file is owned by this station. SetLastFileOwner runs only after Sieze returns
    ''' without throwing.
    ''' </summary>
    Private Sub CreateSemaphoreFile()
        m_oSemaphoreFile = New clsSemaphoreFile
        m_oSemaphoreFile.File = m_strServerPath & ADMIN_SEMAPHOR_FILE
        m_oSemaphoreFile.Owner = m_strStationID
        m_oSemaphoreFile.Sieze(10, 1000)

        SetLastFileOwner()
    End Sub

    Private Sub SetLastFileOwner()
        ' The lock-id file is overwritten with one line in Unicode; GetLastFileOwner reads it back
        ' with the same encoding.
        Using objWriter As New StreamWriter(m_strServerPath + ADMIN_LOCK_ID_FILE, False, System.Text.Encoding.Unicode)
            objWriter.WriteLine(m_strStationID)
        End Using
    End Sub

    Private Function GetLastFileOwner() As String
        Using objReader As New StreamReader(m_strServerPath + ADMIN_LOCK_ID_FILE, System.Text.Encoding.Unicode)
            Return objReader.ReadLine
        End Using
    End Function

    ''' <summary>
    ''' Without a /logfile path nothing is written. Otherwise the file is overwritten with two
    ''' lines, such as "Status = -1" and "Message = ...".
    ''' </summary>
    Private Sub WriteStatusToFile(ByVal nStatus As Integer, ByVal strStatusMessage As String)
        If String.IsNullOrEmpty(m_strLogFile) Then
            Exit Sub
        End If

        Using objWriter As StreamWriter = New StreamWriter(m_strLogFile)
            objWriter.WriteLine(String.Format("Status = {0}", nStatus))
            objWriter.WriteLine(String.Format("Message = {0}", strStatusMessage))
        End Using
    End Sub

    Private Sub ExportBatchCatalogXML()
        Using oAcisDbXmlConverter As New Galtarix.DBCopy.AcisDbXmlConverter
            oAcisDbXmlConverter.SimpleExportCatalogToXml()
        End Using
    End Sub

    Private Function IsAcisUpgrade() As Boolean
        Dim bAcisUpgrade As Boolean
        Dim strConversion As String
        'if ACISConversion value is set then it is an ACIS upgrade.
        strConversion = Galtarix.RENLETEC.Configuration.AscentInfo.GetRegistrySetting(ACIS_CONVERSION, "", False)
        ' Any non-empty ACISConversion setting marks an ACIS upgrade; otherwise the result comes
        ' from the RemoteSite setting.
        bAcisUpgrade = (strConversion <> "")
        If Not bAcisUpgrade Then
            bAcisUpgrade = RemoteSite()
        End If
        Return bAcisUpgrade
    End Function

    Private Function RemoteSite() As Boolean
        Dim oACcfg As New clsACConfig
        oACcfg.Init("", "")
        Return oACcfg.RemoteSite
    End Function

    ''' <summary>
    ''' Releases the lock and the profile object. Then it collects, waits for finalizers and
    ''' collects again, so objects freed by those finalizers are also reclaimed.
    ''' </summary>
    Public Sub Dispose()
        'dispose of semaphore file
        If m_oSemaphoreFile IsNot Nothing Then
            m_oSemaphoreFile.Dispose()
        End If

        'dispose of PF object
        If m_oProfiles IsNot Nothing Then
            m_oProfiles.Dispose()
        End If

        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
    End Sub

    ''' <summary>
    ''' The .MDB files in the server's BatchDB folder are moved, not copied, into the old version's
    ''' BatchDB folder. A file whose name already exists there is left where it is, so an earlier
    ''' backup is not overwritten.
    ''' </summary>
    Private Sub BackupPreviousBatchFiles(ByVal strOldVersionPath As String)
        Dim strOldPath As String = Path.Combine(strOldVersionPath, "BatchDB")
        Dim strPath As String = Path.Combine(m_strServerPath, "BatchDB")
        Dim aryMdbFiles As String() = Directory.GetFiles(strPath, "*.MDB", SearchOption.TopDirectoryOnly)
        If aryMdbFiles.Count > 0 Then
            Directory.CreateDirectory(strOldPath)
            Dim strDestinationFullName As String
            For Each strFileName As String In aryMdbFiles
                Dim refFileInfo As New FileInfo(strFileName)
                strDestinationFullName = Path.Combine(strOldPath, refFileInfo.Name)
                If Not File.Exists(strDestinationFullName) Then
                    File.Move(strFileName, strDestinationFullName)
                End If
            Next
        End If
        ' PubTypes scripts and samples are copied rather than moved, so the originals stay in
        ' place.
        BackupPreviousSamplesAndScripts(strOldVersionPath, "PubTypes")
    End Sub


    ''' <summary>
    ''' Covers the Scripts folder and each direct subfolder of Samples. Folders nested deeper than
    ''' that are not copied.
    ''' </summary>
    Private Sub BackupPreviousSamplesAndScripts(ByVal strOldVersionPath As String, ByVal strSubPath As String)
        BackupPreviousSubFolder(strOldVersionPath, strSubPath & "\Scripts")
        Dim strPath As String = Path.Combine(Path.Combine(m_strServerPath, strSubPath), "Samples")
        Dim refFileInfo As FileInfo
        For Each strFolderName As String In Directory.GetDirectories(strPath)
            refFileInfo = New FileInfo(strFolderName)
            BackupPreviousSubFolder(strOldVersionPath, strSubPath & "\Samples\" & refFileInfo.Name)
        Next
    End Sub

    ''' <summary>
    ''' Copies only top-level files. For example, PubTypes\Scripts\a.vbs goes to
    ''' &lt;old&gt;\PubTypes\Scripts\a.vbs unless a file of that name is already there.
    ''' </summary>
    Private Sub BackupPreviousSubFolder(ByVal strOldVersionPath As String, ByVal strSubPath As String)
        Dim strOldPath As String = Path.Combine(strOldVersionPath, strSubPath)
        Directory.CreateDirectory(strOldPath)
        Dim strDestinationFullName As String
        Dim refFileInfo As FileInfo
        Dim strPath As String = Path.Combine(m_strServerPath, strSubPath)
        For Each strFileName As String In Directory.GetFiles(strPath, "*.*", SearchOption.TopDirectoryOnly)
            refFileInfo = New FileInfo(strFileName)
            strDestinationFullName = Path.Combine(strOldPath, refFileInfo.Name)
            If Not File.Exists(strDestinationFullName) Then
                File.Copy(strFileName, strDestinationFullName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' First writes Admin.dtd into PubTypes, then writes one setup XML for each batch class that
    ''' has been published and is not deleted.
    ''' </summary>
    Private Sub XMLExportBatchClasses(ByVal oDatabase As KD.KdoDatabase)

        '-Export batch class structure to disk
        Dim DbXmlConverter As New Galtarix.DBCopy.DbXmlConverter
        DbXmlConverter.DataDefinitionType = Galtarix.DBCopy.DbXmlConverter.DorvolinAcXmlDataDefType.DORVOLIN_AC_DTD_PATH_FOLDERS
        DbXmlConverter.DatabaseType = Galtarix.DBCopy.DbXmlConverter.DorvolinAcDatabaseType.DORVOLIN_AC_DATABASETYPE_ADMIN
        ' Each XML lands in PubTypes\X.pub\, so "..\Admin.dtd" resolves to the PubTypes\Admin.dtd
        ' written on the next line.
        DbXmlConverter.ExportDataDefinitionFile = "..\Admin.dtd"
        DbXmlConverter.UseUniversalFormat = True
        DbXmlConverter.ExportSetupDataDefinition(oDatabase, Path.Combine(Path.Combine(m_strServerPath, "PubTypes"), "Admin.dtd"))
        Dim rs As KD.KdoRecordset = Nothing
        Try
            rs = oDatabase.OpenRecordset("SELECT OriginalBatchDefID, PublishedBatchDefID" + _
            " FROM BatchDefID" + _
            " WHERE LastPublished IS NOT NULL AND Deleted = 0")
            While rs.EOF = False
                Dim nPublishedBatchDefID As Integer = rs.FieldValueLong("PublishedBatchDefID")
                Dim strOriginalBatchDefID As String = modConvertUtil.HexBatchNumber(rs.FieldValueLong("OriginalBatchDefID"))
                ' X is the HexBatchNumber text of OriginalBatchDefID, giving
                ' <server>\PubTypes\X.pub\X.xml. m_strServerPath already ends with a backslash.
                Dim strFileName As String = Path.Combine(String.Format("{0}PubTypes\{1}.pub", m_strServerPath, strOriginalBatchDefID), String.Format("{0}.xml", strOriginalBatchDefID))
                ' SetAttributes throws if the file does not exist, so it is called only for an XML
                ' already on disk. Clearing the attributes lets the export overwrite
                ' a read-only file.
                If File.Exists(strFileName) Then
                    File.SetAttributes(strFileName, FileAttributes.Normal)
                End If
                Dim strStartMsg As String = String.Format(My.Resources.strExportPubTypeXml, strFileName)
                AddMessage(strStartMsg)
                ' Exports the published definition by its PublishedBatchDefID, but the file is
                ' named after the original id.
                DbXmlConverter.ExportSetupToXml(oDatabase, strFileName, nPublishedBatchDefID, Galtarix.DBCopy.DbXmlConverter.DorvolinAcExportXmlType.DORVOLIN_AC_EXPORT_XML_THIS_PUBLISHED)
                rs.MoveNext()
            End While
        Finally
            'finish the job
            If rs IsNot Nothing Then
                rs.Close()
                If Marshal.IsComObject(rs) Then Marshal.FinalReleaseComObject(rs)
            End If
        End Try
    End Sub

End Module
