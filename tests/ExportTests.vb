''' <summary>Manual File Test, Force onCourt, local JSON copy and settings saves: the export path.</summary>
Public Class ExportTests

    ''' <summary>
    ''' The sample box score next to the test assembly; the manual-load test gives this path to the
    ''' open dialog.
    ''' </summary>
    Private ReadOnly sJSONFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BoxScore.json")
    ''' <summary>
    ''' Each test builds its variants from this unmodified text with Replace.
    ''' </summary>
    Private ReadOnly sJSON As String = File.ReadAllText(sJSONFile)
    Private ReadOnly sExportFolder As String

    Public Sub New()
        ' xUnit makes a new instance for each test, so each test gets a fresh root and its own
        ' export folder. The bad-JSON test relies on that folder not existing yet.
        sExportFolder = Path.Combine(NewLocalAppData(), "export")
    End Sub

    ''' <summary>
    ''' Writes settings for game 77 with the given export folder, or this test's folder, so the form
    ''' built next starts with them.
    ''' </summary>
    Private Function NewForm(Optional sExport As String = Nothing) As frmMain
        WriteProgramSettings(New clsProgramSettings With {.GameId = "77", .ExportFolder = If(sExport, sExportFolder)})
        Return MainFormBehindCheck()
    End Function

    ''' <summary>
    ''' Runs the private ParseBoxscoreJSON_Oasis through reflection. True means the text was
    ''' accepted, even when it was skipped as unchanged and nothing was exported.
    ''' </summary>
    Private Function Parse(frm As frmMain, sText As String) As Boolean
        Return CBool(CallPrivate(frm, "ParseBoxscoreJSON_Oasis", sText))
    End Function

    ''' <summary>
    ''' Finds a player by the text of the playerName child and gives Nothing when no player has that
    ''' name.
    ''' </summary>
    Private Function Player(oDoc As Xml.XmlDocument, sName As String) As Xml.XmlElement
        Return CType(oDoc.SelectSingleNode("//Player[playerName='" & sName & "']"), Xml.XmlElement)
    End Function

    <Fact>
    Public Sub ManualFileTest_ExportsTranslatedXmlOncePerChange()
        Dim frm As frmMain = NewForm()
        Dim sExport As String = Path.Combine(sExportFolder, "BoxScore_Export.xml")
        ' The click must raise exactly one dialog with this title, which is answered with the
        ' sample's path.
        Assert.Equal({"Open BoxScore JSON sample"}, AnswerDialogs(Sub() CallPrivate(frm, "btnManualLoadTest_Click", frm.btnManualLoadTest, EventArgs.Empty), sJSONFile))
        Assert.Contains("Manual file test: " & sJSONFile, LogText(frm))

        Dim oDoc As New Xml.XmlDocument()
        oDoc.Load(sExport)
        Assert.Equal("77", oDoc.SelectSingleNode("/Export_Oasis_xml/gameId").InnerText)
        Dim oHome As Xml.XmlNode = oDoc.SelectSingleNode("/Export_Oasis_xml/homeTeam")
        Assert.Equal("HAR", oHome("teamTriCode").InnerText)
        ' The team percentage is also cut to two decimals on export.
        Assert.Equal("45.45", oHome("Statistics")("fieldGoalsPercentage").InnerText)
        Assert.Equal("240", oHome("Statistics")("minutes").InnerText)
        Assert.Equal("240:00", oHome("Statistics")("minutesFormatted").InnerText)

        Dim oAlex As Xml.XmlElement = Player(oDoc, "Alex Carter")
        Assert.Equal("[1629] Alex Carter", oAlex.GetAttribute("playerId"))
        Assert.Equal("45.45", oAlex("playerStats_FGP").InnerText)
        ' All three forms come from the feed's "PT34M12.90S": whole minutes, m:ss with the
        ' fraction dropped, and the raw text.
        Assert.Equal("34", oAlex("playerStats_Minutes").InnerText)
        Assert.Equal("34:12", oAlex("playerStats_MinutesFormatted").InnerText)
        Assert.Equal("PT34M12.90S", oAlex("playerStats_MinutesRaw").InnerText)
        Assert.Equal("8", oAlex("playerStats_plusMinusPoints").InnerText)
        Assert.Equal("-2", oAlex("playerStats_minus").InnerText)
        ' The feed's starter true, played true and oncourt false give "1", "1", and then "0" in
        ' both the attribute and the element.
        Assert.Equal({"1", "1", "0", "0"}, {oAlex("playerStarter").InnerText, oAlex("playerPlayed").InnerText, oAlex.GetAttribute("onCourt"), oAlex("playerOnCourt").InnerText})
        Dim oBen As Xml.XmlElement = Player(oDoc, "Ben Ortiz")
        ' Ben Ortiz has no oncourt key in the feed and still exports "0".
        Assert.Equal({"0", "0", "0"}, {oBen("playerStarter").InnerText, oBen("playerPlayed").InnerText, oBen.GetAttribute("onCourt")})
        ' Chris Young's playerId attribute is the bare name, unlike the "[1629] Alex Carter" form.
        Assert.Equal("Chris Young", Player(oDoc, "Chris Young").GetAttribute("playerId"))
        Assert.Equal("1", Player(oDoc, "Chris Young").GetAttribute("onCourt"))

        ' The same data again, with only meta.time and meta.request changed, is not exported again.
        File.Delete(sExport)
        ' Parse still returns True, yet the deleted file is not written again.
        Assert.True(Parse(frm, sJSON.Replace("18:00:00Z", "18:00:05Z").Replace("/Games/77", "/Games/077")))
        Assert.False(File.Exists(sExport))
        Assert.Contains("New JSON and Old JSON are the same - Abort", LogText(frm))

        ' A real change inside data brings a new export.
        Assert.True(Parse(frm, sJSON.Replace("""points"": 21", """points"": 23")))
        oDoc.Load(sExport)
        Assert.Equal("23", Player(oDoc, "Alex Carter")("playerStats_Points").InnerText)

        ' Under a comma-decimal culture the point-decimal stats still export as the same numbers.
        InCulture("de-DE", Sub() Assert.True(Parse(frm, sJSON.Replace("""points"": 21", """points"": 25"))))
        oDoc.Load(sExport)
        Assert.Equal({"45.45", "8"}, {Player(oDoc, "Alex Carter")("playerStats_FGP").InnerText, Player(oDoc, "Alex Carter")("playerStats_plusMinusPoints").InnerText})
        ' None of the three writes leaves a *.tmp file in the export folder.
        Assert.Empty(Directory.GetFiles(sExportFolder, "*.tmp"))
    End Sub

    <Fact>
    Public Sub ForceOnCourt_MarksEveryPlayerOnCourtInTheNextExport()
        Dim frm As frmMain = NewForm()
        Assert.True(Parse(frm, sJSON))
        frm.chkSetOnCourt.Checked = True
        Assert.True(Parse(frm, sJSON))

        Dim oDoc As New Xml.XmlDocument()
        oDoc.Load(Path.Combine(sExportFolder, "BoxScore_Export.xml"))
        Dim lstPlayers As List(Of Xml.XmlElement) = oDoc.SelectNodes("//Player").Cast(Of Xml.XmlElement)().ToList()
        Assert.Equal(3, lstPlayers.Count)
        Assert.All(lstPlayers, Sub(p) Assert.Equal({"1", "1"}, {p.GetAttribute("onCourt"), p("playerOnCourt").InnerText}))
    End Sub

    <Fact>
    Public Sub SaveLocalCopy_WritesTheResponseToTheDataFolder()
        Dim frm As frmMain = NewForm()
        frm.chkSaveLocalCopy.Checked = True
        Assert.True(Parse(frm, sJSON))
        Assert.Equal(sJSON, File.ReadAllText(Path.Combine(DataFolder(), "BoxScoreSample.json")))
    End Sub

    <Fact>
    Public Sub Settings_SavedSettingsReadBackOnANewForm()
        Dim frm As frmMain = NewForm()
        frm.glob_ProgramSettings = New clsProgramSettings With {.UseProduction = False, .Username = "u", .Password = "p",
            .AuthToken = "t", .LeagueCode = "NBL", .LeagueName = "N", .GameId = "9", .GameDescription = "d", .PollIntervalSeconds = 12, .ExportFolder = "/x"}
        frm.SaveGlobProgramSettings()

        Dim frmNext As frmMain = MainFormBehindCheck()
        Dim oRead As clsProgramSettings = frmNext.glob_ProgramSettings
        Assert.Equal({"False", "u", "p", "t", "NBL", "N", "9", "d", "12", "/x"},
                     {oRead.UseProduction.ToString(), oRead.Username, oRead.Password, oRead.AuthToken, oRead.LeagueCode, oRead.LeagueName,
                      oRead.GameId, oRead.GameDescription, oRead.PollIntervalSeconds.ToString(), oRead.ExportFolder})
        Assert.Empty(Directory.GetFiles(DataFolder(), "*.tmp"))
    End Sub

    <Fact>
    Public Sub Publish_FailureIsLoggedWithItsWin32CodeAndLeavesNoTempFile()
        Dim frm As frmMain = NewForm()
        Dim sTarget As String = Path.Combine(sExportFolder, "BoxScore_Export.xml")
        ' A non-empty directory standing at the target path stops the export file from taking its
        ' place.
        Directory.CreateDirectory(Path.Combine(sTarget, "in-the-way"))

        Assert.False(frm.SerializeXmlData(sTarget, New Export_Oasis_xml()))
        ' SerializeXmlData returns False and logs Win32 error code 5 in brackets.
        Assert.Contains("(win32 5)", LogText(frm))
        Assert.Empty(Directory.GetFiles(sExportFolder, "*.tmp"))
    End Sub

    <Fact>
    Public Sub Parse_ErrorAnswersAndBadJsonExportNothing()
        Dim frm As frmMain = NewForm()
        ' An error answer has no data, so Parse returns False, and the log joins meta.code, error
        ' and description.
        Assert.False(Parse(frm, "{""meta"":{""code"":404},""error"":""Not Found"",""description"":""Unknown game 77""}"))
        Assert.Contains("No BoxScore data: meta.code=404 Not Found - Unknown game 77", LogText(frm))
        Assert.False(Parse(frm, "{""meta"":{""code"":200}}"))
        Assert.Contains("No BoxScore data: meta.code=200", LogText(frm))
        ' Truncated JSON and an empty data object are rejected too, and no exception reaches the
        ' test.
        Assert.False(Parse(frm, "{""meta"": [1, 2"))
        Assert.False(Parse(frm, "{""data"":{}}"))
        ' None of the four rejected answers creates the export folder.
        Assert.False(Directory.Exists(sExportFolder))
    End Sub

End Class
