''' <summary>
''' Converts the TD and FD binary files beside a configuration XML into CSV for a chosen frame
''' range, running on the UI thread.
''' </summary>
Public Class Form1

    'Member variables to hold data extracted from XML file
    Dim miNumMics As Integer
    Dim miSampleRate As Integer
    Dim miFdBlocksize As Integer
    Dim miTdBlockSize As Integer
    Dim msSrcBase As String
    Dim msDestBase As String

    'Member variables to for various control purposes
    Dim mbCancel As Boolean

    ''' <summary>
    ''' Derived from file sizes in UpdateDisplay; zero means nothing to convert.
    ''' </summary>
    Dim miFdFrames As Long
    Dim miTdFrames As Long

    ''' <summary>
    ''' Read from the XML; a value above zero enables the matching convert option and file checks.
    ''' </summary>
    Dim miFdLogging As Integer
    Dim miTdLogging As Integer

    Dim mbLogHex As Boolean

    'Local constants
    Const SELECTION_NONE = 0
    Const SELECTION_TD = 1
    Const SELECTION_FD = 2
    Const SELECTION_XML = 3

    ''' <summary>
    ''' One of the SELECTION_ constants; decides which domains are checked by default.
    ''' </summary>
    Dim miSelectionType As Integer

    Const INITIAL_DIRECTORY As String = "C:\Data\Signal Interface Group"

    ''' <summary>
    ''' Size of each value read by ReadInt32; used for seeks and frame counts.
    ''' </summary>
    Const BYTES_PER_INT As Integer = 4

    'Event handlers


    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'On startup, initialize control and variables
        InitializeControls()
        InitializeVariables()

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        'Set the Cancel flag and let the conversion function detect it

        mbCancel = True

    End Sub

    Private Sub btnDest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDest.Click

        'While the Destination field is included for control purposes, there's no need for a pre-existing filename in the Destination box
        'File existence checks are done elsewhere before converting

        lblStatus.Text = "Select destination file"
        fileDialogDest.InitialDirectory = System.IO.Path.GetDirectoryName(txtSource.Text)
        If fileDialogDest.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
        txtDest.Text = fileDialogDest.FileName
        ' Outputs get the domain suffix, e.g. choosing "out.csv" writes "out_TD.CSV" and
        ' "out_FD.CSV".
        msDestBase = System.IO.Path.GetDirectoryName(txtDest.Text) + "\" + System.IO.Path.GetFileNameWithoutExtension(txtDest.Text)
        lblStatus.Text = "Ready"

    End Sub

    Private Sub btnSource_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSource.Click

        lblStatus.Text = "Select source file"
        If fileDialogSource.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub

        chkTranspose.Enabled = False

        'reset the FD/TD checkbox contents
        chkConvertFd.Text = "Convert frequency-domain data?"
        chkConvertTd.Text = "Convert time-domain data?"

        ' Resets only once a file is chosen, so cancelling the dialog keeps the loaded source.
        InitializeVariables()

        'Assume XML selection to start
        txtSource.Text = fileDialogSource.FileName
        miSelectionType = SELECTION_XML
        ' The base is the path without extension; LoadConfiguration appends ".xml" and the
        ' conversions append "_TD.BIN" or "_FD.BIN".
        msSrcBase = System.IO.Path.GetDirectoryName(fileDialogSource.FileName) + "\" + System.IO.Path.GetFileNameWithoutExtension(fileDialogSource.FileName)

        'Determine filetype based on name, looking only past the folder
        Dim iFolderEnd As Integer = msSrcBase.LastIndexOf("\")
        If msSrcBase.ToUpper.IndexOf("_TD", iFolderEnd) >= 0 Then
            ' The base keeps everything before "_TD", e.g. "run_TD.bin" gives "run". The FD test
            ' runs on the already shortened base, so when both markers appear the one earlier in
            ' the name decides the type.
            msSrcBase = msSrcBase.Substring(0, msSrcBase.ToUpper.IndexOf("_TD", iFolderEnd))
            miSelectionType = SELECTION_TD
        End If
        If msSrcBase.ToUpper.IndexOf("_FD", iFolderEnd) >= 0 Then
            msSrcBase = msSrcBase.Substring(0, msSrcBase.ToUpper.IndexOf("_FD", iFolderEnd))
            miSelectionType = SELECTION_FD
        End If

        msDestBase = msSrcBase
        ' This only fills the box; output names come from msDestBase plus "_TD.CSV" or "_FD.CSV".
        txtDest.Text = System.IO.Path.ChangeExtension(txtSource.Text, ".CSV")

        ' Picking a BIN file still loads the XML that shares its base name.
        lblStatus.Text = "Validating source"

        'Try and load the configuration data from XML
        If LoadConfiguration() = False Then
            lblStatus.Text = "Ready"
            Exit Sub
        End If
        lblStatus.Text = "Source validated"

        'On success, update the control state
        UpdateDisplay()

    End Sub


    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click

        ' DisableControls also turns Cancel off, hence it is re-enabled right after.
        DisableControls()
        btnCancel.Enabled = True
        ' The flag stays True after a cancelled run, so it must be cleared before starting again.
        mbCancel = False
        DoConversion()

    End Sub

    Private Sub chkConvertFd_CheckedChanged(sender As Object, e As EventArgs) Handles chkConvertFd.CheckedChanged

        'MagOnly selection is available if FD conversion is enabled
        chkMagOnly.Enabled = chkConvertFd.Checked

    End Sub

    Private Sub chkConvertTd_CheckedChanged(sender As Object, e As EventArgs) Handles chkConvertTd.CheckedChanged

        'Transposition is only necessary for TD data
        chkTranspose.Enabled = chkConvertTd.Checked

    End Sub

    ''' <summary>
    ''' Paths change only through the dialogs, keeping the text in step with msSrcBase and
    ''' msDestBase.
    ''' </summary>
    Private Sub txtDest_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDest.KeyDown

        'Disable keyboard access to the field

        e.SuppressKeyPress = True

    End Sub

    Private Sub txtLast_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLast.TextChanged

        'Check that we have a valid value
        'If so, and it's different, update the slider

        Dim iValue As Integer

        If Integer.TryParse(txtLast.Text, iValue) Then
            If iValue <> sliderLast.Value Then
                ' A TrackBar throws if Value is set outside Minimum..Maximum, so out-of-range
                ' input is replaced with the slider's value instead.
                If iValue >= sliderLast.Minimum And iValue <= sliderLast.Maximum Then
                    sliderLast.Value = iValue
                Else
                    ' Rewriting the text raises TextChanged again, but the value now matches the
                    ' slider, so it stops there.
                    txtLast.Text = sliderLast.Value.ToString
                End If
            End If
        Else
            txtLast.Text = sliderLast.Value.ToString
        End If

    End Sub

    Private Sub txtFirst_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFirst.TextChanged

        'Check that we have a valid value
        'If so, and it's different, update the slider

        Dim iValue As Integer

        If Integer.TryParse(txtFirst.Text, iValue) Then
            If iValue <> sliderFirst.Value Then
                If iValue >= sliderFirst.Minimum And iValue <= sliderFirst.Maximum Then
                    sliderFirst.Value = iValue
                Else
                    txtFirst.Text = sliderFirst.Value.ToString
                End If
            End If
        Else
            txtFirst.Text = sliderFirst.Value.ToString
        End If

    End Sub

    Private Sub txtSource_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSource.KeyDown

        'Disable keyboard access to the field

        e.SuppressKeyPress = True

    End Sub

    ''' <summary>
    ''' Setting Value inside this handler raises ValueChanged again; the second pass finds the
    ''' values in order and only updates the textbox.
    ''' </summary>
    Private Sub sliderFirst_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sliderFirst.ValueChanged

        'Make sure we aren't trying to select impossible values
        'We will always favor the first slider's value

        'By design, the value of sliderFirst can not be greater than that of sliderLast
        If sliderFirst.Value > sliderLast.Value Then sliderFirst.Value = sliderLast.Value

        'Update the textbox
        txtFirst.Text = sliderFirst.Value.ToString

    End Sub

    ''' <summary>
    ''' Clamps up to sliderFirst, so the first slider's value always wins.
    ''' </summary>
    Private Sub sliderLast_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sliderLast.ValueChanged

        'Make sure we aren't trying to select impossible values
        'We will always favor the first slider's value

        'By design, the value of sliderLast can not be less than that of sliderFirst
        If sliderLast.Value < sliderFirst.Value Then sliderLast.Value = sliderFirst.Value

        'Update the textbox
        txtLast.Text = sliderLast.Value.ToString

    End Sub

    'Function Declarations
    Private Sub DisableControls()

        chkTranspose.Enabled = False
        chkMagOnly.Enabled = False
        chkHeaders.Enabled = False
        chkConvertFd.Enabled = False
        chkConvertTd.Enabled = False
        btnStart.Enabled = False
        btnCancel.Enabled = False
        btnSource.Enabled = False
        btnDest.Enabled = False
        sliderFirst.Enabled = False
        sliderLast.Enabled = False
        txtFirst.Enabled = False
        txtLast.Enabled = False

    End Sub

    Private Sub DoConversion()

        Dim sSrc As String
        Dim sDest As String

        'Perform the necessary actions for acutal conversion



        'Make sure that we have valid files for processing
        lblStatus.Text = "Validating files"
        If ValidateFiles() = False Then
            EnableControls()
            btnCancel.Enabled = False
            lblStatus.Text = "Ready"
            Exit Sub
        End If

        'Start processing files
        sSrc = msSrcBase & "_TD.BIN"
        sDest = msDestBase & "_TD.CSV"
        lblStatus.Text = "Converting time-domain data"
        Application.DoEvents()
        ' Time-domain data goes first; a cancel during it skips the FD pass entirely.
        DoConversionTd(sSrc, sDest)
        If mbCancel = False Then
            sSrc = msSrcBase & "_FD.BIN"
            sDest = msDestBase & "_FD.CSV"
            lblStatus.Text = "Converting frequency-domain data"
            Application.DoEvents()
            DoConversionFd(sSrc, sDest)
        End If

        If mbCancel Then
            lblStatus.Text = "Conversion cancelled"
            EnableControls()
            pbarStatus.Value = pbarStatus.Minimum
            btnCancel.Enabled = False
        Else
            lblStatus.Text = "Conversion complete"
            EnableControls()
            pbarStatus.Value = pbarStatus.Minimum
            btnCancel.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Writes one line per microphone per frame, optionally reducing each re/im pair to its
    ''' magnitude.
    ''' </summary>
    Private Sub DoConversionFd(sSrc As String, sDest As String)

        'Frequency-domain specific conversion processing

        Dim iNumInts As Integer
        Dim iNumMics As Integer

        Dim iValue As Integer
        Dim iValueReal As Integer
        Dim iValueImag As Integer
        Dim dMagnitude As Double

        Dim iFirstFrame As Integer
        Dim iLastFrame As Integer
        Dim iFrameCount As Integer
        Dim iFrame As Integer

        Dim pBuffer() As Integer

        Dim m As Integer
        Dim n As Integer

        Dim pWriter As System.IO.StreamWriter
        Dim pReader As System.IO.BinaryReader

        Dim sOutput As String

        Dim sWriteFormat As String = ""
        Dim sStringHead As String = ""

        'Return immmediately if frequency domain data logging is not enabled
        If chkConvertFd.Checked = False Then Exit Sub

        'Return immediately if there are no frames to process
        If miFdFrames = 0 Then Exit Sub

        'Set up the reading and writing structures
        pReader = New System.IO.BinaryReader(New System.IO.FileStream(sSrc, IO.FileMode.Open, IO.FileAccess.Read))
        ' StreamWriter(path) overwrites an existing file; ValidateFiles has already asked about
        ' it.
        pWriter = New System.IO.StreamWriter(sDest)

        'Set an appropriate write format
        If mbLogHex Then
            sWriteFormat = "X8"
            sStringHead = "0x"
        End If

        'Precalculate the frame sizes (all in Ints)
        iFrameCount = miFdBlocksize
        iNumMics = miNumMics
        ' One FD frame holds every microphone's block back to back, microphone m at m *
        ' iFrameCount. E.g. 4 mics with a block size of 512 give 2048 Ints, 8192 bytes per frame.
        ' VB array bounds are inclusive, so the ReDim below allocates one element more than
        ' iNumInts.
        iNumInts = iFrameCount * iNumMics

        'Size the buffer to hold one frame of all microphone data
        ReDim pBuffer(iNumInts)

        'Determine selection bounds
        iFirstFrame = sliderFirst.Value
        ' The sliders span the longer of the two streams, so each conversion clamps to its own
        ' frame count. The seek below starts at the first selected frame, e.g. frame 10 with 2048
        ' Ints per frame is byte 81920.
        iLastFrame = Math.Min(miFdFrames - 1, sliderLast.Value)

        'Move the file pointer to the first frame
        pReader.BaseStream.Seek(CLng(iFirstFrame) * iNumInts * BYTES_PER_INT, System.IO.SeekOrigin.Begin)

        'Initialize progress bar
        pbarStatus.Minimum = iFirstFrame
        ' Progress is counted in frame numbers, from the first to the last selected frame.
        pbarStatus.Maximum = iLastFrame
        pbarStatus.Value = pbarStatus.Minimum

        If chkHeaders.Checked = True Then WriteFdHeader(pWriter)

        'Extract data for each frame
        iFrame = iFirstFrame
        Do While Not mbCancel And iFrame <= iLastFrame

            ' A short or cancelled read ends the loop; the incomplete frame is not written.
            If Not ReadFrame(pReader, pBuffer, iNumInts) Then Exit Do

            For m = 0 To iNumMics - 1

                'Initialize the string for this frame
                sOutput = ""

                'Append any necessary header
                If chkHeaders.Checked Then sOutput = "M" & m.ToString & ","

                'Now for each frame, iterate over each bin. There are 2 write options:
                '   1. Magnitude only
                '   2. Full re/im
                If chkMagOnly.Checked = True Then
                    ' Bins are stored as interleaved real/imaginary pairs, so n steps by 2 and
                    ' each microphone line gets iFrameCount / 2 magnitudes, e.g. 256 values for a
                    ' block size of 512.
                    For n = 0 To iFrameCount - 1 Step 2
                        If mbCancel Then GoTo ConversionCancel
                        ' The real part sits at n and the imaginary part at n + 1. The squares
                        ' below are taken in Double so a large 32-bit value cannot overflow
                        ' Integer arithmetic.
                        iValueReal = pBuffer(m * iFrameCount + n)
                        iValueImag = pBuffer(m * iFrameCount + n + 1)

                        'Magnitude of the complex bin
                        dMagnitude = Math.Sqrt(CDbl(iValueReal) * CDbl(iValueReal) + CDbl(iValueImag) * CDbl(iValueImag))

                        ' The magnitude is always written in decimal with one place; sWriteFormat
                        ' is not applied here.
                        sOutput &= dMagnitude.ToString("f1")
                        ' The last pair starts at iFrameCount - 2, so no comma follows it.
                        If n < iFrameCount - 2 Then sOutput &= ","
                    Next
                Else
                    For n = 0 To iFrameCount - 1
                        If mbCancel Then GoTo ConversionCancel
                        iValue = pBuffer(m * iFrameCount + n)
                        ' "X8" writes all 32 bits as eight hex digits, so -1 becomes 0xFFFFFFFF.
                        sOutput &= sStringHead & iValue.ToString(sWriteFormat)
                        If n < iFrameCount - 1 Then sOutput &= ","
                    Next
                End If

                'WriteLine (to add newline)
                pWriter.WriteLine(sOutput)

            Next
            pbarStatus.Increment(1)
            Application.DoEvents()
            iFrame += 1

        Loop

' Reached both by the GoTo on cancel and by leaving the loop normally, so the reader and writer
' are released on either path.
ConversionCancel:

        'Flush and close the resources
        pReader.Close()
        pWriter.Flush()
        pWriter.Close()
        pWriter.Dispose()

    End Sub

    ''' <summary>
    ''' Writes one line per microphone, or per sample when transposed, for each frame.
    ''' </summary>
    Private Sub DoConversionTd(sSrc As String, sDest As String)

        'Time-domain specific conversion processing

        Dim iNumInts As Integer

        Dim iNumRows As Integer
        Dim iNumColumns As Integer

        Dim iValue As Integer

        Dim iFirstFrame As Integer
        Dim iLastFrame As Integer
        Dim iFrame As Integer

        Dim pBuffer() As Integer

        Dim s As Integer
        Dim m As Integer

        Dim pReader As System.IO.BinaryReader
        Dim pWriter As System.IO.StreamWriter

        Dim sOutput As String

        Dim sWriteFormat As String = ""
        Dim sStringHead As String = ""

        'Return immmediately if time domain data logging is not enabled
        If chkConvertTd.Checked = False Then Exit Sub

        'Return immediately if there are no frames to process
        If miTdFrames = 0 Then Exit Sub

        'Set up the reading and writing structures
        pReader = New System.IO.BinaryReader(New System.IO.FileStream(sSrc, IO.FileMode.Open, IO.FileAccess.Read))
        pWriter = New System.IO.StreamWriter(sDest)

        'Set an appropriate write format
        If mbLogHex Then
            sWriteFormat = "X8"
            sStringHead = "0x"
        End If

        'Determine whether to transpose the data in the file
        'If true, each "row" will consist of lines of data from different microphones
        'If false, each row will consist of lines of different samples from the same microphone
        'Either way, each "column" will be one 32-bit integer that corresponds to the full data line
        If chkTranspose.Checked Then
            iNumRows = miNumMics
            iNumColumns = miTdBlockSize
        Else
            iNumRows = miTdBlockSize
            iNumColumns = miNumMics
        End If

        'Precalculate the frame size (all in Ints)
        iNumInts = iNumRows * iNumColumns

        'Size the buffer to hold one frame of all microphone data
        ReDim pBuffer(iNumInts)

        'Determine selection bounds
        iFirstFrame = sliderFirst.Value
        iLastFrame = Math.Min(miTdFrames - 1, sliderLast.Value)

        'Move the file pointer to the first frame
        pReader.BaseStream.Seek(CLng(iFirstFrame) * iNumInts * BYTES_PER_INT, System.IO.SeekOrigin.Begin)

        'Initialize progress bar
        pbarStatus.Minimum = iFirstFrame
        pbarStatus.Maximum = iLastFrame
        pbarStatus.Value = pbarStatus.Minimum

        If chkHeaders.Checked Then WriteTdHeader(pWriter)

        'Extract data for each frame
        iFrame = iFirstFrame
        Do While Not mbCancel And iFrame <= iLastFrame

            If Not ReadFrame(pReader, pBuffer, iNumInts) Then Exit Do

            ' m walks the output lines, which are microphones when untransposed and samples when
            ' transposed. s walks the values on one line.
            For m = 0 To iNumColumns - 1

                'Initialize the string for this frame
                sOutput = ""

                'Append any necessary header
                If chkHeaders.Checked Then
                    If chkTranspose.Checked Then
                        ' Transposed lines carry no row label, matching the transposed header from
                        ' WriteTdHeader, which has no leading empty cell.
                        sOutput = ""
                    Else
                        sOutput = "M" & m.ToString & ","
                    End If
                End If

                'Now for each frame, iterate over the current column of ints
                For s = 0 To iNumRows - 1
                    If mbCancel Then GoTo ConversionCancel
                    If chkTranspose.Checked Then
                        ' Both branches read the same mic-major buffer, where microphone k's
                        ' samples start at k * miTdBlockSize. With 2 mics and a block size of 3
                        ' the buffer is a0 a1 a2 b0 b1 b2; untransposed lines are "a0,a1,a2" and
                        ' "b0,b1,b2", transposed lines are "a0,b0", "a1,b1" and "a2,b2".
                        iValue = pBuffer(s * iNumColumns + m)
                    Else
                        iValue = pBuffer(m * iNumRows + s)
                    End If
                    sOutput = sOutput & sStringHead & iValue.ToString(sWriteFormat)
                    If s < iNumRows - 1 Then sOutput = sOutput & ","
                Next

                'WriteLine (to add newline)
                pWriter.WriteLine(sOutput)

            Next
            pbarStatus.Increment(1)
            Application.DoEvents()
            iFrame += 1

        Loop

' Shared exit for cancel and normal completion, as in DoConversionFd.
ConversionCancel:

        'Flush and close the resources
        pReader.Close()
        pWriter.Flush()
        pWriter.Close()
        pWriter.Dispose()

    End Sub

    Private Sub EnableControls()

        btnStart.Enabled = True
        btnCancel.Enabled = True
        btnSource.Enabled = True
        btnDest.Enabled = True

        EnableOptions()

    End Sub

    Private Sub EnableOptions()

        'Some controls are conditionally enabled based on available processing data
        chkConvertFd.Enabled = miFdLogging > 0
        chkConvertTd.Enabled = miTdLogging > 0
        ' Options tied to a domain are live only when that domain has data and is checked.
        chkTranspose.Enabled = chkConvertTd.Enabled And chkConvertTd.Checked
        chkMagOnly.Enabled = chkConvertFd.Enabled And chkConvertFd.Checked

        chkHeaders.Enabled = chkConvertFd.Enabled Or chkConvertTd.Enabled
        sliderFirst.Enabled = chkConvertFd.Enabled Or chkConvertTd.Enabled
        sliderLast.Enabled = sliderFirst.Enabled
        txtFirst.Enabled = sliderFirst.Enabled
        txtLast.Enabled = sliderLast.Enabled

    End Sub

    Private Sub InitializeControls()

        'Set up various controls in a default state

        Me.Text = Me.Text & " v" & My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString

        txtSource.Text = ""
        txtDest.Text = ""

        DisableControls()
        btnSource.Enabled = True

        fileDialogSource.FileName = ""
        fileDialogDest.FileName = ""
        fileDialogSource.Filter = "Configuration Files|*.xml|Binary Files|*.bin|All Files|*"
        fileDialogDest.Filter = "CSV files|*.csv|All Files|*"
        fileDialogSource.InitialDirectory = INITIAL_DIRECTORY
        fileDialogDest.InitialDirectory = INITIAL_DIRECTORY

        pbarStatus.Value = 0
        lblStatus.Text = "Ready"

    End Sub

    Private Sub InitializeVariables()

        'Internal variables to be reset whenever the file size is changed
        miNumMics = 0
        miSampleRate = 0
        miFdBlocksize = 0
        miTdBlockSize = 0

        miFdFrames = 0
        miTdFrames = 0

        msSrcBase = ""
        msDestBase = ""

        mbCancel = False

        mbLogHex = False

    End Sub

    Private Function LoadConfiguration() As Boolean

        Dim sConfigFile As String
        Dim pXmlConfig As New System.Xml.XmlDocument
        Dim pXmlNode As System.Xml.XmlNode
        Dim sValue As String

        Dim iValue As Integer
        Dim iVersionMajor As Integer

        sConfigFile = msSrcBase & ".xml"

        If Not System.IO.File.Exists(sConfigFile) Then
            MessageBox.Show("The data definition file: " + sConfigFile + " is missing")
            Return False
        End If

        Try
            'Try and load the given configuration
            pXmlConfig.Load(sConfigFile)

            'Extract the elements from the XML
            '   Version.Major
            pXmlNode = pXmlConfig.SelectSingleNode("CcmConfiguration/VersionInfo/ConfigVersion/Major")
            ' A missing element leaves pXmlNode as Nothing; the resulting NullReferenceException
            ' is a SystemException, so the Catch below reports it and the configuration is
            ' rejected.
            sValue = pXmlNode.FirstChild.Value
            If Integer.TryParse(sValue, iVersionMajor) = False Then Throw New SystemException("Invalid Version entry")
            ' Only the major version is compared; a newer one asks the user, and Cancel rejects
            ' the file.
            If iVersionMajor > My.Application.Info.Version.Major Then
                If MessageBox.Show("The selected configuration file may require a newer version of the utilty. Press OK to continue with this version.", "Compatibility Error", MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.Cancel Then Return False
            End If

            '   SampleRate
            pXmlNode = pXmlConfig.SelectSingleNode("CcmConfiguration/Hardware/Arrays/Array0/Settings/SampleRate")
            sValue = pXmlNode.FirstChild.Value
            If Integer.TryParse(sValue, miSampleRate) = False Then Throw New SystemException("Invalid SampleRate entry")

            '   NumMics
            pXmlNode = pXmlConfig.SelectSingleNode("CcmConfiguration/Hardware/Arrays/Array0/MicrophonePcb/Pcb0/Microphones/NumMics")
            sValue = pXmlNode.FirstChild.Value
            If Integer.TryParse(sValue, miNumMics) = False Then Throw New SystemException("Invalid NumMics entry")

            '   TimeDomainEnable
            pXmlNode = pXmlConfig.SelectSingleNode("CcmConfiguration/Hardware/Arrays/Array0/Settings/TimeDomain/Enabled")
            sValue = pXmlNode.FirstChild.Value
            If Integer.TryParse(sValue, iValue) = False Then Throw New SystemException("Invalid TimeDomain Enabled entry")
            If iValue > 0 Then
                'Only look for remaining values if Enabled
                'NOTE: Older config file may not specify logging, infer based on enabled if necessary
                pXmlNode = pXmlConfig.SelectSingleNode("CcmConfiguration/Hardware/Arrays/Array0/Settings/TimeDomain/Logging")
                ' Logging is optional here: a missing element counts as logging on.
                If pXmlNode Is Nothing Then
                    miTdLogging = 1
                Else
                    sValue = pXmlNode.FirstChild.Value
                    If Integer.TryParse(sValue, miTdLogging) = False Then Throw New SystemException("Invalid TimeDomain Logging entry")
                End If

                pXmlNode = pXmlConfig.SelectSingleNode("CcmConfiguration/Hardware/Arrays/Array0/Settings/TimeDomain/BlockSize")
                sValue = pXmlNode.FirstChild.Value
                If Integer.TryParse(sValue, miTdBlockSize) = False Then Throw New SystemException("Invalid TimeDomain BlockSize entry")
            Else
                ' Zero logging and block size make UpdateDisplay report no frames and
                ' EnableOptions disable this domain.
                miTdLogging = 0
                miTdBlockSize = 0
            End If

            '   FrequencyDomainEnable
            pXmlNode = pXmlConfig.SelectSingleNode("CcmConfiguration/Hardware/Arrays/Array0/Settings/FrequencyDomain/Enabled")
            sValue = pXmlNode.FirstChild.Value
            If Integer.TryParse(sValue, iValue) = False Then Throw New SystemException("Invalid FrequencyDomain Enabled entry")
            If iValue > 0 Then
                'Only look for remaining values if Enabled
                pXmlNode = pXmlConfig.SelectSingleNode("CcmConfiguration/Hardware/Arrays/Array0/Settings/FrequencyDomain/Logging")
                If pXmlNode Is Nothing Then
                    miFdLogging = 1
                Else
                    sValue = pXmlNode.FirstChild.Value
                    If Integer.TryParse(sValue, miFdLogging) = False Then Throw New SystemException("Invalid FrequencyDomain Logging entry")
                End If

                pXmlNode = pXmlConfig.SelectSingleNode("CcmConfiguration/Hardware/Arrays/Array0/Settings/FrequencyDomain/BlockSize")
                sValue = pXmlNode.FirstChild.Value
                If Integer.TryParse(sValue, miFdBlocksize) = False Then Throw New SystemException("Invalid FrequencyDomain BlockSize entry")
            Else
                miFdLogging = 0
                miFdBlocksize = 0
            End If

        Catch pEx As SystemException
            MessageBox.Show("Unable to process configuration: " & pEx.Message)
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Returns False on end of file, cancel or a read error (which is shown), and so ends the
    ''' caller's frame loop without writing that frame.
    ''' </summary>
    Private Function ReadFrame(ByVal binReader As System.IO.BinaryReader, ByVal buffer() As Integer, ByVal framesize As Integer)

        'Read the given number of Int32 from the given binary reader into the given buffer
        'Presumes that the buffer has been allocated such that framesize <= buffer_length

        Dim n As Integer

        'Clear the buffer
        For n = 0 To framesize - 1
            ' Clearing first means a short read leaves zeros rather than values from the previous
            ' frame.
            buffer(n) = 0
        Next

        Try
            For n = 0 To framesize - 1
                If mbCancel Then Return False
                buffer(n) = binReader.ReadInt32
            Next
        Catch pEx As System.IO.EndOfStreamException
            Return False
        Catch pEx As SystemException
            MessageBox.Show("Error reading data: " & pEx.Message)
            'The application may be in a bad state, so the conversion of this file ends here
            Return False
        End Try

        Return True

    End Function

    Private Sub UpdateDisplay()

        'Some controls are set based on number of frames and other parameters
        'After the source is selected, update the control settings and configurations
        'No need to update at any other time as the data is fixed after selection

        miFdFrames = 0
        miTdFrames = 0

        'Extract details of the file and try and infer the number of valid frames
        If miTdBlockSize > 0 AndAlso System.IO.File.Exists(msSrcBase & "_TD.BIN") Then miTdFrames = (New System.IO.FileInfo(msSrcBase & "_TD.BIN")).Length \ (miNumMics * miTdBlockSize * BYTES_PER_INT)
        ' Frames = file length / (mics * block size * 4 bytes). With 4 mics and a block size of
        ' 256 a frame is 4096 bytes, so a 10,000,000 byte file gives 2441. The division is an
        ' integer one, so a trailing partial frame is never counted.
        If miFdBlocksize > 0 AndAlso System.IO.File.Exists(msSrcBase & "_FD.BIN") Then miFdFrames = (New System.IO.FileInfo(msSrcBase & "_FD.BIN")).Length \ (miNumMics * miFdBlocksize * BYTES_PER_INT)
        ' Appends to the text reset in btnSource_Click; without that reset the frame counts would
        ' accumulate.
        chkConvertFd.Text = chkConvertFd.Text & " (" & miFdFrames.ToString & " frames)"
        chkConvertTd.Text = chkConvertTd.Text & " (" & miTdFrames.ToString & " frames)"

        EnableOptions()

        'Set CheckBox states based on:
        '   1. File type selection (only select relevant data)
        '   2. Block size (no data, no processing)
        chkConvertFd.Checked = (miSelectionType = SELECTION_FD Or miSelectionType = SELECTION_XML) And miFdFrames > 0
        chkConvertTd.Checked = (miSelectionType = SELECTION_TD Or miSelectionType = SELECTION_XML) And miTdFrames > 0
        ' Transpose defaults on together with TD conversion.
        chkTranspose.Checked = chkConvertTd.Checked
        ' Headers default on whenever any domain has data.
        chkHeaders.Checked = chkHeaders.Enabled
        chkMagOnly.Checked = False

        'Set numeric bounds based on the number of frames
        Dim iNumFrames As Integer
        If sliderFirst.Enabled Then
            ' The range covers the longer stream, e.g. 100 TD frames and 40 FD frames give 0..99,
            ' and DoConversionFd then stops at frame 39. With no frames at all the range is 0..0.
            iNumFrames = Math.Max(Math.Max(miFdFrames, miTdFrames) - 1, 0)
        Else
            iNumFrames = 0
        End If
        sliderFirst.Minimum = 0
        sliderFirst.Maximum = iNumFrames
        ' sliderFirst goes to 0 before sliderLast is set, so sliderLast_ValueChanged never lifts
        ' the last frame to a stale first value. Values are set after Minimum and Maximum because
        ' a TrackBar rejects values outside its range.
        sliderFirst.Value = 0

        sliderLast.Minimum = 0
        sliderLast.Maximum = iNumFrames
        sliderLast.Value = iNumFrames

        txtFirst.Text = "0"
        txtLast.Text = iNumFrames.ToString

        btnStart.Enabled = True
        btnDest.Enabled = True

        lblStatus.Text = "Ready"

    End Sub

    Private Function ValidateFiles() As Boolean

        'Make sure that the given file conditions are suitable for the current action

        'Basic tests are:
        '   All inputs must exist
        '   XML input should exist
        '   Suggested inputs should exist
        '   Outputs, if they exist, warn prior to overwriting

        Dim sDir As String

        'XML must be present to begin processing
        If Not System.IO.File.Exists(msSrcBase & ".xml") Then
            MessageBox.Show("Source configuration XML file does not exist")
            Return False
        End If

        'Test for dest directory existence, if not request to create it
        sDir = IO.Path.GetDirectoryName(msDestBase & ".CSV")
        ' sDir is the folder of msDestBase, found by giving it a file extension.
        If Not System.IO.Directory.Exists(sDir) Then
            If MessageBox.Show("Destination directory does not exist. Create?", "Create directory?", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then Return False
            System.IO.Directory.CreateDirectory(sDir)
        End If

        'Test for FD source and dest file and check what to do
        If miFdLogging > 0 And chkConvertFd.Checked Then
            ' Only a domain that is about to be converted needs its binary, or has its old
            ' output offered for deletion.
            If System.IO.File.Exists(msSrcBase & "_FD.BIN") = False Then
                MessageBox.Show("Frequency domain binary data file does not exist")
                Return False
            End If
            'Flag error if output file exists.
            If System.IO.File.Exists(msDestBase & "_FD.CSV") Then
                If MessageBox.Show("Frequency domain CSV file already exists. Delete?", "Delete file?", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then Return False
                System.IO.File.Delete(msDestBase & "_FD.CSV")
            End If
        End If

        'Test for TD source and dest file and check what to do
        If miTdLogging > 0 And chkConvertTd.Checked Then
            If System.IO.File.Exists(msSrcBase & "_TD.BIN") = False Then
                MessageBox.Show("Time domain binary data file does not exist")
                Return False
            End If
            'Flag error if output file exists.
            If System.IO.File.Exists(msDestBase & "_TD.CSV") Then
                If MessageBox.Show("Time domain CSV file already exists. Delete?", "Delete file?", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then Return False
                System.IO.File.Delete(msDestBase & "_TD.CSV")
            End If
        End If

        Return True


    End Function

    Private Sub WriteFdHeader(ByVal writer As System.IO.StreamWriter)

        'Write headers
        Dim fBinWidth As Single
        Dim iBin As Integer
        Dim iBlockSize As Integer
        Dim sLine1 As String = ""
        Dim sLine2 As String = ""

        'Uses independent program state as the headers match the data
        If chkHeaders.Checked = False Then Exit Sub

        iBlockSize = miFdBlocksize
        ' Bin width is sample rate over block size, e.g. 48000 / 512 = 93.75 Hz, so bin 1 reads
        ' "93.75Hz - 187.50Hz". Only iBlockSize / 2 bins exist because each takes a Re and an Im
        ' value.
        fBinWidth = CSng(miSampleRate) / CSng(miFdBlocksize)

        ' The leading commas leave an empty cell above the "M" row labels.
        sLine1 = ","
        sLine2 = ","

        'First line holds the frequency range of each bin, second line the value names
        If chkMagOnly.Checked = False Then
            For iBin = 0 To iBlockSize / 2 - 1
                ' The extra comma after each range leaves an empty cell, so the label sits over Re
                ' and the Im column stays blank.
                sLine1 = sLine1 & (fBinWidth * iBin).ToString("f2") & "Hz - " & (fBinWidth * (iBin + 1)).ToString("f2") & "Hz,"
                If iBin < iBlockSize / 2 - 1 Then sLine1 &= ","
                sLine2 &= "Re,Im"
                If iBin < iBlockSize / 2 - 1 Then sLine2 &= ","
            Next
        Else
            For iBin = 0 To iBlockSize / 2 - 1
                sLine1 = sLine1 & (fBinWidth * iBin).ToString("f2") & "Hz - " & (fBinWidth * (iBin + 1)).ToString("f2") & "Hz"
                If iBin < iBlockSize / 2 - 1 Then sLine1 &= ","
                sLine2 &= "Mag"
                If iBin < iBlockSize / 2 - 1 Then sLine2 &= ","
            Next
        End If

        writer.WriteLine(sLine1)
        writer.WriteLine(sLine2)

    End Sub

    Private Sub WriteTdHeader(ByVal writer As System.IO.StreamWriter)

        'Write headers
        Dim iIndex As Integer
        Dim iCount As Integer
        Dim sLine As String = ""

        'Uses independent program state as the headers match the data and title changes based on the transposition
        If chkHeaders.Checked = False Then Exit Sub

        'Write the column headers
        If chkTranspose.Checked Then
            iCount = miNumMics
            For iIndex = 0 To iCount - 1
                sLine = sLine & "M" & iIndex.ToString
                If iIndex < iCount - 1 Then sLine = sLine & ","
            Next
        Else
            iCount = miTdBlockSize
            ' The leading comma leaves an empty cell above the "M" row labels.
            sLine = ","
            For iIndex = 0 To iCount - 1
                sLine = sLine & "S" & iIndex.ToString
                If iIndex < iCount - 1 Then sLine = sLine & ","
            Next
        End If

        writer.WriteLine(sLine)

    End Sub

    ''' <summary>
    ''' Right-clicking the "Last frame:" label toggles hex output. InitializeVariables clears the
    ''' flag, so picking a new source returns to decimal.
    ''' </summary>
    Private Sub Label4_Click(sender As Object, e As MouseEventArgs) Handles Label4.Click

        'Toggle between Hex and Dec view on mouse click
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If mbLogHex = False Then
                mbLogHex = True
                lblStatus.Text = "(Hex)"
            Else
                mbLogHex = False
                lblStatus.Text = "(Dec)"
            End If
        End If

    End Sub
End Class
