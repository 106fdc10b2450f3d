' Stand-in for the Oasis REST stats API (the real service cannot be reached here), for EldaNix's
' clsOasisAPI. It serves both base paths over HTTPS on port 443 with Mono's HttpListener; start.sh
' makes the certificate and maps the host names to this machine. Every answer is computed from the
' request and the JSON files in data/: accounts, leagues, games and one box score file per game.
Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Module Server

    Private ReadOnly BasePaths() As String = {"/statscapture/rest", "/nonprod/rest"}
    Private ReadOnly DataFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")
    Private ReadOnly Tokens As New Dictionary(Of String, Date)
    Private ReadOnly TokenLifetime As TimeSpan = TimeSpan.FromHours(1)
    ' Dates in the data files stay the text they are, so they are compared and sent as written.
    Private ReadOnly AsWritten As New JsonSerializerSettings With {.DateParseHandling = DateParseHandling.None}

    Sub Main(args As String())
        Dim sPrefix As String = If(args.Length > 0, args(0), "https://*:443/")
        Dim oListener As New HttpListener()
        oListener.Prefixes.Add(sPrefix)
        oListener.Start()
        Console.WriteLine("Oasis stand-in listening on " & sPrefix)
        Do
            Dim oContext As HttpListenerContext = oListener.GetContext()
            Try
                Handle(oContext)
            Catch ex As Exception
                Console.WriteLine("Error: " & ex.ToString())
                Try
                    Send(oContext, 500, ErrorBody(500, "Server Error", ex.Message, oContext))
                Catch
                End Try
            End Try
        Loop
    End Sub

    Private Sub Handle(ctx As HttpListenerContext)
        Dim sPath As String = ctx.Request.Url.AbsolutePath
        Dim sBase As String = BasePaths.FirstOrDefault(Function(b) sPath.StartsWith(b & "/", StringComparison.OrdinalIgnoreCase))
        If sBase Is Nothing Then
            Send(ctx, 404, ErrorBody(404, "Not Found", "Unknown base path", ctx))
            Return
        End If
        Dim sParts() As String = sPath.Substring(sBase.Length + 1).Split("/"c)
        Console.WriteLine(ctx.Request.HttpMethod & " " & ctx.Request.RawUrl)

        If ctx.Request.HttpMethod = "POST" AndAlso sParts.Length = 2 AndAlso sParts(0).ToLower() = "auth" AndAlso sParts(1).ToLower() = "login" Then
            Login(ctx)
            Return
        End If

        If Not Authorised(ctx) Then
            Send(ctx, 401, ErrorBody(401, "Unauthorized", "Missing, unknown or expired token", ctx))
            Return
        End If

        Dim sRoute As String = String.Join("/", sParts).ToLower()
        If ctx.Request.HttpMethod <> "GET" Then
            Send(ctx, 405, ErrorBody(405, "Method Not Allowed", ctx.Request.HttpMethod, ctx))
        ElseIf sRoute = "leagues" Then
            Dim aLeagues As JArray = ReadData("leagues.json")
            Send(ctx, 200, ListBody(aLeagues, ctx))
        ElseIf sParts.Length = 3 AndAlso sParts(0).ToLower() = "leagues" AndAlso sParts(2).ToLower() = "games" Then
            Games(ctx, sParts(1))
        ElseIf sParts.Length = 3 AndAlso sParts(0).ToLower() = "games" AndAlso (sParts(2).ToLower() = "boxscore" OrElse sParts(2).ToLower() = "rosters") Then
            GameData(ctx, sParts(1), sParts(2).ToLower() = "rosters")
        Else
            Send(ctx, 404, ErrorBody(404, "Not Found", "Unknown route " & sPath, ctx))
        End If
    End Sub

    Private Sub Login(ctx As HttpListenerContext)
        Dim oBody As JObject
        Try
            Using oReader As New StreamReader(ctx.Request.InputStream, Encoding.UTF8)
                oBody = JObject.Parse(oReader.ReadToEnd())
            End Using
        Catch ex As Exception
            Send(ctx, 400, ErrorBody(400, "Bad Request", "Body is not JSON", ctx))
            Return
        End Try
        Dim sUser As String = oBody.Value(Of String)("Username")
        Dim sPass As String = oBody.Value(Of String)("Password")
        Dim bKnown As Boolean = ReadData("accounts.json").Any(Function(a) a.Value(Of String)("Username") = sUser AndAlso a.Value(Of String)("Password") = sPass)
        If Not bKnown Then
            Send(ctx, 401, ErrorBody(401, "Unauthorized", "Wrong username or password", ctx))
            Return
        End If
        Dim dExpires As Date = Date.UtcNow.Add(TokenLifetime)
        Dim lExp As Long = CLng((dExpires - New Date(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds)
        Dim sToken As String = Base64Url("{""alg"":""none"",""typ"":""JWT""}") & "." &
                               Base64Url(New JObject From {{"sub", sUser}, {"exp", lExp}}.ToString(Formatting.None)) & "." &
                               Guid.NewGuid().ToString("N")
        SyncLock Tokens
            Tokens(sToken) = dExpires
        End SyncLock
        Send(ctx, 200, New JObject From {{"token", sToken}})
    End Sub

    Private Function Authorised(ctx As HttpListenerContext) As Boolean
        Dim sHeader As String = ctx.Request.Headers("Authorization")
        If sHeader Is Nothing OrElse Not sHeader.StartsWith("Bearer ") Then Return False
        Dim dExpires As Date
        SyncLock Tokens
            If Not Tokens.TryGetValue(sHeader.Substring(7).Trim(), dExpires) Then Return False
        End SyncLock
        Return dExpires > Date.UtcNow
    End Function

    Private Sub Games(ctx As HttpListenerContext, sLeagueCode As String)
        If Not ReadData("leagues.json").Any(Function(l) String.Equals(l.Value(Of String)("leagueCode"), sLeagueCode, StringComparison.OrdinalIgnoreCase)) Then
            Send(ctx, 200, ErrorBody(404, "Not Found", "Unknown league " & sLeagueCode, ctx))
            Return
        End If
        Dim sFrom As String = ctx.Request.QueryString("FromDate")
        Dim sTo As String = ctx.Request.QueryString("ToDate")
        Dim aGames As New JArray(ReadData("games.json").Where(
            Function(g)
                Dim sDay As String = Left(g.Value(Of String)("gameTimeLocal"), 10)
                Return String.Equals(g.Value(Of String)("leagueCode"), sLeagueCode, StringComparison.OrdinalIgnoreCase) AndAlso
                       (String.IsNullOrEmpty(sFrom) OrElse String.CompareOrdinal(sDay, sFrom) >= 0) AndAlso
                       (String.IsNullOrEmpty(sTo) OrElse String.CompareOrdinal(sDay, sTo) <= 0)
            End Function))
        Send(ctx, 200, ListBody(aGames, ctx))
    End Sub

    Private Sub GameData(ctx As HttpListenerContext, sGameId As String, bRosters As Boolean)
        Dim sFile As String = Path.Combine(DataFolder, "boxscores", Path.GetFileName(sGameId) & ".json")
        If sGameId.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 OrElse Not File.Exists(sFile) Then
            Send(ctx, 200, ErrorBody(404, "Not Found", "Unknown game " & sGameId, ctx))
            Return
        End If
        Dim oData As JObject = JsonConvert.DeserializeObject(Of JObject)(File.ReadAllText(sFile), AsWritten)
        If bRosters Then
            ' A roster is each team's players with who they are, not how they played.
            For Each sSide As String In {"homeTeam", "awayTeam"}
                Dim oTeam As JObject = CType(oData(sSide), JObject)
                oTeam.Remove("statistics")
                For Each oPlayer As JObject In oTeam("players")
                    For Each sKey As String In {"statistics", "starter", "played", "oncourt", "order", "status", "notPlayingReason", "notPlayingDescription"}
                        oPlayer.Remove(sKey)
                    Next
                Next
            Next
        End If
        Dim oBody As New JObject From {{"meta", Meta(200, "OK", ctx, 1, 1)}, {"data", oData}}
        Send(ctx, 200, oBody)
    End Sub

    Private Function ListBody(aItems As JArray, ctx As HttpListenerContext) As JObject
        Dim iLimit As Integer
        If Not Integer.TryParse(ctx.Request.QueryString("Limit"), iLimit) OrElse iLimit <= 0 Then iLimit = 100
        Dim aPage As New JArray(aItems.Take(iLimit))
        Return New JObject From {{"meta", Meta(200, "OK", ctx, aPage.Count, iLimit)}, {"data", aPage}}
    End Function

    Private Function ErrorBody(iCode As Integer, sError As String, sDescription As String, ctx As HttpListenerContext) As JObject
        Return New JObject From {{"meta", Meta(iCode, sError, ctx, 0, 0)}, {"error", sError}, {"description", sDescription}}
    End Function

    Private Function Meta(iCode As Integer, sStatus As String, ctx As HttpListenerContext, iCount As Integer, iLimit As Integer) As JObject
        Return New JObject From {{"version", 1}, {"code", iCode}, {"status", sStatus}, {"request", ctx.Request.RawUrl},
                                 {"time", Date.UtcNow.ToString("yyyy-MM-ddTHH:mm:ss.fffZ")}, {"count", iCount}, {"limit", iLimit}}
    End Function

    Private Function ReadData(sName As String) As JArray
        Return JsonConvert.DeserializeObject(Of JArray)(File.ReadAllText(Path.Combine(DataFolder, sName)), AsWritten)
    End Function

    Private Function Base64Url(sText As String) As String
        Return Convert.ToBase64String(Encoding.UTF8.GetBytes(sText)).TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
    End Function

    Private Sub Send(ctx As HttpListenerContext, iStatus As Integer, oBody As JObject)
        Dim aryBody() As Byte = Encoding.UTF8.GetBytes(oBody.ToString(Formatting.None))
        ctx.Response.StatusCode = iStatus
        ctx.Response.ContentType = "application/json"
        ctx.Response.ContentLength64 = aryBody.Length
        ctx.Response.OutputStream.Write(aryBody, 0, aryBody.Length)
        ctx.Response.OutputStream.Close()
    End Sub

End Module
