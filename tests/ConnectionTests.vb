''' <summary>
''' Checks how the form reaches the tester's port: from the byte saved in COMx.ini, from the number
''' chosen on the COM panel, or by Auto probing with 0x1C. Once the port is open, the form sends the
''' settings frame and waits for the battery byte. Each failure ends in its own numbered error
''' message: no port, no Auto answer, repeated NACKs, silence, byte 22 or a choice that cannot be
''' saved.
''' </summary>
Public Class ConnectionTests

    ''' <summary>
    ''' These are the 14 bytes the form sends after connecting: 0x17, the settings, a CRC-16 (high
    ''' byte first) over the nine bytes after the first settings byte, and then 0x1F.
    ''' </summary>
    Private Shared ReadOnly SettingsFrame() As Byte = {&H17, 10, 5, 1, 60, 5, 10, 5, 204, 33, 10, 162, 149, &H1F}

    <Fact>
    Public Sub SavedPortGetsTheSettingsAndTheBatteryByteOpensTheMainScreen()
        Using b As New Bench(savedPort:=5, port:=5)
            b.Show()
            Assert.Equal(SettingsFrame, b.Receive(14))
            ' 230 is the battery byte; the main screen opens once the form has it.
            Assert.True(b.Answer(230))
            Assert.False(b.Visible("LogoBox"))
            Assert.True(b.Visible("LedBoxGreen"))
            Assert.True(b.Visible("CurveArea"))
        End Using
    End Sub

    <Fact>
    Public Sub ComPanelOpensTheChosenPortAndSavesItOnlyAfterTheTesterAnswered()
        Using b As New Bench(port:=6)
            b.Show()
            b.ChoosePort(6)
            ' A port chosen on the panel gets 0x14 first, then the settings frame.
            Assert.Equal({CByte(&H14)}, b.Receive(1))
            Assert.Equal(SettingsFrame, b.Receive(14))
            ' COMx.ini is written only after the tester answers, so it must not exist yet.
            Assert.False(IO.File.Exists("COMx.ini"))
            Assert.True(b.Answer(230))
            ' The port number is saved as one raw byte.
            Assert.Equal({CByte(6)}, IO.File.ReadAllBytes("COMx.ini"))
        End Using
    End Sub

    <Fact>
    Public Sub ComPanelChoiceThatCannotBeSavedEndsInError12()
        Using b As New Bench(port:=6)
            ' A directory named COMx.ini makes the later file write fail.
            IO.Directory.CreateDirectory("COMx.ini")
            b.Show()
            b.ChoosePort(6)
            ' Takes the 0x14 byte and the settings frame together, 15 bytes in all, before
            ' answering.
            b.Receive(15)
            b.Tester.Write(230)
            Assert.True(b.Message(12))
            Assert.True(b.WaitFor(AddressOf b.Closed))
        End Using
    End Sub

    <Fact>
    Public Sub AutoTakesThePortThatEchoesTheProbe()
        Using b As New Bench(port:=4)
            b.Show()
            b.AutoProbe("COM3", "COM4")
            ' Only COM4 is linked to the tester here, and the 0x1C probe arrives on it.
            Assert.Equal({CByte(&H1C)}, b.Receive(1))
            ' The echo is sent only after timeoutCounter reaches 4, so the form must still accept
            ' an echo that comes at that point.
            Assert.True(b.WaitFor(Function() CInt(b.Member("timeoutCounter")) = 4))
            b.Tester.Write(&H1C)
            Assert.Equal(SettingsFrame, b.Receive(14))
            Assert.True(b.Answer(230))
            ' A port found by Auto is saved in the same way as a chosen one.
            Assert.Equal({CByte(4)}, IO.File.ReadAllBytes("COMx.ini"))
        End Using
    End Sub

    <Fact>
    Public Sub AutoWithoutAnsweringPortEndsInError15()
        Using b As New Bench(port:=3)
            b.Show()
            ' COM3 is linked, but the test never echoes 0x1C, so the probe finds no port.
            b.AutoProbe("COM3")
            Assert.True(b.Message(15))
            Assert.True(b.WaitFor(AddressOf b.Closed))
        End Using
    End Sub

    <Fact>
    Public Sub HardwareVersion2017SwitchesBatteryScaleAndPixelsPerMbar()
        Using b As New Bench(savedPort:=5, port:=5)
            b.Show()
            b.Receive(14)
            ' A 12 before the battery byte marks hardware version 2017; 80 is then the battery
            ' level.
            Assert.True(b.Answer(12, 80))
            b.StartRun()
            ' On the 2017 scale, level 30 counts as low but raises no message.
            b.Tester.Write(11, 30)
            Assert.True(b.Status("battery low"))
            Assert.Empty(b.Messages)
            b.Record(1, 245)
            ' 245 is 5 mBar at 49 units a mBar, the same 5 mBar that 155 gives at 31, so both plot
            ' at 300.
            Assert.True(b.WaitFor(Function() b.Plotted(1) = 300))
        End Using
    End Sub
    <Fact>
    Public Sub SixNacksEndInError2AfterFiveResends()
        Using b As New Bench(savedPort:=5, port:=5)
            b.Show()
            ' The first NACK goes out only after the port is open, so the form receives it.
            b.WaitFor(Function() CType(b.Member("BLTSerialPort"), IO.Ports.SerialPort).IsOpen)
            ' 21 is the byte the tester sends for a bad frame; each one makes the form send the
            ' frame again.
            b.Tester.Write(21)
            For resend As Integer = 1 To 5
                Assert.Equal(SettingsFrame, b.Receive(14))
                b.Tester.Write(21)
            Next
            ' The sixth NACK stops the resending with error 2, and nothing more arrives within two
            ' seconds.
            Assert.True(b.Message(2))
            Assert.Empty(b.Receive(1, 2))
        End Using
    End Sub

    <Fact>
    Public Sub SilenceEndsInError3AfterFiveFrames()
        Using b As New Bench(savedPort:=5, port:=5)
            b.Show()
            ' With no answer at all, the form sends the frame five times within ten seconds before
            ' error 3.
            Assert.Equal(5 * 14, b.Receive(5 * 14, 10).Length)
            Assert.True(b.Message(3))
            Assert.True(b.WaitFor(AddressOf b.Closed))
        End Using
    End Sub

    <Fact>
    Public Sub UsbLinkEndsInError9()
        Using b As New Bench(savedPort:=5, port:=5)
            b.Show()
            b.Receive(14)
            ' Byte 22 in place of the battery answer raises error 9.
            b.Tester.Write(22)
            Assert.True(b.Message(9))
        End Using
    End Sub

    <Fact>
    Public Sub PortThatCannotOpenEndsInError1()
        ' COM8 is saved but no tester is linked under that name, so opening the port fails.
        Using b As New Bench(savedPort:=8)
            b.Show()
            Assert.True(b.Message(1))
            Assert.True(b.WaitFor(AddressOf b.Closed))
        End Using
    End Sub
End Class
