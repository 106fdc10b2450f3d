' Plain classes that Newtonsoft.Json fills from a schedule response. Root carries meta data, an
' error text and a description, plus a list of Game records. Each Game nests Team and Arena
' objects, and Game.DisplayText turns one record into a one-line summary.
Imports Newtonsoft.Json

Public Class clsSchedule_Oasis


#Region "CLASSES"
    Public Class Root
        Public Property meta As clsOasisMeta
        Public Property data As List(Of Game)
        ''' <summary>
        ''' Maps the JSON key "error" onto errorText; without the attribute Newtonsoft would match
        ''' only a property named error.
        ''' </summary>
        <JsonProperty("error")>
        Public Property errorText As String
        Public Property description As String
    End Class

    Public Class Game
        Public Property gameId As String
        Public Property leagueCode As String
        Public Property leagueName As String
        Public Property seasonId As String
        Public Property seasonName As String
        Public Property seasonType As String
        Public Property gameStatus As String
        Public Property winner As String
        Public Property gameTimeLocal As String
        Public Property gameTimeUTC As String
        Public Property gameTimeHome As String
        Public Property gameTimeAway As String
        Public Property gameEt As String
        Public Property timeActual As String
        Public Property timeEndActual As String
        Public Property lastGameDataUpdate As String
        ''' <summary>
        ''' The nullable types let a JSON null or a missing field stay Nothing, so it is never read
        ''' as 0 or False.
        ''' </summary>
        Public Property needsReprocessing As Boolean?
        Public Property attendance As Integer?
        Public Property duration As Integer?
        Public Property homeId As Long?
        Public Property homeScore As Integer?
        Public Property homeTeam As Team
        Public Property awayId As Long?
        Public Property awayScore As Integer?
        Public Property awayTeam As Team
        Public Property arena As Arena
        Public Property targetScoreEnding As Boolean?
        Public Property targetScorePeriod As Integer?

        ''' <summary>
        ''' Missing teams show as "?". A Nothing city or name adds nothing to the concatenation, and
        ''' Trim then drops the spare space. The result has the form "[id] (time) Away @ Home
        ''' [status]", with two spaces before the status.
        ''' </summary>
        Public Function DisplayText() As String
            Dim homeName As String = "?"
            Dim awayName As String = "?"
            Dim gt As String = ""
            If homeTeam IsNot Nothing Then homeName = (homeTeam.teamCity & " " & homeTeam.teamName).Trim()
            If awayTeam IsNot Nothing Then awayName = (awayTeam.teamCity & " " & awayTeam.teamName).Trim()
            ' The length check sits on the same single-line If, so it runs only for a non-empty
            ' time. Replace changes every "T" to a space, so a "yyyy-MM-ddTHH:mm:ss" value is cut
            ' to its first 16 characters, "yyyy-MM-dd HH:mm".
            If Not String.IsNullOrEmpty(gameTimeLocal) Then gt = gameTimeLocal.Replace("T", " ") : If gt.Length > 16 Then gt = gt.Substring(0, 16)
            Return "[" & gameId & "] (" & gt & ") " & awayName & " @ " & homeName & "  [" & gameStatus & "]"
        End Function
    End Class

    Public Class Team
        Public Property teamName As String
        Public Property teamCity As String
        Public Property teamTricode As String
        Public Property division As String
        Public Property conference As String
        Public Property timeZone As String
    End Class

    Public Class Arena
        Public Property arenaId As Long?
        Public Property arenaName As String
        Public Property arenaCode As String
        Public Property city As String
        Public Property state As String
        Public Property country As String
        Public Property timezone As String
        Public Property leagueCode As String
    End Class

#End Region


End Class
