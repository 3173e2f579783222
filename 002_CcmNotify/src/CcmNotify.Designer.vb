<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CcmNotify
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CcmNotify))
        Me.CcmNotifyIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.menuNotification = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.exitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.showStatusToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.label2 = New System.Windows.Forms.Label()
        Me.label8 = New System.Windows.Forms.Label()
        Me.label7 = New System.Windows.Forms.Label()
        Me.label5 = New System.Windows.Forms.Label()
        Me.label6 = New System.Windows.Forms.Label()
        Me.label4 = New System.Windows.Forms.Label()
        Me.label3 = New System.Windows.Forms.Label()
        Me.lblInUseStatus = New System.Windows.Forms.Label()
        Me.lblIoStatus = New System.Windows.Forms.Label()
        Me.lblServiceStatus = New System.Windows.Forms.Label()
        Me.lblPowerState = New System.Windows.Forms.Label()
        Me.lblCcmStatus = New System.Windows.Forms.Label()
        Me.lblUsbStatus = New System.Windows.Forms.Label()
        Me.lblErrorStatus = New System.Windows.Forms.Label()
        Me.timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.menuNotification.SuspendLayout()
        Me.SuspendLayout()
        '
        'CcmNotifyIcon
        '
        Me.CcmNotifyIcon.ContextMenuStrip = Me.menuNotification
        Me.CcmNotifyIcon.Text = "CcmNotifyIcon"
        Me.CcmNotifyIcon.Visible = True
        '
        'menuNotification
        '
        Me.menuNotification.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.exitToolStripMenuItem, Me.showStatusToolStripMenuItem})
        Me.menuNotification.Name = "contextMenuStrip1"
        Me.menuNotification.Size = New System.Drawing.Size(139, 48)
        '
        'exitToolStripMenuItem
        '
        Me.exitToolStripMenuItem.Name = "exitToolStripMenuItem"
        Me.exitToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
        Me.exitToolStripMenuItem.Text = "E&xit"
        '
        'showStatusToolStripMenuItem
        '
        Me.showStatusToolStripMenuItem.CheckOnClick = True
        Me.showStatusToolStripMenuItem.Name = "showStatusToolStripMenuItem"
        Me.showStatusToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
        Me.showStatusToolStripMenuItem.Text = "Show &Status"
        '
        'label2
        '
        Me.label2.BackColor = System.Drawing.SystemColors.Control
        Me.label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label2.Location = New System.Drawing.Point(12, 9)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(125, 24)
        Me.label2.TabIndex = 3
        Me.label2.Text = "Service Status"
        '
        'label8
        '
        Me.label8.BackColor = System.Drawing.SystemColors.Control
        Me.label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label8.Location = New System.Drawing.Point(12, 129)
        Me.label8.Name = "label8"
        Me.label8.Size = New System.Drawing.Size(125, 24)
        Me.label8.TabIndex = 20
        Me.label8.Text = "CCM In Use"
        '
        'label7
        '
        Me.label7.BackColor = System.Drawing.SystemColors.Control
        Me.label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label7.Location = New System.Drawing.Point(12, 81)
        Me.label7.Name = "label7"
        Me.label7.Size = New System.Drawing.Size(125, 24)
        Me.label7.TabIndex = 19
        Me.label7.Text = "Power State"
        '
        'label5
        '
        Me.label5.BackColor = System.Drawing.SystemColors.Control
        Me.label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label5.Location = New System.Drawing.Point(12, 105)
        Me.label5.Name = "label5"
        Me.label5.Size = New System.Drawing.Size(125, 24)
        Me.label5.TabIndex = 17
        Me.label5.Text = "CCM Status"
        '
        'label6
        '
        Me.label6.BackColor = System.Drawing.SystemColors.Control
        Me.label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label6.Location = New System.Drawing.Point(12, 153)
        Me.label6.Name = "label6"
        Me.label6.Size = New System.Drawing.Size(125, 24)
        Me.label6.TabIndex = 18
        Me.label6.Text = "I/O Status"
        '
        'label4
        '
        Me.label4.BackColor = System.Drawing.SystemColors.Control
        Me.label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label4.Location = New System.Drawing.Point(12, 57)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(125, 24)
        Me.label4.TabIndex = 16
        Me.label4.Text = "USB Status"
        '
        'label3
        '
        Me.label3.BackColor = System.Drawing.SystemColors.Control
        Me.label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label3.Location = New System.Drawing.Point(12, 33)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(125, 24)
        Me.label3.TabIndex = 15
        Me.label3.Text = "Error Status"
        '
        'lblInUseStatus
        '
        Me.lblInUseStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lblInUseStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblInUseStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInUseStatus.Location = New System.Drawing.Point(134, 128)
        Me.lblInUseStatus.Name = "lblInUseStatus"
        Me.lblInUseStatus.Size = New System.Drawing.Size(320, 24)
        Me.lblInUseStatus.TabIndex = 27
        Me.lblInUseStatus.Text = "CCM State"
        '
        'lblIoStatus
        '
        Me.lblIoStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lblIoStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblIoStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIoStatus.Location = New System.Drawing.Point(134, 152)
        Me.lblIoStatus.Name = "lblIoStatus"
        Me.lblIoStatus.Size = New System.Drawing.Size(320, 24)
        Me.lblIoStatus.TabIndex = 26
        Me.lblIoStatus.Text = "I/O Status"
        '
        'lblServiceStatus
        '
        Me.lblServiceStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lblServiceStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblServiceStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblServiceStatus.Location = New System.Drawing.Point(134, 8)
        Me.lblServiceStatus.Name = "lblServiceStatus"
        Me.lblServiceStatus.Size = New System.Drawing.Size(320, 24)
        Me.lblServiceStatus.TabIndex = 21
        Me.lblServiceStatus.Text = "Service Status"
        '
        'lblPowerState
        '
        Me.lblPowerState.BackColor = System.Drawing.SystemColors.Control
        Me.lblPowerState.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblPowerState.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPowerState.Location = New System.Drawing.Point(134, 80)
        Me.lblPowerState.Name = "lblPowerState"
        Me.lblPowerState.Size = New System.Drawing.Size(320, 24)
        Me.lblPowerState.TabIndex = 24
        Me.lblPowerState.Text = "Power State"
        '
        'lblCcmStatus
        '
        Me.lblCcmStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lblCcmStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCcmStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCcmStatus.Location = New System.Drawing.Point(134, 104)
        Me.lblCcmStatus.Name = "lblCcmStatus"
        Me.lblCcmStatus.Size = New System.Drawing.Size(320, 24)
        Me.lblCcmStatus.TabIndex = 25
        Me.lblCcmStatus.Text = "CCM Status"
        '
        'lblUsbStatus
        '
        Me.lblUsbStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lblUsbStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblUsbStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUsbStatus.Location = New System.Drawing.Point(134, 56)
        Me.lblUsbStatus.Name = "lblUsbStatus"
        Me.lblUsbStatus.Size = New System.Drawing.Size(320, 24)
        Me.lblUsbStatus.TabIndex = 23
        Me.lblUsbStatus.Text = "USB Status"
        '
        'lblErrorStatus
        '
        Me.lblErrorStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lblErrorStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblErrorStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblErrorStatus.Location = New System.Drawing.Point(134, 32)
        Me.lblErrorStatus.Name = "lblErrorStatus"
        Me.lblErrorStatus.Size = New System.Drawing.Size(320, 24)
        Me.lblErrorStatus.TabIndex = 22
        Me.lblErrorStatus.Text = "Error Status"
        '
        'timer1
        '
        Me.timer1.Enabled = True
        Me.timer1.Interval = 1000
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(61, 213)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(0, 13)
        Me.Label1.TabIndex = 28
        '
        'CcmNotify
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(473, 185)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblInUseStatus)
        Me.Controls.Add(Me.lblIoStatus)
        Me.Controls.Add(Me.lblServiceStatus)
        Me.Controls.Add(Me.lblPowerState)
        Me.Controls.Add(Me.lblCcmStatus)
        Me.Controls.Add(Me.lblUsbStatus)
        Me.Controls.Add(Me.lblErrorStatus)
        Me.Controls.Add(Me.label8)
        Me.Controls.Add(Me.label7)
        Me.Controls.Add(Me.label5)
        Me.Controls.Add(Me.label6)
        Me.Controls.Add(Me.label4)
        Me.Controls.Add(Me.label3)
        Me.Controls.Add(Me.label2)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CcmNotify"
        Me.Text = "CCM 2000 Status"
        Me.menuNotification.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents CcmNotifyIcon As System.Windows.Forms.NotifyIcon
    Private WithEvents label2 As System.Windows.Forms.Label
    Private WithEvents label8 As System.Windows.Forms.Label
    Private WithEvents label7 As System.Windows.Forms.Label
    Private WithEvents label5 As System.Windows.Forms.Label
    Private WithEvents label6 As System.Windows.Forms.Label
    Private WithEvents label4 As System.Windows.Forms.Label
    Private WithEvents label3 As System.Windows.Forms.Label
    Private WithEvents lblInUseStatus As System.Windows.Forms.Label
    Private WithEvents lblIoStatus As System.Windows.Forms.Label
    Private WithEvents lblServiceStatus As System.Windows.Forms.Label
    Private WithEvents lblPowerState As System.Windows.Forms.Label
    Private WithEvents lblCcmStatus As System.Windows.Forms.Label
    Private WithEvents lblUsbStatus As System.Windows.Forms.Label
    Private WithEvents lblErrorStatus As System.Windows.Forms.Label
    Private WithEvents menuNotification As System.Windows.Forms.ContextMenuStrip
    Private WithEvents exitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents showStatusToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents timer1 As System.Windows.Forms.Timer
    Friend WithEvents Label1 As System.Windows.Forms.Label


End Class
