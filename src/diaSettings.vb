''' <summary>
''' A settings dialog that edits a clsProgramSettings object and uses a clsOasisAPI instance to log
''' in, fetch leagues and fetch games so the user can pick a game to follow. Load fills the controls
''' from Settings. Before each API request, ApplyApiFields copies the typed credentials into API.
''' The lists myLeagues and myGames are kept index-aligned with cboLeagues and lstGames, so a
''' selected index maps straight back to its object. Settings is written only in OK_Button_Click,
''' and only after a username and a game ID are present.
''' </summary>
Public Class diaSettings

    ''' <summary>
    ''' Public so the caller can pass in existing settings before showing the dialog; if it is left
    ''' Nothing, Load creates a fresh one.
    ''' </summary>
    Public Settings As clsProgramSettings
    Public API As clsOasisAPI
    ''' <summary>
    ''' Entry i is the league shown at cboLeagues index i, which is how CurrentLeagueCode and
    ''' CurrentLeagueName resolve SelectedIndex.
    ''' </summary>
    Private myLeagues As New List(Of clsLeagues_Oasis.League)
    ''' <summary>
    ''' Kept aligned with lstGames.Items in the same way; it is filled and sorted before the list
    ''' box is populated.
    ''' </summary>
    Private myGames As New List(Of clsSchedule_Oasis.Game)

    Private Sub diaSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If Settings Is Nothing Then Settings = New clsProgramSettings
        If API Is Nothing Then API = New clsOasisAPI

        ' Changing either radio button raises rbtnEnv_CheckedChanged, which pushes the environment
        ' into API and refreshes the token label.
        rbtnProd.Checked = Settings.UseProduction
        rbtnNonProd.Checked = Not Settings.UseProduction
        txtUsername.Text = Settings.Username
        txtPassword.Text = Settings.Password
        txtGameId.Text = Settings.GameId
        ' NumericUpDown.Value throws ArgumentOutOfRangeException for out-of-range values, so a
        ' saved interval outside the control's range is clamped first.
        nudPollInterval.Value = ClampToNud(nudPollInterval, Settings.PollIntervalSeconds)
        txtExportFolder.Text = Settings.ExportFolder

        ' Default game window: today minus one day, through today plus two days.
        dtpFrom.Value = Today.AddDays(-1)
        dtpTo.Value = Today.AddDays(2)

        ' Offer the previously chosen league (by code) until Load Leagues populates the combo.
        If String.IsNullOrEmpty(Settings.LeagueCode) = False Then
            Dim leaguePreset As clsLeagues_Oasis.League
            leaguePreset = New clsLeagues_Oasis.League
            leaguePreset.leagueCode = Settings.LeagueCode
            leaguePreset.leagueName = Settings.LeagueName
            leaguePreset.leagueAbbrev = ""
            myLeagues.Add(leaguePreset)
            cboLeagues.Items.Add(leaguePreset.ToString)
            ' The preset is the only item, so index 0 here matches myLeagues(0).
            cboLeagues.SelectedIndex = 0
        End If

        UpdateTokenStatus()

    End Sub

    ''' <summary>
    ''' For example, with Minimum 1 and Maximum 600, an input of 0 returns 1 and an input of 9999
    ''' returns 600.
    ''' </summary>
    Private Function ClampToNud(nud As NumericUpDown, iValue As Integer) As Decimal
        Dim dValue As Decimal = iValue
        If dValue < nud.Minimum Then dValue = nud.Minimum
        If dValue > nud.Maximum Then dValue = nud.Maximum
        Return dValue
    End Function

    ''' <summary>
    ''' The username is trimmed but the password is not, so spaces inside or around the password are
    ''' sent as typed.
    ''' </summary>
    Private Sub ApplyApiFields()
        API.UseProduction = rbtnProd.Checked
        API.Username = txtUsername.Text.Trim
        API.Password = txtPassword.Text
    End Sub

    Private Sub UpdateTokenStatus()
        ' Called after every request because a login or API call can change the token state shown
        ' here.
        lblTokenStatus.Text = API.EnvironmentName & ": " & API.TokenStatusText()
    End Sub

    Private Sub rbtnEnv_CheckedChanged(sender As Object, e As EventArgs) Handles rbtnProd.CheckedChanged, rbtnNonProd.CheckedChanged
        ' Guards against the event being raised before Load has ensured an API object exists.
        If API Is Nothing Then Exit Sub
        API.UseProduction = rbtnProd.Checked
        UpdateTokenStatus()
    End Sub

    ''' <summary>
    ''' Joins the available parts into one message. For example, meta code 500 with status "error",
    ''' sError "x" and sDescription "y" gives "meta.code=500 error x - y". With no meta and no error
    ''' text, the same description gives "- y" after Trim.
    ''' </summary>
    Private Function DescribeMeta(meta As clsOasisMeta, sError As String, sDescription As String) As String

        Dim sText As String = ""
        If meta Is Nothing = False Then sText = "meta.code=" & meta.code.ToString & " " & meta.status
        If String.IsNullOrEmpty(sError) = False Then sText = sText & " " & sError
        If String.IsNullOrEmpty(sDescription) = False Then sText = sText & " - " & sDescription
        If String.IsNullOrEmpty(sText) Then sText = "Empty response"
        Return sText.Trim

    End Function

    Private Sub btnLogin_Click(sender As Object, e As EventArgs) Handles btnLogin.Click

        ApplyApiFields()
        Me.Cursor = Cursors.WaitCursor
        Dim bOK As Boolean = API.Login()
        Me.Cursor = Cursors.Default
        UpdateTokenStatus()
        If bOK = False Then MsgBox("Login failed: " & API.LastError, MsgBoxStyle.Exclamation, "Oasis API")

    End Sub

    Private Function CurrentLeagueCode() As String

        ' Returns an empty string when nothing is selected or the index falls outside myLeagues.
        Dim iIndex As Integer = cboLeagues.SelectedIndex
        If iIndex >= 0 AndAlso iIndex < myLeagues.Count Then Return myLeagues(iIndex).leagueCode
        Return ""

    End Function

    Private Function CurrentLeagueName() As String

        Dim iIndex As Integer = cboLeagues.SelectedIndex
        If iIndex >= 0 AndAlso iIndex < myLeagues.Count Then Return myLeagues(iIndex).leagueName
        Return ""

    End Function

    Private Sub btnLoadLeagues_Click(sender As Object, e As EventArgs) Handles btnLoadLeagues.Click

        ApplyApiFields()
        Dim sResponse As String = ""
        Me.Cursor = Cursors.WaitCursor
        Dim bOK As Boolean = API.GetLeagues(sResponse)
        Me.Cursor = Cursors.Default
        UpdateTokenStatus()

        If bOK = False Then
            MsgBox("Load Leagues failed: " & API.LastError, MsgBoxStyle.Exclamation, "Oasis API")
            Exit Sub
        End If

        Dim oRoot As clsLeagues_Oasis.Root = Nothing
        Try
            ' Malformed JSON throws and is reported here. A result of Nothing is caught by the
            ' check below.
            oRoot = Newtonsoft.Json.JsonConvert.DeserializeObject(Of clsLeagues_Oasis.Root)(sResponse)
        Catch ex As Exception
            MsgBox("Could not parse Leagues response: " & ex.Message, MsgBoxStyle.Exclamation, "Oasis API")
            Exit Sub
        End Try

        ' Only meta.code 200 with data counts as success. On any failure the existing league list
        ' is left unchanged, and the message is just "Leagues: " when the root itself is Nothing.
        If oRoot Is Nothing OrElse oRoot.meta Is Nothing OrElse oRoot.meta.code <> 200 OrElse oRoot.data Is Nothing Then
            Dim sMessage As String = ""
            If oRoot Is Nothing = False Then sMessage = DescribeMeta(oRoot.meta, oRoot.errorText, oRoot.description)
            MsgBox("Leagues: " & sMessage, MsgBoxStyle.Exclamation, "Oasis API")
            Exit Sub
        End If

        ' Remember the selection by code so it survives the repopulate.
        Dim sKeepCode As String = CurrentLeagueCode()
        ' Falls back to the saved code when the combo has no selection, such as when the preset
        ' was never added.
        If String.IsNullOrEmpty(sKeepCode) Then sKeepCode = Settings.LeagueCode

        ' Both collections are cleared and refilled together, and null entries are skipped in
        ' both, so the indices stay aligned.
        myLeagues.Clear()
        cboLeagues.Items.Clear()
        For Each oLeague As clsLeagues_Oasis.League In oRoot.data
            If oLeague Is Nothing = False Then
                myLeagues.Add(oLeague)
                cboLeagues.Items.Add(oLeague.ToString)
            End If
        Next

        For i As Integer = 0 To myLeagues.Count - 1
            ' League codes are matched case-insensitively.
            If String.Compare(myLeagues(i).leagueCode, sKeepCode, True) = 0 Then
                cboLeagues.SelectedIndex = i
                Exit For
            End If
        Next
        ' If the remembered code is not in the new list, the first league is selected instead.
        If cboLeagues.SelectedIndex < 0 AndAlso cboLeagues.Items.Count > 0 Then cboLeagues.SelectedIndex = 0

    End Sub

    Private Sub btnLoadGames_Click(sender As Object, e As EventArgs) Handles btnLoadGames.Click

        ApplyApiFields()

        Dim sLeagueCode As String = CurrentLeagueCode()
        If String.IsNullOrEmpty(sLeagueCode) Then
            MsgBox("Select a League first (Load Leagues).", MsgBoxStyle.Information, "Oasis API")
            Exit Sub
        End If

        Dim dtFrom As Date = dtpFrom.Value.Date
        Dim dtTo As Date = dtpTo.Value.Date
        If dtTo < dtFrom Then
            MsgBox("'To' date must be on or after the 'From' date.", MsgBoxStyle.Information, "Oasis API")
            Exit Sub
        End If

        Dim sResponse As String = ""
        Me.Cursor = Cursors.WaitCursor
        Dim bOK As Boolean = API.GetGames(sLeagueCode, dtFrom, dtTo, 500, sResponse)
        Me.Cursor = Cursors.Default
        UpdateTokenStatus()

        If bOK = False Then
            MsgBox("Load Games failed: " & API.LastError, MsgBoxStyle.Exclamation, "Oasis API")
            Exit Sub
        End If

        Dim oRoot As clsSchedule_Oasis.Root = Nothing
        Try
            oRoot = Newtonsoft.Json.JsonConvert.DeserializeObject(Of clsSchedule_Oasis.Root)(sResponse)
        Catch ex As Exception
            MsgBox("Could not parse Games response: " & ex.Message, MsgBoxStyle.Exclamation, "Oasis API")
            Exit Sub
        End Try

        ' Unlike leagues, the games list is emptied before the response is checked, so a failed
        ' load leaves it empty.
        myGames.Clear()
        lstGames.Items.Clear()

        If oRoot Is Nothing OrElse oRoot.meta Is Nothing OrElse oRoot.meta.code <> 200 OrElse oRoot.data Is Nothing Then
            Dim sMessage As String = ""
            If oRoot Is Nothing = False Then sMessage = DescribeMeta(oRoot.meta, oRoot.errorText, oRoot.description)
            MsgBox("Games: " & sMessage, MsgBoxStyle.Exclamation, "Oasis API")
            Exit Sub
        End If

        For Each oGame As clsSchedule_Oasis.Game In oRoot.data
            If oGame Is Nothing = False Then myGames.Add(oGame)
        Next

        ' Chronological order so the list reads in time order.
        myGames.Sort(Function(a, b) String.Compare(a.gameTimeUTC, b.gameTimeUTC, StringComparison.Ordinal))

        ' The sort has already run, so list box index i shows myGames(i).
        For Each oGame As clsSchedule_Oasis.Game In myGames
            lstGames.Items.Add(oGame.DisplayText())
        Next

        ' Reselect a previously saved Game ID if it is present.
        Dim sKeepId As String = txtGameId.Text.Trim
        If String.IsNullOrEmpty(sKeepId) = False Then
            For i As Integer = 0 To myGames.Count - 1
                If String.Compare(myGames(i).gameId, sKeepId, True) = 0 Then
                    ' Setting SelectedIndex raises lstGames_SelectedIndexChanged, which rewrites
                    ' txtGameId with the matched gameId in that game's own casing.
                    lstGames.SelectedIndex = i
                    Exit For
                End If
            Next
        End If

        ' An empty result still counts as a successful load; the message is informational only.
        If myGames.Count = 0 Then
            MsgBox("No games found for league " & sLeagueCode & " between " & dtFrom.ToString("yyyy-MM-dd") &
                   " and " & dtTo.ToString("yyyy-MM-dd") & ".", MsgBoxStyle.Information, "Oasis API")
        End If

    End Sub

    Private Sub lstGames_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstGames.SelectedIndexChanged
        Dim iIndex As Integer = lstGames.SelectedIndex
        ' Only a valid selection copies the ID, so clearing the selection leaves a manually typed
        ' ID in place.
        If iIndex >= 0 AndAlso iIndex < myGames.Count Then txtGameId.Text = myGames(iIndex).gameId
    End Sub

    ''' <summary>
    ''' Lookup order is loaded games first, then the saved description when the ID equals the saved
    ''' GameId, and otherwise a placeholder such as "[ABC] (manual entry)".
    ''' </summary>
    Private Function FindGameDescription(sGameId As String) As String

        For Each oGame As clsSchedule_Oasis.Game In myGames
            If oGame Is Nothing = False AndAlso String.Compare(oGame.gameId, sGameId, True) = 0 Then
                Return oGame.DisplayText()
            End If
        Next
        ' Keeps a meaningful description when the user saves again without reloading games.
        If Settings IsNot Nothing AndAlso String.Compare(Settings.GameId, sGameId, True) = 0 AndAlso
           String.IsNullOrEmpty(Settings.GameDescription) = False Then Return Settings.GameDescription
        Return "[" & sGameId & "] (manual entry)"

    End Function

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click

        Dim sGameId As String = txtGameId.Text.Trim
        ' Validation runs before anything is copied, so an early exit leaves Settings untouched.
        If String.IsNullOrEmpty(txtUsername.Text.Trim) Then
            MsgBox("Enter the Oasis Username.", MsgBoxStyle.Information, "Settings")
            Exit Sub
        End If
        If String.IsNullOrEmpty(sGameId) Then
            MsgBox("Select a game or enter a Game ID.", MsgBoxStyle.Information, "Settings")
            Exit Sub
        End If

        ApplyApiFields()
        Settings.UseProduction = rbtnProd.Checked
        Settings.Username = txtUsername.Text.Trim
        Settings.Password = txtPassword.Text
        ' The token is read from API at save time, so a login performed in this dialog is
        ' persisted.
        Settings.AuthToken = API.AuthToken
        Settings.LeagueCode = CurrentLeagueCode()
        Settings.LeagueName = CurrentLeagueName()
        ' This must run before GameId is overwritten, because FindGameDescription compares against
        ' the previously saved GameId.
        Settings.GameDescription = FindGameDescription(sGameId)
        Settings.GameId = sGameId
        Settings.PollIntervalSeconds = CInt(nudPollInterval.Value)
        Settings.ExportFolder = txtExportFolder.Text.Trim

        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        ' Settings is not written here, but API may already hold credentials or an environment
        ' changed by the buttons.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
