''' <summary>
''' Edits four scanner feedback values (beep frequency, beep time, beep volume and inter-character
''' delay) and writes them into a DataWedge profile. On load it looks for DataWedge.exe in three
''' folders, starts it if it is not already running, then fills the text boxes from the
''' application's saved settings XML. On save it checks that no field is empty, records the values
''' in that settings file, stops the DataWedge service, and writes a complete profile into the found
''' install folder and into an export folder. m_sDataWedgeFoundLocation is set once during load, and
''' the start and write steps later build their paths from it.
''' </summary>
Public Class frmDWConfig

    'Module/design files of this project
    'frmDWConfig
    '-frmDWConfig.vb
    '-frmDWConfig.designer.vb

    Private m_sVersion As String = String.Empty
    ''' <summary>
    ''' Holds the last saved values as a one-row table. WriteSettings writes it and ActionLoad reads
    ''' it back.
    ''' </summary>
    Private Const m_sApplicationDWSettingsXml As String = "\Application\DWSettings.xml"
    ''' <summary>
    ''' Set by CheckDataWedgeInstallation to either empty or one of the three folder constants. Each
    ''' folder constant ends with a backslash, so file names are appended with no separator.
    ''' </summary>
    Private m_sDataWedgeFoundLocation As String = String.Empty
    ''' <summary>
    ''' Relative to the found folder: with "\Windows\DataWedge\" the profile path becomes
    ''' "\Windows\DataWedge\Config\Profiles\Default.xml".
    ''' </summary>
    Private Const m_sDataWedgeSettingsFile As String = "Config\Profiles\Default.xml"
    Private Const m_sDataWedgeExecutableFile As String = "DataWedge.exe"
    ''' <summary>
    ''' Receives a second copy of the profile on save, and the folder is created if it is missing.
    ''' </summary>
    Private Const m_sDatawedgeForCE6PathExport As String = "\Application\DataWedgeStoredConfig\Profiles\"
    ''' <summary>
    ''' The install check probes the Windows, Application and Program Files folders in that order,
    ''' and the first match wins.
    ''' </summary>
    Private Const m_sDatawedgeForCE6PathWindows As String = "\Windows\DataWedge\"
    Private Const m_sDatawedgeForCE6PathProgram As String = "\Program Files\DataWedge\"
    Private Const m_sDatawedgeForCE6PathApplication As String = "\Application\DataWedge\"

    ''' <summary>
    ''' Entry point that runs the project's default instance of the form.
    ''' </summary>
    Public Shared Sub Main()
        Application.Run(My.Forms.frmDWConfig)
    End Sub

    ''' <summary>
    ''' sLoadTAG records the last step reached, so the error box reads e.g. "frmDWConfig(3)" when
    ''' the failure came after the install check.
    ''' </summary>
    Private Sub frmDWConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim bCheck As Boolean = False
        Dim sLoadTAG As String = String.Empty
        Try
            sLoadTAG = "1"
            m_sVersion = "v" & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString()
            sLoadTAG = "2"
            bCheck = CheckDataWedgeInstallation(m_sDataWedgeFoundLocation)
            sLoadTAG = "3"

            If bCheck = False Then
                ' Only OS major versions 6 and 7 get a message. Any other version exits with no
                ' prompt.
                Select Case System.Environment.OSVersion.Version.Major
                    Case 6
                        If MsgBox("DataWedge is not installed. We suggest to override the default location and install it into the [\Application] directory." & vbCrLf & "Tap OK button to proceed with installation.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkCancel, m_sVersion) = MsgBoxResult.Ok Then
                            ' /askdest lets the user choose the install folder. The form still
                            ' exits below, so a new install is detected only on the next launch.
                            System.Diagnostics.Process.Start("\Windows\wceload.exe", "/askdest \windows\datawedge.cab")
                        End If
                    Case 7
                        MsgBox("DataWedge is missing. Please contact your hardware vendor." & vbCrLf & "Tap OK button to exit.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkCancel, m_sVersion)
                End Select
                ' Every path with no install found ends here, whether the user chose OK or Cancel.
                Application.Exit()
                Exit Sub
            Else
                StartDataWedge(m_sDataWedgeFoundLocation & m_sDataWedgeExecutableFile)
                ' Pauses one second after the start request, before ActionLoad creates the API
                ' object and reads its version.
                System.Threading.Thread.Sleep(1000)
            End If
            sLoadTAG = "4"
            ActionLoad()
        Catch ex As Exception
            ' Load errors are reported but leave the form open.
            MsgBox("frmDWConfig(" & sLoadTAG & ")" & vbCrLf & ex.ToString, MsgBoxStyle.Critical, m_sVersion)
        End Try
    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            ActionExit()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical, m_sVersion)
        End Try
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim bValid As Boolean = True
        Try
            If MsgBox("This operation will replace any previous DataWedge settings." & vbCrLf & "Do you want to continue?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, "Warning") = MsgBoxResult.Yes Then
                ' ActionSave returns False only when a field is empty. Failures during writing
                ' arrive here as exceptions instead.
                bValid = ActionSave()
                If bValid Then MsgBox("Setting successfully saved.", MsgBoxStyle.Information, m_sVersion)
            End If
        Catch ex As Exception
            MsgBox("Error while attempting to save." & vbCrLf & ex.ToString, MsgBoxStyle.Critical, m_sVersion)
        Finally
            ' This runs in Finally, so the form closes after Yes, No or an error. A validation
            ' stop leaves it open to correct the input.
            If bValid Then btnCancel_Click(sender, e)
        End Try
    End Sub
    
    ''' <summary>
    ''' Disposes the detail view and sets it to Nothing before closing, so any later use of
    ''' DetailView1 would hit a null reference. This is why it stays the last step.
    ''' </summary>
    Private Sub ActionExit()
        DetailView1.Dispose()
        DetailView1 = Nothing
        Me.Close()
    End Sub

    ''' <summary>
    ''' Copies the first row of the settings file into the text boxes, then shows the found folder
    ''' and the DataWedge version reported by the API.
    ''' </summary>
    Private Sub ActionLoad()
        Dim oDS As System.Data.DataSet = Nothing
        Dim oDataRow As System.Data.DataRow = Nothing
        Dim oDataWedge As DataWedgeLib.DataWedgeAPI = Nothing
        Try
            oDS = New System.Data.DataSet
            If System.IO.File.Exists(m_sApplicationDWSettingsXml) Then

                oDS.ReadXml(m_sApplicationDWSettingsXml, XmlReadMode.Auto)
                ' A file with no table or no rows exits early, so the location box, the version
                ' label and the initial focus are left as designed.
                If oDS.Tables.Count = 0 Then Exit Sub
                If oDS.Tables(0).Rows.Count = 0 Then Exit Sub

                ' Missing columns are added so that a file lacking a field can still be read. An
                ' added column yields DBNull, whose ToString is "", so the matching text box keeps
                ' its design-time text.
                If IsNothing(oDS.Tables(0).Columns("BeepFreq")) Then
                    oDS.Tables(0).Columns.Add("BeepFreq")
                End If
                If IsNothing(oDS.Tables(0).Columns("BeepTime")) Then
                    oDS.Tables(0).Columns.Add("BeepTime")
                End If
                If IsNothing(oDS.Tables(0).Columns("BeepVol")) Then
                    oDS.Tables(0).Columns.Add("BeepVol")
                End If
                If IsNothing(oDS.Tables(0).Columns("InterChar")) Then
                    oDS.Tables(0).Columns.Add("InterChar")
                End If

                oDataRow = oDS.Tables(0).Rows(0)

                If Not oDataRow("BeepFreq").ToString = "" Then
                    txtBeepFreq.Text = oDataRow("BeepFreq")
                End If
                If Not oDataRow("BeepTime").ToString = "" Then
                    txtBeepTime.Text = oDataRow("BeepTime")
                End If
                If Not oDataRow("BeepVol").ToString = "" Then
                    txtBeepVol.Text = oDataRow("BeepVol")
                End If
                If Not oDataRow("InterChar").ToString = "" Then
                    txtInterChar.Text = oDataRow("InterChar")
                End If
            End If

            ' Load only reaches this point after a successful install check, so this shows one of
            ' the three folder constants.
            cmbDataWedgeLocation.Text = m_sDataWedgeFoundLocation
            oDataWedge = New DataWedgeLib.DataWedgeAPIClass
            lblTitle21.Text = "DataWedge v:" & oDataWedge.DWVersion

            ' Places the cursor in the beep frequency field first.
            DetailView1.Items("txtBeepFreq").SetFocus()
        Catch ex As Exception
            MsgBox("Error while loading settings: " & ex.Message, MsgBoxStyle.Critical, m_sVersion)
        End Try
    End Sub

    ''' <summary>
    ''' Asks the DataWedge API to stop and waits until its status reads 0. ActionSave calls this
    ''' before overwriting the profile.
    ''' </summary>
    Private Sub StopDataWedge()
        Dim oDataWedge As DataWedgeLib.DataWedgeAPI = Nothing
        Try
            Cursor.Current = Cursors.WaitCursor
            oDataWedge = New DataWedgeLib.DataWedgeAPIClass

            ' Stop is sent again once a second until status reads 0. There is no attempt limit, so
            ' this call returns only when the service reports stopped. When the API throws, the
            ' error is shown and rethrown so that no profile is written under the running service.
            While oDataWedge.status <> 0
                oDataWedge.Stop()
                System.Threading.Thread.Sleep(1000)
            End While
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MsgBox("Error stoping DataWedge: " & ex.Message, MsgBoxStyle.Critical, m_sVersion)
            Throw New Exception("StopDataWedge() unable to complete operation.", ex)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Scans the running processes for DataWedge.exe and launches the given path only if no match
    ''' is found and the file exists.
    ''' </summary>
    Private Sub StartDataWedge(ByVal p_sDataWedgePathWithExecutable As String)
        Dim oProcessEntry As OpenNETCF.ToolHelp.ProcessEntry = Nothing
        Dim bIsRunning As Boolean = False
        Try

            For Each oProcessEntry In OpenNETCF.ToolHelp.ProcessEntry.GetProcesses()
                ' Both sides are upper-cased, so the match ignores case. It requires the entry's
                ' text to equal the bare file name exactly.
                If oProcessEntry.ToString.ToUpper = UCase(m_sDataWedgeExecutableFile) Then
                    bIsRunning = True
                    Exit For
                End If
            Next
            ' When the executable is missing, nothing is started and no message is shown.
            If System.IO.File.Exists(p_sDataWedgePathWithExecutable) Then
                If bIsRunning = False Then
                    System.Diagnostics.Process.Start(p_sDataWedgePathWithExecutable, "")
                End If
            End If
        Catch ex As Exception
            ' Start errors are shown but not rethrown, so the load continues into ActionLoad.
            Cursor.Current = Cursors.Default
            MsgBox("Error starting DataWedge: " & ex.Message, MsgBoxStyle.Critical, m_sVersion)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Validation runs before any file is touched. Each empty field gets its own prompt and a False
    ''' result, which keeps the form open. Only emptiness is checked, so any non-empty text is
    ''' written as typed.
    ''' </summary>
    Private Function ActionSave() As Boolean

        If DetailView1.Items("txtBeepFreq").Text = String.Empty Then
            MessageBox.Show("Please specify a Beep Frequency", m_sVersion, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Return False
        End If

        If DetailView1.Items("txtBeepTime").Text = String.Empty Then
            MessageBox.Show("Please specify a Beep Time", m_sVersion, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Return False
        End If

        If DetailView1.Items("txtBeepVol").Text = String.Empty Then
            MessageBox.Show("Please specify a Beep Volume", m_sVersion, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Return False
        End If

        If DetailView1.Items("txtInterChar").Text = String.Empty Then
            MessageBox.Show("Please specify an Interchar Delay", m_sVersion, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Return False
        End If

        Try

            ' The application settings file is written before the service is stopped. If stopping
            ' fails, that file already holds the new values while neither profile copy has
            ' changed.
            WriteSettings()
            StopDataWedge()
            WriteDataWedgeConfigFile(m_sDataWedgeFoundLocation & m_sDataWedgeSettingsFile, txtBeepFreq.Text, txtBeepTime.Text, txtBeepVol.Text, txtInterChar.Text, True)
            ' The export folder may not exist on a fresh device, so it is created before the
            ' second write.
            If Not IO.Directory.Exists(m_sDatawedgeForCE6PathExport) Then
                IO.Directory.CreateDirectory(m_sDatawedgeForCE6PathExport)
            End If
            WriteDataWedgeConfigFile(m_sDatawedgeForCE6PathExport & "Default.xml", txtBeepFreq.Text, txtBeepTime.Text, txtBeepVol.Text, txtInterChar.Text, True)

        Catch ex As Exception
            ' Wraps any write or stop failure. btnSave_Click shows it, and its Finally block still
            ' closes the form.
            Throw New Exception("ActionSave() unable to complete operation.", ex)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' When p_bOverrideConfig is True, it deletes any existing file and writes a complete profile.
    ''' When it is False, the method writes nothing.
    ''' </summary>
    Public Sub WriteDataWedgeConfigFile(ByVal p_sSettingsFileWithPath As String, ByVal p_sBeepFreq As String, ByVal p_sBeepTime As String, ByVal p_sBeepVol As String, ByVal p_sInterChar As String, ByVal p_bOverrideConfig As Boolean)
        Dim sTextSector As String = String.Empty
        Try
            Cursor.Current = Cursors.WaitCursor

            If p_bOverrideConfig = True Then
                If System.IO.File.Exists(p_sSettingsFileWithPath) Then
                    System.IO.File.Delete(p_sSettingsFileWithPath)
                End If
                ' The whole profile is a fixed literal. Only the good-decode beeper Freq, Time and
                ' Volume and the keystroke InterChar come from the arguments, and every other
                ' feedback and plug-in setting is always written the same.
                sTextSector = "<?xml version=""1.0"" encoding=""UTF-8""?><DWProfileConfig><PlugIns><Input><PlugIn id=""SCANNER""><Device id=""0"" desc=""SCN1:""><Enabled>1</Enabled><Decoders/><ReaderParams/><ScanParams/><InterfaceParams/><SoftTrigger/><Feedback><UseLocalFeedback>0</UseLocalFeedback><GoodDecode><Beeper><Enabled>1</Enabled><Freq>" & p_sBeepFreq & "</Freq><Time>" & p_sBeepTime & "</Time><Volume>" & p_sBeepVol & "</Volume></Beeper><LED/><WaveFile><Enabled>0</Enabled><" & Chr(70) & "ile>\Windows\DataWedge\Wav\Decode_fast.wav<" & Chr(47) & "File></WaveFile></GoodDecode><BadDecode><Beeper><Enabled>0</Enabled><Freq>3500</Freq><Time>300</Time><Volume>3</Volume></Beeper><LED/><WaveFile/></BadDecode></Feedback></Device></PlugIn><PlugIn id=""SERIAL"" desc=""Serial""/><PlugIn id=""MSR"" desc=""MSR""/></Input><Output><PlugIn id=""KEYSTROKE""><Keystroke>1</Keystroke><Escape>1</Escape><InterChar>" & p_sInterChar & "</InterChar><Keymap/><Feedback><ReceiveData><Beeper><Enabled>0</Enabled><Freq>3000</Freq><Time>100</Time><Volume>0</Volume></Beeper><LED><Enabled>0</Enabled><Time>1000</Time></LED><WaveFile/></ReceiveData><SendData><Beeper/><LED/><WaveFile/></SendData></Feedback></PlugIn><PlugIn id=""CLIPBOARD"" desc=""Clipboard""/></Output><Process/></PlugIns><DataPaths><Path><Input><PlugIn id=""SCANNER""/></Input><Process><PlugIn id=""ADFPLUGIN""><Enabled>0</Enabled></PlugIn><PlugIn id=""PRFIXSUFIX""><Enabled>1</Enabled></PlugIn></Process><Output><PlugIn id=""KEYSTROKE""/></Output></Path></DataPaths><CaptureMode>0</CaptureMode></DWProfileConfig>"
                Dim fsFileStream As IO.FileStream = New IO.FileStream(p_sSettingsFileWithPath, IO.FileMode.Create)
                ' The text is encoded as ASCII, so any non-ASCII character typed into a field is
                ' stored as '?'.
                Dim cSettings() As Byte = System.Text.Encoding.ASCII.GetBytes(sTextSector)
                fsFileStream.Write(cSettings, 0, cSettings.Length)
                fsFileStream.Close()
            End If
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            Throw New Exception("WriteSettingsDataWedge() unable to complete operation.", ex)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the settings file from scratch as a one-row "Settings" table, using the column
    ''' names ActionLoad reads back, and overwrites whatever the file held before.
    ''' </summary>
    Public Sub WriteSettings()
        Dim oDS As System.Data.DataSet = Nothing
        Dim oDataRow As System.Data.DataRow = Nothing
        Try
            Cursor.Current = Cursors.WaitCursor

            oDS = New System.Data.DataSet
            oDS.Tables.Add("Settings")
            oDS.Tables(0).Columns.Add("BeepFreq")
            oDS.Tables(0).Columns.Add("BeepTime")
            oDS.Tables(0).Columns.Add("BeepVol")
            oDS.Tables(0).Columns.Add("InterChar")

            oDataRow = oDS.Tables(0).NewRow()
            oDataRow("BeepFreq") = txtBeepFreq.Text
            oDataRow("BeepTime") = txtBeepTime.Text
            oDataRow("BeepVol") = txtBeepVol.Text
            oDataRow("InterChar") = txtInterChar.Text

            oDS.Tables(0).Rows.Add(oDataRow)
            oDS.WriteXml(m_sApplicationDWSettingsXml)
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            Throw New Exception("WriteSettings() unable to complete operation.", ex)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Returns True with the matching folder in the ByRef argument at the first folder that
    ''' contains DataWedge.exe. Otherwise the argument is left empty. Errors are rethrown with
    ''' sCheckTag, such as "3.2", to show which probe failed.
    ''' </summary>
    Private Function CheckDataWedgeInstallation(ByRef p_sDataWedgeLocationFound As String) As Boolean
        Dim bReturnValue As Boolean = False
        Dim sCheckTag As String = String.Empty
        Try
            sCheckTag = "3.1"
            If System.IO.File.Exists(m_sDatawedgeForCE6PathWindows & m_sDataWedgeExecutableFile) Then
                bReturnValue = True
                p_sDataWedgeLocationFound = m_sDatawedgeForCE6PathWindows
                Return bReturnValue
            Else
                bReturnValue = False
                p_sDataWedgeLocationFound = String.Empty
            End If
            sCheckTag = "3.2"
            If System.IO.File.Exists(m_sDatawedgeForCE6PathApplication & m_sDataWedgeExecutableFile) Then
                bReturnValue = True
                p_sDataWedgeLocationFound = m_sDatawedgeForCE6PathApplication
                Return bReturnValue
            Else
                bReturnValue = False
                p_sDataWedgeLocationFound = String.Empty
            End If
            sCheckTag = "3.3"
            If System.IO.File.Exists(m_sDatawedgeForCE6PathProgram & m_sDataWedgeExecutableFile) Then
                bReturnValue = True
                p_sDataWedgeLocationFound = m_sDatawedgeForCE6PathProgram
                Return bReturnValue
            Else
                bReturnValue = False
                p_sDataWedgeLocationFound = String.Empty
            End If
        Catch ex As Exception
            bReturnValue = False
            Throw New Exception("CheckDataWedgeInstallation(" & sCheckTag & ") unable to complete operation.", ex)
        End Try

        ' Reached only when no folder matched, so the result here is False.
        Return bReturnValue
    End Function
End Class
