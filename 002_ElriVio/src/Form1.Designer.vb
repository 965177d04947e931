<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbPorts = New System.Windows.Forms.ComboBox()
        Me.lblBaudRate = New System.Windows.Forms.Label()
        Me.cmbBaudRate = New System.Windows.Forms.ComboBox()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.btnConnect = New System.Windows.Forms.ToolStripButton()
        Me.btnDisplay = New System.Windows.Forms.ToolStripButton()
        Me.cmbParity = New System.Windows.Forms.ComboBox()
        Me.lblParity = New System.Windows.Forms.Label()
        Me.cmbStopBits = New System.Windows.Forms.ComboBox()
        Me.lblStopBits = New System.Windows.Forms.Label()
        Me.cmbDataBits = New System.Windows.Forms.ComboBox()
        Me.lblDataBits = New System.Windows.Forms.Label()
        Me.chkDTREnabled = New System.Windows.Forms.CheckBox()
        Me.chkRTSEnabled = New System.Windows.Forms.CheckBox()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.lblStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStrip1.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 42)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "COM Port:"
        '
        'cmbPorts
        '
        Me.cmbPorts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPorts.FormattingEnabled = True
        Me.cmbPorts.Location = New System.Drawing.Point(78, 39)
        Me.cmbPorts.Name = "cmbPorts"
        Me.cmbPorts.Size = New System.Drawing.Size(75, 21)
        Me.cmbPorts.TabIndex = 5
        '
        'lblBaudRate
        '
        Me.lblBaudRate.AutoSize = True
        Me.lblBaudRate.Location = New System.Drawing.Point(12, 75)
        Me.lblBaudRate.Name = "lblBaudRate"
        Me.lblBaudRate.Size = New System.Drawing.Size(61, 13)
        Me.lblBaudRate.TabIndex = 6
        Me.lblBaudRate.Text = "Baud Rate:"
        '
        'cmbBaudRate
        '
        Me.cmbBaudRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBaudRate.FormattingEnabled = True
        Me.cmbBaudRate.Items.AddRange(New Object() {"19200", "9600", "4800", "2400"})
        Me.cmbBaudRate.Location = New System.Drawing.Point(78, 72)
        Me.cmbBaudRate.Name = "cmbBaudRate"
        Me.cmbBaudRate.Size = New System.Drawing.Size(75, 21)
        Me.cmbBaudRate.TabIndex = 7
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnConnect, Me.btnDisplay})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(354, 25)
        Me.ToolStrip1.TabIndex = 8
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'btnConnect
        '
        Me.btnConnect.Image = CType(resources.GetObject("btnConnect.Image"), System.Drawing.Image)
        Me.btnConnect.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(111, 22)
        Me.btnConnect.Text = "CONNECT display"
        '
        'btnDisplay
        '
        Me.btnDisplay.Enabled = False
        Me.btnDisplay.Image = CType(resources.GetObject("btnDisplay.Image"), System.Drawing.Image)
        Me.btnDisplay.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnDisplay.Name = "btnDisplay"
        Me.btnDisplay.Size = New System.Drawing.Size(89, 22)
        Me.btnDisplay.Text = "START Demo"
        '
        'cmbParity
        '
        Me.cmbParity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbParity.FormattingEnabled = True
        Me.cmbParity.Items.AddRange(New Object() {"None", "Odd", "Even", "Mark", "Space"})
        Me.cmbParity.Location = New System.Drawing.Point(78, 107)
        Me.cmbParity.Name = "cmbParity"
        Me.cmbParity.Size = New System.Drawing.Size(75, 21)
        Me.cmbParity.TabIndex = 10
        '
        'lblParity
        '
        Me.lblParity.AutoSize = True
        Me.lblParity.Location = New System.Drawing.Point(12, 110)
        Me.lblParity.Name = "lblParity"
        Me.lblParity.Size = New System.Drawing.Size(33, 13)
        Me.lblParity.TabIndex = 9
        Me.lblParity.Text = "Parity"
        '
        'cmbStopBits
        '
        Me.cmbStopBits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStopBits.FormattingEnabled = True
        Me.cmbStopBits.Items.AddRange(New Object() {"0", "1", "1.5", "2"})
        Me.cmbStopBits.Location = New System.Drawing.Point(248, 39)
        Me.cmbStopBits.Name = "cmbStopBits"
        Me.cmbStopBits.Size = New System.Drawing.Size(75, 21)
        Me.cmbStopBits.TabIndex = 12
        '
        'lblStopBits
        '
        Me.lblStopBits.AutoSize = True
        Me.lblStopBits.Location = New System.Drawing.Point(182, 42)
        Me.lblStopBits.Name = "lblStopBits"
        Me.lblStopBits.Size = New System.Drawing.Size(49, 13)
        Me.lblStopBits.TabIndex = 11
        Me.lblStopBits.Text = "Stop Bits"
        '
        'cmbDataBits
        '
        Me.cmbDataBits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDataBits.FormattingEnabled = True
        Me.cmbDataBits.Items.AddRange(New Object() {"4", "5", "6", "7", "8"})
        Me.cmbDataBits.Location = New System.Drawing.Point(248, 72)
        Me.cmbDataBits.Name = "cmbDataBits"
        Me.cmbDataBits.Size = New System.Drawing.Size(75, 21)
        Me.cmbDataBits.TabIndex = 14
        '
        'lblDataBits
        '
        Me.lblDataBits.AutoSize = True
        Me.lblDataBits.Location = New System.Drawing.Point(182, 75)
        Me.lblDataBits.Name = "lblDataBits"
        Me.lblDataBits.Size = New System.Drawing.Size(50, 13)
        Me.lblDataBits.TabIndex = 13
        Me.lblDataBits.Text = "Data Bits"
        '
        'chkDTREnabled
        '
        Me.chkDTREnabled.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDTREnabled.Location = New System.Drawing.Point(185, 109)
        Me.chkDTREnabled.Name = "chkDTREnabled"
        Me.chkDTREnabled.Size = New System.Drawing.Size(138, 19)
        Me.chkDTREnabled.TabIndex = 15
        Me.chkDTREnabled.Text = "Enable DTR"
        Me.chkDTREnabled.UseVisualStyleBackColor = True
        '
        'chkRTSEnabled
        '
        Me.chkRTSEnabled.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkRTSEnabled.Location = New System.Drawing.Point(185, 134)
        Me.chkRTSEnabled.Name = "chkRTSEnabled"
        Me.chkRTSEnabled.Size = New System.Drawing.Size(138, 19)
        Me.chkRTSEnabled.TabIndex = 16
        Me.chkRTSEnabled.Text = "Enable RTS"
        Me.chkRTSEnabled.UseVisualStyleBackColor = True
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblStatus})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 163)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(354, 22)
        Me.StatusStrip.TabIndex = 17
        Me.StatusStrip.Text = "StatusStrip1"
        '
        'lblStatus
        '
        Me.lblStatus.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.lblStatus.Size = New System.Drawing.Size(308, 17)
        Me.lblStatus.Spring = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(354, 185)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.chkRTSEnabled)
        Me.Controls.Add(Me.chkDTREnabled)
        Me.Controls.Add(Me.cmbDataBits)
        Me.Controls.Add(Me.lblDataBits)
        Me.Controls.Add(Me.cmbStopBits)
        Me.Controls.Add(Me.lblStopBits)
        Me.Controls.Add(Me.cmbParity)
        Me.Controls.Add(Me.lblParity)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.cmbBaudRate)
        Me.Controls.Add(Me.lblBaudRate)
        Me.Controls.Add(Me.cmbPorts)
        Me.Controls.Add(Me.Label1)
        Me.Name = "Form1"
        Me.Text = "CrystalFontz 634 Application Example"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbPorts As System.Windows.Forms.ComboBox
    Friend WithEvents lblBaudRate As System.Windows.Forms.Label
    Friend WithEvents cmbBaudRate As System.Windows.Forms.ComboBox
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnConnect As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnDisplay As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmbParity As System.Windows.Forms.ComboBox
    Friend WithEvents lblParity As System.Windows.Forms.Label
    Friend WithEvents cmbStopBits As System.Windows.Forms.ComboBox
    Friend WithEvents lblStopBits As System.Windows.Forms.Label
    Friend WithEvents cmbDataBits As System.Windows.Forms.ComboBox
    Friend WithEvents lblDataBits As System.Windows.Forms.Label
    Friend WithEvents chkDTREnabled As System.Windows.Forms.CheckBox
    Friend WithEvents chkRTSEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents lblStatus As System.Windows.Forms.ToolStripStatusLabel

End Class
