''' <summary>
''' Checks the ways a session or run ends. Stop during a run sends 0x18 and ends it without a
''' certificate, while Stop when idle sends 0x1E and closes. Byte 10 from the tester and the exit
''' countdown both close the form, and Certificate without its file gives error 7.
''' </summary>
Public Class ControlTests

    <Fact>
    Public Sub StopDuringARunSendsBreakAndTheRunEndsWithoutCertificate()
        Using b As New Bench(savedPort:=5, port:=5)
            b.Connect()
            b.StartRun()
            b.Record(1, 155)
            Assert.True(b.WaitFor(Function() b.Plotted(1) = 300))
            b.Click("StopButton")
            Assert.Equal({CByte(&H18)}, b.Receive(1))
            Assert.True(b.Status("terminate!"))
            Assert.True(b.Visible("LedBoxOrange"))
            ' The tester answers a break with 8 and then 7.
            b.Tester.Write(8, 7)
            Assert.True(b.Status("ready"))
            Assert.False(b.Enabled("CertificateButton"))
            Assert.False(b.Closed())
        End Using
    End Sub

    <Fact>
    Public Sub StopWhileIdleSwitchesTheTesterOffAndCloses()
        Using b As New Bench(savedPort:=5, port:=5)
            b.Connect()
            b.Click("StopButton")
            Assert.Equal({CByte(&H1E)}, b.Receive(1))
            Assert.True(b.Closed())
        End Using
    End Sub

    <Fact>
    Public Sub CutoffFromTheTesterCloses()
        Using b As New Bench(savedPort:=5, port:=5)
            b.Connect()
            b.StartRun()
            b.Tester.Write(10)
            Assert.True(b.WaitFor(AddressOf b.Closed))
        End Using
    End Sub

    <Fact>
    Public Sub CountdownClosesWhenItRunsOut()
        Using b As New Bench(savedPort:=5, port:=5)
            b.Connect()
            ' Cuts the idle countdown to two seconds so the close falls inside the five-second
            ' wait.
            b.SetMember("exit_seconds", 2US)
            Assert.True(b.WaitFor(AddressOf b.Closed, 5))
        End Using
    End Sub

    <Fact>
    Public Sub CertificateWithoutTheFileShowsError7()
        Using b As New Bench(savedPort:=5, port:=5)
            b.Connect()
            b.StartRun()
            b.Record(1, 155)
            ' 155 is 5 mBar, above the 4 mBar needed, so byte 7 enables Certificate; the fresh
            ' working directory holds no certificate file.
            b.Tester.Write(7)
            Assert.True(b.WaitFor(Function() b.Enabled("CertificateButton")))
            b.Click("CertificateButton")
            Assert.True(b.Message(7))
        End Using
    End Sub
End Class
