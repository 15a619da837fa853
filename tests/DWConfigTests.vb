''' <summary>
''' The DataWedge settings screen, 001_AMConnect35DWConfig's frmDWConfig.
''' </summary>
Public Class DWConfigTests
    Inherits HandheldTests
    ''' <summary>
    ''' Settings file that the screen loads its row values from and saves them to.
    ''' </summary>
    Private Const m_sSettingsXml As String = "/Application/DWSettings.xml"
    ''' <summary>
    ''' Live DataWedge profile. A save must write the beeper and inter-character values into it.
    ''' </summary>
    Private Const m_sLiveProfile As String = "/Windows/DataWedge/Config/Profiles/Default.xml"
    ''' <summary>
    ''' Second copy of the profile under the application folder. A save must write it with the same
    ''' values as the live one.
    ''' </summary>
    Private Const m_sStoredProfile As String = "/Application/DataWedgeStoredConfig/Profiles/Default.xml"
    ''' <summary>
    ''' Set by Save's callback, because the callback can hand back nothing else. Each test reads it
    ''' only after its own call to Save.
    ''' </summary>
    Private Shared m_bClosed As Boolean

    Private Shared Function OpenAndRead() As Dictionary(Of String, String)
        Dim oRows As Dictionary(Of String, String) = Nothing
        Dim oTexts As List(Of String) = RunMain(AddressOf AMConnect35DWConfig.frmDWConfig.Main, "frmDWConfig", Sub(oForm As Form) oRows = Rows(oForm))
        Assert.Empty(oTexts)
        Return oRows
    End Function

    ''' <summary>
    ''' Opens the screen, types the four values into their rows' controls and clicks Save. It
    ''' records whether the form closed and closes it if not, so the run can end. p_sAnswer is
    ''' passed to RunUi as the reply to the screen's question ("Yes" or "No").
    ''' </summary>
    Private Shared Function Save(ByVal p_sAnswer As String, ByVal p_sBeepFreq As String, ByVal p_sBeepTime As String, ByVal p_sBeepVol As String, ByVal p_sInterChar As String) As List(Of String)
        Return RunUi(Sub()
                         Dim oForm As New AMConnect35DWConfig.frmDWConfig()
                         oForm.Show()
                         RowControl(oForm, "txtBeepFreq").Text = p_sBeepFreq
                         RowControl(oForm, "txtBeepTime").Text = p_sBeepTime
                         RowControl(oForm, "txtBeepVol").Text = p_sBeepVol
                         RowControl(oForm, "txtInterChar").Text = p_sInterChar
                         Click(oForm, "btnSave")
                         m_bClosed = oForm.IsDisposed
                         If Not m_bClosed Then oForm.Close()
                     End Sub, p_sAnswer)
    End Function

    <Fact>
    Public Sub Open_WithDataWedgeInstalled_StartsItAndLoadsTheSettings()
        ' BeepTime is empty and BeepVol is missing in the file, and the assertions expect them to
        ' load as "200" and "3".
        WriteSettings(m_sSettingsXml, New Dictionary(Of String, String) From {{"BeepFreq", "2500"}, {"BeepTime", ""}, {"InterChar", "45"}})

        Dim oRows As Dictionary(Of String, String) = OpenAndRead()

        ' Opening starts DataWedge when it is installed, leaving exactly one running process.
        Assert.Single(DataWedgeProcesses())
        Assert.Equal("2500", oRows("txtBeepFreq"))
        Assert.Equal("200", oRows("txtBeepTime"))
        Assert.Equal("3", oRows("txtBeepVol"))
        Assert.Equal("45", oRows("txtInterChar"))
        ' The install folder is shown as a handheld path, with backslashes and a trailing one.
        Assert.Equal("\Windows\DataWedge\", oRows("cmbDataWedgeLocation"))
        Assert.Equal("DataWedge v:" & FileVersionInfo.GetVersionInfo("/Windows/DataWedge/DataWedge.exe").FileVersion, oRows("lblTitle21"))
        Assert.Equal("txtBeepFreq", oRows("Focus"))
    End Sub

    <Fact>
    Public Sub Open_WithDataWedgeRunning_DoesNotStartItTwice()
        ' The 500 ms pause gives the started process time to show up in the process list before
        ' the screen checks it.
        Process.Start("/Windows/DataWedge/DataWedge.exe")
        Thread.Sleep(500)

        OpenAndRead()

        Assert.Single(DataWedgeProcesses())
    End Sub

    <Fact>
    Public Sub Open_WithDataWedgeMissing_OffersTheInstallAndEnds()
        Directory.Delete("/Windows/DataWedge", True)
        Dim oTexts As List(Of String) = Nothing

        ' The dialog is answered "OK", and the output is captured while wceload.exe runs, so the
        ' install command it received can be checked.
        Dim sOutput As String = CaptureOutput(Sub() oTexts = RunUi(AddressOf AMConnect35DWConfig.frmDWConfig.Main, "OK"), "wceload.exe")

        Assert.Single(oTexts)
        Assert.StartsWith("DataWedge is not installed.", oTexts(0))
        ' Mono hands the arguments on through a shell-style split, which drops the backslashes.
        Assert.Contains("wceload.exe /askdest windowsdatawedge.cab", sOutput)
    End Sub

    <Fact>
    Public Sub CheckDataWedgeInstallation_SearchesWindowsThenApplicationThenProgramFiles()
        ' The form is built but not shown, so only the method is exercised. DataWedge.exe is
        ' copied into the two other folders so that all three searched places hold it at first.
        Dim oForm As New AMConnect35DWConfig.frmDWConfig()
        For Each sFolder As String In {"/Application/DataWedge", "/Program Files/DataWedge"}
            Directory.CreateDirectory(sFolder)
            File.Copy("/Windows/DataWedge/DataWedge.exe", sFolder & "/DataWedge.exe", True)
        Next
        Try
            ' Each pass expects the first folder that still holds the program, then deletes it
            ' there. The next pass must therefore find the next folder, and the last pass, with
            ' none left, must return False and "".
            For Each sExpected As String In {"\Windows\DataWedge\", "\Application\DataWedge\", "\Program Files\DataWedge\", ""}
                Dim oArgs As Object() = {Nothing}
                ' The result comes back through the ByRef argument, which CallMember leaves in
                ' oArgs(0).
                Assert.Equal(sExpected <> "", CallMember(oForm, "CheckDataWedgeInstallation", oArgs))
                Assert.Equal(sExpected, oArgs(0))
                ' Turns the handheld path into this machine's path: "\Application\DataWedge\"
                ' becomes "/Application/DataWedge/DataWedge.exe".
                If sExpected <> "" Then File.Delete(sExpected.Replace("\", "/") & "DataWedge.exe")
            Next
        Finally
            Directory.Delete("/Program Files", True)
        End Try
    End Sub

    <Fact>
    Public Sub Save_WritesTheSettingsAndBothProfilesThatLoadBack()
        ' Values: frequency 2500, time 150, volume 2, inter-character delay 55.
        Dim oTexts As List(Of String) = Save("Yes", "2500", "150", "2", "55")

        ' The question comes first, and the success message only after "Yes".
        Assert.Equal({"This operation will replace any previous DataWedge settings." & vbCrLf & "Do you want to continue?", "Setting successfully saved."}, oTexts)
        Assert.True(m_bClosed)
        ' Saving leaves no DataWedge process running.
        Assert.Empty(DataWedgeProcesses())
        For Each sProfile As String In {m_sLiveProfile, m_sStoredProfile}
            Dim oProfile As Xml.Linq.XDocument = Xml.Linq.XDocument.Load(sProfile)
            ' Single fails unless the profile has exactly one GoodDecode element. Its Beeper child
            ' holds Freq, Time and Volume.
            Dim oBeeper As Xml.Linq.XElement = oProfile.Descendants("GoodDecode").Single().Element("Beeper")
            Assert.Equal({"2500", "150", "2"}, {oBeeper.Element("Freq").Value, oBeeper.Element("Time").Value, oBeeper.Element("Volume").Value})
            Assert.Equal("55", oProfile.Descendants("InterChar").Single().Value)
        Next
        Dim oRows As Dictionary(Of String, String) = OpenAndRead()
        Assert.Equal({"2500", "150", "2", "55"}, {oRows("txtBeepFreq"), oRows("txtBeepTime"), oRows("txtBeepVol"), oRows("txtInterChar")})
    End Sub

    <Fact>
    Public Sub Save_AnsweredNo_LeavesTheFilesAsTheyWere()
        Dim sProfile As String = File.ReadAllText(m_sLiveProfile)

        ' Answering "No" still closes the form, but neither the settings file nor the live profile
        ' may change.
        Save("No", "2500", "150", "2", "55")
        Assert.True(m_bClosed)

        Assert.False(File.Exists(m_sSettingsXml))
        Assert.Equal(sProfile, File.ReadAllText(m_sLiveProfile))
    End Sub

    <Fact>
    Public Sub Save_EachEmptyRow_ShowsItsMessageAndWritesNothing()
        Dim sProfile As String = File.ReadAllText(m_sLiveProfile)
        Dim oCases As String()() = {
            New String() {"", "150", "2", "55", "Please specify a Beep Frequency"},
            New String() {"2500", "", "2", "55", "Please specify a Beep Time"},
            New String() {"2500", "150", "", "55", "Please specify a Beep Volume"},
            New String() {"2500", "150", "2", "", "Please specify an Interchar Delay"}}
        For Each sCase As String() In oCases
            ' The expected two texts are the question and then the row's message. So the empty-row
            ' check runs after "Yes" is given, and it must leave the form open and both files
            ' untouched.
            Dim oTexts As List(Of String) = Save("Yes", sCase(0), sCase(1), sCase(2), sCase(3))

            Assert.Equal(sCase(4), oTexts.Last())
            Assert.Equal(2, oTexts.Count)
            Assert.False(m_bClosed, sCase(4))
            Assert.False(File.Exists(m_sSettingsXml), sCase(4))
            Assert.Equal(sProfile, File.ReadAllText(m_sLiveProfile))
        Next
    End Sub

    <Fact>
    Public Sub Close_DisposesTheViewAndClosesTheScreen()
        RunUi(Sub()
                  Dim oForm As New AMConnect35DWConfig.frmDWConfig()
                  oForm.Show()
                  Click(oForm, "btnCancel")
                  Assert.True(oForm.IsDisposed)
                  ' After Cancel the form must both be disposed and have cleared its DetailView1
                  ' field.
                  Assert.Null(GetMember(oForm, "DetailView1"))
              End Sub)
    End Sub
End Class
