<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lstvWavelengths = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader()
        Me.btnChangeChannel = New System.Windows.Forms.Button()
        Me.btnLaser = New System.Windows.Forms.Button()
        Me.btn100ghz = New System.Windows.Forms.Button()
        Me.btn50ghz = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.lblCurrentWavelength = New System.Windows.Forms.Label()
        Me.lblITUChannel = New System.Windows.Forms.Label()
        Me.lblFrequency = New System.Windows.Forms.Label()
        Me.lblPartNumber = New System.Windows.Forms.Label()
        Me.lblSerialNumber = New System.Windows.Forms.Label()
        Me.lblTxHighAlarm = New System.Windows.Forms.Label()
        Me.lblRxHighAlarm = New System.Windows.Forms.Label()
        Me.lblTxLowAlarm = New System.Windows.Forms.Label()
        Me.lblRxLowAlarm = New System.Windows.Forms.Label()
        Me.lblTxHighWarning = New System.Windows.Forms.Label()
        Me.lblRxHighWarning = New System.Windows.Forms.Label()
        Me.lblTxLowWarning = New System.Windows.Forms.Label()
        Me.lblRxLowWarning = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lstvWavelengths
        '
        Me.lstvWavelengths.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4})
        Me.lstvWavelengths.FullRowSelect = True
        Me.lstvWavelengths.HideSelection = False
        Me.lstvWavelengths.Location = New System.Drawing.Point(12, 12)
        Me.lstvWavelengths.MultiSelect = False
        Me.lstvWavelengths.Name = "lstvWavelengths"
        Me.lstvWavelengths.Size = New System.Drawing.Size(380, 400)
        Me.lstvWavelengths.TabIndex = 0
        Me.lstvWavelengths.UseCompatibleStateImageBehavior = False
        Me.lstvWavelengths.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = ""
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "ITU channel"
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Wavelength (nm)"
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Frequency (THz)"
        '
        'btnChangeChannel
        '
        Me.btnChangeChannel.Location = New System.Drawing.Point(410, 290)
        Me.btnChangeChannel.Name = "btnChangeChannel"
        Me.btnChangeChannel.Size = New System.Drawing.Size(90, 30)
        Me.btnChangeChannel.TabIndex = 1
        Me.btnChangeChannel.Text = "Tune"
        Me.btnChangeChannel.UseVisualStyleBackColor = True
        '
        'btnLaser
        '
        Me.btnLaser.Location = New System.Drawing.Point(510, 290)
        Me.btnLaser.Name = "btnLaser"
        Me.btnLaser.Size = New System.Drawing.Size(90, 30)
        Me.btnLaser.TabIndex = 2
        Me.btnLaser.Text = "Laser Off"
        Me.btnLaser.UseVisualStyleBackColor = True
        '
        'btn100ghz
        '
        Me.btn100ghz.Location = New System.Drawing.Point(410, 330)
        Me.btn100ghz.Name = "btn100ghz"
        Me.btn100ghz.Size = New System.Drawing.Size(90, 30)
        Me.btn100ghz.TabIndex = 3
        Me.btn100ghz.Text = "100 GHz"
        Me.btn100ghz.UseVisualStyleBackColor = True
        Me.btn100ghz.Visible = False
        '
        'btn50ghz
        '
        Me.btn50ghz.Location = New System.Drawing.Point(510, 330)
        Me.btn50ghz.Name = "btn50ghz"
        Me.btn50ghz.Size = New System.Drawing.Size(90, 30)
        Me.btn50ghz.TabIndex = 4
        Me.btn50ghz.Text = "50 GHz"
        Me.btn50ghz.UseVisualStyleBackColor = True
        Me.btn50ghz.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(410, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Current wavelength (nm):"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(410, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "ITU channel:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(410, 65)
        Me.Label3.Name = "Label3"
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Frequency (THz):"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(410, 90)
        Me.Label4.Name = "Label4"
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Part number:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(410, 115)
        Me.Label5.Name = "Label5"
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Serial number:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(540, 150)
        Me.Label6.Name = "Label6"
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "TX (dBm)"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(640, 150)
        Me.Label7.Name = "Label7"
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "RX (dBm)"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(410, 175)
        Me.Label8.Name = "Label8"
        Me.Label8.TabIndex = 12
        Me.Label8.Text = "High alarm:"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(410, 200)
        Me.Label9.Name = "Label9"
        Me.Label9.TabIndex = 13
        Me.Label9.Text = "Low alarm:"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(410, 225)
        Me.Label10.Name = "Label10"
        Me.Label10.TabIndex = 14
        Me.Label10.Text = "High warning:"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(410, 250)
        Me.Label11.Name = "Label11"
        Me.Label11.TabIndex = 15
        Me.Label11.Text = "Low warning:"
        '
        'lblCurrentWavelength
        '
        Me.lblCurrentWavelength.AutoSize = True
        Me.lblCurrentWavelength.Location = New System.Drawing.Point(560, 15)
        Me.lblCurrentWavelength.Name = "lblCurrentWavelength"
        Me.lblCurrentWavelength.TabIndex = 16
        Me.lblCurrentWavelength.Text = "-"
        '
        'lblITUChannel
        '
        Me.lblITUChannel.AutoSize = True
        Me.lblITUChannel.Location = New System.Drawing.Point(560, 40)
        Me.lblITUChannel.Name = "lblITUChannel"
        Me.lblITUChannel.TabIndex = 17
        Me.lblITUChannel.Text = "-"
        '
        'lblFrequency
        '
        Me.lblFrequency.AutoSize = True
        Me.lblFrequency.Location = New System.Drawing.Point(560, 65)
        Me.lblFrequency.Name = "lblFrequency"
        Me.lblFrequency.TabIndex = 18
        Me.lblFrequency.Text = "-"
        '
        'lblPartNumber
        '
        Me.lblPartNumber.AutoSize = True
        Me.lblPartNumber.Location = New System.Drawing.Point(560, 90)
        Me.lblPartNumber.Name = "lblPartNumber"
        Me.lblPartNumber.TabIndex = 19
        Me.lblPartNumber.Text = "-"
        '
        'lblSerialNumber
        '
        Me.lblSerialNumber.AutoSize = True
        Me.lblSerialNumber.Location = New System.Drawing.Point(560, 115)
        Me.lblSerialNumber.Name = "lblSerialNumber"
        Me.lblSerialNumber.TabIndex = 20
        Me.lblSerialNumber.Text = "-"
        '
        'lblTxHighAlarm
        '
        Me.lblTxHighAlarm.AutoSize = True
        Me.lblTxHighAlarm.Location = New System.Drawing.Point(540, 175)
        Me.lblTxHighAlarm.Name = "lblTxHighAlarm"
        Me.lblTxHighAlarm.TabIndex = 21
        Me.lblTxHighAlarm.Text = "-"
        '
        'lblRxHighAlarm
        '
        Me.lblRxHighAlarm.AutoSize = True
        Me.lblRxHighAlarm.Location = New System.Drawing.Point(640, 175)
        Me.lblRxHighAlarm.Name = "lblRxHighAlarm"
        Me.lblRxHighAlarm.TabIndex = 22
        Me.lblRxHighAlarm.Text = "-"
        '
        'lblTxLowAlarm
        '
        Me.lblTxLowAlarm.AutoSize = True
        Me.lblTxLowAlarm.Location = New System.Drawing.Point(540, 200)
        Me.lblTxLowAlarm.Name = "lblTxLowAlarm"
        Me.lblTxLowAlarm.TabIndex = 23
        Me.lblTxLowAlarm.Text = "-"
        '
        'lblRxLowAlarm
        '
        Me.lblRxLowAlarm.AutoSize = True
        Me.lblRxLowAlarm.Location = New System.Drawing.Point(640, 200)
        Me.lblRxLowAlarm.Name = "lblRxLowAlarm"
        Me.lblRxLowAlarm.TabIndex = 24
        Me.lblRxLowAlarm.Text = "-"
        '
        'lblTxHighWarning
        '
        Me.lblTxHighWarning.AutoSize = True
        Me.lblTxHighWarning.Location = New System.Drawing.Point(540, 225)
        Me.lblTxHighWarning.Name = "lblTxHighWarning"
        Me.lblTxHighWarning.TabIndex = 25
        Me.lblTxHighWarning.Text = "-"
        '
        'lblRxHighWarning
        '
        Me.lblRxHighWarning.AutoSize = True
        Me.lblRxHighWarning.Location = New System.Drawing.Point(640, 225)
        Me.lblRxHighWarning.Name = "lblRxHighWarning"
        Me.lblRxHighWarning.TabIndex = 26
        Me.lblRxHighWarning.Text = "-"
        '
        'lblTxLowWarning
        '
        Me.lblTxLowWarning.AutoSize = True
        Me.lblTxLowWarning.Location = New System.Drawing.Point(540, 250)
        Me.lblTxLowWarning.Name = "lblTxLowWarning"
        Me.lblTxLowWarning.TabIndex = 27
        Me.lblTxLowWarning.Text = "-"
        '
        'lblRxLowWarning
        '
        Me.lblRxLowWarning.AutoSize = True
        Me.lblRxLowWarning.Location = New System.Drawing.Point(640, 250)
        Me.lblRxLowWarning.Name = "lblRxLowWarning"
        Me.lblRxLowWarning.TabIndex = 28
        Me.lblRxLowWarning.Text = "-"
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(760, 424)
        Me.Controls.Add(Me.lstvWavelengths)
        Me.Controls.Add(Me.btnChangeChannel)
        Me.Controls.Add(Me.btnLaser)
        Me.Controls.Add(Me.btn100ghz)
        Me.Controls.Add(Me.btn50ghz)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.lblCurrentWavelength)
        Me.Controls.Add(Me.lblITUChannel)
        Me.Controls.Add(Me.lblFrequency)
        Me.Controls.Add(Me.lblPartNumber)
        Me.Controls.Add(Me.lblSerialNumber)
        Me.Controls.Add(Me.lblTxHighAlarm)
        Me.Controls.Add(Me.lblRxHighAlarm)
        Me.Controls.Add(Me.lblTxLowAlarm)
        Me.Controls.Add(Me.lblRxLowAlarm)
        Me.Controls.Add(Me.lblTxHighWarning)
        Me.Controls.Add(Me.lblRxHighWarning)
        Me.Controls.Add(Me.lblTxLowWarning)
        Me.Controls.Add(Me.lblRxLowWarning)
        Me.Name = "MainForm"
        Me.Text = "SolreTro"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lstvWavelengths As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnChangeChannel As System.Windows.Forms.Button
    Friend WithEvents btnLaser As System.Windows.Forms.Button
    Friend WithEvents btn100ghz As System.Windows.Forms.Button
    Friend WithEvents btn50ghz As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents lblCurrentWavelength As System.Windows.Forms.Label
    Friend WithEvents lblITUChannel As System.Windows.Forms.Label
    Friend WithEvents lblFrequency As System.Windows.Forms.Label
    Friend WithEvents lblPartNumber As System.Windows.Forms.Label
    Friend WithEvents lblSerialNumber As System.Windows.Forms.Label
    Friend WithEvents lblTxHighAlarm As System.Windows.Forms.Label
    Friend WithEvents lblRxHighAlarm As System.Windows.Forms.Label
    Friend WithEvents lblTxLowAlarm As System.Windows.Forms.Label
    Friend WithEvents lblRxLowAlarm As System.Windows.Forms.Label
    Friend WithEvents lblTxHighWarning As System.Windows.Forms.Label
    Friend WithEvents lblRxHighWarning As System.Windows.Forms.Label
    Friend WithEvents lblTxLowWarning As System.Windows.Forms.Label
    Friend WithEvents lblRxLowWarning As System.Windows.Forms.Label
End Class
