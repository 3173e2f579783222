' Stand-in for the CcmAccess service and the CCM 2000 device behind it, which are not here.
' It serves the notification pipe that CcmNotify reads and answers each 4-byte command with the
' current 4-byte status word. The first status word is a hex number on the command line; each hex
' line on standard input replaces it. It ends at the end of its input.
Imports System.IO
Imports System.IO.Pipes
Imports System.Threading

Module CcmService

    Private Const PIPE_NAME As String = "\\.\CcmAccessPipe_Notification"

    Private mdwStatus As UInteger

    Sub Main(ByVal args As String())
        If args.Length > 0 Then mdwStatus = Convert.ToUInt32(args(0), 16)

        Dim pServer As New Thread(AddressOf Serve)
        pServer.IsBackground = True
        pServer.Start()

        Dim sLine As String = Console.ReadLine()
        Do While sLine IsNot Nothing
            If sLine.Trim <> "" Then mdwStatus = Convert.ToUInt32(sLine.Trim, 16)
            sLine = Console.ReadLine()
        Loop
    End Sub

    ''' <summary>
    ''' Serves one client at a time; when a client goes away it waits for the next one.
    ''' </summary>
    Private Sub Serve()
        Do
            Using pPipe As New NamedPipeServerStream(PIPE_NAME)
                pPipe.WaitForConnection()
                Dim pReader As New BinaryReader(pPipe)
                Dim pWriter As New BinaryWriter(pPipe)
                Try
                    Do
                        pReader.ReadUInt32()
                        pWriter.Write(mdwStatus)
                        pWriter.Flush()
                    Loop
                Catch pEx As IOException
                End Try
            End Using
        Loop
    End Sub

End Module
