Imports System.Drawing
Imports System.Drawing.Printing

''' <summary>
''' Checks the screen after connecting: the onTOP menu toggle, the info panel opened by space or a
''' click and closed by a click or the cross box, and the chart laid out again on resize. It also
''' prints a finished run through a preview controller and scans the page image for its colours to
''' check the layout of curve and lines.
''' </summary>
Public Class ScreenTests

    <Fact>
    Public Sub OnTopTogglesTopMostAndTheMenuText()
        Using b As New Bench(savedPort:=5, port:=5)
            b.Connect()
            b.Click("OnTopButton")
            Assert.True(b.Form.TopMost)
            Assert.Equal("offTOP", CType(b.Member("OnTopButton"), MenuItem).Text)
            b.Click("OnTopButton")
            Assert.False(b.Form.TopMost)
            Assert.Equal("onTOP", CType(b.Member("OnTopButton"), MenuItem).Text)
        End Using
    End Sub

    <Fact>
    Public Sub SpaceOrAClickShowsTheInfoPanelAndAClickHidesIt()
        Using b As New Bench(savedPort:=5, port:=5)
            b.Connect()
            ' Raise calls the protected OnKeyPress, so the form's own handler runs as it would for
            ' a typed space.
            b.Raise(b.Form, "OnKeyPress", New KeyPressEventArgs(" "c))
            Assert.True(b.Visible("Panel1"))
            Assert.False(b.Visible("BoxStatus"))
            b.Raise(CType(b.Member("Panel1"), Control), "OnClick", EventArgs.Empty)
            Assert.False(b.Visible("Panel1"))
            b.Raise(CType(b.Member("Panel0"), Control), "OnClick", EventArgs.Empty)
            Assert.True(b.Visible("Panel1"))
            ' A left mouse-down on the cross box closes the panel and brings back the status box.
            b.Raise(CType(b.Member("CrossBox"), Control), "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
            Assert.False(b.Visible("Panel1"))
            Assert.True(b.Visible("BoxStatus"))
        End Using
    End Sub

    <Fact>
    Public Sub ResizeWhileIdleLaysTheChartOutAgain()
        Using b As New Bench(savedPort:=5, port:=5)
            b.Connect()
            ' At the starting size the chart is 514 pixels wide.
            Assert.Equal(514, CType(b.Member("CurveArea"), Control).Width)
            b.Form.ClientSize = New Size(800, 500)
            ' On a resize while idle the chart is laid out again; at a client size of 800 by 500
            ' it becomes 714 by 455.
            Assert.True(b.WaitFor(Function() CType(b.Member("CurveArea"), Control).Width = 714))
            Assert.Equal(455, CType(b.Member("CurveArea"), Control).Height)
        End Using
    End Sub

    <Fact>
    Public Sub PrintedPageHoldsFrameGridReferenceLinesAndCurve()
        Using b As New Bench(savedPort:=5, port:=5)
            b.Connect()
            b.StartRun()
            ' 200 records of 5 mBar each give a flat curve to print.
            For i As Integer = 1 To 200
                b.Record(i, 155)
            Next
            b.Tester.Write(7)
            Assert.True(b.Status("ready"))
            Dim document As PrintDocument = CType(b.Member("PrintDocument1"), PrintDocument)
            Dim preview As New PreviewPrintController()
            ' PreviewPrintController renders the page to an image rather than to a printer.
            document.PrintController = preview
            document.Print()
            Dim page As New Bitmap(preview.GetPreviewPageInfo()(0).Image)
            Dim rows As New Dictionary(Of Integer, List(Of Integer))
            For Each c As Color In {Color.Red, Color.Orange, Color.CadetBlue, Color.Gainsboro, Color.Black}
                rows(c.ToArgb()) = New List(Of Integer)
            Next
            For y As Integer = 0 To page.Height - 1
                ' Scans a 21-pixel strip around the page's middle and notes which rows hold each
                ' colour.
                For x As Integer = page.Width \ 2 - 10 To page.Width \ 2 + 10
                    Dim argb As Integer = page.GetPixel(x, y).ToArgb()
                    ' Only exact matches with the five colours are kept, and each row is kept once
                    ' per colour.
                    If rows.ContainsKey(argb) AndAlso Not rows(argb).Contains(y) Then rows(argb).Add(y)
                Next
            Next
            For Each found As List(Of Integer) In rows.Values
                Assert.NotEmpty(found)
            Next
            Dim blue As List(Of Integer) = rows(Color.CadetBlue.ToArgb())
            Dim curve As List(Of Integer) = rows(Color.Red.ToArgb())
            ' The red curve lies between the outermost blue rows and wholly above the first orange
            ' row, since smaller y is higher on the page.
            Assert.True(curve.Min() > blue.Min() AndAlso curve.Max() < blue.Max())
            Assert.True(curve.Max() < rows(Color.Orange.ToArgb()).Min())
        End Using
    End Sub
End Class
