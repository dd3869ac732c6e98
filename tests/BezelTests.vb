' Jobs 5 and 6: the PFD and MFD bezels drive the sim, and the rules their routines rest on.
Public Class BezelTests
    Const PFD_ID As Integer = &H2AC
    Const MFD_ID As Integer = &H2AD

    <Fact>
    Public Sub Pfd_PressesAndTurnsBecomeSimEvents()
        Using cockpit As New Cockpit()
            cockpit.Sim("HEADING INDICATOR = 271.6")
            cockpit.Hid("plug D59 2AC")
            ' A report line is PID then bytes 0 to 8: byte 1 is C1 and byte 2 is &H10, which must
            ' give TOGGLE_FLIGHT_DIRECTOR.
            cockpit.Hid("2AC 00 C1 10 00 00 00 00 00 00")
            cockpit.WaitFor(Function() cockpit.Events().Length = 1)
            ' A new C1 report replaces the last one, releasing byte 2 and pressing bit &H40 of
            ' byte 6, the heading sync, so 271.6 is sent as 272.
            cockpit.Hid("2AC 00 C1 00 00 00 00 40 00 00")
            cockpit.WaitFor(Function() cockpit.Events().Length = 2)
            ' C1 and C2 reports are stored apart, so C1 is released explicitly before the C2
            ' press.
            cockpit.Hid("2AC 00 C1 00 00 00 00 00 00 00")
            cockpit.Hid("2AC 00 C2 00 00 00 00 04 00 00")
            Assert.True(cockpit.WaitFor(Function() cockpit.Events().Length = 3))
            Assert.Equal({"TOGGLE_FLIGHT_DIRECTOR 0", "HEADING_BUG_SET 272", "COM_RADIO_FRACT_INC 0"}, cockpit.Events())
        End Using
    End Sub

    <Fact>
    Public Sub Mfd_PressesBecomeItsOwnSimEvents()
        Using cockpit As New Cockpit()
            cockpit.Hid("plug D59 2AD")
            cockpit.Hid("2AD 00 C1 10 00 00 00 00 00 00")
            cockpit.WaitFor(Function() cockpit.Events().Length = 1)
            ' Byte 2 &H10 gives TOGGLE_FLIGHT_DIRECTOR on the MFD too; byte 3 &H20 gives its first
            ' softkey, and no dialog may appear.
            cockpit.Hid("2AD 00 C1 00 20 00 00 00 00 00")
            Assert.True(cockpit.WaitFor(Function() cockpit.Events().Length = 2))
            Assert.Equal({"TOGGLE_FLIGHT_DIRECTOR 0", "G1000_MFD_SOFTKEY1 0"}, cockpit.Events())
            Assert.Empty(cockpit.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub KnobDecoder_TakesABaselineThenTurnsUnderTenStepsAndRollsOverFromTen()
        Using cockpit As New Cockpit()
            Dim pfd As PFD = cockpit.Bezel(PFD_ID)
            ' The heading knob is byte 6 of the &HC3 packet, halved: 100 is step 50.
            cockpit.Tick(pfd, PFD_ID, &HC3, 0, 0, 0, 0, 100, 0, 0)
            Assert.Empty(cockpit.Events())
            ' In steps: 50 is the baseline; 53 is +3, an increase; 127 is +74, ten or more, so a
            ' roll-over read as a decrease; 125 is -2, a decrease; 0 is -125, a roll-over read as
            ' an increase. Each tick sends one event however far the knob moved.
            cockpit.Tick(pfd, PFD_ID, &HC3, 0, 0, 0, 0, 106, 0, 0)
            cockpit.Tick(pfd, PFD_ID, &HC3, 0, 0, 0, 0, 254, 0, 0)
            cockpit.Tick(pfd, PFD_ID, &HC3, 0, 0, 0, 0, 250, 0, 0)
            cockpit.Tick(pfd, PFD_ID, &HC3, 0, 0, 0, 0, 0, 0, 0)
            Assert.Equal({"HEADING_BUG_INC 0", "HEADING_BUG_DEC 0", "HEADING_BUG_DEC 0", "HEADING_BUG_INC 0"}, cockpit.Events())
        End Using
    End Sub

    <Fact>
    Public Sub RadioPush_SwitchesBetweenRadiosOneAndTwo_AndTheSwapFollows()
        Using cockpit As New Cockpit()
            Dim pfd As PFD = cockpit.Bezel(PFD_ID)
            ' A baseline with nothing held; each later tick changes its bits, so every set bit is
            ' a fresh press, and the sixth tick holds buttons in two different bytes at once.
            cockpit.Tick(pfd, PFD_ID, &HC1, 0, 0, 0, 0, 0)
            cockpit.Tick(pfd, PFD_ID, &HC1, 0, 0, 0, 2, 0)
            cockpit.Tick(pfd, PFD_ID, &HC1, 0, &H10, 0, 0, 0)
            cockpit.Tick(pfd, PFD_ID, &HC1, 0, 0, 0, 0, 4)
            cockpit.Tick(pfd, PFD_ID, &HC1, 0, 0, 0, 0, 1)
            cockpit.Tick(pfd, PFD_ID, &HC1, 0, &H10, 0, 2, 0)
            cockpit.Tick(pfd, PFD_ID, &HC1, 0, 0, 0, 0, 4)
            cockpit.Tick(pfd, PFD_ID, &HC1, 0, 0, 0, 2, 0)
            Assert.Equal({"COM_STBY_RADIO_SWAP 0", "NAV1_RADIO_SWAP 0", "NAV2_RADIO_SWAP 0", "COM2_RADIO_SWAP 0", "COM_STBY_RADIO_SWAP 0"}, cockpit.Events())
        End Using
    End Sub

    <Fact>
    Public Sub AltitudeKnobs_AddBothStepsToTheSimsTarget_ClampAtZero_OneEventATick()
        Using cockpit As New Cockpit()
            Dim pfd As PFD = cockpit.Bezel(PFD_ID)
            cockpit.Tick(pfd, PFD_ID, &HC2, 0, 0, 0, 0, 0, 0, 0)
            cockpit.Sim("AUTOPILOT ALTITUDE LOCK VAR = 4000")
            ' Byte 4 (100 ft) and byte 5 (1000 ft) both move one step up: 4000 + 100 + 1000 gives
            ' 5100, sent as one event.
            cockpit.Tick(pfd, PFD_ID, &HC2, 0, 0, 2, 2, 0, 0, 0)
            cockpit.Sim("AUTOPILOT ALTITUDE LOCK VAR = 500")
            ' 100 ft up, then 1000 ft down: 600, then -400, clamped to 0.
            cockpit.Tick(pfd, PFD_ID, &HC2, 0, 0, 4, 0, 0, 0, 0)
            ' A roll-over of the 1000 ft knob from step 0 to 127 is a decrease.
            cockpit.Sim("AUTOPILOT ALTITUDE LOCK VAR = 2500")
            ' The target starts from the sim's 2500, not from what was sent before; byte 4 is
            ' unchanged, so only the -1000 counts.
            cockpit.Tick(pfd, PFD_ID, &HC2, 0, 0, 4, 254, 0, 0, 0)
            Assert.Equal({"AP_ALT_VAR_SET_ENGLISH 5100", "AP_ALT_VAR_SET_ENGLISH 0", "AP_ALT_VAR_SET_ENGLISH 1500"}, cockpit.Events())
        End Using
    End Sub

    <Fact>
    Public Sub Syncs_SendTheSimsHeadingAndRadial()
        Using cockpit As New Cockpit()
            Dim pfd As PFD = cockpit.Bezel(PFD_ID)
            ' Baseline; the sync bits &H40 and &H08 of byte 6 then come in separate ticks, each a
            ' fresh press, and the values go out rounded: 271.6 as 272, 123.4 as 123.
            cockpit.Tick(pfd, PFD_ID, &HC1, 0, 0, 0, 0, 0)
            cockpit.Sim("HEADING INDICATOR = 271.6")
            cockpit.Sim("NAV RADIAL:1 = 123.4")
            cockpit.Tick(pfd, PFD_ID, &HC1, 0, 0, 0, 0, &H40)
            cockpit.Tick(pfd, PFD_ID, &HC1, 0, 0, 0, 0, &H8)
            Assert.Equal({"HEADING_BUG_SET 272", "VOR1_SET 123"}, cockpit.Events())
        End Using
    End Sub

    <Fact>
    Public Sub MfdNoseButtons_MoveTheAltitudeTargetBy100Feet()
        Using cockpit As New Cockpit()
            Dim mfd As PFD = cockpit.Bezel(MFD_ID)
            cockpit.Sim("AUTOPILOT ALTITUDE LOCK VAR = 3000")
            ' Byte 3 &H02 lowers and &H08 raises the target by 100 ft from the sim's value.
            cockpit.Tick(mfd, MFD_ID, &HC1, 0, 2, 0, 0, 0)
            cockpit.Tick(mfd, MFD_ID, &HC1, 0, 8, 0, 0, 0)
            cockpit.Sim("AUTOPILOT ALTITUDE LOCK VAR = 0")
            ' 0 - 100 is sent as 0, clamped at zero as with the knobs.
            cockpit.Tick(mfd, MFD_ID, &HC1, 0, 2, 0, 0, 0)
            Assert.Equal({"AP_ALT_VAR_SET_ENGLISH 2900", "AP_ALT_VAR_SET_ENGLISH 3000", "AP_ALT_VAR_SET_ENGLISH 0"}, cockpit.Events())
        End Using
    End Sub

    <Fact>
    Public Sub PacketParsing_OnePressPerHold_AndNoneForTwoButtonsInOneByte()
        Dim pfd As New PFD(PFD_ID)
        Try
            ' Bit &H04 of byte 2 and bit &H40 of byte 6 set AP and SSynchro; 250 ms matches the
            ' lockout wait in Cockpit.Tick.
            Dim press As Byte() = {0, &HC1, 4, 0, 0, 0, &H40, 0, 0}
            pfd.BufferIn = press
            Threading.Thread.Sleep(250)
            Assert.True(pfd.AP)
            Assert.True(pfd.SSynchro)
            pfd.AP = False
            pfd.SSynchro = False
            ' The same packet again without a release is the same hold, so neither flag comes
            ' back.
            pfd.BufferIn = press
            Threading.Thread.Sleep(250)
            Assert.False(pfd.AP)
            Assert.False(pfd.SSynchro)
            ' &H0C sets bits &H04 and &H08 of byte 2; with two buttons in one byte neither AP nor
            ' HDG may be set.
            pfd.BufferIn = New Byte() {0, &HC1, &HC, 0, 0, 0, 0, 0, 0}
            Threading.Thread.Sleep(250)
            Assert.False(pfd.AP)
            Assert.False(pfd.HDG)
            pfd.BufferIn = New Byte() {}
        Finally
            pfd.Halt()
        End Try
    End Sub
End Class
