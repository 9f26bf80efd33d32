''' <summary>
''' Follows a run through the tester's status bytes 3, 4, 5, 2 and 7 and its '#' records. Each step
''' checks the status text, the LEDs, the plotted values, the cycle count and the certificate. The
''' other tests cover a run that ends too low, a record cut short and a tester that stays silent.
''' </summary>
Public Class MeasureTests

    <Fact>
    Public Sub StatusBytesAndRecordsDriveTheRunAndAGoodRunOffersTheCertificate()
        Using b As New Bench(savedPort:=5, port:=5)
            b.Connect()
            b.StartRun()
            b.Tester.Write(3)
            Assert.True(b.Status("stabilizing"))
            Assert.True(b.Visible("LedBoxRed"))
            b.Record(1, 155)
            b.Record(2, 256)
            ' 155 is 5 mBar at 31 units a mBar and plots at 300. 256 and 5000 both plot at 360, so
            ' larger values stop there.
            b.Record(3, 5000)
            Assert.True(b.WaitFor(Function() CUShort(b.Member("PressureIndex")) = 3))
            Assert.Equal(300US, b.Plotted(1))
            Assert.Equal(360US, b.Plotted(2))
            Assert.Equal(360US, b.Plotted(3))
            ' After the over-range records, the pressure box shows 6.0 in red.
            Assert.True(b.Shows("BoxPressure", "6.0", Drawing.Color.Red))
            b.Tester.Write(4)
            Assert.True(b.Status("measuring"))
            ' Byte 4 fills the progress bar, so statusCounter equals its maximum.
            Assert.Equal(b.Member("PrgBarMaxVal"), CUShort(CInt(b.Member("statusCounter"))))
            b.Tester.Write(5)
            Assert.True(b.Status("OK, air out"))
            Assert.True(b.Visible("LedBoxOrange"))
            ' Byte 5 counts one completed cycle.
            Assert.Equal(1US, b.Member("CycleCount"))
            b.Tester.Write(2)
            Assert.True(b.WaitFor(Function() b.Visible("LedBoxRed")))
            b.Tester.Write(7)
            Assert.True(b.Status("ready"))
            Assert.True(b.Visible("LedBoxGreen"))
            Assert.True(b.Enabled("CertificateButton"))
            Assert.True(b.Enabled("StartButton"))
        End Using
    End Sub

    <Fact>
    Public Sub RunEndingBelow4MbarOffersNoCertificate()
        Using b As New Bench(savedPort:=5, port:=5)
            b.Connect()
            b.StartRun()
            ' 123 is just under 4 mBar, since 4 mBar is 124 units, so no certificate is offered.
            b.Record(1, 123)
            b.Tester.Write(7)
            Assert.True(b.Status("ready"))
            Assert.False(b.Visible("LedBoxGreen"))
            Assert.False(b.Enabled("CertificateButton"))
        End Using
    End Sub

    <Fact>
    Public Sub RecordCutShortEndsInError4()
        Using b As New Bench(savedPort:=5, port:=5)
            b.Connect()
            b.StartRun()
            ' Sends a record header followed by only one of its four bytes.
            b.Tester.Write(35, 0)
            Assert.True(b.Message(4))
        End Using
    End Sub

    <Fact>
    Public Sub SilentTesterDuringARunEndsInError6()
        Using b As New Bench(savedPort:=5, port:=5)
            b.Connect()
            b.StartRun()
            ' With no records after Start, the form waits, shows error 6 and closes.
            Assert.True(b.Message(6))
            Assert.True(b.WaitFor(AddressOf b.Closed))
        End Using
    End Sub
End Class
