Imports System.Reflection
Imports System.Xml.Serialization

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Shared steps for the tests. Each test gets its own local application data folder, so no test
''' sees another's settings, and none ever holds a LaunchPad warranty file with a current date.
''' </summary>
Public Module TestSupport

    Public Const StubUser As String = "oasis.demo"
    Public Const StubPassword As String = "demo-pass-1"

    ''' <summary>Points LocalApplicationData (XDG_DATA_HOME on Mono) at a new temp folder.</summary>
    Public Function NewLocalAppData() As String
        Dim sRoot As String = Path.Combine(Path.GetTempPath(), "EldaNixTests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sRoot)
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", sRoot)
        Return sRoot
    End Function

    Public Function DataFolder() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "ObraVia", "EldaNix")
    End Function

    Public Sub WriteProgramSettings(oSettings As clsProgramSettings)
        Directory.CreateDirectory(DataFolder())
        Using oWriter As New StreamWriter(Path.Combine(DataFolder(), "ProgramSettings.pgm"))
            Call New XmlSerializer(GetType(clsProgramSettings)).Serialize(oWriter, oSettings)
        End Using
    End Sub

    Public Function ReadProgramSettings() As clsProgramSettings
        Using oReader As New StreamReader(Path.Combine(DataFolder(), "ProgramSettings.pgm"))
            Return CType(New XmlSerializer(GetType(clsProgramSettings)).Deserialize(oReader), clsProgramSettings)
        End Using
    End Function

    ''' <summary>Calls a form's private member, as its own events do.</summary>
    Public Function CallPrivate(oTarget As Object, sName As String, ParamArray args() As Object) As Object
        Dim oMethod As MethodInfo = oTarget.GetType().GetMethod(sName, BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public)
        Try
            Return oMethod.Invoke(oTarget, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    Public Function GetPrivate(oTarget As Object, sName As String) As Object
        Return oTarget.GetType().GetField(sName, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(oTarget)
    End Function

    ''' <summary>Runs an action under the culture sCulture, then puts the thread's own culture back.</summary>
    Public Sub InCulture(sCulture As String, oAction As Action)
        Dim oCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(sCulture)
        Try
            oAction()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = oCulture
        End Try
    End Sub

    ''' <summary>
    ''' A new frmMain with what its Load runs after the warranty check. The check itself is never
    ''' passed: the form is not shown, so Load does not run.
    ''' </summary>
    Public Function MainFormBehindCheck() As frmMain
        Dim frm As New frmMain()
        CallPrivate(frm, "SetTitle", "Stopped")
        CallPrivate(frm, "InitTrayIcon")
        frm.ReadGlobProgramSettings()
        CallPrivate(frm, "ApplySettingsToAPI")
        CallPrivate(frm, "UpdateGameLabels")
        Return frm
    End Function

    Public Function LogText(frm As frmMain) As String
        Return String.Join(vbLf, frm.lstLogs.Items.Cast(Of String)())
    End Function

    ''' <summary>
    ''' Runs an action that may open modal windows and answers each as a user would: a file dialog
    ''' gets sFileToOpen typed in and Open pressed, any other window is closed. Each is named in
    ''' the result: a message box by its text, any other window by its title.
    ''' </summary>
    Public Function AnswerDialogs(oAction As Action, Optional sFileToOpen As String = Nothing) As List(Of String)
        Dim lstSeen As New List(Of String)
        Dim lstAnswered As New List(Of Form)
        Using tmr As New Timer() With {.Interval = 50}
            AddHandler tmr.Tick,
                Sub()
                    For Each frm As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso Not lstAnswered.Contains(f)).ToList()
                        lstAnswered.Add(frm)
                        Dim oText As FieldInfo = frm.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                        lstSeen.Add(If(oText Is Nothing, frm.Text, CStr(oText.GetValue(frm))))
                        Dim oOpen As Button = AllControls(frm).OfType(Of Button)().FirstOrDefault(Function(b) b.Text = "Open")
                        If sFileToOpen IsNot Nothing AndAlso oOpen IsNot Nothing Then
                            AllControls(frm).OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.Text = "").Text = sFileToOpen
                            oOpen.PerformClick()
                        Else
                            frm.Close()
                        End If
                    Next
                End Sub
            tmr.Start()
            oAction()
        End Using
        Return lstSeen
    End Function

    Private Function AllControls(oParent As Control) As IEnumerable(Of Control)
        Return oParent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

End Module
