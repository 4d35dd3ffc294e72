' Turns the byte streams from a GNSS receiver and from laser or misc serial devices into position,
' accuracy and laser-shot events. The DataReceived handlers cut the stream into CR-terminated
' lines and keep only the newest line of each sentence type in string fields. TimerRaise_Tick then
' drains those fields in a fixed order, parses them into the shared NMEAposition, refreshes the
' labels and raises events, and raises a no-position event after a run of silent ticks. In the
' precision driver path, polled $TPGPS or $TPTS text from a file or the clipboard replaces the
' serial GPS. Callers read the latest fix through the pelritoRequest methods, which convert it
' with whichever coordinate transformer was loaded and can fall back to remembered values.
Imports System
Imports pelritoUtils
Imports pelritoMaths
Imports System.IO
Imports PFTCoordinateTransformer
Imports System.Runtime.InteropServices

''' <summary>
''' User control that reads NMEA GPS and laser sentences from up to three serial ports, or from a
''' precision driver, and raises position and laser events. Expected call order: New, optionally
''' SetAlternativeConfigFile, pelritoLoadConfig, pelritoLoadCoordTransformer, SetDriver, then
''' pelritoStartTracking and/or StartLaser. pelritoLoadCoordTransformer uses the coordinate system
''' that pelritoLoadConfig restored. StartTracking branches on the driver chosen by SetDriver. The
''' serial handlers only buffer the latest sentence of each type; TimerRaise_Tick parses them.
''' </summary>
Public Class NmeaGPS


    ''' <summary>
    ''' Latest GNSS fix, shared by every producer (GGA, GST and RMC parsing, the simulator and the
    ''' precision poll) and every reader (labels, the request methods, LatLngToEN). Latitude and
    ''' Longitude are signed decimal degrees, accuracy is in metres, and iFix uses the 0 to 4 scale
    ''' that ProcessNMEAGGA maps into and FixTypeDesc names.
    ''' </summary>
    Private Class NMEAposition
        Public bValid As Boolean
        Public Latitude As Double
        Public Longitude As Double
        Public NumberOfSatellites As Integer
        Public hdop As Double
        Public Altitude As Double
        Public speed As Double
        Public bearing As Double
        Public accuracy As Double
        Public timestamp As DateTime
        Public iFix As Integer
    End Class

    ''' <summary>
    ''' Latest total station position from the precision driver.
    ''' </summary>
    Private Class TSposition
        Public bValid As Boolean
        Public X As Double
        Public Y As Double
        Public Z As Double
        Public ha As Double
        Public va As Double
        Public sd As Double
    End Class

    ''' <summary>
    ''' Raised per parsed fix, and with accuracy 999 when no position is available (no-fix GGA,
    ''' no-fix precision data, a negative total station X, or the silence timeout). A total station
    ''' position arrives as fix type 101 with accuracy 0.005.
    ''' </summary>
    Public Event eNewPosition(ByVal iFixType As Integer, ByVal iSats As Integer, ByVal dAcc As Double)
    ''' <summary>
    ''' Carries horizontal angle, vertical angle and slope distance. The vertical angle has already
    ''' been turned into 90 minus the device's field, as done in each laser parser.
    ''' </summary>
    Public Event eNewLaser(ByVal dHa As Double, ByVal dVA As Double, ByVal dSD As Double)

    ''' <summary>
    ''' Passes raw sentence text that is not parsed into angles: "ML" PLTIT lines, non-HVV PHGF
    ''' lines and other laser-port lines. It also carries "$ERR,OPENING" when the GPS port cannot be
    ''' opened.
    ''' </summary>
    Public Event eNMEAonLaser(ByVal sNMEA As String)

    Public bLaserON As Boolean = False
    Dim _bPrecisionSDK As Boolean
    Dim _bLocationAPI As Boolean = False
    Dim _sPrecisionComsFile As String
    ''' <summary>
    ''' When True, byte 254 on the GPS port starts a "$PACKED," sentence and LF ends a line instead
    ''' of CR.
    ''' </summary>
    Private _bPACKED As Boolean = False
    ''' <summary>
    ''' With either this flag or _bPACKED set, CreateOpenCF sets the parse timer to 100 ms after a
    ''' successful open.
    ''' </summary>
    Private _bRAPIDUPDATE As Boolean = True
    ''' <summary>
    ''' Running file-name counter for packed messages. CreateOpenCF seeds it from the current tick
    ''' count, so each session's names start from a fresh large number.
    ''' </summary>
    Dim _iMsg As Long

    ''' <summary>
    ''' Set from the ALWAYSRETURNGPS config setting. It lets the request methods return a remembered
    ''' or configured position when there is no live fix.
    ''' </summary>
    Private _bAlwaysGiveXYZ As Boolean = False
    ''' <summary>
    ''' pelritoRequestLastENZ treats an X of 0 or less as "not yet set".
    ''' </summary>
    Private _ptLastXYZ As dPT3d = New dPT3d(0, 0, 0)
    ''' <summary>
    ''' X holds longitude and Y latitude. pelritoRequestLastLatLng treats a Y of 0 or less as "not
    ''' yet set".
    ''' </summary>
    Private _ptLastLLL As dPT3d = New dPT3d(0, 0, 0)
    Private _bAlwaysReturn As Boolean = True

    Dim _sSimpleASCIIForm As String = ""
    Dim _bCaliperFormPresent As Boolean = False
    ''' <summary>
    ''' ProcessZDA clears this on the first ZDA carrying time and day, so the device clock is
    ''' checked at most once per control instance.
    ''' </summary>
    Dim _bCheckDevTime As Boolean = True

    ''' <summary>
    ''' Grid offset added by LatLngToEN when _bApplyRTXShift is on and the fix type is above 2. It
    ''' is read from the RTXSHIFT config setting as "x,y,z".
    ''' </summary>
    Dim _dptRTXShift As New dPT3d
    Dim _bApplyRTXShift As Boolean = False
    Dim _bUseClipBoard As Boolean = False
    Dim _bPauseTrackLog As Boolean = False

    Dim oCoordTransformer As CoordinateTransformer = Nothing
    Dim oPELRITOCoordTransformer As UKCoordSys = Nothing
    Dim _positionLatest As New NMEAposition
    Dim _positionLatestTS As New TSposition
    ''' <summary>
    ''' Appears unused here; the timeout counting is done by the Static iCountSec in
    ''' TimerRaise_Tick.
    ''' </summary>
    Dim iTimeOutCount As Integer = 0
    Private WithEvents PortGPS As OpenNETCF.IO.Serial.Port = Nothing
    Private WithEvents PortLaser As OpenNETCF.IO.Serial.Port = Nothing
    Private WithEvents PortMisc As OpenNETCF.IO.Serial.Port = Nothing
    Dim gbLog As Boolean = False
    Dim _bLogQA As Boolean = False
    Dim _sPORT As String = ""

    Dim _iBaud As Integer

    Dim _sPORTLaser As String
    Dim _sPORTMisc As String
    Dim _iBaudLaser As Integer
    Dim _sCoordSys As String
    ''' <summary>
    ''' Holds the bytes received after the last line end on the GPS port, so a sentence split across
    ''' two DataReceived calls is joined before it is classified.
    ''' </summary>
    Dim gsBuffer As String = ""
    ''' <summary>
    ''' Each gs...Sentence field holds only the newest complete line of its type. A newer line
    ''' arriving before the next tick replaces the older one, and the tick clears the field once it
    ''' is handled.
    ''' </summary>
    Dim gsGGASentence As String = ""
    Dim gsGSTSentence As String = ""
    Dim gsRMCSentence As String = ""
    Dim gsZDASentence As String = ""
    Dim gsOTHERSentence As String = ""
    Dim gsPACKEDSentence As String = ""

    ''' <summary>
    ''' Partial-line buffer shared by both the laser port and the misc port, because both handlers
    ''' go through Generic_DataReceived.
    ''' </summary>
    Dim gsLaserBuffer As String = ""
    Dim gsPLTITSentence As String = ""
    Dim gsPTNLASentence As String = ""
    Dim gsPHGFSentence As String = ""
    Dim gsOTHERLaserSentence As String = ""
    ''' <summary>
    ''' Becomes True on the first GST sentence. From then on ProcessNMEAGGA keeps the GST-derived
    ''' accuracy instead of its fixed per-fix-type estimates.
    ''' </summary>
    Dim _ExplicitAccuracies As Boolean = False
    ''' <summary>
    ''' Cleared by the first laser sentence of any kind. Nothing here sets it back, so after that
    ''' point GPS timeouts stay silent.
    ''' </summary>
    Dim _bTimeOutBeeps As Boolean = True

    ''' <summary>
    ''' Debug logging that only runs when StartTracking or StartLaserTracking found the log file
    ''' already present. Log 1 is the GPS log and log 2 is the laser log. The writer is opened and
    ''' closed for each line, and any I/O error is ignored.
    ''' </summary>
    Private Sub AppendLog(ByVal iLogFile As Integer, ByVal s As String)
        If gbLog = False Then Exit Sub
        Try
            Dim oWriter As StreamWriter
            Dim sLogFile As String
            sLogFile = pelritoUtils.GetTempFolder & "\nmea.txt"
            ' Any iLogFile other than 2 writes to the GPS log.
            If iLogFile = 2 Then
                sLogFile = pelritoUtils.GetTempFolder & "\nmeaLaser.txt"
            End If

            ' "***" marks a new session. The file is deleted and then rewritten with the marker,
            ' so it still exists and logging stays enabled on the next start.
            If s = "***" Then
                If File.Exists(sLogFile) Then File.Delete(sLogFile)
            End If
            oWriter = New StreamWriter(sLogFile, True)
            oWriter.WriteLine(s)
            oWriter.Close()
            oWriter = Nothing
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Wrapper over LatLngToEN that returns the components through ByRef arguments. It returns True
    ''' whether or not a transformer is loaded.
    ''' </summary>
    Public Function LatLngToEN2(ByVal dLat As Double, ByVal dLng As Double, ByVal dAlt As Double, ByRef dE As Double, ByRef dN As Double, ByRef dZ As Double) As Boolean
        Dim pt As dPT3d = LatLngToEN(dLat, dLng, dAlt)
        dE = pt.X
        dN = pt.Y
        dZ = pt.Z
        Return True
    End Function

    ''' <summary>
    ''' Converts WGS84 latitude, longitude and height to grid coordinates. The external transformer
    ''' wins whenever one exists, even one created by lnkCoordSys_Click; otherwise the built-in
    ''' system is used. If neither is loaded, pt is returned just as the dPT3d constructor left it.
    ''' </summary>
    Public Function LatLngToEN(ByVal dLat As Double, ByVal dLng As Double, ByVal dAlt As Double) As dPT3d
        Dim pt As New dPT3d
        If Not oCoordTransformer Is Nothing Then
            oCoordTransformer.TransformFromWGS84(dLat, dLng, dAlt, pt.X, pt.Y, pt.Z)
        Else
            If Not oPELRITOCoordTransformer Is Nothing Then
                oPELRITOCoordTransformer.LatLngAltToENZ(dLat, dLng, dAlt, pt.X, pt.Y, pt.Z)
            End If

        End If

        ' The shift depends on the fix type of the latest GNSS position, not on the arguments.
        ' Only fix types 3 and 4 (RTK float and fixed in ProcessNMEAGGA's mapping) or a larger
        ' precision-driver value get it.
        If _bApplyRTXShift = True And _positionLatest.iFix > 2 Then
            pt.X += _dptRTXShift.X
            pt.Y += _dptRTXShift.Y
            pt.Z += _dptRTXShift.Z
        End If

        ' Enabled when GPSQA.txt existed at StartTracking. One line is appended per conversion, so
        ' UI refreshes, track logging and position requests each add a row.
        If _bLogQA = True Then
            Dim s As String
            s = pelritoUtils.StandardDate(Date.Now, True) & "," & pt.asXYZ & "," & _positionLatest.iFix & "," & _positionLatest.accuracy.ToString("0.000") & "," & _positionLatest.hdop
            pelritoUtils.AppendToFile(pelritoUtils.GetTempFolder & "\GPSQA.txt", s)
        End If

        Return pt
    End Function
    ''' <summary>
    ''' Inverse of LatLngToEN, using the same transformer precedence. No RTX shift is removed here.
    ''' It returns True even when no transformer is loaded, and then the outputs keep their incoming
    ''' values.
    ''' </summary>
    Public Function ENToLatLng(ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, _
    ByRef dLat As Double, ByRef dLng As Double, ByRef dAlt As Double) As Boolean
        If Not oCoordTransformer Is Nothing Then
            oCoordTransformer.TransformToWGS84(dX, dY, dZ, dLat, dLng, dAlt)
        Else
            If Not oPELRITOCoordTransformer Is Nothing Then
                oPELRITOCoordTransformer.ENZToLatLngAlt(dX, dY, dZ, dLat, dLng, dAlt)
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Names the fix scale built by ProcessNMEAGGA. Any other value, including 0 and the total
    ''' station's 101, shows "No Fix".
    ''' </summary>
    Private Function FixTypeDesc(ByVal iFixType As Integer) As String
        If iFixType = 1 Then Return "Auto"
        If iFixType = 2 Then Return "Diff"
        If iFixType = 3 Then Return "RTK Flt"
        If iFixType = 4 Then Return "RTK Fix"
        Return "No Fix"
    End Function
    ''' <summary>
    ''' Picks the units by size. For example, 25 gives "25m", 1.1 gives "1.1m", 0.02 gives "2cm",
    ''' exactly 10 gives "10.0m" and exactly 1 gives "100cm".
    ''' </summary>
    Private Function FormatAccuracy(ByVal dAcc As Double) As String
        If dAcc > 10 Then Return dAcc.ToString("0") & "m"
        If dAcc > 1 Then Return dAcc.ToString("0.0") & "m"
        Return (dAcc * 100).ToString("0") & "cm"
    End Function
    ''' <summary>
    ''' Default port and baud chosen from the device model string when the settings file gave no
    ''' port. The longer model tag is tested before the shorter tag it contains, because the shorter
    ''' test would also match it.
    ''' </summary>
    Private Sub GuessComPort()
        Dim sModel As String = pelritoUtilsMobile.GetDeviceModel().ToUpper()
        If sModel.Contains("GEO 7X") Then
            _sPORT = "COM2"
            _iBaud = 9600
            Exit Sub
        End If

        If sModel.Contains("GEOEXPLORER6000") Then
            _sPORT = "COM2"
            _iBaud = 4800
            Exit Sub
        End If

        ' Must stay ahead of the plain tag test below, or those models would get COM4 at 4800.
        If sModel.Contains("JUNO 5") Then
            _sPORT = "COM2"
            _iBaud = 38400
            Exit Sub
        End If

        If sModel.Contains("JUNO") Then
            _sPORT = "COM4"
            _iBaud = 4800
            Exit Sub
        End If

        If sModel.Contains("NOMAD") Then
            _sPORT = "COM2"
            _iBaud = 9600
            Exit Sub
        End If


        ' Fallback for any model not matched above.
        _sPORT = "COM2"
        _iBaud = 9600

    End Sub
    Dim _sSettingsFile As String
    ''' <summary>
    ''' Reads PORT, BAUD, BAUDLASER and COORDSYS lines, mirrors them into the combo boxes, and then
    ''' takes the laser and misc ports from the application config rather than this file. A missing
    ''' or unreadable file is reported but does not stop the config reads or the port guess that
    ''' follow.
    ''' </summary>
    Private Sub RestoreSettings()
        'sets the port, baud and coordinate system variables from the settings file
        Dim SR As StreamReader
        Dim s As String

        s = ""
        Try
            SR = New StreamReader(_sSettingsFile)
            Do While SR.Peek() <> -1
                s = SR.ReadLine
                ' Split on every "=", so only the text between the first and second "=" is kept as
                ' the value. Key matching ignores case, and unknown keys are skipped.
                Dim sKeyValue() As String = s.Split("=")
                If sKeyValue.Length > 1 Then
                    ' An empty value leaves the field at its earlier value, so "PORT=" still falls
                    ' through to GuessComPort.
                    If Not sKeyValue(1) = "" Then
                        Select Case sKeyValue(0).ToUpper
                            Case "PORT"
                                _sPORT = sKeyValue(1)
                                cboPort.Text = _sPORT
                            Case "BAUD"
                                _iBaud = pelritoUtils.ToInt(sKeyValue(1))
                                cboBaud.Text = _iBaud
                            Case "BAUDLASER"
                                _iBaudLaser = pelritoUtils.ToInt(sKeyValue(1))
                            Case "COORDSYS"
                                _sCoordSys = sKeyValue(1)
                                cboCoordSys.Text = _sCoordSys
                        End Select
                    End If
                End If
            Loop
            SR.Close()

        Catch E As Exception
            MessageBox.Show("Restore Settings Error: " & E.Message)
        End Try
        ' These two keys come from the application config only; the settings file cannot override
        ' them.
        _sPORTLaser = GetConfigSetting("LASERPORT")
        _sPORTMisc = GetConfigSetting("MISCPORT")

        ' Runs after the file is read, so a saved port always takes priority over the model guess.
        If _sPORT = "" Then GuessComPort()
    End Sub
    ''' <summary>
    ''' Overwrites the whole settings file. The port, baud and coordinate system come from the combo
    ''' boxes as shown, and the laser baud comes from the field because there is no control for it.
    ''' </summary>
    Private Sub SaveSettings()
        ' Writes the port, baud and coordinate system variables to the settings file

        Try
            Dim W As StreamWriter = New StreamWriter(_sSettingsFile)
            W.WriteLine("PORT=" & cboPort.Text)
            W.WriteLine("BAUD=" & cboBaud.Text)
            W.WriteLine("COORDSYS=" & cboCoordSys.Text)
            ' Written back so that a laser baud read from the file is kept across saves.
            W.WriteLine("BAUDLASER=" & _iBaudLaser)
            W.Close()
        Catch E As Exception
            MessageBox.Show("Save Settings Error: " & E.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Releases the external COM transformer's reference. The built-in transformer is not a COM
    ''' object and is only dropped by NullObjects.
    ''' </summary>
    Private Sub ReleaseMarshaledObjects()
        Try
            If Not (oCoordTransformer Is Nothing) Then
                Marshal.ReleaseComObject(oCoordTransformer)
            End If
        Catch ex As Exception
            MessageBox.Show("Err releasing Marshall")
        End Try
    End Sub
    Private Sub NullObjects()
        Try
            oCoordTransformer = Nothing
        Catch ex As Exception

        End Try

        Try
            oPELRITOCoordTransformer = Nothing
        Catch ex As Exception

        End Try

    End Sub
    Private Sub ReleaseResources()
        ReleaseMarshaledObjects()
        NullObjects()
    End Sub
    ''' <summary>
    ''' Opens one serial port and starts the shared parse timer. p is ByRef so the caller's port
    ''' field, and the event handler bound to it, receives the new instance. It returns False on any
    ''' creation or open failure, and then TimerRaise is not enabled by this call.
    ''' </summary>
    Private Function CreateOpenCF(ByRef p As OpenNETCF.IO.Serial.Port, ByVal sPort As String, ByVal iBaud As Integer) As Boolean
        CreateOpenCF = False

        ' Any earlier port in the same field is closed and dropped first, so restarting does not
        ' leave two handles on one COM name.
        If Not p Is Nothing Then
            AppendLog(1, "Closing Previous Port")
            If p.IsOpen Then _
                p.Close()
            p = Nothing
        End If

        Try
            AppendLog(1, "Opening Port:" & sPort & "-" & iBaud)
            p = New OpenNETCF.IO.Serial.Port(sPort)
        Catch
            AppendLog(1, "Port Creation Failure")
            p = Nothing
            Return False
        End Try

        Try

            ' Only these five rates are mapped. Any other baud value leaves the port at the
            ' library's default setting.
            If iBaud = 4800 Then p.Settings.BaudRate = OpenNETCF.IO.Serial.BaudRates.CBR_4800
            If iBaud = 9600 Then p.Settings.BaudRate = OpenNETCF.IO.Serial.BaudRates.CBR_9600
            If iBaud = 57600 Then p.Settings.BaudRate = OpenNETCF.IO.Serial.BaudRates.CBR_57600
            If iBaud = 38400 Then p.Settings.BaudRate = OpenNETCF.IO.Serial.BaudRates.CBR_38400
            If iBaud = 115200 Then p.Settings.BaudRate = OpenNETCF.IO.Serial.BaudRates.CBR_115200

            p.Open()

        Catch ex As Exception
            AppendLog(1, "Port Open Failed!")
            Return False
        End Try
        If p.IsOpen = False Then
            AppendLog(1, "Port STILL Not Open")
            Return False
        End If

        AppendLog(1, "Port Open OK")
        ' A new session base for the packed-message file names.
        _iMsg = Now.Ticks

        ' Both branches set the same interval. The default field values mean 100 ms is used unless
        ' the rapid-update flag is cleared.
        If _bPACKED Then
            TimerRaise.Interval = 100
        End If
        If _bRAPIDUPDATE Then
            TimerRaise.Interval = 100
        End If

        ' One timer serves the GPS, laser and misc ports, so opening any of them starts parsing
        ' for all buffers.
        TimerRaise.Enabled = True

        Return True
    End Function
    ''' <summary>
    ''' Repeats CreateOpenCF until it succeeds or the user cancels. The user is asked only once
    ''' iCount exceeds iAutoRetryCount. With a count of 1, three automatic attempts fail before the
    ''' first prompt; with a count of 3, five do. After that every further failure asks again.
    ''' </summary>
    Private Function RetriedCreateOpenCF(ByRef p As OpenNETCF.IO.Serial.Port, ByVal sPort As String, ByVal iBaud As Integer, ByVal iAutoRetryCount As Integer) As Boolean
        Dim iCount As Integer = 0

ENTRY:
        If CreateOpenCF(p, sPort, iBaud) = True Then Return True

        Beep()
        Beep()
        ' The prompt names the misc port whatever port is passed; this helper is only used for
        ' PortMisc.
        If iCount > iAutoRetryCount Then
            If MessageBox.Show("Problem connecting to Misc:" & sPort & ":" & iBaud, "Connection Failed", MessageBoxButtons.RetryCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Cancel Then
                Return False
            End If
        End If
        iCount += 1
        pauseForSecs(1)
        GoTo ENTRY

    End Function
    ''' <summary>
    ''' Prepares logging and the RTX shift, invalidates old fixes, then starts either the precision
    ''' driver poll or the serial GPS port. pelritoStartTracking ignores the returned Boolean, so a
    ''' failure shows up only through the message box and the "$ERR,OPENING" event.
    ''' </summary>
    Private Function StartTracking() As Boolean
        ' The presence of these files in the temp folder is the on/off switch for the GPS debug
        ' log and the QA log.
        If File.Exists(pelritoUtils.GetTempFolder & "\nmea.txt") Then
            gbLog = True
        Else
            gbLog = False
        End If

        If File.Exists(pelritoUtils.GetTempFolder & "\GPSQA.txt") Then
            _bLogQA = True
        Else
            _bLogQA = False
        End If

        ' Starts each session's GPS log afresh.
        AppendLog(1, "***")


        If GetConfigSetting("ALWAYSRETURNGPS") = "Yes" Then
            _bAlwaysGiveXYZ = True
        End If
        ' Without an RTXSHIFT value the shift stays at the dPT3d default even though applying is
        ' switched on.
        If GetConfigSetting("APPLYRTXSHIFT") = "Yes" Then
            _bApplyRTXShift = True
            Dim s As String
            s = GetConfigSetting("RTXSHIFT")
            If s <> "" Then
                _dptRTXShift.X = getCSVFieldN(0, s, ",")
                _dptRTXShift.Y = getCSVFieldN(1, s, ",")
                _dptRTXShift.Z = getCSVFieldN(2, s, ",")
            End If
        End If

        _positionLatest.bValid = False
        _positionLatestTS.bValid = False

        ' Precision mode does not open PortGPS. Positions then come only from timerPrecision_Tick,
        ' and TimerRaise runs only if a laser port starts it.
        If _bPrecisionSDK = True Then
            timerPrecision.Enabled = True
            _sPrecisionComsFile = GetTempFolder() & "\Precision.coms"
            If isPC() = False Then
                Label5.Visible = False
                lblSpeedBrg.Visible = False
                lnkPrecision.Location = Label5.Location
                ShowAppropriatePrecisionApp()
            Else
                If _bLocationAPI = True Then
                    pelritoUtilsMobile.ShowLocationAPIApp()
                End If
            End If

        Else
            ' On failure, the message box is suppressed on the platform that isELTARELMobile
            ' detects, but the error event is still raised for the host.
            If CreateOpenCF(PortGPS, _sPORT, _iBaud) = False Then
                If pelritoUtils.isELTARELMobile() Then
                Else
                    MessageBox.Show("Failed to open NMEA GPS port:" & _sPORT, "Mobile Application Error")
                End If
                RaiseEvent eNMEAonLaser("$ERR,OPENING")
                Return False
            End If
        End If

        Return True
    End Function
    Private _sTrackLog As String = ""
    ''' <summary>
    ''' Opens the laser port and the misc port, each optional. It reads the job header first because
    ''' the ASCII form decides whether caliper data is expected and how many silent retries the misc
    ''' port gets. A laser failure returns False before the misc port is tried.
    ''' </summary>
    Private Function StartLaserTracking() As Boolean
        If File.Exists(pelritoUtils.GetTempFolder & "\nmea.txt") Then
            gbLog = True
        Else
            gbLog = False
        End If

        ' The form name is uppercased and "NONE" is treated as no form. ProcessNMEAOtherLaser
        ' later uses it as the sentence tag for lines without "$".
        _sSimpleASCIIForm = GetCurrentJobHeaderEntry("EXASCIIFORM").ToUpper
        If _sSimpleASCIIForm = "NONE" Then _sSimpleASCIIForm = ""
        If _sSimpleASCIIForm.StartsWith("CALIPER") = True Then
            _bCaliperFormPresent = True
        Else
            _bCaliperFormPresent = False
        End If

        AppendLog(2, "***")

        AppendLog(2, "LASER START" & _sPORTLaser & " AND " & _sPORTMisc)
        If _bCaliperFormPresent Then
            AppendLog(2, "CALIPERS EXPECTED")
        End If

        ' An empty name or "Off" skips that port. Both ports share the laser baud from the
        ' settings file.
        If _sPORTLaser <> "" And _sPORTLaser <> "Off" Then
            If CreateOpenCF(PortLaser, _sPORTLaser, _iBaudLaser) = False Then
                MessageBox.Show("Failed to connect to Laser:" & _sPORTLaser & ":" & _iBaudLaser)
                Return False
            End If
        End If

        ' With a caliper form the misc port gets 3 silent retries instead of 1 before the user is
        ' asked.
        If _sPORTMisc <> "" And _sPORTMisc <> "Off" Then
            Dim iRetryCount As Integer = 1
            If _bCaliperFormPresent = True Then iRetryCount = 3
            If RetriedCreateOpenCF(PortMisc, _sPORTMisc, _iBaudLaser, iRetryCount) = False Then
                Return False
            End If
        End If

        Return True
    End Function
    Private Sub gartedorProGPS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click

    End Sub
    ''' <summary>
    ''' Switches the simulator on or off. On start it seeds the position from the LASTLATLNG setting
    ''' as "lat,lng", with a fixed height of 50.123.
    ''' </summary>
    Private Sub StartSimulating(ByVal bON As Boolean)
        If bON = True Then
            lnkSim.Text = "Turn Off"
            TimerSim.Enabled = True

            Dim s As String
            s = GetConfigSetting("LASTLATLNG")
            ' In _ptSim, X holds latitude and Y longitude, which is the opposite of _ptLastLLL.
            _ptSim.X = getCSVFieldN(0, s, ",")
            _ptSim.Y = getCSVFieldN(1, s, ",")
            _ptSim.Z = 50.123
        Else
            lnkSim.Text = "Turn On"
            TimerSim.Enabled = False
        End If

    End Sub
    Private Sub lnkSim_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSim.Click
        If TimerSim.Enabled = False Then
            StartSimulating(True)
        Else
            StartSimulating(False)
        End If
    End Sub

    Private Sub PanelInit_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles PanelInit.GotFocus

    End Sub
    ''' <summary>
    ''' Lets the user pick a coordinate system in the external transformer's dialog and saves its
    ''' settings string. LoadTrimbleCoordTransformer reads that file back. The transformer created
    ''' here also takes precedence in LatLngToEN at once.
    ''' </summary>
    Private Sub lnkCoordSys_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCoordSys.Click
        Try
            If oCoordTransformer Is Nothing Then oCoordTransformer = New CoordinateTransformer
            If oCoordTransformer.ShowCoordinateSystemDialog() = True Then
                Dim sSettingString As String = ""
                ' The file is written only when the settings string is fetched without an error
                ' code.
                If oCoordTransformer.GetTransformerSettings(sSettingString) = CoordinateTransformerErrorCode.ERR_NONE Then
                    Dim sFile As String = pelritoUtils.GetMyDaldarixFolder & "\K-GPScoordsys.dat"
                    pelritoUtils.WriteCompleteFile(sFile, sSettingString)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Pathfinder Tools installation required" & Environment.NewLine & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' GST sentences carry error estimates, with fields 6 and 7 as the standard deviations of
    ''' latitude and longitude error in metres. Accuracy is their horizontal combination. For
    ''' example, 0.3 and 0.4 give 0.5.
    ''' </summary>
    Private Sub ProcessNMEAGST(ByVal sGSTSentence As String)
        _ExplicitAccuracies = True
        Dim sValues() As String = sGSTSentence.Split(",")

        ' GST is processed before GGA within a tick, so a GGA parsed in the same tick reports this
        ' accuracy.
        _positionLatest.accuracy = Math.Sqrt((Val(sValues(6)) * Val(sValues(6))) + (Val(sValues(7)) * Val(sValues(7))))

    End Sub
    ''' <summary>
    ''' RMC fields 7 and 8 are speed over ground in knots and course in degrees. Sentences with 8 or
    ''' fewer fields are ignored.
    ''' </summary>
    Private Sub ProcessNMEARMC(ByVal sRMCSentence As String)

        Dim sValues() As String = sRMCSentence.Split(",")
        Dim dKnots As Double
        If sValues.Count > 8 Then
            dKnots = pelritoUtils.ToDouble(sValues(7))
            ' Knots to metres per second. For example, 10 knots gives 5.144 m/s.
            _positionLatest.speed = (dKnots * 0.5144)
            _positionLatest.bearing = pelritoUtils.ToDouble(sValues(8))
        End If

    End Sub
    Private Sub UpdateLaserUI(ByVal ha As Double, ByVal va As Double, ByVal sd As Double, ByVal sNMEA As String)
        lblHaVa.Text = ha.ToString("000.0") & "degs " & va.ToString("0.0") & "degs"
        lblSD.Text = sd.ToString("0.00") & "m"
        lblNMEALaser.Text = sNMEA
    End Sub
    ''' <summary>
    ''' PLTIT needs at least 7 fields. Distance is field 2, horizontal angle field 4, and field 6 is
    ''' subtracted from 90.
    ''' </summary>
    Private Sub ProcessNMEAPLTIT(ByVal sPLTITSentence As String)

        Dim sValues() As String = sPLTITSentence.Split(",")

        If sValues.Length < 7 Then
            Exit Sub
        End If

        ' "ML" lines are passed through unparsed so the host can read them.
        If sValues(1) = "ML" Then
            RaiseEvent eNMEAonLaser(sPLTITSentence)
            Exit Sub
        End If

        Dim sd As Double
        Dim ha As Double
        Dim va As Double

        sd = pelritoUtils.ToDouble(sValues(2))
        ha = pelritoUtils.ToDouble(sValues(4))
        ' For example, a field 6 of 85 gives va = 5.
        va = 90 - pelritoUtils.ToDouble(sValues(6))

        If Me.Visible Then
            UpdateLaserUI(ha, va, sd, CleanString(sPLTITSentence))
        End If
        RaiseEvent eNewLaser(ha, va, sd)

    End Sub
    ''' <summary>
    ''' PHGF lines of subtype HVV carry angles and distance, the distance taken from field 8. Every
    ''' other subtype is forwarded raw through eNMEAonLaser.
    ''' </summary>
    Private Sub ProcessNMEAPHGF(ByVal sPHGFSentence As String)

        Dim sValues() As String = sPHGFSentence.Split(",")

        If sValues.Length < 7 Then
            Exit Sub
        End If


        Dim sd As Double
        Dim ha As Double
        Dim va As Double

        If sValues(1) = "HVV" Then
            sd = pelritoUtils.ToDouble(sValues(8))
            ha = pelritoUtils.ToDouble(sValues(4))
            va = 90 - pelritoUtils.ToDouble(sValues(6))
            If Me.Visible Then
                UpdateLaserUI(ha, va, sd, CleanString(sPHGFSentence))
            End If
            RaiseEvent eNewLaser(ha, va, sd)
        Else
            RaiseEvent eNMEAonLaser(sPHGFSentence)
        End If

    End Sub
    ''' <summary>
    ''' Handles laser-port lines of no known type. Text before a "$" is dropped, such as the LF left
    ''' over from a CR LF ending. A line with no "$" gets "$FORM," prefixed when an ASCII form is
    ''' set, so the host always receives a tagged sentence.
    ''' </summary>
    Private Sub ProcessNMEAOtherLaser(ByVal sOtherLaser As String)
        Dim i As Integer = sOtherLaser.IndexOf("$")
        ' A "$" at index 0 goes to the Else branch, so such a line is also prefixed when a form is
        ' set.
        If i > 0 Then
            sOtherLaser = sOtherLaser.Substring(i)
        Else
            'Add the $ data symbol
            If _sSimpleASCIIForm <> "" Then
                ' Re-read from the job header on each line, so a form change in the job takes
                ' effect without restarting the laser.
                _sSimpleASCIIForm = pelritoUtils.GetCurrentJobHeaderEntry("EXASCIIFORM").ToUpper()

                ' Caliper readings lose their "mm" unit text. For example, "123mm" under form
                ' CALIPERA becomes "$CALIPERA,123".
                If _bCaliperFormPresent Then
                    sOtherLaser = sOtherLaser.Replace("mm", "")
                End If

                sOtherLaser = "$" & _sSimpleASCIIForm & "," & sOtherLaser
            End If
        End If
        AppendLog(2, "RAISING '" & sOtherLaser & "'")
        RaiseEvent eNMEAonLaser(sOtherLaser)

    End Sub
    ''' <summary>
    ''' PTNLA needs at least 9 fields. Distance is field 8, horizontal angle field 4, and field 6 is
    ''' subtracted from 90, as in the other laser parsers.
    ''' </summary>
    Private Sub ProcessNMEAPTNLA(ByVal sPTNLASentence As String)

        Dim sValues() As String = sPTNLASentence.Split(",")
        If sValues.Length < 9 Then
            Exit Sub
        End If

        Dim sd As Double
        Dim ha As Double
        Dim va As Double

        sd = pelritoUtils.ToDouble(sValues(8))
        ha = pelritoUtils.ToDouble(sValues(4))
        va = 90 - pelritoUtils.ToDouble(sValues(6))

        If Me.Visible Then
            UpdateLaserUI(ha, va, sd, CleanString(sPTNLASentence))
        End If
        RaiseEvent eNewLaser(ha, va, sd)

    End Sub
    ''' <summary>
    ''' Shows the current fix. Grid coordinates are computed through LatLngToEN, so each refresh
    ''' also applies the RTX shift and adds a QA log row when enabled.
    ''' </summary>
    Private Sub UpdateMainUI(ByVal iFixtype As Integer)
        lblFix.Text = FixTypeDesc(iFixtype)
        lblSats.Text = _positionLatest.NumberOfSatellites.ToString

        lblAcc.Text = FormatAccuracy(_positionLatest.accuracy)

        Dim ptEN As dPT3d = LatLngToEN(_positionLatest.Latitude, _positionLatest.Longitude, _positionLatest.Altitude)

        lblEN.Text = ptEN.X.ToString("0.0") & ":" & ptEN.Y.ToString("0.0")
        lblSpeedBrg.Text = _positionLatest.bearing.ToString("0.0") & "degs " & _positionLatest.speed.ToString("0.0") & "m/s"
        lblLatLng.Text = _positionLatest.Latitude.ToString("0.000000") & ":" & _positionLatest.Longitude.ToString("0.000000")
        lblTime.Text = _positionLatest.timestamp.ToString("hh:mm:ss.fff")
        lblQuality.Text = _positionLatest.hdop.ToString("0.0") & "hdop"

    End Sub
    ''' <summary>
    ''' Blanks the position labels. iSats is shown as given: 1 for a no-fix sentence and 0 for a
    ''' timeout.
    ''' </summary>
    Private Sub ResetMainUI(ByVal iSats As Integer)
        lblFix.Text = FixTypeDesc(0)
        lblSats.Text = iSats.ToString
        lblAcc.Text = "--"
        lblEN.Text = "--:--"
        lblSpeedBrg.Text = "-- --"
        lblLatLng.Text = "--:--"
        lblTime.Text = "--/--"
        lblQuality.Text = "--"

    End Sub

    ''' <summary>
    ''' Splits at the decimal point. The two digits before it start the minutes and everything
    ''' earlier is degrees. For example, "5222.80836" gives 52 + 22.80836/60 = 52.380139, and
    ''' "00038.42090" gives 0 + 38.4209/60 = 0.640348.
    ''' </summary>
    Private Function GGA2degrees(ByVal Lat As String) As Double
        '(Lat): the NMEA-0183 reading of Latitude, consisting of degrees,
        'two digits for whole minutes, a decimal point and four or more
        'for decimal minutes.
        'GGA2degrees = the calculated latitude, in degrees and decimal degrees
        Dim iDegrees As Integer
        Dim dMinutes As Double
        Dim iPos As Integer = Lat.IndexOf(".")
        If iPos = 0 Then Return 0
        ' Hemisphere signs are applied by the caller from the N/S and E/W fields.
        iDegrees = Val(Lat.Substring(0, iPos - 2))
        dMinutes = Val(Lat.Substring(iPos - 2))
        GGA2degrees = iDegrees + dMinutes / 60
    End Function
    ''' <summary>
    ''' Inverse of GGA2degrees for a non-negative value. For example, 52.380139 as latitude gives
    ''' "52" + "22.808" = "5222.808", and 0.640348 as longitude gives "000" + "38.421" =
    ''' "00038.421".
    ''' </summary>
    Private Function degreestoGGA(ByVal dPosVal As Double, ByVal bAsLat As Boolean) As String
        'convert from decimal degrees to the NMEA degrees and decimal minutes form,
        'with leading zeroes on the degrees

        Dim dDegs As Double
        Dim dMins As Double

        ' Callers pass absolute values, because Floor of a negative number would round away from
        ' zero.
        dDegs = Math.Floor(dPosVal)
        dMins = (dPosVal - dDegs) * 60

        Dim sGGAValue As String

        If bAsLat Then
            sGGAValue = dDegs.ToString("00")
        Else
            sGGAValue = dDegs.ToString("000")
        End If
        sGGAValue = sGGAValue & dMins.ToString("00.000")

        Return sGGAValue
    End Function
    ''' <summary>
    ''' Keeps the text from the first "$" up to the first CR. With no "$" it starts at 0, and with
    ''' no CR it runs to the end. This strips the LF left at the front of a line after a CR LF
    ''' ending.
    ''' </summary>
    Private Function CleanString(ByVal sNMEASentence As String) As String
        Dim ii As Integer = sNMEASentence.IndexOf("$")

        If ii = -1 Then ii = 0
        Dim iCR As Integer = sNMEASentence.IndexOf(vbCr)
        If iCR = -1 Then iCR = sNMEASentence.Length()
        Return sNMEASentence.Substring(ii, iCR - ii)
    End Function
    ''' <summary>
    ''' Appends the raw GGA text with the converted E, N and Z at 3 decimals. It opens and closes
    ''' the file on each line and does nothing while the track log is paused.
    ''' </summary>
    Private Sub LogTrackingMessage(ByVal sGGASentence As String)
        If _bPauseTrackLog Then Exit Sub
        Dim pt As dPT3d = LatLngToEN(_positionLatest.Latitude, _positionLatest.Longitude, _positionLatest.Altitude)
        sGGASentence = sGGASentence & "," & pt.X.ToString("0.000") & "," & pt.Y.ToString("0.000") & "," & pt.Z.ToString("0.000")
        Dim oWriter As New StreamWriter(_sTrackLog, True)
        oWriter.WriteLine(sGGASentence)
        oWriter.Close()

    End Sub
    ''' <summary>
    ''' Formats degrees, minutes and seconds without a sign. Fix truncates toward zero, so -1.5
    ''' gives degrees -1, minutes -30 and seconds 0, shown as 1, 30 and 00.0000.
    ''' </summary>
    Private Function ConvertDegrees(ByVal DecimalDegrees As Double) As String
        Dim degrees As Integer = 0
        Dim minutes As Single = 0
        Dim seconds As Single = 0

        degrees = Fix(DecimalDegrees)
        minutes = (DecimalDegrees - degrees) * 60
        seconds = (minutes - Fix(minutes)) * 60
        Return Math.Abs(degrees) & Microsoft.VisualBasic.Chr(186) & " " & Format(Math.Abs(Fix(minutes)), "00") & "' " & Format(Math.Abs(seconds), "00.0000") & """"
    End Function
    ''' <summary>
    ''' Parses a GGA line into the shared position. It returns True whenever a complete line was
    ''' handled, whether or not it held a fix, so TimerRaise_Tick resets its silence counter. For
    ''' the example above: fix 1, latitude 52.380139, longitude -0.640348, 5 satellites, HDOP 2.65,
    ''' height 49.9 + 47.8 = 97.7, and accuracy 6 if no GST has been seen.
    ''' </summary>
    Private Function ProcessNMEAGGA(ByVal sGGASentence As String) As Boolean
        'e.g. $GPGGA,124336.00,5222.80836,N,00038.42090,W,1,05,2.65,49.9,M,47.8,M,0000,*35
        'Format of the arguments for NMEA 0183 GPGGA message is as follows:
        '$GPGGA,<time>,<latitude>,<N/S>,<longitude>,<E/W>,<1-5>,<number of satellites tracked>,<horizontal dilution of position>,<altitude>,M,<height of geoid relative to ellipsoid>,M,<elapsed secs since DGPS update>,<DGPS reference station id>*<checksum>
        ' The arguments are described below:
        '    * 1st argument: 
        '          o the time of the GPS fix
        '          o undefined if no GPS was available to derive the fix
        '          o various hardware will output the time at different rates during the satellite acquisition stage
        '      Format hhmmss.ss
        '    * 2nd argument: 
        '          o latitude
        '          o various hardware will first output the position doing acquiring satellites with accuracies of several metres. Several minutes are required to get below 1 metre.
        '      Format ddmm.mmmm where dd is whole degrees and mm.mmmm is decimal minutes
        '    * 3rd argument: 
        '          o latitude direction of N or S
        '          o there is no defined value in the standard when no GPS was available to derive the fix
        '    * 4th argument: 
        '          o longitude
        '          o accuracy is the same as for the latitude value;
        '      format dddmm.mmmm where ddd is whole degrees and mm.mmmm is decimal minutes
        '    * 5th arguement: 
        '          o longitude direction
        '          o there is no defined value when no GPS was available to derive the fix
        '    * 6th argument: 
        '          o GPS fix indicator
        '          o 0 = fix not available
        '          o 1 = GPS fix
        '          o 2 = DGPS fix
        '    * 7th argument: 
        '          o number of satellites currently being used in the fix
        '          o can vary from 0 to more than 12
        '          o various hardware will output the final count of satellites being used first,
        '            following that with a linear ramp up (up to 12) as the fix is acquired
        '    * 8th argument: 
        '          o horizontal dilution of precision (HDOP)
        '          o value from 1.0 to 99.9
        '          o the smaller the better accuracy
        '          o Poor accuracies are above 6.0+
        '    * 9th argument: 
        '          o altitude above mean sea level
        '          o can vary from -9999.9 to 99999.9
        '    * 10th argument: 
        '          o unit of measurement for altitude
        '          o M stands for meters
        '    * 11th argument: 
        '          o height of the geoid above the WGS 84 ellipsoid
        '    * 12th argument: 
        '          o unit of measurement for height of the geoid
        '          o M stands for meters
        '    * 13th argument: 
        '          o elapsed seconds since last DGPS update
        '          o NMEA 0183 standard says field should be left empty when DGPS is not being used
        '    * 14th argument: 
        '          o DGPS reference station ID
        '          o NMEA 0183 standard says field should be left empty when DGPS is not being used
        '    * 15th argument: 
        '          o Contains two values, a checksum and an asterisk (*)
        '          o *32 is an example, asterisk and checksum number.
        Dim sValues() As String = sGGASentence.Split(",")
        Dim bGGAProcessed As Boolean = False
        Dim iFix As Integer

        ' While simulating, real GGA data is ignored but still counts as received, so the
        ' simulated fix is not overwritten and no timeout fires.
        If TimerSim.Enabled = True Then Return True
        ' Exactly 15 fields with "*" in the last one. Shorter or longer lines are skipped and
        ' return False.
        If sValues.Length = 15 Then 'Full, valid GGA
            If sValues(14).IndexOf("*") > -1 Then
                iFix = 0
                ' GGA quality 1 and 2 keep their values, 5 (RTK float) becomes 3 and 4 (RTK fixed)
                ' stays 4. Every other code, including 0, is treated as no fix.
                Select Case sValues(6)
                    Case "1"
                        iFix = 1
                    Case "2"
                        iFix = 2
                    Case "5"
                        iFix = 3
                    Case "4"
                        iFix = 4
                End Select
                ' The timestamp is the device's receive time, not the sentence's own time field.
                _positionLatest.timestamp = Date.Now

                If iFix > 0 Then
                    Dim dLng As Double
                    Dim dLat As Double

                    dLat = GGA2degrees(sValues(2))
                    If sValues(3) = "S" Then dLat = dLat * -1
                    dLng = GGA2degrees(sValues(4))
                    If sValues(5) = "W" Then dLng = dLng * -1

                    _positionLatest.Latitude = dLat
                    _positionLatest.Longitude = dLng
                    _positionLatest.NumberOfSatellites = pelritoUtils.ToInt(sValues(7))
                    _positionLatest.hdop = pelritoUtils.ToDouble(sValues(8))
                    ' Height above mean sea level plus geoid separation gives height above the
                    ' ellipsoid, which is what the WGS84 transform takes.
                    _positionLatest.Altitude = pelritoUtils.ToDouble(sValues(9)) + pelritoUtils.ToDouble(sValues(11))
                    _positionLatest.iFix = iFix

                    ' Used only until a GST sentence has been seen; these are fixed estimates per
                    ' fix type.
                    If _ExplicitAccuracies = False Then
                        Dim dAcc As Double
                        dAcc = 6  '6 metres!
                        If iFix = 2 Then dAcc = 1.1
                        If iFix = 3 Then dAcc = 0.8
                        If iFix = 4 Then dAcc = 0.02
                        _positionLatest.accuracy = dAcc
                    End If
                    _positionLatest.bValid = True
                    RaiseEvent eNewPosition(iFix, _positionLatest.NumberOfSatellites, _positionLatest.accuracy)
                    If Me.Visible Then
                        lblNMEA.Text = CleanString(sGGASentence)
                        UpdateMainUI(iFix)
                    End If
                    If _sTrackLog <> "" Then
                        LogTrackingMessage(sGGASentence)
                    End If
                Else
                    'No Fix
                    _positionLatest.bValid = False
                    ' No-fix event with 1 satellite and accuracy 999; the satellite count from the
                    ' sentence is not used here.
                    RaiseEvent eNewPosition(0, 1, 999)
                    If Me.Visible Then
                        lblNMEA.Text = CleanString(sGGASentence)
                        ResetMainUI(1)
                    End If
                End If
                ' Set for no-fix lines too, which keeps the silence timeout from firing while the
                ' receiver is talking without a fix.
                bGGAProcessed = True
            End If
        End If
        Return bGGAProcessed
    End Function
    ''' <summary>
    ''' ZDA time is UTC. Adding the local offset gives local time; fractional hours are kept because
    ''' dHoursFromUTC is Double. The VB Today and TimeOfDay setters then change the system clock.
    ''' Failures are swallowed.
    ''' </summary>
    Private Sub SetDeviceTime(ByVal dtGPS As DateTime)
        Try
            Beep()
            Beep()
            Beep()

            Dim dHoursFromUTC As Double = Date.Now.Subtract(Date.UtcNow).TotalHours
            dtGPS = dtGPS.AddHours(dHoursFromUTC)
            Today = dtGPS
            TimeOfDay = dtGPS

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Checks the device clock once against the first ZDA sentence that has both time and day.
    ''' Fields are 1 time as hhmmss, 2 day, 3 month and 4 year, compared with UTC.
    ''' </summary>
    Private Sub ProcessZDA(ByVal sZDASentence As String)
        'Format of the arguments for NMEA 0183 GPZDA message is as follows:
        '$GPZDA,<time>,<day>,<month>,<year>,<local zone hours>,<local zone minutes>*<checksum>
        '    * Time: Taken from the GPS in the hhmmss.ss format where:
        '          o hh is between "00" to "23"
        '          o mm is between "00" to "59"
        '          o ss.ss is between "00.00" to "59.99"
        '    * Day: is between "00" to "31"
        '    * Month: is between "01" to "12"
        '    * Year: four digit representation of the year (YYYY)
        '    * Local zone hours: is between "-13" to "13"
        '    * Local zone minutes: is between "+00" to "+59"
        '    * Checksum: a exclusive or of everything between the $ and the *
        'Examples
        '      1. $GPZDA,160012.71,11,03,2004,-1,00*7D
        '
        '    So the time is 16:00:12.71 GMT on 11th March 2004.
        '
        '      2. $GPZDA,110959.692,11,12,2007,02,00*60
        '
        '    So the time is 11:09:59.692 GMT on 11th December 2007.

        Dim sValues() As String
        If _bCheckDevTime = True Then
            sValues = sZDASentence.Split(",")
            If sValues.Length > 5 Then
                If sValues(1) <> "" And sValues(2) <> "" Then
                    ' Cleared before the year check, so a ZDA with a year below 2016 also ends
                    ' checking for this instance.
                    _bCheckDevTime = False
                    Dim iYear As Integer
                    Dim iMonth As Integer
                    Dim iDay As Integer
                    Dim iHour As Integer
                    Dim iMin As Integer
                    Dim iSec As Integer

                    iYear = pelritoUtils.ToInt(sValues(4))
                    iMonth = pelritoUtils.ToInt(sValues(3))
                    iDay = pelritoUtils.ToInt(sValues(2))
                    ' The time field needs at least six characters here.
                    iHour = pelritoUtils.ToInt(sValues(1).Substring(0, 2))
                    iMin = pelritoUtils.ToInt(sValues(1).Substring(2, 2))
                    iSec = pelritoUtils.ToInt(sValues(1).Substring(4, 2))
                    If iYear < 2016 Then Exit Sub

                    Dim dtGPS As Date = New DateTime(iYear, iMonth, iDay, iHour, iMin, iSec)
                    Dim dtNow As Date = Date.UtcNow
                    ' The clock is only reset when it is more than 65 minutes off. For example,
                    ' GPS 10:00 UTC against a device at 11:10 UTC is 70 minutes and triggers
                    ' SetDeviceTime, while 11:05 does not.
                    If Math.Abs(dtGPS.Subtract(dtNow).TotalMinutes) > 65 Then
                        SetDeviceTime(dtGPS)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Decodes a "$PACKED," line built from byte 254 in PortGPS_DataReceived. It updates latitude
    ''' and longitude only and does not set bValid or raise an event. Each message is written to its
    ''' own numbered file and appended to a log per source. It returns True so the silence counter
    ''' resets.
    ''' </summary>
    Private Function ProcessPACKEDGGA(ByVal sPACKEDSentence As String) As Boolean
        Dim lat As Double
        Dim lng As Double
        Dim iC As Integer

        ' Field 1 is the payload after the marker. Its first character's code, iC, names the
        ' source in the output and the log file name.
        sPACKEDSentence = pelritoUtils.getCSVField(1, sPACKEDSentence, ",")
        iC = Asc(sPACKEDSentence.Substring(0, 1))

        ' Characters 6 to 13 and 14 to 21 are digit groups, each divided by 1,000,000 below.
        Dim sLat As String = sPACKEDSentence.Substring(6, 8)
        Dim sLng As String = sPACKEDSentence.Substring(14, 8)

        lat = ToDouble(sLat) / 1000000
        lng = ToDouble(sLng) / 1000000

        ' For example, a latitude group of "30000000" gives 30, then 52 + 30/60 = 52.5. A
        ' longitude group of "15000000" gives 15, then -(1 + 15/60) = -1.25.
        lat = 52 + (lat / 60)
        lng = -(1 + (lng / 60))

        _positionLatest.Longitude = lng
        _positionLatest.Latitude = lat

        AppendLog(1, "SENTANCE:(" & lat.ToString("0.000000") & ":" & lng.ToString("0.000000") & ")")
        If Me.Visible Then
            lblTime.Text = StandardDate(Date.Now, True)
        End If
        Dim sPACKED As String = iC & "," & lat.ToString("0.000000") & "," & lng.ToString("0.000000")

        ' The name comes from the counter, which then advances, so consecutive messages never
        ' overwrite one another within a session.
        Dim sToFile As String = "c:\temp\gartedorHorseData\" & _iMsg & ".TXT"

        _iMsg += 1
        pelritoUtils.WriteCompleteFile(sToFile, sPACKED)

        pelritoUtils.AppendToFile("c:\temp\gartedorHorseData\Serial" & iC.ToString & ".log", pelritoUtils.StandardDate(Date.Now, True) & "," & sPACKED)
        Return True

    End Function
    Private Sub ProcessNMEAother(ByVal sOTHERSentence As String)

    End Sub

    ''' <summary>
    ''' Drains the sentence fields and raises events on the UI thread. The order matters: GST and
    ''' RMC are handled before GGA, so a GGA in the same tick carries their accuracy, speed and
    ''' bearing. It also counts ticks without GPS data and, after 17 in a row, invalidates the fix
    ''' and raises a no-position event.
    ''' </summary>
    Private Sub TimerRaise_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerRaise.Tick
        Static iCountSec As Integer = 0
        ' The timer is stopped while working because the timeout's Application.DoEvents could
        ' otherwise let the next tick re-enter mid-run.
        TimerRaise.Enabled = False

        ' Silence is counted only with a serial GPS port and no simulation. At the 100 ms interval
        ' set by CreateOpenCF, 17 ticks is about 1.7 seconds.
        If Not PortGPS Is Nothing Then
            If TimerSim.Enabled = False Then
                iCountSec += 1
            End If
        End If

        ' Each field is cleared after processing, so a sentence is handled once even if no new
        ' data arrives.
        If gsGSTSentence <> "" Then
            ProcessNMEAGST(gsGSTSentence)
            gsGSTSentence = ""
        End If

        If gsRMCSentence <> "" Then
            ProcessNMEARMC(gsRMCSentence)
            gsRMCSentence = ""
        End If

        ' Laser sentences do not reset the GPS silence counter; they only silence the timeout
        ' beeps.
        If gsPLTITSentence <> "" Then
            ProcessNMEAPLTIT(gsPLTITSentence)
            gsPLTITSentence = ""
            _bTimeOutBeeps = False
        End If

        If gsPTNLASentence <> "" Then
            ProcessNMEAPTNLA(gsPTNLASentence)
            gsPTNLASentence = ""
            _bTimeOutBeeps = False
        End If

        If gsPHGFSentence <> "" Then
            ProcessNMEAPHGF(gsPHGFSentence)
            gsPHGFSentence = ""
            _bTimeOutBeeps = False
        End If
        If gsOTHERLaserSentence <> "" Then
            ProcessNMEAOtherLaser(gsOTHERLaserSentence)
            gsOTHERLaserSentence = ""
            _bTimeOutBeeps = False
        End If

        ' Only a handled GGA or packed line counts as GPS activity. RMC, GST and ZDA alone do not
        ' stop the timeout.
        If gsGGASentence <> "" Then
            If ProcessNMEAGGA(gsGGASentence) = True Then iCountSec = 0
            gsGGASentence = ""
        End If

        If gsPACKEDSentence <> "" Then
            If ProcessPACKEDGGA(gsPACKEDSentence) = True Then iCountSec = 0
            gsPACKEDSentence = ""
        End If

        If gsZDASentence <> "" Then
            ProcessZDA(gsZDASentence)
            gsZDASentence = ""
        End If
        If gsOTHERSentence <> "" Then
            ProcessNMEAother(gsOTHERSentence)
            gsOTHERSentence = ""
        End If

        ' After the timeout the counter restarts, so the no-position event repeats every 17 silent
        ' ticks.
        If iCountSec > 16 Then
            _positionLatest.bValid = False
            RaiseEvent eNewPosition(0, 0, 999)
            ' Six beeps, with DoEvents so the UI keeps painting during them.
            If _bTimeOutBeeps = True Then
                For ii As Integer = 0 To 5
                    Beep()
                    Application.DoEvents()
                Next
            End If

            If Me.Visible Then
                ResetMainUI(0)
            End If
            iCountSec = 0
        End If


        ' Re-enabled unconditionally, so only the stop methods or pelritoRelease halt parsing.
        TimerRaise.Enabled = True
    End Sub

    ''' <summary>
    ''' Appends the received bytes to gsBuffer, one character per byte. It then takes out every
    ''' complete line and files it under the first tag it contains. Text after the last line end
    ''' stays buffered for the next call, and parsing is left to TimerRaise_Tick.
    ''' </summary>
    Private Sub PortGPS_DataReceived() Handles PortGPS.DataReceived
        AppendLog(1, "in")
        Dim i As Integer
        Dim b() As Byte

        Dim iInDex As Integer
        Dim sSentence As String

        Dim cLineEnd As Char

        Try
            b = PortGPS.Input

            AppendLog(1, "Recieved:" & b.Length)
            For i = 0 To b.Length - 1
                ' In packed mode a 254 byte becomes the text marker that the PACKED test below
                ' looks for.
                If _bPACKED = True And b(i) = 254 Then
                    gsBuffer &= "$PACKED,"
                Else
                    gsBuffer &= Chr(b(i))
                End If
            Next i
            AppendLog(1, gsBuffer)

        Catch
            AppendLog(1, "errA")
        End Try

        ' With CR endings, a following LF stays at the front of the next line. The tag tests still
        ' match because they look for the tag anywhere after index 0.
        cLineEnd = vbCr
        If _bPACKED = True Then
            cLineEnd = vbLf
        End If
        iInDex = gsBuffer.IndexOf(cLineEnd)
        Do While iInDex > -1
            sSentence = ""
            If iInDex > -1 Then
                sSentence = gsBuffer.Substring(0, iInDex)
            End If
            AppendLog(1, "sSentence:'" & sSentence & "'")

            Try
                ' The Catch covers a line end that is the last character, leaving the buffer
                ' empty.
                gsBuffer = gsBuffer.Substring(iInDex + 1)
            Catch ex As Exception
                gsBuffer = ""
            End Try

            ' Tags are tested in this order, so a line containing several tags goes to the first
            ' match. A tag found at index 0 does not count.
            If sSentence.IndexOf("GGA") > 0 Then
                gsGGASentence = sSentence
            ElseIf sSentence.IndexOf("PACKED") > 0 Then
                gsPACKEDSentence = sSentence
            ElseIf sSentence.IndexOf("GST") > 0 Then
                gsGSTSentence = sSentence
            ElseIf sSentence.IndexOf("RMC") > 0 Then
                gsRMCSentence = sSentence
            ElseIf sSentence.IndexOf("ZDA") > 0 Then
                gsZDASentence = sSentence
            Else
                ' Unrecognised lines accumulate with their LFs removed until the next tick clears
                ' them.
                gsOTHERSentence &= Replace(sSentence, vbLf, "") & vbCrLf
            End If
            iInDex = gsBuffer.IndexOf(cLineEnd)
        Loop
        AppendLog(1, "out")
    End Sub

    Private Sub PortMisc_DataReceived() Handles PortMisc.DataReceived
        Generic_DataReceived(PortMisc)
    End Sub

    Private Sub PortLaser_DataReceived() Handles PortLaser.DataReceived
        Generic_DataReceived(PortLaser)

    End Sub
    ''' <summary>
    ''' Buffers and splits laser or misc port data the same way as PortGPS_DataReceived, always on
    ''' CR. It files PLTIT, PTNLA and PHGF lines. Anything else becomes the latest "other" line with
    ''' LFs removed, replacing any earlier one not yet processed.
    ''' </summary>
    Private Sub Generic_DataReceived(ByVal myPort As OpenNETCF.IO.Serial.Port)
        AppendLog(2, "LASER in")

        Dim i As Integer
        Dim b() As Byte
        Dim iInDex As Integer
        Dim sSentence As String

        Try
            b = myPort.Input

            AppendLog(2, "LASER Recieved:" & b.Length)
            For i = 0 To b.Length - 1
                gsLaserBuffer &= Chr(b(i))
            Next i
            AppendLog(2, gsLaserBuffer)
        Catch
            AppendLog(2, "errA")
        End Try
        iInDex = gsLaserBuffer.IndexOf(vbCr)
        Do While iInDex > -1
            sSentence = ""
            If iInDex > -1 Then
                sSentence = gsLaserBuffer.Substring(0, iInDex)
            End If
            AppendLog(2, "LASER sSentence:'" & sSentence & "'")

            Try
                gsLaserBuffer = gsLaserBuffer.Substring(iInDex + 1)
            Catch ex As Exception
                gsLaserBuffer = ""
            End Try

            If sSentence.IndexOf("PLTIT") > 0 Then
                gsPLTITSentence = sSentence
            ElseIf sSentence.IndexOf("PTNLA") > 0 Then
                gsPTNLASentence = sSentence
            ElseIf sSentence.IndexOf("PHGF") > 0 Then
                gsPHGFSentence = sSentence
            Else
                gsOTHERLaserSentence = sSentence.Replace(vbLf, "")

            End If
            iInDex = gsLaserBuffer.IndexOf(vbCr)
        Loop

        AppendLog(2, "LASER out")

    End Sub

    ''' <summary>
    ''' Returns grid coordinates with this priority: a valid GNSS fix (converted and remembered),
    ''' then a valid total station position, then the remembered or configured fallback when
    ''' ALWAYSRETURNGPS is set. It returns False only when none applies.
    ''' </summary>
    Public Function pelritoRequestLastENZ(ByRef dX As Double, ByRef dY As Double, ByRef dZ As Double) As Boolean
        If _positionLatest.bValid = True Then
            Dim pt As dPT3d = LatLngToEN(_positionLatest.Latitude, _positionLatest.Longitude, _positionLatest.Altitude)
            dX = pt.X
            dY = pt.Y
            dZ = pt.Z
            _ptLastXYZ = pt
            Return True
        End If

        ' Total station coordinates are already grid values and are not passed through LatLngToEN
        ' or the RTX shift.
        If _positionLatestTS.bValid = True Then
            dX = _positionLatestTS.X
            dY = _positionLatestTS.Y
            dZ = _positionLatestTS.Z
            Return True
        End If

        ' Falls back to the last position this method returned. If none exists yet, the LASTEN
        ' setting "E,N" is used with height 50. For example, "450000,250000" gives (450000,
        ' 250000, 50).
        If _bAlwaysGiveXYZ = True Then
            If _ptLastXYZ.X <= 0 Then
                Dim s As String
                s = GetConfigSetting("LASTEN")
                _ptLastXYZ.X = pelritoUtils.getCSVFieldN(0, s, ",")
                _ptLastXYZ.Y = pelritoUtils.getCSVFieldN(1, s, ",")
                _ptLastXYZ.Z = 50.0
            End If
            dX = _ptLastXYZ.X
            dY = _ptLastXYZ.Y
            dZ = _ptLastXYZ.Z
            Return True

        End If

        Return False
    End Function


    ''' <summary>
    ''' Same pattern as pelritoRequestLastENZ, but a total station position is not consulted. The
    ''' fallback reads LASTLATLNG as "lat,lng" into Y and X, with height 50.
    ''' </summary>
    Public Function pelritoRequestLastLatLng(ByRef dLat As Double, ByRef dLng As Double, ByRef dAlt As Double) As Boolean
        If _positionLatest.bValid = True Then
            dLat = _positionLatest.Latitude
            dLng = _positionLatest.Longitude
            dAlt = _positionLatest.Altitude

            _ptLastLLL.Y = _positionLatest.Latitude
            _ptLastLLL.X = _positionLatest.Longitude
            _ptLastLLL.Z = _positionLatest.Altitude

            Return True
        End If

        If _bAlwaysGiveXYZ = True Then
            ' A latitude of 0 or less counts as unset, so a remembered southern-hemisphere
            ' position is replaced by the config value.
            If _ptLastLLL.Y <= 0 Then
                Dim s As String
                s = GetConfigSetting("LASTLATLNG")
                _ptLastLLL.Y = pelritoUtils.getCSVFieldN(0, s, ",")
                _ptLastLLL.X = pelritoUtils.getCSVFieldN(1, s, ",")
                _ptLastLLL.Z = 50.0
            End If
            dLat = _ptLastLLL.Y
            dLng = _ptLastLLL.X
            dAlt = _ptLastLLL.Z
            Return True
        End If

        Return False
    End Function
    ''' <summary>
    ''' Returns the latest RMC or precision-driver course and speed in metres per second, and False
    ''' when there is no valid GNSS fix.
    ''' </summary>
    Public Function pelritoRequestBrgSpeed(ByRef dBrg As Double, ByRef dSpeed As Double) As Boolean
        If _positionLatest.bValid = False Then
            Return False
        Else
            dBrg = asRads(_positionLatest.bearing)
            dSpeed = _positionLatest.speed
            Return True
        End If
    End Function
    ''' <summary>
    ''' Shows the initialising panel over the tabs until tracking or the laser starts, and sets the
    ''' default settings file path. On a PC it extends the tab area by the navigation panel's height
    ''' and pins that panel to the bottom.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        PanelInit.Top = 0
        PanelInit.BringToFront()
        Dim sDishFile As String = pelritoUtils.GetMyMobileResourcesFile("dish.png")
        If File.Exists(sDishFile) Then
            picGPS.Image = New Bitmap(sDishFile)
        End If


        _sSettingsFile = pelritoUtils.GetMyDaldarixFolder & "\K-NMEAsettings.txt"

        If pelritoUtils.isPC() Then
            myTabContainer.Height += panelPCNav.Height
            panelPCNav.Top = myTabContainer.Top + myTabContainer.Height - (panelPCNav.Height + 8)
        End If

        'sets the hero colour of the initialising label

        Label4.ForeColor = pelritoUtils.GetHeroColor

    End Sub
    ''' <summary>
    ''' Takes effect only if called before pelritoLoadConfig, which is where the file is read.
    ''' </summary>
    Public Sub SetAlternativeConfigFile(ByVal sNewConfig)
        _sSettingsFile = sNewConfig
    End Sub
    ''' <summary>
    ''' Reads the settings into fields and combo boxes. It must run before
    ''' pelritoLoadCoordTransformer, which chooses by the coordinate system read here.
    ''' </summary>
    Public Sub pelritoLoadConfig()
        RestoreSettings()
        If pelritoUtils.isPC() Then
            TabPage3.BackColor = Color.Black
        End If
    End Sub
    ''' <summary>
    ''' The coordsys file holds the settings string saved by lnkCoordSys_Click, passed whole in
    ''' sTransformerData. Load errors are only reported; the transformer stays assigned and takes
    ''' precedence in LatLngToEN.
    ''' </summary>
    Private Sub LoadTrimbleCoordTransformer()
        Dim sTransformerData As String = ""
        Dim sCoordsysFile As String
        sCoordsysFile = pelritoUtils.GetMyDaldarixFolder & "\K-GPScoordsys.dat"

        Try
            ' A fresh transformer is created even if one exists. If construction throws, the field
            ' is left as it was and the sub exits.
            If Not oCoordTransformer Is Nothing Then oCoordTransformer = Nothing
            oCoordTransformer = New CoordinateTransformer
        Catch ex As Exception
            MessageBox.Show("PathfinderTools Transformer not installed")
            Exit Sub
        End Try

        ' Without the settings file the transformer keeps its own defaults and is still used by
        ' LatLngToEN.
        If File.Exists(sCoordsysFile) Then
            Dim oReader As New StreamReader(sCoordsysFile)
            sTransformerData = oReader.ReadToEnd()
            oReader.Close()

            Try
                Dim eErrorCode As CoordinateTransformerErrorCode
                eErrorCode = oCoordTransformer.LoadTransformerSettings(sTransformerData)
                If eErrorCode = CoordinateTransformerErrorCode.ERR_GIS_SRVICE_FILE_CORRUPTED Then
                    MessageBox.Show("Tranformer Failed " & sTransformerData)
                End If
                If eErrorCode = CoordinateTransformerErrorCode.ERR_GIS_SRVICE_MISSING_DEPENDENT_FILE Then
                    MessageBox.Show("3")
                End If
                If eErrorCode = CoordinateTransformerErrorCode.ERR_GIS_SRVICE_MISSING_FILE Then
                    MessageBox.Show("4")
                End If
                If eErrorCode = CoordinateTransformerErrorCode.ERR_INVALID_INPUT Then
                    MessageBox.Show("5")
                End If
                If eErrorCode = CType(4, CoordinateTransformerErrorCode) Then
                    MessageBox.Show("6")
                End If
            Catch ex As Exception
                MessageBox.Show("tpsLoadCoordTransformer: " & sTransformerData)
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Maps the coordinate system name to a numeric system ID for the built-in transformer. The
    ''' first listed name, an empty value or any unknown name gives 1. The grid file under Resources
    ''' is passed for every system ID.
    ''' </summary>
    Private Sub LoadDALDARIXCoordTransformer()
        Dim iSysID As Integer = 1

        ' Each test compares the string and then compares that result with True, so it is an
        ' equality check on the name.
        If _sCoordSys = "integer OSTN02" = True Or _sCoordSys = "" Then
            iSysID = 1
        End If
        If _sCoordSys = "Ireland 1975" = True Then
            iSysID = 2
        End If
        If _sCoordSys = "ITM" = True Then
            iSysID = 3
        End If
        If _sCoordSys = "WGS84" = True Then
            iSysID = 4
        End If

        oPELRITOCoordTransformer = New UKCoordSys
        If oPELRITOCoordTransformer.SetCoordSystem(iSysID, getAppPath() & "\Resources\OSTN02.TRN") = False Then
            MessageBox.Show("OSTN load problem")
        End If

    End Sub
    ''' <summary>
    ''' "&lt;Other&gt;" selects the external transformer; every other name uses the built-in one.
    ''' </summary>
    Public Sub pelritoLoadCoordTransformer()
        If _sCoordSys = "<Other>" Then
            LoadTrimbleCoordTransformer()
        Else
            LoadDALDARIXCoordTransformer()
        End If
    End Sub
    ''' <summary>
    ''' Starts the GPS and swaps the init panel for the tabs, even when StartTracking fails.
    ''' </summary>
    Public Sub pelritoStartTracking()
        StartTracking()
        PanelInit.Visible = False
        myTabContainer.Visible = True
        If pelritoUtils.isPC() Then
            panelPCNav.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Asks the user to confirm pausing or resuming the track log. TOGGLE becomes PAUSE when
    ''' running and STORE when paused. Any command other than PAUSE leads to the resume question. A
    ''' "No" leaves the state unchanged.
    ''' </summary>
    Private Sub ProcessTrackLogCommand(ByVal sCommand As String)
        ' The second test reads the flag as it was, because the first test only changes sCommand.
        If sCommand = "TOGGLE" Then
            If _bPauseTrackLog = False Then sCommand = "PAUSE"
            If _bPauseTrackLog = True Then sCommand = "STORE"
        End If

        If sCommand = "PAUSE" Then
            If MessageBox.Show("Pause Tracklog?", "Mobile", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) <> Windows.Forms.DialogResult.Yes Then
                Exit Sub
            Else
                _bPauseTrackLog = True
            End If
        Else
            If MessageBox.Show("Resume Tracklog?", "Mobile", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) <> Windows.Forms.DialogResult.Yes Then
                Exit Sub
            Else
                _bPauseTrackLog = False
            End If
        End If

    End Sub
    ''' <summary>
    ''' The three reserved words control pausing. Any other string becomes the track log path, and
    ''' an empty string stops logging.
    ''' </summary>
    Public Sub pelritoStartTracklog(ByVal sFile As String)
        If sFile = "PAUSE" Or sFile = "STORE" Or sFile = "TOGGLE" Then
            ProcessTrackLogCommand(sFile)
            Exit Sub
        End If
        _sTrackLog = sFile
    End Sub
    ''' <summary>
    ''' Stops the GPS source. The shared timer keeps running while a laser or misc port still needs
    ''' it.
    ''' </summary>
    Public Sub gartedorStopTracking()
        If PortLaser Is Nothing And PortMisc Is Nothing Then
            TimerRaise.Enabled = False
        End If
        If _bPrecisionSDK = True Then
            timerPrecision.Enabled = False
        Else
            If Not PortGPS Is Nothing Then
                If PortGPS.IsOpen = True Then PortGPS.Close()
                PortGPS = Nothing
            End If
        End If

    End Sub
    ''' <summary>
    ''' Stops both timers and drops the transformers without closing the serial ports. In precision
    ''' mode it writes "EXIT" to the instruction file that SetDriver deletes.
    ''' </summary>
    Public Sub pelritoRelease()
        TimerRaise.Enabled = False
        TimerSim.Enabled = False
        ReleaseResources()
        If _bPrecisionSDK = True Then
            pelritoUtils.WriteCompleteFile(GetTempFolder() & "\GPSstatusInstruction.txt", "EXIT")
        End If

    End Sub
    ''' <summary>
    ''' 1 sets the GPS port, 2 the laser port and 3 the misc port; other values change no port. On a
    ''' PC the interval is set to 200 ms, but the next successful CreateOpenCF sets it back to 100
    ''' ms.
    ''' </summary>
    Public Sub ManualSetPort(ByVal iWhich As Integer, ByVal sPort As String)
        Select Case iWhich
            Case 1
                _sPORT = sPort
            Case 2
                _sPORTLaser = sPort
            Case 3
                _sPORTMisc = sPort
        End Select
        If pelritoUtils.isPC Then
            TimerRaise.Interval = 200
        End If

    End Sub
    ''' <summary>
    ''' The init panel is hidden only when every configured laser and misc port opened.
    ''' </summary>
    Public Sub StartLaser()
        If StartLaserTracking() = True Then
            bLaserON = True
            PanelInit.Visible = False
            myTabContainer.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Mirror of gartedorStopTracking. The shared timer is stopped only when no GPS port is open,
    ''' which includes precision mode.
    ''' </summary>
    Public Sub StopLaser()

        If PortGPS Is Nothing Then
            TimerRaise.Enabled = False
        End If

        If Not PortLaser Is Nothing Then
            If PortLaser.IsOpen = True Then PortLaser.Close()
            PortLaser = Nothing
        End If

        If Not PortMisc Is Nothing Then
            If PortMisc.IsOpen = True Then PortMisc.Close()
            PortMisc = Nothing
        End If


        bLaserON = False
        TimerNMEASend.Enabled = False
    End Sub
    Private _ptSim As New dPT3d(0, 0, 0)
    ''' <summary>
    ''' Writes a moving fake fix into the shared position and raises a fixed event of type 2, 5
    ''' satellites and accuracy 0.8. The labels show fix type 1 and accuracy is left unchanged.
    ''' ProcessNMEAGGA returns early while this runs.
    ''' </summary>
    Private Sub TimerSim_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerSim.Tick
        _positionLatest.bValid = True
        _positionLatest.Latitude = _ptSim.X
        _positionLatest.Longitude = _ptSim.Y
        _positionLatest.Altitude = _ptSim.Z
        _positionLatest.bearing = 45
        _positionLatest.speed = 1
        _positionLatest.hdop = 4
        _positionLatest.NumberOfSatellites = 5
        _positionLatest.timestamp = Date.Now
        If Me.Visible Then
            UpdateMainUI(1)
        End If
        If _sTrackLog <> "" Then
            ' The track log gets a fixed GGA text followed by the simulated point's converted
            ' coordinates.
            LogTrackingMessage("$GPGGA,105846.000,5223.6361,N,00059.4317,W,1,06,3.0,256.7,M,,,,0000*19")
        End If

        ' Each tick moves latitude down and longitude up by 0.000001 degree, about 0.11 m in
        ' latitude.
        _ptSim.X -= 0.000001

        _ptSim.Y += 0.000001
        RaiseEvent eNewPosition(2, 5, 0.8)

    End Sub
    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        SaveSettings()
        MessageBox.Show("Settings Saved. A restart is required")
    End Sub

    Private Sub TabPage3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabPage3.Click

    End Sub

    Private Sub myTabContainer_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles myTabContainer.SelectedIndexChanged
    End Sub

    Private Sub cboCoordSys_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboCoordSys.SelectedIndexChanged

    End Sub
    ''' <summary>
    ''' Empties the coms file after each read so the next tick skips it until new data is written.
    ''' On a PC the file is deleted; elsewhere it is truncated, with failures ignored.
    ''' </summary>
    Private Sub ResetComsFile()
        If pelritoUtils.isPC Then
            pelritoUtils.DeleteFile(_sPrecisionComsFile)
        Else
            Try
                pelritoUtils.WriteCompleteFile(_sPrecisionComsFile, "")
            Catch ex As Exception

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Polls the precision driver's output. On a device after the SDK app is launched it reads the
    ''' clipboard, which is not cleared, so the same text is reprocessed each tick. Otherwise it
    ''' reads and empties the coms file. $TPGPS lines update the GNSS fix and $TPTS lines the total
    ''' station position; any other text is ignored.
    ''' </summary>
    Private Sub timerPrecision_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerPrecision.Tick
        Dim sPrecisionData As String = ""

        If _bUseClipBoard Then
            Try
                sPrecisionData = Clipboard.GetDataObject.GetData(DataFormats.Text)
                If sPrecisionData Is Nothing Then sPrecisionData = ""
                lblEN.Text = sPrecisionData
            Catch ex As Exception
                lblEN.Text = ex.Message
                Beep()
                Beep()
            End Try

        Else
            ' Missing or empty file means no new data this tick.
            If File.Exists(_sPrecisionComsFile) = False Then Exit Sub
            If pelritoUtils.GetFileLength(_sPrecisionComsFile) = 0 Then Exit Sub


            sPrecisionData = pelritoUtils.ReadCompleteFile(_sPrecisionComsFile)
            ResetComsFile()
        End If

        ' $TPGPS fields: 1 fix type, 2 satellites, 3 timestamp, 4 latitude, 5 longitude, 6
        ' altitude, 7 bearing, 8 speed, 9 HDOP, 10 accuracy. Lines with fewer than 11 fields are
        ' ignored.
        If sPrecisionData.StartsWith("$TPGPS") = True Then
            Dim sValues() As String = sPrecisionData.Split(",")

            If sValues.Length < 11 Then
                'Insufficient 
                Exit Sub
            End If

            ' GNSS and total station validity are made exclusive, so pelritoRequestLastENZ reports
            ' the source that spoke last.
            _positionLatest.bValid = True
            _positionLatestTS.bValid = False

            Dim iFix As Integer

            iFix = pelritoUtils.ToInt(sValues(1))
            _positionLatest.NumberOfSatellites = pelritoUtils.ToInt(sValues(2))
            _positionLatest.timestamp = pelritoUtils.ToDate(sValues(3))

            If iFix > 0 Then
                'Diff Fix
                _positionLatest.Latitude = pelritoUtils.ToDouble(sValues(4))
                _positionLatest.Longitude = pelritoUtils.ToDouble(sValues(5))
                _positionLatest.Altitude = pelritoUtils.ToDouble(sValues(6))
                _positionLatest.bearing = pelritoUtils.ToDouble(sValues(7))
                _positionLatest.speed = pelritoUtils.ToDouble(sValues(8))
                _positionLatest.hdop = pelritoUtils.ToDouble(sValues(9))
                _positionLatest.accuracy = pelritoUtils.ToDouble(sValues(10))
                If Me.Visible Then
                    UpdateMainUI(iFix)
                End If
                RaiseEvent eNewPosition(iFix, _positionLatest.NumberOfSatellites, _positionLatest.accuracy)
            Else
                'No fix
                _positionLatest.bValid = False
                ResetMainUI(1)
                RaiseEvent eNewPosition(0, _positionLatest.NumberOfSatellites, 999)
            End If

        ElseIf sPrecisionData.StartsWith("$TPTS") Then

            ' $TPTS fields 1 to 3 are X, Y and Z as grid values.
            Dim sValues() As String = sPrecisionData.Split(",")

            _positionLatestTS.bValid = True
            _positionLatest.bValid = False
            _positionLatestTS.X = pelritoUtils.ToDouble(sValues(1))
            _positionLatestTS.Y = pelritoUtils.ToDouble(sValues(2))
            _positionLatestTS.Z = pelritoUtils.ToDouble(sValues(3))
            ' A negative X is treated as no position. Otherwise the event uses fix type 101 and
            ' 0.005 m accuracy.
            If _positionLatestTS.X < 0 Then
                RaiseEvent eNewPosition(0, 0, 999)
            Else
                RaiseEvent eNewPosition(101, 0, 0.005)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Must be called before pelritoStartTracking. Any value other than "PRECISION" selects the
    ''' serial NMEA port.
    ''' </summary>
    Public Sub SetDriver(ByVal sDriver As String)
        _bPrecisionSDK = False
        _bLocationAPI = False
        lnkPrecision.Visible = False
        If sDriver = "PRECISION" Then
            TabPage1.BackColor = Color.Black
            _bPrecisionSDK = True
            lnkPrecision.Visible = True
            pelritoUtils.DeleteFile(GetTempFolder() & "\GPSstatusInstruction.txt")
            ' The location service app is used only if its executable is installed with the
            ' application.
            If File.Exists(getAppPath() & "\LocationAPI\win10LocationAPI.exe") Then
                _bLocationAPI = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns satellites and HDOP from the latest fix, and False when there is no valid GNSS fix.
    ''' </summary>
    Public Function pelritoRequestSupplementraryAccuracy(ByRef iSats As Integer, ByRef dHDOP As Double) As Boolean
        If _positionLatest.bValid Then
            iSats = _positionLatest.NumberOfSatellites
            dHDOP = _positionLatest.hdop
            Return True
        Else
            Return False
        End If


    End Function
    ''' <summary>
    ''' On a PC it shows the location service app or the precision app. On a device it launches the
    ''' SDK app and switches timerPrecision_Tick to reading the clipboard. Either way the control
    ''' hides itself so the launched app can be seen.
    ''' </summary>
    Private Sub ShowAppropriatePrecisionApp()
        If isPC() Then
            If _bLocationAPI = True Then
                pelritoUtilsMobile.ShowLocationAPIApp()
            Else
                pelritoUtilsMobile.ShowPrecisionApp()
            End If
        Else
            Dim sApp As String = getAppPath() & "\TPSDK\pelritoTPSDK.exe"
            _bUseClipBoard = True
            StartNewApp(sApp, "", True, False, False)
        End If
        Me.Hide()
    End Sub
    Private Sub lnkPrecision_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrecision.Click
        ShowAppropriatePrecisionApp()

    End Sub

    Private Sub Label5_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label5.ParentChanged

    End Sub
    ''' <summary>
    ''' A tap in the left or right tenth of the page moves one tab back or forward, and taps in the
    ''' middle are ignored. iCurrentTab counts from 1, so the new index is iCurrentTab - 1 +
    ''' iAdjust. For example, at 240 wide the zone is 24, so X = 10 goes back and X = 230 goes
    ''' forward.
    ''' </summary>
    Private Sub MoveTab(ByVal iCurrentTab As Integer, ByVal X As Integer)
        Dim iAdjust As Integer = 0
        ' The result of Me.Width / 10 is rounded when stored as Integer.
        Dim iZone As Integer = Me.Width / 10
        If X < iZone Then
            iAdjust = -1
        ElseIf X > (Me.Width - iZone) Then
            iAdjust = 1
        Else
            Exit Sub
        End If
        If iCurrentTab = 1 And iAdjust = -1 Then Exit Sub
        If iCurrentTab = 4 And iAdjust = 1 Then Exit Sub
        myTabContainer.SelectedIndex = iCurrentTab - 1 + iAdjust
    End Sub

    Private Sub TabPage1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TabPage1.MouseUp
        MoveTab(1, e.X)
    End Sub

    Private Sub TabPage2_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TabPage2.MouseUp
        MoveTab(2, e.X)
    End Sub

    Private Sub TabPage3_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TabPage3.MouseUp
        MoveTab(4, e.X)
    End Sub

    Private Sub TabPageLaser_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TabPageLaser.MouseUp
        MoveTab(3, e.X)
    End Sub

    Private Sub lblFix_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblFix.ParentChanged

    End Sub
    ''' <summary>
    ''' Sends one line to the misc port as ASCII with a newline. Callers must make sure PortMisc is
    ''' open, as SendGGAToBluetooth does.
    ''' </summary>
    Private Sub SendNMEA(ByVal sMSG As String)
        AppendLog(2, sMSG)

        sMSG &= Environment.NewLine
        Dim byteNMEA() As Byte
        byteNMEA = System.Text.Encoding.ASCII.GetBytes(sMSG)
        PortMisc.Output = byteNMEA

    End Sub
    ''' <summary>
    ''' Appends "*" and the two-digit uppercase hex XOR of every character. Callers pass the body
    ''' without "$", which is how the NMEA checksum is defined, and prepend "$" afterwards.
    ''' </summary>
    Private Sub AppendChkSum(ByRef sNMEA As String)
        Dim iCheck As Integer = 0
        Dim oCHr As Char
        For ii = 0 To sNMEA.Length - 1
            oCHr = sNMEA.Chars(ii)
            iCheck = iCheck Xor Convert.ToByte(oCHr)
        Next
        sNMEA = sNMEA & "*" & iCheck.ToString("X2")

    End Sub

    ''' <summary>
    ''' Builds a GGA sentence from signed degrees. The sign sets N/S or E/W, the absolute value is
    ''' formatted by degreestoGGA, and the time is the device's local clock. The HDOP, altitude and
    ''' geoid fields are fixed text.
    ''' </summary>
    Private Function GenGGA(ByVal dLat As Double, ByVal dLng As Double, ByVal dAlt As Double, ByVal iFix As Integer, ByVal iSats As Integer) As String

        Dim sLatNS As String = "N"
        Dim sLngNS As String = "E"
        Dim sLatString As String
        Dim sLngString As String
        If dLat < 0 Then
            sLatNS = "S"
            dLat = Math.Abs(dLat)
        End If
        If dLng < 0 Then
            sLngNS = "W"
            dLng = Math.Abs(dLng)
        End If

        sLatString = degreestoGGA(dLat, True)
        sLngString = degreestoGGA(dLng, False)

        '$GPGGA,HHMMSS.SS,DDMM.MMMMM,N,DDDMM.MMMMM,W,1,8,0,404.3,M,-32.2,M,,*7D
        Dim sGGA As String = "GPGGA," & Date.Now.ToString("HHmmss") & "," & sLatString & "," & sLatNS & "," & sLngString & "," & sLngNS & "," & iFix & "," & iSats.ToString("00") & ",0.9,545.4,M,46.9,M,,"

        ' The checksum is taken before "$" is added, so it covers only the body.
        AppendChkSum(sGGA)
        Return "$" & sGGA

    End Function
    ''' <summary>
    ''' Forwards a position to the misc port. Below 100 satellites it sends a GGA from latitude and
    ''' longitude plus a fixed GSA line. A satellite count of 100 or more means dLat, dLng and dAlt
    ''' are coordinates to send as a GPXYZ sentence with 3 decimals and the count less 100. For
    ''' example, 107 is sent as "07".
    ''' </summary>
    Public Sub SendGGAToBluetooth(ByVal dLat As Double, ByVal dLng As Double, ByVal dAlt As Double, ByVal iFix As Integer, ByVal iSats As Integer)
        Beep()
        If PortMisc Is Nothing Then Exit Sub
        If PortMisc.IsOpen = False Then Exit Sub
        If iSats < 100 Then
            Dim s As String = GenGGA(dLat, dLng, dAlt, iFix, iSats)
            SendNMEA(s)
            SendNMEA("$GPGSA,A,3,04,05,,09,12,,,24,,,,,2.5,1.3,2.1*39")

        Else
            iSats -= 100
            Dim sNMEA As String = "GPXYZ," & Date.Now.ToString("HHmmss") & "," & dLat.ToString("0.000") & "," & dLng.ToString("0.000") & "," & dAlt.ToString("0.000") & "," & iFix & "," & iSats.ToString("00")
            AppendChkSum(sNMEA)
            sNMEA = "$" & sNMEA
            SendNMEA(sNMEA)
        End If
        AppendLog(2, "Done")

    End Sub

    ''' <summary>
    ''' Moves to the previous tab, staying at the first one.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If myTabContainer.SelectedIndex > 0 Then
            myTabContainer.SelectedIndex -= 1
        End If
    End Sub

    Private Sub TabPage1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabPage1.Click

    End Sub

    ''' <summary>
    ''' Moves to the next tab, staying at the last one.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If myTabContainer.SelectedIndex < (myTabContainer.TabPages.Count - 1) Then
            myTabContainer.SelectedIndex += 1
        End If
    End Sub
End Class
