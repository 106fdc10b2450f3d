Imports Newtonsoft.Json

''' <summary>
''' The jobs that talk to the Oasis API, here the stand-in that tests/run.sh starts: the API for
''' callers, the Settings dialog, polling and the main window's first show.
''' </summary>
Public Class OasisTests

    ''' <summary>
    ''' A token-shaped value that the stub server never issued. Tests plant it so that the first
    ''' call is rejected with a 401, and the code must recover by logging in again instead of
    ''' trusting the token.
    ''' </summary>
    Private Const ForgedToken As String = "h.eyJleHAiOjQxMDI0NDQ4MDB9.never-issued"

    Public Sub New()
        ' xUnit builds a new instance for each test, so each test gets its own empty local
        ' application data folder before it runs.
        NewLocalAppData()
    End Sub

    ''' <summary>
    ''' Fills in the stub credentials but leaves AuthToken empty. The first call on the returned
    ''' object therefore has to log in first.
    ''' </summary>
    Private Shared Function SignedOutAPI(bProduction As Boolean) As clsOasisAPI
        Return New clsOasisAPI With {.UseProduction = bProduction, .Username = StubUser, .Password = StubPassword}
    End Function

    <Fact>
    Public Sub Login_RightPairGivesTokenWrongPairOrNoUserFails()
        Dim oAPI As clsOasisAPI = SignedOutAPI(True)
        Assert.True(oAPI.Login())
        Assert.StartsWith("Token OK, expires", oAPI.TokenStatusText())
        Assert.False(oAPI.TokenExpiredOrMissing())

        ' A failed login must also clear AuthToken to "". The token from the successful login just
        ' above is not kept.
        oAPI.Password = "wrong"
        Assert.False(oAPI.Login())
        Assert.Equal("Login failed (401 Unauthorized) - check Username / Password", oAPI.LastError)
        Assert.Equal("", oAPI.AuthToken)

        ' An empty Username gives a different LastError from the 401 case, so a caller can tell a
        ' missing setting from a rejected pair.
        oAPI.Username = ""
        Assert.False(oAPI.Login())
        Assert.Equal("Username / Password not set", oAPI.LastError)
    End Sub

    ''' <summary>
    ''' The same calls run once against each environment, and the stub answers both.
    ''' </summary>
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub Calls_AnswerInBothEnvironments(bProduction As Boolean)
        Dim oAPI As clsOasisAPI = SignedOutAPI(bProduction)
        Dim sJSON As String = ""

        ' Each call returns success as a Boolean and passes the JSON back through sJSON. The test
        ' reads it with the same classes the program deserializes into.
        Assert.True(oAPI.GetLeagues(sJSON))
        Assert.Equal({"NBL", "WCL"}, JsonConvert.DeserializeObject(Of clsLeagues_Oasis.Root)(sJSON).data.Select(Function(l) l.leagueCode))

        ' With From and To both set to 2026-12-15, NBL gives exactly games 1002 and 1003.
        Assert.True(oAPI.GetGames("NBL", New Date(2026, 12, 15), New Date(2026, 12, 15), 0, sJSON))
        Assert.Equal({"1002", "1003"}, JsonConvert.DeserializeObject(Of clsSchedule_Oasis.Root)(sJSON).data.Select(Function(g) g.gameId))
        ' A culture with another calendar still asks for the same dates.
        InCulture("th-TH", Sub() Assert.True(oAPI.GetGames("NBL", New Date(2026, 12, 15), New Date(2026, 12, 15), 0, sJSON)))
        Assert.Equal({"1002", "1003"}, JsonConvert.DeserializeObject(Of clsSchedule_Oasis.Root)(sJSON).data.Select(Function(g) g.gameId))

        Assert.True(oAPI.GetBoxScore("1002", sJSON))
        Dim oBox As clsBoxscore_Oasis.Root = JsonConvert.DeserializeObject(Of clsBoxscore_Oasis.Root)(sJSON)
        Assert.Equal("1002", oBox.data.gameId)
        Assert.NotEmpty(oBox.data.awayTeam.players)

        ' The roster answer has the box score shape. Its home players match the box score's home
        ' players by name and in order.
        Assert.True(oAPI.GetRosters("1002", sJSON))
        Assert.Equal(oBox.data.homeTeam.players.Select(Function(p) p.name),
                     JsonConvert.DeserializeObject(Of clsBoxscore_Oasis.Root)(sJSON).data.homeTeam.players.Select(Function(p) p.name))
    End Sub

    <Fact>
    Public Sub GetJSON_TokenTheServerNeverIssuedLogsInAgain()
        Dim oAPI As clsOasisAPI = SignedOutAPI(False)
        oAPI.AuthToken = ForgedToken
        Dim lstLog As New List(Of String)
        ' Only the message text is kept; the error flag is ignored.
        AddHandler oAPI.LogMessage, Sub(sMSG, bError) lstLog.Add(sMSG)

        Dim sJSON As String = ""
        ' One GetLeagues call still succeeds. The API logs the rejection, logs in, retries, and
        ' replaces the forged AuthToken.
        Assert.True(oAPI.GetLeagues(sJSON))
        Assert.Contains("Token rejected (401) - logging in again", lstLog)
        Assert.NotEqual(ForgedToken, oAPI.AuthToken)
    End Sub

    ''' <summary>A click in the dialog; what it tells the user comes back.</summary>
    Private Shared Function Click(dia As diaSettings, sHandler As String) As List(Of String)
        ' Invokes the private handler by reflection with the dialog as sender. Any message box it
        ' raises is closed, and its text is returned, so an empty list means the user was told
        ' nothing.
        Return AnswerDialogs(Sub() CallPrivate(dia, sHandler, dia, EventArgs.Empty))
    End Function

    <Fact>
    Public Sub SettingsDialog_LoginLeaguesGamesPickAndOK()
        Dim oSettings As New clsProgramSettings With {.Username = StubUser, .Password = StubPassword, .PollIntervalSeconds = 7200}
        Dim dia As New diaSettings With {.Settings = oSettings, .API = New clsOasisAPI}
        CallPrivate(dia, "diaSettings_Load", dia, EventArgs.Empty)
        ' 7200 seconds shows as 3600 here, and 0 shows as 1 in the next test. The loaded interval
        ' ends up between 1 and 3600.
        Assert.Equal(3600D, dia.nudPollInterval.Value)
        Assert.Equal(StubUser, dia.txtUsername.Text)
        Assert.Equal("PROD: No token", dia.lblTokenStatus.Text)

        Assert.Empty(Click(dia, "btnLogin_Click"))
        Assert.StartsWith("PROD: Token OK", dia.lblTokenStatus.Text)

        Assert.Empty(Click(dia, "btnLoadLeagues_Click"))
        ' The first league is selected automatically. The item text for NBL ends in "(NBL)", but
        ' the name saved on OK is just "National Basketball League".
        Assert.Equal({"NBL - National Basketball League (NBL)", "WCL - Western Conference League"}, dia.cboLeagues.Items.Cast(Of String)())
        Assert.Equal(0, dia.cboLeagues.SelectedIndex)

        dia.dtpFrom.Value = New Date(2026, 12, 14)
        dia.dtpTo.Value = New Date(2026, 12, 16)
        Assert.Empty(Click(dia, "btnLoadGames_Click"))
        ' Characters 1 to 4 of each item hold the game ID. The list is not in ID order: 1001,
        ' 1003, then 1002.
        Assert.Equal({"1001", "1003", "1002"}, dia.lstGames.Items.Cast(Of String)().Select(Function(s) s.Substring(1, 4)))

        ' Selecting a game copies its ID into txtGameId.
        dia.lstGames.SelectedIndex = 1
        Assert.Equal("1003", dia.txtGameId.Text)
        Assert.Empty(Click(dia, "OK_Button_Click"))
        Assert.Equal(DialogResult.OK, dia.DialogResult)
        ' OK saves the list item's full text as GameDescription and the shown interval (3600) as
        ' PollIntervalSeconds, not the original 7200.
        Assert.Equal({"NBL", "National Basketball League", "1003", dia.lstGames.Items(1).ToString(), "3600"},
                     {oSettings.LeagueCode, oSettings.LeagueName, oSettings.GameId, oSettings.GameDescription, oSettings.PollIntervalSeconds.ToString()})
        ' The token from the dialog's own login is carried into the settings.
        Assert.Equal(dia.API.AuthToken, oSettings.AuthToken)

        ' Opened again, games not loaded: the unchanged Game ID keeps its description, a typed one is manual.
        Dim sDescription As String = oSettings.GameDescription
        ' With no games loaded, "1003" matches the saved GameId, so its description stays. "9999"
        ' does not match and becomes "[9999] (manual entry)".
        For Each sGameId As String In {"1003", "9999"}
            dia = New diaSettings With {.Settings = oSettings, .API = New clsOasisAPI}
            CallPrivate(dia, "diaSettings_Load", dia, EventArgs.Empty)
            dia.txtGameId.Text = sGameId
            Assert.Empty(Click(dia, "OK_Button_Click"))
            Assert.Equal(If(sGameId = "1003", sDescription, "[9999] (manual entry)"), oSettings.GameDescription)
        Next
    End Sub

    <Fact>
    Public Sub SettingsDialog_ChecksTellTheUserAndChangeNothing()
        Dim oSettings As New clsProgramSettings With {.Username = StubUser, .Password = StubPassword, .GameId = "1002", .PollIntervalSeconds = 0}
        Dim dia As New diaSettings With {.Settings = oSettings}
        CallPrivate(dia, "diaSettings_Load", dia, EventArgs.Empty)
        Assert.Equal(1D, dia.nudPollInterval.Value)

        ' Load Games refuses to run before a league is selected.
        Assert.Equal({"Select a League first (Load Leagues)."}, Click(dia, "btnLoadGames_Click"))

        oSettings.LeagueCode = "XYZ"
        dia = New diaSettings With {.Settings = oSettings}
        CallPrivate(dia, "diaSettings_Load", dia, EventArgs.Empty)
        dia.dtpFrom.Value = New Date(2026, 12, 15)
        dia.dtpTo.Value = New Date(2026, 12, 14)
        ' The date order is checked before any request is sent.
        Assert.Equal({"'To' date must be on or after the 'From' date."}, Click(dia, "btnLoadGames_Click"))
        dia.dtpTo.Value = New Date(2026, 12, 16)
        ' The league code XYZ came from the settings. The server's 404 reaches the user with the
        ' meta code and the server's message.
        Assert.Equal({"Games: meta.code=404 Not Found Not Found - Unknown league XYZ"}, Click(dia, "btnLoadGames_Click"))

        Assert.Empty(Click(dia, "btnLoadLeagues_Click"))
        dia.dtpFrom.Value = New Date(2020, 1, 1)
        dia.dtpTo.Value = New Date(2020, 1, 2)
        ' An empty result shows the dates as yyyy-MM-dd and leaves the game list empty.
        Assert.Equal({"No games found for league NBL between 2020-01-01 and 2020-01-02."}, Click(dia, "btnLoadGames_Click"))
        Assert.Empty(dia.lstGames.Items)

        dia.txtPassword.Text = "wrong"
        ' The dialog puts its own prefix in front of the API's LastError.
        Assert.Equal({"Login failed: Login failed (401 Unauthorized) - check Username / Password"}, Click(dia, "btnLogin_Click"))
        dia.txtUsername.Text = " "
        ' A Username of only whitespace counts as missing.
        Assert.Equal({"Enter the Oasis Username."}, Click(dia, "OK_Button_Click"))
        dia.txtUsername.Text = StubUser
        dia.txtGameId.Text = ""
        Assert.Equal({"Select a game or enter a Game ID."}, Click(dia, "OK_Button_Click"))
        Assert.Empty(Click(dia, "Cancel_Button_Click"))
        Assert.Equal(DialogResult.Cancel, dia.DialogResult)
        ' Cancel keeps the GameId and LeagueCode loaded into this dialog and the original
        ' password. The "wrong" password typed earlier is never written.
        Assert.Equal({"1002", "XYZ", StubPassword}, {oSettings.GameId, oSettings.LeagueCode, oSettings.Password})
    End Sub

    <Fact>
    Public Sub Polling_ExportsTheBoxScoreAndSavesARenewedToken()
        ' The settings must be on disk before the form is built, because MainFormBehindCheck reads
        ' them. A 7-second interval becomes 7000 ms on the timer.
        WriteProgramSettings(New clsProgramSettings With {.UseProduction = False, .Username = StubUser, .Password = StubPassword,
                             .AuthToken = ForgedToken, .GameId = "1002", .PollIntervalSeconds = 7})
        Dim frm As frmMain = MainFormBehindCheck()
        ' The export file exists right after the click with no tick, so starting also runs one
        ' poll at once. That poll recovers from the forged token.
        CallPrivate(frm, "btnStart_Click", frm.btnStart, EventArgs.Empty)
        Assert.EndsWith("[Running]", frm.Text)
        Assert.True(frm.tmrPolling.Enabled)
        Assert.Equal(7000, frm.tmrPolling.Interval)

        Dim oDoc As New Xml.XmlDocument()
        oDoc.Load(Path.Combine(DataFolder(), "BoxScore_Export.xml"))
        Assert.Equal("1002", oDoc.SelectSingleNode("/Export_Oasis_xml/gameId").InnerText)
        Assert.Equal("Otters", oDoc.SelectSingleNode("/Export_Oasis_xml/homeTeam/teamName").InnerText)
        ' The renewed token is written back to the settings file and is not expired.
        Dim sSaved As String = ReadProgramSettings().AuthToken
        Assert.NotEqual(ForgedToken, sSaved)
        Assert.False(New clsOasisAPI With {.AuthToken = sSaved}.TokenExpiredOrMissing())

        ' A second poll that gets identical JSON stops before exporting again.
        CallPrivate(frm, "tmrPolling_Tick", frm.tmrPolling, EventArgs.Empty)
        Assert.Contains("New JSON and Old JSON are the same - Abort", LogText(frm))

        ' Changing GameId in memory takes effect on the next tick. The 404 is logged, and the
        ' interval moves from 7000 to 30000 ms.
        frm.glob_ProgramSettings.GameId = "9999"
        CallPrivate(frm, "tmrPolling_Tick", frm.tmrPolling, EventArgs.Empty)
        Assert.Contains("No BoxScore data: meta.code=404 Not Found - Unknown game 9999", LogText(frm))
        Assert.Equal(30000, frm.tmrPolling.Interval)

        ' The same button toggles polling off.
        CallPrivate(frm, "btnStart_Click", frm.btnStart, EventArgs.Empty)
        Assert.EndsWith("[Stopped]", frm.Text)
        Assert.False(frm.tmrPolling.Enabled)
    End Sub

    <Fact>
    Public Sub MainWindowShown_LogsInWhenTheTokenIsMissingElseOpensSettings()
        ' No AuthToken is saved, so Shown has to log in.
        WriteProgramSettings(New clsProgramSettings With {.Username = StubUser, .Password = StubPassword, .GameId = "1002"})
        Dim frm As frmMain = MainFormBehindCheck()
        CallPrivate(frm, "frmMain_Shown", frm, EventArgs.Empty)
        ' The logged data folder sits under the test's temporary LocalApplicationData.
        Assert.Contains("Data folder: " & Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), LogText(frm))
        Assert.Contains("Export file : ", LogText(frm))
        Assert.Contains("Token missing or expired - logging in", LogText(frm))
        Assert.False(String.IsNullOrEmpty(ReadProgramSettings().AuthToken))
        Assert.Contains("Token OK", frm.lblEnvInfo.Text)

        ' With no Username, Shown opens the Settings dialog instead of logging in. AnswerDialogs
        ' closes it and reports its title.
        frm.glob_ProgramSettings.Username = ""
        Assert.Equal({"MELTANIA Oasis - Settings"}, AnswerDialogs(Sub() CallPrivate(frm, "frmMain_Shown", frm, EventArgs.Empty)))
    End Sub

End Class
