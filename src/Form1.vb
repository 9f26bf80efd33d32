' Runs a pressure tester from one Windows form over a serial port. It picks, reads or autodetects
' a COM port, then handshakes by sending a CRC-checked settings frame. After that it plots
' streamed pressure samples and shows status text, a progress bar, a cycle count and a battery
' gauge. exitTimer drives port selection, the handshake and a shutdown countdown; delayTimer
' decodes one device byte per tick during a test; statusTimer animates the progress bar and raises
' an error if it fills before any status is shown. ScreenSettings must run before Locations and
' any drawing, because every layout field comes from it.
Imports System.Drawing.Drawing2D
Imports System.IO
Public Class Form1
    ''' <summary>
    ''' Status texts chosen by index through Display_Status. The index must stay within 0 to 15,
    ''' since Display_Status reads the array directly and a larger index throws. The device status
    ''' codes 1 to 9 handled in delayTimer_Tick show the text with the same index.
    ''' </summary>
    Dim StatusUK() As String = New String() {"OK", "air in", "pressure low", "stabilizing", "measuring", "OK, air out", "acknowledge", "ready", "terminated", "blocked?", "connecting", "no response", "terminate!", "no connection", "battery low", "low energy"}
    Private StatusText As String
    Private Const PressureLevel As UInt16 = 5
    ''' <summary>
    ''' Number of vertical chart segments. ScreenSettings divides the frame height by it,
    ''' Panel0_Draw labels ticks 0 to 6, and ReceiveandPlot clamps a sample to this many segments.
    ''' </summary>
    Private Const Pressure_Level As UInt16 = 6
    Private Const OverPressureL As UInt16 = 1
    ''' <summary>
    ''' Sent to the device as byte 1 of the settings frame, and multiplied by x_axis_segment in
    ''' Start_Action to get the number of screen pixels the curve may span.
    ''' </summary>
    Private Const x_axis_seconds As UInt16 = 5                                      'measuring time on x-axis
    Private Const samplesPerSecond As UInt16 = 60                                   'samples per second
    Private Const mins_to_pressureunit_off As UInt16 = 10                           'pessureunit switches off after xx minutes
    Private Const mins_to_application__off As UInt16 = 9                            'pessureunit switches off after xx minutes
    Private Const secs_to_error As UInt16 = 5                                       'slowly flatten pressure bar in xx seconds, then give error
    Private Const motor_speed As UInt16 = 180                                       'when unit reaches this update frequency -> motor is running
    ''' <summary>
    ''' Battery thresholds for hardware that did not report code 12 during the handshake.
    ''' DisplayBatteryIndicator copies these into the MinBatteryValue_ fields, or replaces them with
    ''' 0, 35 and 10 when hardwareVersion is 2017.
    ''' </summary>
    Private Const MinBatteryValuePrior As Int16 = 204                               'battery values drops below 2,6V should close the pressurebar curve
    Private Const MinBatteryValueAlarm As Int16 = 201                               'battery values drops below 2,6V should count down to shut down the unit
    Private Const MinBatteryValueDown As Int16 = 200                                ''battery values drops below 2,6V = 0% battery left = shut down the unit
    Private Const MaxBattery_Old As Int16 = 255                                     '2,6 volt + ?
    Private Const MaxBattery_New As Int16 = 104                                     '2,9 volt/3.07VDC + ?
    Private Const MaxBattery_Full As Int16 = 214                                    'NiMH
    Private Const spare_one As UInt16 = 33
    Private Const spare_two As UInt16 = 10
    ''' <summary>
    ''' Number of x-axis segments. ScreenSettings divides the usable width by it, and the print
    ''' layout divides its fixed 400 pixels by it.
    ''' </summary>
    Private Const x_frame_tags As UInt16 = 5                                        'how many x frame segments
    ''' <summary>
    ''' Only counts the horizontal grid lines drawn inside the chart (levels 1 to 5); the y axis
    ''' itself has Pressure_Level (6) segments, so its top edge is the frame border.
    ''' </summary>
    Private Const y_frame_tags As UInt16 = 5                                        'how many y frame segments
    ''' <summary>
    ''' Divisor used by ReceiveandPlot through pixels_per_mB: 31 until the handshake receives byte
    ''' 12, then 49 from pixels_per_mBar.
    ''' </summary>
    Private Const pixels_per_mBar_prv As UInt16 = 31                                'schermpixels per mBar
    Private Const pixels_per_mBar As UInt16 = 49                                    'schermpixels per mBar
    Private Const seconds_to_logo As UInt16 = 4                                     'the logo should last this many seconds
    ''' <summary>
    ''' Upper bound on settings resends in exitTimer_Tick. NACK replies and silent ticks share the
    ''' same RetryCount.
    ''' </summary>
    Private Const max_retrycycles As UInt16 = 5                                     'try to get signal from unit x times
    Private Const Alive_Timer_Alarm As UInt16 = 3                                   'fouten tellen
    Private Const x_label_offset As UInt16 = 0                                      'x offset for status label
    Private Const y_label_offset As UInt16 = 1                                      'y offset for status label
    Private Const x_box_offset As UInt16 = 3                                        'x offset for status text box
    Private Const y_box_offset As UInt16 = 18                                       'y offset for status text box
    Private Const x_box_offset_in As UInt16 = 2                                     'x offset for status text box
    Private Const y_box_offset_in As UInt16 = 1                                     'y offset for status text box
    Private Const x_box_length As UInt16 = 35                                       'x length for status text box
    Private Const y_box_length As UInt16 = 16                                       'y length for status text box
    Private Const x_label_space As UInt16 = 2                                       'x space between two info boxes
    Private Const y_label_spaceing As UInt16 = 38                                   'y space between two info boxes
    Private Const y_text_spaceing As UInt16 = 15                                    'the start y pos. of the first info box text 
    Private Const x_pix_offset As UInt16 = 25                                       'x frame offset
    Private Const y_pix_offset As UInt16 = 20                                       'y frame offset
    Private Const x_panel2_width As UInt16 = 52                                     'width of the info box
    Private Const panel1x As UInt16 = 205                                           'breedte van de geheugenstick
    Private Const panel1y As UInt16 = 125                                           'lengte van de geheugenstick
    Private Const x_frame_pix_max_marge_right As UInt16 = 60                        'aanpassing rechts
    Private Const y_frame_pix_max_marge_top As UInt16 = 20                          'aanpassing bovenkant
    Private Const time_xshift_00UP As UInt16 = 5                                    'grens positie in het midden, befinden zich van links naar het midden 
    Private Const time_xshift_10UP As UInt16 = 7                                    'grens positie in het midden, befinden zich van links naar het midden 
    Private Const mB_xshift_00UP As UInt16 = 9                                      'grens positie in het midden, befinden zich van links naar het midden 
    Private Const mB_xshift_10UP As UInt16 = 15                                     'grens positie in het midden, befinden zich van links naar het midden 
    Private Const mB_xshift As UInt16 = 5
    Private Const mB_yshift As UInt16 = 7
    Private Const status_xshift As UInt16 = 5
    Private Const status_xspace As UInt16 = 60
    Private Const status_yshift As UInt16 = 3
    Private Const BatteryLength As UInt16 = 36                                      'BatteryLength
    Private Const BatteryHeight As UInt16 = 18                                      'Battery height
    Private Const BatteryNippleX As UInt16 = 4                                      'Positive Nipple LengthY
    Private Const BatteryNippleY As UInt16 = 4                                      'Positive Nipple LengthY
    Private Const FontSize_Labels As UInt16 = 8
    Private Const FontSize_Axis As UInt16 = 8
    Private Const FontSize_Info As UInt16 = 8
    Private Const FontSize_Boxes As UInt16 = 8
    Private RotateScreen As Boolean = False
    Private COMisSelected As Boolean = False
    Private COMisreadfromFile As Boolean = False
    Private Deflate As Boolean = False
    Private Active As Boolean = False                                               'already running
    Private serialDevicePresent As Boolean = False                                  'serial port connected
    Private responseFromdevice As Boolean = False                                   'did we receive something from the unit ?
    Private makingConnection As Boolean = False                                     'making connection with serial device
    Private LogoRemoved As Boolean = False                                          'is logo scherm weggehaald ?
    Private WaitAckKnowledge As Boolean = False                                     'Are Waiting to receive ack of battery level of serial device
    Private ErrorState As Boolean = False                                           'Did an error occur
    Private Response As Boolean = False
    Private USBdevice As Boolean = False
    ''' <summary>
    ''' The initial value 400 fixes the size of both pressure arrays at declaration (indices 0 to
    ''' 400). ScreenSettings later sets it to 300, which changes the x scaling in Start_Action and
    ''' PrintPage but does not resize the arrays.
    ''' </summary>
    Private max_sample_number As UInt16 = 400                                       'max samples per second
    Private str_sample_number As UInt16 = 0                                         'how many samples we process on the screen
    Private scaleFactor As Double = 1                                               'scalefactor th print start & end of x-axis of the curvediagram
    ''' <summary>
    ''' Port number kept as one byte in COMx.ini. It is set by COMButton_Click or by pingCOMport,
    ''' and onScreen writes it through Write_COMport.
    ''' </summary>
    Private COMvalue As Byte = 100                                                  'for the com poort
    ''' <summary>
    ''' Incremented once per device code 5 and shown in BoxCycle. Start_Action does not reset it, so
    ''' it keeps counting across runs.
    ''' </summary>
    Private CycleCount As UInt16 = 0
    ''' <summary>
    ''' Only ever incremented in the shown code, so the five resends allowed by max_retrycycles
    ''' cover the whole session, not each connection attempt.
    ''' </summary>
    Private RetryCount As UInt16 = 0
    Private RecChar As UInt16 = 0
    Dim BatteryValue As Int16 = 0                                                   'measured battery level
    Dim batteryLoad As Double = 0                                                   'battery percentage value
    Private default_Ypix As UInt16                                                  'standard screen y size
    Private default_Xpix As UInt16                                                  'standard screen x size
    Private panel0__Ypix As Int16                                                   '
    Private panel0__Xpix As Int16                                                   '
    ''' <summary>
    ''' PrgBarLength and PrgBarMaxVal start at 82 and 80 here. Locations recomputes both from the
    ''' window width before the bar is drawn.
    ''' </summary>
    Private PrgBarLength As UInt16 = 82                                             'status progressbar
    Private PrgBarHeight As UInt16 = 7
    Private PrgBarMaxVal As UInt16 = PrgBarLength - 2
    ''' <summary>
    ''' Screen pixel heights of each sample after scaling in ReceiveandPlot. Index 0 is overwritten
    ''' with index 1 so the first drawn segment starts flat.
    ''' </summary>
    Private PressureValues(max_sample_number) As Integer                            'list with the measured values
    ''' <summary>
    ''' Print pixel heights of the same samples, scaled by y_axis6fix instead of y_axis_segment so
    ''' the printout has a fixed size.
    ''' </summary>
    Private PressureValuesPrint(max_sample_number) As Integer                       'list with the measured values
    ''' <summary>
    ''' Last sample at the "ready" code, divided by y_axis_segment so it is in chart segments; 4 or
    ''' more turns the LED green.
    ''' </summary>
    Private MinPressureValue As Double                                              'measured minimum value
    Private PressureIndex As UInt16                                                 'position in array
    ''' <summary>
    ''' Countdown decremented once per exitTimer tick. At zero the port and the form are closed. 540
    ''' shows as 9:00 in BoxTime, and ErrorScreen_And_Close sets it to 0 to force the close.
    ''' </summary>
    Private exit_seconds As UInt16                                                  'teller: after 9 minutes, we send a shut down signal to the unit
    Private exit_minutes As UInt16                                                  'teller: after 9 minutes, we send a shut down signal to the unit
    Private minutestoexit As UInt16                                                 'teller: after 9 minutes, we send a shut down signal to the unit
    Private secondstoexit As UInt16                                                 'teller: after 9 minutes, we send a shut down signal to the unit
    ''' <summary>
    ''' The layout fields from here on are recomputed by ScreenSettings whenever the window size is
    ''' applied.
    ''' </summary>
    Private x_pix_max As UInt16                                                     'length(pixels) of the panel in x direction
    Private y_pix_max As UInt16                                                     'length(pixels) of the panel in y direction
    Private y_axis As UInt16                                                        'axis max value
    ''' <summary>
    ''' y_axis_fix and x_axis_fix give a fixed 400 × 252 pixel chart for printing, so the printout
    ''' does not depend on the window size.
    ''' </summary>
    Private y_axis_fix As Int16                                                     'axis max value
    Private y_axis6fix As UInt16                                                    'axis max value
    Private x_axis As UInt16                                                        'axis max value
    Private x_axis_fix As Int16                                                     'axis max value
    Private x_axis5fix As UInt16                                                    'axis max value
    Private y_axis_graph As UInt16                                                  'y asix pos
    Private x_axis_graph As UInt16                                                  'x asix pos
    Private y_frame_pix_max As UInt16                                               'length(pixels) of the y frame
    Private x_frame_pix_max As UInt16                                               'length(pixels) of the x frame
    Private x_axis_segment As UInt16                                                'length(pixels) of a segment of the x frame
    Private y_axis_segment As UInt16                                                'length(pixels) of a segment of the y frame
    Private y_frame_top_pos As UInt16                                               'top position of the y frame
    Private x_axis_max As UInt16                                                    'top position of the y frame
    ''' <summary>
    ''' Scratch y position reused by BitImageCurve and PrintPage for the dashed reference lines.
    ''' </summary>
    Private ypos As Integer                                                         'y position of myvalue line on PressureCuve chart
    Private CurvePen As New Pen(Color.Red, 1)                                       'color of the curve
    Private BarPen As New Pen(Color.Black, 1)                                       'color of the bar 
    Private BatPen As New Pen(Color.DimGray, 1)                                     'color of the battery
    ''' <summary>
    ''' Backing bitmap for the curve. PressureBack draws into it and CurveArea displays it;
    ''' ReceiveandPlot adds line segments to it incrementally.
    ''' </summary>
    Private PressureCurve As New Bitmap(900, 600)                                   'the pressure curve
    Private PressureBack As Graphics = Graphics.FromImage(PressureCurve)            'create graph of pressure curve
    Private BargraphBar As New Bitmap(450, 15)                                      'the bargraph
    Private BargraphBack As Graphics = Graphics.FromImage(BargraphBar)              'create graph of the status progressbar
    Private BatteryGraph As New Bitmap(100, 50)                                     'graph of the battery
    Private BatteryIndicator As Graphics = Graphics.FromImage(BatteryGraph)         'create graph of battery
    ''' <summary>
    ''' Number of exitTimer ticks pingCOMport waits for an echo on one port before moving on.
    ''' </summary>
    Private Const timeoutMax As Integer = 5
    Private noofCOM As Integer
    ''' <summary>
    ''' Filled from SerialPort.GetPortNames in frmMain_Load. noofCOM is taken from a separate
    ''' port-name query, and pingCOMport walks indices 0 to noofCOM - 1.
    ''' </summary>
    Private COMname() As String
    Private portCounter As Integer = 0
    Private timeoutError As Boolean = False
    Private testerFound As Boolean = False
    Private testCOM As Boolean = False
    Private timeoutCounter As Integer = 0
    Private COMportAutodetect As Boolean = False
    ''' <summary>
    ''' Set when Stop is pressed during a run. The "ready" code then leaves the certificate button
    ''' disabled.
    ''' </summary>
    Private breakSent As Boolean = False
#Region "all defs"
    Private Sub BitImageCurve()
        Dim l1 As Pen = New Pen(Color.CadetBlue, 1)
        Dim l2 As Pen = New Pen(Color.Orange, 1)
        Dim myGrid As Pen = New Pen(Color.Gainsboro, 1)
        Dim myGridBrush As SolidBrush = New SolidBrush(Color.WhiteSmoke)
        ' Fills exactly the x_axis-1 by y_axis-1 area that Locations gives CurveArea, which erases
        ' any previous curve before the grid is redrawn.
        PressureBack.FillRectangle(myGridBrush, 0, 0, x_axis - 1, y_axis - 1)
        For idx As UInt16 = 1 To y_frame_tags
            ' With y_axis 258 and a 43-pixel segment, idx 1 draws at y 214 and idx 5 at y 42. The
            ' bitmap y grows downward, so levels are measured up from y_axis.
            PressureBack.DrawLine(myGrid, 0, y_axis - idx * y_axis_segment - 1, x_axis, y_axis - idx * y_axis_segment - 1)
        Next
        For idx As UInt16 = 1 To x_frame_tags - 1
            ' With a 63-pixel segment, the vertical lines land at x 62, 125, 188 and 251. The
            ' fifth segment ends at the frame border, so it gets no line.
            PressureBack.DrawLine(myGrid, idx * x_axis_segment - 1, 0, idx * x_axis_segment - 1, y_pix_max - y_pix_offset + 5)
        Next
        ' Pair of dashed lines y_axis_segment\8 pixels either side of level 5. With segment 43,
        ' ypos is 43 and the lines sit at y 37 and 47.
        ypos = y_axis - 5 * y_axis_segment
        l1.DashStyle = DashStyle.Dash
        l2.DashStyle = DashStyle.Dash
        Dim ylijn As Integer = y_axis_segment \ 8
        PressureBack.DrawLine(l1, 0, ypos - 1 - ylijn, x_axis - 2, ypos - 1 - ylijn)
        PressureBack.DrawLine(l1, 0, ypos - 1 + ylijn, x_axis - 2, ypos - 1 + ylijn)
        ' Level 4 line. A sample at exactly 4 segments (172 pixels when y_axis is 258) is drawn at
        ' y 85, the same row, which matches the 4-segment threshold checked on the "ready" code.
        ypos = y_axis - 4 * y_axis_segment
        PressureBack.DrawLine(l2, 0, ypos - 1, x_axis - 2, ypos - 1)
        CurveArea.Image = PressureCurve
    End Sub
    Private Sub BitBargraphBar()
        'display status bar
        Dim myBarBrush As SolidBrush = New SolidBrush(Color.WhiteSmoke)
        ' Clears the whole bar and draws its one-pixel outline. Locations calls this after
        ' recomputing PrgBarLength so the outline matches the new width.
        BargraphBack.FillRectangle(myBarBrush, 0, 0, PrgBarLength, PrgBarHeight)
        BargraphBack.DrawRectangle(BarPen, 0, 0, PrgBarLength - 1, PrgBarHeight - 1)
        'draw the bar
        StatusBar.Image = BargraphBar
    End Sub
    Private Sub BitBatteryGraph()
        'display remaining battery in battery graph
        Dim myBatteryBrush As SolidBrush = New SolidBrush(Color.WhiteSmoke)
        ' Body width without the positive terminal: 36 - 4 = 32. The body outline spans x 0 to 31,
        ' and the 4 × 9 terminal starts at x 31, so the two share a column.
        Dim nipple As UInt16 = BatteryLength - BatteryNippleX
        BatteryIndicator.FillRectangle(myBatteryBrush, 0, 0, BatteryLength, BatteryHeight)
        BatteryIndicator.DrawRectangle(BatPen, 0, 0, nipple - 1, BatteryHeight - 1)
        BatteryIndicator.DrawRectangle(BatPen, nipple - 1, 4, 4, 9)
        BoxBattery.Image = BatteryGraph
    End Sub
    Private Sub ErrorScreen_And_Close(ByVal index As UInt16)
        Beep()
        My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Beep)
        ' ErrorState stops exitTimer_Tick from doing any more connection work and makes onScreen
        ' return early.
        ErrorState = True
        StartButton.Enabled = False
        StopButton.Enabled = False
        ' Stopping delayTimer and statusTimer keeps device bytes and the progress watchdog from
        ' raising further errors while the message box is open.
        delayTimer.Enabled = False
        statusTimer.Enabled = False
        Select Case index
            Case 1
                MessageBox.Show("Tester not detected on " & BLTSerialPort.PortName.ToString & "", " ERROR [" & (index).ToString() & "]")
            Case 2
                MessageBox.Show("Erroneously received settings (" & BLTSerialPort.PortName.ToString & ")", " ERROR [" & (index).ToString() & "]")
            Case 3
                MessageBox.Show("Cannot connect to tester (" & BLTSerialPort.PortName.ToString & ")", " ERROR [" & (index).ToString() & "]")
            Case 4
                MessageBox.Show("Processing error in tester (" & BLTSerialPort.PortName.ToString & ")", " ERROR [" & (index).ToString() & "]")
            Case 5
                MessageBox.Show("Insufficient battery capacity: shut down", " ERROR [" & (index).ToString() & "]")
            Case 6
                MessageBox.Show("Connection lost on this port", " ERROR [" & (index).ToString() & "]") 'COMError
            Case 7
            Case 8
                MessageBox.Show("Unknown file error", " ERROR [" & (index).ToString() & "]")
            Case 9
                ' USBdevice is set by exitTimer_Tick just before it calls this with 9, so the
                ' message appears on that path.
                If (USBdevice) Then MessageBox.Show("This software is intended for use" & vbNewLine & "with Bluetooth® devices only!", " ERROR [" & (index).ToString() & "]") 'USBcable already connected
            Case 10
                MessageBox.Show("error selecting COMx.ini file", " ERROR [" & (index).ToString() & "]")
            Case 11
                MessageBox.Show("error reading COMx.ini file", " ERROR [" & (index).ToString() & "]")
            Case 12
                MessageBox.Show("error writing COMx.ini file", " ERROR [" & (index).ToString() & "]")
            Case 14
                MessageBox.Show("No Bluetooth® SPP on this device")
            Case 15
                MessageBox.Show("No Bluetooth® SPP available", " ERROR [" & (index).ToString() & "]")
            Case Else
                MessageBox.Show("Unknown error")
        End Select
        ' The port is closed here except when a USB device was reported; the countdown path closes
        ' it later in any case.
        If (BLTSerialPort.IsOpen And USBdevice = False) Then BLTSerialPort.Close()
        ' exitTimer is left running, so its next tick sees zero, closes the port if open, and
        ' closes the form.
        exit_seconds = 0
    End Sub
    Private Sub SerialPortWrite(ByVal car As UInt16)
        Try
            ' ChrW turns the code into one character. With SerialPort's default ASCII encoding,
            ' codes below 128 go out as a single byte.
            BLTSerialPort.Write(ChrW(car))
        Catch ex As Exception
            ' A failed write of 24 (the stop code sent by StopButton_Click) is ignored, so
            ' stopping on a broken link does not open an error dialog.
            If (car <> 24) Then ErrorScreen_And_Close(2)
        End Try
    End Sub
    Private Sub StopButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopButton.Click
        ' When no test is running, Stop sends &H1E and closes the form. During a test it sends
        ' &H18 instead and leaves the wrap-up to the "ready" code (7) in delayTimer_Tick.
        If (Not Active) Then
            SerialPortWrite(&H1E)
            Me.Close()
        Else
            Display_Status(12)
            Set_Led(LedColour.orange)
            Active = False
            statusTimer.Enabled = False
            breakSent = True
            SerialPortWrite(&H18)
        End If

    End Sub
    Private Sub Display_Status(ByVal index As UInt16)
        StatusText = StatusUK(index)
        ' Setting Response is what statusTimer_Tick checks. Any status shown since Start_Action
        ' counts as a reply from the device.
        Response = True
        BoxStatus.Refresh()
    End Sub
    Private Enum LedColour
        red = &H1
        orange = &H3
        green = &H2
    End Enum
    Private Sub Set_Led(ByVal colour As LedColour)
        ' The three LED PictureBoxes sit at the same point (see Locations), so showing one and
        ' hiding the other two switches the visible colour. Any other value hides all three.
        Select Case colour
            Case LedColour.red
                LedBoxRed.Show()
                LedBoxGreen.Hide()
                LedBoxOrange.Hide()
            Case LedColour.orange
                LedBoxOrange.Show()
                LedBoxRed.Hide()
                LedBoxGreen.Hide()
            Case LedColour.green
                LedBoxGreen.Show()
                LedBoxRed.Hide()
                LedBoxOrange.Hide()
            Case Else
                LedBoxRed.Hide()
                LedBoxGreen.Hide()
                LedBoxOrange.Hide()
        End Select
    End Sub
    Private Sub PrgBarOut(ByVal value As Integer)
        'display progress in progressbar
        Dim myBarBrush_busy As SolidBrush = New SolidBrush(Color.CornflowerBlue)
        Dim myBarBrushEmpty As SolidBrush = New SolidBrush(Color.WhiteSmoke)
        ' With PrgBarLength 82, PrgBarMaxVal is 80. A value of 30 fills x 1 to 30 blue and x 31 to
        ' 80 white inside the outline at x 0 and 81. Value 0 gives a zero-width blue fill.
        BargraphBack.FillRectangle(myBarBrush_busy, 1, 1, value, PrgBarHeight - 2)
        BargraphBack.FillRectangle(myBarBrushEmpty, value + 1, 1, PrgBarMaxVal - value, PrgBarHeight - 2)
        StatusBar.Image = BargraphBar
    End Sub
    Private Enum ProcessStates
        PumpOn = 0                  '                     
        PumpOff                     '                 
        Inflating                   '                
        Deflating                   '                 
    End Enum
    ''' <summary>
    ''' Derives a voltage, a fill fraction and a colour from the raw battery byte, then redraws the
    ''' gauge. It also sets the MinBatteryValue_ thresholds that delayTimer_Tick uses, so those
    ''' match the hardware only after this has run once (onScreen calls it).
    ''' </summary>
    Private Sub DisplayBatteryIndicator(ByVal batteryReading As Int16)
        Dim markPen As Pen = New Pen(Color.LimeGreen, 1)
        Dim markBrush As SolidBrush = New SolidBrush(Color.FromArgb(160, 0, 100, 0))
        Dim batteryMax As Int16
        Dim barLen As Int16 = 28
        If (hardwareVersion = 2017) Then
            MinBatteryValue_Down = MinBatteryValueDown - 200
            MinBatteryValue_Prior = 35
            MinBatteryValue_Alarm = 10
            batteryMax = MaxBattery_New - MinBatteryValue_Down
        Else
            MinBatteryValue_Down = MinBatteryValueDown
            MinBatteryValue_Prior = MinBatteryValuePrior
            MinBatteryValue_Alarm = MinBatteryValueAlarm
            batteryMax = MaxBattery_Old - MinBatteryValue_Down
        End If
        ' Redrawing the empty outline first lets a lower reading replace a longer bar.
        BitBatteryGraph()
        '204@2.6V/ DeCapacitor 2.520000026822090V
        If (batteryReading < (MinBatteryValue_Down)) Then batteryReading = MinBatteryValue_Down
        If (hardwareVersion = 2017) Then '2.4 volt to 3.6 volt, the readout value changes between 0 to 104 ->downto 35 till 214
            ' Volts per count over 0 to 214. For reading 52 the result is 3.6 + 52 × 2.4 / 214 ≈
            ' 4.18, shown as 4.2.
            batteryVoltage = 2.4000000953674316 / (MaxBattery_Full - MinBatteryValue_Down)
            batteryVoltage = 3.5999999046325684 + (batteryReading - MinBatteryValue_Down) * batteryVoltage
            ' The upper clamp comes after the voltage, so the voltage text can go past the value
            ' for 104 while the fill fraction stops at 1.0.
            If (batteryReading > MaxBattery_New) Then batteryReading = MaxBattery_New
            ' Fraction of 104: reading 52 gives 0.5, which becomes a 14-pixel bar.
            batteryLoad = batteryReading / MaxBattery_New
            TextBox1.Text = "V: " & batteryVoltage.ToString("0.0") & " Now: " & (batteryReading).ToString & " Full: " & (batteryMax).ToString
            ' 52 or more is green, from MinBatteryValue_Prior (35) up to 51 is orange, and below
            ' 35 is red.
            Select Case batteryReading
                Case Is >= 52
                    markBrush = New SolidBrush(Color.FromArgb(160, 0, 100, 0))
                Case Is >= MinBatteryValue_Prior
                    markBrush = New SolidBrush(Color.FromArgb(255, 255, 165, 0))
                Case Else
                    markBrush = New SolidBrush(Color.FromArgb(180, 255, 0, 0))
            End Select
        Else '2.6 volt to 4.0 volt, the readout value changes  hex 11111111b (0).. hex 11100010b (255) -> this is downto 55 hex 00110111b 
            batteryVoltage = 1.1500000953674316 / (MaxBattery_Old - MinBatteryValue_Down)
            ' Old scale: Down is 200 and the range is 55 counts. Reading 227 gives 4.85 + 28 ×
            ' 1.15 / 55 ≈ 5.44.
            batteryVoltage = 4.849999904632568 + ((batteryReading - MinBatteryValue_Down) + 1) * batteryVoltage
            If (batteryReading > MaxBattery_Old) Then batteryReading = MaxBattery_Old
            ' (227 - 200) / 55 ≈ 0.49, so CUShort(0.49 × 28) gives a 14-pixel bar.
            batteryLoad = ((batteryReading - MinBatteryValue_Down) / (batteryMax))
            TextBox1.Text = "%: " & (batteryLoad * 100).ToString("00.0") & " Now: " & (batteryReading).ToString & " Full: " & (batteryMax).ToString
            TextBox1.Text = "V: " & batteryVoltage.ToString("0.0") & " Now: " & (batteryReading).ToString & " Full: " & (batteryMax).ToString
            ' Above 225 is green, 213 to 225 is orange, and 212 or lower is red.
            Select Case batteryReading
                Case Is > 225
                    markBrush = New SolidBrush(Color.FromArgb(160, 0, 100, 0))
                Case Is > 212
                    markBrush = New SolidBrush(Color.FromArgb(255, 255, 165, 0))
                Case Else
                    markBrush = New SolidBrush(Color.FromArgb(180, 255, 0, 0))
            End Select
        End If
        ' The fill starts inside the outline at (2, 2), is 14 pixels high and at most 28 wide,
        ' which fits within the 32-pixel body.
        BatteryIndicator.FillRectangle(markBrush, 2, 2, CUShort(batteryLoad * barLen), 14)
        BoxBattery.Image = BatteryGraph
    End Sub
#End Region
    Private Sub SerialInBuffer_Flush()
        Dim car As Byte

        ' BytesToRead is an Integer; While treats any nonzero count as true, so the loop reads and
        ' drops bytes until the input buffer is empty.
        While (BLTSerialPort.BytesToRead)
            car = BLTSerialPort.ReadByte
        End While
    End Sub
    Private Sub Beam_Device_Settings()
        Const crcPreset As UInt16 = &HFFFF
        Dim idx, jdx As Byte
        Dim crc As UInt16 = crcPreset
        Dim settingsFrame(13) As Byte
        ' Discarding both buffers keeps a reply left over from an earlier attempt from being read
        ' as the answer to this frame.
        BLTSerialPort.DiscardOutBuffer()
        BLTSerialPort.DiscardInBuffer()
        Try
            ' Byte 23 is sent on its own before the frame; if it fails, the frame is not sent.
            BLTSerialPort.Write(ChrW(23))
        Catch ex As Exception
            ErrorScreen_And_Close(6)    'COMportError
            Exit Sub
        End Try
        ' Frame layout: byte 0 is the length, bytes 1 to 9 the settings, bytes 10 and 11 the CRC
        ' (high byte first), and byte 12 the end marker.
        settingsFrame(0) = 10           'data length waardes tussen 0 en 33
        settingsFrame(1) = x_axis_seconds
        settingsFrame(2) = 1            'pressure unit switched off after idle rests
        settingsFrame(3) = samplesPerSecond
        settingsFrame(4) = 5            'mins_to_pressureunit_off
        settingsFrame(5) = 10           'mins_to_stop
        settingsFrame(6) = 5            '4.5sec to display error
        ' Takes whatever the field holds at send time. During the handshake onScreen has not yet
        ' called DisplayBatteryIndicator, so it is still the initial 204.
        settingsFrame(7) = MinBatteryValue_Prior '4 volt.. low cap.. turn light off 
        settingsFrame(8) = spare_one
        settingsFrame(9) = spare_two
        ' The CRC covers bytes 1 to 9 only, not the length byte. Each byte goes into the high
        ' half, then eight MSB-first steps apply polynomial &H1021 from a start value of &HFFFF.
        ' Left shifts drop the top bit of the UInt16 without an overflow error.
        For idx = 1 To 9                'calculate the cycled redundant value and add.
            crc = (CUShort(settingsFrame(idx)) << 8) Xor crc
            For jdx = 0 To 7
                If (crc And &H8000) > 0 Then
                    crc = (crc << 1) Xor &H1021
                Else
                    crc = crc << 1
                End If
            Next
        Next
        ' The final inversion is part of the check value the device expects, so changing the CRC
        ' steps or the covered bytes breaks acceptance of the frame.
        crc = crc Xor &HFFFF
        settingsFrame(10) = CByte((crc And &HFF00) >> 8)
        settingsFrame(11) = CByte(crc And &HFF)
        settingsFrame(12) = &H1F        'endbyte LF
        Try
            ' Exactly 13 bytes are sent; the array's last slot (index 13) stays unset and is not
            ' transmitted.
            BLTSerialPort.Write(settingsFrame, 0, 13)
        Catch ex As Exception
            ErrorScreen_And_Close(6)    'COMportError
        End Try
    End Sub
    ''' <summary>
    ''' Resets sample state, tells the device to start (byte 22), and arms delayTimer and
    ''' statusTimer. The progress bar fills from zero, and the curve bitmap is redrawn empty.
    ''' </summary>
    Private Sub Start_Action()
        teller = 200
        ' statusCounter 0 with Deflate False makes statusTimer_Tick fill the bar from empty.
        statusCounter = 0
        Set_Led(LedColour.red)
        Display_Status(10)
        delayTimer.Enabled = False
        PressureIndex = 0
        BoxSample.Refresh()
        PressureValues(PressureIndex) = 0                                               'clear all saved values
        BoxPressure.Refresh()
        ' Restarting the countdown at 540 ticks. After onScreen, this is the only place that
        ' resets it, so measurements alone do not postpone the close.
        exit_seconds = 540                                                              'if no response after 9 minutes -> error
        BoxTime.Refresh()
        For i As UInt16 = 0 To max_sample_number                                        'clear all saved values
            PressureValues(i) = 0
        Next
        PressureIndex = 1
        Try
            ' If byte 22 cannot be written, the sub returns before any timer is enabled, and the
            ' error path closes the form.
            BLTSerialPort.Write(ChrW(22))   'ready
        Catch ex As Exception
            ErrorScreen_And_Close(6)        'COMportError
            Exit Sub
        End Try
        CertificateButton.Enabled = False                                               'not working properly
        StartButton.Enabled = False                                                     'we already started
        ' Display_Status(10) above set Response to True, so resetting it here arms the statusTimer
        ' watchdog for this run.
        Response = False
        delayTimer.Enabled = True
        statusTimer.Enabled = True
        Deflate = False
        breakSent = False
        Active = True
        BitImageCurve()
        ' Width of the 5 x-segments in pixels: a 63-pixel segment gives 315.
        str_sample_number = (x_axis_segment * x_axis_seconds)                           'how many samples we process on the screen
        ' Pixels per sample index: 315 / 300 = 1.05, so sample 300 lands on the right frame edge.
        scaleFactor = str_sample_number / max_sample_number                             'scalefactor th print start & end of x-axis of the curvediagram
    End Sub
    Private Sub StartButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartButton.Click
        Start_Action()
    End Sub
    ''' <summary>
    ''' Handles one '#' record: a two-byte index and a two-byte value, both high byte first. It
    ''' stores the sample in both arrays and draws one line segment from the previous sample to this
    ''' one.
    ''' </summary>
    Private Sub ReceiveandPlot()
        ' ReadByte waits for each byte, so a partial record blocks this tick until the rest
        ' arrives. A read failure is caught by delayTimer_Tick as error 4.
        Dim sampleIndex As Integer = CInt(CUShort(BLTSerialPort.ReadByte << 8))
        sampleIndex += CInt(CUShort(BLTSerialPort.ReadByte))
        Dim xp1 As UInt16 = 0
        Dim xp2 As UInt16 = 0
        Dim sampleValue As UInt16 = CUShort(BLTSerialPort.ReadByte << 8)                'measured pressure value, no bit shifting needed
        sampleValue += CUShort(BLTSerialPort.ReadByte)                                  'measured pressure value, no bit shifting needed
        ' The check comes after all four bytes are read, so a rejected record does not leave stray
        ' bytes that would be taken as the next status code.
        If (sampleIndex < 1 Or sampleIndex > UBound(PressureValues) Or sampleIndex > UBound(PressureValuesPrint)) Then Exit Sub
        PressureIndex = CUShort(sampleIndex)
        PressureValues(PressureIndex) = sampleValue
        TextBox1.Text = (PressureIndex).ToString
        BoxSample.Refresh()
        PressureValuesPrint(PressureIndex) = PressureValues(PressureIndex)              'measured pressure value, no bit shifting needed
        ' The same sample is scaled twice: screen pixels use y_axis_segment and print pixels use
        ' y_axis6fix (252 / 6 = 42). With a segment of 60 and 31 pixels per mBar, 155 gives 155 ×
        ' 60 \ 31 = 300 on screen and 155 × 42 \ 31 = 210 on paper. The multiply is done in
        ' Integer, so a raw value up to 65535 is scaled and then clamped below.
        PressureValues(PressureIndex) *= y_axis_segment
        PressureValuesPrint(PressureIndex) *= y_axis6fix                                'measured pressure value, no bit shifting needed
        PressureValues(PressureIndex) \= pixels_per_mB                                  'pixels based on a pressure resolution of 1mBar
        PressureValuesPrint(PressureIndex) \= pixels_per_mB                             'pixels based on a pressure resolution of 1mBar
        ' With segment 43 and 31 pixels per mBar, a raw 250 scales to 346, which is above 258. The
        ' screen value is then pinned to the top row and the print value to its 252-pixel top.
        If (PressureValues(PressureIndex) > (y_axis_segment * Pressure_Level)) Then
            PressureValues(PressureIndex) = y_axis_segment * Pressure_Level             'lees waarde begrenzen
            PressureValuesPrint(PressureIndex) = y_axis_fix                             'max waarde op tray instellen
        End If
        ' BoxPressure shows the scaled value in segments, so a later repaint shows the same mBar.
        BoxPressure.Refresh()
        If (PressureIndex > 1) Then
            ' scaleFactor 1.05 and index 100 give xp1 = CUShort(103.95) = 104 and xp2 = 105.
            xp1 = CUShort(scaleFactor * (PressureIndex - 1))                            'start point calculated
            xp2 = CUShort(scaleFactor * (PressureIndex))                                'end point calculated
            '                                                                           'oude waarde opslaan & nieuwe waarde aanpassen schaal. x-Asx etfactoren   
            PressureBack.DrawLine(CurvePen, xp1, y_axis - PressureValues(PressureIndex - 1) - 1, xp2, y_axis - PressureValues(PressureIndex) - 1)
        Else
            ' For the first sample there is no earlier point, so index 0 copies index 1 and the
            ' segment from x 0 is flat.
            PressureValues(0) = PressureValues(1)                                       'eerste waarde de zelfde waarde als de 2e waarde laten wezen
            xp1 = 0
            xp2 = CUShort(scaleFactor * (PressureIndex))                                'end point calculated
            '                                                                           'oude waarde opslaan & nieuwe waarde aanpassen schaal. x-Asx etfactoren   
            PressureBack.DrawLine(CurvePen, xp1, y_axis - PressureValues(PressureIndex - 1) - 1, xp2, y_axis - PressureValues(PressureIndex) - 1)
        End If
        CurveArea.Refresh()
    End Sub
    Private Sub delayTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles delayTimer.Tick
        Try
            ' Only one leading byte is handled per tick, so a backlog is drained one message every
            ' 14 ms.
            If (BLTSerialPort.BytesToRead > 0) Then
                RecChar = CByte(BLTSerialPort.ReadByte)
                Select Case RecChar
                    Case 35                             '# pressure value
                        ReceiveandPlot()
                    Case 1  'Nothing to do
                        Display_Status(1)
                    Case 2  'deflate Done
                        Display_Status(2)
                        Beep()
                        ' Deflate with a full counter makes statusTimer_Tick shrink the bar, if
                        ' that timer is running.
                        statusCounter = PrgBarMaxVal    'empty proggressbar
                        Deflate = True
                        Set_Led(LedColour.red)
                    Case 3  'inflate
                        Display_Status(3)
                        ' Inflating restarts the bar from empty so it fills again.
                        statusCounter = 0               'start progressbar
                    Case 4  'measure
                        Display_Status(4)
                        PrgBarOut(PrgBarMaxVal)         'full progressbar
                        statusCounter = PrgBarMaxVal    'full progressbar
                        ' In the measuring phase the bar is pinned full and the watchdog timer is
                        ' stopped.
                        statusTimer.Enabled = False     'stop progressbar
                    Case 5  'Again, deflate till next cycle
                        Display_Status(5)
                        Set_Led(LedColour.orange)
                        CycleCount += 1
                        BoxCycle.Refresh()
                        statusCounter = PrgBarMaxVal    'full progressbar
                        Deflate = True
                        statusTimer.Enabled = True      'start progressbar
                    Case 6  ' acknowledge
                        Display_Status(6)
                    Case 7  'ready = arterias retracted
                        Display_Status(7)
                        ' "Ready" ends the run: both timers stop, the bar is emptied, and Start is
                        ' enabled again.
                        delayTimer.Enabled = False
                        statusTimer.Enabled = False
                        PrgBarOut(0)
                        Active = False
                        Deflate = False
                        ' Segments of the last stored sample: 172 / 43 = 4.0, so the LED turns
                        ' green and the certificate button is enabled unless Stop was pressed.
                        MinPressureValue = PressureValues(PressureIndex) / y_axis_segment
                        If (MinPressureValue >= 4) Then
                            Set_Led(LedColour.green)
                            If Not breakSent Then CertificateButton.Enabled = True
                        End If
                        StartButton.Enabled = True
                    Case 8  'signal stop
                        Display_Status(8)
                    Case 9  'pressureUnit is blocked
                        Display_Status(9)
                    Case 10  'cutoff signal
                        Beep()
                        Me.Close()
                    Case 11 'battery percentage
                        ' Code 11 carries one more byte, the battery reading, read here and waited
                        ' for if not yet in.
                        RecChar = CByte(BLTSerialPort.ReadByte)
                        BatteryValue = CShort(RecChar)
                        TextBox1.Text = (BatteryValue).ToString("000")
                        ' On old hardware, 200 or lower shuts down with error 5; 201 to 204 shows
                        ' "battery low", and 201 also opens a warning box. On 2017 hardware the
                        ' limits are 0, 35 and 10.
                        If (BatteryValue <= MinBatteryValue_Down) Then '200 dec
                            Display_Status(15)
                            ErrorScreen_And_Close(5)
                        ElseIf (BatteryValue <= MinBatteryValue_Prior) Then '204 dec
                            Display_Status(14)
                            If (BatteryValue <= MinBatteryValue_Alarm) Then '201 dec
                                MessageBox.Show("Extremely low battery voltage!", " ERROR [5]")
                            End If
                        End If
                        If (BatteryValue < 0) Then BatteryValue = 0
                        TextBox1.Text = (BatteryValue).ToString("000")
                        DisplayBatteryIndicator(BatteryValue)
                    Case Else   ' alles wat hier nog in zit kan als error scherm
                        'doing nothing, we are shutting down
                End Select
            End If
        Catch ex As Exception
            ' Any exception in the tick, including a failed read inside ReceiveandPlot, ends in
            ' error 4 and the form closes.
            ErrorScreen_And_Close(4) 'processingError
        End Try
    End Sub
    Private Sub Write_COMport()                                         'COMx file opslaan
        Dim comArray(1) As Byte
        Try                                                             'open file selection window, and handle errors
            ' The relative name resolves against the current directory. OpenOrCreate does not
            ' truncate, so only the first byte is replaced and any longer content stays after it.
            Using fsCOM As New FileStream("COMx.ini", FileMode.OpenOrCreate)
                comArray(0) = (COMvalue)
                fsCOM.Write(comArray, 0, 1)
            End Using
        Catch ex As Exception
            ErrorScreen_And_Close(12) 'error in writing COMx.ini file
        End Try
    End Sub
    Private Sub Read_COMport()                                          'COMx file lezen
        ' Only the first byte matters: it is the port number, and a value of 5 opens "COM5".
        Dim fsCOM As New FileStream("COMx.ini", FileMode.OpenOrCreate)
        Dim comArray(1) As Byte
        Dim portNumber As Byte

        Try                                                             'open file selection window, and handle errors
            fsCOM.Read(comArray, 0, 1)
            fsCOM.Close()
            ' From an empty file Read returns no bytes, comArray(0) stays 0, and the port becomes
            ' "COM0", which then fails to open with error 1.
            portNumber = comArray(0)
            BLTSerialPort.PortName = "COM" & portNumber.ToString
        Catch ex As Exception
            ErrorScreen_And_Close(11) 'error in reading COMx.ini file
            Exit Sub
        End Try
        Try
            BLTSerialPort.Open()
        Catch ex As Exception
            ErrorScreen_And_Close(1) 'SerialDeviceNotFound
            Exit Sub
        End Try
        ' Tells makeConnection that a port is open, so the next exitTimer tick starts the
        ' handshake.
        COMisreadfromFile = True
    End Sub
    Private Sub Select_ComPort()
        Dim fiCOM As New FileInfo("COMx.ini")                           'COMx file existing ?
        Try
            ' With no saved port, the panel offers manual entry or autodetection instead.
            If fiCOM.Exists Then                                        'file exists, open it
                Read_COMport()                                          'read COM:port
            Else
                COMPanel.Show()                                         'else show menu screen
                COMButton.Enabled = True
            End If
        Catch ex As Exception
            ErrorScreen_And_Close(10) 'error in selection
        End Try
    End Sub
    Private Sub checkCOMports()
        Dim ports As Integer
        Dim off As Integer
        Dim k, j As Short
        Dim sting As String
        Dim temp As String
        ' Strips trailing characters from each name until the part after "COM" parses as a Short:
        ' "COM12x" becomes "COM12".
        For ports = 0 To (noofCOM - 1)
            sting = COMname(ports)
            temp = sting.Substring(3)
            While Not Short.TryParse(temp, k)
                off = temp.Length
                temp = temp.Remove(off - 1)         'when number not valid, remove last value
                COMname(ports) = "COM" & temp
            End While
        Next
    End Sub
    Private Sub setCOMport()
        ' 8 data bits, no parity, one stop bit and no handshake, with writes timing out after 500
        ' ms.
        BLTSerialPort.BaudRate = 115000
        BLTSerialPort.Parity = IO.Ports.Parity.None
        BLTSerialPort.StopBits = IO.Ports.StopBits.One
        BLTSerialPort.DataBits = 8
        BLTSerialPort.Handshake = IO.Ports.Handshake.None
        BLTSerialPort.WriteTimeout = 500
    End Sub
    ''' <summary>
    ''' Called once per exitTimer tick during autodetection. The first call for a port opens it and
    ''' sends &amp;H1C; later calls wait up to timeoutMax ticks for &amp;H1C to come back, then
    ''' close the port and advance portCounter.
    ''' </summary>
    Private Sub pingCOMport(port As Integer)
        If (Not testCOM) Then
            Try
                ' A port name whose suffix is not a number throws here; the catch sets the counter
                ' to its maximum so that port is skipped on this same tick.
                COMportUpDown.Value = CInt(COMname(port).Substring(3))
                BLTSerialPort.PortName = COMname(port)
                BLTSerialPort.Open()
                testCOM = True
                ' Reset to 0 and then raised to 1 a few lines below, so each port gets five ticks
                ' in total.
                timeoutCounter = 0
                BLTSerialPort.Write(ChrW(&H1C))
            Catch ex As Exception
                timeoutCounter = timeoutMax
            End Try
        End If
        If (timeoutCounter < timeoutMax) Then
            timeoutCounter += 1
            If (BLTSerialPort.BytesToRead > 0) Then
                ' Any other byte is consumed and ignored; only the echoed &H1C identifies the
                ' tester.
                If (CByte(BLTSerialPort.ReadByte) = &H1C) Then
                    Beep()
                    COMvalue = CByte(port)
                    ' Byte.TryParse replaces the index stored just above with the number from the
                    ' port name, or with 0 if that suffix does not parse as a byte.
                    Byte.TryParse(COMname(port).Substring(3), COMvalue)
                    testerFound = True
                    ' The port is left open. COMisSelected makes makeConnection start the
                    ' handshake, and onScreen later saves the number to COMx.ini.
                    COMisSelected = True
                    COMportAutodetect = False
                    COMPanel.Hide()
                End If
            End If
        End If
        ' Reached after five silent ticks, or at once after a failed open, and moves on to the
        ' next port.
        If (timeoutCounter = timeoutMax And Not testerFound) Then
            If (BLTSerialPort.IsOpen) Then BLTSerialPort.Close()
            testCOM = False
            timeoutCounter = 0
            portCounter += 1
        End If
    End Sub
    Private Sub makeConnection()
        ' In a single-line If, the statement after the colon is also conditional, so Exit Sub runs
        ' only when no ports were found.
        If (noofCOM = 0) Then ErrorScreen_And_Close(14) : Exit Sub 'before any connection is made without user interference
        If (COMportAutodetect) Then
            ' Ports are tried one per tick. Once portCounter passes the last port without a match,
            ' error 15 is raised.
            If (portCounter < noofCOM And Not COMisSelected) Then
                pingCOMport(portCounter)
            ElseIf Not testerFound Then
                portCounter = 0
                ErrorScreen_And_Close(15)
            End If
        End If
        ' Once a port is chosen or read from the file, later exitTimer ticks run the handshake
        ' branch instead of calling this again.
        If (COMisSelected Or COMisreadfromFile) Then
            makingConnection = True
            WaitAckKnowledge = True 'waiting for device to respond
        Else
            ' While the port panel is visible the user is still choosing, so the file lookup is
            ' not repeated.
            If (Not COMPanel.Visible) Then Select_ComPort()
        End If
    End Sub
    Private Sub onScreen()
        If (ErrorState = True) Then Exit Sub
        If (serialDevicePresent = False) Then Exit Sub
        ' Saving the port is limited to ports chosen this session. A port read from COMx.ini
        ' leaves COMisSelected False and is not written back.
        If (COMisSelected) Then
            Write_COMport()
            If (ErrorState = True) Then Exit Sub                        'error 12 closes the form
            COMisSelected = False
        End If
        LogoBox.Hide()
        Set_Led(LedColour.green)
        ' Restarts the countdown when the measuring screen appears.
        exit_seconds = 540                                                              'if no response after 9 minutes -> error
        Display_Status(0)
        LogoRemoved = True
        Panel2.Visible = True    'Move to top                                           ' screen is next
        StatusBar.Show()
        CurveArea.Show()
        BoxStatus.Show()
        BoxCycle.Show()
        BitImageCurve()
        ' Drawing the battery once here also sets the hardware-specific battery thresholds used by
        ' delayTimer_Tick.
        DisplayBatteryIndicator(BatteryValue)
        StartButton.Enabled = True
        OnTopButton.Enabled = True
        PrintButton.Enabled = True
        Beep()
    End Sub
#Region "timers"
    Private Sub exitTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles exitTimer.Tick
        If (ErrorState = False) Then
            If Not (makingConnection) Then
                'the pressure unit is not running, need to send ready and close screen
                makeConnection()
            Else
                'waiting for com:port connection to respond
                If (LogoRemoved = False) Then                                                   'screen is already showed
                    ' Each handshake tick reads at most one byte: 21 asks for a resend, 22 reports
                    ' USB, 12 marks newer hardware, and any other value is taken as the battery
                    ' reading that completes the handshake.
                    If (WaitAckKnowledge = True) Then
                        responseFromdevice = False                                              'did we receive something from the unit ?
                        If (BLTSerialPort.BytesToRead > 0) Then
                            RecChar = CUShort(BLTSerialPort.ReadByte)
                            Select Case RecChar
                                Case 21
                                    exit_seconds = 540                                          'if no response after 9 minutes -> error
                                    responseFromdevice = True
                                    ' NACK resends count against the same RetryCount as silent
                                    ' ticks.
                                    If (RetryCount < max_retrycycles) Then
                                        RetryCount += 1
                                        TextBox1.Text = "NACK RECEIVED, RESEND SETTINGS" & (RetryCount).ToString
                                        Beam_Device_Settings()
                                    Else
                                        ErrorScreen_And_Close(2)
                                    End If
                                Case 22
                                    USBdevice = True
                                    TextBox1.Text = "FROdsM USB!"
                                    responseFromdevice = True
                                    ErrorScreen_And_Close(9) 'a usb cable is connected.. not working properly yet
                                Case 12
                                    TextBox1.Text = "12 RECEIVED "
                                    ' Code 12 switches the battery scale in
                                    ' DisplayBatteryIndicator and the pixels-per-mBar divisor in
                                    ' ReceiveandPlot. It does not end the handshake, so the next
                                    ' byte is still awaited.
                                    hardwareVersion = 2017
                                    pixels_per_mB = pixels_per_mBar
                                    responseFromdevice = True
                                Case Else
                                    TextBox1.Text = "ACK AS BATTERY"
                                    BatteryValue = CShort(RecChar)
                                    TextBox1.Text = "BATTERY: " & (BatteryValue).ToString()
                                    If (BatteryValue < 0) Then BatteryValue = 0
                                    ' Clearing WaitAckKnowledge and calling onScreen, which sets
                                    ' LogoRemoved, ends the handshake branch for good.
                                    WaitAckKnowledge = False
                                    serialDevicePresent = True
                                    responseFromdevice = True
                                    onScreen()
                            End Select
                        End If
                        ' A silent tick resends the settings. With no reply at all, ticks 1 to 5
                        ' send with RetryCount 1 to 5 and tick 6 raises error 3.
                        If (responseFromdevice = False) Then                                    'geen signaal gehad van het apparaat -> nogmaals proberen
                            Beep()
                            exit_seconds = 540                                                  'if no response after 9 minutes -> error
                            If (RetryCount < max_retrycycles) Then
                                RetryCount += 1
                                TextBox1.Text = "SEND SETTINGS and WAIT ACK " & (RetryCount).ToString
                                Beam_Device_Settings()
                            Else
                                WaitAckKnowledge = False
                                ErrorScreen_And_Close(3) 'no_ComPort_response
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' One tick is one unit of the countdown that BoxTime shows as minutes and seconds.
        If (exit_seconds > 0) Then
            BoxTime.Refresh()
            exit_seconds -= 1
        End If
        ' Zero is reached either by counting down or because ErrorScreen_And_Close set it; both
        ' ways close the port and then the form.
        If (exit_seconds = 0) Then
            exitTimer.Enabled = False
            If (BLTSerialPort.IsOpen) Then BLTSerialPort.Close()
            If (ErrorState = True) Then
                Me.Close()
            Else
                Me.Close()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Shared makes this one value for the class rather than per form. Start_Action and the device
    ''' codes set it, and statusTimer_Tick steps it by one.
    ''' </summary>
    Private Shared statusCounter As Integer = 0
    Private Sub statusTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles statusTimer.Tick
        If (Deflate = False) Then
            ' Between 0 and PrgBarMaxVal the counter moves up while inflating and down while
            ' deflating.
            If (statusCounter < PrgBarMaxVal) Then statusCounter += 1
        End If
        If (Deflate = True) Then
            If (statusCounter > 0) Then statusCounter -= 1
        End If
        PrgBarOut(statusCounter)
        ' A full bar with Response still False means no status code was shown since Start_Action,
        ' so the run is abandoned with error 6.
        If (statusCounter >= PrgBarMaxVal And Response = False) Then
            statusTimer.Interval = 500
            Display_Status(11)
            ErrorScreen_And_Close(6)   'The Arterias should not be blocked for that long
            Deflate = True
        End If
    End Sub
#End Region
    Private Sub COMButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles COMButton.Click
        ' CByte accepts numbers 0 to 255, so the port number fits the one-byte COMx.ini format.
        COMvalue = CByte(COMportUpDown.Value)
        BLTSerialPort.PortName = "COM" & COMvalue.ToString
        COMportUpDown.Enabled = False
        COMportUpDown.Refresh()
        COMButAut.Enabled = False
        COMButton.Enabled = False
        COMPanel.Hide()
        Try
            BLTSerialPort.Open()
            ' &H14 is sent right after opening; the handshake in exitTimer_Tick then waits for the
            ' device's reply.
            BLTSerialPort.Write(ChrW(&H14)) 'wait for ack from instrument
        Catch ex As Exception
            ErrorScreen_And_Close(1)
            Exit Sub
        End Try
        COMisSelected = True                                                            'wait for ack from instrument
        ' COMisSelected makes the next makeConnection call start the handshake, and the countdown
        ' restarts.
        exit_seconds = 540
    End Sub
    Private Sub COMPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles COMPanel.Paint
        Dim l0 As Pen = New Pen(Color.Red, 1)
        Dim l1 As Pen = New Pen(Color.Black, 1)
        Dim newFont As Font = New Font("tahoma", FontSize_Labels, FontStyle.Regular)
        Dim newBrush As SolidBrush = New SolidBrush(Color.Black)
        e.Graphics.DrawRectangle(l1, 0, 0, COMPanel.Width - 1, COMPanel.Height - 1)
        e.Graphics.DrawString("Enter the COM:PORT No.", newFont, newBrush, 10, 5)
    End Sub
    ''' <summary>
    ''' Draws the screen chart frame and axis labels in form coordinates: the frame bottom is at
    ''' y_pix_max - y_pix_offset (280 for a 300-pixel window) and its left edge at x 25. Labels move
    ''' 5 or 7 pixels left depending on one or two digits.
    ''' </summary>
    Private Sub Panel0_Draw(ByVal e As Graphics)
        Dim newFont As Font = New Font("tahoma", FontSize_Axis, FontStyle.Regular)
        Dim newBrush As SolidBrush = New SolidBrush(Color.Black)
        Dim l0 As Pen = New Pen(Color.Red, 1)
        Dim l1 As Pen = New Pen(Color.Black, 1)
        Dim fontBold As Font = New Font("tahoma", FontSize_Axis, FontStyle.Bold)
        Dim fontBoldSmall As Font = New Font("tahoma", FontSize_Axis, FontStyle.Bold)
        Dim newBrushRed As SolidBrush = New SolidBrush(Color.Red)
        Dim newBrushBlue As SolidBrush = New SolidBrush(Color.CornflowerBlue)
        ' The frame is drawn around the same x_axis by y_axis area where Locations places
        ' CurveArea one pixel inside, so the border stays visible around the bitmap.
        e.DrawRectangle(l1, x_pix_offset, y_pix_max - y_pix_offset - y_axis, x_axis, y_axis)
        For i As UInt16 = 0 To x_frame_tags
            e.DrawLine(l1, x_pix_offset + i * x_axis_segment, y_pix_max - y_pix_offset, x_pix_offset + i * x_axis_segment, y_pix_max - y_pix_offset + 5)
            If (i < 10) Then
                e.DrawString(i.ToString, newFont, newBrush, x_pix_offset + i * x_axis_segment - 5, y_pix_max - y_pix_offset + 5)
            Else
                e.DrawString(i.ToString, newFont, newBrush, x_pix_offset + i * x_axis_segment - 7, y_pix_max - y_pix_offset + 5)
            End If
        Next
        e.DrawString("sec.", fontBold, newBrushRed, x_pix_offset + x_axis + 7, y_pix_max - y_pix_offset + 5)
        For i As UInt16 = 0 To Pressure_Level
            ' With segment 43, the label for level 2 is drawn at y 280 - 86 - 7 = 187, centred on
            ' its tick.
            e.DrawLine(l1, x_pix_offset, y_pix_max - y_pix_offset - i * y_axis_segment, x_pix_offset - 5, y_pix_max - y_pix_offset - i * y_axis_segment)
            If (i < 10) Then
                e.DrawString(i.ToString, newFont, newBrush, x_pix_offset - 14, y_pix_max - y_pix_offset - i * y_axis_segment - 7)
            Else
                e.DrawString(i.ToString, newFont, newBrush, x_pix_offset - 20, y_pix_max - y_pix_offset - i * y_axis_segment - 7)
            End If
        Next
        e.DrawString("mB", fontBold, newBrushRed, x_pix_offset + x_label_offset - 19, 3)
    End Sub
    Private Sub Panel0_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel0.Paint
        Dim newFont As Font = New Font("tahoma", FontSize_Axis, FontStyle.Regular)
        Dim newBrush As SolidBrush = New SolidBrush(Color.Black)
        Dim l0 As Pen = New Pen(Color.Red, 1)
        Dim l1 As Pen = New Pen(Color.Black, 1)
        Dim fontBold As Font = New Font("tahoma", FontSize_Axis, FontStyle.Bold)
        Dim fontBoldSmall As Font = New Font("tahoma", FontSize_Axis, FontStyle.Bold)
        Dim newBrushRed As SolidBrush = New SolidBrush(Color.Red)
        Dim newBrushBlue As SolidBrush = New SolidBrush(Color.CornflowerBlue)
        ' The axes are drawn on every repaint; the frame has no bitmap of its own.
        Panel0_Draw(e.Graphics)
        e.Graphics.DrawString("STATUS:", fontBold, newBrushBlue, x_pix_offset + status_xshift, status_yshift)
    End Sub
    Private Sub Panel0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel0.Click
        ' Clicking the chart or the side panel opens the info panel and hides the status box,
        ' which shares its area.
        Panel1.Show()
        BoxStatus.Visible = False
    End Sub
    Private Sub Panel2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel2.Click
        Panel1.Show()
        BoxStatus.Visible = False
    End Sub
    Private Sub Panel1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint
        'display all versions, by placing the cursor inside the oTo403 panel on screen
        ' in this way, we can check in which version the oTo mobile screen or pressure unit is
        Dim x As UInt16 = 11
        Dim y As UInt16 = 10
        Dim step_y As UInt16 = 11
        Dim l1 As Pen = New Pen(Color.Black, 1)
        Dim newFont As Font = New Font("tahoma", FontSize_Info, FontStyle.Regular)
        Dim newBrush As SolidBrush = New SolidBrush(Color.White)
        Const max As Byte = 8
        Dim IsString(max) As String
        e.Graphics.DrawRectangle(l1, 0, 0, Panel1.Width - 1, Panel1.Height - 1)
        IsString(0) = "info panel"
        IsString(1) = "---------------------------------------------"
        IsString(2) = "info"
        IsString(3) = "version"
        IsString(4) = "©"
        IsString(5) = "port no."
        IsString(6) = "battery"
        IsString(7) = "screen"
        IsString(8) = "tags"
        For i As Integer = 0 To max
            e.Graphics.DrawString(IsString(i), newFont, newBrush, x + 0, y + i * step_y)
        Next
        IsString(2) = " :  www.northwindinstruments.example"
        IsString(3) = " :  3.40 (Bluetooth®)"
        IsString(4) = " :  2023 Northwind Instruments"
        IsString(5) = " :  " & BLTSerialPort.PortName.ToString()
        ' On 2017 hardware the battery row shows volts, otherwise the fill fraction as a
        ' percentage, both from the last DisplayBatteryIndicator call.
        If (hardwareVersion = 2017) Then
            IsString(6) = " :  " & (batteryVoltage).ToString("0.00") & "Volt"
        Else
            IsString(6) = " :  " & (batteryLoad * 100).ToString("00.0") & "%"
        End If
        IsString(7) = " :  " & default_Xpix.ToString & " x " & default_Ypix.ToString
        ' Lists fixed numbers followed by the current x_axis_segment.
        IsString(8) = " :  " & (5).ToString() & "." & (1).ToString() & "." & (5).ToString() & "." & (10).ToString() & "." & (9).ToString() & "." & (5).ToString() & "." & x_axis_segment.ToString() 'varlist for transfome menu
        For i As Integer = 2 To max
            e.Graphics.DrawString(IsString(i), newFont, newBrush, x + 35, y + i * step_y)
        Next
    End Sub
    Private Sub Panel1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel1.Click
        Panel1.Hide()
        BoxStatus.Show()
    End Sub
    Private Sub CrossBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CrossBox.MouseDown
        Panel1.Hide()
        BoxStatus.Show()
    End Sub
    ''' <summary>
    ''' Draws the labels and frames for the side boxes on a 38-pixel pitch. The frames sit one pixel
    ''' outside the 35 × 16 boxes that frmMain_Load places at y 18, 56 and 94.
    ''' </summary>
    Private Sub Panel2_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel2.Paint
        Dim l0 As Pen = New Pen(Color.Red, 1)
        Dim l1 As Pen = New Pen(Color.Black, 1)
        Dim newFont As Font = New Font("tahoma", FontSize_Boxes, FontStyle.Regular)
        Dim newBrush As SolidBrush = New SolidBrush(Color.Black)
        e.Graphics.DrawString("sample  ", newFont, newBrush, x_label_offset, y_label_offset) '----jkl
        e.Graphics.DrawRectangle(l1, x_box_offset_in, y_box_offset - y_box_offset_in, x_box_length + 1, y_box_length + 1)
        e.Graphics.DrawString("pressure", newFont, newBrush, x_label_offset, y_label_offset + y_label_spaceing)
        e.Graphics.DrawRectangle(l1, x_box_offset_in, y_box_offset - y_box_offset_in + y_label_spaceing, x_box_length + 1, y_box_length + 1)
        e.Graphics.DrawString("time (m)", newFont, newBrush, x_label_offset, y_label_offset + 2 * y_label_spaceing)
        e.Graphics.DrawRectangle(l1, x_box_offset_in, y_box_offset - y_box_offset_in + 2 * y_label_spaceing, x_box_length + 1, y_box_length + 1)
        e.Graphics.DrawString("battery ", newFont, newBrush, x_label_offset, y_label_offset + 3 * y_label_spaceing)
    End Sub
    Private Sub BoxSample_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles BoxSample.Paint
        Dim newFont As Font = New Font("tahoma", FontSize_Boxes, FontStyle.Regular)
        Dim newBrush As SolidBrush = New SolidBrush(Color.Black)
        e.Graphics.DrawString(PressureIndex.ToString, newFont, newBrush, x_box_offset_in, y_box_offset_in)
        newFont.Dispose()
        newBrush.Dispose()
    End Sub
    Private Sub BoxPressure_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles BoxPressure.Paint
        Dim disText As String
        Dim newFont As Font = New Font("tahoma", FontSize_Boxes, FontStyle.Regular)
        Dim newBrush As SolidBrush = New SolidBrush(Color.Red)
        ' Dividing by y_axis_segment turns pixels back into levels: raw 155 with 31 pixels per
        ' mBar and a 43-pixel segment is stored as 215, which shows as 5.0.
        disText = (PressureValues(PressureIndex) / y_axis_segment).ToString("0.0")
        e.Graphics.DrawString(disText, newFont, newBrush, x_box_offset_in, y_box_offset_in)
        newFont.Dispose()
        newBrush.Dispose()
    End Sub
    Private Sub BoxTime_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles BoxTime.Paint
        Dim disText As String
        Dim newFont As Font = New Font("tahoma", FontSize_Boxes, FontStyle.Regular)
        Dim newBrush As SolidBrush = New SolidBrush(Color.Black)
        ' Splits the countdown for display: 540 shows as 9:00 and 75 as 1:15.
        minutestoexit = exit_seconds \ 60
        secondstoexit = (exit_seconds - (minutestoexit * 60))
        disText = minutestoexit.ToString & ":" & secondstoexit.ToString("00")
        e.Graphics.DrawString(disText, newFont, newBrush, x_box_offset_in, y_box_offset_in)
    End Sub
    Private Sub BoxCycle_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles BoxCycle.Paint
        Dim disText As String
        Dim newFont As Font = New Font("tahoma", FontSize_Boxes, FontStyle.Regular)
        Dim newBrush As SolidBrush = New SolidBrush(Color.Black)
        disText = CycleCount.ToString
        e.Graphics.DrawString(disText, newFont, newBrush, 0, 0)
    End Sub
    Private Sub BoxStatus_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles BoxStatus.Paint
        Dim newFont As Font = New Font("tahoma", FontSize_Boxes, FontStyle.Bold)
        Dim newBrush As SolidBrush = New SolidBrush(Color.Black)
        e.Graphics.DrawString(StatusText, newFont, newBrush, x_box_offset_in - 1, y_box_offset_in - 1)
    End Sub
    Private Sub Certificaat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CertificateButton.Click
        Dim Direc As String = System.Environment.CurrentDirectory
        Try
            ' Process.Start on a file path opens it with its associated program. A failure shows a
            ' message box only; the form stays open.
            Process.Start(Direc & "\certificate.pdf")
        Catch ex As Exception
            MessageBox.Show("File " & Direc & "\certificate.pdf not found", " ERROR [7]")   'FileError
        End Try
    End Sub
    Private Sub Form1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' KeyPreview, set in frmMain_Load, lets the form receive the space key before the focused
        ' control; Handled stops it going further.
        If (e.KeyChar = " "c) Then
            If Panel1.Visible = False Then
                BoxStatus.Hide()
                Panel1.Show()
            Else
                Panel1.Hide()
                BoxStatus.Show()
            End If
            e.Handled = True
        End If
    End Sub
    Private Sub LoadLogo()
        Dim ext As String = "jpg"
        Dim fs As FileStream
        ' The logo is logo.jpg if present, otherwise logo.png. If neither exists the "jpg" default
        ' still applies, the open fails, and the catch shows LogoBox without an image.
        If (My.Computer.FileSystem.FileExists(Application.StartupPath & "/logo.jpg")) Then
            'logo.jpg exists
        ElseIf (My.Computer.FileSystem.FileExists(Application.StartupPath & "/logo.png")) Then
            'logo.png exists
            ext = "png"
        End If
        Try
            fs = New FileStream(Application.StartupPath & "/logo." & ext, FileMode.Open, FileAccess.Read)
            ' Copying into a new Bitmap keeps the image usable after the stream is closed on the
            ' next line.
            LogoBox.Image = New Bitmap(System.Drawing.Image.FromStream(fs))
            fs.Close() 'gefixed geheugenprobleem herlezen
        Catch ex As Exception
            LogoBox.Show()
        End Try
    End Sub
    ''' <summary>
    ''' Derives all chart geometry from the form's client area. For 400 × 300 pixels: x frame 315, y
    ''' frame 260, x segment 63, y segment 260\6 = 43, y_axis 258, chart top at y 22.
    ''' </summary>
    Private Sub ScreenSettings()
        'screen
        default_Xpix = CUShort(Me.DisplayRectangle.Width)
        default_Ypix = CUShort(Me.DisplayRectangle.Height)
        x_pix_max = default_Xpix
        y_pix_max = default_Ypix
        'maximize the screen size
        x_frame_pix_max = (x_pix_max - x_pix_offset) - (x_frame_pix_max_marge_right)                  'the x frame on the screen
        y_frame_pix_max = (y_pix_max - y_pix_offset) - (y_frame_pix_max_marge_top)                    'the y frame on the screen
        x_axis_segment = x_frame_pix_max \ x_frame_tags
        ' Integer division leaves any remainder above the chart: 260 is cut to 6 × 43 = 258.
        y_axis_segment = y_frame_pix_max \ Pressure_Level
        ' Setting this to 300 gives 300 sample positions across the x axis in Start_Action and
        ' PrintPage.
        max_sample_number = 300
        x_axis_max = x_pix_offset + (x_axis_segment * x_axis_seconds)                   'the x frame on the screen
        y_frame_top_pos = (y_pix_max - y_pix_offset) - (Pressure_Level * y_axis_segment) 'the y frame on the screen
        'axis settings
        y_axis = y_axis_segment * Pressure_Level
        x_axis = x_axis_segment * x_frame_tags
        y_axis_graph = ((y_pix_max - y_pix_offset) - y_axis)
        x_axis_graph = x_pix_offset
        x_axis_fix = 400
        ' Print segment sizes: 400 / 5 = 80 pixels per x segment and 252 / 6 = 42 per level.
        x_axis5fix = CUShort(x_axis_fix / x_frame_tags)
        y_axis_fix = 252
        y_axis6fix = CUShort(y_axis_fix / Pressure_Level)
    End Sub
    ''' <summary>
    ''' Positions the child controls from the ScreenSettings geometry and resizes the progress bar,
    ''' so it must run after ScreenSettings.
    ''' </summary>
    Private Sub Locations()
        'panel0
        Panel0.Size = New Size(x_pix_max, y_pix_max)
        Panel0.Location = New Point(panel0__Xpix, panel0__Ypix)
        'sdcard
        Panel1.Size = New Size(panel1x, panel1y)
        Panel1.Location = New Point(30, 0)
        'kruis locatie
        CrossBox.Location = New Point(panel1x - CrossBox.Size.Width - 1, 1)
        'menu0 is what is in curvearea
        Panel2.Size = New Size(x_panel2_width, (y_axis + 1))
        ' For a 400-pixel width the side panel starts at x 25 + 315 + 5 = 345 and is 52 wide,
        ' which ends inside the window.
        Panel2.Location = New Point(x_pix_offset + x_axis + 5, (y_pix_max - y_pix_offset) - y_axis)
        'curvearea
        CurveArea.Size = New Size(x_axis - 1, y_axis - 1)
        CurveArea.Location = New Point(x_axis_graph + 1, y_axis_graph + 1)
        'Red, green and orange leds
        LedBoxRed.Location = New Point(x_pix_offset + x_axis + 3 + 4, 3)
        LedBoxGreen.Location = New Point(x_pix_offset + x_axis + 3 + 4, 3)
        LedBoxOrange.Location = New Point(x_pix_offset + x_axis + 3 + 4, 3)
        'cycle value
        BoxCycle.Location = New Point(x_pix_offset + x_axis + 25, 3)
        BoxCycle.Size = New Size(20, 16)
        'progressbar
        PrgBarLength = CUShort(x_pix_max \ 4) 'PrgBarLength always based on screensize
        PrgBarMaxVal = CUShort(PrgBarLength - 2)
        StatusBar.Location = New Point(x_pix_offset + x_axis - PrgBarLength + 1, 7)
        StatusBar.Size = New Size(PrgBarLength, PrgBarHeight)
        BitBargraphBar()
        ' 5000 \ 98 = 51 ms per step, so a full fill takes about 98 × 51 = 4998 ms.
        statusTimer.Interval = (5000 \ PrgBarMaxVal) 'id est= 60sec/4 = 0.25 minit. e.g. 82-2 = 80 cycli/lines *50 msecs = 4.063 secs /cycle.  5sec fine
    End Sub
    Private Enum ComportOptions
        tryToConnect = 0
        stopScreen
        AutodetectComport
    End Enum
    Public Sub CheckForExistingInstance()
        ' Counts running processes with this process's name. A second instance only gets the
        ' message and keeps running.
        If (Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length > 1) Then
            MessageBox.Show("Another Instance of this process is already running", "Multiple Instances Forbidden", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub
    Private Sub frmMain_Reload()
        ScreenSettings()
        Locations()
    End Sub
    Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Panel1.Hide()                   'initially hide panel1 = CrossBox+sdcard
        ' Must come before the array clearing and Locations, which depend on max_sample_number and
        ' the geometry it sets.
        ScreenSettings()
        delayTimer.Enabled = False      'stop the delayTimer
        exit_seconds = 540              'if no response after 9 minutes -> error
        ' A 14 ms tick bounds how fast delayTimer_Tick drains incoming status bytes.
        delayTimer.Interval = 14        'after each cycle xx, update timer
        StartButton.Enabled = False
        For i As UInt16 = 0 To max_sample_number        'clear all saved values
            PressureValues(i) = 0
        Next
        PressureIndex = 0
        Locations()
        COMPanel.Size = New Size(160, 55)
        ' Centres the port panel: a 400-pixel width gives x (400 - 160) \ 2 = 120.
        COMPanel.Location = New Point(CShort(x_pix_max - COMPanel.Width) \ 2, CShort(y_pix_max - COMPanel.Height) \ 2)
        COMportUpDown.Size = New Size(40, 20)
        COMportUpDown.Location = New Point(12, 22)
        COMButton.Location = New Point(60, 22)
        COMButton.Size = New Size(30, 20)
        COMButAut.Location = New Point(98, 22)
        COMButAut.Size = New Size(48, 20)
        'logobox
        LogoBox.Size = New Size(x_pix_max, y_pix_max)
        LogoBox.Location = New Point(0, 0)
        BoxStatus.Location = New Point(x_pix_offset + status_xspace, 3)
        BoxStatus.Size = New Size(95, 17)
        ' The side boxes sit 38 pixels apart, matching the frames Panel2_Paint draws.
        BoxSample.Location = New Point(x_box_offset, 18)
        BoxSample.Size = New Size(x_box_length, y_box_length)
        BoxPressure.Location = New Point(x_box_offset, 56)
        BoxPressure.Size = New Size(x_box_length, y_box_length)
        BoxTime.Location = New Point(x_box_offset, 94)
        BoxTime.Size = New Size(x_box_length, y_box_length)
        BoxBattery.Location = New Point(x_box_offset, 132)
        BoxBattery.Size = New Size(BatteryLength, BatteryHeight)
        Display_Status(10)
        Me.KeyPreview = True
        ' From here on, exitTimer drives port selection, the handshake and the countdown.
        exitTimer.Enabled = True         'start the exitTimer
        COMname = System.IO.Ports.SerialPort.GetPortNames()             'detecteren
        noofCOM = My.Computer.Ports.SerialPortNames.Count               'count
        LoadLogo()                      'plaatje laden
    End Sub
    Private Sub frmMain_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        If (LogoRemoved = False) Then LogoBox.Hide()
        statusTimer.Enabled = False
        delayTimer.Enabled = False      'stop the measurements
        exitTimer.Enabled = False
        timeoutTimer.Enabled = False
        If (BLTSerialPort.IsOpen) Then BLTSerialPort.Close() 'serial port sluiten
        ' Ends the application as well, so closing this form stops the program.
        Application.Exit()
    End Sub
    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' An enabled Start button means no test is running, so the stored curve can be discarded.
        ' During a run, resizing is ignored.
        If (StartButton.Enabled) Then               'don't resize while measuring.
            ' The minimum of 300 × 188 keeps the ScreenSettings subtractions positive. At that
            ' size the segments are 43 × 24 pixels.
            If (Me.DisplayRectangle.Width >= 300) And (Me.DisplayRectangle.Height >= 188) Then
                PressureIndex = 0
                PressureValues(PressureIndex) = 0
                frmMain_Reload()
                Panel0.Refresh()
                BitImageCurve()
            End If
        End If
    End Sub
    Private Sub On_Top_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnTopButton.Click
        If (Me.TopMost = True) Then
            Me.TopMost = False
            OnTopButton.Text = "onTOP"
        Else
            Me.TopMost = True
            OnTopButton.Text = "offTOP"
        End If
    End Sub
    Private Sub BLTSerialPort_ErrorReceived(ByVal sender As System.Object, ByVal e As System.IO.Ports.SerialErrorReceivedEventArgs) Handles BLTSerialPort.ErrorReceived

    End Sub
    Private Sub PrintButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintButton.Click
        Try
            If (PrintDialog1.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                PrintDocument1.Print()
                PrintDocument1.Dispose()
            End If
        Catch
            MessageBox.Show("Printer Error")
        End Try
    End Sub
    ''' <summary>
    ''' Print counterpart of Panel0_Draw. It uses the fixed 400 × 252 frame with 80-pixel and
    ''' 42-pixel ticks, and its origin is the translated page origin set by PrintPage.
    ''' </summary>
    Private Sub Panel0Fix_Draw(ByVal e As Graphics)
        Dim newFont As Font = New Font("tahoma", FontSize_Axis, FontStyle.Regular)
        Dim newBrush As SolidBrush = New SolidBrush(Color.Black)
        Dim l0 As Pen = New Pen(Color.Red, 1)
        Dim l1 As Pen = New Pen(Color.Black, 1)
        Dim fontBold As Font = New Font("tahoma", FontSize_Axis, FontStyle.Bold)
        Dim fontBoldSmall As Font = New Font("tahoma", FontSize_Axis, FontStyle.Bold)
        Dim newBrushRed As SolidBrush = New SolidBrush(Color.Red)
        Dim newBrushBlue As SolidBrush = New SolidBrush(Color.CornflowerBlue)
        e.DrawRectangle(l1, x_pix_offset, 0, x_axis_fix, y_axis_fix)
        For i As UInt16 = 0 To x_frame_tags
            e.DrawLine(l1, x_pix_offset + i * x_axis5fix, y_axis_fix, x_pix_offset + i * x_axis5fix, y_axis_fix + 5)
            If (i < 10) Then
                e.DrawString(i.ToString, newFont, newBrush, x_pix_offset + i * x_axis5fix - 5, y_axis_fix + 5)
            Else
                e.DrawString(i.ToString, newFont, newBrush, x_pix_offset + i * x_axis5fix - 7, y_axis_fix + 5)
            End If
        Next
        e.DrawString("sec.", fontBold, newBrushRed, x_pix_offset + x_axis_fix + 7, y_axis_fix + 5)
        For i As UInt16 = 0 To Pressure_Level
            e.DrawLine(l1, x_pix_offset, y_axis_fix - (i * y_axis6fix), x_pix_offset - 5, y_axis_fix - (i * y_axis6fix))
            If (i < 10) Then
                e.DrawString(i.ToString, newFont, newBrush, x_pix_offset - 14, (y_axis_fix - (i * y_axis6fix)) - 7)
            Else
                e.DrawString(i.ToString, newFont, newBrush, x_pix_offset - 20, (y_axis_fix - (i * y_axis6fix)) - 7)
            End If
        Next
        e.DrawString("mB", fontBold, newBrushRed, x_pix_offset + x_label_offset - 19, -20)
    End Sub
    ''' <summary>
    ''' Prints the grid, reference lines and stored curve at fixed size, centred between the page
    ''' margins, then the axes through Panel0Fix_Draw. It prints a single page.
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        Dim printingGraphics As Graphics
        Dim X_start As UInt16 = 0
        Dim X_end As UInt16 = 0
        Dim PrintPanel_w As UInt16 = 0
        Dim marginLeft As Single = 0
        Dim marginTop As Single = 0
        Dim X1 As Int16
        Dim Y1 As Integer
        Dim fontTitle As Font = New Font("tahoma", 8, FontStyle.Regular)
        Dim newBrush As SolidBrush = New SolidBrush(Color.Black)
        Dim l1 As Pen = New Pen(Color.CadetBlue, 1)
        Dim l2 As Pen = New Pen(Color.Orange, 1)
        Dim l3 As Pen = New Pen(Color.Black, 1)
        Dim myGrid As Pen = New Pen(Color.Gainsboro, 1)
        printingGraphics = e.Graphics
        printingGraphics.ResetTransform()
        PrintPanel_w = CUShort(x_axis_fix + x_pix_offset + 40 + 55)
        Dim pagemargin_left As Double = 20
        ' The content is 400 + 25 + 40 + 55 = 520 pixels wide. With margins at 100 and 750, the
        ' origin is at 20 + (850 - 520) / 2 = 185.
        marginLeft = CSng(pagemargin_left + ((e.MarginBounds.Left + e.MarginBounds.Right - PrintPanel_w) / 2))
        marginTop = CSng(e.MarginBounds.Top + 75)
        printingGraphics.TranslateTransform(marginLeft, marginTop)
        X1 = -15
        Y1 = y_axis_fix
        ' Outer box from x -15, y -35, 480 wide and 322 high. It encloses the axes, the "mB" label
        ' at y -20 and the date line at y 297.
        printingGraphics.DrawRectangle(l3, X1, -35, x_axis_fix + x_pix_offset + 55 + 0, Y1 + 70)
        printingGraphics.DrawString("date/time: " & Now().ToString, fontTitle, newBrush, X1, Y1 + 45)
        'display y ascis Line
        For i As UInt16 = 1 To y_frame_tags
            printingGraphics.DrawLine(myGrid, x_pix_offset, Y1 - (i * y_axis6fix), x_axis_fix + x_pix_offset, Y1 - (i * y_axis6fix))
        Next
        'display x ascis Line
        For i As UInt16 = 1 To x_frame_tags - 1
            printingGraphics.DrawLine(myGrid, x_pix_offset + (i * x_axis5fix), Y1 - y_axis_fix, x_pix_offset + (i * x_axis5fix), Y1)
        Next
        '           Bruine lijn                                                         Oranje lijn 3/4bar
        l1.DashStyle = DashStyle.Dash
        l2.DashStyle = DashStyle.Dash
        ' Same reference lines as BitImageCurve on the print scale: level 5 at y 42 with dashes 5
        ' pixels either side, and level 4 at y 84.
        ypos = Y1 - (5 * y_axis6fix)
        printingGraphics.DrawLine(l1, x_pix_offset + 0, ypos - (y_axis6fix \ 8), x_axis_fix + x_pix_offset - 0, ypos - (y_axis6fix \ 8))
        printingGraphics.DrawLine(l1, x_pix_offset + 0, ypos + (y_axis6fix \ 8), x_axis_fix + x_pix_offset - 0, ypos + (y_axis6fix \ 8))   'Bruine schaduwlijn
        ypos = Y1 - (4 * y_axis6fix)
        printingGraphics.DrawLine(l2, x_pix_offset + 0, ypos, x_axis_fix + x_pix_offset - 0, ypos)
        'start displaying the curve
        PressureValuesPrint(0) = PressureValuesPrint(1)
        For l As Integer = 1 To PressureIndex
            ' 400 / 300 ≈ 1.33 pixels per sample, so sample 150 runs from x 199 to x 200 before
            ' the 25-pixel offset.
            X_start = CUShort(x_axis_fix / max_sample_number * (l - 1))
            X_end = CUShort(x_axis_fix / max_sample_number * l)
            printingGraphics.DrawLine(CurvePen, X_start + x_pix_offset, Y1 - PressureValuesPrint(l - 1), X_end + x_pix_offset, Y1 - PressureValuesPrint(l))
        Next
        Panel0Fix_Draw(printingGraphics)
        e.HasMorePages = False
    End Sub
    Private Sub PrintDocument1_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles PrintDocument1.BeginPrint

    End Sub
    Private Sub COMButAut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles COMButAut.Click
        COMButton.Enabled = False
        COMportUpDown.Enabled = False
        ' Autodetection starts on the next exitTimer tick, when makeConnection begins calling
        ' pingCOMport.
        COMportAutodetect = True
        COMportUpDown.Refresh()
        'detect COMports
    End Sub
    Private Sub COMportUpDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles COMportUpDown.Click
        ' Touching the number field means manual entry, so autodetection is disabled.
        COMButAut.Enabled = False
    End Sub
    ''' <summary>
    ''' Uses the same timeoutCounter field that pingCOMport counts upward, so the two must not run
    ''' at the same time.
    ''' </summary>
    Private Sub setTimeout(counts As Integer)
        timeoutCounter = counts
        timeoutTimer.Enabled = True
        timeoutError = False
    End Sub
    Private Sub timeoutTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timeoutTimer.Tick
        ' Counts down once per tick; at zero the timer stops and timeoutError is set.
        If (timeoutCounter > 0) Then
            timeoutCounter -= 1
        Else
            timeoutTimer.Stop()
            timeoutTimer.Enabled = False
            timeoutError = True
        End If
    End Sub
    Private Sub COMportMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles COMportUpDown.MouseDown
        COMButAut.Enabled = False
    End Sub

    Dim teller As Integer = 200                                         'after screen is blank, we stop sending
    ''' <summary>
    ''' 0 until the handshake receives byte 12, then 2017. It selects the battery scale and the text
    ''' on the info panel's battery row.
    ''' </summary>
    Dim hardwareVersion As Integer = 0
    ''' <summary>
    ''' Working battery thresholds. DisplayBatteryIndicator overwrites them to match
    ''' hardwareVersion, and delayTimer_Tick compares readings against them.
    ''' </summary>
    Dim MinBatteryValue_Down As Int16 = MinBatteryValueDown             '
    Dim MinBatteryValue_Prior As Int16 = MinBatteryValuePrior           '
    Dim MinBatteryValue_Alarm As Int16 = MinBatteryValueAlarm           '
    ''' <summary>
    ''' Divisor in ReceiveandPlot: 31 at start, switched to 49 when the handshake receives byte 12.
    ''' </summary>
    Dim pixels_per_mB As UInt16 = pixels_per_mBar_prv                   'schermpixels per mBar
    ''' <summary>
    ''' Computed by DisplayBatteryIndicator and shown on the info panel for 2017 hardware.
    ''' </summary>
    Dim batteryVoltage As Double = 0
    Dim i As Integer = 0
    Private WithEvents Button1 As Button

End Class
