Imports System.IO
Imports OpenNETCF.Net
Imports OpenNETCF.ToolHelp
Imports Microsoft.Win32

''' <summary>
''' Startup sequence: splash, date check, settings file, registry, connection file, DataWedge, then
''' remote login. Each failure shows a message box captioned with the version and ends the
''' application.
''' </summary>
Module Start
    ' v.158 - Phase 1
    ' we are introducing the following variable to hold the executing thread
    Dim m_oThread As Threading.Thread
    ''' <summary>
    ''' Filled from the MacAddress column of the settings file, not by GetMacAddress. It must be set
    ''' before WriteRDP, which appends it to the shell command line.
    ''' </summary>
    Private m_sMacAddress As String
    ''''''''''''''''''''''''''''''''''''''''''''''''''''

    ' Full path and name of main files
    Private Const m_sDatawedgeForCE6PathWindows As String = "\Windows\DataWedge\"
    Private Const m_sDatawedgeForCE6PathProgram As String = "\Program Files\DataWedge\"
    Private Const m_sDatawedgeForCE6PathApplication As String = "\Application\DataWedge\"
    Private Const m_sApplicationDWSettingsXml As String = "\Application\DWSettings.xml"
    Private Const m_sDataWedgeSettingsFile As String = "Config\Profiles\Default.xml" ' This is Relative to DataWedge executable
    Private Const m_sDataWedgeExecutableFile As String = "DataWedge.exe"
    Private m_sDatawedgeBinaryForCE7 As String = "\Windows\DataWedge\DataWedge.exe"
    Private m_sDatawedgeBinaryForCE6 As String = "\Application\DataWedge\DataWedge.exe"

    ' Stores the information about the location of DataWedge
    Private m_sDataWedgeFoundLocation As String = String.Empty

    ' Keeps the current applciation's version in the Dotted format
    Private m_sVersion As String = String.Empty

    ' Name of the central IP server
    Private m_sServer As String = String.Empty

    ' Contains value of the splash delay
    Private m_iSplashDelay As Integer = Nothing

    ' Preferred Datawedge Settings
    Private m_sDataWedgeSettingBeepFreq As String = String.Empty
    Private m_sDataWedgeSettingBeepTime As String = String.Empty
    Private m_sDataWedgeSettingBeepVol As String = String.Empty
    Private m_sDataWedgeSettingInterChar As String = String.Empty
    Private m_bDataWedgeSettingOverrideConfig As Boolean = Nothing
    Private m_sDataWedgeSettingLocation As String = String.Empty

    ''' <summary>
    ''' sCurrentSection holds the last step reached and appears as "Error Point" when anything
    ''' throws.
    ''' </summary>
    Public Sub Main()
        Dim oDataSet As DataSet = Nothing
        Dim sCurrentSection As String
        Dim sMsg As String
        Dim oDataRow As DataRow = Nothing

        sMsg = String.Empty
        sCurrentSection = String.Empty
        Try
            ' Lets start with storing the current version
            sCurrentSection = "-1"
            ' The "v" plus the dotted four-part assembly version is the caption of every message
            ' box.
            m_sVersion = "v" & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString

            ' Display the Splash Form the First Thing
            ' v.158 - Phase 1
            ' The splash screen is displayed on its own thread
            sCurrentSection = "0.0"
            ' The splash runs ShowDialog on its own thread so Main keeps working while it shows.
            ' The thread is started and never joined here.
            m_oThread = New System.Threading.Thread(AddressOf ShowForm)

            sCurrentSection = "0.1"
            m_oThread.Start()

            ' Fixed three-second pause before any check or message box. It does not use the Delay
            ' setting read later.
            System.Threading.Thread.Sleep(3000)

            sCurrentSection = "1.0"
            ' A clock before 2015 is treated as not set. The user is sent to the control panel to
            ' correct the date and startup ends, so the launcher must be started again afterwards.
            If Now.Year < 2015 Then
                sCurrentSection = "1.1"
                MsgBox("The current date is too old and may provoke errors with Remote Desktop server." & vbNewLine & _
                       "Please adjust the date on this handheld and try again.", MsgBoxStyle.Exclamation, m_sVersion)

                sCurrentSection = "1.2"
                System.Diagnostics.Process.Start("ctlpnl.exe", "\Windows\cplmain.cpl,13")

                sCurrentSection = "1.3"
                ' Application.Exit does not leave Main by itself, so each exit path is followed by
                ' Return.
                Application.Exit()

                sCurrentSection = "1.4"
                Return
            End If

            ' Create a brand new DataSet
            sCurrentSection = "2.0"
            oDataSet = New DataSet()

            ' Make sure that the settings file exists
            sCurrentSection = "2.1"
            ' Set once before the checks so every configuration error ends with the same hint.
            sMsg = "Please run [Agility Mobile Connect Config] under: Start -> Programs"

            sCurrentSection = "2.2"
            If (File.Exists("\Application\WMSettings.xml") = False) Then
                MsgBox("Agility Mobile Connect has not been configured." & vbCr & vbCr & sMsg, MsgBoxStyle.Exclamation, m_sVersion)
                Application.Exit()
                Return
            End If

            sCurrentSection = "2.3"
            ' ReadXml infers the schema from the file.
            oDataSet.ReadXml("\Application\WMSettings.xml")

            sCurrentSection = "2.4"
            If (oDataSet.Tables.Count = 0) Then
                MsgBox("Invalid settings file." & vbCr & vbCr & sMsg, MsgBoxStyle.Exclamation, m_sVersion)
                Application.Exit()
                Return
            End If

            sCurrentSection = "2.5"
            If (oDataSet.Tables(0).Rows.Count = 0) Then
                MsgBox("Empty settings file." & vbCr & vbCr & sMsg, MsgBoxStyle.Exclamation, m_sVersion)
                Application.Exit()
                Return
            End If

            sCurrentSection = "2.6"
            ' Adding OS and Delay when absent stops the reads below from throwing
            ' ArgumentException for a missing column. An added column holds DBNull, so OS then
            ' reads as "", which WriteRDP treats like any value other than "64 Bit".
            If (IsNothing(oDataSet.Tables(0).Columns("OS"))) Then
                oDataSet.Tables(0).Columns.Add("OS")
            End If

            ' Appending gives section "2.6.1" for the Delay check; the same pattern yields
            ' "2.17.1" further down.
            sCurrentSection += ".1"
            If (IsNothing(oDataSet.Tables(0).Columns("Delay"))) Then
                oDataSet.Tables(0).Columns.Add("Delay")
            End If

            sCurrentSection = "2.11"
            ' Only row 0 is used; any further rows are ignored.
            oDataRow = oDataSet.Tables(0).Rows(0)

            ' v.159 - The Remote Server is the 4th element of the dataset
            sCurrentSection = "2.12"
            ' Columns are looked up by name, so their order in the XML does not matter. A missing
            ' column throws ArgumentException and a DBNull cell makes CStr throw
            ' InvalidCastException. In both cases the catch below shows the section reached.
            m_sServer = CStr(oDataRow.Item("Server"))

            sCurrentSection = "2.13"
            Dim sUser As String = CStr(oDataRow.Item("User"))

            sCurrentSection = "2.14"
            Dim sPassword As String = UnprotectPassword(CStr(oDataRow.Item("Password")))

            sCurrentSection = "2.15"
            Dim sDomain As String = CStr(oDataRow.Item("Domain"))

            sCurrentSection = "2.16"
            Dim sAltDrive As String = CStr(oDataRow.Item("AltDrive"))

            sCurrentSection = "2.17"
            ' ToString turns DBNull into "", so an empty OS value does not throw here, unlike the
            ' CStr reads above.
            Dim sOS As String = oDataRow("OS").ToString()

            sCurrentSection += ".1"
            ' An empty or DBNull Delay cell gives 3, the settings screen's default. A non-numeric
            ' one throws InvalidCastException and ends startup with Error Point "2.17.1".
            m_iSplashDelay = CInt(If(oDataRow("Delay").ToString() = "", "3", oDataRow.Item("Delay")))

            sCurrentSection = "2.18"
            m_sMacAddress = CStr(oDataRow.Item("MacAddress"))

            ' Write the new registry values
            sCurrentSection = "2.30"
            ' The registry is written before the MacAddress check below. The Remote Desktop and
            ' autoRDP values are therefore already updated even when startup then stops on
            ' "Invalid". RegistryUpdate reports its own errors and never throws, so Main always
            ' continues past this call.
            RegistryUpdate(m_sServer, sUser, sPassword, sDomain)

            sCurrentSection = "2.40"
            ' "Invalid" is the same sentinel GetMacAddress returns. The value is appended after
            ' "-M" in the Alternate Shell command line, so WriteRDP must run only after this
            ' check.
            If (m_sMacAddress = "Invalid") Then
                MsgBox("Unable to locate the DeviceID. Make sure Wi-Fi card is on." & vbCr & vbCr & sMsg, MsgBoxStyle.Exclamation, m_sVersion)
                Application.Exit()
                Return
            End If

            sCurrentSection = "2.50"
            WriteRDP(m_sServer, sUser, sPassword, sDomain, sAltDrive, sOS)

            sCurrentSection = "3.0"
            ' True only when a DataWedge executable was found and StartDataWedge was reached. On
            ' False, including right after an install was started, the user may still connect
            ' through LoginOld, which does not go through autoRDP.
            If (DataWedgeCustomizationLogic()) Then
                ' Everything went fine, lets try to login
                sCurrentSection = "5.0"
                Login()
            Else
                ' DataWedge was not found '
                ' Lets ask the user if he still wants to try to connect
                If (MsgBox("No DataWedge detected. Still want to attempt the remote connection?" & vbNewLine & "OS version major: " & System.Environment.OSVersion.Version.Major & vbNewLine & "OS ver: " & System.Environment.OSVersion.ToString(), MsgBoxStyle.OkCancel, "WARNING") = MsgBoxResult.Ok) Then
                    LoginOld()
                End If
            End If

            ' clean up
            sCurrentSection = "5.2"
            ' Reached after Login or LoginOld has started its process, or after the user cancels.
            ' The started process keeps running after this one exits.
            Application.Exit()
        Catch ex As Exception
            ' Error accured in the subroutine
            ' For example "2.14" means reading Password failed. Exceptions rethrown by
            ' DataWedgeCustomizationLogic arrive here with their own step inside the message.
            MsgBox("Error Starting Up: " & ex.Message & vbCrLf & "Error Point: " & sCurrentSection, MsgBoxStyle.Critical, m_sVersion)
            Application.Exit()
        End Try
    End Sub

    ''' <summary>
    ''' Each step records its number in sError first. On any exception the message shows that number
    ''' and the remaining steps are skipped; nothing is rethrown.
    ''' </summary>
    Private Sub RegistryUpdate(ByVal p_sServer As String, ByVal p_sUser As String, ByVal p_sPassword As String, ByVal p_sDomain As String)
        Dim sError As String

        Dim sServerNoPort As String = String.Empty
        Dim sServerComponents As String() = Nothing

        sError = String.Empty
        Try
            ' Make sure that the WiFi was turned off
            sError = "0"
            Registry.SetValue("HKEY_LOCAL_MACHINE\Drivers\BuiltIn\WLAN", "InitialState", 0, RegistryValueKind.DWord)

            ' Adds the RDP Server to the registry
            sError = "1"
            Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Terminal Server Client\LocalDevices", p_sServer, 8, RegistryValueKind.DWord)

            ' Add the 'domain\' to the user name
            sError = "2"
            ' The trailing backslash stays in p_sDomain for the rest of this method, so the
            ' autoRDP Domain value below is written as "CORP\" rather than "CORP". With domain
            ' "CORP" and user "jsmith" the hint becomes "CORP\jsmith". With an empty domain it is
            ' just "jsmith".
            If ((String.IsNullOrEmpty(p_sDomain)) = False) Then
                p_sDomain = p_sDomain & "\"
            End If

            ' 26Feb20 - Enhancement - Port No from THE RDP Server no longer being injjected, 
            ' need to use regitry hint if it exists
            sError = "3"
            ' Everything from the first colon on is dropped, e.g. "rds01:3390" gives "rds01", so
            ' UsernameHint is keyed by host name alone. The full string, port included, is still
            ' used for the LocalDevices value name, the autoRDP Computer value and the ServerName
            ' line of the connection file.
            If (p_sServer.Contains(":")) Then
                ' Remove the Port No from Server name
                sServerComponents = p_sServer.Split(":"c)
                sServerNoPort = sServerComponents(0)
            Else
                sServerNoPort = p_sServer
            End If

            Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Terminal Server Client\UsernameHint", sServerNoPort, p_sDomain & p_sUser, RegistryValueKind.String)

            ' Adds the Auth. Level 
            sError = "4"
            ' OpenSubKey does not create keys, so the client's key is created first when absent;
            ' otherwise this step would throw and steps 5 to 7 would be skipped.
            If (Registry.LocalMachine.OpenSubKey("Software\Microsoft\Terminal Server Client", True) Is Nothing) Then
                Registry.LocalMachine.CreateSubKey("Software\Microsoft\Terminal Server Client")
            End If
            Registry.LocalMachine.OpenSubKey("Software\Microsoft\Terminal Server Client", True).SetValue("AuthenticationLevelOverride", 0, RegistryValueKind.DWord)

            ' Allow passwords to be saved
            sError = "5"
            ' OpenSubKey does not create keys, so the policy key is created first when absent and
            ' then reopened for writing.
            If (Registry.LocalMachine.OpenSubKey("Software\Policies\Microsoft\Windows NT\Terminal Services", True) Is Nothing) Then
                Registry.LocalMachine.CreateSubKey("Software\Policies\Microsoft\Windows NT\Terminal Services")
            End If
            Registry.LocalMachine.OpenSubKey("Software\Policies\Microsoft\Windows NT\Terminal Services", True).SetValue("DisablePasswordSaving", 0, RegistryValueKind.DWord)

            ' ACTIVMetric and the new autoRDP
            sError = "6"
            ' Computer gets the full server string, port included, and Domain gets the value with
            ' its trailing backslash.
            Registry.SetValue("HKEY_LOCAL_MACHINE\Software\autoRDP", "Computer", p_sServer, RegistryValueKind.String)
            Registry.SetValue("HKEY_LOCAL_MACHINE\Software\autoRDP", "Username", p_sUser, RegistryValueKind.String)
            Registry.SetValue("HKEY_LOCAL_MACHINE\Software\autoRDP", "Password", p_sPassword, RegistryValueKind.String)
            Registry.SetValue("HKEY_LOCAL_MACHINE\Software\autoRDP", "Domain", p_sDomain, RegistryValueKind.String)
            Registry.SetValue("HKEY_LOCAL_MACHINE\Software\autoRDP", "Remember my password", "1", RegistryValueKind.String)
            ' Status is reset on every start, before Login runs.
            Registry.SetValue("HKEY_LOCAL_MACHINE\Software\autoRDP", "Status", "connecting...", RegistryValueKind.String)

            ' 29Apr15 - Disable LM Response on CE7 for NTLM Authentication
            sError = "7"
            ' Applies only when the OS major version is 7.
            If (System.Environment.OSVersion.Version.Major = 7) Then
                Registry.SetValue("HKEY_LOCAL_MACHINE\Comm\SecurityProviders\NTLM", "SendLMResponse", 0, RegistryValueKind.DWord)
            End If
        Catch ex As Exception
            ' Error updating the registry
            MsgBox("Error updating registry[" & sError & "] " & ex.Message, MsgBoxStyle.Critical, m_sVersion)
        End Try
    End Sub

    ' v.158 - Phase 1
    ' we are changing the position of the Thread declaration
    Public Sub ShowForm()
        ' ShowDialog blocks this thread and runs the splash's message loop on it rather than on
        ' Main's thread.
        Dim oSplash As frmSplash = New frmSplash
        oSplash.ShowDialog()
    End Sub
    '''''''''''''''''''''''''''''''''''''''''''''

    Private Sub WriteRDP(ByVal sRDPServer As String, ByVal sRDPUser As String, ByVal sRDPPassword As String, ByVal sDomain As String, ByVal sAltDrive As String, ByVal sOS As String)
        ' v.157
        Dim objFile As System.IO.StreamWriter
        ' The connection file is rebuilt on each start: any existing file is deleted, then the
        ' whole content is built in memory and written in one call. Each line has the form
        ' "name:type:value", with "i" for integers and "s" for strings. ServerName receives the
        ' server setting as stored, so a ":port" there sits alongside the fixed Server Port of
        ' 3389.
        Dim sLine As String

        If (System.IO.File.Exists("\Windows\default_FenbeNex.rdp") = True) Then
            System.IO.File.Delete("\Windows\default_FenbeNex.rdp")
        End If

        ' Encoding.Unicode writes UTF-16 with a byte order mark.
        objFile = New System.IO.StreamWriter("\Windows\default_FenbeNex.rdp", False, System.Text.Encoding.Unicode)
        sLine = ""

        ' v.156 Added new variables for domain
        ' v.157 Ommiting properties 'PromptForCredentials', 'AuthenticationLevel' 
        ' v.156 - Adding Domain=sDomain
        sLine = sLine & "Domain:s:" & sDomain & vbNewLine
        sLine += "GrabFocusOnConnect:i:0" & vbNewLine
        sLine += "MinutesToIdleTimeout:i:0" & vbNewLine
        sLine += "DisableFileAccess:i:0" & vbNewLine
        sLine += "DisplayConnectionBar:i:0" & vbNewLine
        ' Enable local device Printer, Smart Card and Drive redirections.
        sLine += "EnablePrinterRedirection:i:1" & vbNewLine
        sLine += "EnableSCardRedirection:i:1" & vbNewLine
        sLine += "Autoreconnection Enabled:i:1" & vbNewLine
        ' see: KB915048 RDP Client: The HTTP Proxy Drive Redirection feature is removed in Windows Mobile
        sLine += "EnableDriveRedirection:i:0" & vbNewLine
        sLine += "EnablePortRedirection:i:0" & vbNewLine
        sLine += "AudioRedirectionMode:i:1" & vbNewLine

        ' v.131, 30DEC13 audio capture redirection removed in order to play audio on Agility client 

        sLine += "BitmapCachePersistEnabled:i:0" & vbNewLine
        sLine += "Compression:i:1" & vbNewLine
        sLine += "KeyboardHook:i:1" & vbNewLine

        ' Added to avoid 90 second disconnect
        sLine += "MaxReconnectAttempts:i:3" & vbNewLine

        sLine += "Disable Wallpaper:i:1" & vbNewLine
        sLine += "Disable Full Window Drag:i:1" & vbNewLine
        sLine += "Disable Menu Anims:i:1" & vbNewLine
        sLine += "Disable Themes:i:1" & vbNewLine

        sLine += "KeyboardLayoutString:s:0x00000409" & vbNewLine
        sLine += "KeyboardType:i:4" & vbNewLine
        sLine += "KeyboardSubType:i:0" & vbNewLine
        sLine += "KeyboardFunctionKey:i:12" & vbNewLine

        sLine += "BitmapCacheSize:i:21" & vbNewLine

        ' v.158 - Phase 1
        ' adding another key/value pair
        ' ''''''''''''''''''''''''''''''''''''''''''''''
        ' next key solves the inibility to click down or top arrows on dropdowns and comboboxes 
        sLine += "Keyboard Layout:s:00000409" & vbNewLine
        '''''''''''''''''''''''''''''''''''''''''''''''

        'v.124 - Due to the firewall issues identified when MS RDP 6.1 was bieng deployed
        ' we need to assure that the port numbers hard-coded to 3389
        sLine += "Server Port:i:3389" & vbNewLine

        ' Write our login to the RDP file 
        sLine = sLine & "Password:s:" & sRDPPassword & vbNewLine

        ' Write our login to the RDP file 
        sLine = sLine & "ServerName:s:" & sRDPServer & vbNewLine

        ' Write our login to the RDP file 
        sLine = sLine & "UserName:s:" & sRDPUser & vbNewLine

        ' Save password
        sLine += "SavePassword:i:1" & vbNewLine

        ' Desktop Height
        sLine = sLine & "DesktopHeight:i:" & System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height.ToString & vbNewLine
        ' Desktop Width
        sLine = sLine & "DesktopWidth:i:" & System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width.ToString & vbNewLine

        ' DesktopHeight and DesktopWidth above come from the primary screen's working area at the
        ' moment this runs.
        sLine += "ScreenStyle:i:1" & vbNewLine
        sLine += "Session Bpp:i:16" & vbNewLine
        sLine += "Screen Mode Id:i:0" & vbNewLine

        ' v.158
        ' '''''''''''''''''''''
        ' Defined a new SYNTAX that allows decide from AMConnect config 
        ' which drive to be used, if nothing is selected default value is "C:"  
        ' '''''''''''''''''''''
        If (sAltDrive.Trim() = "") Then
            ' Only the drive letter is stored; the colon is added below, so a blank value gives
            ' paths starting "C:\".
            sAltDrive = "C"
        End If

        ' Turn on the FenbeNex feature to allow the use of the Start Menu
        If (sOS = "64 Bit") Then
            ' Only the text "64 Bit" selects the "Program Files (x86)" folder; anything else,
            ' including "", uses "Program Files". With AltDrive "D" and MAC "00-11-22-33-44-55"
            ' the shell line ends "pocketesserver.exe -LD -M00-11-22-33-44-55".
            sLine = sLine & "Alternate Shell:s:" & sAltDrive & ":\Program Files (x86)\FenbeNex\Bin\pocketesserver.exe -LD -M" & m_sMacAddress & vbNewLine
            sLine = sLine & "Shell Working Directory:s:" & sAltDrive & ":\Program Files (x86)\FenbeNex\Bin" & vbNewLine
        Else
            sLine = sLine & "Alternate Shell:s:" & sAltDrive & ":\Program Files\FenbeNex\Bin\pocketesserver.exe -LD -M" & m_sMacAddress & vbNewLine
            sLine = sLine & "Shell Working Directory:s:" & sAltDrive & ":\Program Files\FenbeNex\Bin" & vbNewLine
        End If

        ' The file content is complete only after Close.
        objFile.Write(sLine)
        objFile.Close()
    End Sub

    ' Starts autoRDP.exe from the directory of this executable
    Public Sub Login()
        Dim sPath As String

        Try
            ' autoRDP.exe must sit in the same folder as this executable. Errors are shown, not
            ' rethrown, so Main still exits normally.
            sPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
            System.Diagnostics.Process.Start(sPath & "\autoRDP.exe", "")

        Catch ex As Exception
            MsgBox("Error Logging in: " & ex.Message, MsgBoxStyle.Critical, m_sVersion)
        End Try
    End Sub

    Public Sub LoginOld()
        Try
            ' Fixed path to the Remote Desktop client, started with no arguments.
            System.Diagnostics.Process.Start("\windows\wpctsc.exe", "")

        Catch ex As Exception
            MsgBox("Error Logging in: " & ex.Message, MsgBoxStyle.Critical, m_sVersion)
        End Try

    End Sub

    ' v.157
    ' Let's try to see if we can get the Mac Address automatically
    Public Function GetMacAddress() As String
        Dim sResult As String      ' All the results found
        Dim oNetAdapters As AdapterCollection = Nothing   ' Networking Adapters
        Dim iCount As Integer = 0       ' Loop Counter

        sResult = String.Empty
        Try
            ' We will keep the result's default to invalid
            sResult = "00-00-00-00-00-00-00-00"

            oNetAdapters = Networking.GetAdapters()

            ' Make sure we have at least one adapter
            If (oNetAdapters.Count > 0) Then
                ' Loop through all the adapters size
                For iCount = 0 To oNetAdapters.Count - 1
                    ' Lets check the current Mac address
                    If (BitConverter.ToString(oNetAdapters(iCount).MacAddress) <> "00-00-00-00-00-00" And _
                        oNetAdapters(iCount).CurrentIpAddress.ToString() <> "0.0.0.0" And _
                        oNetAdapters(iCount).Type = AdapterType.Ethernet) Then
                        ' There is no Exit For, so when several adapters qualify the last one
                        ' wins.
                        sResult = BitConverter.ToString(oNetAdapters(iCount).MacAddress)
                    End If
                Next
            Else
                ' No Network adapters were found, so lets return that we were unable to find a mac address
                sResult = "Invalid"
            End If

            If (sResult = "00-00-00-00-00-00-00-00") Then
                sResult = "Invalid"
            End If
        Catch ex As Exception
            MsgBox("Error getting mac address: " & ex.Message, MsgBoxStyle.Critical, m_sVersion)
        End Try

        Return sResult
    End Function

    ''' <summary>
    ''' The settings screen keeps the password protected for this user (DPAPI). A file saved before
    ''' that holds it as typed, and is used as it is.
    ''' </summary>
    Private Function UnprotectPassword(ByVal p_sPassword As String) As String
        Try
            Return System.Text.Encoding.UTF8.GetString(System.Security.Cryptography.ProtectedData.Unprotect(Convert.FromBase64String(p_sPassword), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser))
        Catch ex As Exception
            Return p_sPassword
        End Try
    End Function

    ' v.158 - Phase 1
    Public Function DataWedgeCustomizationLogic() As Boolean
        ' We need to modify the DataWedge to ensure that the Wifi Dataterminator is set to 0
        Dim sError As String = String.Empty
        ' Returns True only when DataWedge was found in one of the known folders, and
        ' StartDataWedge is then called. When it is missing the result is False even if an install
        ' was just started. Exceptions are wrapped with the step in sError and rethrown to Main.
        Dim bIsDataWedgeInstalled As Boolean = Nothing
        Dim bDataWedgeInstalled As Boolean = Nothing

        bDataWedgeInstalled = False
        bIsDataWedgeInstalled = True

        Try
            ' Attempt to locate DataWedge files
            bDataWedgeInstalled = CheckDataWedgeInstallation(m_sDataWedgeFoundLocation)
            sError = "3.3"

            ' v.158 - Phase 1
            ' Datawedge is no longer required to have Auto Startup
            ' So when unavailable for the given OS code will attemp 
            ' To install it with a shiped cab file 
            If (bDataWedgeInstalled = False) Then
                Select Case System.Environment.OSVersion.Version.Major
                    Case 6
                        ' If DataWedge is not installed we are going to automatically install it under: \Application\
                        If (MsgBox("DataWedge is not installed. We suggest to override the default location and install it into the [\Application] directory." & vbNewLine & "Tap OK button to proceed with installation.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, m_sVersion) = MsgBoxResult.Ok) Then

                            ' Copy the CAB File onto the radio
                            sError = "3.3.1"
                            ' A cab left under \windows by an earlier attempt is overwritten.
                            File.Copy("\application\datawedge.cab", "\windows\datawedge.cab", True)

                            ' Start the installation
                            sError = "3.3.2"
                            ' Process.Start returns without waiting for the installer, so
                            ' DataWedge is not yet present when this method returns False.
                            System.Diagnostics.Process.Start("\Windows\wceload.exe", "/askdest \windows\datawedge.cab")
                        End If
                    ' The CE 7 message is informational; OK and Cancel are treated alike. Other
                    ' major versions get no message and go straight to the False return.
                    Case 7
                        ' 19Feb15 - For CE7 just let user know that the OS version is missing the program altogether instead of 
                        'blindly attempting to install on the handheld 
                        MsgBox("DataWedge is missing. Please contact your hardware vendor." & vbNewLine & "Tap OK button to exit.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, m_sVersion)

                End Select

                ' We should stop the functionality for now
                bIsDataWedgeInstalled = False
                Return bIsDataWedgeInstalled
            End If

            ' Customise the live profile when it does not hold the preferred InterChar
            sError = "3.4"
            LoadDataWedgeSettings()

            sError = "3.5"
            If (CheckDataWedgeXmlConfigFile(m_sDataWedgeFoundLocation & m_sDataWedgeSettingsFile) = False) Then
                sError = "3.6"
                StopDataWedge()

                sError = "3.7"
                WriteDataWedgeConfigFile(m_sDataWedgeFoundLocation & m_sDataWedgeSettingsFile, m_sDataWedgeSettingBeepFreq, m_sDataWedgeSettingBeepTime, m_sDataWedgeSettingBeepVol, m_sDataWedgeSettingInterChar, m_bDataWedgeSettingOverrideConfig)
            End If

            sError = "3.9"
            ' Every found location ends with a backslash, so "\Application\DataWedge\" &
            ' "DataWedge.exe" forms the full path.
            StartDataWedge(m_sDataWedgeFoundLocation & m_sDataWedgeExecutableFile)
        Catch ex As Exception
            Throw New Exception("DataWedgeCustomizationLogic(" & sError & ")" & vbCrLf & ex.Message, ex)
        End Try

        Return bIsDataWedgeInstalled
    End Function

    ' v.158 - Phase 1
    Private Function CheckDataWedgeInstallation(ByRef p_sDataWedgeLocationFound As String) As Boolean
        ' Checks \Windows\DataWedge, then \Application\DataWedge, then \Program Files\DataWedge.
        ' The first folder holding DataWedge.exe wins and is returned through the ByRef argument.
        ' When none matches, the argument is String.Empty and False is returned.
        Dim bDataWedgeInstalled As Boolean = False
        Dim sError As String = String.Empty

        Try
            ' Check the default location for CE6
            sError = "3.1"
            If (File.Exists(m_sDatawedgeForCE6PathWindows & m_sDataWedgeExecutableFile) = True) Then
                bDataWedgeInstalled = True

                p_sDataWedgeLocationFound = m_sDatawedgeForCE6PathWindows
                Return bDataWedgeInstalled
            Else
                bDataWedgeInstalled = False
                p_sDataWedgeLocationFound = String.Empty
            End If

            ' Checking CE6 Established Default Location
            sError = "3.2"
            If (File.Exists(m_sDatawedgeForCE6PathApplication & m_sDataWedgeExecutableFile) = True) Then
                bDataWedgeInstalled = True

                p_sDataWedgeLocationFound = m_sDatawedgeForCE6PathApplication
                Return bDataWedgeInstalled
            Else
                bDataWedgeInstalled = False
                p_sDataWedgeLocationFound = String.Empty
            End If

            ' Checking CE7 Established Default Location
            sError = "3.3"
            If (File.Exists(m_sDatawedgeForCE6PathProgram & m_sDataWedgeExecutableFile) = True) Then
                bDataWedgeInstalled = True

                p_sDataWedgeLocationFound = m_sDatawedgeForCE6PathProgram
                Return bDataWedgeInstalled
            Else
                bDataWedgeInstalled = False
                p_sDataWedgeLocationFound = String.Empty
            End If
        Catch ex As Exception
            bDataWedgeInstalled = False
            ' If this throws, the caller's sError is still empty, so Main shows
            ' "DataWedgeCustomizationLogic()" followed by this message.
            Throw New Exception("CheckDataWedgeInstallation(" & sError & ") unable to complete operation.", ex)

        End Try

        Return bDataWedgeInstalled
    End Function

    ''' <summary>
    ''' True only when the last InterChar element's text is non-empty and equal to the InterChar
    ''' value loaded from DWSettings.xml. A file without InterChar, or with an empty one, gives
    ''' False.
    ''' </summary>
    Private Function CheckDataWedgeXmlConfigFile(ByVal p_sSettingsFileWithPath As String) As Boolean
        Dim oXmlFile As System.Xml.XmlDocument = New System.Xml.XmlDocument()
        Dim oInterCharNodes As System.Xml.XmlNodeList
        Dim oInterCharElement As System.Xml.XmlElement

        Dim sTextNode As String = String.Empty

        Dim bResultIsOK As Boolean = False

        Try
            oXmlFile.Load(p_sSettingsFileWithPath)

            oInterCharNodes = oXmlFile.GetElementsByTagName("InterChar")

            ' Each pass overwrites sTextNode, so only the last InterChar element counts.
            For Each oInterCharElement In oInterCharNodes
                ' Keep reading with the values
                sTextNode = oInterCharElement.InnerText
            Next

            ' Lets check if the values are the same
            If (String.IsNullOrEmpty(sTextNode) = False) Then
                If (String.Compare(m_sDataWedgeSettingInterChar, sTextNode) = 0) Then
                    bResultIsOK = True
                End If
            End If
        Catch ex As Exception
            Throw New Exception("ReadDataWedgeXmlConfigFile() unable to complete operation.", ex)
        End Try

        Return bResultIsOK
    End Function

    ' v.158 - Phase 1
    Private Sub LoadDataWedgeSettings()
        ' Reads the first row of DWSettings.xml into the preferred-setting fields. Missing columns
        ' are added so the reads below see DBNull, which ToString turns into "". An empty value
        ' leaves the field as it was. m_sDataWedgeSettingLocation is set to the \Windows folder
        ' only when the file, its tables or its rows are missing.
        Dim oDataSet As DataSet = Nothing
        Dim sCurrentSection As String
        Dim oDataRow As DataRow = Nothing

        sCurrentSection = String.Empty

        Try
            ' Create a brand new DataSet
            sCurrentSection = "0"
            oDataSet = New DataSet

            sCurrentSection = "1"
            If (File.Exists(m_sApplicationDWSettingsXml) = True) Then

                sCurrentSection = "2"
                oDataSet.ReadXml(m_sApplicationDWSettingsXml)

                sCurrentSection = "3"
                If (oDataSet.Tables.Count() <> 0) Then

                    sCurrentSection = "4"
                    If (oDataSet.Tables(0).Rows.Count > 0) Then

                        sCurrentSection = "5"
                        oDataRow = oDataSet.Tables(0).Rows(0)

                        ' Check if the settings even exists
                        sCurrentSection = "6"
                        If (IsNothing(oDataSet.Tables(0).Columns("BeepFreq")) = True) Then
                            oDataSet.Tables(0).Columns.Add("BeepFreq")
                        End If
                        ' Store the settings
                        sCurrentSection += ".1"
                        If ((oDataRow.Item("BeepFreq")).ToString() <> "") Then
                            m_sDataWedgeSettingBeepFreq = CStr(oDataRow.Item("BeepFreq"))
                        End If


                        sCurrentSection = "7"
                        If (IsNothing(oDataSet.Tables(0).Columns("BeepTime")) = True) Then
                            oDataSet.Tables(0).Columns.Add("BeepTime")
                        End If
                        ' Store the settings
                        sCurrentSection += ".1"
                        If ((oDataRow.Item("BeepTime")).ToString() <> "") Then
                            m_sDataWedgeSettingBeepTime = CStr(oDataRow.Item("BeepTime"))
                        End If

                        sCurrentSection = "8"
                        If (IsNothing(oDataSet.Tables(0).Columns("BeepVol")) = True) Then
                            oDataSet.Tables(0).Columns.Add("BeepVol")
                        End If
                        ' Store the settings
                        sCurrentSection += ".1"
                        If ((oDataRow.Item("BeepVol")).ToString() <> "") Then
                            m_sDataWedgeSettingBeepVol = CStr(oDataRow.Item("BeepVol"))
                        End If

                        sCurrentSection = "9"
                        If (IsNothing(oDataSet.Tables(0).Columns("InterChar")) = True) Then
                            oDataSet.Tables(0).Columns.Add("InterChar")
                        End If
                        ' Store the settings
                        sCurrentSection += ".1"
                        If ((oDataRow.Item("InterChar")).ToString() <> "") Then
                            m_sDataWedgeSettingInterChar = CStr(oDataRow.Item("InterChar"))
                        End If

                        sCurrentSection = "10"
                        If (IsNothing(oDataSet.Tables(0).Columns("OverrideConfig")) = True) Then
                            oDataSet.Tables(0).Columns.Add("OverrideConfig")
                        End If
                        ' Store the settings
                        sCurrentSection += ".1"
                        If ((oDataRow.Item("OverrideConfig")).ToString() <> "") Then
                            ' CBool accepts "True", "False" or a number, with "0" as False. Other
                            ' text throws and is rethrown with section "10.1". An empty cell means
                            ' False.
                            m_bDataWedgeSettingOverrideConfig = CBool(oDataRow.Item("OverrideConfig"))
                        Else
                            m_bDataWedgeSettingOverrideConfig = False
                        End If

                        sCurrentSection = "11"

                    Else
                        ' We will go with default values
                        sCurrentSection = "12"
                        m_bDataWedgeSettingOverrideConfig = False
                        m_sDataWedgeSettingLocation = m_sDatawedgeForCE6PathWindows

                    End If ' Records found on first Table

                Else
                    ' Something went wrong, settings file is found, but it doesn't contain any tables
                    ' We will go with default values
                    sCurrentSection = "13"
                    m_bDataWedgeSettingOverrideConfig = False
                    m_sDataWedgeSettingLocation = m_sDatawedgeForCE6PathWindows

                End If ' Tables count

            Else
                ' Something went wrong, settings file is not found
                ' We will go with default values
                sCurrentSection = "14"
                m_bDataWedgeSettingOverrideConfig = False
                m_sDataWedgeSettingLocation = m_sDatawedgeForCE6PathWindows

            End If ' XML File Exists
        Catch ex As Exception
            Throw New Exception("LoadDataWedgeSettings(" & sCurrentSection & ")" & vbCrLf & ex.Message, ex)
        End Try
    End Sub
    '
    ' On latest Symbol devices root folder will be \Windows
    '
    Private Sub WriteDataWedgeConfigFile(ByVal p_sSettingsFileWithPath As String, ByVal p_sBeepFreq As String, ByVal p_sBeepTime As String, ByVal p_sBeepVol As String, ByVal p_sInterChar As String, ByVal p_bOverrideConfig As Boolean)
        ' Does nothing unless p_bOverrideConfig is True. In that case it replaces the profile file
        ' with a fixed scanner profile. Only the good-decode beeper frequency, time and volume and
        ' the keystroke InterChar come from the arguments.
        Dim sResult As String = String.Empty
        Dim sCurrentSection As String = String.Empty

        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            ' Checking if we should still write the file or not
            sCurrentSection = "1"
            If (p_bOverrideConfig = True) Then

                ' Delete the file first
                sCurrentSection = "2"
                If (File.Exists(p_sSettingsFileWithPath) = True) Then
                    sCurrentSection = "3"
                    File.Delete(p_sSettingsFileWithPath)
                End If

                sCurrentSection = "4"
                ' Argument values are inserted as raw text. They must not contain "<", ">" or "&",
                ' or the file is no longer valid XML.
                sResult = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "UTF-8" & Chr(34) & "?>" & _
                "<DWProfileConfig>" & _
                    "<PlugIns>" & _
                        "<Input>" & _
                            "<PlugIn id=" & Chr(34) & "SCANNER" & Chr(34) & ">" & _
                                "<Device id=" & Chr(34) & "0" & Chr(34) & " desc=" & Chr(34) & "SCN1:" & Chr(34) & ">" & _
                                    "<Enabled>1</Enabled>" & _
                                    "<Decoders/>" & _
                                    "<ReaderParams/>" & _
                                    "<ScanParams/>" & _
                                    "<InterfaceParams/>" & _
                                    "<SoftTrigger/>" & _
                                    "<Feedback>" & _
                                        "<UseLocalFeedback>0</UseLocalFeedback>" & _
                                        "<GoodDecode>" & _
                                            "<Beeper>" & _
                                                "<Enabled>1</Enabled>" & _
                                                "<Freq>" & p_sBeepFreq & "</Freq>" & _
                                                "<Time>" & p_sBeepTime & "</Time>" & _
                                                "<Volume>" & p_sBeepVol & "</Volume>" & _
                                            "</Beeper>" & _
                                            "<LED/>" & _
                                            "<WaveFile>" & _
                                                "<Enabled>0</Enabled>" & _
                                                "<File>\Windows\DataWedge\Wav\Decode_fast.wav</File>" & _
                                            "</WaveFile>" & _
                                        "</GoodDecode>" & _
                                        "<BadDecode>" & _
                                            "<Beeper>" & _
                                                "<Enabled>0</Enabled>" & _
                                                "<Freq>3500</Freq>" & _
                                                "<Time>300</Time>" & _
                                                "<Volume>3</Volume>" & _
                                            "</Beeper>" & _
                                            "<LED/>" & _
                                            "<WaveFile/>" & _
                                        "</BadDecode>" & _
                                    "</Feedback>" & _
                                "</Device>" & _
                            "</PlugIn>" & _
                            "<PlugIn id=" & Chr(34) & "SERIAL" & Chr(34) & " desc=" & Chr(34) & "Serial" & Chr(34) & "/>" & _
                            "<PlugIn id=" & Chr(34) & "MSR" & Chr(34) & " desc=" & Chr(34) & "MSR" & Chr(34) & "/>" & _
                        "</Input>" & _
                        "<Output>" & _
                            "<PlugIn id=" & Chr(34) & "KEYSTROKE" & Chr(34) & ">" & _
                                "<Keystroke>1</Keystroke>" & _
                                "<Escape>1</Escape>" & _
                                "<InterChar>" & p_sInterChar & "</InterChar>" & _
                                "<Keymap/>" & _
                                "<Feedback>" & _
                                    "<ReceiveData>" & _
                                        "<Beeper>" & _
                                            "<Enabled>0</Enabled>" & _
                                            "<Freq>3000</Freq>" & _
                                            "<Time>100</Time>" & _
                                            "<Volume>0</Volume>" & _
                                        "</Beeper>" & _
                                        "<LED>" & _
                                            "<Enabled>0</Enabled>" & _
                                            "<Time>1000</Time>" & _
                                        "</LED>" & _
                                        "<WaveFile/>" & _
                                    "</ReceiveData>" & _
                                    "<SendData>" & _
                                        "<Beeper/>" & _
                                        "<LED/>" & _
                                        "<WaveFile/>" & _
                                    "</SendData>" & _
                                "</Feedback>" & _
                            "</PlugIn>" & _
                            "<PlugIn id=" & Chr(34) & "CLIPBOARD" & Chr(34) & " desc=" & Chr(34) & "Clipboard" & Chr(34) & "/>" & _
                        "</Output>" & _
                        "<Process/>" & _
                    "</PlugIns>" & _
                    "<DataPaths>" & _
                        "<Path>" & _
                            "<Input>" & _
                                "<PlugIn id=" & Chr(34) & "SCANNER" & Chr(34) & "/>" & _
                            "</Input>" & _
                            "<Process>" & _
                                "<PlugIn id=" & Chr(34) & "ADFPLUGIN" & Chr(34) & ">" & _
                                    "<Enabled>0</Enabled>" & _
                                "</PlugIn>" & _
                                "<PlugIn id=" & Chr(34) & "PRFIXSUFIX" & Chr(34) & ">" & _
                                    "<Enabled>1</Enabled>" & _
                                "</PlugIn>" & _
                            "</Process>" & _
                            "<Output>" & _
                                "<PlugIn id=" & Chr(34) & "KEYSTROKE" & Chr(34) & "/>" & _
                            "</Output>" & _
                        "</Path>" & _
                    "</DataPaths>" & _
                    "<CaptureMode>0</CaptureMode>" & _
                "</DWProfileConfig>"

                sCurrentSection = "5"
                Dim oStream As FileStream = New FileStream(p_sSettingsFileWithPath, FileMode.Create)

                sCurrentSection = "6"

                sCurrentSection = "7"
                ' ASCII encoding writes any non-ASCII character as "?". For ASCII text this
                ' matches the UTF-8 declared in the header.
                Dim oTheBytes As Byte() = Text.Encoding.ASCII.GetBytes(sResult)

                sCurrentSection = "8"
                oStream.Write(oTheBytes, 0, oTheBytes.Length)

                sCurrentSection = "9"
                oStream.Close()
            End If ' Checking if we should write the file or not

        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = Cursors.Default

            Throw New Exception("WriteSettingsDataWedge(" & sCurrentSection & ")" & vbCrLf & ex.Message, ex)

        Finally
            System.Windows.Forms.Cursor.Current = Cursors.Default

        End Try
    End Sub

    ' v.158 - Phase 1
    Private Sub StartDataWedge(ByVal p_sDataWedgePathWithExecutable As String)
        ' Starts DataWedge only when no running process matches and the executable exists. Each
        ' process entry's ToString, uppercased, is compared with "DATAWEDGE.EXE". Errors are shown
        ' here and not rethrown, so Main still goes on to Login.
        Dim oProcess As ProcessEntry = Nothing
        Dim bDataWedgeAlreadyStarted As Boolean = False

        Try
            ' Iterate through all processes
            For Each oProcess In ProcessEntry.GetProcesses

                ' Check if DataWedge is already started
                If (oProcess.ToString().ToUpper() = UCase(m_sDataWedgeExecutableFile)) Then
                    bDataWedgeAlreadyStarted = True
                    Exit For
                End If

            Next oProcess

            ' Check if the file exists
            If (File.Exists(p_sDataWedgePathWithExecutable) = True) Then
                If (bDataWedgeAlreadyStarted = False) Then
                    System.Diagnostics.Process.Start(p_sDataWedgePathWithExecutable, "")
                End If
            End If


        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = Cursors.Default
            MsgBox("Error starting DataWedge: " & ex.Message, MsgBoxStyle.Critical, m_sVersion)

        Finally
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try
    End Sub

    ' v.158 - Phase 1
    Private Sub StopDataWedge()
        Dim oDataWedgeAPI As DataWedgeLib.DataWedgeAPI = Nothing

        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            oDataWedgeAPI = New DataWedgeLib.DataWedgeAPIClass

            ' There is no retry limit. The loop ends only when status reads 0 or a call throws,
            ' with a one-second pause between Stop calls.
            Do While oDataWedgeAPI.status <> 0
                oDataWedgeAPI.Stop()
                Threading.Thread.Sleep(1000)
            Loop
        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = Cursors.Default
            MsgBox("Error stoping DataWedge: " & ex.Message, MsgBoxStyle.Critical, m_sVersion)
        Finally
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try
    End Sub
End Module
