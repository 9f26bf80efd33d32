''' <summary>
''' Without COMx.ini, the form keeps its logo, opens the COM panel and leaves Start disabled.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub WithoutSavedPortTheComPanelAsksForThePort()
        Using b As New Bench()
            b.Show()
            Assert.True(b.Visible("LogoBox"))
            Assert.True(b.WaitFor(Function() b.Visible("COMPanel")))
            Assert.False(b.Enabled("StartButton"))
        End Using
    End Sub
End Class
