' Jobs 7 to 10: the audio panel's buttons and lamps, the sim's messages and closing the window,
' then the rules they rest on.
Public Class AudioTests
    ''' <summary>
    ''' Kind C2 with every button byte zero; it replaces the stored C2 report of PID 2B0, so later
    ''' answers to the panel show no button held.
    ''' </summary>
    Const RELEASED As String = "2B0 00 C2 00 00 00 00 00 00 00"

    ''' <summary>
    ''' Searches all output printed since the test began, for up to 3 s, for a write to 2B0 whose
    ''' byte 1 is 01 and whose bytes 2 to 4 equal frame.
    ''' </summary>
    Private Shared Function Lamps(ByVal cockpit As Cockpit, ByVal frame As String) As Boolean
        Return cockpit.WaitFor(Function() cockpit.Output().Contains("write 2B0 00 01 " & frame & " 00 00 00 00"))
    End Function

    ''' <summary>
    ''' Holds a button until the events sent reach the expected count, or for 200 ms where no count
    ''' is given, then releases it.
    ''' </summary>
    Private Shared Sub Press(ByVal cockpit As Cockpit, ByVal report As String, Optional ByVal events As Integer = -1)
        cockpit.Hid(report)
        If events < 0 Then cockpit.Pump(200) Else cockpit.WaitFor(Function() cockpit.Events().Length = events)
        cockpit.Hid(RELEASED)
    End Sub

    <Fact>
    Public Sub Buttons_BecomeSimEvents()
        Using cockpit As New Cockpit()
            cockpit.Hid("plug D59 2B0")
            Press(cockpit, "2B0 00 C2 01 00 00 00 00 00 00", 1)
            Press(cockpit, "2B0 00 C2 20 00 00 00 00 00 00", 2)
            Press(cockpit, "2B0 00 C2 00 01 00 00 00 00 00", 3)
            Press(cockpit, "2B0 00 C2 00 00 00 01 00 00 00", 4)
            ' Each Press waits for one more event, so the list is in press order, and every event
            ' carries data 0.
            Assert.Equal({"COM1_TRANSMIT_SELECT 0", "MARKER_SOUND_TOGGLE 0", "RADIO_DME1_IDENT_TOGGLE 0", "RADIO_VOR2_IDENT_TOGGLE 0"}, cockpit.Events())
        End Using
    End Sub

    <Fact>
    Public Sub SimSounds_LightTheLampsAndPutThemOut()
        Using cockpit As New Cockpit()
            cockpit.Hid("plug D59 2B0")
            cockpit.Sim("COM TRANSMIT:1 = 1")
            cockpit.Sim("NAV SOUND:1 = 1")
            Assert.True(Lamps(cockpit, "88 08 04"))
            cockpit.Sim("COM TRANSMIT:1 = 0")
            cockpit.Sim("NAV SOUND:1 = 0")
            Assert.True(Lamps(cockpit, "80 00 00"))
        End Using
    End Sub

    <Fact>
    Public Sub SimQuitting_ClosesTheWindow()
        Using cockpit As New Cockpit()
            cockpit.Sim("quit")
            Assert.True(cockpit.WaitFor(Function() cockpit.Window.IsDisposed))
        End Using
    End Sub

    <Fact>
    Public Sub SimException_IsShown()
        Using cockpit As New Cockpit()
            ' Raised as OnRecvException with dwException 5; Cockpit's 50 ms timer closes the
            ' dialog and records its text, which must equal this string exactly.
            cockpit.Sim("exception 5")
            Assert.True(cockpit.WaitFor(Function() cockpit.Dialogs.Contains("Exception : 5")))
        End Using
    End Sub

    <Fact>
    Public Sub ClosingTheWindow_HaltsEveryPanelsThreads()
        Using cockpit As New Cockpit()
            cockpit.Hid("plug D59 2AC")
            cockpit.Hid("plug D59 2AD")
            cockpit.Hid("plug D59 2B0")
            Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
            Dim threads As New List(Of Threading.Thread)
            For Each panel As String In {"PFD1", "MFD1", "AUD"}
                ' Reads the form's private PFD1, MFD1 and AUD fields, then collects each
                ' non-public instance field of type Thread from each panel object.
                Dim value As Object = GetType(SOLRIRIOForm).GetField(panel, flags).GetValue(cockpit.Window)
                For Each field As Reflection.FieldInfo In value.GetType().GetFields(flags)
                    If field.FieldType Is GetType(Threading.Thread) Then threads.Add(CType(field.GetValue(value), Threading.Thread))
                Next
            Next
            Assert.Equal(6, threads.Count)
            cockpit.Window.Close()
            Assert.True(cockpit.WaitFor(Function() threads.All(Function(thread) Not thread.IsAlive)))
        End Using
    End Sub

    <Fact>
    Public Sub TransmitLatch_Com2WinsATie_KeepsWhenNeither_AndGatesTheComButtons()
        Const COM1 As String = "2B0 00 C2 00 20 00 00 00 00 00"
        Const COM2 As String = "2B0 00 C2 00 00 01 00 00 00 00"
        Using cockpit As New Cockpit()
            cockpit.Hid("plug D59 2B0")
            ' Nothing latched yet: neither COM button sends.
            Press(cockpit, COM1)
            Press(cockpit, COM2)
            cockpit.Sim("COM TRANSMIT:1 = 1")
            cockpit.Sim("COM TRANSMIT:2 = 1")
            ' Both transmit: COM2 is latched, so only COM1 toggles receive-all.
            Press(cockpit, COM2)
            Assert.Empty(cockpit.Events())
            Press(cockpit, COM1, 1)
            ' COM2 drops first, so one frame has only COM1 transmitting, which latches it before
            ' neither transmits.
            cockpit.Sim("COM TRANSMIT:2 = 0")
            cockpit.Sim("COM TRANSMIT:1 = 0")
            ' Neither transmits: COM1, latched last, stays latched.
            Press(cockpit, COM1)
            Assert.Single(cockpit.Events())
            Press(cockpit, COM2, 2)
            ' Both presses that sent an event were on the radio not latched, each as
            ' COM_RECEIVE_ALL_TOGGLE with data 1.
            Assert.Equal({"COM_RECEIVE_ALL_TOGGLE 1", "COM_RECEIVE_ALL_TOGGLE 1"}, cockpit.Events())
        End Using
    End Sub

    <Fact>
    Public Sub LampFrame_HasEachLampsBit_AndReceiveAllOnlyTurnsComLampsOn()
        Using cockpit As New Cockpit()
            cockpit.Hid("plug D59 2B0")
            For Each sound As String In {"COM TRANSMIT:1", "COM TRANSMIT:2", "DME SOUND", "NAV SOUND:1", "NAV SOUND:2", "MARKER SOUND"}
                cockpit.Sim(sound & " = 1")
            Next
            ' All six on; the later frames differ from this one by 02 in the first byte when COM
            ' TRANSMIT:2 goes off, and by 10 in the third byte once receive-all also goes off.
            Assert.True(Lamps(cockpit, "8A 68 16"))
            cockpit.Sim("COM TRANSMIT:2 = 0")
            cockpit.Sim("COM RECIEVE ALL = 1")
            Assert.True(Lamps(cockpit, "88 68 16"))
            cockpit.Sim("COM RECIEVE ALL = 0")
            Assert.True(Lamps(cockpit, "88 68 06"))
        End Using
    End Sub

    <Fact>
    Public Sub AudioButtons_OnePressPerHold_AndNoneForTwoButtonsInOneByte()
        ' The panel is used alone, without the window; each 100 ms sleep gives it time to take up
        ' BufferIn before its flags are read.
        Dim panel As New Audio()
        Try
            panel.BufferIn = New Byte() {0, &HC2, &H20, 0, 0, 0, 0, 0, 0}
            Threading.Thread.Sleep(100)
            Assert.True(panel.SMkr)
            ' Cleared by hand while the same packet stays in BufferIn; it must not be set again,
            ' since the button was never released.
            panel.SMkr = False
            Threading.Thread.Sleep(100)
            Assert.False(panel.SMkr)
            ' &H21 adds bit &H01 to the marker bit &H20 in the same byte; with two buttons in one
            ' byte neither SMkr nor SMicCom1 may be set.
            panel.BufferIn = New Byte() {0, &HC2, &H21, 0, 0, 0, 0, 0, 0}
            Threading.Thread.Sleep(100)
            Assert.False(panel.SMkr)
            Assert.False(panel.SMicCom1)
            panel.BufferIn = New Byte() {}
        Finally
            ' In Finally, so Halt runs even when an assertion fails.
            panel.Halt()
        End Try
    End Sub
End Class
