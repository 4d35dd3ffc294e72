<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NmeaGPS
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblSats = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.lnkSim = New System.Windows.Forms.LinkLabel
        Me.Label2 = New System.Windows.Forms.Label
        Me.lblLatLng = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblEN = New System.Windows.Forms.Label
        Me.lblFix = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.lblSpeedBrg = New System.Windows.Forms.Label
        Me.myTabContainer = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.lblNMEA = New System.Windows.Forms.Label
        Me.lblAcc = New System.Windows.Forms.Label
        Me.lnkPrecision = New System.Windows.Forms.LinkLabel
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.lblQuality = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.lblTime = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.TabPageLaser = New System.Windows.Forms.TabPage
        Me.lblNMEALaser = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.lblSD = New System.Windows.Forms.Label
        Me.lblHaVa = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.lnkSave = New System.Windows.Forms.LinkLabel
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.cboCoordSys = New System.Windows.Forms.ComboBox
        Me.cboBaud = New System.Windows.Forms.ComboBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.cboPort = New System.Windows.Forms.ComboBox
        Me.lnkCoordSys = New System.Windows.Forms.LinkLabel
        Me.PanelInit = New System.Windows.Forms.Panel
        Me.picGPS = New System.Windows.Forms.PictureBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.TimerRaise = New System.Windows.Forms.Timer
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.TimerSim = New System.Windows.Forms.Timer
        Me.timerPrecision = New System.Windows.Forms.Timer
        Me.TimerNMEASend = New System.Windows.Forms.Timer
        Me.panelPCNav = New System.Windows.Forms.Panel
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.myTabContainer.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPageLaser.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.PanelInit.SuspendLayout()
        Me.panelPCNav.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblSats
        '
        Me.lblSats.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.lblSats.ForeColor = System.Drawing.Color.White
        Me.lblSats.Location = New System.Drawing.Point(74, -1)
        Me.lblSats.Name = "lblSats"
        Me.lblSats.Size = New System.Drawing.Size(23, 19)
        Me.lblSats.Text = "--"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(3, -1)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(27, 19)
        Me.Label1.Text = "Sats"
        '
        'lnkSim
        '
        Me.lnkSim.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Underline)
        Me.lnkSim.ForeColor = System.Drawing.Color.White
        Me.lnkSim.Location = New System.Drawing.Point(55, 36)
        Me.lnkSim.Name = "lnkSim"
        Me.lnkSim.Size = New System.Drawing.Size(74, 16)
        Me.lnkSim.TabIndex = 4
        Me.lnkSim.Text = "Turn On"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(3, -1)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(57, 19)
        Me.Label2.Text = "Lat:Lng"
        '
        'lblLatLng
        '
        Me.lblLatLng.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.lblLatLng.ForeColor = System.Drawing.Color.White
        Me.lblLatLng.Location = New System.Drawing.Point(74, -1)
        Me.lblLatLng.Name = "lblLatLng"
        Me.lblLatLng.Size = New System.Drawing.Size(159, 19)
        Me.lblLatLng.Text = "--"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(3, 18)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 19)
        Me.Label3.Text = "E:N"
        '
        'lblEN
        '
        Me.lblEN.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.lblEN.ForeColor = System.Drawing.Color.White
        Me.lblEN.Location = New System.Drawing.Point(74, 18)
        Me.lblEN.Name = "lblEN"
        Me.lblEN.Size = New System.Drawing.Size(120, 19)
        Me.lblEN.Text = "--"
        '
        'lblFix
        '
        Me.lblFix.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.lblFix.ForeColor = System.Drawing.Color.White
        Me.lblFix.Location = New System.Drawing.Point(113, -1)
        Me.lblFix.Name = "lblFix"
        Me.lblFix.Size = New System.Drawing.Size(50, 19)
        Me.lblFix.Text = "No Fix"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Location = New System.Drawing.Point(3, 35)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(69, 19)
        Me.Label5.Text = "Speed:Brg"
        '
        'lblSpeedBrg
        '
        Me.lblSpeedBrg.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.lblSpeedBrg.ForeColor = System.Drawing.Color.White
        Me.lblSpeedBrg.Location = New System.Drawing.Point(74, 35)
        Me.lblSpeedBrg.Name = "lblSpeedBrg"
        Me.lblSpeedBrg.Size = New System.Drawing.Size(120, 19)
        Me.lblSpeedBrg.Text = "--"
        '
        'myTabContainer
        '
        Me.myTabContainer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.myTabContainer.Controls.Add(Me.TabPage1)
        Me.myTabContainer.Controls.Add(Me.TabPage2)
        Me.myTabContainer.Controls.Add(Me.TabPageLaser)
        Me.myTabContainer.Controls.Add(Me.TabPage3)
        Me.myTabContainer.Dock = System.Windows.Forms.DockStyle.None
        Me.myTabContainer.Location = New System.Drawing.Point(0, 0)
        Me.myTabContainer.Name = "myTabContainer"
        Me.myTabContainer.SelectedIndex = 0
        Me.myTabContainer.Size = New System.Drawing.Size(240, 106)
        Me.myTabContainer.TabIndex = 9
        Me.myTabContainer.Visible = False
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.Blue
        Me.TabPage1.Controls.Add(Me.lblNMEA)
        Me.TabPage1.Controls.Add(Me.lblAcc)
        Me.TabPage1.Controls.Add(Me.lblFix)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.lblEN)
        Me.TabPage1.Controls.Add(Me.lblSpeedBrg)
        Me.TabPage1.Controls.Add(Me.lblSats)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.lnkPrecision)
        Me.TabPage1.Location = New System.Drawing.Point(0, 0)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(240, 83)
        Me.TabPage1.Text = "Coords"
        '
        'lblNMEA
        '
        Me.lblNMEA.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lblNMEA.ForeColor = System.Drawing.Color.White
        Me.lblNMEA.Location = New System.Drawing.Point(3, 51)
        Me.lblNMEA.Name = "lblNMEA"
        Me.lblNMEA.Size = New System.Drawing.Size(744, 15)
        Me.lblNMEA.Text = "<nmea>"
        '
        'lblAcc
        '
        Me.lblAcc.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.lblAcc.ForeColor = System.Drawing.Color.White
        Me.lblAcc.Location = New System.Drawing.Point(180, -1)
        Me.lblAcc.Name = "lblAcc"
        Me.lblAcc.Size = New System.Drawing.Size(50, 19)
        Me.lblAcc.Text = "9.9m"
        '
        'lnkPrecision
        '
        Me.lnkPrecision.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkPrecision.ForeColor = System.Drawing.Color.White
        Me.lnkPrecision.Location = New System.Drawing.Point(144, 0)
        Me.lnkPrecision.Name = "lnkPrecision"
        Me.lnkPrecision.Size = New System.Drawing.Size(93, 16)
        Me.lnkPrecision.TabIndex = 11
        Me.lnkPrecision.Text = "Precision Driver"
        Me.lnkPrecision.Visible = False
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.Blue
        Me.TabPage2.Controls.Add(Me.lblQuality)
        Me.TabPage2.Controls.Add(Me.Label9)
        Me.TabPage2.Controls.Add(Me.lblTime)
        Me.TabPage2.Controls.Add(Me.Label7)
        Me.TabPage2.Controls.Add(Me.lblLatLng)
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Location = New System.Drawing.Point(0, 0)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(232, 80)
        Me.TabPage2.Text = "LatLng"
        '
        'lblQuality
        '
        Me.lblQuality.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.lblQuality.ForeColor = System.Drawing.Color.White
        Me.lblQuality.Location = New System.Drawing.Point(74, 35)
        Me.lblQuality.Name = "lblQuality"
        Me.lblQuality.Size = New System.Drawing.Size(120, 19)
        Me.lblQuality.Text = "--"
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Label9.ForeColor = System.Drawing.Color.White
        Me.Label9.Location = New System.Drawing.Point(3, 35)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(57, 19)
        Me.Label9.Text = "Quality"
        '
        'lblTime
        '
        Me.lblTime.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.lblTime.ForeColor = System.Drawing.Color.White
        Me.lblTime.Location = New System.Drawing.Point(74, 17)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(163, 19)
        Me.lblTime.Text = "--"
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Label7.ForeColor = System.Drawing.Color.White
        Me.Label7.Location = New System.Drawing.Point(3, 17)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(66, 19)
        Me.Label7.Text = "GPS Time"
        '
        'TabPageLaser
        '
        Me.TabPageLaser.BackColor = System.Drawing.Color.Blue
        Me.TabPageLaser.Controls.Add(Me.lblNMEALaser)
        Me.TabPageLaser.Controls.Add(Me.Label18)
        Me.TabPageLaser.Controls.Add(Me.lblSD)
        Me.TabPageLaser.Controls.Add(Me.lblHaVa)
        Me.TabPageLaser.Controls.Add(Me.Label21)
        Me.TabPageLaser.Location = New System.Drawing.Point(0, 0)
        Me.TabPageLaser.Name = "TabPageLaser"
        Me.TabPageLaser.Size = New System.Drawing.Size(232, 80)
        Me.TabPageLaser.Text = "Laser"
        '
        'lblNMEALaser
        '
        Me.lblNMEALaser.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lblNMEALaser.ForeColor = System.Drawing.Color.White
        Me.lblNMEALaser.Location = New System.Drawing.Point(3, 35)
        Me.lblNMEALaser.Name = "lblNMEALaser"
        Me.lblNMEALaser.Size = New System.Drawing.Size(744, 15)
        Me.lblNMEALaser.Text = "<nmea>"
        '
        'Label18
        '
        Me.Label18.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Label18.ForeColor = System.Drawing.Color.White
        Me.Label18.Location = New System.Drawing.Point(3, 18)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(53, 19)
        Me.Label18.Text = "SD"
        '
        'lblSD
        '
        Me.lblSD.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.lblSD.ForeColor = System.Drawing.Color.White
        Me.lblSD.Location = New System.Drawing.Point(74, 18)
        Me.lblSD.Name = "lblSD"
        Me.lblSD.Size = New System.Drawing.Size(134, 19)
        Me.lblSD.Text = "--"
        '
        'lblHaVa
        '
        Me.lblHaVa.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.lblHaVa.ForeColor = System.Drawing.Color.White
        Me.lblHaVa.Location = New System.Drawing.Point(74, -1)
        Me.lblHaVa.Name = "lblHaVa"
        Me.lblHaVa.Size = New System.Drawing.Size(148, 19)
        Me.lblHaVa.Text = "--"
        '
        'Label21
        '
        Me.Label21.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Label21.ForeColor = System.Drawing.Color.White
        Me.Label21.Location = New System.Drawing.Point(3, -1)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(53, 19)
        Me.Label21.Text = "Ha : Va"
        '
        'TabPage3
        '
        Me.TabPage3.BackColor = System.Drawing.Color.Black
        Me.TabPage3.Controls.Add(Me.lnkSave)
        Me.TabPage3.Controls.Add(Me.Label20)
        Me.TabPage3.Controls.Add(Me.Label19)
        Me.TabPage3.Controls.Add(Me.cboCoordSys)
        Me.TabPage3.Controls.Add(Me.cboBaud)
        Me.TabPage3.Controls.Add(Me.Label17)
        Me.TabPage3.Controls.Add(Me.cboPort)
        Me.TabPage3.Controls.Add(Me.lnkCoordSys)
        Me.TabPage3.Controls.Add(Me.lnkSim)
        Me.TabPage3.Location = New System.Drawing.Point(0, 0)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(232, 80)
        Me.TabPage3.Text = "Settings"
        '
        'lnkSave
        '
        Me.lnkSave.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Underline)
        Me.lnkSave.ForeColor = System.Drawing.Color.White
        Me.lnkSave.Location = New System.Drawing.Point(193, 36)
        Me.lnkSave.Name = "lnkSave"
        Me.lnkSave.Size = New System.Drawing.Size(43, 16)
        Me.lnkSave.TabIndex = 14
        Me.lnkSave.Text = "Save"
        '
        'Label20
        '
        Me.Label20.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Label20.ForeColor = System.Drawing.Color.White
        Me.Label20.Location = New System.Drawing.Point(3, 37)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(48, 17)
        Me.Label20.Text = "Sim"
        '
        'Label19
        '
        Me.Label19.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Label19.ForeColor = System.Drawing.Color.White
        Me.Label19.Location = New System.Drawing.Point(3, 19)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(48, 17)
        Me.Label19.Text = "Coords"
        '
        'cboCoordSys
        '
        Me.cboCoordSys.Items.Add("integer OSTN02")
        Me.cboCoordSys.Items.Add("Ireland 1975")
        Me.cboCoordSys.Items.Add("ITM")
        Me.cboCoordSys.Items.Add("WGS84")
        Me.cboCoordSys.Items.Add("<Other>")
        Me.cboCoordSys.Location = New System.Drawing.Point(55, 19)
        Me.cboCoordSys.Name = "cboCoordSys"
        Me.cboCoordSys.Size = New System.Drawing.Size(135, 22)
        Me.cboCoordSys.TabIndex = 9
        '
        'cboBaud
        '
        Me.cboBaud.Items.Add("4800")
        Me.cboBaud.Items.Add("9600")
        Me.cboBaud.Items.Add("38400")
        Me.cboBaud.Location = New System.Drawing.Point(124, -1)
        Me.cboBaud.Name = "cboBaud"
        Me.cboBaud.Size = New System.Drawing.Size(66, 22)
        Me.cboBaud.TabIndex = 8
        '
        'Label17
        '
        Me.Label17.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Label17.ForeColor = System.Drawing.Color.White
        Me.Label17.Location = New System.Drawing.Point(3, -1)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(48, 17)
        Me.Label17.Text = "GPS"
        '
        'cboPort
        '
        Me.cboPort.Items.Add("COM1")
        Me.cboPort.Items.Add("COM2")
        Me.cboPort.Items.Add("COM3")
        Me.cboPort.Items.Add("COM4")
        Me.cboPort.Items.Add("COM5")
        Me.cboPort.Items.Add("COM6")
        Me.cboPort.Items.Add("COM7")
        Me.cboPort.Items.Add("COM8")
        Me.cboPort.Items.Add("COM9")
        Me.cboPort.Location = New System.Drawing.Point(55, -1)
        Me.cboPort.Name = "cboPort"
        Me.cboPort.Size = New System.Drawing.Size(66, 22)
        Me.cboPort.TabIndex = 6
        '
        'lnkCoordSys
        '
        Me.lnkCoordSys.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Underline)
        Me.lnkCoordSys.ForeColor = System.Drawing.Color.White
        Me.lnkCoordSys.Location = New System.Drawing.Point(193, 20)
        Me.lnkCoordSys.Name = "lnkCoordSys"
        Me.lnkCoordSys.Size = New System.Drawing.Size(43, 16)
        Me.lnkCoordSys.TabIndex = 5
        Me.lnkCoordSys.Text = "More"
        '
        'PanelInit
        '
        Me.PanelInit.BackColor = System.Drawing.Color.Black
        Me.PanelInit.Controls.Add(Me.picGPS)
        Me.PanelInit.Controls.Add(Me.Label4)
        Me.PanelInit.Location = New System.Drawing.Point(0, 0)
        Me.PanelInit.Name = "PanelInit"
        Me.PanelInit.Size = New System.Drawing.Size(240, 136)
        '
        'picGPS
        '
        Me.picGPS.Location = New System.Drawing.Point(3, 3)
        Me.picGPS.Name = "picGPS"
        Me.picGPS.Size = New System.Drawing.Size(48, 48)
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular)
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label4.Location = New System.Drawing.Point(15, 21)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(207, 25)
        Me.Label4.Text = "Initialising GPS..."
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'TimerRaise
        '
        Me.TimerRaise.Interval = 500
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.Label6.ForeColor = System.Drawing.Color.White
        Me.Label6.Location = New System.Drawing.Point(3, 51)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(744, 15)
        Me.Label6.Text = "<nmea>"
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Label8.ForeColor = System.Drawing.Color.White
        Me.Label8.Location = New System.Drawing.Point(180, -1)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(50, 19)
        Me.Label8.Text = "9.9m"
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Label10.ForeColor = System.Drawing.Color.White
        Me.Label10.Location = New System.Drawing.Point(113, -1)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(50, 19)
        Me.Label10.Text = "No Fix"
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Label11.ForeColor = System.Drawing.Color.White
        Me.Label11.Location = New System.Drawing.Point(3, 18)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(53, 19)
        Me.Label11.Text = "E:N"
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Label12.ForeColor = System.Drawing.Color.White
        Me.Label12.Location = New System.Drawing.Point(3, 35)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(69, 19)
        Me.Label12.Text = "Speed:Brg"
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Label13.ForeColor = System.Drawing.Color.White
        Me.Label13.Location = New System.Drawing.Point(74, 18)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(120, 19)
        Me.Label13.Text = "--"
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Label14.ForeColor = System.Drawing.Color.White
        Me.Label14.Location = New System.Drawing.Point(74, 35)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(120, 19)
        Me.Label14.Text = "--"
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Label15.ForeColor = System.Drawing.Color.White
        Me.Label15.Location = New System.Drawing.Point(74, -1)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(23, 19)
        Me.Label15.Text = "--"
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.Label16.ForeColor = System.Drawing.Color.White
        Me.Label16.Location = New System.Drawing.Point(3, -1)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(27, 19)
        Me.Label16.Text = "Sats"
        '
        'TimerSim
        '
        Me.TimerSim.Interval = 1000
        '
        'timerPrecision
        '
        Me.timerPrecision.Interval = 901
        '
        'TimerNMEASend
        '
        Me.TimerNMEASend.Interval = 1000
        '
        'panelPCNav
        '
        Me.panelPCNav.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelPCNav.BackColor = System.Drawing.Color.Blue
        Me.panelPCNav.Controls.Add(Me.Button2)
        Me.panelPCNav.Controls.Add(Me.Button1)
        Me.panelPCNav.Location = New System.Drawing.Point(9, 142)
        Me.panelPCNav.Name = "panelPCNav"
        Me.panelPCNav.Size = New System.Drawing.Size(224, 50)
        Me.panelPCNav.Visible = False
        '
        'Button2
        '
        Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button2.BackColor = System.Drawing.Color.Blue
        Me.Button2.ForeColor = System.Drawing.Color.White
        Me.Button2.Location = New System.Drawing.Point(148, 8)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(70, 38)
        Me.Button2.TabIndex = 14
        Me.Button2.Text = ">"
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.Blue
        Me.Button1.ForeColor = System.Drawing.Color.White
        Me.Button1.Location = New System.Drawing.Point(7, 8)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(70, 38)
        Me.Button1.TabIndex = 13
        Me.Button1.Text = "<"
        '
        'NmeaGPS
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.panelPCNav)
        Me.Controls.Add(Me.myTabContainer)
        Me.Controls.Add(Me.PanelInit)
        Me.ForeColor = System.Drawing.Color.White
        Me.Name = "NmeaGPS"
        Me.Size = New System.Drawing.Size(240, 356)
        Me.myTabContainer.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPageLaser.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.PanelInit.ResumeLayout(False)
        Me.panelPCNav.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblSats As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lnkSim As System.Windows.Forms.LinkLabel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblLatLng As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblEN As System.Windows.Forms.Label
    Friend WithEvents lblFix As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblSpeedBrg As System.Windows.Forms.Label
    Friend WithEvents myTabContainer As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents lnkCoordSys As System.Windows.Forms.LinkLabel
    Friend WithEvents PanelInit As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblAcc As System.Windows.Forms.Label
    Friend WithEvents lblQuality As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents lblTime As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TimerRaise As System.Windows.Forms.Timer
    Friend WithEvents lblNMEA As System.Windows.Forms.Label
    Friend WithEvents TabPageLaser As System.Windows.Forms.TabPage
    Friend WithEvents lblNMEALaser As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents lblSD As System.Windows.Forms.Label
    Friend WithEvents lblHaVa As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents picGPS As System.Windows.Forms.PictureBox
    Friend WithEvents TimerSim As System.Windows.Forms.Timer
    Friend WithEvents cboPort As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents cboCoordSys As System.Windows.Forms.ComboBox
    Friend WithEvents cboBaud As System.Windows.Forms.ComboBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents lnkSave As System.Windows.Forms.LinkLabel
    Friend WithEvents timerPrecision As System.Windows.Forms.Timer
    Friend WithEvents lnkPrecision As System.Windows.Forms.LinkLabel
    Friend WithEvents TimerNMEASend As System.Windows.Forms.Timer
    Friend WithEvents panelPCNav As System.Windows.Forms.Panel
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button

End Class
