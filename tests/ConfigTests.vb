''' <summary>
''' The connection settings screen, 002_AMConnect35Config's frmConfig.
''' </summary>
Public Class ConfigTests
    Inherits HandheldTests
    ''' <summary>
    ''' Path of the file the screen saves to and loads from. The save tests read it back with
    ''' ReadSettings, and the refused-save cases require it not to exist afterwards.
    ''' </summary>
    Private Const m_sSettingsXml As String = "/Application/WMSettings.xml"

    ''' <summary>
    ''' Looks up a row of the form's DetailView1 by its Name, using the collection's name indexer.
    ''' An unknown name gives Nothing, so a misspelled row name surfaces in the caller as a null
    ''' reference rather than here.
    ''' </summary>
    Private Shared Function Row(ByVal p_oForm As Form, ByVal p_sName As String) As Resco.Controls.DetailView.Item
        Return DirectCast(GetMember(p_oForm, "DetailView1"), Resco.Controls.DetailView.DetailView).Items(p_sName)
    End Function

    ''' <summary>
    ''' Runs frmConfig.Main through RunMain, with a callback that receives the open form, collects
    ''' its rows and adds one extra key. The returned texts are the messages shown during the run
    ''' (compare the save tests' expected lists), so an empty list means opening showed no message.
    ''' </summary>
    Private Shared Function OpenAndRead() As Dictionary(Of String, String)
        Dim oRows As Dictionary(Of String, String) = Nothing
        Dim oTexts As List(Of String) = RunMain(AddressOf AMConnect35Config.frmConfig.Main, "frmConfig",
            Sub(oForm As Form)
                oRows = Rows(oForm)
                ' Records the txtOS row's DropDownStyle by name, so a test can check whether the
                ' operating-system combo accepts typing. The cast throws if txtOS is not a combo
                ' row.
                oRows("OS style") = DirectCast(Row(oForm, "txtOS"), Resco.Controls.DetailView.ItemComboBox).DropDownStyle.ToString()
            End Sub)
        Assert.Empty(oTexts)
        Return oRows
    End Function

    ''' <summary>
    ''' Sets each credential row's control, not the row item, so the value reaches the row the way
    ''' typing would: through the control's change event.
    ''' </summary>
    Private Shared Sub Fill(ByVal p_oForm As Form, ByVal p_sServer As String, ByVal p_sUser As String, ByVal p_sPassword As String, ByVal p_sRetype As String)
        RowControl(p_oForm, "txtServer").Text = p_sServer
        RowControl(p_oForm, "txtUser").Text = p_sUser
        RowControl(p_oForm, "txtPassword").Text = p_sPassword
        RowControl(p_oForm, "txtRPassword").Text = p_sRetype
    End Sub

    <Fact>
    Public Sub Open_WithoutSettingsFile_FillsDeviceIdAndDefaults()
        Dim oRows As Dictionary(Of String, String) = OpenAndRead()

        ' Each byte is two uppercase hex digits joined by hyphens, as in "00-11-22-33-44-55", and
        ' the pattern needs at least two bytes.
        Assert.Matches("^([0-9A-F]{2}-)+[0-9A-F]{2}$", oRows("txtMacAddress"))
        Assert.Equal("C", oRows("txtAltDrive"))
        Assert.Equal("fenbenex", oRows("txtUser"))
        Assert.Equal("txtServer", oRows("Focus"))
        Assert.Equal("DropDownList", oRows("OS style"))
    End Sub

    <Fact>
    Public Sub Open_FileWithoutOsDelayOrAltDrive_LoadsDefaults()
        ' The file has no OS, Delay or AltDrive values, so the assertions below check the defaults
        ' the screen fills in for them: "C", "32 Bit" and "3".
        WriteSettings(m_sSettingsXml, New Dictionary(Of String, String) From {
            {"Server", "rds01"}, {"User", "jsmith"}, {"Password", "pw"}, {"Domain", "CORP"}, {"MacAddress", "00-11-22-33-44-55"}})

        Dim oRows As Dictionary(Of String, String) = OpenAndRead()

        Assert.Equal("rds01", oRows("txtServer"))
        Assert.Equal("jsmith", oRows("txtUser"))
        ' The retype row is loaded with the stored Password as well, so a reopened screen passes
        ' the passwords-match check unchanged.
        Assert.Equal("pw", oRows("txtRPassword"))
        Assert.Equal("C", oRows("txtAltDrive"))
        Assert.Equal("32 Bit", oRows("txtOS"))
        Assert.Equal("3", oRows("txtDelay"))
        Assert.Equal("00-11-22-33-44-55", oRows("txtMacAddress"))
    End Sub

    <Fact>
    Public Sub Save_WritesSettingsThatLoadBack()
        Dim oTexts As List(Of String) = RunUi(
            Sub()
                Dim oForm As New AMConnect35Config.frmConfig()
                oForm.Show()
                Fill(oForm, "rds01:3390", "jsmith", "secret", "secret")
                RowControl(oForm, "txtDomain").Text = "CORP"
                RowControl(oForm, "txtAltDrive").Text = "D"
                ' Index 1 is the entry that reads back as "64 Bit" after reopening.
                DirectCast(RowControl(oForm, "txtOS"), ComboBox).SelectedIndex = 1
                Click(oForm, "btnSave")
                Assert.True(oForm.IsDisposed)
            End Sub)

        ' Exactly one message, so no validation message came before the success text.
        Assert.Equal({"Settings successfully saved."}, oTexts)
        Dim oRow As DataRow = ReadSettings(m_sSettingsXml)
        Assert.Equal("Settings", oRow.Table.TableName)
        ' The password must not appear as plain text in the file, yet it reads back as "secret" on
        ' reopening. The screen therefore stores it in some form that loading turns back.
        Assert.DoesNotContain("secret", File.ReadAllText(m_sSettingsXml))
        ' Delay was never set on the screen, so the saved "3" is the default value being written
        ' out.
        Assert.Equal("3", oRow("Delay"))
        Dim oRows As Dictionary(Of String, String) = OpenAndRead()
        Assert.Equal("rds01:3390", oRows("txtServer"))
        Assert.Equal("jsmith", oRows("txtUser"))
        Assert.Equal("secret", oRows("txtRPassword"))
        Assert.Equal("CORP", oRows("txtDomain"))
        Assert.Equal("D", oRows("txtAltDrive"))
        Assert.Equal("64 Bit", oRows("txtOS"))
        ' The MAC address the screen wrote must be the one it shows on reopening.
        Assert.Equal(oRow("MacAddress"), oRows("txtMacAddress"))
    End Sub

    <Fact>
    Public Sub Save_EachValidationStop_ShowsItsMessageAndWritesNothing()
        ' Each case lists server, user, password, retype and the expected message. Each case
        ' breaks only one rule, and exactly one message is expected, so a save must stop at the
        ' first failed check.
        Dim oCases As String()() = {
            New String() {"", "jsmith", "pw", "pw", "Please specify a Server"},
            New String() {"rds01", "", "pw", "pw", "Please specify a User"},
            New String() {"rds01", "jsmith", "", "", "Please specify a Password"},
            New String() {"rds01", "jsmith", "pw", "wp", "Passwords do not match"}}
        For Each sCase As String() In oCases
            Dim oTexts As List(Of String) = RunUi(
                Sub()
                    Dim oForm As New AMConnect35Config.frmConfig()
                    oForm.Show()
                    Fill(oForm, sCase(0), sCase(1), sCase(2), sCase(3))
                    Click(oForm, "btnSave")
                    ' The form must stay open after a refused save; the case's message labels the
                    ' failure. It is then closed so the run can end.
                    Assert.False(oForm.IsDisposed, sCase(4))
                    oForm.Close()
                End Sub)

            Assert.Equal({sCase(4)}, oTexts)
            Assert.False(File.Exists(m_sSettingsXml), sCase(4))
        Next
    End Sub

    <Fact>
    Public Sub ResetPw_PutsTheDefaultPasswordInBothRows()
        RunUi(Sub()
                  Dim oForm As New AMConnect35Config.frmConfig()
                  oForm.Show()
                  ' Password "a" and retype "b" differ on purpose. After the reset, both rows must
                  ' hold the same value, and it must be something other than "a".
                  Fill(oForm, "rds01", "jsmith", "a", "b")
                  Click(oForm, "btnReset")
                  Assert.NotEqual("a", Row(oForm, "txtPassword").Text)
                  Assert.Equal(Row(oForm, "txtPassword").Text, Row(oForm, "txtRPassword").Text)
                  oForm.Close()
              End Sub)
    End Sub

    <Fact>
    Public Sub Keys_MoveTheFocusAndEscapeCloses()
        RunUi(Sub()
                  Dim oForm As New AMConnect35Config.frmConfig()
                  oForm.Show()
                  ' Lets queued window messages run, so the form's initial focus is set before any
                  ' key is released.
                  Application.DoEvents()
                  Dim oView As Resco.Controls.DetailView.DetailView = GetMember(oForm, "DetailView1")

                  ' Down and Enter each move the selection to the next row, Up moves it back one
                  ' row, and Escape closes the form.
                  ReleaseKey(oForm, "txtServer", Keys.Down)
                  Assert.Equal("txtUser", oView.SelectedItem.Name)
                  ReleaseKey(oForm, "txtUser", Keys.Enter)
                  Assert.Equal("txtPassword", oView.SelectedItem.Name)
                  ReleaseKey(oForm, "txtPassword", Keys.Up)
                  Assert.Equal("txtUser", oView.SelectedItem.Name)
                  ReleaseKey(oForm, "txtUser", Keys.Escape)
                  Assert.True(oForm.IsDisposed)
              End Sub)
    End Sub

    <Fact>
    Public Sub Close_DisposesTheViewAndClosesTheScreen()
        RunUi(Sub()
                  Dim oForm As New AMConnect35Config.frmConfig()
                  oForm.Show()
                  Click(oForm, "btnCancel")
                  Assert.True(oForm.IsDisposed)
                  ' After Cancel the form must both be disposed and have cleared its DetailView1
                  ' field.
                  Assert.Null(GetMember(oForm, "DetailView1"))
              End Sub)
    End Sub
End Class
