' What the tests share: the example host around the real control, socat pseudo-terminal pairs, the
' settings, config and job header files, a pump for the Forms timers and an answerer for the dialogs.
Public MustInherit Class HostTest
    Protected Const GGA As String = "$GPGGA,124336.00,5222.80836,N,00038.42090,W,4,12,0.9,49.9,M,47.8,M,1.0,0000*66"
    Protected Const PLTIT As String = "$PLTIT,HV,12.34,M,123.4,D,85.0,D,12.29,M*52"
    Private Shared _iPty As Integer
    Protected Host As HostForm
    Protected ReadOnly Boxes As New List(Of String)
    Protected BoxAnswer As DialogResult = DialogResult.Yes
    Protected InputAnswer As String = ""
    Protected ReadOnly SettingsFile As String = Temp("nmea-test-settings.txt")
    Private ReadOnly _oSocats As New List(Of Process)
    Private WithEvents _oAnswerer As New Timer With {.Interval = 100}

    <SetUp> Public Sub StartAnswering()
        Boxes.Clear()
        BoxAnswer = DialogResult.Yes
        _oAnswerer.Start()
    End Sub

    <TearDown> Public Sub CleanUp()
        If Host IsNot Nothing Then CloseHost()
        _oAnswerer.Stop()
        For Each oSocat As Process In _oSocats
            If Not oSocat.HasExited Then oSocat.Kill()
        Next
        For Each sLink As String In Directory.GetFiles("/tmp", "nmeatest" & Process.GetCurrentProcess().Id & "_*")
            File.Delete(sLink)
        Next
        For Each sFile As String In {SettingsFile, Daldarix("K-config.txt"), Daldarix("K-jobheader.txt"), Daldarix("K-GPScoordsys.dat"), Temp("tracklog.txt"),
                                    Temp("nmea.txt"), Temp("nmeaLaser.txt"), Temp("GPSQA.txt"), Temp("Precision.coms"), Temp("GPSstatusInstruction.txt")}
            File.Delete(sFile)
        Next
    End Sub

    Protected Shared Function Daldarix(ByVal sName As String) As String
        Return Path.Combine(GetMyDaldarixFolder(), sName)
    End Function

    Protected Shared Function Temp(ByVal sName As String) As String
        Return Path.Combine(GetTempFolder(), sName)
    End Function

    ''' <summary>
    ''' Closes each message box with BoxAnswer, noting its text, and answers an input box with InputAnswer.
    ''' </summary>
    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs) Handles _oAnswerer.Tick
        For Each oForm As Form In Application.OpenForms.Cast(Of Form).ToList()
            If oForm.GetType().Name = "MessageBoxForm" Then
                Boxes.Add(oForm.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oForm))
                oForm.DialogResult = BoxAnswer
            ElseIf oForm.Controls.OfType(Of TextBox).Any() Then
                oForm.Controls.OfType(Of TextBox).First().Text = InputAnswer
                oForm.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
            End If
        Next
    End Sub

    Protected Shared Function WaitFor(ByVal bDone As Func(Of Boolean), Optional ByVal dSecs As Double = 5) As Boolean
        Dim dtEnd As Date = Date.Now.AddSeconds(dSecs)
        Do Until bDone()
            If Date.Now > dtEnd Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

    Protected Shared Sub Pump(ByVal dSecs As Double)
        WaitFor(Function() False, dSecs)
    End Sub

    ''' <summary>
    ''' A socat pair: the control opens the device returned; what Feed writes to its other end arrives there.
    ''' </summary>
    Protected Function NewPty() As String
        _iPty += 1
        Dim sDevice As String = "/tmp/nmeatest" & Process.GetCurrentProcess().Id & "_" & _iPty
        _oSocats.Add(Process.Start("socat", "pty,raw,echo=0,link=" & sDevice & " pty,raw,echo=0,link=" & sDevice & "feed"))
        WaitFor(Function() File.Exists(sDevice & "feed"))
        Return sDevice
    End Function

    Protected Shared Sub Feed(ByVal sDevice As String, ParamArray sLines() As String)
        Using oFeed As New FileStream(sDevice & "feed", FileMode.Open, FileAccess.Write)
            Dim b() As Byte = Text.Encoding.ASCII.GetBytes(String.Join(vbCrLf, sLines) & vbCrLf)
            oFeed.Write(b, 0, b.Length)
        End Using
    End Sub

    Protected Shared Sub WriteConfig(ParamArray sLines() As String)
        File.WriteAllLines(Daldarix("K-config.txt"), sLines)
    End Sub

    ''' <summary>
    ''' The example host with the given settings, shown.
    ''' </summary>
    Protected Sub StartHostWith(ByVal sDriver As String, ParamArray sSettings() As String)
        File.WriteAllLines(SettingsFile, sSettings)
        Host = New HostForm(SettingsFile, sDriver)
        Host.Show()
        Pump(0.2)
    End Sub

    ''' <summary>
    ''' The example host on a new pty with the given coordinate system; returns the GPS device.
    ''' </summary>
    Protected Function StartHost(Optional ByVal sCoordSys As String = "integer OSTN02", Optional ByVal sDriver As String = "NMEA") As String
        Dim sDevice As String = NewPty()
        StartHostWith(sDriver, "PORT=" & sDevice, "BAUD=9600", "COORDSYS=" & sCoordSys, "BAUDLASER=9600")
        Return sDevice
    End Function

    Protected Sub CloseHost()
        Host.Close()
        Host = Nothing
    End Sub

    Protected Function Events() As List(Of String)
        Return Host.EventList.Items.Cast(Of String).Select(Function(s) s.Replace(vbLf, "")).ToList()
    End Function

    Protected Function WaitForEvent(ByVal sEvent As String, Optional ByVal iTimes As Integer = 1) As Boolean
        Return WaitFor(Function() Events().Where(Function(s) s = sEvent).Count() >= iTimes)
    End Function

    ''' <summary>
    ''' True when nothing new is listed while the Forms timers run for dSecs.
    ''' </summary>
    Protected Function NoEventFor(ByVal dSecs As Double) As Boolean
        Dim iCount As Integer = Events().Count
        Pump(dSecs)
        Return Events().Count = iCount
    End Function

    Protected Function Ctl(ByVal sName As String) As Control
        Return Host.GPS.Controls.Find(sName, True)(0)
    End Function

    ''' <summary>
    ''' Raises a control's protected event method, as a click or a mouse release would.
    ''' </summary>
    Protected Sub Raise(ByVal sName As String, ByVal sMethod As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(sMethod, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Ctl(sName), {e})
        Pump(0.2)
    End Sub

    Protected Sub ReleaseAt(ByVal sTab As String, ByVal iX As Integer)
        Raise(sTab, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, iX, 10, 0))
    End Sub
End Class
