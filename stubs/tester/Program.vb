' Stand-in for the Bluetooth pressure tester (a device): it answers the program over a
' pseudo-terminal linked as COMn, speaking the byte protocol as the program speaks it.
' Usage: Tester.exe PORT [BATTERY=230] [HARDWARE=0|2017] [PEAK_MBAR=5]
Module Program

    Private pty As PseudoTerminal
    Private battery As Byte = 230
    Private hardware2017 As Boolean
    Private peak As Double = 5
    Private seconds, perSecond As Integer
    Private stopRun As Boolean
    Private run As Thread

    Sub Main(ByVal args() As String)
        If args.Length > 1 Then battery = CByte(args(1))
        If args.Length > 2 Then hardware2017 = (args(2) = "2017")
        If args.Length > 3 Then peak = Double.Parse(args(3), Globalization.CultureInfo.InvariantCulture)
        pty = New PseudoTerminal(CInt(args(0)))
        Console.WriteLine("tester on " & pty.LinkPath)
        Do
            Select Case pty.ReadByte(-1)
                Case &H17
                    Settings()
                Case &H1C
                    pty.Write(&H1C)
                Case &H16
                    EndRun()
                    stopRun = False
                    run = New Thread(AddressOf Measure)
                    run.Start()
                Case &H18
                    EndRun()
                    pty.Write(8)
                    pty.Write(7)
                Case &H1E
                    EndRun()
                    Exit Do
            End Select
        Loop
        pty.Dispose()
    End Sub

    ''' <summary>
    ''' Reads the 13-byte settings frame after 0x17 and checks its CRC-16 (poly 0x1021, start
    ''' 0xFFFF, inverted) over bytes 1 to 9: 21 for a bad frame, else the battery level (after 12
    ''' for hardware version 2017).
    ''' </summary>
    Private Sub Settings()
        Dim frame(12) As Byte
        For i As Integer = 0 To 12
            Dim b As Integer = pty.ReadByte(1000)
            If b < 0 Then pty.Write(21) : Return
            frame(i) = CByte(b)
        Next
        Dim crc As Integer = &HFFFF
        For i As Integer = 1 To 9
            crc = crc Xor (CInt(frame(i)) << 8)
            For bit As Integer = 0 To 7
                crc = If((crc And &H8000) <> 0, (crc << 1) Xor &H1021, crc << 1) And &HFFFF
            Next
        Next
        crc = crc Xor &HFFFF
        If frame(10) <> (crc >> 8) OrElse frame(11) <> (crc And &HFF) OrElse frame(12) <> &H1F Then
            pty.Write(21)
            Return
        End If
        seconds = frame(1)
        perSecond = frame(3)
        If hardware2017 Then pty.Write(12)
        pty.Write(battery)
    End Sub

    ''' <summary>
    ''' One run: 3, the '#' records of a curve rising to the peak (31 units a mBar, 49 for 2017),
    ''' 4, the battery report, 5, 2 and 7. A stop request ends it after the current record.
    ''' </summary>
    Private Sub Measure()
        Dim count As Integer = seconds * perSecond
        Dim units As Integer = If(hardware2017, 49, 31)
        pty.Write(3)
        For i As Integer = 1 To count
            If stopRun Then Return
            Dim value As Integer = CInt(peak * units * (1 - Math.Exp(-6.0 * i / count)))
            pty.Write(35, CByte(i >> 8), CByte(i And &HFF), CByte(value >> 8), CByte(value And &HFF))
            Thread.Sleep(1000 \ perSecond)
        Next
        pty.Write(4)
        pty.Write(11, battery)
        pty.Write(5)
        Thread.Sleep(1000)
        pty.Write(2)
        pty.Write(7)
    End Sub

    Private Sub EndRun()
        stopRun = True
        If run IsNot Nothing Then run.Join()
    End Sub
End Module
