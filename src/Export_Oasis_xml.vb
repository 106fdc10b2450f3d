''' <summary>
''' Holds one game's box-score data as plain strings so that it can be written out as XML: a game id
''' plus a home and an away Team, each with one TeamStats block and a list of Player records.
''' Nothing here computes, parses or checks a value; the code that fills these objects decides every
''' number's text, and a serializer writes that text unchanged. With XmlSerializer, each public
''' field and property becomes a child element named exactly as declared, except the two members
''' marked XmlAttribute, and a string left as Nothing is simply left out of the output.
''' </summary>
<Serializable()>
Public Class Export_Oasis_xml
    ''' <summary>
    ''' Kept as text, so an id with leading zeros or letters keeps its exact form in the export.
    ''' </summary>
    Public gameId As String
    ''' <summary>
    ''' Both teams are created with the game object, so code filling them can set properties
    ''' straight away without a null check; the home team is written before the away team because of
    ''' declaration order.
    ''' </summary>
    Public homeTeam As New Team
    Public awayTeam As New Team

    ''' <summary>
    ''' Groups a team's identity strings with its statistics and roster; it is nested, so outside
    ''' code refers to it as Export_Oasis_xml.Team.
    ''' </summary>
    <Serializable()>
    Public Class Team
        Public Property teamId As String
        Public Property teamName As String
        Public Property teamCity As String
        Public Property teamTriCode As String
        ''' <summary>
        ''' Created eagerly, so even a team with no figures set still produces an empty Statistics
        ''' element rather than none.
        ''' </summary>
        Public Property Statistics As New TeamStats
        ''' <summary>
        ''' Serialized as a Players element holding one Player element per entry, in list order; an
        ''' empty list gives an empty Players element.
        ''' </summary>
        Public Property Players As New List(Of Player)

    End Class

    ''' <summary>
    ''' Every figure is a string, so totals, percentages and ratios appear exactly as the filling
    ''' code formatted them, and any property left unset is omitted from the team's Statistics
    ''' element.
    ''' </summary>
    <Serializable()>
    Public Class TeamStats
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
        Public Property minutes As String
        ''' <summary>
        ''' Independent of minutes; nothing here keeps the raw and formatted values in step, so code
        ''' that sets one should set the other.
        ''' </summary>
        Public Property minutesFormatted As String
        Public Property offensivePointsPerPossession As String
        Public Property offensiveRating As String
        Public Property pace As String

        ''' <summary>
        ''' points and pointsAgainst are separate values; the class does not compare them with the
        ''' other team's points.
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
    ''' One roster entry; its identity fields and every statistic sit side by side on the same
    ''' object instead of in a nested stats object.
    ''' </summary>
    <Serializable()>
    Public Class Player
        ''' <summary>
        ''' Written as an attribute of the Player element, not as a child element, so a reader can
        ''' pick out a player by id without reading its children.
        ''' </summary>
        <System.Xml.Serialization.XmlAttribute()>
        Public Property playerId As String
        Public Property playerName As String
        Public Property playerNameI As String
        Public Property playerFirstname As String
        Public Property playerLastname As String
        Public Property playerJersey As String
        Public Property playerPosition As String
        Public Property playerRosterPosition As String
        Public Property playerStatus As String
        Public Property playerStarter As String
        Public Property playerPlayed As String
        ''' <summary>
        ''' Written as a child element; the onCourt attribute below is a separate property, and the
        ''' code does not copy either value into the other.
        ''' </summary>
        Public Property playerOnCourt As String
        Public Property playerOrder As String
        Public Property playerNotPlayingReason As String
        Public Property playerNotPlayingDescription As String
        ''' <summary>
        ''' Written as an attribute on the Player element next to playerId.
        ''' </summary>
        <System.Xml.Serialization.XmlAttribute()>
        Public Property onCourt As String

        ''' <summary>
        ''' The playerStats_ prefix becomes part of each element name, so these statistics appear
        ''' directly under Player with names such as playerStats_Points.
        ''' </summary>
        Public Property playerStats_Points As String
        Public Property playerStats_FoulsDrawn As String
        Public Property playerStats_FoulsPersonal As String
        Public Property playerStats_FGA As String
        Public Property playerStats_FGM As String
        Public Property playerStats_FGP As String
        Public Property playerStats_ASST As String
        Public Property playerStats_Blocks As String
        Public Property playerStats_BlocksRecvd As String
        Public Property playerStats_FTA As String
        Public Property playerStats_FTM As String
        Public Property playerStats_FTP As String
        Public Property playerStats_Minutes As String
        Public Property playerStats_plusMinusPoints As String
        Public Property playerStats_ReboundDef As String
        Public Property playerStats_ReboundOff As String
        Public Property playerStats_ReboundTotal As String
        Public Property playerStats_Steals As String
        Public Property playerStats_TPA As String
        Public Property playerStats_TPM As String
        Public Property playerStats_TPP As String
        Public Property playerStats_TurnOvers As String

        ''' <summary>
        ''' These follow the abbreviated set above and use the longer names that match TeamStats;
        ''' they are still plain strings with no link to the team totals.
        ''' </summary>
        Public Property playerStats_MinutesFormatted As String
        Public Property playerStats_MinutesRaw As String
        Public Property playerStats_assistsTurnoverRatio As String
        Public Property playerStats_defensiveRating As String
        Public Property playerStats_efficiency As String
        Public Property playerStats_efficiencyGameScore As String
        Public Property playerStats_fastBreakPointsAttempted As String
        Public Property playerStats_fastBreakPointsMade As String
        Public Property playerStats_fastBreakPointsPercentage As String
        Public Property playerStats_fieldGoalsEffectivePercentage As String
        Public Property playerStats_foulsOffensive As String
        Public Property playerStats_foulsTechnical As String
        ''' <summary>
        ''' plus and minus are kept separately from playerStats_plusMinusPoints, and the class does
        ''' not work out one from the others.
        ''' </summary>
        Public Property playerStats_minus As String
        Public Property playerStats_plus As String
        Public Property playerStats_offensiveRating As String
        Public Property playerStats_pointsFastBreak As String
        Public Property playerStats_pointsFromTurnovers As String
        Public Property playerStats_pointsInThePaint As String
        Public Property playerStats_pointsInThePaintAttempted As String
        Public Property playerStats_pointsInThePaintMade As String
        Public Property playerStats_pointsInThePaintPercentage As String
        Public Property playerStats_pointsSecondChance As String
        Public Property playerStats_reboundsDefensivePercentage As String
        Public Property playerStats_reboundsOffensivePercentage As String
        Public Property playerStats_reboundsPercentage As String
        Public Property playerStats_secondChancePointsAttempted As String
        Public Property playerStats_secondChancePointsMade As String
        Public Property playerStats_secondChancePointsPercentage As String
        Public Property playerStats_stealsPercentage As String
        Public Property playerStats_trueShootingAttempts As String
        Public Property playerStats_trueShootingPercentage As String
        Public Property playerStats_turnoversPercentage As String
        Public Property playerStats_twoPointersAttempted As String
        Public Property playerStats_twoPointersMade As String
        ''' <summary>
        ''' Ends the two-pointer attempted, made and percentage trio; as with the other trios, the
        ''' percentage is not derived from the made and attempted strings.
        ''' </summary>
        Public Property playerStats_twoPointersPercentage As String
    End Class
End Class
