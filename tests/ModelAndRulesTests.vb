Imports System.Text
Imports Newtonsoft.Json

''' <summary>The BoxScore model and the rules of the league, game and token classes.</summary>
Public Class ModelAndRulesTests

    ''' <summary>
    ''' Builds a dotted three-part token whose middle part is the payload in base64url: '=' padding
    ''' is dropped and '+' and '/' become '-' and '_'.
    ''' </summary>
    Private Shared Function Token(sPayload As String) As String
        Return "h." & Convert.ToBase64String(Encoding.UTF8.GetBytes(sPayload)).TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c) & ".s"
    End Function

    ''' <summary>
    ''' Unix seconds of a UTC time; for example, 1970-01-02 00:00 UTC gives "86400".
    ''' </summary>
    Private Shared Function Exp(dAt As Date) As String
        Return CLng((dAt - New Date(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds).ToString()
    End Function

    <Fact>
    Public Sub BoxScoreModel_ReadsTeamsPlayersStatsAndFlags()
        Dim oRoot As clsBoxscore_Oasis.Root = JsonConvert.DeserializeObject(Of clsBoxscore_Oasis.Root)(
            File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BoxScore.json")))
        Assert.Equal(200, oRoot.meta.code)
        Assert.Equal("77", oRoot.data.gameId)
        Assert.Equal("Gulls", oRoot.data.homeTeam.teamName)
        Assert.Equal("88", oRoot.data.homeTeam.statistics.points)
        Dim oAlex As clsBoxscore_Oasis.Player_BoxScore = oRoot.data.homeTeam.players(0)
        Assert.Equal("PT34M12.90S", oAlex.statistics.minutes)
        Assert.Equal("45.4545", oAlex.statistics.fieldGoalsPercentage)
        Assert.Equal({True, True, False}, {oAlex.starter.Value, oAlex.played.Value, oAlex.oncourt.Value})
        ' The second home player has no oncourt key, so the Boolean? stays Nothing.
        Assert.Null(oRoot.data.homeTeam.players(1).oncourt)
        Assert.Equal("Chris Young", oRoot.data.awayTeam.players.Single().name)

        ' An error answer maps "error" onto errorText and leaves data Nothing.
        Dim oError As clsBoxscore_Oasis.Root = JsonConvert.DeserializeObject(Of clsBoxscore_Oasis.Root)("{""error"":""Not Found"",""description"":""d""}")
        Assert.Equal("Not Found", oError.errorText)
    End Sub

    <Fact>
    Public Sub League_ToStringLeavesOffAMissingAbbreviation()
        ' Shows code, name and the abbreviation in parentheses; an empty abbreviation drops the
        ' parentheses and the space before them.
        Assert.Equal("L1 - First League (FL)", New clsLeagues_Oasis.League With {.leagueCode = "L1", .leagueName = "First League", .leagueAbbrev = "FL"}.ToString())
        Assert.Equal("L1 - First League", New clsLeagues_Oasis.League With {.leagueCode = "L1", .leagueName = "First League", .leagueAbbrev = ""}.ToString())
    End Sub

    <Fact>
    Public Sub Game_DisplayTextShowsQuestionMarksForMissingTeams()
        Dim oGame As New clsSchedule_Oasis.Game With {.gameId = "5", .gameStatus = "Live", .gameTimeLocal = "2024-01-05T19:30:00",
            .homeTeam = New clsSchedule_Oasis.Team With {.teamName = "Gulls"}}
        ' "2024-01-05T19:30:00" shows as "2024-01-05 19:30" and a missing away team as "?", with
        ' two spaces before the status.
        Assert.Equal("[5] (2024-01-05 19:30) ? @ Gulls  [Live]", oGame.DisplayText())
        ' An empty game gives an empty id and time, "?" for both teams and an empty status.
        Assert.Equal("[] () ? @ ?  []", New clsSchedule_Oasis.Game().DisplayText())
    End Sub

    <Fact>
    Public Sub TokenExpiry_ReadsExpFromThePayloadElseNothing()
        ' exp 86400 seconds after the epoch is 1970-01-02 UTC.
        Assert.Equal(New Date(1970, 1, 2, 0, 0, 0, DateTimeKind.Utc), clsOasisAPI.GetTokenExpiryUtc(Token("{""sub"":""a"",""exp"":86400}")).Value)
        ' Gives Nothing for an empty token, a token without dots, exp written as a string, no exp
        ' at all, and a payload that is not base64url.
        For Each sToken As String In {"", "nodots", Token("{""exp"":""86400""}"), Token("{""sub"":""a""}"), "h.!!!.s"}
            Assert.Null(clsOasisAPI.GetTokenExpiryUtc(sToken))
        Next
    End Sub

    <Fact>
    Public Sub TokenExpiredOrMissing_RenewsFiveMinutesEarly()
        Dim oAPI As New clsOasisAPI()
        ' With no token it counts as expired or missing.
        Assert.True(oAPI.TokenExpiredOrMissing())
        Assert.Equal("No token", oAPI.TokenStatusText())
        oAPI.AuthToken = Token("{""exp"":" & Exp(Date.UtcNow.AddMinutes(4)) & "}")
        ' Four minutes left already counts as expired, since renewal starts five minutes before
        ' exp, yet the status still reads "Token OK".
        Assert.True(oAPI.TokenExpiredOrMissing())
        Assert.StartsWith("Token OK", oAPI.TokenStatusText())
        oAPI.AuthToken = Token("{""exp"":" & Exp(Date.UtcNow.AddMinutes(6)) & "}")
        ' Six minutes left is outside the five-minute margin.
        Assert.False(oAPI.TokenExpiredOrMissing())
        oAPI.AuthToken = Token("{""exp"":" & Exp(Date.UtcNow.AddMinutes(-1)) & "}")
        Assert.StartsWith("Token EXPIRED", oAPI.TokenStatusText())
        oAPI.AuthToken = Token("{""sub"":""a""}")
        ' A token without exp is kept as not expired.
        Assert.False(oAPI.TokenExpiredOrMissing())
        Assert.Equal("Token present (expiry unknown)", oAPI.TokenStatusText())
    End Sub

End Class
