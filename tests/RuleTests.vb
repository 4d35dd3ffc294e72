' The rules, branches and error paths that the jobs rest on, related cases grouped.
Public Class RuleTests
    Inherits HostTest

    ''' <summary>
    ''' Drops every position event, so the laser checks below see only laser and passed-through NMEA
    ''' events.
    ''' </summary>
    Private Function LaserEvents() As List(Of String)
        Return Events().Where(Function(s) Not s.StartsWith("eNewPosition")).ToList()
    End Function

    <Test> Public Sub GgaQualityGivesFixCodesAndDefaultAccuraciesUntilAGst()
        Dim sDevice As String = StartHost()
        ' Each row gives a GGA quality digit, the expected "fix satellites accuracy" event and the
        ' fix label. Quality 5 reports code 3 ("RTK Flt"), and quality 3 reports code 0 with 1
        ' satellite and accuracy 999 ("No Fix").
        Dim sCases(,) As String = {{"1", "1 12 6", "Auto"}, {"2", "2 12 1.1", "Diff"}, {"5", "3 12 0.8", "RTK Flt"}, {"4", "4 12 0.02", "RTK Fix"}, {"3", "0 1 999", "No Fix"}}
        For i As Integer = 0 To sCases.GetUpperBound(0)
            Feed(sDevice, GGA.Replace(",W,4,", ",W," & sCases(i, 0) & ","))
            Assert.IsTrue(WaitForEvent("eNewPosition " & sCases(i, 1)), sCases(i, 0))
            Assert.AreEqual(sCases(i, 2), Ctl("lblFix").Text)
        Next
        ' The 0.3 s pump lets the GST be handled first. The next quality-1 GGA then reports
        ' accuracy 0.05 instead of the default 6.
        Feed(sDevice, "$GPGST,124336.00,0.5,0.03,0.02,45,0.03,0.04,0.05*4F")
        Pump(0.3)
        Feed(sDevice, GGA.Replace(",W,4,", ",W,1,"))
        Assert.IsTrue(WaitForEvent("eNewPosition 1 12 0.05"))
    End Sub

    <Test> Public Sub IncompleteGgaAndShortRmcAreIgnored()
        Dim sDevice As String = StartHost()
        ' The three inputs are a GGA with its last field cut, a GGA without a checksum and an RMC
        ' cut after the speed field.
        For Each sSentence As String In {GGA.Replace(",0000*66", "*66"), GGA.Replace("*66", ""), "$GPRMC,124336.00,A,5222.80836,N,00038.42090,W,10.0"}
            Feed(sDevice, sSentence)
            Pump(0.3)
        Next
        Assert.IsFalse(Events().Any(Function(s) s = "eNewPosition 4 12 0.02"))
        Feed(sDevice, GGA)
        Assert.IsTrue(WaitForEvent("eNewPosition 4 12 0.02"))
        Dim dBrg, dSpeed As Double
        ' The short RMC set no bearing or speed, so both still read zero after the valid GGA.
        Host.GPS.pelritoRequestBrgSpeed(dBrg, dSpeed)
        Assert.AreEqual({0.0, 0.0}, {dBrg, dSpeed})
    End Sub

    <Test> Public Sub LaserSentencesByFieldCountAndForm()
        Dim sLaser As String = NewPty()
        WriteConfig("LASERPORT=" & sLaser)
        StartHost()
        ' These are each too short for their form, and none of them raises any event, not even a
        ' pass-through one.
        For Each sShort As String In {"$PLTIT,HV,1,M,2,D", "$PTNLA,HV,1,M,2,D,3,D", "$PHGF,HVV,1,M,2,D"}
            Feed(sLaser, sShort)
            Pump(0.3)
        Next
        Assert.IsEmpty(LaserEvents())
        ' The second angle comes out as 90 minus its value: 80.0 gives 10 and 70.0 gives 20. Forms
        ' that are not recognised pass through as eNMEAonLaser, and leading text before "$" is cut
        ' off ("xx$FOO,1" becomes "$FOO,1").
        Dim sCases(,) As String = {{"$PTNLA,HV,0,M,45.0,D,80.0,D,7.5,M", "eNewLaser 45 10 7.5"}, {"$PHGF,HVV,0,M,90.0,D,70.0,D,3.25,M", "eNewLaser 90 20 3.25"},
                                   {"$PLTIT,ML,1,2,3,4,5", "eNMEAonLaser $PLTIT,ML,1,2,3,4,5"}, {"$PHGF,XYZ,1,2,3,4,5", "eNMEAonLaser $PHGF,XYZ,1,2,3,4,5"},
                                   {"abc", "eNMEAonLaser abc"}, {"xx$FOO,1", "eNMEAonLaser $FOO,1"}}
        For i As Integer = 0 To sCases.GetUpperBound(0)
            Feed(sLaser, sCases(i, 0))
            Assert.IsTrue(WaitForEvent(sCases(i, 1)), sCases(i, 0))
        Next
    End Sub

    <Test> Public Sub AlwaysReturnGpsFallsBackToTheLastOrConfiguredPoint()
        ' Before any fix, the requests succeed from the configured points, with a height of 50.
        WriteConfig("ALWAYSRETURNGPS=Yes", "LASTEN=500000,200000", "LASTLATLNG=52.5,-1.5")
        Dim sDevice As String = StartHost()
        Dim dX, dY, dZ, dLat, dLng, dAlt, dE, dN, dH As Double
        Assert.IsTrue(Host.GPS.pelritoRequestLastENZ(dX, dY, dZ))
        Assert.AreEqual({500000.0, 200000.0, 50.0}, {dX, dY, dZ})
        Assert.IsTrue(Host.GPS.pelritoRequestLastLatLng(dLat, dLng, dAlt))
        Assert.AreEqual({52.5, -1.5, 50.0}, {dLat, dLng, dAlt})

        Feed(sDevice, GGA)
        Assert.IsTrue(WaitForEvent("eNewPosition 4 12 0.02"))
        Host.GPS.pelritoRequestLastENZ(dE, dN, dH)
        Host.GPS.pelritoRequestLastLatLng(dLat, dLng, dAlt)
        ' A quality-0 GGA does not replace the stored point. ENZ keeps the last fix, and lat/lng
        ' keep the GGA's 5222.80836 N = 52 + 22.80836/60 = 52.380139 and 00038.42090 W =
        ' -38.4209/60 = -0.640348.
        Feed(sDevice, GGA.Replace(",W,4,", ",W,0,"))
        Assert.IsTrue(WaitForEvent("eNewPosition 0 1 999"))
        Assert.IsTrue(Host.GPS.pelritoRequestLastENZ(dX, dY, dZ))
        Assert.AreEqual({dE, dN, dH}, {dX, dY, dZ})
        Assert.IsTrue(Host.GPS.pelritoRequestLastLatLng(dLat, dLng, dAlt))
        Assert.AreEqual({52.380139, -0.640348}, {Math.Round(dLat, 6), Math.Round(dLng, 6)})
        ' Bearing/speed and supplementary accuracy still fail under this setting.
        Assert.IsFalse(Host.GPS.pelritoRequestBrgSpeed(dX, dY))
        Assert.IsFalse(Host.GPS.pelritoRequestSupplementraryAccuracy(0, dX))

        CloseHost()
        ' Without ALWAYSRETURNGPS the same saved points give no answer.
        WriteConfig("LASTEN=500000,200000", "LASTLATLNG=52.5,-1.5")
        StartHost()
        Assert.IsFalse(Host.GPS.pelritoRequestLastENZ(dX, dY, dZ))
        Assert.IsFalse(Host.GPS.pelritoRequestLastLatLng(dLat, dLng, dAlt))
    End Sub

    <Test> Public Sub PrecisionMessagesShortNoFixAndNegativeX()
        StartHost(sDriver:="PRECISION")
        ' The host deletes the file once it has read it. This message lacks the final field, so it
        ' is consumed without an event.
        File.WriteAllText(Temp("Precision.coms"), "$TPGPS,4,14,2026-12-16 10:00:00,52.1,-1.2,100.5,90,0.5,0.7")
        Assert.IsTrue(WaitFor(Function() Not File.Exists(Temp("Precision.coms"))))
        Assert.IsEmpty(Events())
        ' Fix code 0 gives accuracy 999 whatever the last field says.
        File.WriteAllText(Temp("Precision.coms"), "$TPGPS,0,14,2026-12-16 10:00:00,52.1,-1.2,100.5,90,0.5,0.7,0.015")
        Assert.IsTrue(WaitForEvent("eNewPosition 0 14 999"))
        File.WriteAllText(Temp("Precision.coms"), "$TPTS,-1,250456.789,12.345")
        Assert.IsTrue(WaitForEvent("eNewPosition 0 0 999"))
    End Sub

    <Test> Public Sub ToggleAsksToPauseOrToResume()
        Dim sDevice As String = StartHost("WGS84")
        Host.GPS.pelritoStartTracklog(Temp("tracklog.txt"))
        ' Answering No to "Pause Tracklog?" keeps logging, so the GGA adds exactly one line.
        BoxAnswer = DialogResult.No
        Host.GPS.pelritoStartTracklog("TOGGLE")
        Feed(sDevice, GGA)
        Assert.IsTrue(WaitForEvent("eNewPosition 4 12 0.02"))
        Assert.AreEqual(1, File.ReadAllLines(Temp("tracklog.txt")).Length)
        ' Yes pauses logging, so the next toggle asks to resume. Boxes records every prompt in
        ' order.
        BoxAnswer = DialogResult.Yes
        Host.GPS.pelritoStartTracklog("TOGGLE")
        Host.GPS.pelritoStartTracklog("TOGGLE")
        Assert.AreEqual({"Pause Tracklog?", "Pause Tracklog?", "Resume Tracklog?"}, Boxes)
    End Sub

    <Test> Public Sub TabsStopAtTheEdges()
        StartHost()
        Dim oTabs As TabControl = Ctl("myTabContainer")
        ' A release near the left edge moves back a tab and one near the right moves forward, but
        ' never past the first or last index.
        ReleaseAt("TabPage1", 10)
        ReleaseAt("TabPage1", 120)
        CType(Ctl("Button1"), Button).PerformClick()
        Assert.AreEqual(0, oTabs.SelectedIndex)
        oTabs.SelectedIndex = 3
        ReleaseAt("TabPage3", 230)
        CType(Ctl("Button2"), Button).PerformClick()
        Assert.AreEqual(3, oTabs.SelectedIndex)
        ReleaseAt("TabPage3", 10)
        Assert.AreEqual(2, oTabs.SelectedIndex)
        ReleaseAt("TabPageLaser", 230)
        Assert.AreEqual(3, oTabs.SelectedIndex)
    End Sub

    <Test> Public Sub OtherCoordinateSystemThatDoesNotParseIsReported()
        ' With "<Other>" chosen, an unparseable file makes a message box containing "5".
        File.WriteAllText(Daldarix("K-GPScoordsys.dat"), "not a coordinate system")
        StartHost("<Other>")
        Assert.Contains("5", Boxes)
    End Sub
End Class
