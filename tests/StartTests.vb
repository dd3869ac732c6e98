' Jobs 1 to 4: the start, the sim and USB links at start, and panels plugged and unplugged.
Public Class StartTests

    <Fact>
    Public Sub Start_ShowsTheAssemblyVersionAndLinksTheSim()
        Using cockpit As New Cockpit()
            Assert.Equal("Version 1.0.150.2", cockpit.Status("LabelVersion"))
            Assert.StartsWith("SOLRIRIOLink", cockpit.Status("About"))
            Assert.Equal("Connected", cockpit.Status("FSXStat"))
            Assert.Empty(cockpit.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub Start_WithoutTheSim_SaysSoAndRunsOnUnlinked()
        ' With sim:=False the array comparison fails if any dialog besides the not-found message
        ' appears, so this pins the only user-facing complaint to that one.
        Using cockpit As New Cockpit(sim:=False)
            Assert.Equal({"Flight Simulator X not found!"}, cockpit.Dialogs)
            Assert.Equal("Not Connected", cockpit.Status("FSXStat"))
            ' A panel plugged meanwhile has no sim to send its presses to.
            cockpit.Hid("plug D59 2AC")
            cockpit.Hid("2AC 00 C1 04 00 00 00 00 00 00")
            ' Pump(200) gives the report from the plugged panel time to be handled, so the empty
            ' event list shows the press was dropped rather than still pending, and the visible
            ' window shows the app carries on unlinked.
            cockpit.Pump(200)
            Assert.Empty(cockpit.Events())
            Assert.True(cockpit.Window.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub Start_WithoutTheHidLibrary_SaysSoAndCloses()
        Using cockpit As New Cockpit(hid:=False)
            Assert.StartsWith("USB connection error.", cockpit.Dialogs(0))
            ' Asserting on WaitFor requires the window to end up disposed, so the USB error must
            ' also close the app, not only show a dialog.
            Assert.True(cockpit.WaitFor(Function() cockpit.Window.IsDisposed))
        End Using
    End Sub

    <Fact>
    Public Sub Panels_ReadConnectedWhilePlugged()
        Using cockpit As New Cockpit()
            cockpit.Hid("plug D59 2AC")
            cockpit.Hid("plug D59 2AD")
            cockpit.Hid("plug D59 2B0")
            ' Only AudioStat is waited on; PFD and MFD are then read at once, relying on all three
            ' plugs being handled by then.
            Assert.True(cockpit.WaitFor(Function() cockpit.Status("AudioStat") = "Connected"))
            Assert.Equal("Connected", cockpit.Status("PFDStat"))
            Assert.Equal("Connected", cockpit.Status("MFDStat"))
            cockpit.Hid("unplug 2AC")
            cockpit.Hid("unplug 2AD")
            cockpit.Hid("unplug 2B0")
            ' Unplugging mirrors the plug check, again waiting on AudioStat alone.
            Assert.True(cockpit.WaitFor(Function() cockpit.Status("AudioStat") = "Not Connected"))
            Assert.Equal("Not Connected", cockpit.Status("PFDStat"))
            Assert.Equal("Not Connected", cockpit.Status("MFDStat"))
        End Using
    End Sub

    <Fact>
    Public Sub Panels_OfAnotherVendor_ChangeNothing()
        Using cockpit As New Cockpit()
            cockpit.Hid("plug 1234 2AC")
            ' The plug's first field differs from D59, and pumping first means the unchanged PFD
            ' label shows the panel was ignored rather than not yet processed.
            cockpit.Pump(200)
            Assert.Equal("Not Connected", cockpit.Status("PFDStat"))
        End Using
    End Sub
End Class
