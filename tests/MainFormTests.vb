''' <summary>Start, main window, Clear Log and tray: frmMain behind its warranty check.</summary>
Public Class MainFormTests

    <Fact>
    Public Sub Start_WarrantyCheckRefusesMissingOrPastWarranty()
        Dim sRoot As String = NewLocalAppData()
        ' Built directly rather than through MainFormBehindCheck, so the check runs here on its
        ' own.
        Dim frm As New frmMain()
        Assert.False(CBool(CallPrivate(frm, "checkProgramSettings")))

        Dim sLaunchPad As String = Path.Combine(sRoot, "ObraVia", "Launchpad")
        Directory.CreateDirectory(sLaunchPad)
        For Each sDate As String In {"2001-01-31", "not a date", ""}
            File.WriteAllText(Path.Combine(sLaunchPad, "ProgramSettings.pgm"),
                              "<clsProgramSettings><SoftwareWarrantyDate>" & sDate & "</SoftwareWarrantyDate></clsProgramSettings>")
            ' The date is passed as the assertion message, so a failure names the case that
            ' failed.
            Assert.False(CBool(CallPrivate(frm, "checkProgramSettings")), sDate)
        Next
    End Sub

    <Fact>
    Public Sub MainWindow_ShowsTitleAndSettingsReadFromDataFolder()
        NewLocalAppData()
        WriteProgramSettings(New clsProgramSettings With {.UseProduction = False, .Username = "u", .LeagueCode = "NBL",
                             .LeagueName = "National", .GameId = "1002", .GameDescription = "[1002] Desert Hawks @ Riverside Otters"})
        Dim frm As frmMain = MainFormBehindCheck()

        ' The title holds the assembly version and the run state, which is "[Stopped]" before
        ' Start.
        Assert.Equal("MELTANIA Oasis Interface v " & GetType(frmMain).Assembly.GetName().Version.ToString() & " [Stopped]", frm.Text)
        Assert.Equal("Selected Game: [1002] Desert Hawks @ Riverside Otters", frm.lblSelectedGameInfo.Text)
        ' UseProduction False shows as NON-PROD, and an empty AuthToken gives "No token".
        Assert.Equal("NON-PROD | League: NBL National | No token", frm.lblEnvInfo.Text)
        Assert.True(frm.btnStart.Enabled)
        Assert.NotNull(frm.niTray.Icon)
    End Sub

    <Fact>
    Public Sub MainWindow_WithoutSettingsFileShowsNothingSelected()
        NewLocalAppData()
        Dim frm As frmMain = MainFormBehindCheck()

        ' Without a settings file the form shows PROD, no game and no league, and Start stays
        ' disabled.
        Assert.Equal("Selected Game ID: NOT SET", frm.lblSelectedGameInfo.Text)
        Assert.Equal("PROD | League: n/a | No token", frm.lblEnvInfo.Text)
        Assert.False(frm.btnStart.Enabled)
        Assert.Contains("Settings file does not exist yet", LogText(frm))
    End Sub

    <Fact>
    Public Sub ClearLog_EmptiesTheLog()
        NewLocalAppData()
        Dim frm As frmMain = MainFormBehindCheck()
        ' Startup already writes log lines, so the clear has something to remove.
        Assert.NotEmpty(frm.lstLogs.Items)
        CallPrivate(frm, "btnClear_Click", frm.btnClear, EventArgs.Empty)
        Assert.Empty(frm.lstLogs.Items)
    End Sub

    <Fact>
    Public Sub Tray_UserCloseHidesAndExitClosesAndSavesToken()
        NewLocalAppData()
        Dim frm As frmMain = MainFormBehindCheck()
        Dim eClose As New FormClosingEventArgs(CloseReason.UserClosing, False)
        ' A user close is cancelled and only hides the window and its taskbar entry.
        CallPrivate(frm, "frmMain_FormClosing", frm, eClose)
        Assert.True(eClose.Cancel)
        Assert.False(frm.Visible)
        Assert.False(frm.ShowInTaskbar)

        ' The token is set on the API object, not in the settings, so the saved value shows that
        ' Exit copies it back.
        GetPrivate(frm, "_myAPI").AuthToken = "a.b.c"
        ' A window handle, as a shown form has, so Close raises FormClosing; Load does not run.
        Assert.NotEqual(IntPtr.Zero, frm.Handle)
        CallPrivate(frm, "tsmiTrayExit_Click", frm.tsmiTrayExit, EventArgs.Empty)
        Assert.True(frm.IsDisposed)
        Assert.False(frm.niTray.Visible)
        Assert.Equal("a.b.c", ReadProgramSettings().AuthToken)
    End Sub

End Class
