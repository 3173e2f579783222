Imports System.Collections.ObjectModel
Imports System.Reflection
Imports System.IO.Pipes
Imports System.Threading
Imports Microsoft.VisualBasic.ApplicationServices

''' <summary>
''' Drives the CcmNotify form through its timer's tick and its tray menu, with a pipe server of
''' the test's own in place of the CcmAccess service.
''' </summary>
Public Class NotifyTests
    Implements IDisposable

    ''' <summary>
    ''' Serves one client the way the service does: each 4-byte command gets the current status.
    ''' </summary>
    Private Class PipeService
        Implements IDisposable

        ''' <summary>
        ''' Written by the test between ticks and read by the serving thread on each command, so a
        ''' change shows at the next tick.
        ''' </summary>
        Friend Status As UInteger
        ''' <summary>
        ''' Set when the serving loop ends by any exception, such as the client closing its end or
        ''' Dispose closing the pipe.
        ''' </summary>
        Friend ReadOnly ClientGone As New ManualResetEvent(False)
        ''' <summary>
        ''' Created by the field initializer, so the pipe exists when New returns, before the thread
        ''' reaches WaitForConnection. It uses the same name the stub service serves.
        ''' </summary>
        Private ReadOnly mPipe As New NamedPipeServerStream("\\.\CcmAccessPipe_Notification")

        Friend Sub New(ByVal status As UInteger)
            Me.Status = status
            ' A background thread, so a server still waiting for a client does not keep the test
            ' process alive.
            Dim pThread As New Thread(AddressOf Serve) With {.IsBackground = True}
            pThread.Start()
        End Sub

        Private Sub Serve()
            Try
                mPipe.WaitForConnection()
                Dim pReader As New BinaryReader(mPipe)
                Dim pWriter As New BinaryWriter(mPipe)
                Do
                    pReader.ReadUInt32()
                    pWriter.Write(Status)
                Loop
            Catch pEx As Exception
                ClientGone.Set()
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' With the pipe closed, the next tick finds no service, as ServiceStopsAndComesBack
            ' checks.
            mPipe.Dispose()
        End Sub

    End Class

    Private mForm As Global.CcmNotify.CcmNotify
    Private mService As PipeService

    ''' <summary>
    ''' Mono's NotifyIcon does not join the form's container, so the form leaves it undisposed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        mForm.CcmNotifyIcon.Dispose()
        mForm.Dispose()
        ' mService stays Nothing in tests that never create one, and
        ' StartsInTrayWithPanelOnlyOnRequest calls Dispose itself before opening a second form.
        If mService IsNot Nothing Then mService.Dispose()
    End Sub

    ''' <summary>
    ''' Starts the form as the program would with the given command line, and lets it paint.
    ''' </summary>
    Private Sub Open(ByVal ParamArray args() As String)
        ' Sets the non-public command line that My.Application reports, so the form sees args such
        ' as -panel as its own arguments.
        GetType(ConsoleApplicationBase).GetProperty("InternalCommandLine", BindingFlags.Instance Or BindingFlags.NonPublic).
            SetValue(Global.CcmNotify.My.MyProject.Application, New ReadOnlyCollection(Of String)(args))
        mForm = StartForm(Global.CcmNotify.My.MyProject.Application)
        ' About 200 ms of handled messages lets the form finish showing or hiding itself before
        ' the test looks at it.
        For i As Integer = 1 To 10
            Application.DoEvents()
            Thread.Sleep(20)
        Next
    End Sub

    Private Sub Tick()
        ' Calling the timer's protected OnTick raises Tick at once, without waiting for its
        ' interval. Member walks the form's base types to find the field by name.
        Raise(Member(mForm, "_timer1"), "OnTick", EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The seven status lines, top to bottom, each as "text/colour".
    ''' </summary>
    Private Function Lines() As String()
        ' Colour names come from Color.Name, such as LimeGreen, Red, Yellow or Silver.
        Return {"lblServiceStatus", "lblErrorStatus", "lblUsbStatus", "lblPowerState", "lblCcmStatus", "lblInUseStatus", "lblIoStatus"}.
            Select(Function(name) mForm.Controls(name).Text & "/" & mForm.Controls(name).BackColor.Name).ToArray()
    End Function

    <Fact>
    Public Sub StartsInTrayWithPanelOnlyOnRequest()
        Open()
        Assert.False(mForm.Visible)
        Assert.Same(mForm.Icon, mForm.CcmNotifyIcon.Icon)
        ' Without -panel the form starts hidden and the tray icon shares the form's icon. Menu
        ' texts are compared with their & access-key marks removed.
        Assert.Equal({"Exit", "Show Status"}, mForm.CcmNotifyIcon.ContextMenuStrip.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text.Replace("&", "")))
        Dispose()
        Open("-panel")
        Assert.True(mForm.Visible)
    End Sub

    Private Sub Expect(ByVal status As UInteger, ByVal ParamArray expected() As String)
        mService.Status = status
        Tick()
        Assert.Equal(expected, Lines())
    End Sub

    <Fact>
    Public Sub ShowsTheStatusOfEachTick()
        Open("-panel")
        mService = New PipeService(0)
        Expect(&H801FUI, "Service Running/LimeGreen", "No Errors/LimeGreen", "USB Connected/LimeGreen", "Power On/LimeGreen",
               "CCM Available/LimeGreen", "CCM Open/LimeGreen", "I/O Active/LimeGreen")
    End Sub

    <Fact>
    Public Sub EachLineDependsOnTheLinesAboveIt()
        Open("-panel")
        mService = New PipeService(0)
        ' Each status clears some of the five low bits of &H801F or sets &H4000. The first line
        ' affected turns red or yellow, and every line below it leaves green except past the error
        ' line. With &H8016, Power Off shows in red although &H10 is still set.
        Expect(&H8016UI, "Service Running/LimeGreen", "No Errors/LimeGreen", "USB Not Connected/Red", "Power Off/Red",
               "CCM status unknown/Silver", "Not In Use/Silver", "I/O Not Active/Silver")
        Expect(&H800FUI, "Service Running/LimeGreen", "No Errors/LimeGreen", "USB Connected/LimeGreen", "Power Off/Red",
               "CCM status unknown/Silver", "Not In Use/Silver", "I/O Not Active/Silver")
        Expect(&H8017UI, "Service Running/LimeGreen", "No Errors/LimeGreen", "USB Connected/LimeGreen", "Power On/LimeGreen",
               "CCM Not Available/Red", "Not In Use/Silver", "I/O Not Active/Silver")
        Expect(&H801DUI, "Service Running/LimeGreen", "No Errors/LimeGreen", "USB Connected/LimeGreen", "Power On/LimeGreen",
               "CCM Available/LimeGreen", "CCM Closed/Yellow", "I/O Not Active/Silver")
        Expect(&HC01BUI, "Service Running/LimeGreen", "Error Exists/Red", "USB Connected/LimeGreen", "Power On/LimeGreen",
               "CCM Available/LimeGreen", "CCM Open/LimeGreen", "I/O Not Active/Yellow")
        ' Without the notification-valid bit the panel keeps what it showed.
        Expect(&H1FUI, "Service Running/LimeGreen", "Error Exists/Red", "USB Connected/LimeGreen", "Power On/LimeGreen",
               "CCM Available/LimeGreen", "CCM Open/LimeGreen", "I/O Not Active/Yellow")
    End Sub

    <Fact>
    Public Sub NoticesChangesInTheTray()
        Open()
        mService = New PipeService(0)
        ' The balloon is compared after every tick, so each expected text depends on the status
        ' before it: &H8019 after &H8011 is a detection, and &H8019 after &H8018 a reconnection.
        For Each pChange In {Tuple.Create(&H8011UI, "CCM 2000 is not detected"), Tuple.Create(&H8019UI, "CCM 2000 is detected"),
                             Tuple.Create(&HC019UI, "CcmAccess service has encountered an error"), Tuple.Create(&H8018UI, "USB is disconnected"),
                             Tuple.Create(&H8019UI, "USB is connected")}
            mService.Status = pChange.Item1
            Tick()
            Assert.Equal(pChange.Item2, mForm.CcmNotifyIcon.BalloonTipText)
        Next
    End Sub

    <Fact>
    Public Sub ServiceStopsAndComesBack()
        Open("-panel")
        mService = New PipeService(&H801FUI)
        Tick()
        ' Once the pipe is gone, the tick shows the service stopped and every other line unknown.
        mService.Dispose()
        Tick()
        Assert.Equal({"Service Not Running/Red", "Error status unknown/Silver", "USB status unknown/Silver", "Power state unknown/Silver",
                      "CCM status unknown/Silver", "Not In Use/Silver", "I/O Not Active/Silver"}, Lines())
        Assert.Equal("CcmAccess service has been stopped", mForm.CcmNotifyIcon.BalloonTipText)
        ' An extra tick with no server keeps the stopped state. The first PipeService is disposed
        ' before the second is made, because both use one pipe name.
        Tick()
        mService = New PipeService(&H801FUI)
        Tick()
        Assert.Equal("Service Running/LimeGreen", Lines().First())
        Assert.Equal("CcmAccess service is running", mForm.CcmNotifyIcon.BalloonTipText)
    End Sub

    <Fact>
    Public Sub TrayMenuShowsThePanelAndExits()
        Open()
        mService = New PipeService(&H801FUI)
        ' This tick makes the form use the pipe, so the server has a client whose departure sets
        ' ClientGone after Exit.
        Tick()
        Dim pItems As ToolStripItemCollection = mForm.CcmNotifyIcon.ContextMenuStrip.Items
        ' Items(1) is Show Status, which toggles the panel's visibility; Items(0) is Exit.
        pItems(1).PerformClick()
        Assert.True(mForm.Visible)
        pItems(1).PerformClick()
        Assert.False(mForm.Visible)
        Dim bIconGone As Boolean = False
        AddHandler mForm.CcmNotifyIcon.Disposed, Sub() bIconGone = True
        pItems(0).PerformClick()
        Assert.True(mForm.IsDisposed And bIconGone)
        ' Exit disposes the form and its icon and drops the pipe client, which ends the server's
        ' loop within the 2-second wait.
        Assert.True(mService.ClientGone.WaitOne(2000))
    End Sub

End Class
