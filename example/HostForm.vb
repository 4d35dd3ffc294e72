' The example host: a form that creates the control, sets it going in the order that NmeaGPS's
' summary gives, and lists every position, laser and laser-text event on the form and on standard output.
' Arguments: [settings file] [driver, NMEA unless named].
Public Class HostForm
    Inherits Form

    Public WithEvents GPS As New NmeaGPS
    Public ReadOnly EventList As New ListBox

    Public Sub New(ByVal sSettingsFile As String, ByVal sDriver As String)
        Text = "NmeaGPS example"
        ClientSize = New Size(640, 360)
        EventList.Dock = DockStyle.Fill
        GPS.Dock = DockStyle.Left
        Controls.Add(EventList)
        Controls.Add(GPS)
        If sSettingsFile <> "" Then GPS.SetAlternativeConfigFile(sSettingsFile)
        GPS.pelritoLoadConfig()
        GPS.pelritoLoadCoordTransformer()
        GPS.SetDriver(sDriver)
        GPS.pelritoStartTracking()
        GPS.StartLaser()
    End Sub

    Private Sub List(ByVal s As String)
        Console.WriteLine(s)
        EventList.Items.Add(s)
    End Sub

    Private Sub GPS_eNewPosition(ByVal iFixType As Integer, ByVal iSats As Integer, ByVal dAcc As Double) Handles GPS.eNewPosition
        List("eNewPosition " & iFixType & " " & iSats & " " & dAcc)
    End Sub

    Private Sub GPS_eNewLaser(ByVal dHa As Double, ByVal dVA As Double, ByVal dSD As Double) Handles GPS.eNewLaser
        List("eNewLaser " & dHa & " " & dVA & " " & dSD)
    End Sub

    Private Sub GPS_eNMEAonLaser(ByVal sNMEA As String) Handles GPS.eNMEAonLaser
        List("eNMEAonLaser " & sNMEA)
    End Sub

    Private Sub HostForm_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        GPS.StopLaser()
        GPS.gartedorStopTracking()
        GPS.pelritoRelease()
    End Sub

    Public Shared Sub Main(ByVal args() As String)
        Dim sSettingsFile As String = If(args.Length > 0, args(0), "")
        Dim sDriver As String = If(args.Length > 1, args(1), "NMEA")
        Application.Run(New HostForm(sSettingsFile, sDriver))
    End Sub
End Class
