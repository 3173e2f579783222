' A tray-icon form polls a local service over a named pipe for a 32-bit status word and shows it
' as coloured labels and balloon tips. On each timer tick, QueryStatus opens the pipe if needed,
' writes a zero command, reads a UInt32 reply and ORs in bit &H40000000 to mark the service as
' reachable. If that fails, it closes the pipe and clears that bit when the service controller
' says the service is not running. The bit-test functions read mdwStatus, and both the label
' updaters and the balloon logic use them. The panel stays hidden unless started with -panel or
' switched on from the context menu.
Imports System
Imports System.Drawing
Imports System.IO
Imports System.IO.Pipes
Imports System.Windows.Forms
Imports System.ServiceProcess

Public Class CcmNotify

#Region "Declarations"

    ''' <summary>
    ''' Nothing in these three fields means disconnected, and the next QueryStatus reopens the pipe.
    ''' </summary>
    Private mPipe As NamedPipeClientStream
    Private mReader As BinaryReader
    Private mWriter As BinaryWriter
    Private mService As ServiceProcess.ServiceController
    Private mbServiceRunning As Boolean
    ''' <summary>
    ''' The status word whose bits the functions in the states region test; bit &amp;H40000000 is
    ''' set by this form, not sent by the service.
    ''' </summary>
    Private mdwStatus As UInteger
    Private mdwLastStatus As UInteger
    Private mbShowPanel As Boolean

    ''' <summary>
    ''' Last values announced by a balloon. They start True, or False for errors, so a first reply
    ''' that differs from these defaults raises a balloon.
    ''' </summary>
    Private mbCcmAvail As Boolean
    Private mbUsbConnected As Boolean
    Private mbServiceAvail As Boolean
    Private mbServiceError As Boolean
#End Region

#Region "Methods called only when application is starting"

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' AndAlso keeps Item(0) from being read when there are no arguments, and ToLower makes the
        ' switch case-insensitive.
        If My.Application.CommandLineArgs.Count > 0 AndAlso _
           My.Application.CommandLineArgs.Item(0).ToLower = "-panel" Then

            mbShowPanel = True

        End If

        CcmNotifyIcon.Icon = Me.Icon
        CcmNotifyIcon.BalloonTipTitle = "CCM 2000 Status"
        CcmNotifyIcon.Text = "CCM 2000 Status"
        mdwStatus = &H80000000UI
        mdwLastStatus = &H80000000UI

        mPipe = Nothing

        'Initialize notification logic
        mbCcmAvail = True
        mbUsbConnected = True
        mbServiceAvail = True
        mbServiceError = False


        mbServiceRunning = False
        ' With zero every state function returns False, so the forced update below shows the
        ' service as not running and the other labels as unknown or inactive.
        mdwStatus = 0
        ' True is needed because bit &H8000 is clear, which would otherwise make
        ' UpdateStatusDisplay return at once.
        UpdateStatusDisplay(True)

        'Oh this just looks really, really ugly at runtime so we just do something stupid 
        'and resize once at start. 
        Me.Width -= 1

        showStatusToolStripMenuItem.Checked = mbShowPanel
    End Sub

    Private Sub Form1_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' The pipe is closed before the icon is disposed, so no pipe handle outlives the form.
        CloseNotifyPipe()
        ' Mono's NotifyIcon does not join the form's components, and left to its finalizer it holds
        ' up the end of the program, so it is disposed here.
        CcmNotifyIcon.Dispose()
    End Sub

#End Region

#Region "Methods used to communicate with service"

    ''' <summary>
    ''' Closes reader, writer and pipe in that order, then clears all three; each field is checked
    ''' first, so calling this on an already closed pipe does nothing harmful.
    ''' </summary>
    Private Sub CloseNotifyPipe()
        If mReader IsNot Nothing Then
            mReader.Close()
        End If

        If mWriter IsNot Nothing Then
            mWriter.Close()
        End If

        If mPipe IsNot Nothing Then
            mPipe.Close()
        End If

        mPipe = Nothing
        mReader = Nothing
        mWriter = Nothing
    End Sub

    Private Sub OpenNotifyPipe()
        mPipe = New NamedPipeClientStream("\\.\CcmAccessPipe_Notification")

        ' Connect waits up to 100 ms and throws TimeoutException if no server answers; that
        ' derives from SystemException, so QueryStatus's catch handles it.
        mPipe.Connect(100)

        ' On this branch mPipe ends up Nothing, which QueryStatus checks to leave mdwStatus
        ' unchanged.
        If mPipe.IsConnected Then
            mReader = New BinaryReader(mPipe)
            mWriter = New BinaryWriter(mPipe)
        Else
            CloseNotifyPipe()
        End If
    End Sub

    Private Sub QueryStatus()
        Try
            If mPipe Is Nothing Then
                OpenNotifyPipe()
                If mPipe Is Nothing Then Return
            End If

            Dim dwStatus As UInteger

            RequestStatus()
            ReceiveStatus(dwStatus)
            ' For example, a reply of &H8019 becomes &H40008019: valid notification, service
            ' present, USB connected, power on and CCM available.
            mdwStatus = dwStatus Or &H40000000UI
        Catch myEx As System.SystemException
            'Assume the operation failed cause the service died.  
            mService = New ServiceProcess.ServiceController("CcmService")
            ' Dropping the pipe makes the next tick try a fresh connection.
            CloseNotifyPipe()

            Try
                ' When the service still reports Running, the last status word, with its service
                ' bit, is kept as it was.
                If (mService.Status <> ServiceProcess.ServiceControllerStatus.Running) Then
                    ' &HBFFFFFFF clears only bit 30, so ServicePresent turns False while the other
                    ' bits keep their last values.
                    mdwStatus = mdwStatus And &HBFFFFFFFUI
                End If
            Catch pEx As InvalidOperationException
                ' Status throws when the service is not installed, which counts as not running.
                mdwStatus = mdwStatus And &HBFFFFFFFUI
            End Try
        End Try

    End Sub

    Private Sub ReceiveStatus(ByRef dwStatus As UInteger)
        ' Blocks until four bytes arrive; a closed pipe raises an exception that QueryStatus
        ' catches.
        dwStatus = mReader.ReadUInt32
    End Sub

#End Region

#Region "Methods to determine various states"

    Private Function NotificationValid() As Boolean
        ' UpdateStatusDisplay skips non-forced refreshes while this bit is clear.
        Return (mdwStatus And &H8000) <> 0
    End Function

    Private Function ErrorsExist() As Boolean
        Return (mdwStatus And &H4000) <> 0
    End Function

    Private Function ServicePresent() As Boolean
        ' True only after a successful reply; the catch in QueryStatus clears it.
        Return (mdwStatus And &H40000000) <> 0
    End Function


    Private Function UsbConnected() As Boolean
        Return (mdwStatus And &H1) <> 0
    End Function

    Private Function PowerOn() As Boolean
        Return (mdwStatus And &H10) <> 0
    End Function

    Private Function CcmAvailable() As Boolean
        Return (mdwStatus And &H8) <> 0
    End Function

    Private Function IoActive()
        Return (mdwStatus And &H4) <> 0
    End Function

    Private Function InUse()
        Return (mdwStatus And &H2) <> 0
    End Function

#End Region

#Region "Methods to update the status panel"

    ''' <summary>
    ''' The label updaters form a chain: each shows a silver unknown or inactive state when a
    ''' condition it depends on is false, so only meaningful bits colour a label.
    ''' </summary>
    Private Sub UpdateErrorStatus()
        If Not ServicePresent() Then
            lblErrorStatus.Text = "Error status unknown"
            lblErrorStatus.BackColor = Color.Silver
        ElseIf ErrorsExist() Then
            lblErrorStatus.Text = "Error Exists"
            lblErrorStatus.BackColor = Color.Red
        Else
            lblErrorStatus.Text = "No Errors"
            lblErrorStatus.BackColor = Color.LimeGreen
        End If
    End Sub
    Private Sub UpdateServiceStatus()
        If ServicePresent() Then
            lblServiceStatus.Text = "Service Running"
            lblServiceStatus.BackColor = Color.LimeGreen
        Else
            lblServiceStatus.Text = "Service Not Running"
            lblServiceStatus.BackColor = Color.Red
        End If
    End Sub
    Private Sub UpdateUsbStatus()
        If Not ServicePresent() Then
            lblUsbStatus.Text = "USB status unknown"
            lblUsbStatus.BackColor = Color.Silver
        ElseIf UsbConnected() Then
            lblUsbStatus.Text = "USB Connected"
            lblUsbStatus.BackColor = Color.LimeGreen
        Else
            lblUsbStatus.Text = "USB Not Connected"
            lblUsbStatus.BackColor = Color.Red
        End If
    End Sub
    Private Sub UpdatePowerState()
        If Not ServicePresent() Then
            lblPowerState.Text = "Power state unknown"
            lblPowerState.BackColor = Color.Silver
        ElseIf Not UsbConnected() Then
            lblPowerState.Text = "Power Off"
            lblPowerState.BackColor = Color.Red
        ElseIf PowerOn() Then
            lblPowerState.Text = "Power On"
            lblPowerState.BackColor = Color.LimeGreen
        Else
            lblPowerState.Text = "Power Off"
            lblPowerState.BackColor = Color.Red
        End If
    End Sub
    Private Sub UpdateCcmStatus()
        ' Or evaluates every operand, which is harmless here because the checks only read
        ' mdwStatus. For example, service present, USB connected and power off gives a silver "CCM
        ' status unknown".
        If Not ServicePresent() Or Not UsbConnected() Or Not PowerOn() Then
            lblCcmStatus.Text = "CCM status unknown"
            lblCcmStatus.BackColor = Color.Silver
        ElseIf CcmAvailable() Then
            lblCcmStatus.Text = "CCM Available"
            lblCcmStatus.BackColor = Color.LimeGreen
        Else
            lblCcmStatus.Text = "CCM Not Available"
            lblCcmStatus.BackColor = Color.Red
        End If
    End Sub
    Private Sub UpdateInUseStatus()
        If Not ServicePresent() Or Not UsbConnected() Or Not PowerOn() Or Not CcmAvailable() Then
            lblInUseStatus.Text = "Not In Use"
            lblInUseStatus.BackColor = Color.Silver
        ElseIf InUse() Then
            lblInUseStatus.Text = "CCM Open"
            lblInUseStatus.BackColor = Color.LimeGreen
        Else
            ' Yellow marks a reachable CCM that is not open, as distinct from silver for
            ' unreachable.
            lblInUseStatus.Text = "CCM Closed"
            lblInUseStatus.BackColor = Color.Yellow
        End If
    End Sub
    Private Sub UpdateIoStatus()
        If Not ServicePresent() Or Not UsbConnected() Or Not PowerOn() Or Not CcmAvailable() _
            Or Not InUse() Then
            lblIoStatus.Text = "I/O Not Active"
            lblIoStatus.BackColor = Color.Silver
        ElseIf IoActive() Then
            lblIoStatus.Text = "I/O Active"
            lblIoStatus.BackColor = Color.LimeGreen
        Else
            lblIoStatus.Text = "I/O Not Active"
            lblIoStatus.BackColor = Color.Yellow
        End If
    End Sub

#End Region

#Region "Timer tick methods"

    Private Sub RequestStatus()
        Dim cmd As UInteger = 0
        ' A UInteger writes four bytes, all zero, as the request that ReceiveStatus's reply
        ' answers.
        mWriter.Write(cmd)
    End Sub

    ''' <summary>
    ''' Each condition is compared with the last announced value. Several balloons can be requested
    ''' in one tick, in the order CCM, USB, service, error, each replacing the balloon text.
    ''' </summary>
    Private Sub ShowNotifyBalloonMessage()
        'If CCM availablity changes, then show a message.

        If mbCcmAvail <> CcmAvailable() Then
            If CcmAvailable() Then
                CcmNotifyIcon.BalloonTipText = "CCM 2000 is detected"
            Else
                CcmNotifyIcon.BalloonTipText = "CCM 2000 is not detected"
            End If
            mbCcmAvail = CcmAvailable()
            CcmNotifyIcon.ShowBalloonTip(1000)
        End If

        If mbUsbConnected <> UsbConnected() Then
            If UsbConnected() Then
                CcmNotifyIcon.BalloonTipText = "USB is connected"
            Else
                CcmNotifyIcon.BalloonTipText = "USB is disconnected"
            End If
            mbUsbConnected = UsbConnected()
            CcmNotifyIcon.ShowBalloonTip(1000)
        End If

        If mbServiceAvail <> ServicePresent() Then
            If ServicePresent() Then
                CcmNotifyIcon.BalloonTipText = "CcmAccess service is running"
            Else
                CcmNotifyIcon.BalloonTipText = "CcmAccess service has been stopped"
            End If
            mbServiceAvail = ServicePresent()
            CcmNotifyIcon.ShowBalloonTip(1000)
        End If

        If mbServiceError <> ErrorsExist() Then
            'Only display to the user if the error condition is true.
            If ErrorsExist() Then
                CcmNotifyIcon.BalloonTipText = "CcmAccess service has encountered an error"
                CcmNotifyIcon.ShowBalloonTip(1000)
            End If
            ' The stored flag follows the bit even when it clears, so a later recurrence of the
            ' error shows a balloon again.
            mbServiceError = ErrorsExist()
        End If

    End Sub

    Private Sub UpdateStatusDisplay(ByVal bForceUpdate As Boolean)
        ' Both sides of And are evaluated; the labels refresh only when forced or when bit &H8000
        ' is set.
        If bForceUpdate = False And NotificationValid() = False Then Return

        UpdateServiceStatus()
        UpdateErrorStatus()
        UpdateUsbStatus()
        UpdatePowerState()
        UpdateCcmStatus()
        UpdateInUseStatus()
        UpdateIoStatus()
    End Sub

#End Region

#Region "Contect menu clicks"

    Private Sub exitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles exitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub Form1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' The form is shown at startup, so its first paint hides it again unless the panel was
        ' requested.
        If mbShowPanel = False Then Me.Hide()
    End Sub

    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Dim dwLeft As Integer = label2.Left
        Dim dwWidth As Integer

        ' label2.Left serves as the margin. For example, Width 300, lblServiceStatus.Left 120 and
        ' margin 12 give 300 - 120 - 36 = 144 for every status label.
        dwWidth = Me.Width - lblServiceStatus.Left - (dwLeft * 3)

        lblServiceStatus.Width = dwWidth
        lblErrorStatus.Width = dwWidth
        lblUsbStatus.Width = dwWidth
        lblCcmStatus.Width = dwWidth
        lblPowerState.Width = dwWidth
        lblInUseStatus.Width = dwWidth
        lblIoStatus.Width = dwWidth

    End Sub

    Private Sub showStatusToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles showStatusToolStripMenuItem.Click
        'Show or un-show the panel.

        If sender.CheckState = CheckState.Checked Then
            mbShowPanel = True
            Me.Show()
        Else
            mbShowPanel = False
            Me.Hide()
        End If

    End Sub

    Private Sub timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timer1.Tick
        ' A snapshot taken before polling lets the display and balloons update only when the
        ' status word actually changes; an unchanged word, including one left as it was when no
        ' connection was made, costs no redraw.
        Dim dwLastStatus As UInteger = mdwStatus

        QueryStatus()
        If mdwStatus <> dwLastStatus Then
            UpdateStatusDisplay(False)
            ShowNotifyBalloonMessage()
        End If
    End Sub


#End Region


End Class
