<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDWConfig
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDWConfig))
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.DetailView1 = New Resco.Controls.DetailView.DetailView
        Me.spacer1 = New Resco.Controls.DetailView.Item
        Me.spacer21 = New Resco.Controls.DetailView.Item
        Me.spacer22 = New Resco.Controls.DetailView.Item
        Me.lblTitle21 = New Resco.Controls.DetailView.Item
        Me.txtBeepFreq = New Resco.Controls.DetailView.ItemTextBox
        Me.txtBeepTime = New Resco.Controls.DetailView.ItemTextBox
        Me.txtBeepVol = New Resco.Controls.DetailView.ItemComboBox
        Me.txtInterChar = New Resco.Controls.DetailView.ItemComboBox
        Me.cmbDataWedgeLocation = New Resco.Controls.DetailView.ItemComboBox
        Me.SuspendLayout()
        '
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.Color.White
        Me.btnSave.Location = New System.Drawing.Point(100, 268)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(64, 20)
        Me.btnSave.TabIndex = 1
        Me.btnSave.Text = "Save"
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.Color.White
        Me.btnCancel.Location = New System.Drawing.Point(170, 268)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(64, 20)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Close"
        '
        'DetailView1
        '
        Me.DetailView1.BackColor = System.Drawing.SystemColors.Window
        Me.DetailView1.BackgroundImage = CType(resources.GetObject("DetailView1.BackgroundImage"), System.Drawing.Image)
        Me.DetailView1.Dock = System.Windows.Forms.DockStyle.Top
        Me.DetailView1.Items.Add(Me.spacer1)
        Me.DetailView1.Items.Add(Me.spacer21)
        Me.DetailView1.Items.Add(Me.spacer22)
        Me.DetailView1.Items.Add(Me.lblTitle21)
        Me.DetailView1.Items.Add(Me.txtBeepFreq)
        Me.DetailView1.Items.Add(Me.txtBeepTime)
        Me.DetailView1.Items.Add(Me.txtBeepVol)
        Me.DetailView1.Items.Add(Me.txtInterChar)
        Me.DetailView1.Items.Add(Me.cmbDataWedgeLocation)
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
        'spacer21
        '
        Me.spacer21.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.spacer21.Name = "spacer21"
        '
        'spacer22
        '
        Me.spacer22.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.spacer22.Name = "spacer22"
        '
        'lblTitle21
        '
        Me.lblTitle21.Height = 20
        Me.lblTitle21.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.lblTitle21.LabelFont = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.lblTitle21.Name = "lblTitle21"
        Me.lblTitle21.Style = Resco.Controls.DetailView.RescoItemStyle.Header
        Me.lblTitle21.Text = "DataWedge Settings"
        Me.lblTitle21.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.lblTitle21.TextFont = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        '
        'txtBeepFreq
        '
        Me.txtBeepFreq.Height = 18
        Me.txtBeepFreq.Label = "Beep Freq:"
        Me.txtBeepFreq.LabelAlignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtBeepFreq.LabelFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txtBeepFreq.Name = "txtBeepFreq"
        Me.txtBeepFreq.Text = "2000"
        Me.txtBeepFreq.TextFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        '
        'txtBeepTime
        '
        Me.txtBeepTime.Height = 18
        Me.txtBeepTime.Label = "Beep Time:"
        Me.txtBeepTime.LabelAlignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtBeepTime.LabelFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txtBeepTime.Name = "txtBeepTime"
        Me.txtBeepTime.Text = "200"
        Me.txtBeepTime.TextFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        '
        'txtBeepVol
        '
        Me.txtBeepVol.Height = 18
        Me.txtBeepVol.Label = "Beep Vol:"
        Me.txtBeepVol.LabelAlignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtBeepVol.LabelFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txtBeepVol.Name = "txtBeepVol"
        Me.txtBeepVol.SelectedIndex = 2
        Me.txtBeepVol.StringData = New String() {"1", "2", "3"}
        Me.txtBeepVol.Text = "3"
        Me.txtBeepVol.TextFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        '
        'txtInterChar
        '
        Me.txtInterChar.Height = 18
        Me.txtInterChar.Label = "Char Delay:"
        Me.txtInterChar.LabelAlignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtInterChar.LabelFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txtInterChar.Name = "txtInterChar"
        Me.txtInterChar.SelectedIndex = 0
        Me.txtInterChar.StringData = New String() {"35", "45", "55"}
        Me.txtInterChar.Text = "35"
        Me.txtInterChar.TextFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        '
        'cmbDataWedgeLocation
        '
        Me.cmbDataWedgeLocation.DropDownStyle = Resco.Controls.DetailView.RescoComboBoxStyle.DropDownList
        Me.cmbDataWedgeLocation.Enabled = False
        Me.cmbDataWedgeLocation.Height = 18
        Me.cmbDataWedgeLocation.Label = "Location:"
        Me.cmbDataWedgeLocation.LabelAlignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.cmbDataWedgeLocation.LabelFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmbDataWedgeLocation.Name = "cmbDataWedgeLocation"
        Me.cmbDataWedgeLocation.SelectedIndex = 0
        Me.cmbDataWedgeLocation.StringData = New String() {m_sDatawedgeForCE6PathWindows, m_sDatawedgeForCE6PathProgram, m_sDatawedgeForCE6PathApplication}
        Me.cmbDataWedgeLocation.Text = m_sDatawedgeForCE6PathWindows
        Me.cmbDataWedgeLocation.TextFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        '
        'frmDWConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(240, 295)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.DetailView1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDWConfig"
        Me.Text = "DataWedge Config"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents DetailView1 As Resco.Controls.DetailView.DetailView
    Friend WithEvents spacer1 As Resco.Controls.DetailView.Item
    Friend WithEvents spacer21 As Resco.Controls.DetailView.Item
    Friend WithEvents spacer22 As Resco.Controls.DetailView.Item
    Friend WithEvents lblTitle21 As Resco.Controls.DetailView.Item
    Friend WithEvents txtBeepFreq As Resco.Controls.DetailView.ItemTextBox
    Friend WithEvents txtBeepTime As Resco.Controls.DetailView.ItemTextBox
    Friend WithEvents txtBeepVol As Resco.Controls.DetailView.ItemComboBox
    Friend WithEvents txtInterChar As Resco.Controls.DetailView.ItemComboBox
    Friend WithEvents cmbDataWedgeLocation As Resco.Controls.DetailView.ItemComboBox

End Class
