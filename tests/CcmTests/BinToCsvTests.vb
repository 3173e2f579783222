Imports CcmBinToCsv

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives Form1 through its controls on a recording of 2 microphones whose TD value of frame f,
''' microphone m and sample s is f * 100 + m * 10 + s (TD block 3, FD block 4 = 2 Re/Im bins).
''' </summary>
Public Class BinToCsvTests
    Implements IDisposable

    ''' <summary>
    ''' The configuration every test starts from: version Major 1, 48000 Hz, 2 microphones, TD block
    ''' 3 and FD block 4, both domains enabled and logged. Tests make bad copies by replacing the
    ''' substrings "&gt;48000&lt;" and "&lt;Major&gt;1", so those must stay as written.
    ''' </summary>
    Private Const CONFIG As String =
        "<CcmConfiguration><VersionInfo><ConfigVersion><Major>1</Major></ConfigVersion></VersionInfo>" &
        "<Hardware><Arrays><Array0><Settings><SampleRate>48000</SampleRate>" &
        "<TimeDomain><Enabled>1</Enabled><Logging>1</Logging><BlockSize>3</BlockSize></TimeDomain>" &
        "<FrequencyDomain><Enabled>1</Enabled><Logging>1</Logging><BlockSize>4</BlockSize></FrequencyDomain>" &
        "</Settings><MicrophonePcb><Pcb0><Microphones><NumMics>2</NumMics></Microphones></Pcb0></MicrophonePcb>" &
        "</Array0></Arrays></Hardware></CcmConfiguration>"

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own empty directory, which
    ''' Dispose deletes along with everything written into it.
    ''' </summary>
    Private ReadOnly msDir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly mForm As Form1 = StartForm(Global.CcmBinToCsv.My.MyProject.Application)

    Public Sub New()
        Directory.CreateDirectory(msDir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mForm.Dispose()
        Directory.Delete(msDir, True)
    End Sub

    Private Function Run(ByVal name As String) As String
        Return Path.Combine(msDir, name)
    End Function

    ''' <summary>
    ''' Writes run.xml and the BIN files; a fraction of a frame leaves a partial frame at the end.
    ''' </summary>
    Private Sub WriteRun(Optional ByVal tdFrames As Double = 4, Optional ByVal fdFrames As Double = 4, Optional ByVal config As String = CONFIG)
        If config IsNot Nothing Then File.WriteAllText(Run("run.xml"), config)
        WriteBin(Run("run_TD.BIN"), tdFrames, 3)
        WriteBin(Run("run_FD.BIN"), fdFrames, 4)
    End Sub

    Private Sub WriteBin(ByVal sPath As String, ByVal frames As Double, ByVal blockSize As Integer)
        Using pWriter As New BinaryWriter(File.Create(sPath))
            ' A frame holds 2 microphones * blockSize Int32 values. CInt rounds half to even, so
            ' 3.75 frames of block 3 give CInt(22.5) = 22 values: three whole frames of 18 plus 4
            ' values of a partial one.
            For i As Integer = 0 To CInt(frames * 2 * blockSize) - 1
                ' Splits i into frame i \ (2 * blockSize), microphone (i \ blockSize) Mod 2 and
                ' sample i Mod blockSize; with block 3, i = 7 is frame 1, microphone 0, sample 1,
                ' written as 101.
                pWriter.Write((i \ (2 * blockSize)) * 100 + ((i \ blockSize) Mod 2) * 10 + i Mod blockSize)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' The first answer fills the source file dialog with a path under the test directory, and any
    ''' further answers go to boxes shown after it.
    ''' </summary>
    Private Function ChooseSource(ByVal name As String, ByVal ParamArray answers() As String) As List(Of String)
        mForm.fileDialogSource.InitialDirectory = msDir
        Return Answering(AddressOf mForm.btnSource.PerformClick, {Run(name)}.Concat(answers).ToArray())
    End Function

    ''' <summary>
    ''' res.csv exists before it is picked, and the outputs are named from it as res_TD.CSV and
    ''' res_FD.CSV in the same directory.
    ''' </summary>
    Private Sub ChooseDestination()
        Directory.CreateDirectory(Run("out"))
        File.WriteAllText(Run("out/res.csv"), "")
        Answering(AddressOf mForm.btnDest.PerformClick, Run("out/res.csv"))
    End Sub

    ''' <summary>
    ''' Answers go only to boxes, such as create or delete questions, in the order the form shows
    ''' them.
    ''' </summary>
    Private Function Start(ByVal ParamArray answers() As String) As List(Of String)
        Return Answering(AddressOf mForm.btnStart.PerformClick, answers)
    End Function

    Private Function Csv(ByVal name As String) As String()
        Return File.ReadAllLines(Run(name))
    End Function

    <Fact>
    Public Sub OpensWithOnlySourceBrowse()
        Assert.Equal("CcnAccess Logfile Conversion Utility v1.0", mForm.Text)
        Assert.Equal("Ready", mForm.lblStatus.Text)
        Assert.True(mForm.btnSource.Enabled)
        Assert.False(mForm.btnDest.Enabled Or mForm.btnStart.Enabled Or mForm.btnCancel.Enabled Or mForm.chkConvertTd.Enabled)
    End Sub

    <Fact>
    Public Sub SourceCountsWholeFramesAndChecksBoth()
        WriteRun(3.75, 3.75)
        ' The partial last frame is not counted, so both domains show 3 frames and the last-frame
        ' slider runs from 0 to 2.
        Assert.Empty(ChooseSource("run.xml"))
        Assert.Equal("Convert time-domain data? (3 frames)", mForm.chkConvertTd.Text)
        Assert.Equal("Convert frequency-domain data? (3 frames)", mForm.chkConvertFd.Text)
        Assert.True(mForm.chkConvertTd.Checked And mForm.chkConvertFd.Checked)
        Assert.Equal(2, mForm.sliderLast.Maximum)
        Assert.Equal("Ready", mForm.lblStatus.Text)
        ' No answer is queued, so Answer cancels the dialog, and the earlier source and its frame
        ' counts stay.
        Answering(AddressOf mForm.btnSource.PerformClick)
        Assert.Equal("Convert time-domain data? (3 frames)", mForm.chkConvertTd.Text)
        Assert.Empty(Start())
        Assert.Equal("Conversion complete", mForm.lblStatus.Text)
    End Sub

    <Fact>
    Public Sub MissingOrEmptyBinariesHaveNoFrames()
        WriteRun()
        ' A missing FD binary counts as zero frames and leaves its box unchecked without raising a
        ' box.
        File.Delete(Run("run_FD.BIN"))
        Assert.Empty(ChooseSource("run.xml"))
        Assert.Equal("Convert frequency-domain data? (0 frames)", mForm.chkConvertFd.Text)
        Assert.False(mForm.chkConvertFd.Checked)
        Assert.Empty(Start())
        ' Transposed output has one header line plus one line per sample: 1 + 4 frames * 3 samples
        ' = 13.
        Assert.Equal(1 + 4 * 3, Csv("run_TD.CSV").Length)
        ' Zero-byte binaries leave both domains unchecked and the slider maximum at 0.
        WriteRun(0, 0)
        Assert.Empty(ChooseSource("run.xml"))
        Assert.False(mForm.chkConvertTd.Checked Or mForm.chkConvertFd.Checked)
        Assert.Equal(0, mForm.sliderLast.Maximum)
    End Sub

    <Fact>
    Public Sub BinSourceChecksOnlyItsDomain()
        WriteRun()
        ChooseSource("run_TD.BIN")
        Assert.True(mForm.chkConvertTd.Checked And mForm.chkConvertFd.Enabled)
        Assert.False(mForm.chkConvertFd.Checked)
        ChooseSource("run_FD.BIN")
        Assert.True(mForm.chkConvertFd.Checked And mForm.chkConvertTd.Enabled)
        Assert.False(mForm.chkConvertTd.Checked)
        ' A directory whose name holds _td does not make run.xml count as a TD choice, so both
        ' domains are still checked.
        Directory.CreateDirectory(Run("a_td"))
        For Each sName As String In {"run.xml", "run_TD.BIN", "run_FD.BIN"}
            File.Move(Run(sName), Run("a_td/" & sName))
        Next
        Assert.Empty(ChooseSource("a_td/run.xml"))
        Assert.True(mForm.chkConvertTd.Checked And mForm.chkConvertFd.Checked)
    End Sub

    <Fact>
    Public Sub SourceRejectsBadConfigurations()
        ' No run.xml is written, and the fresh directory has none.
        WriteRun(config:=Nothing)
        Assert.EndsWith("run.xml is missing", ChooseSource("run_TD.BIN").Single())
        File.WriteAllText(Run("run.xml"), CONFIG.Replace(">48000<", ">fast<"))
        Assert.Equal({"Unable to process configuration: Invalid SampleRate entry"}, ChooseSource("run.xml"))
        File.WriteAllText(Run("run.xml"), CONFIG.Replace("<Major>1", "<Major>2"))
        ' A newer Major version only warns: Cancel keeps Start disabled, while OK accepts the
        ' source.
        Assert.StartsWith("The selected configuration file may require a newer version", ChooseSource("run.xml", "Cancel").Single())
        Assert.False(mForm.btnStart.Enabled)
        ChooseSource("run.xml", "OK")
        Assert.True(mForm.btnStart.Enabled)
    End Sub

    <Fact>
    Public Sub DestinationNamesTheOutputs()
        WriteRun()
        ChooseSource("run.xml")
        ChooseDestination()
        Start()
        Assert.True(File.Exists(Run("out/res_TD.CSV")) And File.Exists(Run("out/res_FD.CSV")))
    End Sub

    <Fact>
    Public Sub FrameRangeKeepsFirstAtOrBelowLast()
        WriteRun()
        ChooseSource("run.xml")
        ' With frames 0 to 3, a first above the last is pulled down to the last. An out-of-range
        ' last (9) or a non-numeric first is refused and leaves the previous value.
        mForm.txtLast.Text = "1"
        mForm.txtFirst.Text = "3"
        Assert.Equal("1", mForm.txtFirst.Text)
        mForm.txtLast.Text = "9"
        mForm.txtFirst.Text = "x"
        Assert.Equal("1", mForm.txtLast.Text)
        Assert.Equal("1", mForm.txtFirst.Text)
        Start()
        ' Only frame 1 is converted: 100 to 102 for microphone 0 and 110 to 112 for microphone 1.
        Assert.Equal({"M0,M1", "100,110", "101,111", "102,112"}, Csv("run_TD.CSV"))
    End Sub

    <Fact>
    Public Sub EachStreamStopsAtItsOwnLastFrame()
        WriteRun(4, 2)
        ChooseSource("run.xml")
        ' TD converts frames 1 to 3 (1 + 3 * 3 lines). FD has only frames 0 and 1, so it stops
        ' after frame 1.
        mForm.txtFirst.Text = "1"
        Start()
        Assert.Equal(1 + 3 * 3, Csv("run_TD.CSV").Length)
        ' Skip(2) drops the two FD header lines, and each remaining row is one microphone's four
        ' values of frame 1.
        Assert.Equal({"M0,100,101,102,103", "M1,110,111,112,113"}, Csv("run_FD.CSV").Skip(2))
    End Sub

    <Fact>
    Public Sub FirstFrameBeyondTwoGigabytes()
        WriteRun(1, 1)
        ' OpenWrite keeps the one-frame file and extends it. A TD frame is 2 * 3 * 4 = 24 bytes,
        ' so frame 99999999 starts at byte 2,399,999,976, past Int32.MaxValue; 24L keeps the
        ' product a Long.
        Using pWriter As New BinaryWriter(File.OpenWrite(Run("run_TD.BIN")))
            pWriter.BaseStream.Position = 24L * 99999999
            ' Frame 99999999 gets 1, 2, 3 for microphone 0 and 11, 12, 13 for microphone 1, and
            ' the bytes skipped over read as zeros.
            For Each iValue As Integer In {1, 2, 3, 11, 12, 13}
                pWriter.Write(iValue)
            Next
        End Using
        ChooseSource("run_TD.BIN")
        mForm.txtFirst.Text = "99999999"
        Start()
        Assert.Equal({"M0,M1", "1,11", "2,12", "3,13"}, Csv("run_TD.CSV"))
    End Sub

    <Fact>
    Public Sub ConvertsTimeDomainTransposedWithHeaders()
        WriteRun(1, 1)
        ChooseSource("run.xml")
        Start()
        Assert.Equal("Conversion complete", mForm.lblStatus.Text)
        ' By default the output is transposed with headers: one row per sample and one column per
        ' microphone.
        Assert.Equal({"M0,M1", "0,10", "1,11", "2,12"}, Csv("run_TD.CSV"))
    End Sub

    <Fact>
    Public Sub TimeDomainLayouts()
        WriteRun(1, 1)
        ChooseSource("run.xml")
        mForm.chkTranspose.Checked = False
        Start()
        ' Untransposed, each row is a microphone and the header names samples S0 to S2.
        Assert.Equal({",S0,S1,S2", "M0,0,1,2", "M1,10,11,12"}, Csv("run_TD.CSV"))
        mForm.chkHeaders.Checked = False
        ' Both CSVs already exist, so the two Yes answers confirm deleting them.
        Start("Yes", "Yes")
        Assert.Equal({"0,1,2", "10,11,12"}, Csv("run_TD.CSV"))
        mForm.chkTranspose.Checked = True
        Start("Yes", "Yes")
        Assert.Equal({"0,10", "1,11", "2,12"}, Csv("run_TD.CSV"))
    End Sub

    <Fact>
    Public Sub ConvertsFrequencyDomainReIm()
        WriteRun(1, 1)
        ChooseSource("run_FD.BIN")
        Start()
        ' At 48000 Hz, block 4 makes 2 bins of 12000 Hz each up to 24000 Hz. Each band label spans
        ' its Re and Im columns, so an empty cell follows it.
        Assert.Equal({",0.00Hz - 12000.00Hz,,12000.00Hz - 24000.00Hz,", ",Re,Im,Re,Im", "M0,0,1,2,3", "M1,10,11,12,13"}, Csv("run_FD.CSV"))
        ' A BIN source leaves the other domain unchecked, so no TD CSV is written.
        Assert.False(File.Exists(Run("run_TD.CSV")))
    End Sub

    <Fact>
    Public Sub FrequencyDomainMagnitudes()
        WriteRun(1, 1)
        ChooseSource("run_FD.BIN")
        mForm.chkMagOnly.Checked = True
        Start()
        ' Each magnitude is sqrt(Re^2 + Im^2) to one decimal: sqrt(0 + 1) = 1.0, sqrt(4 + 9) =
        ' 3.6, sqrt(100 + 121) = 14.9, sqrt(144 + 169) = 17.7.
        Assert.Equal({",0.00Hz - 12000.00Hz,12000.00Hz - 24000.00Hz", ",Mag,Mag", "M0,1.0,3.6", "M1,14.9,17.7"}, Csv("run_FD.CSV"))
    End Sub

    <Fact>
    Public Sub RightClickOnLastFrameTogglesHex()
        WriteRun(1, 1)
        ChooseSource("run.xml")
        Raise(mForm.Label4, "OnClick", New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
        Assert.Equal("(Hex)", mForm.lblStatus.Text)
        mForm.chkMagOnly.Checked = True
        Start()
        ' In hex mode each TD value is written as 0x and 8 digits (10 is 0x0000000A), while FD
        ' magnitudes stay decimal.
        Assert.Equal("0x00000000,0x0000000A", Csv("run_TD.CSV")(1))
        Assert.Equal("M0,1.0,3.6", Csv("run_FD.CSV")(2))
        ' A left click does not toggle the mode, so the status keeps its text; the next right
        ' click returns to decimal.
        Raise(mForm.Label4, "OnClick", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        Assert.Equal("Conversion complete", mForm.lblStatus.Text)
        Raise(mForm.Label4, "OnClick", New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
        Assert.Equal("(Dec)", mForm.lblStatus.Text)
    End Sub

    <Fact>
    Public Sub StartChecksFilesFirst()
        WriteRun()
        ChooseSource("run.xml")
        ChooseDestination()
        Directory.Delete(Run("out"), True)
        File.Delete(Run("run_TD.BIN"))
        ' The destination is checked before the TD binary. Yes creates the directory, then the
        ' missing binary ends the start with a one-button box and no conversion, so the status
        ' stays Ready.
        Assert.Equal({"Destination directory does not exist. Create?", "Time domain binary data file does not exist"}, Start("Yes"))
        Assert.True(Directory.Exists(Run("out")))
        Assert.Equal("Ready", mForm.lblStatus.Text)
        File.Delete(Run("run.xml"))
        ' The XML is checked before the binary, so with both missing only its box appears.
        Assert.Equal({"Source configuration XML file does not exist"}, Start())
    End Sub

    <Fact>
    Public Sub ExistingOutputKeptWhenDeletionRefused()
        WriteRun()
        ChooseSource("run.xml")
        File.WriteAllText(Run("run_TD.CSV"), "keep")
        ' Refusing to delete the TD CSV stops the whole start, so no FD CSV is written either.
        Assert.Equal({"Time domain CSV file already exists. Delete?"}, Start("No"))
        Assert.Equal("keep", File.ReadAllText(Run("run_TD.CSV")))
        Assert.False(File.Exists(Run("run_FD.CSV")))
    End Sub

    <Fact>
    Public Sub CancelStopsTheRunningPass()
        WriteRun(5000, 5000)
        ChooseSource("run.xml")
        ' This Forms timer can tick only while the Start handler pumps messages. Once the progress
        ' bar has moved, it clicks Cancel, and it keeps running for the second start.
        Using pTimer As New Timer With {.Interval = 1}
            AddHandler pTimer.Tick, Sub() If mForm.pbarStatus.Value > mForm.pbarStatus.Minimum Then mForm.btnCancel.PerformClick()
            pTimer.Start()
            Start()
            Assert.Equal("Conversion cancelled", mForm.lblStatus.Text)
            ' Cancel lands in the TD pass: at least the header and one frame of 3 rows are
            ' written, and the FD pass never begins.
            Assert.InRange(Csv("run_TD.CSV").Length, 1 + 3, 3 * 5000)
            Assert.False(File.Exists(Run("run_FD.CSV")))
            ' With TD unchecked, only FD runs and the old TD CSV raises no question. The partial
            ' FD file holds its 2 header lines and at least 2 microphone rows.
            mForm.chkConvertTd.Checked = False
            Start()
            Assert.Equal("Conversion cancelled", mForm.lblStatus.Text)
            Assert.InRange(Csv("run_FD.CSV").Length, 2 + 2, 2 * 5000)
        End Using
    End Sub

End Class
