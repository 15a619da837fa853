Imports OpenNETCF.Net


''' <summary>
''' Form that loads connection settings from an XML file into a detail view, lets the user edit and
''' validate them, and writes them back to the same file.
''' </summary>
Public Class frmConfig
    ''' <summary>
    ''' Filled in on Load and used as the caption of the save and validation message boxes, so it is
    ''' empty until the form has loaded.
    ''' </summary>
    Private m_sVersion As String = String.Empty    'Version info
    ''' <summary>
    ''' Absolute device path shared by ActionLoad and WriteSettings, so what is saved is what the
    ''' next load reads.
    ''' </summary>
    Private Const m_sApplicationWMSettingsXml As String = "\Application\WMSettings.xml"

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Runs the default form instance; the message loop ends when ActionExit closes the form.
    ''' </summary>
    Public Shared Sub Main()
        Application.Run(My.Forms.frmConfig)
    End Sub

    Private Sub frmConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m_sVersion = "v" & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString
        ActionLoad()
    End Sub

    ''' <summary>
    ''' Escape on the Save button cancels just as it does inside the detail view, so the user can
    ''' leave from either place focus can be.
    ''' </summary>
    Private Sub btnSave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnSave.KeyDown
        If e.KeyCode = Keys.Escape Then
            btnCancel_Click(sender, e)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Enter and Down move forward through Server, User, Password, RPassword, Domain, AltDrive, OS,
    ''' Delay and then the Save button; Up moves back one item. Escape cancels.
    ''' </summary>
    Private Sub DetailView1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DetailView1.KeyUp
        'Tab navigation
        Dim sCurrentFocus As String
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Down Then
            sCurrentFocus = String.Empty
            ' Nothing moves unless the view itself has focus and an item is selected, but the key
            ' is still marked handled below.
            If DetailView1.Focused AndAlso Not DetailView1.SelectedItem Is Nothing Then
                sCurrentFocus = DetailView1.SelectedItem.Name
                Select Case sCurrentFocus
                    Case "txtServer"
                        DetailView1.Items("txtUser").SetFocus()
                    Case "txtUser"
                        DetailView1.Items("txtPassword").SetFocus()
                    Case "txtPassword"
                        DetailView1.Items("txtRPassword").SetFocus()
                    Case "txtRPassword"
                        DetailView1.Items("txtDomain").SetFocus()
                    Case "txtDomain"
                        DetailView1.Items("txtAltDrive").SetFocus()
                    Case "txtAltDrive"
                        DetailView1.Items("txtOS").SetFocus()
                    Case "txtOS"
                        ' The last step inside the view goes through the form field rather than a
                        ' lookup by name in Items.
                        txtDelay.SetFocus()
                    Case "txtDelay"
                        ' Delay is the last item, so moving forward leaves the view for the Save
                        ' button.
                        btnSave.Focus()
                End Select
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.Up Then
            sCurrentFocus = String.Empty
            If DetailView1.Focused AndAlso Not DetailView1.SelectedItem Is Nothing Then
                sCurrentFocus = DetailView1.SelectedItem.Name
                Select Case sCurrentFocus
                    Case "txtServer"
                        ' Up on the first item focuses it again, so the order does not wrap to the
                        ' bottom.
                        DetailView1.Items("txtServer").SetFocus()
                    Case "txtUser"
                        DetailView1.Items("txtServer").SetFocus()
                    Case "txtPassword"
                        DetailView1.Items("txtUser").SetFocus()
                    Case "txtRPassword"
                        DetailView1.Items("txtPassword").SetFocus()
                    Case "txtDomain"
                        DetailView1.Items("txtRPassword").SetFocus()
                    Case "txtAltDrive"
                        DetailView1.Items("txtDomain").SetFocus()
                    Case "txtOS"
                        DetailView1.Items("txtAltDrive").SetFocus()
                    Case "txtDelay"
                        ' Mirrors the forward step from OS to Delay.
                        txtOS.SetFocus()
                End Select
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.Escape Then
            ' Leaves the form without saving.
            btnCancel_Click(sender, e)
            e.Handled = True
        End If
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' bValid starts True, and only a validation stop in ActionSave sets it to False. If the
        ' write throws, the error box is shown and the Finally block still closes the form.
        Dim bValid As Boolean = True
        Try
            bValid = Me.ActionSave()
            If bValid Then MsgBox("Settings successfully saved.", MsgBoxStyle.Information, m_sVersion)
        Catch ex As Exception
            MsgBox("Error while attempting to save." & ControlChars.CrLf & ex.ToString, MsgBoxStyle.Critical)
        Finally
            'A validation stop leaves the screen open to correct the input
            If bValid Then btnCancel_Click(sender, e)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.ActionExit()
    End Sub

    ''' <summary>
    ''' Marks every key press handled, so the box this is attached to takes no typed input.
    ''' </summary>
    Private Sub txtTitle_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Both password boxes get the same fixed text, so the match check in ActionSave passes after a
    ''' reset.
    ''' </summary>
    Private Sub btnReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReset.Click
        DetailView1.Items("txtPassword").Text = "<default-password>"
        DetailView1.Items("txtRPassword").Text = "<default-password>"
    End Sub

#End Region

#Region "Actions"

    'Nav buttons
    Private Sub ActionExit()
        ' The view is disposed and cleared before closing, so no handler may use DetailView1 once
        ' this has run.
        DetailView1.Dispose()
        DetailView1 = Nothing
        Me.Close()
    End Sub

    ''' <summary>
    ''' Checks run in order: Server, User and Password must not be empty, then Password must equal
    ''' the repeat. The first failure shows a message and returns False without writing. Write
    ''' errors are wrapped and rethrown for btnSave_Click to report.
    ''' </summary>
    Private Function ActionSave() As Boolean
        If DetailView1.Items("txtServer").Text = "" Then
            MessageBox.Show("Please specify a Server", m_sVersion, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Return False
        End If
        If DetailView1.Items("txtUser").Text = "" Then
            MessageBox.Show("Please specify a User", m_sVersion, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Return False
        End If
        If DetailView1.Items("txtPassword").Text = "" Then
            MessageBox.Show("Please specify a Password", m_sVersion, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Return False
        End If
        ' The comparison is on the text of the two boxes, so a password loaded by ActionLoad
        ' passes because the repeat box was copied from it.
        If DetailView1.Items("txtPassword").Text <> DetailView1.Items("txtRPassword").Text Then
            MessageBox.Show("Passwords do not match", m_sVersion, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Return False
        End If
        'THESE ARE NOT USED ANYMORE!!! leave them for now 

        If DetailView1.Items("txtDelay").Text = "" Then
            ' The default delay is written into the box itself, so WriteSettings saves "3" and the
            ' screen shows it too.
            DetailView1.Items("txtDelay").Text = "3"
        End If

        Try
            'Write settings 
            WriteSettings()

        Catch ex As Exception
            ' btnSave_Click prints ex.ToString, which includes this inner exception.
            Throw New Exception("ActionSave() unable to complete operation.", ex)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Builds a dataset with one table and one row from the current boxes and writes it as XML.
    ''' BeepFreq, BeepTime, BeepVol and InterChar get columns but are given no value in this row.
    ''' </summary>
    Public Sub WriteSettings() 'Public to use for unit and scenario testing
        Dim ds As DataSet = Nothing
        Dim dr As DataRow = Nothing
        Try
            ' The wait cursor is reset in both the Catch and the Finally blocks, so it never stays
            ' on after a failure.
            Cursor.Current = Cursors.WaitCursor
            'Load dataset
            ds = New DataSet
            ' The table is created here but ActionLoad reads it back by index 0, not by this name.
            ds.Tables.Add("Settings")
            ds.Tables(0).Columns.Add("Server")
            ds.Tables(0).Columns.Add("User")
            ds.Tables(0).Columns.Add("Password")
            ds.Tables(0).Columns.Add("Domain")
            ds.Tables(0).Columns.Add("AltDrive")
            ds.Tables(0).Columns.Add("OS")
            ds.Tables(0).Columns.Add("Delay")
            ds.Tables(0).Columns.Add("MacAddress")
            ds.Tables(0).Columns.Add("BeepFreq")
            ds.Tables(0).Columns.Add("BeepTime")
            ds.Tables(0).Columns.Add("BeepVol")
            ds.Tables(0).Columns.Add("InterChar")

            ' All columns are untyped, so each value is stored and read back as a string.
            dr = ds.Tables(0).NewRow
            dr("Server") = DetailView1.Items("txtServer").Text
            dr("User") = DetailView1.Items("txtUser").Text
            ' The file holds the protected, Base64 form of the password, never the text as typed.
            dr("Password") = ProtectPassword(DetailView1.Items("txtPassword").Text)
            dr("Domain") = DetailView1.Items("txtDomain").Text
            dr("AltDrive") = DetailView1.Items("txtAltDrive").Text
            dr("OS") = DetailView1.Items("txtOS").Text
            dr("Delay") = DetailView1.Items("txtDelay").Text

            ' The MAC box is saved as shown. ActionLoad only queries the adapters when the file
            ' has no MAC value.
            dr("MacAddress") = DetailView1.Items("txtMacAddress").Text
            ds.Tables(0).Rows.Add(dr)
            ' DataSet.WriteXml replaces the whole file. No schema is written, so ActionLoad relies
            ' on XmlReadMode.Auto to infer the columns.
            ds.WriteXml(m_sApplicationWMSettingsXml)

        Catch ex As Exception
            Cursor.Current = Cursors.Default
            Throw New Exception("WriteSettings() unable to complete operation.", ex)
        Finally
            Cursor.Current = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Scans the network adapters and returns the MAC of the last qualifying one as dash-separated
    ''' hex, or "Invalid" when there are no adapters or none qualify. Any error is wrapped and
    ''' rethrown.
    ''' </summary>
    Public Function GetMacAddress() As String
        ' Mac Address id the one in the device when it came new it is different from the 
        ' handheld bar code one or the windows mobile ID usually.
        ' # This sub is used by the login form and when connecting to the server token to the sever.
        ' # will add this mac at the 'from' field when sending files to the server.

        Dim sMacAddress As String = String.Empty
        Dim i As Integer = 0
        Dim adapts As AdapterCollection = Nothing

        Try
            ' This sentinel has eight byte pairs, while a six-byte MAC formats to six pairs, so a
            ' real address can never equal it.
            sMacAddress = "00-00-00-00-00-00-00-00"
            'For mobiles only 
            adapts = Networking.GetAdapters
            If (adapts.Count > 0) Then
                For i = 0 To adapts.Count - 1
                    'added ethernet for W7 phones
                    If Not BitConverter.ToString(adapts(i).MacAddress) = "00-00-00-00-00-00" And Not adapts(i).CurrentIpAddress.ToString = "0.0.0.0" And (adapts(i).Type = AdapterType.Ethernet Or (adapts(i).Type = AdapterType.Wireless And Environment.OSVersion.Version.Major = 7)) Then

                        ' For example, bytes {0,1,2,3,4,5} give "00-01-02-03-04-05".
                        sMacAddress = BitConverter.ToString(adapts(i).MacAddress)
                    End If
                Next
            Else
                'To use in laptops without wireless card for testing scripts in windows
                sMacAddress = "Invalid"
            End If
            ' If no adapter qualified, the sentinel is still in place and is reported as
            ' "Invalid".
            If sMacAddress = "00-00-00-00-00-00-00-00" Then sMacAddress = "Invalid"

        Catch ex As Exception
            Throw New Exception("GetMacAddress() unable to complete operation.", ex)
        End Try
        Return sMacAddress
    End Function

    'The password is kept in the settings file protected for this user (DPAPI)
    Private Function ProtectPassword(ByVal p_sPassword As String) As String
        ' UTF-8 bytes are protected with DPAPI in CurrentUser scope with no extra entropy, then
        ' Base64 encoded so they fit in the XML text. Only the same Windows user can reverse this.
        Return Convert.ToBase64String(System.Security.Cryptography.ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(p_sPassword), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser))
    End Function

    'A file saved before the password was protected holds it as typed
    Private Function UnprotectPassword(ByVal p_sPassword As String) As String
        Try
            ' Any failure, whether bad Base64 or a blob DPAPI rejects, returns the stored text
            ' unchanged, so such a value loads as the password itself.
            Return System.Text.Encoding.UTF8.GetString(System.Security.Cryptography.ProtectedData.Unprotect(Convert.FromBase64String(p_sPassword), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser))
        Catch ex As Exception
            Return p_sPassword
        End Try
    End Function

    Private Sub ActionLoad()
        Dim ds As DataSet = Nothing
        Dim dr As DataRow = Nothing
        Try
            ds = New DataSet
            ' When there is no file, the Else branch fills first-run defaults instead.
            If System.IO.File.Exists(m_sApplicationWMSettingsXml) = True Then
                ds.ReadXml(m_sApplicationWMSettingsXml, XmlReadMode.Auto)
                ' An empty file or table returns at once, which also skips the user default, the
                ' OS combo style and the initial focus below.
                If ds.Tables.Count = 0 Then
                    Return
                End If
                If ds.Tables(0).Rows.Count = 0 Then
                    Return
                End If

                ' Columns missing from the file are added so the lookups below do not throw. Added
                ' columns hold DBNull, whose ToString is "", so they take the default branches.
                If IsNothing(ds.Tables(0).Columns("OS")) Then
                    ds.Tables(0).Columns.Add("OS")
                End If
                If IsNothing(ds.Tables(0).Columns("Delay")) Then
                    ds.Tables(0).Columns.Add("Delay")
                End If
                If IsNothing(ds.Tables(0).Columns("AltDrive")) Then
                    ds.Tables(0).Columns.Add("AltDrive")
                End If
                If IsNothing(ds.Tables(0).Columns("MacAddress")) Then
                    ds.Tables(0).Columns.Add("MacAddress")
                End If

                If IsNothing(ds.Tables(0).Columns("BeepFreq")) Then
                    ds.Tables(0).Columns.Add("BeepFreq")
                End If
                If IsNothing(ds.Tables(0).Columns("BeepTime")) Then
                    ds.Tables(0).Columns.Add("BeepTime")
                End If
                If IsNothing(ds.Tables(0).Columns("BeepVol")) Then
                    ds.Tables(0).Columns.Add("BeepVol")
                End If
                If IsNothing(ds.Tables(0).Columns("InterChar")) Then
                    ds.Tables(0).Columns.Add("InterChar")
                End If

                ' Only the first row is read, matching the single row that WriteSettings writes.
                dr = ds.Tables(0).Rows(0) 'Use First row
                ' Server, User, Password and Domain have no fallback. A missing column or DBNull
                ' here throws, the Catch reports it, and later boxes stay unfilled.
                DetailView1.Items("txtServer").Text = CStr(dr("Server"))
                DetailView1.Items("txtUser").Text = CStr(dr("User"))
                DetailView1.Items("txtPassword").Text = UnprotectPassword(CStr(dr("Password")))
                ' The repeat box is copied so a loaded password passes the match check without
                ' retyping.
                DetailView1.Items("txtRPassword").Text = DetailView1.Items("txtPassword").Text
                DetailView1.Items("txtDomain").Text = CStr(dr("Domain"))
                If dr("AltDrive").ToString = "" Then
                    DetailView1.Items("txtAltDrive").Text = "C"
                Else
                    DetailView1.Items("txtAltDrive").Text = CStr(dr("AltDrive"))
                End If
                If dr("Delay").ToString = "" Then
                    ' The Delay item is set through Value, not Text. The default "3" matches the
                    ' one ActionSave writes.
                    DetailView1.Items("txtDelay").Value = "3"
                Else
                    DetailView1.Items("txtDelay").Value = dr("Delay")
                End If
                If dr("OS").ToString = "" Then
                    DetailView1.Items("txtOS").Text = "32 Bit"
                Else
                    DetailView1.Items("txtOS").Text = CStr(dr("OS"))
                End If
                If dr("MacAddress").ToString = "" Then
                    ' The adapters are queried only when the file has no MAC, so a saved value is
                    ' kept across loads.
                    DetailView1.Items("txtMacAddress").Text = GetMacAddress()
                Else
                    DetailView1.Items("txtMacAddress").Text = CStr(dr("MacAddress"))
                End If

            Else
                'Initial settings
                DetailView1.Items("txtMacAddress").Text = GetMacAddress()
                ' First run gets only the MAC and the default drive letter. The remaining boxes
                ' stay empty until the user fills them.
                DetailView1.Items("txtAltDrive").Text = "C"

            End If
            'Set default only if values are not loaded
            If DetailView1.Items("txtServer").Text = "" And DetailView1.Items("txtUser").Text = "" And DetailView1.Items("txtPassword").Text = "" Then
                DetailView1.Items("txtUser").Text = "fenbenex"
            End If
            ' DropDownList limits OS to the listed entries, so free text cannot be typed.
            DirectCast(DetailView1.Items("txtOS"), Resco.Controls.DetailView.ItemComboBox).DropDownStyle = Resco.Controls.DetailView.RescoComboBoxStyle.DropDownList
            ' Focus starts on Server, the first item in the key navigation order.
            DetailView1.Items("txtServer").SetFocus()
        Catch ex As Exception
            ' The error is shown and the form stays open with whatever boxes were filled before
            ' the failure.
            MsgBox("Error while loading settings: " & ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub

#End Region

End Class
