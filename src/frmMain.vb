''' <summary>
''' Lets the user pick a serial port and open it at 115200 baud, 8 data bits, no parity and one stop
''' bit. Once a second it polls the device with a fixed framed request and parses the framed reply
''' in a character state machine that checks an XOR checksum. After three failed polls it shows a
''' prompt. Choosing a file stops the polling, streams the file line by line under the device's
''' one-character handshake while a progress bar updates, and then restarts polling. SerialPort1 and
''' Timer1 are shared by all handlers, and the Open File button is only enabled after the port
''' opens.
''' </summary>
Public Class frmMain
    ''' <summary>
    ''' Filled from GetPortNames on load and used only to fill the port list.
    ''' </summary>
    Dim myPort As Array
    Dim FileName As String
    Dim CodeZeile As String
    Dim FileLaenge As Integer

    Dim Antwort As String
    Dim Command As String
    Dim ReceiveFolder As String
    Dim nZ1_Connect As Integer
    Dim nTrys As Integer

    Dim nRxTimeoutCnt
    Dim mBreak
    Dim MsgBreak = 0
    Dim ch
    Dim RxString As String
    Dim CRCString As String
    Dim NutzString As String
    Dim AktGPSString As String = ""
    Dim WriteFileString As String
    Dim CalcCRCString As String
    ''' <summary>
    ''' nState, nCharCount, CRC and RxString are fields, so a frame only partly received when a tick
    ''' ends is carried into the next tick.
    ''' </summary>
    Dim nState
    Dim nCharCount
    Dim CRC As Integer

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim n As Integer
        btnOpenFile.Enabled = False
        Try
            myPort = IO.Ports.SerialPort.GetPortNames()
            For n = 0 To UBound(myPort, 1)
                cmbPort.Items.Add(myPort(n))
            Next n
            ' With no ports, Items(0) throws, and the handler below shows the message instead.
            cmbPort.Text = cmbPort.Items(0)
        Catch Ex As Exception
            MsgBox("No ComPort available: " & vbCrLf & Ex.Message, vbCritical)
        End Try
    End Sub
    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click

        If cmbPort.Text.Length <> 0 Then
            SerialPort1.PortName = cmbPort.Text
            SerialPort1.BaudRate = 115200
            SerialPort1.Parity = IO.Ports.Parity.None
            SerialPort1.StopBits = IO.Ports.StopBits.One
            SerialPort1.DataBits = 8
            Try
                ' If opening fails, the handler returns before polling starts and before the Open
                ' File button is enabled.
                SerialPort1.Open()
            Catch Ex As Exception
                MsgBox("No ComPort available: " & vbCrLf & Ex.Message, vbCritical)
                Exit Sub
            End Try
            SerialPort1.ReadTimeout = 500
            btnConnect.Enabled = False
            btnOpenFile.Enabled = True
            Timer1.Interval = 1000
            Timer1.Enabled = True
        Else
            MsgBox("No ComPort available !", vbCritical)
        End If
    End Sub
    Private Sub Timer1_Tick(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        SerialPort1.Write(">01?3E<")

        nZ1_Connect = 0
        nRxTimeoutCnt = 0
        MsgBreak = 0

        ' nRxTimeoutCnt counts loop passes that found no byte, not elapsed time, so 10000 empty
        ' checks end the tick without an answer.
        Do While MsgBreak = 0 And nRxTimeoutCnt < 10000
            If SerialPort1.BytesToRead > 0 Then
                ch = SerialPort1.ReadChar
                Select Case nState
                    Case 0 ' warten auf Startbyte
                        If ch = Asc(">") Then
                            nState = 1
                            nCharCount = 0
                            CRC = 0
                            RxString = ""
                        End If

                    Case 1 ' Daten lesen
                        ' More than six characters between ">" and "<", or "<" after fewer than
                        ' two, drops the frame and waits for a new ">".
                        If nCharCount > 5 Or (ch = Asc("<") And nCharCount < 2) Then
                            ' Fehler
                            nState = 0
                        ElseIf ch = Asc("<") Then
                            nState = 0
                            ' For the frame ">01?3E<", RxString is "01?3E" and nCharCount is 5.
                            ' This gives CRCString = Mid(.,4,2) = "3E" and NutzString = Mid(.,1,3)
                            ' = "01?".
                            CRCString = Mid(RxString, nCharCount - 1, 2)
                            NutzString = Mid(RxString, 1, nCharCount - 2)
                            For Each c In NutzString.ToCharArray
                                CRC = CRC Xor Convert.ToInt32(c)
                            Next
                            ' XOR of the payload chars: 30 xor 31 xor 3F = 3E hex, as two hex
                            ' digits like the checksum field.
                            CalcCRCString = Format(CRC, "X2")
                            ' A checksum mismatch drops the frame, and the loop keeps reading
                            ' until timeout.
                            If StrComp(CalcCRCString, CRCString) = 0 Then
                                ' CRC OK
                                If StrComp(Mid(NutzString, 3, 1), "*") = 0 Then
                                    ' Antwort auf Enter 
                                    MsgBreak = 1
                                    nZ1_Connect = 1
                                End If
                            Else
                                nState = 0
                            End If
                        Else
                            RxString = RxString & (Chr(ch))
                            nCharCount = nCharCount + 1
                        End If
                End Select
            Else
                nRxTimeoutCnt = nRxTimeoutCnt + 1
            End If
        Loop

        ' nTrys is not reset by a successful poll, so the prompt appears on every third failed
        ' tick counted since the last prompt.
        If nZ1_Connect = 0 Then
            nTrys = nTrys + 1
            If nTrys > 2 Then
                ' The timer is held off while the modal box is open so that ticks do not run
                ' behind it.
                Timer1.Enabled = False
                MsgBox("Connect DEEPMAX Z1 to PC !", vbOKOnly)
                nTrys = 0
                Timer1.Enabled = True
            End If
        End If

    End Sub
    Private Sub cmbPort_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPort.SelectedIndexChanged
        If SerialPort1.IsOpen = False Then
            SerialPort1.PortName = cmbPort.Text
        Else
            MsgBox("Valid only if port is Closed", vbCritical)
        End If
    End Sub


    Private Sub btnOpenFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenFile.Click
        ' Polling is stopped first, because otherwise the tick's reads would consume the handshake
        ' characters the transfer waits for.
        Timer1.Enabled = False
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            FileName = OpenFileDialog1.FileName
            ' The byte length on disk is the denominator for the progress percentage.
            FileLaenge = My.Computer.FileSystem.GetFileInfo(FileName).Length
            SendFileTextbox.Text = FileName
            SendFileTextbox.TextAlign = HorizontalAlignment.Left

            Using rdr As New IO.StreamReader(FileName)
                ' Device answers "S" to start, "Y" for the next line, "N" to resend the line, and "E"
                ' when done. A device that answers nothing for 5 s is taken as gone.
                SerialPort1.Write("S")
                Dim state = 0
                Dim DatenLaenge = 0
                ' This deadline is pushed back 5 s after every received character, so it bounds
                ' silence and not the whole transfer.
                Dim Antwortzeit = Date.Now.AddSeconds(5)
                Do While state = 0
                    If SerialPort1.BytesToRead > 0 Then
                        ' One character at a time, so answers that arrive together are each taken.
                        Antwort = ChrW(SerialPort1.ReadChar())
                        Select Case Antwort
                            Case "S"
                                CodeZeile = rdr.ReadLine & vbCr
                                ' ReadLine strips the line ending, and CR plus 1 restores its
                                ' size. For example, "abc" followed by CRLF is 5 bytes on disk and
                                ' counts as 4 + 1 = 5.
                                DatenLaenge = Len(CodeZeile) + 1
                                ProgressBar1.Value = 0
                                SerialPort1.Write(CodeZeile)
                            Case "N"
                                ' Pending input is discarded before the same line is resent, so
                                ' that stale characters are not read as the next answer.
                                SerialPort1.DiscardInBuffer()
                                MessageBox.Show("Error!")
                                SerialPort1.Write(CodeZeile)
                            Case "Y"
                                CodeZeile = rdr.ReadLine & vbCr
                                DatenLaenge = DatenLaenge + Len(CodeZeile) + 1
                                SerialPort1.Write(CodeZeile)
                                ' e.g. 1234 of 5000 bytes gives 24.68, stored as 25. Lines without a
                                ' CR count one byte too many, so the value stops at 100.
                                ProgressBar1.Value = Math.Min((DatenLaenge * 100) / FileLaenge, 100)
                                ProgressBar1.Update()
                                ProgressBar1.Refresh()
                            ' "E" ends the loop. Any character other than S, N, Y or E is ignored
                            ' but still resets the deadline.
                            Case "E"
                                rdr.Close()
                                ProgressBar1.Value = 0
                                state = 1
                        End Select
                        Antwortzeit = Date.Now.AddSeconds(5)
                    ElseIf Date.Now > Antwortzeit Then
                        ProgressBar1.Value = 0
                        MsgBox("Connect DEEPMAX Z1 to PC !", vbOKOnly)
                        state = 1
                    End If
                Loop
            End Using
        End If

        ' Polling resumes in every case: after a cancelled dialog, a finished transfer or a
        ' timeout.
        Timer1.Enabled = True
    End Sub

End Class
