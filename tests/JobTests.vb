' One test for each job the control offers, through the real NmeaGPS as the example host joins it.
Public Class JobTests
    Inherits HostTest

    ''' <summary>
    ''' A bare NmeaGPS whose start calls have not been made shows only its initialising panel. The
    ''' host's start sequence then replaces that panel with the tabs and the PC navigation panel.
    ''' </summary>
    <Test> Public Sub HostTheControl()
        Dim oBare As New NmeaGPS
        Using oForm As New Form
            oForm.Controls.Add(oBare)
            oForm.Show()
            Assert.IsTrue(oBare.Controls.Find("PanelInit", True)(0).Visible)
            Assert.AreEqual("Initialising GPS...", oBare.Controls.Find("Label4", True)(0).Text)
            Assert.IsFalse(oBare.Controls.Find("myTabContainer", True)(0).Visible)
        End Using
        StartHost()
        Assert.IsFalse(Ctl("PanelInit").Visible)
        Dim oTabs As TabControl = Ctl("myTabContainer")
        Assert.IsTrue(oTabs.Visible)
        ' The tab titles are checked in page order.
        Assert.AreEqual({"Coords", "LatLng", "Laser", "Settings"}, oTabs.TabPages.Cast(Of TabPage).Select(Function(p) p.Text).ToArray())
        Assert.IsTrue(Ctl("panelPCNav").Visible)
    End Sub

    <Test> Public Sub LoadSettings()
        Dim sLaser As String = NewPty()
        ' The laser port comes from the Daldarix config file, while the GPS port, baud and
        ' coordinate system come from the settings file that StartHost writes.
        WriteConfig("LASERPORT=" & sLaser)
        Dim sDevice As String = StartHost("ITM")
        Assert.AreEqual({sDevice, "9600", "ITM"}, {Ctl("cboPort").Text, Ctl("cboBaud").Text, Ctl("cboCoordSys").Text})
        Feed(sDevice, GGA)
        Feed(sLaser, PLTIT)
        ' Each event line lists fix type, satellites and accuracy. The test GGA has fix 4 and 12
        ' satellites, and it arrives with accuracy 0.02.
        Assert.IsTrue(WaitForEvent("eNewPosition 4 12 0.02"))
        ' The PLTIT fields give horizontal angle 123.4 and slope distance 12.34, and the
        ' sentence's 85.0 degree vertical angle arrives as 5.
        Assert.IsTrue(WaitForEvent("eNewLaser 123.4 5 12.34"))
    End Sub

    <Test> Public Sub NoPortLineGuessesFromTheDeviceModel()
        ' nmea.txt is emptied first so that the later check sees only this run's log lines.
        File.WriteAllText(Temp("nmea.txt"), "")
        StartHostWith("NMEA", "BAUD=4800", "COORDSYS=ITM")
        ' With no PORT line the control tries COM2 at 9600, even though the settings file says
        ' BAUD=4800.
        Assert.Contains("Failed to open NMEA GPS port:COM2", Boxes)
        StringAssert.Contains("Opening Port:COM2-9600", File.ReadAllText(Temp("nmea.txt")))
        CloseHost()
        Dim sLaser As String = NewPty()
        WriteConfig("LASERPORT=" & sLaser)
        Boxes.Clear()
        ' This settings file does not exist, but the same COM2 attempt happens and the laser port
        ' from the config file still works.
        Host = New HostForm(Temp("no-settings-yet.txt"), "NMEA")
        Host.Show()
        Assert.Contains("Failed to open NMEA GPS port:COM2", Boxes)
        Feed(sLaser, PLTIT)
        Assert.IsTrue(WaitForEvent("eNewLaser 123.4 5 12.34"))
    End Sub

    <Test> Public Sub SaveSettings()
        StartHost()
        Ctl("cboPort").Text = "COM5"
        Ctl("cboBaud").Text = "38400"
        Ctl("cboCoordSys").Text = "WGS84"
        Raise("lnkSave", "OnClick", EventArgs.Empty)
        ' The saved file holds the combo box values in this key order, and BAUDLASER keeps its
        ' loaded value.
        Assert.AreEqual({"PORT=COM5", "BAUD=38400", "COORDSYS=WGS84", "BAUDLASER=9600"}, File.ReadAllLines(SettingsFile))
        Assert.Contains("Settings Saved. A restart is required", Boxes)
    End Sub

    ''' <summary>
    ''' Each case gives the expected easting and northing with its own tolerance. Under WGS84 the
    ''' easting and northing are simply the longitude and latitude. The round trip back must agree
    ''' to 1e-6 degrees and 5 cm of height.
    ''' </summary>
    <TestCase("integer OSTN02", 52.658007833, 1.716073972, 108.05, 651411.2, 313180.6, 0.5)>
    <TestCase("Ireland 1975", 53.5, -8.0, 0.0, 200000.0, 250000.0, 100.0)>
    <TestCase("ITM", 53.5, -8.0, 0.0, 600000.0, 750000.0, 0.01)>
    <TestCase("WGS84", 52.5, -1.25, 100.0, -1.25, 52.5, 0.0)>
    Public Sub CoordinateSystem(ByVal sCoordSys As String, ByVal dLat As Double, ByVal dLng As Double, ByVal dAlt As Double, ByVal dE As Double, ByVal dN As Double, ByVal dWithin As Double)
        StartHost(sCoordSys)
        Dim dX, dY, dZ, dLatBack, dLngBack, dAltBack As Double
        Host.GPS.LatLngToEN2(dLat, dLng, dAlt, dX, dY, dZ)
        Assert.AreEqual(dE, dX, dWithin)
        Assert.AreEqual(dN, dY, dWithin)
        Host.GPS.ENToLatLng(dX, dY, dZ, dLatBack, dLngBack, dAltBack)
        Assert.AreEqual(dLat, dLatBack, 0.000001)
        Assert.AreEqual(dLng, dLngBack, 0.000001)
        Assert.AreEqual(dAlt, dAltBack, 0.05)
    End Sub

    <Test> Public Sub MissingGridFileIsReported()
        Dim sGrids As String = getAppPath() & "/Resources/OSTN02.TRN"
        ' The grid file is moved aside to cause the load error. Finally puts it back even if
        ' StartHost throws, so later tests still find it.
        File.Move(sGrids, sGrids & ".away")
        Try
            StartHost()
        Finally
            File.Move(sGrids & ".away", sGrids)
        End Try
        Assert.Contains("OSTN load problem", Boxes)
    End Sub

    <Test> Public Sub PickAnotherCoordinateSystem()
        Dim sDevice As String = StartHost()
        ' InputAnswer is still "" here, so the dialog is answered with an empty WKT, and positions
        ' keep arriving afterwards.
        Raise("lnkCoordSys", "OnClick", EventArgs.Empty)
        Feed(sDevice, GGA)
        Assert.IsTrue(WaitForEvent("eNewPosition 4 12 0.02"))
        Feed(sDevice, GGA)
        Assert.IsTrue(WaitForEvent("eNewPosition 4 12 0.02", 2))
        ' The answer is a WKT taken from the grid file's second line, without its first two
        ' characters. The assertion after the click expects it saved to K-GPScoordsys.dat
        ' unchanged.
        InputAnswer = File.ReadAllLines(getAppPath() & "/Resources/OSTN02.TRN")(1).Substring(2)
        Raise("lnkCoordSys", "OnClick", EventArgs.Empty)
        Assert.AreEqual(InputAnswer, File.ReadAllText(Daldarix("K-GPScoordsys.dat")))
        CloseHost()
        ' "<Other>" makes the control use the saved WKT, which must project the same point as the
        ' "integer OSTN02" case of CoordinateSystem.
        StartHost("<Other>")
        Dim pt As pelritoMaths.dPT3d = Host.GPS.LatLngToEN(52.658007833, 1.716073972, 108.05)
        Assert.AreEqual(651411.2, pt.X, 0.5)
        Assert.AreEqual(313180.6, pt.Y, 0.5)
    End Sub

    <Test> Public Sub TrackNmeaGps()
        Dim sDevice As String = StartHost()
        Feed(sDevice, GGA)
        ' If the wait fails, the assertion message shows every event listed so far.
        Assert.IsTrue(WaitForEvent("eNewPosition 4 12 0.02"), String.Join("|", Events()))
        Assert.AreEqual({"RTK Fix", "12", "2cm"}, {Ctl("lblFix").Text, Ctl("lblSats").Text, Ctl("lblAcc").Text})
        StringAssert.IsMatch("^\d{6}\.\d:\d{6}\.\d$", Ctl("lblEN").Text)
        ' 22.80836 / 60 = 0.380139 gives 52.380139, and 38.42090 / 60 = 0.640348 gives -0.640348
        ' because the sentence says W.
        Assert.AreEqual({"52.380139:-0.640348", "0.9hdop"}, {Ctl("lblLatLng").Text, Ctl("lblQuality").Text})
    End Sub

    <Test> Public Sub AccuracySpeedAndBearing()
        Dim sDevice As String = StartHost()
        ' GST, RMC and GGA go out in one write. With GST present the accuracy becomes 0.05 instead
        ' of the 0.02 that GGA alone gives.
        Feed(sDevice, "$GPGST,124336.00,0.5,0.03,0.02,45,0.03,0.04,0.05*4F", "$GPRMC,124336.00,A,5222.80836,N,00038.42090,W,10.0,45.0,161226,,,A*4B", GGA)
        Assert.IsTrue(WaitForEvent("eNewPosition 4 12 0.05"))
        Assert.AreEqual("5cm", Ctl("lblAcc").Text)
        Dim dBrg, dSpeed As Double
        Assert.IsTrue(Host.GPS.pelritoRequestBrgSpeed(dBrg, dSpeed))
        ' The RMC course of 45 degrees comes back in radians: 45 × pi / 180 = 0.785.
        Assert.AreEqual(0.785, dBrg, 0.001)
        ' The RMC speed of 10 knots comes back in metres per second: 10 × 0.5144 = 5.144.
        Assert.AreEqual(5.144, dSpeed, 0.0001)
    End Sub

    <Test> Public Sub NoFixTimeOutAndPortFailure()
        Dim sDevice As String = StartHost()
        Feed(sDevice, GGA.Replace(",W,4,", ",W,0,"))
        ' A GGA with fix 0 is reported with 1 satellite and accuracy 999, and the grid label shows
        ' dashes.
        Assert.IsTrue(WaitForEvent("eNewPosition 0 1 999"))
        Dim dtNoFix As Date = Date.Now
        Assert.AreEqual({"No Fix", "1", "--", "--:--"}, {Ctl("lblFix").Text, Ctl("lblSats").Text, Ctl("lblAcc").Text, Ctl("lblEN").Text})
        Assert.IsTrue(WaitForEvent("eNewPosition 0 0 999"))
        ' With no further sentences, a second no-fix event with 0 satellites arrives no sooner
        ' than 1.6 seconds after the first.
        Assert.GreaterOrEqual((Date.Now - dtNoFix).TotalSeconds, 1.6)
        CloseHost()
        StartHostWith("NMEA", "PORT=/tmp/nmeatest-none", "COORDSYS=ITM")
        Assert.Contains("Failed to open NMEA GPS port:/tmp/nmeatest-none", Boxes)
        ' A port path that cannot be opened raises both a message box and an $ERR,OPENING text
        ' event.
        Assert.Contains("eNMEAonLaser $ERR,OPENING", Events())
    End Sub

    <Test> Public Sub LogsAndRtxShiftAboveFix2()
        File.WriteAllText(Temp("nmea.txt"), "")
        File.WriteAllText(Temp("GPSQA.txt"), "")
        ' The RTX shift 1,2,3 is added to easting, northing and height when the fix is 4. The fix
        ' 2 sentence below shows it is left off there.
        WriteConfig("APPLYRTXSHIFT=Yes", "RTXSHIFT=1,2,3")
        Dim sDevice As String = StartHost()
        Dim oGrid As New pelritoMaths.UKCoordSys
        ' The expected grid values come from system 1 of the OSTN02 file. The height 97.7 is the
        ' GGA altitude 49.9 plus the geoid separation 47.8.
        oGrid.SetCoordSystem(1, getAppPath() & "/Resources/OSTN02.TRN")
        Dim dE, dN, dZ, dX, dY, dH As Double
        oGrid.LatLngAltToENZ(52 + 22.80836 / 60, -38.4209 / 60, 97.7, dE, dN, dZ)
        Feed(sDevice, GGA)
        Assert.IsTrue(WaitForEvent("eNewPosition 4 12 0.02"))
        Host.GPS.pelritoRequestLastENZ(dX, dY, dH)
        Assert.AreEqual({dE + 1, dN + 2, dZ + 3}, {dX, dY, dH})
        StringAssert.Contains(GGA, File.ReadAllText(Temp("nmea.txt")))
        ' The QA log's last line ends with fix type, accuracy to three places and HDOP.
        StringAssert.IsMatch(",4,0\.020,0\.9$", File.ReadAllLines(Temp("GPSQA.txt")).Last())
        Feed(sDevice, GGA.Replace(",W,4,", ",W,2,"))
        Assert.IsTrue(WaitForEvent("eNewPosition 2 12 1.1"))
        Host.GPS.pelritoRequestLastENZ(dX, dY, dH)
        Assert.AreEqual({dE, dN, dZ}, {dX, dY, dH})
    End Sub

    <Test> Public Sub PackedRecords()
        Dim sDevice As String = StartHost()
        Feed(sDevice, "$PACKED,A000001234567830000000")
        ' The assertions expect the packed record to be written under this fixed folder, which is
        ' removed afterwards so other runs start empty.
        Dim sFolder As String = "c:/temp/gartedorHorseData"
        Assert.IsTrue(WaitFor(Function() File.Exists(sFolder & "/Serial65.log")))
        ' Both the serial log's last line and a .TXT file are expected to carry id 65 with the
        ' position held in the record.
        StringAssert.EndsWith(",65,52.205761,-1.500000", File.ReadAllLines(sFolder & "/Serial65.log").Last())
        Assert.Contains("65,52.205761,-1.500000", Directory.GetFiles(sFolder, "*.TXT").Select(AddressOf File.ReadAllText).ToList())
        Directory.Delete(sFolder, True)
    End Sub

    <Test> Public Sub PrecisionDriver()
        StartHost(sDriver:="PRECISION")
        Assert.IsTrue(Ctl("lnkPrecision").Visible)
        ' With the PRECISION driver, positions arrive as lines written to Precision.coms. The file
        ' is deleted once it has been read.
        File.WriteAllText(Temp("Precision.coms"), "$TPGPS,4,14,2026-12-16 10:00:00,52.1,-1.2,100.5,90,0.5,0.7,0.015")
        Assert.IsTrue(WaitForEvent("eNewPosition 4 14 0.015"))
        Assert.IsFalse(File.Exists(Temp("Precision.coms")))
        File.WriteAllText(Temp("Precision.coms"), "$TPGPS,0,3,2026-12-16 10:00:01,0,0,0,0,0,0,0")
        Assert.IsTrue(WaitForEvent("eNewPosition 0 3 999"))
        Dim dX, dY, dZ As Double
        ' After a fix 0 line, there is no last position to return.
        Assert.IsFalse(Host.GPS.pelritoRequestLastENZ(dX, dY, dZ))
        File.WriteAllText(Temp("Precision.coms"), "$TPTS,500123.456,250456.789,12.345")
        ' A $TPTS line is reported as fix type 101 with accuracy 0.005, and its easting, northing
        ' and height are returned exactly as written.
        Assert.IsTrue(WaitForEvent("eNewPosition 101 0 0.005"))
        Assert.IsTrue(Host.GPS.pelritoRequestLastENZ(dX, dY, dZ))
        Assert.AreEqual({500123.456, 250456.789, 12.345}, {dX, dY, dZ})

        Dim sDriver As String = getAppPath() & "/TPSDK/pelritoTPSDK.exe"
        Directory.CreateDirectory(Path.GetDirectoryName(sDriver))
        ' A shell script placed where ShowPrecisionApp looks creates a marker file, which proves
        ' the link started the program.
        File.WriteAllText(sDriver, "#!/bin/sh" & vbLf & "touch " & Temp("tpsdk-started") & vbLf)
        Process.Start("chmod", "+x " & sDriver).WaitForExit()
        Raise("lnkPrecision", "OnClick", EventArgs.Empty)
        Assert.IsTrue(WaitFor(Function() File.Exists(Temp("tpsdk-started"))))
        Directory.Delete(Path.GetDirectoryName(sDriver), True)
        File.Delete(Temp("tpsdk-started"))
        CloseHost()
        ' Closing the host leaves EXIT in GPSstatusInstruction.txt for the precision program.
        Assert.AreEqual("EXIT", File.ReadAllText(Temp("GPSstatusInstruction.txt")))
    End Sub

    <Test> Public Sub LaserAndMiscPorts()
        Dim sLaser As String = NewPty()
        Dim sMisc As String = NewPty()
        WriteConfig("LASERPORT=" & sLaser, "MISCPORT=" & sMisc)
        ' The job header's EXASCIIFORM value becomes the sentence name for text arriving on the
        ' misc port.
        File.WriteAllText(Daldarix("K-jobheader.txt"), "EXASCIIFORM=CALIPER")
        StartHost()
        Assert.IsTrue(Host.GPS.bLaserON)
        Feed(sLaser, PLTIT)
        Assert.IsTrue(WaitForEvent("eNewLaser 123.4 5 12.34"))
        Assert.AreEqual({"123.4degs 5.0degs", "12.34m", PLTIT}, {Ctl("lblHaVa").Text, Ctl("lblSD").Text, Ctl("lblNMEALaser").Text})
        Feed(sMisc, "123.4mm")
        ' "123.4mm" arrives without its unit, and a line that is already a sentence, such as
        ' "$ABC,1", is passed on whole after the prefix.
        Assert.IsTrue(WaitForEvent("eNMEAonLaser $CALIPER,123.4"))
        Feed(sMisc, "$ABC,1")
        Assert.IsTrue(WaitForEvent("eNMEAonLaser $CALIPER,$ABC,1"))
        Host.GPS.StopLaser()
        Assert.IsFalse(Host.GPS.bLaserON)
    End Sub

    <Test> Public Sub SendAPositionOut()
        Dim sMisc As String = NewPty()
        WriteConfig("MISCPORT=" & sMisc)
        StartHost()
        Dim oSent As New Text.StringBuilder
        ' This thread drains the other end of the misc pty. Read blocks, so the thread is a
        ' background one, and it ends with an IOException when socat is killed.
        Dim oReader As New Threading.Thread(
            Sub()
                Dim b(255) As Byte
                Try
                    Using oFeed As New FileStream(sMisc & "feed", FileMode.Open, FileAccess.Read)
                        Do
                            Dim iCount As Integer = oFeed.Read(b, 0, b.Length)
                            SyncLock oSent
                                oSent.Append(Text.Encoding.ASCII.GetString(b, 0, iCount))
                            End SyncLock
                        Loop
                    End Using
                Catch ex As IOException
                End Try
            End Sub)
        oReader.IsBackground = True
        oReader.Start()
        Pump(0.2)
        ' Across the two calls exactly three lines are expected: a GGA carrying 12 satellites, a
        ' fixed GSA sentence, and an XYZ sentence whose satellite field is 07.
        Host.GPS.SendGGAToBluetooth(52.5, -1.25, 100, 4, 12)
        Host.GPS.SendGGAToBluetooth(52.5, -1.25, 100, 4, 107)
        Dim sLines() As String = {}
        Assert.IsTrue(WaitFor(Function()
                                  SyncLock oSent
                                      sLines = oSent.ToString().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                                  End SyncLock
                                  Return sLines.Length = 3
                              End Function))
        StringAssert.IsMatch("^\$GPGGA,\d{6},5230\.000,N,00115\.000,W,4,12,0\.9,545\.4,M,46\.9,M,,\*[0-9A-F]{2}$", sLines(0))
        Assert.AreEqual("$GPGSA,A,3,04,05,,09,12,,,24,,,,,2.5,1.3,2.1*39", sLines(1))
        StringAssert.IsMatch("^\$GPXYZ,\d{6},52\.500,-1\.250,100\.000,4,07\*[0-9A-F]{2}$", sLines(2))
        For Each sLine As String In {sLines(0), sLines(2)}
            Dim sBody As String = sLine.Substring(1, sLine.IndexOf("*") - 1)
            ' The NMEA checksum is the XOR of every character between $ and *, written as two
            ' upper-case hex digits.
            Assert.AreEqual(sBody.Aggregate(0, Function(i, c) i Xor AscW(c)).ToString("X2"), sLine.Substring(sLine.IndexOf("*") + 1))
        Next
    End Sub

    <Test> Public Sub AskForThePosition()
        Dim sDevice As String = StartHost("WGS84")
        Feed(sDevice, GGA)
        Assert.IsTrue(WaitForEvent("eNewPosition 4 12 0.02"))
        Dim dX, dY, dZ, dLat, dLng, dAlt, dHDOP As Double
        Dim iSats As Integer
        Assert.IsTrue(Host.GPS.pelritoRequestLastENZ(dX, dY, dZ))
        ' Under WGS84 the last ENZ is longitude, latitude and the 97.7 m height, rounded here to
        ' remove floating-point noise.
        Assert.AreEqual({-0.640348, 52.380139, 97.7}, {Math.Round(dX, 6), Math.Round(dY, 6), Math.Round(dZ, 3)})
        Assert.IsTrue(Host.GPS.pelritoRequestLastLatLng(dLat, dLng, dAlt))
        Assert.AreEqual({52.380139, -0.640348, 97.7}, {Math.Round(dLat, 6), Math.Round(dLng, 6), Math.Round(dAlt, 3)})
        Assert.IsTrue(Host.GPS.pelritoRequestSupplementraryAccuracy(iSats, dHDOP))
        Assert.AreEqual({12, 0.9}, {iSats, dHDOP})
    End Sub

    <Test> Public Sub TrackLog()
        Dim sDevice As String = StartHost("WGS84")
        ' A file name starts logging, and "PAUSE" and "STORE" pause and resume it. Each of those
        ' two asks a Yes/No question, which the answerer answers Yes.
        Host.GPS.pelritoStartTracklog(Temp("tracklog.txt"))
        Feed(sDevice, GGA)
        Assert.IsTrue(WaitForEvent("eNewPosition 4 12 0.02"))
        ' Each log line is the raw GGA followed by longitude, latitude and height to three
        ' decimals.
        Assert.AreEqual({GGA & ",-0.640,52.380,97.700"}, File.ReadAllLines(Temp("tracklog.txt")))
        Host.GPS.pelritoStartTracklog("PAUSE")
        Feed(sDevice, GGA)
        Assert.IsTrue(WaitForEvent("eNewPosition 4 12 0.02", 2))
        ' The sentence fed while paused must not add a line.
        Assert.AreEqual(1, File.ReadAllLines(Temp("tracklog.txt")).Count(Function(s) s <> ""))
        Host.GPS.pelritoStartTracklog("STORE")
        Feed(sDevice, GGA)
        Assert.IsTrue(WaitForEvent("eNewPosition 4 12 0.02", 3))
        Assert.AreEqual(2, File.ReadAllLines(Temp("tracklog.txt")).Count(Function(s) s <> ""))
        Assert.AreEqual({"Pause Tracklog?", "Resume Tracklog?"}, Boxes)
    End Sub

    <Test> Public Sub Simulate()
        ' LASTLATLNG is where simulated positions start.
        WriteConfig("LASTLATLNG=52.5,-1.5")
        StartHost()
        Raise("lnkSim", "OnClick", EventArgs.Empty)
        Assert.AreEqual("Turn Off", Ctl("lnkSim").Text)
        ' Simulated positions are reported as fix 2 with 5 satellites and accuracy 0.8.
        Assert.IsTrue(WaitForEvent("eNewPosition 2 5 0.8"))
        Dim dLat, dLng, dAlt As Double
        Assert.IsTrue(Host.GPS.pelritoRequestLastLatLng(dLat, dLng, dAlt))
        Assert.AreEqual(52.5, dLat, 0.001)
        Assert.AreEqual(-1.5, dLng, 0.001)
        Raise("lnkSim", "OnClick", EventArgs.Empty)
        Assert.AreEqual("Turn On", Ctl("lnkSim").Text)
        Dim iSimulated As Integer = Events().Where(Function(s) s = "eNewPosition 2 5 0.8").Count()
        Pump(1.5)
        ' Once simulation is turned off, no further simulated events may appear over 1.5 seconds.
        Assert.AreEqual(iSimulated, Events().Where(Function(s) s = "eNewPosition 2 5 0.8").Count())
    End Sub

    <Test> Public Sub MoveBetweenTabs()
        StartHost()
        Dim oTabs As TabControl = Ctl("myTabContainer")
        CType(Ctl("Button2"), Button).PerformClick()
        Assert.AreEqual(1, oTabs.SelectedIndex)
        CType(Ctl("Button1"), Button).PerformClick()
        Assert.AreEqual(0, oTabs.SelectedIndex)
        ' Releasing the mouse at x 230 on the first page moves to the second, and releasing at x
        ' 10 on the second moves back.
        ReleaseAt("TabPage1", 230)
        Assert.AreEqual(1, oTabs.SelectedIndex)
        ReleaseAt("TabPage2", 10)
        Assert.AreEqual(0, oTabs.SelectedIndex)
    End Sub

    <Test> Public Sub StopReleaseAndChangeAPort()
        StartHost()
        Host.GPS.gartedorStopTracking()
        ' A 2.5 second wait is longer than the no-fix repeat measured in
        ' NoFixTimeOutAndPortFailure, so a stopped control must stay silent through it.
        Assert.IsTrue(NoEventFor(2.5))
        Dim sDevice As String = NewPty()
        ' Port 1 is the GPS port. The new pty takes effect at the next start, and a stop then
        ' start on the same port must reopen it.
        Host.GPS.ManualSetPort(1, sDevice)
        Host.GPS.pelritoStartTracking()
        Feed(sDevice, GGA)
        Assert.IsTrue(WaitForEvent("eNewPosition 4 12 0.02"))
        Host.GPS.gartedorStopTracking()
        Host.GPS.pelritoStartTracking()
        Feed(sDevice, GGA)
        Assert.IsTrue(WaitForEvent("eNewPosition 4 12 0.02", 2))
        ' After release, no events may arrive, even from timers.
        Host.GPS.pelritoRelease()
        Assert.IsTrue(NoEventFor(2.5))
    End Sub
End Class
