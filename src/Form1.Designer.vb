<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
            BarPen.Dispose()
            BargraphBar.Dispose()
            BatPen.Dispose()
            BatteryGraph.Dispose()
            CurvePen.Dispose()
            PressureCurve.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents StopButton As System.Windows.Forms.MenuItem

    Private components As System.ComponentModel.IContainer 'Required by the Windows Form Designer

    Private mainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents LedBoxRed As System.Windows.Forms.PictureBox
    Friend WithEvents LedBoxGreen As System.Windows.Forms.PictureBox
    Friend WithEvents LedBoxOrange As System.Windows.Forms.PictureBox
    Friend WithEvents LogoBox As System.Windows.Forms.PictureBox

    Private WithEvents delayTimer As System.Windows.Forms.Timer                 'used for retreiving data
    Protected WithEvents exitTimer As System.Windows.Forms.Timer                'after receive a ready status as a second would close the application
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem                'no longer in use
    Friend WithEvents Panel0 As System.Windows.Forms.Panel
    Friend WithEvents StatusBar As System.Windows.Forms.PictureBox              'progressbar in app
    Friend WithEvents CrossBox As System.Windows.Forms.PictureBox
    Private WithEvents BLTSerialPort As System.IO.Ports.SerialPort
    Friend WithEvents StartButton As System.Windows.Forms.MenuItem
    Private WithEvents statusTimer As System.Windows.Forms.Timer                'info progressbar on status screen shows if pressureunit is blocked
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Public WithEvents CurveArea As System.Windows.Forms.PictureBox              'pressure curve
    Friend WithEvents CertificateButton As System.Windows.Forms.MenuItem
    Friend WithEvents Panel2 As System.Windows.Forms.Panel                      'info panel
    Friend WithEvents BoxSample As System.Windows.Forms.PictureBox
    Friend WithEvents BoxPressure As System.Windows.Forms.PictureBox
    Friend WithEvents BoxTime As System.Windows.Forms.PictureBox
    Friend WithEvents BoxBattery As System.Windows.Forms.PictureBox
    Friend WithEvents BoxCycle As System.Windows.Forms.PictureBox
    Friend WithEvents BoxStatus As System.Windows.Forms.PictureBox              'status screen
    Friend WithEvents COMPanel As System.Windows.Forms.Panel                    'select com:port screen
    Friend WithEvents COMButton As System.Windows.Forms.Button                  'press button to verify selected com:port
    Friend WithEvents COMportUpDown As System.Windows.Forms.NumericUpDown       'enter manualy com:port for low range com value's without trailing 0
    Friend WithEvents OnTopButton As System.Windows.Forms.MenuItem
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents PrintButton As System.Windows.Forms.MenuItem
    Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument  'used for printing the measured data
    Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog          'open system printing dialog
    Friend WithEvents COMButAut As System.Windows.Forms.Button                  'switch to autmatic search for a connection of the pressure unit
    Friend WithEvents timeoutTimer As System.Windows.Forms.Timer                'function delay

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.mainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.StopButton = New System.Windows.Forms.MenuItem()
        Me.StartButton = New System.Windows.Forms.MenuItem()
        Me.CertificateButton = New System.Windows.Forms.MenuItem()
        Me.OnTopButton = New System.Windows.Forms.MenuItem()
        Me.PrintButton = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.BLTSerialPort = New System.IO.Ports.SerialPort(Me.components)
        Me.delayTimer = New System.Windows.Forms.Timer(Me.components)
        Me.exitTimer = New System.Windows.Forms.Timer(Me.components)
        Me.statusTimer = New System.Windows.Forms.Timer(Me.components)
        Me.Panel0 = New System.Windows.Forms.Panel()
        Me.COMPanel = New System.Windows.Forms.Panel()
        Me.COMButAut = New System.Windows.Forms.Button()
        Me.COMportUpDown = New System.Windows.Forms.NumericUpDown()
        Me.COMButton = New System.Windows.Forms.Button()
        Me.BoxCycle = New System.Windows.Forms.PictureBox()
        Me.BoxStatus = New System.Windows.Forms.PictureBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.BoxBattery = New System.Windows.Forms.PictureBox()
        Me.BoxTime = New System.Windows.Forms.PictureBox()
        Me.BoxPressure = New System.Windows.Forms.PictureBox()
        Me.BoxSample = New System.Windows.Forms.PictureBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CrossBox = New System.Windows.Forms.PictureBox()
        Me.StatusBar = New System.Windows.Forms.PictureBox()
        Me.CurveArea = New System.Windows.Forms.PictureBox()
        Me.LogoBox = New System.Windows.Forms.PictureBox()
        Me.LedBoxOrange = New System.Windows.Forms.PictureBox()
        Me.LedBoxGreen = New System.Windows.Forms.PictureBox()
        Me.LedBoxRed = New System.Windows.Forms.PictureBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument()
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog()
        Me.timeoutTimer = New System.Windows.Forms.Timer(Me.components)
        Me.Panel0.SuspendLayout()
        Me.COMPanel.SuspendLayout()
        CType(Me.COMportUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BoxCycle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BoxStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        CType(Me.BoxBattery, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BoxTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BoxPressure, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BoxSample, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.CrossBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CurveArea, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LogoBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LedBoxOrange, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LedBoxGreen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LedBoxRed, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.StopButton, Me.StartButton, Me.CertificateButton, Me.OnTopButton, Me.PrintButton})
        '
        'StopButton
        '
        Me.StopButton.Index = 0
        resources.ApplyResources(Me.StopButton, "StopButton")
        '
        'StartButton
        '
        resources.ApplyResources(Me.StartButton, "StartButton")
        Me.StartButton.Index = 1
        '
        'CertificateButton
        '
        resources.ApplyResources(Me.CertificateButton, "CertificateButton")
        Me.CertificateButton.Index = 2
        '
        'OnTopButton
        '
        resources.ApplyResources(Me.OnTopButton, "OnTopButton")
        Me.OnTopButton.Index = 3
        '
        'PrintButton
        '
        resources.ApplyResources(Me.PrintButton, "PrintButton")
        Me.PrintButton.Index = 4
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = -1
        resources.ApplyResources(Me.MenuItem1, "MenuItem1")
        '
        'BLTSerialPort
        '
        Me.BLTSerialPort.BaudRate = 115200
        Me.BLTSerialPort.PortName = "COM0"
        Me.BLTSerialPort.ReadBufferSize = 1024
        Me.BLTSerialPort.ReadTimeout = 500
        Me.BLTSerialPort.WriteBufferSize = 200
        Me.BLTSerialPort.WriteTimeout = 100
        '
        'delayTimer
        '
        Me.delayTimer.Interval = 50
        '
        'exitTimer
        '
        Me.exitTimer.Interval = 1000
        '
        'Panel0
        '
        resources.ApplyResources(Me.Panel0, "Panel0")
        Me.Panel0.BackColor = System.Drawing.Color.White
        Me.Panel0.Controls.Add(Me.COMPanel)
        Me.Panel0.Controls.Add(Me.BoxCycle)
        Me.Panel0.Controls.Add(Me.BoxStatus)
        Me.Panel0.Controls.Add(Me.Panel2)
        Me.Panel0.Controls.Add(Me.Panel1)
        Me.Panel0.Controls.Add(Me.StatusBar)
        Me.Panel0.Controls.Add(Me.CurveArea)
        Me.Panel0.Controls.Add(Me.LogoBox)
        Me.Panel0.Controls.Add(Me.LedBoxOrange)
        Me.Panel0.Controls.Add(Me.LedBoxGreen)
        Me.Panel0.Controls.Add(Me.LedBoxRed)
        Me.Panel0.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.Panel0.Name = "Panel0"
        '
        'COMPanel
        '
        Me.COMPanel.BackColor = System.Drawing.Color.Gainsboro
        Me.COMPanel.Controls.Add(Me.COMButAut)
        Me.COMPanel.Controls.Add(Me.COMportUpDown)
        Me.COMPanel.Controls.Add(Me.COMButton)
        resources.ApplyResources(Me.COMPanel, "COMPanel")
        Me.COMPanel.Name = "COMPanel"
        '
        'COMButAut
        '
        resources.ApplyResources(Me.COMButAut, "COMButAut")
        Me.COMButAut.Name = "COMButAut"
        Me.COMButAut.UseVisualStyleBackColor = True
        '
        'COMportUpDown
        '
        Me.COMportUpDown.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.COMportUpDown, "COMportUpDown")
        Me.COMportUpDown.ForeColor = System.Drawing.SystemColors.ControlText
        Me.COMportUpDown.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.COMportUpDown.Name = "COMportUpDown"
        '
        'COMButton
        '
        resources.ApplyResources(Me.COMButton, "COMButton")
        Me.COMButton.Name = "COMButton"
        Me.COMButton.UseVisualStyleBackColor = True
        '
        'BoxCycle
        '
        resources.ApplyResources(Me.BoxCycle, "BoxCycle")
        Me.BoxCycle.Name = "BoxCycle"
        Me.BoxCycle.TabStop = False
        '
        'BoxStatus
        '
        resources.ApplyResources(Me.BoxStatus, "BoxStatus")
        Me.BoxStatus.Name = "BoxStatus"
        Me.BoxStatus.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.BoxBattery)
        Me.Panel2.Controls.Add(Me.BoxTime)
        Me.Panel2.Controls.Add(Me.BoxPressure)
        Me.Panel2.Controls.Add(Me.BoxSample)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'BoxBattery
        '
        resources.ApplyResources(Me.BoxBattery, "BoxBattery")
        Me.BoxBattery.Name = "BoxBattery"
        Me.BoxBattery.TabStop = False
        '
        'BoxTime
        '
        resources.ApplyResources(Me.BoxTime, "BoxTime")
        Me.BoxTime.Name = "BoxTime"
        Me.BoxTime.TabStop = False
        '
        'BoxPressure
        '
        resources.ApplyResources(Me.BoxPressure, "BoxPressure")
        Me.BoxPressure.Name = "BoxPressure"
        Me.BoxPressure.TabStop = False
        '
        'BoxSample
        '
        resources.ApplyResources(Me.BoxSample, "BoxSample")
        Me.BoxSample.Name = "BoxSample"
        Me.BoxSample.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.SteelBlue
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Controls.Add(Me.CrossBox)
        Me.Panel1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Panel1.Name = "Panel1"
        '
        'CrossBox
        '
        Me.CrossBox.BackColor = System.Drawing.Color.SteelBlue
        Me.CrossBox.Image = My.Resources.Resources.emyller_close_button_20_16
        resources.ApplyResources(Me.CrossBox, "CrossBox")
        Me.CrossBox.Name = "CrossBox"
        Me.CrossBox.TabStop = False
        '
        'StatusBar
        '
        resources.ApplyResources(Me.StatusBar, "StatusBar")
        Me.StatusBar.Name = "StatusBar"
        Me.StatusBar.TabStop = False
        '
        'CurveArea
        '
        Me.CurveArea.BackColor = System.Drawing.Color.WhiteSmoke
        Me.CurveArea.Cursor = System.Windows.Forms.Cursors.Cross
        resources.ApplyResources(Me.CurveArea, "CurveArea")
        Me.CurveArea.Name = "CurveArea"
        Me.CurveArea.TabStop = False
        Me.CurveArea.Tag = "curvelocation"
        '
        'LogoBox
        '
        Me.LogoBox.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.LogoBox, "LogoBox")
        Me.LogoBox.Image = My.Resources.Resources.Square150Logo_scale_100
        Me.LogoBox.Name = "LogoBox"
        Me.LogoBox.TabStop = False
        '
        'LedBoxOrange
        '
        resources.ApplyResources(Me.LedBoxOrange, "LedBoxOrange")
        Me.LedBoxOrange.Name = "LedBoxOrange"
        Me.LedBoxOrange.TabStop = False
        '
        'LedBoxGreen
        '
        resources.ApplyResources(Me.LedBoxGreen, "LedBoxGreen")
        Me.LedBoxGreen.Name = "LedBoxGreen"
        Me.LedBoxGreen.TabStop = False
        '
        'LedBoxRed
        '
        resources.ApplyResources(Me.LedBoxRed, "LedBoxRed")
        Me.LedBoxRed.Name = "LedBoxRed"
        Me.LedBoxRed.TabStop = False
        '
        'TextBox1
        '
        Me.TextBox1.AcceptsReturn = True
        resources.ApplyResources(Me.TextBox1, "TextBox1")
        Me.TextBox1.HideSelection = False
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ShortcutsEnabled = False
        Me.TextBox1.UseSystemPasswordChar = True
        Me.TextBox1.UseWaitCursor = True
        '
        'PrintDocument1
        '
        '
        'PrintDialog1
        '
        Me.PrintDialog1.Document = Me.PrintDocument1
        Me.PrintDialog1.UseEXDialog = True
        '
        'timeoutTimer
        '
        Me.timeoutTimer.Interval = 10
        '
        'Form1
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoValidate = System.Windows.Forms.AutoValidate.Disable
        Me.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Panel0)
        Me.Cursor = System.Windows.Forms.Cursors.Cross
        Me.ForeColor = System.Drawing.Color.Black
        Me.KeyPreview = True
        Me.Menu = Me.mainMenu1
        Me.Name = "Form1"
        Me.Tag = "JVD"
        Me.Panel0.ResumeLayout(False)
        Me.COMPanel.ResumeLayout(False)
        CType(Me.COMportUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BoxCycle, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BoxStatus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        CType(Me.BoxBattery, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BoxTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BoxPressure, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BoxSample, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        CType(Me.CrossBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurveArea, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LogoBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LedBoxOrange, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LedBoxGreen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LedBoxRed, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
