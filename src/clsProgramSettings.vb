''' <summary>
''' Serializable holder for the program's settings: environment, credentials and last token, the
''' chosen league and game with their names, poll interval in seconds, and export folder.
''' </summary>
<Serializable()> Public Class clsProgramSettings

    Public Property UseProduction As Boolean = True
    Public Property Username As String = ""
    Public Property Password As String = ""
    Public Property AuthToken As String = ""

    Public Property LeagueCode As String = ""
    Public Property LeagueName As String = ""
    Public Property GameId As String = ""
    Public Property GameDescription As String = ""

    Public Property PollIntervalSeconds As Integer = 5
    Public Property ExportFolder As String = ""
End Class
