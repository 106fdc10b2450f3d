' Polls a box-score web API for one selected game and writes each changed response to a fixed XML
' file. Load first checks a warranty date in a sibling settings file and ends the process if that
' check fails. It then loads this form's own XML settings and copies the credentials into the
' myAPI wrapper. A timer drives the chain tmrPolling_Tick → GetBoxScore → ParseBoxscoreJSON_Oasis
' → ExportOasisClassToXML → TranslateOasisToXML → SerializeXmlData, which writes a temp file and
' swaps it over the export with a retried MoveFileExW. sLastProcessedJSON holds the normalized
' JSON of the last successful export and is cleared wherever a forced re-export is needed.
' glob_ProgramSettings is shared with the settings dialog and saved after login, token changes,
' accepted settings and exit.
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Xml
Imports System.Xml.Serialization
Imports Newtonsoft

Public Class frmMain

    ''' <summary>
    ''' ReadGlobProgramSettings replaces this object when the settings file deserializes. The same
    ''' instance is passed to the settings dialog as .Settings, so any change the dialog makes acts
    ''' on this object directly.
    ''' </summary>
    Public glob_ProgramSettings As New clsProgramSettings
    ''' <summary>
    ''' Declared WithEvents so that LogMessage raised by the wrapper reaches myAPI_LogMessage and
    ''' appears in the form's log list.
    ''' </summary>
    Private WithEvents myAPI As New clsOasisAPI
    ''' <summary>
    ''' Normalized JSON of the last box score that was exported successfully. An empty string makes
    ''' the next valid response count as different, so it is always exported.
    ''' </summary>
    Private sLastProcessedJSON As String = String.Empty
    ''' <summary>
    ''' Guard that stops tmrPolling_Tick from starting a second poll while one is still running.
    ''' </summary>
    Private bPollBusy As Boolean = False
    ''' <summary>
    ''' Set only by the tray Exit item, so that FormClosing lets the close go ahead instead of
    ''' hiding the form to the tray.
    ''' </summary>
    Private bExitRequested As Boolean = False
    ''' <summary>
    ''' Appended to LocalApplicationData by plain concatenation, so the leading backslash is
    ''' required.
    ''' </summary>
    Private Const APP_FOLDER As String = "\ObraVia\EldaNix"
    Private Const EXPORT_FILENAME As String = "BoxScore_Export.xml"
    ''' <summary>
    ''' Back-off interval used after a failed fetch or a response that does not parse into usable
    ''' data.
    ''' </summary>
    Private Const SLOW_POLL_MS As Integer = 30000
    ''' <summary>
    ''' Shared instance, so repeated publish retries draw different jitter values instead of
    ''' reseeding each time.
    ''' </summary>
    Private Shared ReadOnly rndPublishJitter As New Random()

#Region "Form Events"

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles Me.Load

        If checkProgramSettings() = False Then
            ' End stops the process at once, so after a failed check the form never shows and
            ' FormClosing never runs.
            MsgBox("A current LaunchPad Software Warranty is required to run this utility." & vbCrLf &
                   "Contact ObraVia")
            End
        Else
            LOG("LaunchPad Warranty is current", False)
        End If

        SetTitle("Stopped")
        InitTrayIcon()

        ' The order matters. Settings must be read before they are copied into myAPI, and the
        ' labels read myAPI.EnvironmentName and its token status, so they come last.
        ReadGlobProgramSettings()
        ApplySettingsToAPI()
        UpdateGameLabels()

    End Sub

    ''' <summary>
    ''' Safety - Verify LaunchPad Warranty is valid.
    ''' </summary>
    Private Function checkProgramSettings() As Boolean

        ' This is a ProgramSettings.pgm in a sibling folder of DefaultDataFolder, not the file
        ' ReadGlobProgramSettings loads.
        Dim sXMLPath As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\ObraVia\Launchpad\ProgramSettings.pgm"
        Try

            If Not File.Exists(sXMLPath) Then Return False

            Dim xmlProgSettings As New XmlDocument
            ' With no resolver, XmlDocument does not fetch external DTDs or entities while loading
            ' the file.
            xmlProgSettings.XmlResolver = Nothing
            xmlProgSettings.Load(sXMLPath)

            Dim xmlNode_SWWDate As XmlNode = xmlProgSettings.SelectSingleNode("/clsProgramSettings/SoftwareWarrantyDate")

            If xmlNode_SWWDate Is Nothing OrElse String.IsNullOrWhiteSpace(xmlNode_SWWDate.InnerText) Then Return False

            Dim dtSWWDate As Date

            ' The date is parsed with the invariant culture, so the result does not depend on the
            ' machine's regional settings.
            If Not Date.TryParse(xmlNode_SWWDate.InnerText.Trim(), CultureInfo.InvariantCulture, DateTimeStyles.None, dtSWWDate) Then Return False
            ' The time part is dropped, so the warranty is valid through the whole of its final
            ' day. A date equal to today passes; the next day fails.
            Return Date.Today <= dtSWWDate.Date

        Catch ex As Exception
            Return False
        End Try

    End Function

    Private Sub frmMain_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        LOG("Data folder: " & DefaultDataFolder(), False)
        LOG("Export file : " & ExportFilePath(), False)

        ' Without a username or game, the settings dialog opens instead and login is skipped for
        ' this start.
        If String.IsNullOrEmpty(glob_ProgramSettings.Username) OrElse String.IsNullOrEmpty(glob_ProgramSettings.GameId) Then
            LOG("No credentials / game selected yet - opening Settings", False)
            ShowSettings()
            Return
        End If

        If myAPI.TokenExpiredOrMissing() Then
            LOG("Token missing or expired - logging in", False)
            ' The token is copied back and saved only when login succeeds. The labels are
            ' refreshed either way so that the token status shown stays current.
            If myAPI.Login() Then
                glob_ProgramSettings.AuthToken = myAPI.AuthToken
                SaveGlobProgramSettings()
            End If

            UpdateGameLabels()
        End If

    End Sub

    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' Closing the window with the close button only hides it to the tray. Closes from the tray
        ' Exit item, and closes with any other CloseReason such as a Windows shutdown, continue to
        ' the save below.
        If e.CloseReason = CloseReason.UserClosing AndAlso Not bExitRequested Then
            e.Cancel = True
            HideToTray()
            Return
        End If

        ' Polling stops before the final save, and the tray icon is hidden so that it does not
        ' stay in the notification area after the process exits.
        tmrPolling.Enabled = False
        niTray.Visible = False

        ' Saves any token myAPI obtained or refreshed during the session, so the next start can
        ' reuse it.
        glob_ProgramSettings.AuthToken = myAPI.AuthToken
        SaveGlobProgramSettings()

    End Sub

    ''' <summary>
    ''' A one-way copy from the settings into the API wrapper. The token flows back the other way in
    ''' frmMain_Shown, GetBoxScore and FormClosing.
    ''' </summary>
    Private Sub ApplySettingsToAPI()
        myAPI.UseProduction = glob_ProgramSettings.UseProduction
        myAPI.Username = glob_ProgramSettings.Username
        myAPI.Password = glob_ProgramSettings.Password
        myAPI.AuthToken = glob_ProgramSettings.AuthToken
    End Sub

    ''' <summary>
    ''' btnStart is enabled exactly when a GameId is set, and btnSettings_Click relies on that to
    ''' decide whether polling may resume.
    ''' </summary>
    Private Sub UpdateGameLabels()

        If Not String.IsNullOrEmpty(glob_ProgramSettings.GameId) Then
            Dim sDesc As String = glob_ProgramSettings.GameDescription
            ' With GameId "123" and no description, the label reads "Selected Game: [123]".
            If String.IsNullOrEmpty(sDesc) Then sDesc = "[" & glob_ProgramSettings.GameId & "]"
            lblSelectedGameInfo.Text = "Selected Game: " & sDesc
            btnStart.Enabled = True
        Else
            lblSelectedGameInfo.Text = "Selected Game ID: NOT SET"
            btnStart.Enabled = False
        End If

        Dim sLeague As String = glob_ProgramSettings.LeagueCode
        ' A code "ABC" with name "XYZ" shows "ABC XYZ". A name alone shows " XYZ" with a leading
        ' space. Both empty show "n/a".
        If Not String.IsNullOrEmpty(glob_ProgramSettings.LeagueName) Then sLeague &= " " & glob_ProgramSettings.LeagueName
        If String.IsNullOrEmpty(sLeague) Then sLeague = "n/a"

        lblEnvInfo.Text = myAPI.EnvironmentName & " | League: " & sLeague & " | " & myAPI.TokenStatusText()

    End Sub

    Private Sub ShowSettings()

        ' The dialog works on the live settings object and API wrapper rather than on copies. It
        ' is disposed before the result is used.
        Dim diaSett As New diaSettings() With {.Settings = glob_ProgramSettings, .API = myAPI}
        Dim dr As DialogResult = diaSett.ShowDialog(Me)
        diaSett.Dispose()

        If dr = DialogResult.OK Then
            ' After OK the cache is cleared so the next poll re-exports even if the box score has
            ' not changed.
            ApplySettingsToAPI()
            SaveGlobProgramSettings()
            sLastProcessedJSON = String.Empty
            LOG("Settings saved. " & myAPI.EnvironmentName & " Game ID = " & glob_ProgramSettings.GameId, False)
        Else
            ' Settings are reapplied on cancel too, so myAPI again matches glob_ProgramSettings
            ' whatever the dialog did to the shared objects.
            ApplySettingsToAPI()
        End If

        UpdateGameLabels()

    End Sub

    Private Sub btnSettings_Click(sender As Object, e As EventArgs) Handles btnSettings.Click
        ' The timer is paused while the modal dialog is open. It resumes only if it was running
        ' before and a game is still selected afterwards.
        Dim bWasPolling As Boolean = tmrPolling.Enabled
        tmrPolling.Enabled = False
        ShowSettings()
        If bWasPolling AndAlso btnStart.Enabled Then
            tmrPolling.Enabled = True
        End If
    End Sub

    Private Sub btnClear_Click(sender As Object, e As EventArgs) Handles btnClear.Click
        lstLogs.Items.Clear()
    End Sub

    Private Sub chkSetOnCourt_CheckedChanged(sender As Object, e As EventArgs) Handles chkSetOnCourt.CheckedChanged
        ' Clearing the cache makes the changed onCourt flag reach the export even if the API data
        ' is the same. A poll runs at once if polling is on.
        sLastProcessedJSON = String.Empty
        LOG("Force onCourt TRUE = " & chkSetOnCourt.Checked.ToString() & " - next poll will re-export", False)
        If tmrPolling.Enabled Then tmrPolling_Tick(Nothing, Nothing)
    End Sub

    Private Sub myAPI_LogMessage(sMSG As String, bError As Boolean) Handles myAPI.LogMessage
        LOG(sMSG, bError)
    End Sub

    Private Sub LOG(sMSG As String, bError As Boolean)

        ' The list is emptied once it passes 10000 entries, so it cannot grow without limit during
        ' long runs.
        If lstLogs.Items.Count > 10000 Then lstLogs.Items.Clear()

        ' Empty messages are dropped. Each new line is selected so the list scrolls to the newest
        ' entry.
        If Not String.IsNullOrEmpty(sMSG) Then
            Dim sFINAL As String = Now.ToString("HH:mm:ss") & " > "
            If bError Then sFINAL = Now.ToString("HH:mm:ss") & " [ERROR] > "
            lstLogs.Items.Add(sFINAL & sMSG)
            lstLogs.SelectedIndex = lstLogs.Items.Count - 1
        End If

    End Sub

#End Region

#Region "Tray Icon"

    Private Sub InitTrayIcon()

        ' Failure to extract the executable's icon is ignored. The stock application icon below is
        ' used instead.
        Try
            Dim ico As Icon = Icon.ExtractAssociatedIcon(Application.ExecutablePath)
            If Not ico Is Nothing Then
                Me.Icon = ico
                niTray.Icon = ico
            End If
        Catch
        End Try

        If niTray.Icon Is Nothing Then niTray.Icon = SystemIcons.Application

    End Sub

    Private Sub SetTitle(sState As String)

        Text = "MELTANIA Oasis Interface v " & My.Application.Info.Version.ToString() & " [" & sState & "]"

        Dim sToolTip As String = Text
        ' The title is cut to 63 characters before it becomes the tray tooltip, because the
        ' tooltip text has a length limit.
        If sToolTip.Length > 63 Then sToolTip = sToolTip.Substring(0, 63)
        niTray.Text = sToolTip

    End Sub

    Private Sub HideToTray()

        Me.Hide()
        ' Hiding the form and removing it from the taskbar leaves the tray icon as the only way
        ' back. The balloon tip is shown for 2000 ms.
        ShowInTaskbar = False
        niTray.ShowBalloonTip(2000, "MELTANIA Oasis", "Still running in the system tray. Right-click the icon to open or exit.", ToolTipIcon.Info)

    End Sub

    Private Sub RestoreFromTray()

        ShowInTaskbar = True
        Show()
        WindowState = FormWindowState.Normal
        Activate()

    End Sub

    Private Sub tsmiTrayOpen_Click(sender As Object, e As EventArgs) Handles tsmiTrayOpen.Click
        RestoreFromTray()
    End Sub

    Private Sub niTray_DoubleClick(sender As Object, e As EventArgs) Handles niTray.DoubleClick
        RestoreFromTray()
    End Sub

    Private Sub tsmiTrayExit_Click(sender As Object, e As EventArgs) Handles tsmiTrayExit.Click
        ' The flag must be set before Close so that FormClosing does not cancel and hide again.
        bExitRequested = True
        Close()
    End Sub

#End Region

#Region "Paths / Polling Loop"

    Private Function DefaultDataFolder() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & APP_FOLDER
    End Function

    Private Function ExportFolder() As String

        ' A configured export folder is trimmed and used as is. Nothing or empty falls back to
        ' DefaultDataFolder.
        If Not glob_ProgramSettings Is Nothing AndAlso
           Not String.IsNullOrEmpty(glob_ProgramSettings.ExportFolder) Then
            Return glob_ProgramSettings.ExportFolder.Trim()
        End If

        Return DefaultDataFolder()

    End Function

    Private Function ExportFilePath() As String
        Return ExportFolder() & "\" & EXPORT_FILENAME
    End Function

    Private Function PollIntervalMs() As Integer

        Dim iSec As Integer = glob_ProgramSettings.PollIntervalSeconds
        ' Values below 1 second fall back to 5 seconds. For example, 0 gives 5000 ms and 3 gives
        ' 3000 ms.
        If iSec < 1 Then iSec = 5

        Return iSec * 1000

    End Function

#End Region

#Region "Settings / Session Helpers"

    Public Function ReadGlobProgramSettings() As Boolean

        Dim oProgramSettings As New clsProgramSettings()
        Dim srFILE As StreamReader = Nothing
        Dim sPathSettings As String = DefaultDataFolder()

        ' The folder is created up front so that SaveGlobProgramSettings can later write beside
        ' the file.
        If Not Directory.Exists(sPathSettings) Then Directory.CreateDirectory(sPathSettings)
        sPathSettings &= "\ProgramSettings.pgm"

        If File.Exists(sPathSettings) Then

            Try
                Dim xmlSER As New XmlSerializer(oProgramSettings.GetType)
                srFILE = New StreamReader(sPathSettings)
                oProgramSettings = CType(xmlSER.Deserialize(srFILE), clsProgramSettings)
                ' Only a non-null result replaces glob_ProgramSettings. On any exception the
                ' existing object, with its defaults, stays in place.
                If Not oProgramSettings Is Nothing Then glob_ProgramSettings = oProgramSettings
                srFILE.Close()
                srFILE.Dispose()
            Catch ex As Exception
                ' The reader is disposed on failure too, so the file is not left locked for a
                ' later save.
                If Not srFILE Is Nothing Then srFILE.Dispose()
                If Not ex.Message Is Nothing Then
                    LOG("Error Deserializing Settings: " & ex.Message, True)
                Else
                    LOG("Error Deserializing Settings: ", True)
                End If
                Return False
            End Try

        Else

            ' A missing file is not an error. The method returns True and the defaults stay in
            ' effect until the first save.
            LOG("Settings file does not exist yet (" & sPathSettings & ")", False)

        End If

        Return True

    End Function

    Public Sub SaveGlobProgramSettings()
        Dim sPath As String = DefaultDataFolder()
        ' The file is written through SerializeXmlData, so it goes through the same temp-file and
        ' replace path as the export.
        If Not BuildDestinationFolder(sPath) Then
            LOG("SaveGlobProgramSettings: could not create " & sPath, True)
            Return
        End If
        sPath &= "\ProgramSettings.pgm"
        If Not SerializeXmlData(sPath, glob_ProgramSettings) Then
            LOG("SaveGlobProgramSettings: failed to write " & sPath, True)
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the folder already exists or is created. Any creation exception gives
    ''' False instead of being thrown.
    ''' </summary>
    Private Function BuildDestinationFolder(sPath As String) As Boolean

        If Not Directory.Exists(sPath) Then
            Try
                Directory.CreateDirectory(sPath)
            Catch ex As Exception
                Return False
            End Try
        End If

        Return True

    End Function

    ''' <summary>
    ''' Serializes cls to a sibling ".tmp" file, then publishes it over xmlPath. Returns False when
    ''' construction, writing or publishing fails.
    ''' </summary>
    Public Function SerializeXmlData(xmlPath As String, cls As Object) As Boolean

        Dim xmlSER As XmlSerializer = Nothing
        Try
            xmlSER = New XmlSerializer(cls.GetType())
        Catch xmlEx As Exception
            LOG("Save XML Failed - serializer ctor [" & xmlPath & "] " & xmlEx.Message, True)
            Return False
        End Try

        If xmlSER Is Nothing Then Return False

        Dim settings As New XmlWriterSettings()
        settings.Indent = True

        ' Writing to a temp file first means the target path only changes by a single replace of a
        ' finished file, never by a partial write.
        Dim sTmpPath As String = xmlPath & ".tmp"

        Try
            ' The Using block closes the writer even when Serialize throws, so the temp file can
            ' be deleted in the catch below.
            Using writer As XmlWriter = XmlWriter.Create(sTmpPath, settings)
                xmlSER.Serialize(writer, cls)
                writer.Flush()
                writer.Close()
            End Using
        Catch xmlEx As Exception
            LOG("Save XML Failed - serialize [" & xmlPath & "] " & xmlEx.Message, True)

            ' XmlSerializer usually wraps the real cause in an InnerException, so that message is
            ' logged as well.
            If xmlEx.InnerException IsNot Nothing AndAlso xmlEx.InnerException.Message IsNot Nothing Then
                LOG("Save XML Failed - serialize (inner): " & xmlEx.InnerException.Message, True)
            End If

            TryDeleteFile(sTmpPath)
            Return False
        End Try

        If PublishWithRetry(sTmpPath, xmlPath) Then
            Return True
        End If

        ' If publishing fails, the temp file is removed so no stray ".tmp" remains beside the
        ' target.
        TryDeleteFile(sTmpPath)
        Return False

    End Function

    ''' <summary>
    ''' SetLastError makes the Win32 error code available to Marshal.GetLastWin32Error after a
    ''' failed move.
    ''' </summary>
    <Runtime.InteropServices.DllImport("kernel32.dll", SetLastError:=True, CharSet:=Runtime.InteropServices.CharSet.Unicode)>
    Private Shared Function MoveFileExW(lpExistingFileName As String, lpNewFileName As String, dwFlags As UInteger) As Boolean
    End Function

    Private Const MOVEFILE_REPLACE_EXISTING As UInteger = &H1

    ''' <summary>
    ''' Tries to move tmpPath over xmlPath up to 4 times, waiting only after errors that
    ''' IsTransientFileError accepts. Each wait is the current delay plus 0–19 ms of jitter, and the
    ''' delay doubles up to a cap of 200 ms. Traced: after a failed first attempt it waits 25+j ms,
    ''' then 50+j, then 100+j, and the fourth failure returns False. That is at most three sleeps,
    ''' about 175–232 ms in all.
    ''' </summary>
    Private Function PublishWithRetry(tmpPath As String, xmlPath As String) As Boolean

        Const MAX_ATTEMPTS As Integer = 4
        Dim iDelayMs As Integer = 25

        For iAttempt As Integer = 1 To MAX_ATTEMPTS

            ' MOVEFILE_REPLACE_EXISTING lets the move overwrite an existing export instead of
            ' failing because the target exists.
            If MoveFileExW(tmpPath, xmlPath, MOVEFILE_REPLACE_EXISTING) Then
                If iAttempt > 1 Then LOG("Publish XML succeeded on attempt " & iAttempt & " [" & xmlPath & "]", False)
                Return True
            End If

            Dim iErrorCode As Integer = Runtime.InteropServices.Marshal.GetLastWin32Error()

            ' A non-transient error ends the retries at once, because waiting would not change the
            ' result.
            If Not IsTransientFileError(iErrorCode) Then
                LOG("Publish XML Failed - win32 " & iErrorCode & " [" & xmlPath & "]", True)
                Return False
            End If

            If iAttempt = MAX_ATTEMPTS Then
                LOG("Publish XML Failed - still locked after " & MAX_ATTEMPTS & " tries (win32 " & iErrorCode & ") [" & xmlPath & "]", True)
                Return False
            End If

            ' Thread.Sleep blocks the UI thread, which is why the total wait is kept short.
            Thread.Sleep(iDelayMs + rndPublishJitter.Next(0, 20))
            iDelayMs = Math.Min(iDelayMs * 2, 200)

        Next

        Return False

    End Function

    ''' <summary>
    ''' Returns True only for the error codes listed below. Any other code makes PublishWithRetry
    ''' give up immediately.
    ''' </summary>
    Private Shared Function IsTransientFileError(win32Err As Integer) As Boolean

        Select Case win32Err
            Case 5, 32, 33, 1175, 1176, 1177, 1224
                Return True
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Best-effort cleanup. A missing file or a delete failure is ignored.
    ''' </summary>
    Private Sub TryDeleteFile(sPath As String)
        Try
            If File.Exists(sPath) Then File.Delete(sPath)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites the named file in DefaultDataFolder, not in the export folder. An empty string
    ''' writes nothing, and write errors are only logged.
    ''' </summary>
    Private Sub SaveCopyOfJSON(jsonString As String, sFileName As String)
        If Not String.IsNullOrEmpty(jsonString) Then
            Dim sOutputPath As String = DefaultDataFolder()
            If Not BuildDestinationFolder(sOutputPath) Then
                LOG("SaveCopyOfJSON: Could not build destination folder", True)
                Return
            End If
            sOutputPath &= "\" & sFileName
            Try
                File.WriteAllText(sOutputPath, jsonString)
            Catch ex As Exception
                LOG("SaveCopyOfJSON: " & ex.Message, True)
            End Try
        End If
    End Sub

#End Region

#Region "Polling Timer"

    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click

        ' The same button both starts and stops polling.
        tmrPolling.Enabled = Not tmrPolling.Enabled
        LOG("Polling Timer = " & tmrPolling.Enabled.ToString(), False)

        If tmrPolling.Enabled Then
            SetTitle("Running")
            tmrPolling.Interval = PollIntervalMs()
            ' Clearing the cache makes the first poll after a start always export. The direct tick
            ' call runs it at once instead of waiting one interval.
            sLastProcessedJSON = String.Empty
            tmrPolling_Tick(Nothing, Nothing)
        Else
            SetTitle("Stopped")
        End If

    End Sub

    Private Sub tmrPolling_Tick(sender As Object, e As EventArgs) Handles tmrPolling.Tick

        ' A call that arrives while a poll is still running is skipped, not queued.
        If bPollBusy Then Return

        bPollBusy = True
        Dim bWasEnabled As Boolean = tmrPolling.Enabled
        ' The timer is off while the poll runs, so it cannot tick again mid-poll. Re-enabling it
        ' afterwards restarts the interval from when the poll ended, using whatever interval
        ' GetBoxScore set.
        tmrPolling.Enabled = False

        Try
            GetBoxScore()
        Catch ex As Exception
            LOG("Polling error: " & ex.Message, True)
        End Try

        bPollBusy = False
        If bWasEnabled Then tmrPolling.Enabled = True

    End Sub

    Private Sub GetBoxScore()

        If String.IsNullOrEmpty(glob_ProgramSettings.GameId) Then
            LOG("GetBoxScore: Game ID not set", True)
            Return
        End If

        ' This URL is only logged. The actual request is made inside myAPI.GetBoxScore.
        Dim sUrl As String = myAPI.BaseUrl & "/Games/" & glob_ProgramSettings.GameId & "/BoxScore"
        LOG(sUrl, False)

        Dim sJSON As String = String.Empty
        If Not myAPI.GetBoxScore(glob_ProgramSettings.GameId, sJSON) Then
            LOG("GetBoxScore failed: " & myAPI.LastError, True)
            ' A failed fetch switches to the 30 s interval until a later poll parses successfully.
            tmrPolling.Interval = SLOW_POLL_MS
            Return
        End If

        ' myAPI may have obtained a new token during the call. A changed token is persisted so
        ' that it survives a restart.
        If String.Compare(glob_ProgramSettings.AuthToken, myAPI.AuthToken) <> 0 Then
            glob_ProgramSettings.AuthToken = myAPI.AuthToken
            SaveGlobProgramSettings()
            UpdateGameLabels()
        End If

        ' An unchanged box score still counts as success and keeps the normal interval. Only bad
        ' or unusable responses slow the polling down.
        If ParseBoxscoreJSON_Oasis(sJSON) Then
            tmrPolling.Interval = PollIntervalMs()
        Else
            tmrPolling.Interval = SLOW_POLL_MS
        End If

    End Sub

#End Region

#Region "Parse BoxScore JSON"

    Private Function ParseBoxscoreJSON_Oasis(ByRef jsonString As String) As Boolean

        If String.IsNullOrEmpty(jsonString) Then Return False

        ' The raw response is saved before parsing, so unusable responses are captured as well.
        If chkSaveLocalCopy.Checked Then SaveCopyOfJSON(jsonString, "BoxScoreSample.json")

        ' With NullValueHandling.Ignore, null JSON values are skipped instead of assigned, so the
        ' target properties keep the values they were created with.
        Dim settings As New Newtonsoft.Json.JsonSerializerSettings With {
                .NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore
            }
        Dim boxScore As clsBoxscore_Oasis.Root = Nothing

        Try
            boxScore = Newtonsoft.Json.JsonConvert.DeserializeObject(Of clsBoxscore_Oasis.Root)(jsonString, settings)
        Catch ex As Exception
            If Not ex.Message Is Nothing Then
                LOG("ParseBoxScoreJSON: " & ex.Message, True)
            End If
            Return False
        End Try

        If boxScore Is Nothing Then
            LOG("ParseBoxScoreJSON: empty response", True)
            Return False
        End If

        If boxScore.meta Is Nothing Then
            LOG("ParseBoxScoreJSON: response has no meta block", True)
            Return False
        End If

        ' A response counts as usable only when meta.code is 200 and data is present. Otherwise
        ' the code, and any errorText and description, are logged.
        If boxScore.meta.code <> 200 OrElse boxScore.data Is Nothing Then
            Dim sMSG As String = "meta.code=" & boxScore.meta.code.ToString()
            If Not String.IsNullOrEmpty(boxScore.errorText) Then sMSG &= " " & boxScore.errorText
            If Not String.IsNullOrEmpty(boxScore.description) Then sMSG &= " - " & boxScore.description
            LOG("No BoxScore data: " & sMSG, True)
            Return False
        End If

        ' meta.time and meta.request are blanked before re-serializing, so two responses that
        ' differ only in these fields compare equal and do not trigger an export.
        boxScore.meta.time = String.Empty
        boxScore.meta.request = String.Empty

        Dim sNewJSON As String = String.Empty
        Try
            sNewJSON = Newtonsoft.Json.JsonConvert.SerializeObject(boxScore)
        Catch ex As Exception
            LOG("ParseBoxScoreJSON: re-serialize failed: " & ex.Message, True)
            ' Returning True here keeps the normal poll interval even though nothing was compared
            ' or exported.
            Return True
        End Try

        ' This is an ordinal, case-sensitive comparison of the whole normalized JSON, so any
        ' change in any field triggers a new export.
        If String.Compare(sNewJSON, sLastProcessedJSON) = 0 Then
            LOG("New JSON and Old JSON are the same - Abort", False)
        Else
            LOG("New JSON and Old JSON are different - Process", False)
            ' The cache is updated only after a successful export, so a failed export is tried
            ' again on the next poll even when the data is the same.
            If ExportOasisClassToXML(boxScore) Then
                sLastProcessedJSON = sNewJSON
            End If
        End If

        Return True

    End Function

#End Region

#Region "JSON Sample Manual Loading"

    Private Sub btnManualLoadTest_Click(sender As Object, e As EventArgs) Handles btnManualLoadTest.Click

        If ofdOpenJSONSample.ShowDialog(Me) = DialogResult.OK Then
            Dim sPath As String = ofdOpenJSONSample.FileName
            If Not String.IsNullOrEmpty(sPath) AndAlso File.Exists(sPath) Then
                LOG("Manual file test: " & sPath, False)
                ' Clearing the cache first makes the chosen file always go through the full
                ' export, just like a live poll.
                sLastProcessedJSON = String.Empty
                Dim sJSON As String = File.ReadAllText(sPath)
                ParseBoxscoreJSON_Oasis(sJSON)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Creates the export folder if needed, maps the box score into a new Export_Oasis_xml, and
    ''' writes it to ExportFilePath through SerializeXmlData. Returns False at the first step that
    ''' fails.
    ''' </summary>
    Private Function ExportOasisClassToXML(boxScore As clsBoxscore_Oasis.Root) As Boolean

        If boxScore Is Nothing Then Return False

        Dim sExportFolder As String = ExportFolder()

        If Not BuildDestinationFolder(sExportFolder) Then
            LOG("ExportClassToXML: Could not build destination folder " & sExportFolder, True)
            Return False
        End If

        Dim exportXML As New Export_Oasis_xml()

        If Not TranslateOasisToXML(boxScore, exportXML) Then
            LOG("ExportClassToXML: Could not translate BoxScore to XML", True)
            Return False
        End If

        Dim sPath As String = ExportFilePath()
        If Not SerializeXmlData(sPath, exportXML) Then
            LOG("ExportClassToXML: Failed to serialize XML", True)
            Return False
        End If

        LOG("ExportClassToXML: Export Success -> " & sPath, False)
        Return True

    End Function

#End Region

#Region "Translate to XML Class"

    ''' <summary>
    ''' Fills exportXML with the game id and both teams. Away and home are counted and logged
    ''' separately.
    ''' </summary>
    Private Function TranslateOasisToXML(boxScore As clsBoxscore_Oasis.Root, ByRef exportXML As Export_Oasis_xml) As Boolean

        Dim bRes As Boolean = True
        Dim iAwayOnCourtCount As Integer = 0
        Dim iHomeOnCourtCount As Integer = 0

        Try

            ' Null data or a null team leaves that part of the export unset. The on-court count
            ' then stays 0 and the method still returns True.
            If boxScore IsNot Nothing AndAlso boxScore.data IsNot Nothing Then

                exportXML.gameId = boxScore.data.gameId

                If boxScore.data.awayTeam IsNot Nothing Then
                    FillExportTeam(boxScore.data.awayTeam, exportXML.awayTeam, iAwayOnCourtCount)
                End If
                LOG(iAwayOnCourtCount.ToString & " AWAY Players on Court", False)

                If boxScore.data.homeTeam IsNot Nothing Then
                    FillExportTeam(boxScore.data.homeTeam, exportXML.homeTeam, iHomeOnCourtCount)
                End If
                LOG(iHomeOnCourtCount.ToString & " HOME Players on Court", False)

            End If

        Catch ex As Exception
            ' Any exception from the fill helpers, such as an overflow in RemoveDecimals, is
            ' logged here and turns into False, so nothing is exported for that poll.
            If Not ex.Message Is Nothing Then LOG(ex.Message, True)
            bRes = False
        End Try

        Return bRes

    End Function

    ''' <summary>
    ''' Copies the team fields and statistics, then appends one export player per non-null player in
    ''' input order. iOncourtCount is increased by reference for each player whose exported onCourt
    ''' is "1".
    ''' </summary>
    Private Sub FillExportTeam(team As clsBoxscore_Oasis.Team_BoxScore, ByRef exportTeam As Export_Oasis_xml.Team, ByRef iOncourtCount As Integer)

        exportTeam.teamId = team.teamId
        exportTeam.teamName = team.teamName
        exportTeam.teamCity = team.teamCity
        exportTeam.teamTriCode = team.teamTricode

        If Not team.statistics Is Nothing Then
            FillExportTeamStats(team.statistics, exportTeam.Statistics)
        End If

        If Not team.players Is Nothing Then
            For Each bsplr As clsBoxscore_Oasis.Player_BoxScore In team.players
                If bsplr Is Nothing Then Continue For
                Dim exportPlr As New Export_Oasis_xml.Player()
                FillExportPlayer(bsplr, exportPlr)
                ' The count uses the exported flag, so with chkSetOnCourt checked every player
                ' counts. A 12-player roster then logs 12 on court.
                If exportPlr.onCourt = "1" Then iOncourtCount += 1
                exportTeam.Players.Add(exportPlr)
            Next
        End If

    End Sub

    ''' <summary>
    ''' A field-by-field copy. Rates and percentages go through TrimDecimals, while minutes are
    ''' written both as whole minutes and as m:ss.
    ''' </summary>
    Private Sub FillExportTeamStats(s As clsBoxscore_Oasis.TeamStats_Game, ByRef x As Export_Oasis_xml.TeamStats)

        x.assists = s.assists
        x.assistsTurnoverRatio = TrimDecimals(s.assistsTurnoverRatio)
        x.benchPoints = s.benchPoints
        x.biggestLead = s.biggestLead
        x.biggestLeadScore = s.biggestLeadScore
        x.biggestScoringRun = s.biggestScoringRun
        x.biggestScoringRunScore = s.biggestScoringRunScore
        x.blocks = s.blocks
        x.blocksReceived = s.blocksReceived
        x.defensivePointsPerPossession = TrimDecimals(s.defensivePointsPerPossession)
        x.defensiveRating = TrimDecimals(s.defensiveRating)
        x.efficiency = TrimDecimals(s.efficiency)
        x.fastBreakPointsAttempted = s.fastBreakPointsAttempted
        x.fastBreakPointsMade = s.fastBreakPointsMade
        x.fastBreakPointsPercentage = TrimDecimals(s.fastBreakPointsPercentage)
        x.fieldGoalsAttempted = s.fieldGoalsAttempted
        x.fieldGoalsEffectiveAdjusted = TrimDecimals(s.fieldGoalsEffectiveAdjusted)
        x.fieldGoalsMade = s.fieldGoalsMade
        x.fieldGoalsPercentage = TrimDecimals(s.fieldGoalsPercentage)
        x.foulsOffensive = s.foulsOffensive
        x.foulsDrawn = s.foulsDrawn
        x.foulsPersonal = s.foulsPersonal
        x.foulsTeam = s.foulsTeam
        x.foulsTeamTechnical = s.foulsTeamTechnical
        x.foulsTechnical = s.foulsTechnical
        x.freeThrowsAttempted = s.freeThrowsAttempted
        x.freeThrowsMade = s.freeThrowsMade
        x.freeThrowsPercentage = TrimDecimals(s.freeThrowsPercentage)
        x.leadChanges = s.leadChanges
        x.minutes = ParseDuration(s.minutes)
        x.minutesFormatted = FormatDuration(s.minutes)
        x.offensivePointsPerPossession = TrimDecimals(s.offensivePointsPerPossession)
        x.offensiveRating = TrimDecimals(s.offensiveRating)
        x.pace = TrimDecimals(s.pace)
        x.points = s.points
        x.pointsAgainst = s.pointsAgainst
        x.pointsFastBreak = s.pointsFastBreak
        x.pointsFromTurnovers = s.pointsFromTurnovers
        x.pointsInThePaint = s.pointsInThePaint
        x.pointsInThePaintAttempted = s.pointsInThePaintAttempted
        x.pointsInThePaintMade = s.pointsInThePaintMade
        x.pointsInThePaintPercentage = TrimDecimals(s.pointsInThePaintPercentage)
        x.pointsSecondChance = s.pointsSecondChance
        x.possessions = TrimDecimals(s.possessions)
        x.possessionsOpponent = TrimDecimals(s.possessionsOpponent)
        x.reboundsDefensive = s.reboundsDefensive
        x.reboundsOffensive = s.reboundsOffensive
        x.reboundsPersonal = s.reboundsPersonal
        x.reboundsTeam = s.reboundsTeam
        x.reboundsTeamDefensive = s.reboundsTeamDefensive
        x.reboundsTeamOffensive = s.reboundsTeamOffensive
        x.reboundsTotal = s.reboundsTotal
        x.secondChancePointsAttempted = s.secondChancePointsAttempted
        x.secondChancePointsMade = s.secondChancePointsMade
        x.secondChancePointsPercentage = TrimDecimals(s.secondChancePointsPercentage)
        x.steals = s.steals
        x.teamFieldGoalAttempts = s.teamFieldGoalAttempts
        x.threePointersAttempted = s.threePointersAttempted
        x.threePointersMade = s.threePointersMade
        x.threePointersPercentage = TrimDecimals(s.threePointersPercentage)
        x.timeLeading = s.timeLeading
        x.timesTied = s.timesTied
        x.transitionDefence = TrimDecimals(s.transitionDefence)
        x.transitionOffence = TrimDecimals(s.transitionOffence)
        x.trueShootingAttempts = TrimDecimals(s.trueShootingAttempts)
        x.trueShootingPercentage = TrimDecimals(s.trueShootingPercentage)
        x.turnovers = s.turnovers
        x.turnoversTeam = s.turnoversTeam
        x.turnoversTotal = s.turnoversTotal
        x.twoPointersAttempted = s.twoPointersAttempted
        x.twoPointersMade = s.twoPointersMade
        x.twoPointersPercentage = TrimDecimals(s.twoPointersPercentage)

    End Sub

    Private Sub FillExportPlayer(plr As clsBoxscore_Oasis.Player_BoxScore, ByRef exportPlayer As Export_Oasis_xml.Player)

        ' With personId "77" and name "A. Name", playerId becomes "[77] A. Name". Without a
        ' personId, it is just the name.
        If Not String.IsNullOrEmpty(plr.personId) Then
            exportPlayer.playerId = "[" & plr.personId & "] " & plr.name
        Else
            exportPlayer.playerId = plr.name
        End If

        exportPlayer.playerName = plr.name
        exportPlayer.playerNameI = plr.nameI
        exportPlayer.playerFirstname = plr.firstName
        exportPlayer.playerLastname = plr.familyName
        exportPlayer.playerJersey = plr.jerseyNum
        exportPlayer.playerPosition = plr.position
        exportPlayer.playerRosterPosition = plr.rosterPosition
        exportPlayer.playerStatus = plr.status
        exportPlayer.playerStarter = BoolTo01(plr.starter)
        exportPlayer.playerPlayed = BoolTo01(plr.played)
        exportPlayer.playerOrder = plr.order
        exportPlayer.playerNotPlayingReason = plr.notPlayingReason
        exportPlayer.playerNotPlayingDescription = plr.notPlayingDescription

        ' When chkSetOnCourt is checked, every player is exported as on court, whatever the API
        ' reports.
        If chkSetOnCourt.Checked Then
            exportPlayer.onCourt = "1"
        Else
            exportPlayer.onCourt = BoolTo01(plr.oncourt)
        End If
        ' Both on-court fields always carry the same value.
        exportPlayer.playerOnCourt = exportPlayer.onCourt

        Dim stats As clsBoxscore_Oasis.PlayerStats_Game = plr.statistics
        ' A player with no statistics block gets a fresh PlayerStats_Game, so every stat field
        ' below takes that class's default values instead of throwing.
        If stats Is Nothing Then stats = New clsBoxscore_Oasis.PlayerStats_Game()

        exportPlayer.playerStats_ASST = stats.assists
        exportPlayer.playerStats_Blocks = stats.blocks
        exportPlayer.playerStats_BlocksRecvd = stats.blocksReceived
        exportPlayer.playerStats_FGA = stats.fieldGoalsAttempted
        exportPlayer.playerStats_FGM = stats.fieldGoalsMade
        exportPlayer.playerStats_FGP = TrimDecimals(stats.fieldGoalsPercentage)
        exportPlayer.playerStats_FoulsDrawn = stats.foulsDrawn
        exportPlayer.playerStats_FoulsPersonal = stats.foulsPersonal
        exportPlayer.playerStats_FTA = stats.freeThrowsAttempted
        exportPlayer.playerStats_FTM = stats.freeThrowsMade
        exportPlayer.playerStats_FTP = TrimDecimals(stats.freeThrowsPercentage)
        exportPlayer.playerStats_Minutes = ParseDuration(stats.minutes)
        ' The plus/minus values are written as whole numbers through RemoveDecimals. Other rates
        ' keep up to two decimals.
        exportPlayer.playerStats_plusMinusPoints = RemoveDecimals(stats.plusMinusPoints)
        exportPlayer.playerStats_Points = stats.points
        exportPlayer.playerStats_ReboundDef = stats.reboundsDefensive
        exportPlayer.playerStats_ReboundOff = stats.reboundsOffensive
        exportPlayer.playerStats_ReboundTotal = stats.reboundsTotal
        exportPlayer.playerStats_Steals = stats.steals
        exportPlayer.playerStats_TPA = stats.threePointersAttempted
        exportPlayer.playerStats_TPM = stats.threePointersMade
        exportPlayer.playerStats_TPP = TrimDecimals(stats.threePointersPercentage)
        exportPlayer.playerStats_TurnOvers = stats.turnovers

        ' Minutes are exported in three forms: whole minutes, m:ss, and the raw API string.
        exportPlayer.playerStats_MinutesFormatted = FormatDuration(stats.minutes)
        exportPlayer.playerStats_MinutesRaw = stats.minutes
        exportPlayer.playerStats_assistsTurnoverRatio = TrimDecimals(stats.assistsTurnoverRatio)
        exportPlayer.playerStats_defensiveRating = TrimDecimals(stats.defensiveRating)
        exportPlayer.playerStats_efficiency = TrimDecimals(stats.efficiency)
        exportPlayer.playerStats_efficiencyGameScore = TrimDecimals(stats.efficiencyGameScore)
        exportPlayer.playerStats_fastBreakPointsAttempted = stats.fastBreakPointsAttempted
        exportPlayer.playerStats_fastBreakPointsMade = stats.fastBreakPointsMade
        exportPlayer.playerStats_fastBreakPointsPercentage = TrimDecimals(stats.fastBreakPointsPercentage)
        exportPlayer.playerStats_fieldGoalsEffectivePercentage = TrimDecimals(stats.fieldGoalsEffectivePercentage)
        exportPlayer.playerStats_foulsOffensive = stats.foulsOffensive
        exportPlayer.playerStats_foulsTechnical = stats.foulsTechnical
        exportPlayer.playerStats_minus = RemoveDecimals(stats.minus)
        exportPlayer.playerStats_plus = RemoveDecimals(stats.plus)
        exportPlayer.playerStats_offensiveRating = TrimDecimals(stats.offensiveRating)
        exportPlayer.playerStats_pointsFastBreak = stats.pointsFastBreak
        exportPlayer.playerStats_pointsFromTurnovers = stats.pointsFromTurnovers
        exportPlayer.playerStats_pointsInThePaint = stats.pointsInThePaint
        exportPlayer.playerStats_pointsInThePaintAttempted = stats.pointsInThePaintAttempted
        exportPlayer.playerStats_pointsInThePaintMade = stats.pointsInThePaintMade
        exportPlayer.playerStats_pointsInThePaintPercentage = TrimDecimals(stats.pointsInThePaintPercentage)
        exportPlayer.playerStats_pointsSecondChance = stats.pointsSecondChance
        exportPlayer.playerStats_reboundsDefensivePercentage = TrimDecimals(stats.reboundsDefensivePercentage)
        exportPlayer.playerStats_reboundsOffensivePercentage = TrimDecimals(stats.reboundsOffensivePercentage)
        exportPlayer.playerStats_reboundsPercentage = TrimDecimals(stats.reboundsPercentage)
        exportPlayer.playerStats_secondChancePointsAttempted = stats.secondChancePointsAttempted
        exportPlayer.playerStats_secondChancePointsMade = stats.secondChancePointsMade
        exportPlayer.playerStats_secondChancePointsPercentage = TrimDecimals(stats.secondChancePointsPercentage)
        exportPlayer.playerStats_stealsPercentage = TrimDecimals(stats.stealsPercentage)
        exportPlayer.playerStats_trueShootingAttempts = TrimDecimals(stats.trueShootingAttempts)
        exportPlayer.playerStats_trueShootingPercentage = TrimDecimals(stats.trueShootingPercentage)
        exportPlayer.playerStats_turnoversPercentage = TrimDecimals(stats.turnoversPercentage)
        exportPlayer.playerStats_twoPointersAttempted = stats.twoPointersAttempted
        exportPlayer.playerStats_twoPointersMade = stats.twoPointersMade
        exportPlayer.playerStats_twoPointersPercentage = TrimDecimals(stats.twoPointersPercentage)

    End Sub

    ''' <summary>
    ''' Nothing and False both give "0". Only True gives "1".
    ''' </summary>
    Private Function BoolTo01(b As Boolean?) As String
        If b.HasValue AndAlso b.Value Then Return "1"
        Return "0"
    End Function

    ''' <summary>
    ''' Numeric text is rounded to at most two decimals with trailing zeros dropped. For example,
    ''' "45.4545" becomes "45.45" and "50.0" becomes "50". The text is read and written with a point
    ''' as the decimal separator, whatever the culture. Non-numeric text, including Nothing, passes
    ''' through unchanged.
    ''' </summary>
    Private Function TrimDecimals(sValue As String) As String
        Dim result As String = sValue
        Dim dValue As Double
        ' AllowThousands also accepts grouped input, so "1,234.5" parses to 1234.5 and is written
        ' as "1234.5".
        If Double.TryParse(result, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.InvariantCulture, dValue) Then
            result = dValue.ToString("0.##", CultureInfo.InvariantCulture)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Rounds numeric text to a whole number. CInt rounds halves to even, so "2.5" gives "2", "3.5"
    ''' gives "4" and "-1.6" gives "-2". Text that does not parse is returned unchanged, and a value
    ''' outside the Integer range throws OverflowException.
    ''' </summary>
    Private Function RemoveDecimals(sValue As String) As String
        Dim result As String = sValue
        Dim dValue As Double
        If Double.TryParse(result, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.InvariantCulture, dValue) Then
            result = CInt(dValue).ToString()
        End If
        Return result
    End Function

    ''' <summary>
    ''' Converts an XML-schema duration to whole minutes, rounded down. "PT25M30.5S" gives "25" and
    ''' "PT1H5M" gives "65". Empty input gives "", and text that does not parse is returned
    ''' unchanged.
    ''' </summary>
    Private Function ParseDuration(durationString As String) As String

        If String.IsNullOrEmpty(durationString) Then Return ""

        Dim ts As TimeSpan
        Try
            ts = Xml.XmlConvert.ToTimeSpan(durationString)
        Catch ex As Exception
            Return durationString
        End Try

        Return CInt(Math.Floor(ts.TotalMinutes)).ToString()

    End Function

    ''' <summary>
    ''' Formats a duration as total minutes and two-digit seconds. "PT25M30.5S" gives "25:30" and
    ''' "PT1H5M3S" gives "65:03", because hours are folded into the minutes. Empty input and text
    ''' that does not parse are handled as in ParseDuration.
    ''' </summary>
    Private Function FormatDuration(durationString As String) As String

        If String.IsNullOrEmpty(durationString) Then Return ""

        Dim ts As TimeSpan
        Try
            ts = Xml.XmlConvert.ToTimeSpan(durationString)
        Catch ex As Exception
            Return durationString
        End Try

        Return CInt(Math.Floor(ts.TotalMinutes)).ToString() & ":" & ts.Seconds.ToString("00")

    End Function

#End Region

End Class
