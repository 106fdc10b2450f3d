' Defines the classes Newtonsoft.Json fills from a leagues response: a root with shared metadata,
' a list of leagues, a description, and error text read from the JSON "error" key.
Imports Newtonsoft.Json

Public Class clsLeagues_Oasis
    Public Class Root
        Public Property meta As clsOasisMeta
        Public Property data As List(Of League)
        <JsonProperty("error")> Public Property errorText As String
        Public Property description As String

    End Class

    Public Class League
        Public Property leagueCode As String
        Public Property leagueName As String
        Public Property leagueAbbrev As String

        ''' <summary>
        ''' Builds "code - name" and adds " (abbrev)" only when an abbreviation exists, so code A
        ''' and name B with no abbreviation give "A - B".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim sRet As String = Me.leagueCode & " - " & Me.leagueName
            If Not String.IsNullOrEmpty(Me.leagueAbbrev) Then sRet &= " (" & Me.leagueAbbrev & ")"
            Return sRet
        End Function
    End Class
End Class
