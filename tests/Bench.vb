Imports System.Reflection
Imports OTOBLTV340
Imports Tester

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One run of Form1 as the program makes and shows it, in a working directory of its own, with the
''' test playing the tester at the far end of a pseudo-terminal. Message boxes that the form shows
''' are read into Messages (their captions) and closed.
''' </summary>
Friend Class Bench
    Implements IDisposable

    Public ReadOnly Form As New Form1
    Public ReadOnly Messages As New List(Of String)
    Public Tester As PseudoTerminal
    Private ReadOnly directory As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
    Private ReadOnly home As String = Environment.CurrentDirectory
    Private WithEvents closer As New Timer With {.Interval = 50}

    ''' <summary>savedPort writes COMx.ini with that number; port links a tester as COMn.</summary>
    Public Sub New(Optional ByVal savedPort As Integer = -1, Optional ByVal port As Integer = -1)
        IO.Directory.CreateDirectory(directory)
        Environment.CurrentDirectory = directory
        If savedPort >= 0 Then IO.File.WriteAllBytes("COMx.ini", {CByte(savedPort)})
        If port >= 0 Then Tester = New PseudoTerminal(port)
        closer.Start()
    End Sub

    Public Sub Show()
        Form.Show()
    End Sub

    Private Sub closer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles closer.Tick
        For Each box As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If box IsNot Form Then
                Messages.Add(box.Text)
                box.Close()
            End If
        Next
    End Sub

    ''' <summary>Runs the form's message loop until the condition holds; False after the time.</summary>
    Public Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Double = 15) As Boolean
        Dim until As Date = Now.AddSeconds(seconds)
        Do
            Application.DoEvents()
            If condition() Then Return True
            Threading.Thread.Sleep(5)
        Loop While Now < until
        Return False
    End Function

    ''' <summary>The bytes that the form sent, read while its message loop runs.</summary>
    Public Function Receive(ByVal count As Integer, Optional ByVal seconds As Double = 15) As Byte()
        Dim got As New List(Of Byte)
        WaitFor(Function()
                    Dim b As Integer = Tester.ReadByte(0)
                    If b >= 0 Then got.Add(CByte(b))
                    Return got.Count = count
                End Function, seconds)
        Return got.ToArray()
    End Function

    Public Function Closed() As Boolean
        Return Form.IsDisposed
    End Function

    Public Function Message(ByVal code As Integer) As Boolean
        Return WaitFor(Function() Messages.Any(Function(m) m.StartsWith(" ERROR [" & code & "]")))
    End Function

    Public Function Member(ByVal name As String) As Object
        Dim t As Type = GetType(Form1)
        Dim field As FieldInfo = t.GetField(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static)
        If field IsNot Nothing Then Return field.GetValue(Form)
        Return t.GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(Form)
    End Function

    Public Sub SetMember(ByVal name As String, ByVal value As Object)
        GetType(Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Form, value)
    End Sub

    Public Function Visible(ByVal control As String) As Boolean
        Return CType(Member(control), Control).Visible
    End Function

    Public Function Enabled(ByVal menuItem As String) As Boolean
        Return CType(Member(menuItem), MenuItem).Enabled
    End Function

    Public Sub Click(ByVal menuItem As String)
        CType(Member(menuItem), MenuItem).PerformClick()
    End Sub

    ''' <summary>Raises a control's own event handler, as a user's click or key does.</summary>
    Public Sub Raise(ByVal target As Control, ByVal handler As String, ByVal args As EventArgs)
        GetType(Control).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {args.GetType()}, Nothing).Invoke(target, {args})
    End Sub

    ''' <summary>The tester answers the settings; True once the main screen enables Start.</summary>
    Public Function Answer(ByVal ParamArray reply() As Byte) As Boolean
        Tester.Write(reply)
        Return WaitFor(Function() Enabled("StartButton"))
    End Function

    ''' <summary>Saved port number: the tester answers the settings with this battery byte.</summary>
    Public Sub Connect(Optional ByVal battery As Byte = 230)
        Show()
        Receive(14)
        Answer(battery)
    End Sub

    ''' <summary>The port number entered on the COM panel and OK clicked, as the user does.</summary>
    Public Sub ChoosePort(ByVal port As Integer)
        WaitFor(Function() Visible("COMPanel"))
        CType(Member("COMportUpDown"), NumericUpDown).Value = port
        CType(Member("COMButton"), Button).PerformClick()
    End Sub

    ''' <summary>Auto, as the user clicks it on the COM panel, over ports named as Windows names them.</summary>
    Public Sub AutoProbe(ByVal ParamArray ports() As String)
        WaitFor(Function() Visible("COMPanel"))
        SetMember("COMname", ports)
        SetMember("noofCOM", ports.Length)
        CType(Member("COMButAut"), Button).PerformClick()
    End Sub

    ''' <summary>The plotted value of a sample, in chart pixels.</summary>
    Public Function Plotted(ByVal index As Integer) As UShort
        Return CUShort(CType(Member("PressureValues"), Integer())(index))
    End Function

    ''' <summary>True when the box's Paint handler draws just this text, in the boxes' font.</summary>
    Public Function Shows(ByVal box As String, ByVal text As String, ByVal colour As Drawing.Color) As Boolean
        Dim control As Control = CType(Member(box), Control)
        Using painted As New Drawing.Bitmap(control.Width, control.Height), expected As New Drawing.Bitmap(control.Width, control.Height)
            Using g As Drawing.Graphics = Drawing.Graphics.FromImage(painted)
                Raise(control, "OnPaint", New PaintEventArgs(g, control.ClientRectangle))
            End Using
            Using g As Drawing.Graphics = Drawing.Graphics.FromImage(expected), font As New Drawing.Font("tahoma", CSng(Member("FontSize_Boxes"))), brush As New Drawing.SolidBrush(colour)
                g.DrawString(text, font, brush, CSng(Member("x_box_offset_in")), CSng(Member("y_box_offset_in")))
            End Using
            For x As Integer = 0 To control.Width - 1
                For y As Integer = 0 To control.Height - 1
                    If painted.GetPixel(x, y).ToArgb() <> expected.GetPixel(x, y).ToArgb() Then Return False
                Next
            Next
        End Using
        Return True
    End Function

    ''' <summary>Start, as the user clicks it: the tester receives 0x16.</summary>
    Public Sub StartRun()
        Click("StartButton")
        Assert.Equal({CByte(&H16)}, Receive(1))
    End Sub

    ''' <summary>A '#' record from the tester: index and value, high bytes first.</summary>
    Public Sub Record(ByVal index As Integer, ByVal value As Integer)
        Tester.Write(35, CByte(index >> 8), CByte(index And 255), CByte(value >> 8), CByte(value And 255))
    End Sub

    Public Function Status(ByVal text As String) As Boolean
        Return WaitFor(Function() CStr(Member("StatusText")) = text)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        closer.Stop()
        If Not Form.IsDisposed Then Form.Dispose()
        If Tester IsNot Nothing Then Tester.Dispose()
        Environment.CurrentDirectory = home
        IO.Directory.Delete(directory, True)
    End Sub
End Class
