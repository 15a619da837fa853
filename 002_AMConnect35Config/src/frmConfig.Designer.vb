<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfig
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfig))
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnReset = New System.Windows.Forms.Button
        Me.DetailView1 = New Resco.Controls.DetailView.DetailView
        Me.spacer1 = New Resco.Controls.DetailView.Item
        Me.spacer2 = New Resco.Controls.DetailView.Item
        Me.spacer4 = New Resco.Controls.DetailView.Item
        Me.lblTitle = New Resco.Controls.DetailView.Item
        Me.txtServer = New Resco.Controls.DetailView.ItemTextBox
        Me.txtUser = New Resco.Controls.DetailView.ItemTextBox
        Me.txtPassword = New Resco.Controls.DetailView.ItemTextBox
        Me.txtRPassword = New Resco.Controls.DetailView.ItemTextBox
        Me.txtDomain = New Resco.Controls.DetailView.ItemTextBox
        Me.txtAltDrive = New Resco.Controls.DetailView.ItemTextBox
        Me.txtOS = New Resco.Controls.DetailView.ItemComboBox
        Me.txtDelay = New Resco.Controls.DetailView.ItemComboBox
        Me.spacer3 = New Resco.Controls.DetailView.Item
        Me.txtMacAddress = New Resco.Controls.DetailView.Item
        Me.SuspendLayout()
        '
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.Color.White
        Me.btnSave.Location = New System.Drawing.Point(100, 268)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(64, 20)
        Me.btnSave.TabIndex = 2
        Me.btnSave.Text = "Save"
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.Color.White
        Me.btnCancel.Location = New System.Drawing.Point(170, 268)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(64, 20)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Close"
        '
        'btnReset
        '
        Me.btnReset.BackColor = System.Drawing.Color.White
        Me.btnReset.Location = New System.Drawing.Point(30, 268)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(64, 20)
        Me.btnReset.TabIndex = 1
        Me.btnReset.Text = "Reset Pw"
        '
        'DetailView1
        '
        Me.DetailView1.BackColor = System.Drawing.SystemColors.Window
        Me.DetailView1.BackgroundImage = CType(resources.GetObject("DetailView1.BackgroundImage"), System.Drawing.Image)
        Me.DetailView1.Dock = System.Windows.Forms.DockStyle.Top
        Me.DetailView1.Items.Add(Me.spacer1)
        Me.DetailView1.Items.Add(Me.spacer2)
        Me.DetailView1.Items.Add(Me.spacer4)
        Me.DetailView1.Items.Add(Me.lblTitle)
        Me.DetailView1.Items.Add(Me.txtServer)
        Me.DetailView1.Items.Add(Me.txtUser)
        Me.DetailView1.Items.Add(Me.txtPassword)
        Me.DetailView1.Items.Add(Me.txtRPassword)
        Me.DetailView1.Items.Add(Me.txtDomain)
        Me.DetailView1.Items.Add(Me.txtAltDrive)
        Me.DetailView1.Items.Add(Me.txtOS)
        Me.DetailView1.Items.Add(Me.txtDelay)
        Me.DetailView1.Items.Add(Me.spacer3)
        Me.DetailView1.Items.Add(Me.txtMacAddress)
        Me.DetailView1.LabelWidth = 75
        Me.DetailView1.Location = New System.Drawing.Point(0, 0)
        Me.DetailView1.Name = "DetailView1"
        Me.DetailView1.Size = New System.Drawing.Size(240, 295)
        Me.DetailView1.TabIndex = 0
        Me.DetailView1.TabStop = False
        '
        'spacer1
        '
        Me.spacer1.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.spacer1.Name = "spacer1"
        '
        'spacer2
        '
        Me.spacer2.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.spacer2.Name = "spacer2"
        '
        'spacer4
        '
        Me.spacer4.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.spacer4.Name = "spacer4"
        '
        'lblTitle
        '
        Me.lblTitle.Height = 20
        Me.lblTitle.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.lblTitle.LabelFont = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Style = Resco.Controls.DetailView.RescoItemStyle.Header
        Me.lblTitle.Text = "Terminal Server Credentials"
        Me.lblTitle.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.lblTitle.TextFont = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        '
        'txtServer
        '
        Me.txtServer.Height = 18
        Me.txtServer.Label = "Server:"
        Me.txtServer.LabelAlignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtServer.LabelFont = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.TextFont = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        '
        'txtUser
        '
        Me.txtUser.Height = 18
        Me.txtUser.Label = "User:"
        Me.txtUser.LabelAlignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtUser.LabelFont = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.txtUser.Name = "txtUser"
        Me.txtUser.TextFont = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        '
        'txtPassword
        '
        Me.txtPassword.Height = 18
        Me.txtPassword.Label = "Password:"
        Me.txtPassword.LabelAlignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtPassword.LabelFont = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.TextFont = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        '
        'txtRPassword
        '
        Me.txtRPassword.Height = 18
        Me.txtRPassword.Label = "Retype Pwd:"
        Me.txtRPassword.LabelAlignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtRPassword.LabelFont = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.txtRPassword.Name = "txtRPassword"
        Me.txtRPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtRPassword.TextFont = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        '
        'txtDomain
        '
        Me.txtDomain.Height = 18
        Me.txtDomain.Label = "Domain:"
        Me.txtDomain.LabelAlignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtDomain.LabelFont = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.txtDomain.Name = "txtDomain"
        Me.txtDomain.TextFont = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        '
        'txtAltDrive
        '
        Me.txtAltDrive.Height = 18
        Me.txtAltDrive.Label = "Alt Drive:"
        Me.txtAltDrive.LabelAlignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtAltDrive.LabelFont = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.txtAltDrive.Name = "txtAltDrive"
        Me.txtAltDrive.Text = "C"
        Me.txtAltDrive.TextFont = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        '
        'txtOS
        '
        Me.txtOS.Height = 18
        Me.txtOS.Label = "Server OS:"
        Me.txtOS.LabelAlignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtOS.LabelFont = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.txtOS.Name = "txtOS"
        Me.txtOS.StringData = New String() {"32 Bit", "64 Bit"}
        Me.txtOS.TextFont = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        '
        'txtDelay
        '
        Me.txtDelay.Height = 18
        Me.txtDelay.Label = "Splash Delay:"
        Me.txtDelay.LabelAlignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtDelay.LabelFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txtDelay.Name = "txtDelay"
        Me.txtDelay.SelectedIndex = 0
        Me.txtDelay.StringData = New String() {"3", "6", "9", "12"}
        Me.txtDelay.Text = "3"
        Me.txtDelay.TextFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txtDelay.Visible = False
        '
        'spacer3
        '
        Me.spacer3.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.spacer3.Name = "spacer3"
        '
        'txtMacAddress
        '
        Me.txtMacAddress.Height = 18
        Me.txtMacAddress.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.txtMacAddress.Label = "Device ID:"
        Me.txtMacAddress.LabelAlignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtMacAddress.LabelFont = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.txtMacAddress.Name = "txtMacAddress"
        Me.txtMacAddress.TextFont = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        '
        'frmConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(240, 295)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnReset)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.DetailView1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfig"
        Me.Text = "Configure AMConnect"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents DetailView1 As Resco.Controls.DetailView.DetailView
    Friend WithEvents spacer1 As Resco.Controls.DetailView.Item
    Friend WithEvents spacer2 As Resco.Controls.DetailView.Item
    Friend WithEvents spacer4 As Resco.Controls.DetailView.Item
    Friend WithEvents lblTitle As Resco.Controls.DetailView.Item
    Friend WithEvents txtServer As Resco.Controls.DetailView.ItemTextBox
    Friend WithEvents txtUser As Resco.Controls.DetailView.ItemTextBox
    Friend WithEvents txtPassword As Resco.Controls.DetailView.ItemTextBox
    Friend WithEvents txtRPassword As Resco.Controls.DetailView.ItemTextBox
    Friend WithEvents txtDomain As Resco.Controls.DetailView.ItemTextBox
    Friend WithEvents txtAltDrive As Resco.Controls.DetailView.ItemTextBox
    Friend WithEvents txtOS As Resco.Controls.DetailView.ItemComboBox
    Friend WithEvents txtDelay As Resco.Controls.DetailView.ItemComboBox
    Friend WithEvents spacer3 As Resco.Controls.DetailView.Item
    Friend WithEvents txtMacAddress As Resco.Controls.DetailView.Item

End Class
