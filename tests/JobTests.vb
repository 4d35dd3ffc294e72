' One test for each job of shared/JOBS.md, through the real NmeaGPS as the example host joins it.
Public Class JobTests
    Inherits HostTest

    Const GGA As String = "$GPGGA,124336.00,5222.80836,N,00038.42090,W,4,12,0.9,49.9,M,47.8,M,1.0,0000*66"

    <Test> Public Sub J01_HostTheControl()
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
        Assert.AreEqual({"Coords", "LatLng", "Laser", "Settings"}, oTabs.TabPages.Cast(Of TabPage).Select(Function(p) p.Text).ToArray())
        Assert.IsTrue(Ctl("panelPCNav").Visible)
    End Sub

    <Test> Public Sub J06_TrackNmeaGps()
        Dim sDevice As String = StartHost()
        Feed(sDevice, GGA)
        Assert.IsTrue(WaitForEvent("eNewPosition 4 12 0.02"), String.Join("|", Events()))
        Assert.AreEqual("RTK Fix", Ctl("lblFix").Text)
        Assert.AreEqual("12", Ctl("lblSats").Text)
        Assert.AreEqual("2cm", Ctl("lblAcc").Text)
        StringAssert.IsMatch("^\d{6}\.\d:\d{6}\.\d$", Ctl("lblEN").Text)
        Assert.AreEqual("52.380139:-0.640348", Ctl("lblLatLng").Text)
        Assert.AreEqual("0.9hdop", Ctl("lblQuality").Text)
    End Sub
End Class
