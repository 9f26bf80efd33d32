''' <summary>
''' Sends falling battery levels during a run, each as byte 11 then the level. At 203 the form sets
''' a status and redraws the gauge, at 201 it shows error 5, and at 200 it closes.
''' </summary>
Public Class BatteryTests

    ''' <summary>
    ''' Reads one pixel of the battery gauge bitmap; comparing it with the full-battery colour shows
    ''' whether the gauge was redrawn.
    ''' </summary>
    Private Shared Function FillPixel(ByVal b As Bench) As Drawing.Color
        Return CType(b.Member("BatteryGraph"), Drawing.Bitmap).GetPixel(10, 8)
    End Function

    <Fact>
    Public Sub LowLevelsWarnAlarmAndShutDown()
        Using b As New Bench(savedPort:=5, port:=5)
            b.Connect(battery:=255)
            Dim full As Drawing.Color = FillPixel(b)
            b.StartRun()
            b.Tester.Write(11, 203)
            Assert.True(b.Status("battery low"))
            Assert.True(b.WaitFor(Function() FillPixel(b) <> full))
            Assert.Empty(b.Messages)
            b.Tester.Write(11, 201)
            Assert.True(b.Message(5))
            Assert.False(b.Closed())
            b.Tester.Write(11, 200)
            Assert.True(b.Status("low energy"))
            Assert.True(b.WaitFor(Function() b.Messages.Count = 2))
            Assert.True(b.WaitFor(AddressOf b.Closed))
        End Using
    End Sub
End Class
