''' <summary>
''' The launcher, 003_AMConnect35's Module Start.
''' </summary>
Public Class LauncherTests
    Inherits HandheldTests
    ''' <summary>
    ''' The launcher's settings file; Reset deletes it before each test, so every test that needs
    ''' settings writes it first.
    ''' </summary>
    Private Const m_sSettingsXml As String = "/Application/WMSettings.xml"
    ''' <summary>
    ''' The connection file the launcher writes; Reset deletes it, so a test that expects the
    ''' launcher to stop early asserts it is absent.
    ''' </summary>
    Private Const m_sRdp As String = "/Windows/default_FenbeNex.rdp"
    ''' <summary>
    ''' The profile the running DataWedge uses; the customization test reads it back to see both
    ''' what was written and whether it was rewritten at all.
    ''' </summary>
    Private Const m_sLiveProfile As String = "/Windows/DataWedge/Config/Profiles/Default.xml"
    ''' <summary>
    ''' Found through the assembly that holds frmSplash so that CallMember and SetMember can reach
    ''' its shared members by reflection, passing the Type in place of an instance.
    ''' </summary>
    Private Shared ReadOnly m_oStart As Type = GetType(AMConnect35.frmSplash).Assembly.GetType("AMConnect35.Start")

    ''' <summary>
    ''' Settings that get past every stop the launcher makes; tests change one entry (Delay,
    ''' Password, MacAddress) to reach one stop at a time.
    ''' </summary>
    Private Shared Function GoodSettings(ByVal p_sServer As String) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {
            {"Server", p_sServer}, {"User", "jsmith"}, {"Password", ProtectedPassword("secret")}, {"Domain", "CORP"}, {"AltDrive", "D"},
            {"OS", "32 Bit"}, {"Delay", "3"}, {"MacAddress", "00-11-22-33-44-55"}}
    End Function

    ''' <summary>
    ''' The password as the settings screen saves it, protected for this user.
    ''' </summary>
    Private Shared Function ProtectedPassword(ByVal p_sPassword As String) As String
        ' CurrentUser scope with no extra entropy ties the value to the user running the tests,
        ' and Base64 lets the bytes sit in an XML text column; the first test expects
        ' "Password:s:secret", so the launcher reverses both steps.
        Return Convert.ToBase64String(Security.Cryptography.ProtectedData.Protect(Text.Encoding.UTF8.GetBytes(p_sPassword), Nothing, Security.Cryptography.DataProtectionScope.CurrentUser))
    End Function

    ''' <summary>
    ''' Runs the launcher's Main in this process.
    ''' </summary>
    Private Shared Function RunLauncher(ByVal ParamArray p_sAnswers As String()) As List(Of String)
        ' Main runs inside this process so its message boxes appear in Application.OpenForms,
        ' where RunUi answers them; boxes beyond the given answers get "OK".
        Return RunUi(Sub() CallMember(m_oStart, "Main"), p_sAnswers)
    End Function

    <Fact>
    Public Sub Launcher_WithGoodSettings_WritesTheConnectionAndStartsTheLogin()
        ' A server with a port shows how the launcher splits host from port in the registry checks
        ' below.
        WriteSettings(m_sSettingsXml, GoodSettings("rds01:3390"))

        ' A separate mono process, so the programs it starts print to the stdout that
        ' CaptureOutput redirects; nothing needs answering, so the action is empty.
        Dim sOutput As String = StartLauncher("mono", String.Empty, "autoRDP.exe", Sub()
                                                                                    End Sub)

        Assert.Contains("autoRDP.exe", sOutput)
        Assert.Single(DataWedgeProcesses())
        Dim bRdp As Byte() = File.ReadAllBytes(m_sRdp)
        ' FF FE is the UTF-16 little-endian byte order mark, which is why the lines are read back
        ' with Encoding.Unicode.
        Assert.Equal({&HFF, &HFE}, bRdp.Take(2).Select(Function(b) CInt(b)))
        Dim sLines As String() = File.ReadAllLines(m_sRdp, Text.Encoding.Unicode)
        For Each sLine As String In {"Domain:s:CORP", "ServerName:s:rds01:3390", "UserName:s:jsmith", "Password:s:secret",
                                     "Alternate Shell:s:D:\Program Files\FenbeNex\Bin\pocketesserver.exe -LD -M00-11-22-33-44-55",
                                     "Shell Working Directory:s:D:\Program Files\FenbeNex\Bin"}
            Assert.Contains(sLine, sLines)
        Next
        ' Substring(15) skips the 15 characters of "DesktopWidth:i:"; only a positive width is
        ' required, not a fixed screen size.
        Assert.Contains(sLines, Function(s) s.StartsWith("DesktopWidth:i:") AndAlso CInt(s.Substring(15)) > 0)
        Assert.Equal("0", RegistryValue("HKEY_LOCAL_MACHINE\Drivers\BuiltIn\WLAN", "InitialState"))
        ' LocalDevices is keyed by the full server string, port included.
        Assert.Equal("8", RegistryValue("HKEY_CURRENT_USER\Software\Microsoft\Terminal Server Client\LocalDevices", "rds01:3390"))
        ' The hint is keyed by the host alone: "rds01:3390" gives "rds01", and the next line
        ' checks that nothing is stored under the full string.
        Assert.Equal("CORP\jsmith", RegistryValue("HKEY_CURRENT_USER\Software\Microsoft\Terminal Server Client\UsernameHint", "rds01"))
        Assert.Null(RegistryValue("HKEY_CURRENT_USER\Software\Microsoft\Terminal Server Client\UsernameHint", "rds01:3390"))
        Assert.Equal("0", RegistryValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Terminal Server Client", "AuthenticationLevelOverride"))
        Assert.Equal("0", RegistryValue("HKEY_LOCAL_MACHINE\Software\Policies\Microsoft\Windows NT\Terminal Services", "DisablePasswordSaving"))
        Assert.Equal("rds01:3390", RegistryValue("HKEY_LOCAL_MACHINE\Software\autoRDP", "Computer"))
        ' The domain is stored with a trailing backslash, so "CORP" becomes "CORP\".
        Assert.Equal("CORP\", RegistryValue("HKEY_LOCAL_MACHINE\Software\autoRDP", "Domain"))
        Assert.Equal("connecting...", RegistryValue("HKEY_LOCAL_MACHINE\Software\autoRDP", "Status"))
    End Sub

    <Fact>
    Public Sub Launcher_WithClockBefore2015_SendsTheUserToTheDatePage()
        WriteSettings(m_sSettingsXml, GoodSettings("rds01"))
        ' faketime sets the launcher's wall clock to 2014; the arguments end in a space because
        ' StartLauncher appends the quoted program path directly after them.
        Dim sOutput As String = StartLauncher("faketime", """2014-06-01 10:00:00"" mono ", "ctlpnl.exe",
            Sub()
                ' The message box is captioned with the version; the user answers it with Enter.
                Dim sWindow As String = String.Empty
                Dim oWatch As Stopwatch = Stopwatch.StartNew()
                ' Polls every half second, for up to 30 s, for a top-level window named like
                ' "v1.2"; until it appears, Xdotool returns an empty string.
                Do While sWindow = String.Empty AndAlso oWatch.ElapsedMilliseconds < 30000
                    Thread.Sleep(500)
                    sWindow = Xdotool("search --maxdepth 1 --name ^v[0-9.]+$")
                Loop
                Thread.Sleep(1000)
                Xdotool("key --window " & sWindow & " Return")
            End Sub)

        ' The launcher sends the user to the date page instead of connecting, so the connection
        ' file is never written.
        Assert.Contains("ctlpnl.exe Windowscplmain.cpl,13", sOutput)
        Assert.False(File.Exists(m_sRdp))
    End Sub

    ''' <summary>
    ''' Runs the launcher as the handheld user does, in \Windows, through p_sCommand; gives what the
    ''' programs that it starts print. The launcher must end within 30 s of p_oWhileRunning.
    ''' </summary>
    Private Shared Function StartLauncher(ByVal p_sCommand As String, ByVal p_sArgs As String, ByVal p_sExpected As String, ByVal p_oWhileRunning As Action) As String
        ' p_sArgs goes in front of the quoted program path, so "mono" with empty arguments runs
        ' mono "…/AMConnect35.exe" from /Windows.
        Dim oInfo As New ProcessStartInfo(p_sCommand, p_sArgs & """" & TestFolder & "/AMConnect35.exe""") With {.WorkingDirectory = "/Windows", .UseShellExecute = False}
        ' Keeps the monotonic clock real in the launcher and its children while faketime shifts
        ' only the wall clock.
        oInfo.EnvironmentVariables("FAKETIME_DONT_FAKE_MONOTONIC") = "1"
        Return CaptureOutput(
            Sub()
                Using oLauncher As Process = Process.Start(oInfo)
                    p_oWhileRunning()
                    ' A launcher that hangs is killed by name before the assertion fails, so it
                    ' cannot linger into the next test.
                    Dim bEnded As Boolean = oLauncher.WaitForExit(30000)
                    If Not bEnded Then Process.Start("pkill", "-f AMConnect35.exe").WaitForExit()
                    Assert.True(bEnded, "the launcher did not end")
                End Using
            End Sub, p_sExpected)
    End Function

    Private Shared Function Xdotool(ByVal p_sArgs As String) As String
        Dim oInfo As New ProcessStartInfo("xdotool", p_sArgs) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using oXdotool As Process = Process.Start(oInfo)
            Dim sOutput As String = oXdotool.StandardOutput.ReadToEnd()
            oXdotool.WaitForExit()
            ' Only the first non-empty line is kept; & String.Empty turns Nothing from
            ' FirstOrDefault into "", so callers always get a string, empty when nothing matched.
            Return sOutput.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault() & String.Empty
        End Using
    End Function

    <Fact>
    Public Sub Launcher_EachSettingsStop_ShowsItsMessageAndEnds()
        ' A Delay that is not a number reaches the "Error Starting Up: " stop.
        Dim oBadDelay As Dictionary(Of String, String) = GoodSettings("rds01")
        oBadDelay("Delay") = "x"
        Dim oCases As New Dictionary(Of String, Action) From {
            {"Agility Mobile Connect has not been configured.", Sub() File.Delete(m_sSettingsXml)},
            {"Invalid settings file.", Sub() File.WriteAllText(m_sSettingsXml, "<NewDataSet />")},
            {"Empty settings file.", Sub()
                                         Dim oDS As New DataSet()
                                         oDS.Tables.Add("Settings").Columns.Add("Server")
                                         oDS.WriteXml(m_sSettingsXml, XmlWriteMode.WriteSchema)
                                     End Sub},
            {"Error Starting Up: ", Sub() WriteSettings(m_sSettingsXml, oBadDelay)}}
        For Each oCase As KeyValuePair(Of String, Action) In oCases
            oCase.Value.Invoke()

            ' Each stop expects exactly one message box, answered "OK", after which Main returns
            ' without writing the connection file.
            Dim oTexts As List(Of String) = RunLauncher()

            Assert.Single(oTexts)
            Assert.StartsWith(oCase.Key, oTexts(0))
            Assert.False(File.Exists(m_sRdp), oCase.Key)
        Next
        ' Runs once more with the bad-Delay file that the final case leaves behind; that message
        ' ends with the error point the launcher reports.
        Assert.EndsWith("Error Point: 2.17.1", RunLauncher().Single())
    End Sub

    <Fact>
    Public Sub Launcher_WithOlderFileAndInvalidDeviceId_WritesTheRegistryThenStops()
        ' A file saved before the password was protected, and without a Delay.
        Dim oSettings As Dictionary(Of String, String) = GoodSettings("rds02")
        ' A plain password, as in files saved before protection; the test expects it stored
        ' unchanged in the registry.
        oSettings("Password") = "secret"
        oSettings.Remove("Delay")
        ' The registry is written before the DeviceID check, so both values are present even
        ' though the launcher stops here.
        oSettings("MacAddress") = "Invalid"
        WriteSettings(m_sSettingsXml, oSettings)

        Dim oTexts As List(Of String) = RunLauncher()

        Assert.StartsWith("Unable to locate the DeviceID.", oTexts.Single())
        Assert.Equal("rds02", Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\autoRDP", "Computer", Nothing))
        Assert.Equal("secret", Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\autoRDP", "Password", Nothing))
        Assert.False(File.Exists(m_sRdp))
    End Sub

    <Fact>
    Public Sub Launcher_WithDataWedgeMissing_InstallsItAndOffersTheRemoteDesktop()
        ' Without the DataWedge folder the launcher takes its install path; the empty cab must
        ' still exist afterwards.
        Directory.Delete("/Windows/DataWedge", True)
        ' An earlier install attempt left the cab in \Windows.
        File.WriteAllText("/Windows/datawedge.cab", String.Empty)
        WriteSettings(m_sSettingsXml, GoodSettings("rds01"))
        Dim oTexts As List(Of String) = Nothing

        ' Two "OK" answers for the two boxes; RunLauncher runs in-process, so redirecting this
        ' process's stdout captures the wceload and wpctsc lines the started programs print.
        Dim sOutput As String = CaptureOutput(Sub() oTexts = RunLauncher("OK", "OK"), "wpctsc.exe")

        Assert.Equal(2, oTexts.Count)
        Assert.StartsWith("DataWedge is not installed.", oTexts(0))
        Assert.StartsWith("No DataWedge detected.", oTexts(1))
        Assert.True(File.Exists("/Windows/datawedge.cab"))
        Assert.Contains("wceload.exe /askdest", sOutput)
        Assert.Contains("wpctsc.exe", sOutput)
        Assert.DoesNotContain("autoRDP.exe", sOutput)
    End Sub

    <Fact>
    Public Sub WriteRDP_64BitAndBlankAltDrive_UsesTheX86FolderOnDriveC()
        ' WriteRDP is called on its own, so the MAC address that Main would fill in is set
        ' directly.
        SetMember(m_oStart, "m_sMacAddress", "00-11-22-33-44-55")

        ' Arguments are server, user, password, an empty domain, a blank drive letter and "64
        ' Bit"; the blank drive gives C and "64 Bit" gives Program Files (x86).
        RunUi(Sub() CallMember(m_oStart, "WriteRDP", "rds01", "jsmith", "secret", "", " ", "64 Bit"))

        Dim sLines As String() = File.ReadAllLines(m_sRdp, Text.Encoding.Unicode)
        Assert.Contains("Alternate Shell:s:C:\Program Files (x86)\FenbeNex\Bin\pocketesserver.exe -LD -M00-11-22-33-44-55", sLines)
        Assert.Contains("Shell Working Directory:s:C:\Program Files (x86)\FenbeNex\Bin", sLines)
    End Sub

    <Fact>
    Public Sub DataWedgeCustomizationLogic_RewritesTheProfileOnlyWhenInterCharDiffers()
        Dim oSettings As New Dictionary(Of String, String) From {{"BeepFreq", "2500"}, {"BeepTime", "150"}, {"BeepVol", "2"}, {"InterChar", "45"}, {"OverrideConfig", "True"}}
        WriteSettings("/Application/DWSettings.xml", oSettings)
        ' A running DataWedge, given half a second to start, whose Id shows later whether the
        ' launcher stopped and restarted it.
        Dim iRunning As Integer = Process.Start("/Windows/DataWedge/DataWedge.exe").Id
        Thread.Sleep(500)

        RunUi(Sub() Assert.True(CallMember(m_oStart, "DataWedgeCustomizationLogic")))

        Dim oProfile As Xml.Linq.XDocument = Xml.Linq.XDocument.Load(m_sLiveProfile)
        Assert.Equal("45", oProfile.Descendants("InterChar").Single().Value)
        Assert.Equal("2500", oProfile.Descendants("GoodDecode").Single().Element("Beeper").Element("Freq").Value)
        ' DataWedge was stopped for the rewrite and started again.
        Assert.NotEqual(iRunning, DataWedgeProcesses().Single().Id)
        iRunning = DataWedgeProcesses().Single().Id

        ' Only BeepFreq changes while InterChar stays 45, so the second run must leave both the
        ' profile text and the DataWedge process untouched.
        oSettings("BeepFreq") = "3000"
        WriteSettings("/Application/DWSettings.xml", oSettings)
        Dim sProfile As String = File.ReadAllText(m_sLiveProfile)

        RunUi(Sub() Assert.True(CallMember(m_oStart, "DataWedgeCustomizationLogic")))

        Assert.Equal(sProfile, File.ReadAllText(m_sLiveProfile))
        Assert.Equal(iRunning, DataWedgeProcesses().Single().Id)
    End Sub
End Class
