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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtSource = New System.Windows.Forms.TextBox()
        Me.txtDest = New System.Windows.Forms.TextBox()
        Me.btnSource = New System.Windows.Forms.Button()
        Me.btnDest = New System.Windows.Forms.Button()
        Me.chkTranspose = New System.Windows.Forms.CheckBox()
        Me.pbarStatus = New System.Windows.Forms.ProgressBar()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.fileDialogSource = New System.Windows.Forms.OpenFileDialog()
        Me.fileDialogDest = New System.Windows.Forms.OpenFileDialog()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.chkHeaders = New System.Windows.Forms.CheckBox()
        Me.chkConvertTd = New System.Windows.Forms.CheckBox()
        Me.chkConvertFd = New System.Windows.Forms.CheckBox()
        Me.sliderFirst = New System.Windows.Forms.TrackBar()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.sliderLast = New System.Windows.Forms.TrackBar()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtFirst = New System.Windows.Forms.TextBox()
        Me.txtLast = New System.Windows.Forms.TextBox()
        Me.chkMagOnly = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        CType(Me.sliderFirst, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sliderLast, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(35, 42)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(46, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Source"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(13, 75)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(70, 15)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Destination"
        '
        'txtSource
        '
        Me.txtSource.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSource.Location = New System.Drawing.Point(87, 39)
        Me.txtSource.Name = "txtSource"
        Me.txtSource.Size = New System.Drawing.Size(500, 21)
        Me.txtSource.TabIndex = 2
        '
        'txtDest
        '
        Me.txtDest.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDest.Location = New System.Drawing.Point(87, 72)
        Me.txtDest.Name = "txtDest"
        Me.txtDest.Size = New System.Drawing.Size(500, 21)
        Me.txtDest.TabIndex = 3
        '
        'btnSource
        '
        Me.btnSource.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSource.Location = New System.Drawing.Point(595, 36)
        Me.btnSource.Name = "btnSource"
        Me.btnSource.Size = New System.Drawing.Size(80, 27)
        Me.btnSource.TabIndex = 4
        Me.btnSource.Text = "Browse"
        Me.btnSource.UseVisualStyleBackColor = True
        '
        'btnDest
        '
        Me.btnDest.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDest.Location = New System.Drawing.Point(595, 69)
        Me.btnDest.Name = "btnDest"
        Me.btnDest.Size = New System.Drawing.Size(80, 27)
        Me.btnDest.TabIndex = 5
        Me.btnDest.Text = "Browse"
        Me.btnDest.UseVisualStyleBackColor = True
        '
        'chkTranspose
        '
        Me.chkTranspose.AutoSize = True
        Me.chkTranspose.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkTranspose.Location = New System.Drawing.Point(106, 138)
        Me.chkTranspose.Name = "chkTranspose"
        Me.chkTranspose.Size = New System.Drawing.Size(93, 19)
        Me.chkTranspose.TabIndex = 6
        Me.chkTranspose.Text = "Transpose?"
        Me.chkTranspose.UseVisualStyleBackColor = True
        '
        'pbarStatus
        '
        Me.pbarStatus.Location = New System.Drawing.Point(12, 340)
        Me.pbarStatus.Name = "pbarStatus"
        Me.pbarStatus.Size = New System.Drawing.Size(678, 16)
        Me.pbarStatus.Step = 1
        Me.pbarStatus.TabIndex = 7
        '
        'btnStart
        '
        Me.btnStart.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStart.ImageAlign = System.Drawing.ContentAlignment.BottomRight
        Me.btnStart.Location = New System.Drawing.Point(86, 282)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(87, 27)
        Me.btnStart.TabIndex = 8
        Me.btnStart.Text = "Start"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(203, 282)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(87, 27)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'fileDialogSource
        '
        Me.fileDialogSource.FileName = "OpenFileDialog1"
        '
        'fileDialogDest
        '
        Me.fileDialogDest.FileName = "OpenFileDialog1"
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.Location = New System.Drawing.Point(12, 321)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(45, 15)
        Me.lblStatus.TabIndex = 10
        Me.lblStatus.Text = "Status:"
        '
        'chkHeaders
        '
        Me.chkHeaders.AutoSize = True
        Me.chkHeaders.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkHeaders.Location = New System.Drawing.Point(86, 239)
        Me.chkHeaders.Name = "chkHeaders"
        Me.chkHeaders.Size = New System.Drawing.Size(194, 19)
        Me.chkHeaders.TabIndex = 11
        Me.chkHeaders.Text = "Add row and column headers?"
        Me.chkHeaders.UseVisualStyleBackColor = True
        '
        'chkConvertTd
        '
        Me.chkConvertTd.AutoSize = True
        Me.chkConvertTd.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkConvertTd.Location = New System.Drawing.Point(87, 113)
        Me.chkConvertTd.Name = "chkConvertTd"
        Me.chkConvertTd.Size = New System.Drawing.Size(175, 19)
        Me.chkConvertTd.TabIndex = 15
        Me.chkConvertTd.Text = "Convert time-domain data?"
        Me.chkConvertTd.UseVisualStyleBackColor = True
        '
        'chkConvertFd
        '
        Me.chkConvertFd.AutoSize = True
        Me.chkConvertFd.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkConvertFd.Location = New System.Drawing.Point(86, 175)
        Me.chkConvertFd.Name = "chkConvertFd"
        Me.chkConvertFd.Size = New System.Drawing.Size(204, 19)
        Me.chkConvertFd.TabIndex = 16
        Me.chkConvertFd.Text = "Convert frequency-domain data?"
        Me.chkConvertFd.UseVisualStyleBackColor = True
        '
        'sliderFirst
        '
        Me.sliderFirst.Location = New System.Drawing.Point(451, 146)
        Me.sliderFirst.Name = "sliderFirst"
        Me.sliderFirst.Size = New System.Drawing.Size(154, 45)
        Me.sliderFirst.TabIndex = 14
        Me.sliderFirst.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(376, 149)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(69, 15)
        Me.Label3.TabIndex = 17
        Me.Label3.Text = "First frame:"
        '
        'sliderLast
        '
        Me.sliderLast.Location = New System.Drawing.Point(451, 173)
        Me.sliderLast.Name = "sliderLast"
        Me.sliderLast.Size = New System.Drawing.Size(154, 45)
        Me.sliderLast.TabIndex = 18
        Me.sliderLast.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(376, 176)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(69, 15)
        Me.Label4.TabIndex = 19
        Me.Label4.Text = "Last frame:"
        '
        'txtFirst
        '
        Me.txtFirst.Location = New System.Drawing.Point(613, 143)
        Me.txtFirst.Name = "txtFirst"
        Me.txtFirst.Size = New System.Drawing.Size(53, 21)
        Me.txtFirst.TabIndex = 20
        '
        'txtLast
        '
        Me.txtLast.Location = New System.Drawing.Point(613, 173)
        Me.txtLast.Name = "txtLast"
        Me.txtLast.Size = New System.Drawing.Size(53, 21)
        Me.txtLast.TabIndex = 21
        '
        'chkMagOnly
        '
        Me.chkMagOnly.AutoSize = True
        Me.chkMagOnly.Location = New System.Drawing.Point(106, 200)
        Me.chkMagOnly.Name = "chkMagOnly"
        Me.chkMagOnly.Size = New System.Drawing.Size(90, 19)
        Me.chkMagOnly.TabIndex = 23
        Me.chkMagOnly.Text = "Magnitude?"
        Me.chkMagOnly.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(376, 114)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(131, 15)
        Me.Label5.TabIndex = 24
        Me.Label5.Text = "Select range to convert"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(699, 361)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.chkMagOnly)
        Me.Controls.Add(Me.txtLast)
        Me.Controls.Add(Me.txtFirst)
        Me.Controls.Add(Me.chkConvertFd)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.chkConvertTd)
        Me.Controls.Add(Me.sliderLast)
        Me.Controls.Add(Me.chkHeaders)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.sliderFirst)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.pbarStatus)
        Me.Controls.Add(Me.chkTranspose)
        Me.Controls.Add(Me.btnDest)
        Me.Controls.Add(Me.btnSource)
        Me.Controls.Add(Me.txtDest)
        Me.Controls.Add(Me.txtSource)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "Form1"
        Me.Text = "CcnAccess Logfile Conversion Utility"
        CType(Me.sliderFirst, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sliderLast, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtSource As System.Windows.Forms.TextBox
    Friend WithEvents txtDest As System.Windows.Forms.TextBox
    Friend WithEvents btnSource As System.Windows.Forms.Button
    Friend WithEvents btnDest As System.Windows.Forms.Button
    Friend WithEvents chkTranspose As System.Windows.Forms.CheckBox
    Friend WithEvents pbarStatus As System.Windows.Forms.ProgressBar
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents fileDialogSource As System.Windows.Forms.OpenFileDialog
    Friend WithEvents fileDialogDest As System.Windows.Forms.OpenFileDialog
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents chkHeaders As System.Windows.Forms.CheckBox
    Friend WithEvents chkConvertTd As System.Windows.Forms.CheckBox
    Friend WithEvents chkConvertFd As System.Windows.Forms.CheckBox
    Friend WithEvents sliderFirst As System.Windows.Forms.TrackBar
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents sliderLast As System.Windows.Forms.TrackBar
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtFirst As System.Windows.Forms.TextBox
    Friend WithEvents txtLast As System.Windows.Forms.TextBox
    Friend WithEvents chkMagOnly As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label

End Class
