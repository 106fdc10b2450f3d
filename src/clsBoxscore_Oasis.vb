Imports Newtonsoft.Json

''' <summary>
''' Holds only nested types that mirror one box score answer. JsonConvert.DeserializeObject(Of
''' clsBoxscore_Oasis.Root) fills them by matching JSON keys to property names, and it drops keys
''' that have no matching property without raising an error.
''' </summary>
Public Class clsBoxscore_Oasis


#Region "CLASSES"
    ''' <summary>
    ''' Top level of an answer. A successful answer carries meta and data. An error answer carries
    ''' meta, error and description but no data, so data stays Nothing; frmMain then logs "No
    ''' BoxScore data: meta.code=404 Not Found - Unknown game 77" from the other three fields and
    ''' does not export.
    ''' </summary>
    Public Class Root
        ''' <summary>
        ''' meta.code is the answer's status as a number, 200 for the sample. Two answers that
        ''' differ only in meta.time and meta.request count as the same data, so frmMain does not
        ''' export the second one again.
        ''' </summary>
        Public Property meta As clsOasisMeta
        ''' <summary>
        ''' Nothing when the answer has no "data" key. An answer with only meta is rejected even
        ''' when its code is 200, and so is "data":{}, where gameId and both teams stay Nothing.
        ''' </summary>
        Public Property data As BoxScore
        ''' <summary>
        ''' Maps the JSON key "error" onto errorText.
        ''' </summary>
        <JsonProperty("error")>
        Public Property errorText As String
        ''' <summary>
        ''' Free text paired with errorText, for example "Unknown game 77", which follows it in the
        ''' log line.
        ''' </summary>
        Public Property description As String
    End Class

    ''' <summary>
    ''' One game's box score; the home team is exported under /Export_Oasis_xml/homeTeam.
    ''' </summary>
    Public Class BoxScore
        ''' <summary>
        ''' Kept as text, so "77" stays "77", and a JSON number here is read as its text too.
        ''' </summary>
        Public Property gameId As String
        Public Property homeTeam As Team_BoxScore
        Public Property awayTeam As Team_BoxScore
    End Class

    ''' <summary>
    ''' Both sides of the game use the same shape.
    ''' </summary>
    Public Class Team_BoxScore
        Public Property teamId As String
        Public Property teamName As String
        Public Property teamCity As String
        ''' <summary>
        ''' Exported under the element name teamTriCode; the sample's home team gives "HAR".
        ''' </summary>
        Public Property teamTricode As String
        ''' <summary>
        ''' Team totals for the game, kept apart from each player's own statistics.
        ''' </summary>
        Public Property statistics As TeamStats_Game
        ''' <summary>
        ''' Kept in feed order, so players(0) is the first player the feed lists for that team. The
        ''' sample has two home players and one away player, and each one becomes one Player element
        ''' in the export.
        ''' </summary>
        Public Property players As List(Of Player_BoxScore)
    End Class

    ''' <summary>
    ''' One player's identity, game flags and statistics. The export looks players up by the text of
    ''' their playerName child.
    ''' </summary>
    Public Class Player_BoxScore
        Public Property personId As String
        Public Property name As String
        Public Property nameI As String
        Public Property firstName As String
        Public Property familyName As String
        Public Property jerseyNum As String
        Public Property position As String
        Public Property rosterPosition As String
        Public Property status As String
        ''' <summary>
        ''' Nullable so flags absent from the feed stay Nothing; BoolTo01 exports them as "0".
        ''' </summary>
        Public Property starter As Boolean?
        Public Property played As Boolean?
        ''' <summary>
        ''' Nothing for the sample's second home player, who still exports onCourt "0". When Force
        ''' onCourt is checked, every player exports "1" both in the onCourt attribute and in the
        ''' playerOnCourt element, whatever this holds.
        ''' </summary>
        Public Property oncourt As Boolean?
        Public Property order As String
        Public Property notPlayingReason As String
        Public Property notPlayingDescription As String
        ''' <summary>
        ''' Per-player statistics, all held as text like the team totals.
        ''' </summary>
        Public Property statistics As PlayerStats_Game
    End Class

    ''' <summary>
    ''' Every statistic is kept as the text the feed sent; frmMain trims, rounds or parses it.
    ''' </summary>
    Public Class TeamStats_Game
        Public Property assists As String
        Public Property assistsTurnoverRatio As String
        Public Property benchPoints As String
        Public Property biggestLead As String
        Public Property biggestLeadScore As String
        Public Property biggestScoringRun As String
        Public Property biggestScoringRunScore As String
        Public Property blocks As String
        Public Property blocksReceived As String
        Public Property defensivePointsPerPossession As String
        Public Property defensiveRating As String
        Public Property efficiency As String
        Public Property fastBreakPointsAttempted As String
        Public Property fastBreakPointsMade As String
        Public Property fastBreakPointsPercentage As String
        Public Property fieldGoalsAttempted As String
        Public Property fieldGoalsEffectiveAdjusted As String
        Public Property fieldGoalsMade As String
        Public Property fieldGoalsPercentage As String
        Public Property foulsOffensive As String
        Public Property foulsDrawn As String
        Public Property foulsPersonal As String
        Public Property foulsTeam As String
        Public Property foulsTeamTechnical As String
        Public Property foulsTechnical As String
        Public Property freeThrowsAttempted As String
        Public Property freeThrowsMade As String
        Public Property freeThrowsPercentage As String
        Public Property leadChanges As String
        ''' <summary>
        ''' Exported as whole minutes plus an m:ss form: "240" and "240:00" for the sample's home
        ''' team.
        ''' </summary>
        Public Property minutes As String
        Public Property offensivePointsPerPossession As String
        Public Property offensiveRating As String
        Public Property pace As String
        ''' <summary>
        ''' "88" for the sample's home team; since it stays text, no rounding happens when it is
        ''' read.
        ''' </summary>
        Public Property points As String
        Public Property pointsAgainst As String
        Public Property pointsFastBreak As String
        Public Property pointsFromTurnovers As String
        Public Property pointsInThePaint As String
        Public Property pointsInThePaintAttempted As String
        Public Property pointsInThePaintMade As String
        Public Property pointsInThePaintPercentage As String
        Public Property pointsSecondChance As String
        Public Property possessions As String
        Public Property possessionsOpponent As String
        Public Property reboundsDefensive As String
        Public Property reboundsOffensive As String
        Public Property reboundsPersonal As String
        Public Property reboundsTeam As String
        Public Property reboundsTeamDefensive As String
        Public Property reboundsTeamOffensive As String
        Public Property reboundsTotal As String
        Public Property secondChancePointsAttempted As String
        Public Property secondChancePointsMade As String
        Public Property secondChancePointsPercentage As String
        Public Property steals As String
        Public Property teamFieldGoalAttempts As String
        Public Property threePointersAttempted As String
        Public Property threePointersMade As String
        Public Property threePointersPercentage As String
        Public Property timeLeading As String
        Public Property timesTied As String
        Public Property transitionDefence As String
        Public Property transitionOffence As String
        Public Property trueShootingAttempts As String
        Public Property trueShootingPercentage As String
        Public Property turnovers As String
        Public Property turnoversTeam As String
        Public Property turnoversTotal As String
        Public Property twoPointersAttempted As String
        Public Property twoPointersMade As String
        Public Property twoPointersPercentage As String
    End Class

    ''' <summary>
    ''' Follows the same text-only rule as TeamStats_Game. frmMain reads these point-decimal values
    ''' the same way under a comma-decimal culture such as de-DE, so "45.4545" still exports as
    ''' "45.45".
    ''' </summary>
    Public Class PlayerStats_Game
        Public Property assists As String
        Public Property blocks As String
        Public Property blocksReceived As String
        Public Property fieldGoalsAttempted As String
        Public Property fieldGoalsMade As String
        ''' <summary>
        ''' Example: "45.4545" in the feed becomes "45.45" in playerStats_FGP, cut to two decimals.
        ''' </summary>
        Public Property fieldGoalsPercentage As String
        Public Property foulsDrawn As String
        Public Property foulsPersonal As String
        Public Property freeThrowsAttempted As String
        Public Property freeThrowsMade As String
        Public Property freeThrowsPercentage As String
        ''' <summary>
        ''' An ISO 8601 duration such as "PT34M12.90S". The export keeps it unchanged as
        ''' playerStats_MinutesRaw and derives "34" and "34:12" from it, so the 0.90 s is dropped
        ''' rather than rounded up to 13.
        ''' </summary>
        Public Property minutes As String
        ''' <summary>
        ''' "8" for Alex Carter, exported unchanged as playerStats_plusMinusPoints.
        ''' </summary>
        Public Property plusMinusPoints As String
        ''' <summary>
        ''' A change here alone is enough for frmMain to export again: replacing 21 with 23 gives
        ''' playerStats_Points "23".
        ''' </summary>
        Public Property points As String
        Public Property reboundsDefensive As String
        Public Property reboundsOffensive As String
        Public Property reboundsTotal As String
        Public Property steals As String
        Public Property threePointersAttempted As String
        Public Property threePointersMade As String
        Public Property threePointersPercentage As String
        Public Property turnovers As String
        Public Property assistsTurnoverRatio As String
        Public Property defensiveRating As String
        Public Property efficiency As String
        Public Property efficiencyGameScore As String
        Public Property fastBreakPointsAttempted As String
        Public Property fastBreakPointsMade As String
        Public Property fastBreakPointsPercentage As String
        Public Property fieldGoalsEffectivePercentage As String
        Public Property foulsOffensive As String
        Public Property foulsTechnical As String
        ''' <summary>
        ''' Kept with its sign: Alex Carter's value exports as "-2" in playerStats_minus.
        ''' </summary>
        Public Property minus As String
        Public Property plus As String
        Public Property offensiveRating As String
        Public Property pointsFastBreak As String
        Public Property pointsFromTurnovers As String
        Public Property pointsInThePaint As String
        Public Property pointsInThePaintAttempted As String
        Public Property pointsInThePaintMade As String
        Public Property pointsInThePaintPercentage As String
        Public Property pointsSecondChance As String
        Public Property reboundsDefensivePercentage As String
        Public Property reboundsOffensivePercentage As String
        Public Property reboundsPercentage As String
        Public Property secondChancePointsAttempted As String
        Public Property secondChancePointsMade As String
        Public Property secondChancePointsPercentage As String
        Public Property stealsPercentage As String
        Public Property trueShootingAttempts As String
        Public Property trueShootingPercentage As String
        Public Property turnoversPercentage As String
        Public Property twoPointersAttempted As String
        Public Property twoPointersMade As String
        Public Property twoPointersPercentage As String
    End Class

#End Region


End Class
