<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Checks the built program from outside: starts ZallaTia.exe under mono as its own process and
''' looks for its window title in the X window tree.
''' </summary>
Public Class StartTest

    ' The start as the README's start command does it: mono ZallaTia.exe on $DISPLAY.
    <Fact>
    Sub ProgramStartsAndShowsItsWindow()
        Using program = Process.Start("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ZallaTia.exe") & """")
            Try
                Dim stopAt = Date.Now.AddSeconds(30)
                ' Polls every half second for up to 30 seconds; the title is matched with its
                ' surrounding double quotes, the way the tree listing prints window names.
                Do Until WindowTitles().Contains("""Zalvavia Z1 Flash Tool""") Or Date.Now > stopAt
                    Threading.Thread.Sleep(500)
                Loop
                Assert.Contains("""Zalvavia Z1 Flash Tool""", WindowTitles())
                ' WaitForExit returning False after two seconds shows the program is still running
                ' once its window is up.
                Assert.False(program.WaitForExit(2000))
            Finally
                ' Kills the program whether or not the asserts passed, so no window is left over
                ' for the next test.
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
    End Sub

    Shared Function WindowTitles() As String
        ' Output is redirected, which needs UseShellExecute False, and read to the end before the
        ' process is disposed.
        Using tree = Process.Start(New ProcessStartInfo("xwininfo", "-root -tree") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return tree.StandardOutput.ReadToEnd()
        End Using
    End Function
End Class

''' <summary>
''' xUnit makes a new instance for each test, so every test gets its own frmMain and an empty Boxes,
''' and Dispose releases that form.
''' </summary>
Public Class FrmMainTests
    Implements IDisposable

    ' Folder of the serial lines that scripts/test.sh opens: z1 and garble, each with a Z1
    ' stand-in (flash memory NAME.hex, log NAME.log), and silent, with nothing on its other end.
    Shared ReadOnly Lines As String = Environment.GetEnvironmentVariable("ZALLATIA_LINES")
    ''' <summary>
    ''' Four data records; Flash adds the end-of-file record after them.
    ''' </summary>
    Shared ReadOnly Records As String() = {
        ":10010000214601360121470136007EFE09D2190140",
        ":100110002146017E17C20001FF5F16002148011928",
        ":10012000194E79234623965778239EDA3F01B2CAA7",
        ":100130003F0156702B5E712B722B732146013421C7"}
    ReadOnly Main As New ZallaTia.frmMain
    ReadOnly Boxes As New List(Of String)

    ' Runs action while a timer answers each box that opens meanwhile: a message box is read
    ' into Boxes and closed; the file dialog opens fileName, or is cancelled when there is none.
    Sub Answering(action As Action, Optional fileName As String = Nothing)
        ' A Windows Forms timer ticks only while messages are pumped, that is, while action shows
        ' a modal dialog or calls DoEvents; a box opened by action holds action until a tick
        ' closes it.
        Using answer As New Timer With {.Interval = 100}
            AddHandler answer.Tick,
                Sub()
                    ' The forms are copied with ToList first, because closing a box changes
                    ' Application.OpenForms during the loop.
                    For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot Main).ToList()
                        If box.GetType().Name = "MessageBoxForm" Then
                            ' Reads the text from a non-public field of Mono's message box form
                            ' through reflection, since the form offers no public property for it.
                            Boxes.Add(CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)))
                            box.Close()
                        Else
                            ' The dialog's editable combo box takes the path as the typed file
                            ' name.
                            If fileName IsNot Nothing Then box.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                            box.Controls.OfType(Of Button)().First(Function(b) b.Text = If(fileName Is Nothing, "Cancel", "Open")).PerformClick()
                        End If
                    Next
                End Sub
            answer.Start()
            action()
        End Using
    End Sub

    ' Lets the probe timer tick for the given seconds, or until a box has come.
    Sub Wait(seconds As Double)
        Dim stopAt = Date.Now.AddSeconds(seconds)
        Answering(Sub()
                      ' DoEvents lets Timer1 and the answering timer tick while this thread waits;
                      ' the loop ends early once any box has been read.
                      Do While Date.Now < stopAt And Boxes.Count = 0
                          Application.DoEvents()
                          Threading.Thread.Sleep(10)
                      Loop
                  End Sub)
    End Sub

    Sub Connect(line As String)
        Answering(AddressOf Main.Show)
        Main.cmbPort.Text = IO.Path.Combine(Lines, line)
        Answering(AddressOf Main.btnConnect.PerformClick)
    End Sub

    ' Flashes Records and the end-of-file record, with the given line ends, and returns what
    ' the Z1 stand-in kept. A transfer that never ends fails when the watchdog closes the port.
    Function Flash(line As String, Optional lineEnd As String = vbCrLf) As String()
        Dim file = IO.Path.Combine(Lines, line & "-flash.hex")
        ' With CRLF the file is the four records and ":00000001FF", each followed by CRLF,
        ' including a final one.
        IO.File.WriteAllText(file, String.Join(lineEnd, Records) & lineEnd & ":00000001FF" & lineEnd)
        If Not Main.SerialPort1.IsOpen Then Connect(line)
        ' If the transfer hangs, closing SerialPort1 on a thread-pool thread after 30 seconds
        ' makes it fail instead of blocking the test; disposing the timer after the click cancels
        ' it.
        Using watchdog As New Threading.Timer(Sub(state) Main.SerialPort1.Close(), Nothing, 30000, Threading.Timeout.Infinite)
            Answering(AddressOf Main.btnOpenFile.PerformClick, file)
        End Using
        Assert.Equal(file, Main.SendFileTextbox.Text)
        Assert.Equal(0, Main.ProgressBar1.Value)
        Assert.True(Main.Timer1.Enabled)
        Dim memory = IO.Path.Combine(Lines, line & ".hex")
        Return If(IO.File.Exists(memory), IO.File.ReadAllLines(memory), {})
    End Function

    <Fact>
    Sub LoadListsThePortsAndDisablesFlash()
        Answering(AddressOf Main.Show)
        Dim ports = IO.Ports.SerialPort.GetPortNames()
        ' The expected list is the system's port list at this moment, with its first entry
        ' preselected.
        Assert.Equal(ports, Main.cmbPort.Items.Cast(Of String)())
        Assert.Equal(ports(0), Main.cmbPort.Text)
        Assert.False(Main.btnOpenFile.Enabled)
    End Sub

    <Fact>
    Sub ConnectOpensTheNamedPort()
        Answering(AddressOf Main.Show)
        Main.cmbPort.Text = ""
        Answering(AddressOf Main.btnConnect.PerformClick)
        Assert.Equal({"No ComPort available !"}, Boxes)
        Assert.False(Main.SerialPort1.IsOpen)

        ' A path with nothing behind it gives a box beginning "No ComPort available: " and leaves
        ' Connect enabled.
        Main.cmbPort.Text = IO.Path.Combine(Lines, "missing")
        Answering(AddressOf Main.btnConnect.PerformClick)
        Assert.StartsWith("No ComPort available: ", Boxes.Last())
        Assert.False(Main.SerialPort1.IsOpen)
        Assert.True(Main.btnConnect.Enabled)

        Connect("z1")
        Assert.True(Main.SerialPort1.IsOpen)
        Assert.Equal(IO.Path.Combine(Lines, "z1"), Main.SerialPort1.PortName)
        Assert.Equal(115200, Main.SerialPort1.BaudRate)
        Assert.False(Main.btnConnect.Enabled)
        Assert.True(Main.btnOpenFile.Enabled)
        Assert.True(Main.Timer1.Enabled)
    End Sub

    <Fact>
    Sub PickedPortIsTakenOnlyWhileClosed()
        Answering(AddressOf Main.Show)
        Main.cmbPort.Items.Add(IO.Path.Combine(Lines, "z1"))
        Main.cmbPort.SelectedIndex = Main.cmbPort.Items.Count - 1
        Assert.Equal(IO.Path.Combine(Lines, "z1"), Main.SerialPort1.PortName)

        ' Once the port is open, picking another entry brings a box and keeps the old PortName.
        Answering(AddressOf Main.btnConnect.PerformClick)
        Answering(Sub() Main.cmbPort.SelectedIndex = 0)
        Assert.Equal({"Valid only if port is Closed"}, Boxes)
        Assert.Equal(IO.Path.Combine(Lines, "z1"), Main.SerialPort1.PortName)
    End Sub

    <Fact>
    Sub ProbeAnsweredByTheZ1GivesNoBox()
        Connect("z1")
        ' Wait returns as soon as a box appears, so an empty Boxes after 4.5 seconds means no tick
        ' asked for the device.
        Wait(4.5)
        Assert.Empty(Boxes)
    End Sub

    <Fact>
    Sub ProbeWithoutAnswerAsksForTheZ1ByTheThirdTick()
        Connect("silent")
        Wait(4.5)
        Assert.Equal({"Connect DEEPMAX Z1 to PC !"}, Boxes)
    End Sub

    <Fact>
    Sub FlashWritesEveryRecordToTheZ1()
        Assert.Equal(Records, Flash("z1"))
        ' Line feeds alone: the progress count, made for CRLF, runs past the file's length.
        Assert.Equal(Records, Flash("z1", vbLf))
        Assert.Empty(Boxes)
    End Sub

    <Fact>
    Sub FlashEndsWhenTheZ1FallsSilent()
        ' The test plays the device itself on the other end of the silent line.
        Using device As New IO.Ports.SerialPort(IO.Path.Combine(Lines, "silent.dev"), 115200)
            device.Open()
            Connect("silent")
            ' Its answers S and Y arrive together, then nothing more.
            device.Write("SY")
            ' A short pause lets both characters arrive before the flash starts.
            Threading.Thread.Sleep(200)
            Assert.Empty(Flash("silent"))
            ' The program sent "S", the first record, took the buffered Y, sent the second record
            ' and then got no answer; records go out ended by CR alone.
            Assert.EndsWith("S" & Records(0) & vbCr & Records(1) & vbCr, device.ReadExisting())
            Assert.Equal({"Connect DEEPMAX Z1 to PC !"}, Boxes)
        End Using
    End Sub

    <Fact>
    Sub FlashResendsARecordTheZ1Refused()
        Assert.Equal(Records, Flash("garble"))
        Assert.Equal({"Error!"}, Boxes)
    End Sub

    <Fact>
    Sub FlashCancelledSendsNothing()
        Dim log = IO.Path.Combine(Lines, "z1.log")
        Connect("z1")
        Dim received = IO.File.ReadAllText(log)
        Answering(AddressOf Main.btnOpenFile.PerformClick)
        Threading.Thread.Sleep(500)
        Assert.Equal(received, IO.File.ReadAllText(log))
        Assert.Equal("No File selected !", Main.SendFileTextbox.Text)
        Assert.True(Main.Timer1.Enabled)
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        Main.Dispose()
    End Sub
End Class
