' Client for a REST stats service that picks a production or non-production base address, logs in
' with a username and password to get a bearer token, and sends GET requests that carry it. Each
' public Get method builds a route and calls GetJSON. GetJSON logs in first when the token is
' missing or near expiry, sends the request through DoRequest, and on a 401 logs in once more and
' retries. DoRequest records LastHttpStatus and LastError, which callers read after a False
' result, and LogMessage reports the login steps. Token expiry comes from the exp claim in the
' token's second dot-separated segment.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class clsOasisAPI

    Public Const PROD_BASE_URL As String = "https://api.statsfeed.example/statscapture/rest"
    Public Const NONPROD_BASE_URL As String = "https://api-dev.statsfeed.example/nonprod/rest"

    '========================================================
    ' Declarations
    '========================================================

    Public Property UseProduction As Boolean = True
    Public Property Username As String = ""
    Public Property Password As String = ""
    Public Property AuthToken As String = ""

    Public Property LastError As String = ""
    Public Property LastHttpStatus As Integer = 0

    ''' <summary>
    ''' The same value in milliseconds sets both the response timeout and the read/write timeout of
    ''' each request.
    ''' </summary>
    Public Property RequestTimeoutMs As Integer = 30000

    '========================================================
    ' Events
    '========================================================

    Public Event LogMessage(ByVal sMSG As String, ByVal bError As Boolean)

    ''' <summary>
    ''' Read on every request, so changing UseProduction after login sends later calls to the other
    ''' host with the token already held.
    ''' </summary>
    Public ReadOnly Property BaseUrl As String
        Get
            If Me.UseProduction Then
                Return PROD_BASE_URL
            Else
                Return NONPROD_BASE_URL
            End If
        End Get
    End Property

    Public ReadOnly Property EnvironmentName As String
        Get
            If Me.UseProduction Then
                Return "PROD"
            Else
                Return "NON-PROD"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Treats the token as a JWT. It takes the second dot-separated segment, turns base64url into
    ''' standard base64, pads it, decodes it as UTF-8, and regex-matches the numeric exp claim. It
    ''' returns Nothing for an empty token, fewer than two segments, bad base64 or no exp.
    ''' </summary>
    Public Shared Function GetTokenExpiryUtc(ByVal sToken As String) As Date?
        If String.IsNullOrEmpty(sToken) Then Return Nothing

        Try
            Dim sParts() As String = sToken.Split(New Char() {"."c})
            If sParts.Length < 2 Then Return Nothing

            Dim sPayload As String = sParts(1).Replace("-"c, "+"c).Replace("_"c, "/"c)
            ' Base64 needs a length that is a multiple of four, so a 22-character segment gets two
            ' '=' and a 24-character one gets none.
            Do While sPayload.Length Mod 4 <> 0
                sPayload &= "="
            Loop

            Dim sDecoded As String = Encoding.UTF8.GetString(Convert.FromBase64String(sPayload))

            Dim oMatch As Match = Regex.Match(sDecoded, """exp""\s*:\s*(\d+)")
            If oMatch.Success Then
                ' exp is seconds since the Unix epoch in UTC, so a value of 3600 gives one hour
                ' after the epoch.
                Return New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddSeconds(CDbl(oMatch.Groups(1).Value))
            End If

        Catch ex As Exception
            'Ignore decode failures
        End Try

        Return Nothing
    End Function

    Public Function TokenExpiryUtc() As Date?
        Return GetTokenExpiryUtc(Me.AuthToken)
    End Function

    ''' <summary>
    ''' An unreadable expiry counts as valid, and GetJSON's 401 retry is left to catch a stale
    ''' token.
    ''' </summary>
    Public Function TokenExpiredOrMissing() As Boolean
        If String.IsNullOrEmpty(Me.AuthToken) Then Return True

        Dim oExp As Date? = Me.TokenExpiryUtc()

        '***** If we cannot read the expiry, do not call it expired *****
        If oExp Is Nothing Then Return False

        ' The five-minute margin renews early: an expiry 4 minutes away gives True, and one 6
        ' minutes away gives False.
        Return (oExp.Value <= Date.UtcNow.AddMinutes(5))
    End Function

    ''' <summary>
    ''' Compares against the exact current time without the five-minute margin, so a token inside
    ''' that margin shows OK here while TokenExpiredOrMissing already returns True.
    ''' </summary>
    Public Function TokenStatusText() As String
        If String.IsNullOrEmpty(Me.AuthToken) Then Return "No token"

        Dim oExp As Date? = Me.TokenExpiryUtc()

        '***** We have a token but no expiry value *****
        If oExp Is Nothing Then Return "Token present (expiry unknown)"

        If oExp.Value <= Date.UtcNow Then
            Return "Token EXPIRED " & oExp.Value.ToLocalTime().ToString("yyyy-MM-dd HH:mm")
        Else
            Return "Token OK, expires " & oExp.Value.ToLocalTime().ToString("yyyy-MM-dd HH:mm")
        End If
    End Function

    Private Sub SetupTLS()
        ' Sets the process-wide protocol to TLS 1.2 before every request, which affects all web
        ' requests in the application.
        System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
    End Sub

    '========================================================
    ' Central HTTP helper
    '========================================================

    Private Function DoRequest(ByVal sMethod As String, ByVal sURL As String, ByVal sBody As String, ByVal bUseToken As Boolean, ByRef iStatus As Integer, ByRef sResponse As String) As Boolean
        ' Outputs are reset first, so a failure before any response leaves status 0, which GetJSON
        ' never treats as a 401.
        iStatus = 0
        sResponse = ""

        Try
            Me.SetupTLS()

            Dim oReq As HttpWebRequest = DirectCast(WebRequest.Create(sURL), HttpWebRequest)
            oReq.Method = sMethod
            oReq.Accept = "*/*"
            oReq.Timeout = Me.RequestTimeoutMs
            oReq.ReadWriteTimeout = Me.RequestTimeoutMs

            ' Login passes False here, so the token is only attached to data requests.
            If bUseToken AndAlso Not String.IsNullOrEmpty(Me.AuthToken) Then
                oReq.Headers.Add("Authorization", "Bearer " & Me.AuthToken)
            End If

            ' Nothing means no body, as in a GET; an empty string still sends a JSON content type
            ' with length zero.
            If Not sBody Is Nothing Then
                Dim aryBody() As Byte = Encoding.UTF8.GetBytes(sBody)
                oReq.ContentType = "application/json"
                oReq.ContentLength = aryBody.Length
                Using oStream As Stream = oReq.GetRequestStream()
                    oStream.Write(aryBody, 0, aryBody.Length)
                End Using
            End If

            Dim oResp As HttpWebResponse = Nothing
            Try
                oResp = DirectCast(oReq.GetResponse(), HttpWebResponse)

            Catch exWeb As WebException
                ' A WebException that carries a response is a non-2xx reply, and using it keeps
                ' the status and body so Login and GetJSON can react to a 401. A connection or
                ' timeout failure has no response and leaves status 0.
                If Not exWeb.Response Is Nothing Then
                    'Still want the body and status on non-2xx *****
                    oResp = DirectCast(exWeb.Response, HttpWebResponse)
                Else
                    Me.LastError = exWeb.Message
                    Return False
                End If
            End Try

            iStatus = CInt(oResp.StatusCode)
            Me.LastHttpStatus = iStatus

            Using oReader As New StreamReader(oResp.GetResponseStream())
                sResponse = oReader.ReadToEnd()
            End Using

            ' The description is read before Close so it can go into LastError.
            Dim sStatusDesc As String = oResp.StatusDescription
            oResp.Close()

            ' Only 2xx counts as success; for other statuses the body is still returned in
            ' sResponse.
            If iStatus >= 200 AndAlso iStatus < 300 Then
                Return True
            End If

            Me.LastError = "HTTP " & iStatus.ToString() & " " & sStatusDesc
            Return False

        Catch ex As Exception
            If Not ex.Message Is Nothing Then
                Me.LastError = ex.Message
            Else
                Me.LastError = "Unknown request error"
            End If
            Return False
        End Try
    End Function

    '========================================================
    ' Public methods
    '========================================================

    Public Function Login() As Boolean
        ' Cleared first, so a failed login leaves no token and the next GetJSON tries to log in
        ' again.
        Me.AuthToken = ""

        If String.IsNullOrEmpty(Me.Username) OrElse String.IsNullOrEmpty(Me.Password) Then
            Me.LastError = "Username / Password not set"
            Return False
        End If

        ' The anonymous type's property names become the JSON keys Username and Password.
        Dim sBody As String = JsonConvert.SerializeObject(New With {.Username = Me.Username, .Password = Me.Password})

        Dim iStatus As Integer = 0
        Dim sResp As String = ""

        RaiseEvent LogMessage("Login to " & Me.EnvironmentName & " (" & Me.BaseUrl & "/auth/login) as " & Me.Username, False)

        If Not DoRequest("POST", Me.BaseUrl & "/auth/login", sBody, False, iStatus, sResp) Then
            ' Only a 401 gets a credentials message; other failures keep the LastError set by
            ' DoRequest.
            If iStatus = 401 Then Me.LastError = "Login failed (401 Unauthorized) - check Username / Password"
            RaiseEvent LogMessage("Login failed: " & Me.LastError, True)
            Return False
        End If

        Dim sToken As String
        Try
            ' A missing token key yields Nothing and falls through to the no-token error below,
            ' while malformed JSON throws and is caught.
            sToken = JObject.Parse(sResp).Value(Of String)("token")

            If Not String.IsNullOrEmpty(sToken) Then
                Me.AuthToken = sToken
                RaiseEvent LogMessage("Login OK. " & Me.TokenStatusText, False)
                Return True
            End If

        Catch exParse As Exception
            Me.LastError = "Could not parse login response: " & exParse.Message
            RaiseEvent LogMessage(Me.LastError, True)
            Return False
        End Try

        Me.LastError = "Login response did not contain a token"
        RaiseEvent LogMessage(Me.LastError, True)
        Return False
    End Function

    ''' <summary>
    ''' On success sJSON holds the raw body; on any failure it stays empty and LastError holds the
    ''' reason. One call makes at most two logins and two GETs.
    ''' </summary>
    Public Function GetJSON(ByVal sRoute As String, ByRef sJSON As String) As Boolean
        sJSON = ""

        If Me.TokenExpiredOrMissing Then
            If Not Me.Login() Then Return False
        End If

        Dim sUrl As String = Me.BaseUrl & sRoute
        Dim iStatus As Integer = 0
        Dim sResp As String = ""

        If Me.DoRequest("GET", sUrl, Nothing, True, iStatus, sResp) Then
            sJSON = sResp
            Return True
        End If

        'Token expired - retry with fresh token *****
        If iStatus = 401 Then
            RaiseEvent LogMessage("Token rejected (401) - logging in again", False)
            ' The retry happens only once, and a failure here returns False with LastError from
            ' the login or the second request.
            If Me.Login() AndAlso Me.DoRequest("GET", sUrl, Nothing, True, iStatus, sResp) Then
                sJSON = sResp
                Return True
            End If
        End If

        Return False
    End Function

    Public Function GetLeagues(ByRef sJSON As String) As Boolean
        ' Sends Limit=100 and makes no further calls for more results.
        Return Me.GetJSON("/Leagues?Limit=100", sJSON)
    End Function

    Public Function GetGames(ByVal sLeagueCode As String, ByVal dFrom As Date?, ByVal dTo As Date?, ByVal iLimit As Integer, ByRef sJSON As String) As Boolean

        If String.IsNullOrEmpty(sLeagueCode) Then
            Me.LastError = "League code not set"
            Return False
        End If

        ' A zero or negative limit falls back to 500.
        If iLimit <= 0 Then iLimit = 500

        ' The code is trimmed and inserted as is, so " ABC " with limit 0 gives
        ' /Leagues/ABC/games?Limit=500.
        Dim sRoute As String = "/Leagues/" & sLeagueCode.Trim() & "/games?Limit=" & iLimit.ToString()

        ' Invariant culture keeps yyyy-MM-dd in Gregorian digits on any machine, and only the date
        ' part is sent.
        If Not dFrom Is Nothing Then sRoute &= "&FromDate=" & dFrom.Value.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        If Not dTo Is Nothing Then sRoute &= "&ToDate=" & dTo.Value.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)

        Return Me.GetJSON(sRoute, sJSON)

    End Function

    Public Function GetBoxScore(ByVal sGameId As String, ByRef sJSON As String) As Boolean
        ' An empty ID is rejected before any login or request is made.
        If String.IsNullOrEmpty(sGameId) Then
            Me.LastError = "Game ID not set"
            Return False
        End If

        ' The trimmed ID goes straight into the path.
        Return Me.GetJSON("/Games/" & sGameId.Trim() & "/BoxScore", sJSON)
    End Function

    Public Function GetRosters(ByVal sGameId As String, ByRef sJSON As String) As Boolean
        ' As with the box score, an empty ID stops the call before any token check or login.
        If String.IsNullOrEmpty(sGameId) Then
            Me.LastError = "Game ID not set"
            Return False
        End If

        Return Me.GetJSON("/Games/" & sGameId.Trim() & "/Rosters", sJSON)
    End Function

End Class
