Imports System.Runtime.InteropServices
Imports Microsoft.FlightSimulator.SimConnect

Public Class SOLRIRIOForm
    ''' <summary>
    ''' These four events are raised from DefWndProc on device messages and handled by this form
    ''' itself. The Integer is the device handle taken from LParam.
    ''' </summary>
    Public Event OnDevicePlugged(ByVal DeviceHandle As Integer)

    Public Event OnDeviceUnPlugged(ByVal DeviceHandle As Integer)

    Public Event OnDeviceChange(ByVal DeviceHandle As Integer)

    Public Event OnDeviceRead(ByVal DeviceHandle As Integer)

    ''' <summary>
    ''' This stays Nothing if the simulator was not running at start-up, and is set back to Nothing
    ''' when the sim quits.
    ''' </summary>
    Private Fsx_SimConnect As SimConnect
    ''' <summary>
    ''' SimConnect posts this message (WM_USER + 2, 0x402) to the form when data is waiting.
    ''' DefWndProc must test the same value that is passed to the SimConnect constructor.
    ''' </summary>
    Const WM_USER_SIMCONNECT As Integer = &H400 + 2
    ''' <summary>
    ''' PFD1 and MFD1 share one panel class and are told apart by the product ID passed when they
    ''' are created. Each is Nothing until its panel is plugged, and the timer skips a panel whose
    ''' object is Nothing.
    ''' </summary>
    Private PFD1 As SOLRIRIO.PFD
    Private MFD1 As SOLRIRIO.PFD
    Private AUD As SOLRIRIO.Audio
    ''' <summary>
    ''' HeadingRef, AP_Alt_Ref and OBS1Ref are overwritten on every sim frame by the data callback.
    ''' They are 0 until the first frame arrives, so a sync pressed before then sends 0.
    ''' </summary>
    Private HeadingRef As Double
    Private AP_Alt_Ref As Double
    Private OBS1Ref As Double
    ''' <summary>
    ''' These hold the latched transmit state. They are set from COM TRANSMIT in the data callback
    ''' and read by Process_Audio. Once either has been set, at most one of the two is True.
    ''' </summary>
    Private C1trans As Boolean = False
    Private C2trans As Boolean = False

#Region "Definitions"
    ''' <summary>
    ''' Every enum in this region except PriorityGroup, StrucDef and DataReq holds client event IDs
    ''' on the same SimConnect connection, so their values must not overlap. The blocks start at 0,
    ''' 30, 50, 100, 200, 250 and 300.
    ''' </summary>
    Enum PFDSoft
        s1 = 30
        s2 = 31
        s3 = 32
        s4 = 33
        s5 = 34
        s6 = 35
        s7 = 36
        s8 = 37
        s9 = 38
        s10 = 39
        s11 = 40
        s12 = 41
    End Enum

    Enum PFD_GPSEvents
        FPL = 100
        PROC = 101
        ZOOMIN = 102
        ZOOMOUT = 103
        DIRECTO = 104
        MENU = 105
        CLEAR = 106
        ENTER = 107
        CURSOR = 108
        GKNOB_INC = 109
        GKNOB_DEC = 110
        PKNOB_INC = 111
        PKNOB_DEC = 112
    End Enum

    Enum MFDSoft
        s1 = 200
        s2 = 201
        s3 = 202
        s4 = 203
        s5 = 204
        s6 = 205
        s7 = 206
        s8 = 207
        s9 = 208
        s10 = 209
        s11 = 210
        s12 = 211
    End Enum

    Enum MFD_GPSEvents
        FPL = 250
        PROC = 251
        ZOOMIN = 252
        ZOOMOUT = 253
        DIRECTO = 254
        MENU = 255
        CLEAR = 256
        ENTER = 257
        CURSOR = 258
        GKNOB_INC = 259
        GKNOB_DEC = 260
        PKNOB_INC = 261
        PKNOB_DEC = 262
    End Enum

    ''' <summary>
    ''' Ap_Alt_Set is the only member sent with a value in the event data; the others are sent with
    ''' 0.
    ''' </summary>
    Enum APEvents
        AP_Master = 50
        AP_Yaw_Damp = 51
        AP_Alt = 52
        AP_HDG = 53
        AP_APR = 54
        AP_NAV = 55
        AP_FD = 56
        AP_NoseD = 57
        AP_NoseU = 58
        Ap_Alt_Set = 59
    End Enum

    Enum AUDIO_Events
        ID_VOR1 = 300
        ID_VOR2 = 301
        ID_DME = 302
        COM1_SELECT = 303
        COM2_SELECT = 304
        COM_ALL_SET = 305
        ID_MKR = 306
    End Enum

    ''' <summary>
    ''' These members are numbered implicitly from 0, so the 28 of them run from 0 to 27. PFDSoft
    ''' starts at 30, which leaves room for two more before IDs clash.
    ''' </summary>
    Enum AvionicEvents
        C1M_INC
        C1M_DEC
        C1K_INC
        C1K_DEC
        C2M_INC
        C2M_DEC
        C2K_INC
        C2K_DEC
        N1M_INC
        N1M_DEC
        N1K_INC
        N1K_DEC
        N2M_INC
        N2M_DEC
        N2K_INC
        N2K_DEC
        C1_Swap
        C2_Swap
        N1_Swap
        N2_Swap
        Bug_Inc
        Bug_Dec
        Bug_Set
        Kohlsmann_inc
        Kohlsmann_dec
        OBS1_Inc
        OBS1_Dec
        OBS1_Set
    End Enum

    ''' <summary>
    ''' These are passed as the group argument together with GROUPID_IS_PRIORITY, so SimConnect
    ''' reads the number as a priority rather than a notification group ID. The values equal
    ''' SimConnect's own HIGHEST and STANDARD priority constants; STANDARD is not used in this form.
    ''' </summary>
    Enum PriorityGroup
        SIMCONNECT_GROUP_PRIORITY_HIGHEST = 1
        SIMCONNECT_GROUP_PRIORITY_STANDARD = 1900000000
    End Enum

    ''' <summary>
    ''' This definition ID is used when adding the data definitions and when registering Struct1.
    ''' Definition IDs and request IDs are separate in SimConnect, so both being 1 does not clash.
    ''' </summary>
    Enum StrucDef
        Struct1 = 1
    End Enum

    ''' <summary>
    ''' This request ID is given to RequestDataOnSimObject and matched in fsx_onRecvSimObjectData.
    ''' </summary>
    Enum DataReq
        Request1 = 1
    End Enum

    ''' <summary>
    ''' This receives the whole data definition as one block: eleven Doubles, sequential with no
    ''' padding, 88 bytes. Field order must match the order of the AddToDataDefinition calls in
    ''' InitFsx. Adding a sim variable means adding a field at the matching position as well as a
    ''' definition line. The Bool variables arrive as 0.0 or 1.0 and are tested with &lt;&gt; 0.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure Struct1
        Friend Heading As Double
        Friend AltRef As Double
        Friend NavRadial1 As Double
        Friend Nav1Sound As Double
        Friend Nav2Sound As Double
        Friend DmeSound As Double
        Friend ADFSound As Double
        Friend MkrSound As Double
        Friend C1Trans As Double
        Friend C2trans As Double
        Friend CRecAll As Double
    End Structure

#End Region


    ''' <summary>
    ''' Only panels whose object was created by a plug event are halted.
    ''' </summary>
    Private Sub SOLRIRIOForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If PFD1 IsNot Nothing Then
            PFD1.Halt()
        End If

        If MFD1 IsNot Nothing Then
            MFD1.Halt()
        End If

        If AUD IsNot Nothing Then
            AUD.Halt()
        End If
    End Sub


    Private Sub SOLRIRIOForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' This replaces the design-time version text with the assembly version.
        LabelVersion.Text = "Version " & My.Application.Info.Version.ToString
        fsxstat.Text = "Not Connected"
        pfdstat.Text = "Not Connected"
        ' hidConnect registers this window with the HID library. Plug, unplug and read notices
        ' then come back as WM_DEVICECHANGE messages handled in DefWndProc, and panels already
        ' present at start-up are reported through the same plug event.
        If Not HIDDLLInterface.hidConnect(Handle) Then
            MsgBox("USB connection error." + Chr(13) + "MCHID.dll may be missing." + Chr(13) + "SOLRIRIO link is about to close.", MsgBoxStyle.Critical)
            Close()
        End If
        ' This is a single connection attempt, so the simulator must already be running when the
        ' form loads.
        InitFsx()
    End Sub


    Sub InitFsx()
        ' The loop body runs at most once: a successful constructor ends the loop, and a failure
        ' leaves the method.
        While Fsx_SimConnect Is Nothing
            Try
                ' The window handle and WM_USER_SIMCONNECT tell SimConnect where to post its
                ' notification message.
                Fsx_SimConnect = New SimConnect("SOLRIRIO Link", Handle, WM_USER_SIMCONNECT, Nothing, Nothing)
            Catch ex As Exception
                ' return error if cant connect to Microsoft Flight Simulator X
                MsgBox("Flight Simulator X not found!", MsgBoxStyle.Exclamation)
                ' On failure nothing below runs, so no handlers, data definitions or event
                ' mappings exist and Fsx_SimConnect stays Nothing.
                Exit Sub
            End Try
        End While

        fsxstat.Text = "Connected"


        ' hook up some simconnect calls for events and exceptions
        AddHandler Fsx_SimConnect.OnRecvOpen, AddressOf fsx_onReceiveOpen
        ' Handlers are attached after the constructor, but callbacks only run from ReceiveMessage
        ' in DefWndProc. That cannot happen until this method has returned and freed the UI
        ' thread, so every handler, definition and mapping is in place before the first callback.
        AddHandler Fsx_SimConnect.OnRecvQuit, AddressOf fsx_onReceiveQuit
        AddHandler Fsx_SimConnect.OnRecvException, AddressOf fsx_onReceiveException
        AddHandler Fsx_SimConnect.OnRecvSimobjectData, AddressOf fsx_onRecvSimObjectData


#Region "Add Data Definitions"
        ' add data definitions to get the information back from the local user airplane
        Fsx_SimConnect.AddToDataDefinition(StrucDef.Struct1, "HEADING INDICATOR", "Degrees", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, 0)
        ' The last argument is the datum ID. IDs 0 to 10 follow the field order of Struct1, and
        ' every entry is FLOAT64 to match its Double field.
        Fsx_SimConnect.AddToDataDefinition(StrucDef.Struct1, "AUTOPILOT ALTITUDE LOCK VAR", "Feet", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, 1)
        Fsx_SimConnect.AddToDataDefinition(StrucDef.Struct1, "NAV RADIAL:1", "Degrees", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, 2)
        Fsx_SimConnect.AddToDataDefinition(StrucDef.Struct1, "NAV SOUND:1", "Bool", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, 3)
        Fsx_SimConnect.AddToDataDefinition(StrucDef.Struct1, "NAV SOUND:2", "Bool", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, 4)
        Fsx_SimConnect.AddToDataDefinition(StrucDef.Struct1, "DME SOUND", "Bool", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, 5)
        Fsx_SimConnect.AddToDataDefinition(StrucDef.Struct1, "ADF SOUND:1", "Bool", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, 6)
        Fsx_SimConnect.AddToDataDefinition(StrucDef.Struct1, "MARKER SOUND", "Bool", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, 7)
        Fsx_SimConnect.AddToDataDefinition(StrucDef.Struct1, "COM TRANSMIT:1", "Bool", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, 8)
        Fsx_SimConnect.AddToDataDefinition(StrucDef.Struct1, "COM TRANSMIT:2", "Bool", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, 9)
        Fsx_SimConnect.AddToDataDefinition(StrucDef.Struct1, "COM RECIEVE ALL", "Bool", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, 10)


        ' IMPORTANT: register it with the simconnect managed wrapper marshaller
        ' if you skip this step, you will only receive a uint in the .dwData field.
        Fsx_SimConnect.RegisterDataDefineStruct(Of Struct1)(StrucDef.Struct1)

        ' catch a simobject data request
        Fsx_SimConnect.RequestDataOnSimObject(DataReq.Request1, StrucDef.Struct1, 0, SIMCONNECT_PERIOD.SIM_FRAME, SIMCONNECT_DATA_REQUEST_FLAG.DEFAULT, 0, 0, 0)
#End Region

        ' Map COM radio select events
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.C1M_DEC, "COM_RADIO_WHOLE_DEC")
        ' Every client event ID transmitted elsewhere in this form must be mapped in this method.
        ' The pairing made here, not the enum name, decides which sim event a panel control fires.
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.C1M_INC, "COM_RADIO_WHOLE_INC")
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.C1K_DEC, "COM_RADIO_FRACT_DEC")
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.C1K_INC, "COM_RADIO_FRACT_INC")
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.C2M_DEC, "COM2_RADIO_WHOLE_DEC")
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.C2M_INC, "COM2_RADIO_WHOLE_INC")
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.C2K_DEC, "COM2_RADIO_FRACT_DEC")
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.C2K_INC, "COM2_RADIO_FRACT_INC")

        ' Map NAV radio select events
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.N1M_DEC, "NAV1_RADIO_WHOLE_DEC")
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.N1M_INC, "NAV1_RADIO_WHOLE_INC")
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.N1K_DEC, "NAV1_RADIO_FRACT_DEC")
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.N1K_INC, "NAV1_RADIO_FRACT_INC")
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.N2M_DEC, "NAV2_RADIO_WHOLE_DEC")
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.N2M_INC, "NAV2_RADIO_WHOLE_INC")
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.N2K_DEC, "NAV2_RADIO_FRACT_DEC")
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.N2K_INC, "NAV2_RADIO_FRACT_INC")


        ' Map Radio swaps
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.C1_Swap, "COM_STBY_RADIO_SWAP")
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.C2_Swap, "COM2_RADIO_SWAP")
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.N1_Swap, "NAV1_RADIO_SWAP")
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.N2_Swap, "NAV2_RADIO_SWAP")

        ' Map basic autopilot events
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.Bug_Inc, "HEADING_BUG_INC")
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.Bug_Dec, "HEADING_BUG_DEC")
        ' HEADING_BUG_SET takes its target in the event data. Both bug routines pass HeadingRef,
        ' the HEADING INDICATOR reading in degrees.
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.Bug_Set, "HEADING_BUG_SET")


        ' Map PFD Softkey events
        Fsx_SimConnect.MapClientEventToSimEvent(PFDSoft.s1, "G1000_PFD_SOFTKEY1")
        Fsx_SimConnect.MapClientEventToSimEvent(PFDSoft.s2, "G1000_PFD_SOFTKEY2")
        Fsx_SimConnect.MapClientEventToSimEvent(PFDSoft.s3, "G1000_PFD_SOFTKEY3")
        Fsx_SimConnect.MapClientEventToSimEvent(PFDSoft.s4, "G1000_PFD_SOFTKEY4")
        Fsx_SimConnect.MapClientEventToSimEvent(PFDSoft.s5, "G1000_PFD_SOFTKEY5")
        Fsx_SimConnect.MapClientEventToSimEvent(PFDSoft.s6, "G1000_PFD_SOFTKEY6")
        Fsx_SimConnect.MapClientEventToSimEvent(PFDSoft.s7, "G1000_PFD_SOFTKEY7")
        Fsx_SimConnect.MapClientEventToSimEvent(PFDSoft.s8, "G1000_PFD_SOFTKEY8")
        Fsx_SimConnect.MapClientEventToSimEvent(PFDSoft.s9, "G1000_PFD_SOFTKEY9")
        Fsx_SimConnect.MapClientEventToSimEvent(PFDSoft.s10, "G1000_PFD_SOFTKEY10")
        Fsx_SimConnect.MapClientEventToSimEvent(PFDSoft.s11, "G1000_PFD_SOFTKEY11")
        Fsx_SimConnect.MapClientEventToSimEvent(PFDSoft.s12, "G1000_PFD_SOFTKEY12")

        ' Map basic autopilot functions
        Fsx_SimConnect.MapClientEventToSimEvent(APEvents.Ap_Alt_Set, "AP_ALT_VAR_SET_ENGLISH")
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.Kohlsmann_dec, "KOHLSMAN_DEC")
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.Kohlsmann_inc, "KOHLSMAN_INC")
        Fsx_SimConnect.MapClientEventToSimEvent(APEvents.AP_Master, "AP_MASTER")
        Fsx_SimConnect.MapClientEventToSimEvent(APEvents.AP_Alt, "AP_ALT_HOLD")
        Fsx_SimConnect.MapClientEventToSimEvent(APEvents.AP_APR, "AP_APR_HOLD")
        Fsx_SimConnect.MapClientEventToSimEvent(APEvents.AP_FD, "TOGGLE_FLIGHT_DIRECTOR")
        Fsx_SimConnect.MapClientEventToSimEvent(APEvents.AP_HDG, "AP_HDG_HOLD")
        Fsx_SimConnect.MapClientEventToSimEvent(APEvents.AP_NAV, "AP_NAV1_HOLD")
        Fsx_SimConnect.MapClientEventToSimEvent(APEvents.AP_NoseD, "AP_PITCH_REF_INC_DN")
        Fsx_SimConnect.MapClientEventToSimEvent(APEvents.AP_NoseU, "AP_PITCH_REF_INC_UP")
        Fsx_SimConnect.MapClientEventToSimEvent(APEvents.AP_Yaw_Damp, "YAW_DAMPER_TOGGLE")


        ' Map nav 1 Options
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.OBS1_Dec, "VOR1_OBI_DEC")
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.OBS1_Inc, "VOR1_OBI_INC")
        ' VOR1_SET is sent with OBS1Ref, the NAV RADIAL:1 reading in degrees, so a sync press sets
        ' the course to the current radial.
        Fsx_SimConnect.MapClientEventToSimEvent(AvionicEvents.OBS1_Set, "VOR1_SET")

        ' Map PFD gps events
        Fsx_SimConnect.MapClientEventToSimEvent(PFD_GPSEvents.ZOOMIN, "G1000_PFD_ZOOMIN_BUTTON")
        Fsx_SimConnect.MapClientEventToSimEvent(PFD_GPSEvents.ZOOMOUT, "G1000_PFD_ZOOMOUT_BUTTON")
        Fsx_SimConnect.MapClientEventToSimEvent(PFD_GPSEvents.CLEAR, "G1000_PFD_CLEAR_BUTTON")
        Fsx_SimConnect.MapClientEventToSimEvent(PFD_GPSEvents.CURSOR, "G1000_PFD_CURSOR_BUTTON")
        Fsx_SimConnect.MapClientEventToSimEvent(PFD_GPSEvents.DIRECTO, "G1000_PFD_DIRECTTO_BUTTON")
        Fsx_SimConnect.MapClientEventToSimEvent(PFD_GPSEvents.ENTER, "G1000_PFD_ENTER_BUTTON")
        Fsx_SimConnect.MapClientEventToSimEvent(PFD_GPSEvents.FPL, "G1000_PFD_FLIGHTPLAN_BUTTON")
        Fsx_SimConnect.MapClientEventToSimEvent(PFD_GPSEvents.GKNOB_DEC, "G1000_PFD_GROUP_KNOB_DEC")
        Fsx_SimConnect.MapClientEventToSimEvent(PFD_GPSEvents.GKNOB_INC, "G1000_PFD_GROUP_KNOB_INC")
        Fsx_SimConnect.MapClientEventToSimEvent(PFD_GPSEvents.MENU, "G1000_PFD_MENU_BUTTON")
        Fsx_SimConnect.MapClientEventToSimEvent(PFD_GPSEvents.PKNOB_DEC, "G1000_PFD_PAGE_KNOB_DEC")
        Fsx_SimConnect.MapClientEventToSimEvent(PFD_GPSEvents.PKNOB_INC, "G1000_PFD_PAGE_KNOB_INC")
        Fsx_SimConnect.MapClientEventToSimEvent(PFD_GPSEvents.PROC, "G1000_PFD_PROCEDURE_BUTTON")


        ' Map MFD Softkey events
        Fsx_SimConnect.MapClientEventToSimEvent(MFDSoft.s1, "G1000_MFD_SOFTKEY1")
        Fsx_SimConnect.MapClientEventToSimEvent(MFDSoft.s2, "G1000_MFD_SOFTKEY2")
        Fsx_SimConnect.MapClientEventToSimEvent(MFDSoft.s3, "G1000_MFD_SOFTKEY3")
        Fsx_SimConnect.MapClientEventToSimEvent(MFDSoft.s4, "G1000_MFD_SOFTKEY4")
        Fsx_SimConnect.MapClientEventToSimEvent(MFDSoft.s5, "G1000_MFD_SOFTKEY5")
        Fsx_SimConnect.MapClientEventToSimEvent(MFDSoft.s6, "G1000_MFD_SOFTKEY6")
        Fsx_SimConnect.MapClientEventToSimEvent(MFDSoft.s7, "G1000_MFD_SOFTKEY7")
        Fsx_SimConnect.MapClientEventToSimEvent(MFDSoft.s8, "G1000_MFD_SOFTKEY8")
        Fsx_SimConnect.MapClientEventToSimEvent(MFDSoft.s9, "G1000_MFD_SOFTKEY9")
        Fsx_SimConnect.MapClientEventToSimEvent(MFDSoft.s10, "G1000_MFD_SOFTKEY10")
        Fsx_SimConnect.MapClientEventToSimEvent(MFDSoft.s11, "G1000_MFD_SOFTKEY11")
        Fsx_SimConnect.MapClientEventToSimEvent(MFDSoft.s12, "G1000_MFD_SOFTKEY12")

        ' Map mfd gps events
        Fsx_SimConnect.MapClientEventToSimEvent(MFD_GPSEvents.ZOOMIN, "G1000_MFD_ZOOMIN_BUTTON")
        Fsx_SimConnect.MapClientEventToSimEvent(MFD_GPSEvents.ZOOMOUT, "G1000_MFD_ZOOMOUT_BUTTON")
        Fsx_SimConnect.MapClientEventToSimEvent(MFD_GPSEvents.CLEAR, "G1000_MFD_CLEAR_BUTTON")
        Fsx_SimConnect.MapClientEventToSimEvent(MFD_GPSEvents.CURSOR, "G1000_MFD_CURSOR_BUTTON")
        Fsx_SimConnect.MapClientEventToSimEvent(MFD_GPSEvents.DIRECTO, "G1000_MFD_DIRECTTO_BUTTON")
        Fsx_SimConnect.MapClientEventToSimEvent(MFD_GPSEvents.ENTER, "G1000_MFD_ENTER_BUTTON")
        Fsx_SimConnect.MapClientEventToSimEvent(MFD_GPSEvents.FPL, "G1000_MFD_FLIGHTPLAN_BUTTON")
        Fsx_SimConnect.MapClientEventToSimEvent(MFD_GPSEvents.GKNOB_DEC, "G1000_MFD_GROUP_KNOB_DEC")
        Fsx_SimConnect.MapClientEventToSimEvent(MFD_GPSEvents.GKNOB_INC, "G1000_MFD_GROUP_KNOB_INC")
        Fsx_SimConnect.MapClientEventToSimEvent(MFD_GPSEvents.MENU, "G1000_MFD_MENU_BUTTON")
        Fsx_SimConnect.MapClientEventToSimEvent(MFD_GPSEvents.PKNOB_DEC, "G1000_MFD_PAGE_KNOB_DEC")
        Fsx_SimConnect.MapClientEventToSimEvent(MFD_GPSEvents.PKNOB_INC, "G1000_MFD_PAGE_KNOB_INC")
        Fsx_SimConnect.MapClientEventToSimEvent(MFD_GPSEvents.PROC, "G1000_MFD_PROCEDURE_BUTTON")

        ' Map audio panel
        Fsx_SimConnect.MapClientEventToSimEvent(AUDIO_Events.ID_VOR1, "RADIO_VOR1_IDENT_TOGGLE")
        Fsx_SimConnect.MapClientEventToSimEvent(AUDIO_Events.ID_VOR2, "RADIO_VOR2_IDENT_TOGGLE")
        Fsx_SimConnect.MapClientEventToSimEvent(AUDIO_Events.ID_DME, "RADIO_DME1_IDENT_TOGGLE")
        Fsx_SimConnect.MapClientEventToSimEvent(AUDIO_Events.COM1_SELECT, "COM1_TRANSMIT_SELECT")
        Fsx_SimConnect.MapClientEventToSimEvent(AUDIO_Events.COM2_SELECT, "COM2_TRANSMIT_SELECT")
        ' Process_Audio sends this event with data 1, and only when the other radio is the latched
        ' transmitter.
        Fsx_SimConnect.MapClientEventToSimEvent(AUDIO_Events.COM_ALL_SET, "COM_RECEIVE_ALL_TOGGLE")
        Fsx_SimConnect.MapClientEventToSimEvent(AUDIO_Events.ID_MKR, "MARKER_SOUND_TOGGLE")
    End Sub

#Region "FSX Communication"

    ''' <summary>
    ''' InitFsx already set this label when the constructor succeeded; this sets it again once the
    ''' sim confirms the connection.
    ''' </summary>
    Private Sub fsx_onReceiveOpen(ByVal sender As SimConnect, ByVal data As SIMCONNECT_RECV_OPEN)
        fsxstat.Text = "Connected"

    End Sub

    ' The case where the user closes FSX
    Private Sub fsx_onReceiveQuit(ByVal sender As SimConnect, ByVal data As SIMCONNECT_RECV)
        ' The reference is cleared before closing so DefWndProc stops forwarding SimConnect
        ' messages to a connection the sim has ended.
        Fsx_SimConnect = Nothing
        Me.Close()
    End Sub

    ' Exceptions are thrown from SimConnect asynchronosly through this event (ie - error sending data)
    ' You do not need to wrap calls with a try/catch - it won't work.
    Private Sub fsx_onReceiveException(ByVal sender As SimConnect, ByVal data As SIMCONNECT_RECV_EXCEPTION)
        MsgBox("Exception : " + data.dwException.ToString, MsgBoxStyle.Exclamation, "Attention")
    End Sub

    ''' <summary>
    ''' This runs inside ReceiveMessage, which DefWndProc calls on the UI thread. It therefore never
    ''' runs at the same time as the timer handlers that read the same fields.
    ''' </summary>
    Private Sub fsx_onRecvSimObjectData(ByVal sender As SimConnect, ByVal data As SIMCONNECT_RECV_SIMOBJECT_DATA)
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' The famous callback, get the values here
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Alt , bug, communication

        Dim fsx_items As Struct1

        Select Case data.dwRequestID

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Case DataReq.Request1
                ' The cast works only because Struct1 was registered for this definition in
                ' InitFsx.
                fsx_items = data.dwData(0)
                ' The three references are refreshed every frame, so the sync buttons and altitude
                ' knobs work from the sim's current values.
                HeadingRef = fsx_items.Heading
                AP_Alt_Ref = fsx_items.AltRef
                OBS1Ref = fsx_items.NavRadial1

                ' Transmit state and panel lights are updated only while an audio panel object
                ' exists. With no audio panel, C1trans and C2trans keep their last values.
                If AUD IsNot Nothing Then
                    ' If the sim reports both radios transmitting in one frame, this check runs
                    ' first and the COM2 check below wins, leaving C2trans True and C1trans False.
                    ' When neither radio transmits, both flags keep their last values.
                    If fsx_items.C1Trans <> 0 Then
                        C1trans = True
                        C2trans = False
                        AUD.LC1Mic = True
                        AUD.LCom1 = True
                    Else
                        AUD.LC1Mic = False
                        AUD.LCom1 = False
                    End If
                    If fsx_items.C2trans <> 0 Then
                        C2trans = True
                        C1trans = False
                        AUD.LC2Mic = True
                        AUD.LCom2 = True
                    Else
                        AUD.LC2Mic = False
                        AUD.LCom2 = False
                    End If
                    ' Receive-all only ever turns the COM lights on. It must stay after the two
                    ' transmit checks, which would otherwise switch the lights off again in the
                    ' same frame.
                    If fsx_items.CRecAll <> 0 Then
                        AUD.LCom1 = True
                        AUD.LCom2 = True
                    End If
                    If fsx_items.DmeSound <> 0 Then
                        AUD.LDME = True
                    Else
                        AUD.LDME = False
                    End If
                    If fsx_items.Nav1Sound <> 0 Then
                        AUD.LNav1 = True
                    Else
                        AUD.LNav1 = False
                    End If
                    If fsx_items.Nav2Sound <> 0 Then
                        AUD.LNav2 = True
                    Else
                        AUD.LNav2 = False
                    End If
                    If fsx_items.MkrSound <> 0 Then
                        AUD.LMkr = True
                    Else
                        AUD.LMkr = False
                    End If
                End If
        End Select
    End Sub

#End Region


#Region "USB Management"
    'New Subroutine: DefWndProc
    '===============

    'Method:   void DefWndProc(ref Message m)

    'Summary:
    'Processes Windows messages.

    'Parameters:
    ' m: The Windows message.

    'Remarks:
    ' Overrides the form DefWndProc method and processes system messages. The main
    'purpose is to process when a device is connected or removed.

    Protected Overrides Sub DefWndProc(ByRef m As Message)

        ' SimConnect does all its callback work through this message, and ReceiveMessage raises
        ' the OnRecv handlers synchronously on this thread.
        If (m.Msg = WM_USER_SIMCONNECT) Then
            If Fsx_SimConnect IsNot Nothing Then
                ' After the sim quits, Fsx_SimConnect is Nothing and any late messages are
                ' ignored.
                Fsx_SimConnect.ReceiveMessage()
            End If
        Else
            If (m.Msg = HIDDLLInterface.WM_DEVICECHANGE) Then

                ' wParam gives the kind of notification and LParam the device handle, as sent by
                ' the HID library once hidConnect was given this window. Device messages are not
                ' passed on to the base class, and a wParam outside 1 to 4 is dropped.
                Select Case m.WParam

                    Case 1  ' New device.

                        RaiseEvent OnDevicePlugged(CInt(m.LParam))

                    Case 2  ' Device has been removed.

                        RaiseEvent OnDeviceUnPlugged(CInt(m.LParam))

                    Case 3  ' Change in device.

                        RaiseEvent OnDeviceChange(CInt(m.LParam))

                    Case 4 'Device I/O message

                        RaiseEvent OnDeviceRead(CInt(m.LParam))

                End Select
            Else
                ' Any message that is neither the SimConnect message nor a device message keeps
                ' its default handling.
                MyBase.DefWndProc(m)
            End If
        End If
    End Sub


    'New Event: OnDevicePlugged
    '================================

    'Sub procedure:   sub OnDevicePlugged(ByVal DeviceHandle as Integer)

    'Summary:
    'Triggers when a new device is connected.

    'Parameters:
    'DeviceHandle: The handle of the new device.

    'Remarks:
    'This event allows the program to "catch" when a new device has been
    'connected. The main purpose is to check if there any matches to the 
    'VendorID and ProductID of the managed devices, at the same time that the
    'application is started; so it can report immediately the devices connected 
    'before the application was executed. Also, can be used to indicate when a
    'new configured device has been connected.

    Private Sub SOLRIRIOForm_OnDevicePlugged(ByVal DeviceHandle As Integer) Handles Me.OnDevicePlugged
        ' 3417 is decimal, while the product IDs are hex. Plugging a panel whose object already
        ' exists replaces that object with a new one.
        If HIDDLLInterface.hidGetVendorID(DeviceHandle) = 3417 Then
            Select Case HIDDLLInterface.hidGetProductID(DeviceHandle)
                Case &H2AC
                    ' The PFD and the MFD share one class; the product ID given here tells them
                    ' apart.
                    PFD1 = New SOLRIRIO.PFD(&H2AC)

                    'If PFD1, MFD1 or AUD are to "listen" payloads,
                    'then enable the read notification:
                    HIDDLLInterface.hidSetReadNotify(DeviceHandle, True)
                    pfdstat.Text = "Connected"
                Case &H2AD
                    MFD1 = New SOLRIRIO.PFD(&H2AD)

                    'If PFD1, MFD1 or AUD are to "listen" payloads,
                    'then enable the read notification:
                    HIDDLLInterface.hidSetReadNotify(DeviceHandle, True)
                    mfdstat.Text = "Connected"
                Case &H2B0 'Audio Panel
                    AUD = New SOLRIRIO.Audio

                    'If PFD1, MFD1 or AUD are to "listen" payloads,
                    'then enable the read notification:
                    HIDDLLInterface.hidSetReadNotify(DeviceHandle, True)
                    audiostat.text = "Connected"
            End Select
        End If
    End Sub


    'New Event: OnDeviceRead
    '================================

    'Sub procedure:   sub OnDeviceRead(ByVal DeviceHandle as Integer)

    'Summary:
    'Triggers when a device has sent data

    'Parameters:
    'DeviceHandle: The handle of the device that sent the data.

    'Remarks:
    'This event allows the program to "catch" when a device has send a payload
    'the main purpose is to read the payload that the device has send; the size
    'of the buffer may vary depending the specifications of the hardware. 
    '
    'Note: For this to work the setting hidSetReadNotify(DeviceHandle, True) 
    'must be included right below the hidOpen call on the code of the program.

    'Vars Used:
    'BufferIn: Byte Array

    Private Sub SOLRIRIOForm_OnDeviceRead(ByVal DeviceHandle As Integer) Handles Me.OnDeviceRead
        ' Only called when hidSetReadNotify(DeviceHandle, DoReadNotify) with 'true' value is set (at any time)
        Dim BufferIn(8) As Byte ' Declare a buffer in variable
        'If you are going to read, be sure the application knows the hardware you are going to "listen" payloads from:
        If HIDDLLInterface.hidGetVendorID(DeviceHandle) = 3417 Then ' Only receiving data from your device
            Select Case HIDDLLInterface.hidGetProductID(DeviceHandle)
                Case &H2AC
                    ' BufferIn(8) holds nine bytes, indexes 0 to 8. A new array is declared on
                    ' every read, so this method never reuses an array it has already assigned to
                    ' a panel.
                    If HIDDLLInterface.hidRead(DeviceHandle, BufferIn(0)) Then
                        PFD1.BufferIn = BufferIn
                    End If
                Case &H2AD
                    If HIDDLLInterface.hidRead(DeviceHandle, BufferIn(0)) Then
                        MFD1.BufferIn = BufferIn
                    End If
                Case &H2B0 'Audio Panel
                    If HIDDLLInterface.hidRead(DeviceHandle, BufferIn(0)) Then
                        AUD.BufferIn = BufferIn
                    End If
            End Select

        End If
    End Sub


    'New Event: OnDeviceUnPlugged
    '================================

    'Sub procedure:   sub OnDeviceUnPlugged(ByVal DeviceHandle as Integer)

    'Summary:
    'Triggers when a device is unplugged.

    'Parameters:
    'DeviceHandle: The handle of the device that is being removed.

    'Remarks:
    'This event occurs after a device is unplugged, when no messages can
    'be send to that device. The main purpose of this function is to check if
    'a configured and connected device is being removed (unplugged or somehow
    'disconected from the system)
    ' Used to turn the notify method off on the DeviceHandle in which we stop read notify to the device removed

    Private Sub SOLRIRIOForm_OnDeviceUnPlugged(ByVal DeviceHandle As Integer) Handles Me.OnDeviceUnPlugged
        If HIDDLLInterface.hidGetVendorID(DeviceHandle) = 3417 Then 'check its your application that has lost
            Select Case HIDDLLInterface.hidGetProductID(DeviceHandle)
                Case &H2AC
                    HIDDLLInterface.hidSetReadNotify(DeviceHandle, False)
                    PFD1.Halt()
                    pfdstat.Text = "Not Connected"
                Case &H2AD
                    HIDDLLInterface.hidSetReadNotify(DeviceHandle, False)
                    MFD1.Halt()
                    mfdstat.Text = "Not Connected"
                Case &H2B0 'Audio Panel
                    HIDDLLInterface.hidSetReadNotify(DeviceHandle, False)
                    AUD.Halt()
                    audiostat.text = "Not Connected"
            End Select
        End If

    End Sub

#End Region

#Region "PFD1 Routines"
    'New Subroutine: Process_PFD1
    '===============

    'Method:   Process_PFD1

    'Summary:
    'Processes the COM-NAV switching flags.

    'Parameters:

    'Remarks:
    'This procedure verifies if any switching between COM1-COM2 or NAV1-NAV2 
    'frequencies has been made and updates the displayed numer of the switched
    'frequency.


    'Vars Used:
    'PFD1.NumCom: byte

    Public Sub Process_PFD1()
        ' NumCom and NumNav alternate between 1 and 2 on each push: 1 becomes 2, and 2 becomes 3,
        ' which wraps back to 1. The decoders treat any value other than 1 as the second radio.
        If PFD1.PushCom Then
            PFD1.NumCom += 1
            If PFD1.NumCom = 3 Then
                PFD1.NumCom = 1
            End If
            PFD1.PushCom = False
        End If
        If PFD1.PushNav Then
            PFD1.NumNav += 1
            If PFD1.NumNav = 3 Then
                PFD1.NumNav = 1
            End If
            PFD1.PushNav = False
        End If

        ' The selection is updated before the decoders run, so knob input in the same tick as the
        ' push already goes to the newly selected radio.
        Set_PFD1_Nav()
        set_PFD1_Com()
        Set_PFD1_Bug()
        Set_PFD1_Soft()
        Set_PFD1_Alt_Ref()
        Set_PFD1_AP()
        Set_PFD1_Course()
        Set_PFD1_GPS()
    End Sub


    'New Procedure: Set_PFD1_Nav
    '================================

    'Sub procedure:   Set_PFD1_Nav
    '================= 
    'Summary:
    'Manages the nav radio

    'Parameters:

    'Remarks:

    'Vars Used:
    'PFD1.NumNav: byte
    'PFD1.RNavA:
    'PFD1.NavB: 
    'PrevNavA: Static byte
    'PrevNavB: Static byte
    'Init: static boolean

    ' Decoder for the NAV frequency function
    Private Sub Set_PFD1_Nav()

        ' So first time Previous variable arent set default to force initialization
        Static Init As Boolean = True
        ' Static locals keep the previous knob positions between ticks. They belong to this method
        ' alone, so the MFD decoder keeps its own baselines.
        Static PrevNavA As Byte
        Static PrevNavB As Byte
        ' The first call only records the knob positions as the baseline and sends nothing, so the
        ' position the knobs happen to be in at start-up is not read as a turn. Init is a Static
        ' local, so this baseline is taken only on the first call for the life of the form.
        If Init Then
            Init = False
            PrevNavA = PFD1.RNavA
            PrevNavB = PFD1.RNavB
        Else
            ' Any NumNav value other than 1 drives NAV2.
            If PFD1.NumNav = 1 Then ' we are controlling num 1
                ' Knob positions arrive as running counters, so a turn is read as the change since
                ' the last tick. A change below 10 counts as a real turn in that direction. A jump
                ' of 10 or more counts as the counter rolling over the end of its range, so the
                ' direction is reversed. Example: previous 4, now 6 sends an increment; previous
                ' 1, now 250 is higher but 249 apart, so it sends a decrement.
                If PFD1.RNavA > PrevNavA Then ' the knob has turned up by one or more
                    ' Only the larger value minus the smaller is ever computed, so the difference
                    ' is never negative. Each knob sends at most one event per tick, whatever the
                    ' size of the change: a change of 3 between two 50 ms ticks still sends a
                    ' single N1K_INC.
                    If (PFD1.RNavA - PrevNavA) < 10 Then ' we turned up by one so increment the value
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N1K_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned down by more than ten so decrement the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N1K_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                ElseIf PFD1.RNavA < PrevNavA Then ' the knob has turned down by one or more
                    ' This mirrors the rule above. A drop below 10 is a real decrease; a drop of
                    ' 10 or more is a rollover and is sent as an increase. Example: previous 250,
                    ' now 1 is 249 lower, so it sends N1K_INC.
                    If (PrevNavA - PFD1.RNavA) < 10 Then ' turned down by one so decrement the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N1K_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned up more than 1 so increment the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N1K_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                End If
                If PFD1.RNavB > PrevNavB Then ' the knob has turned up by one or more
                    If (PFD1.RNavB - PrevNavB) < 10 Then ' we turned up by one so increment the value
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N1M_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned down by more than ten so decrement the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N1M_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                ElseIf PFD1.RNavB < PrevNavB Then ' the knob has turned down by one or more
                    If (PrevNavB - PFD1.RNavB) < 10 Then ' turned down by one so decrement the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N1M_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned up more than 1 so increment the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N1M_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                End If
                PrevNavA = PFD1.RNavA
                PrevNavB = PFD1.RNavB
                ' The swap goes to whichever radio NumNav selects. The flag is read only after the
                ' first call; a press that arrives before then stays set and is sent on the next
                ' tick.
                If PFD1.SNAV Then ' Push button that want to change to COn2
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N1_Swap, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    PFD1.SNAV = False
                End If
            Else ' we are controlling the inactive so NAV 2
                If PFD1.RNavA > PrevNavA Then ' the knob has turned up by one or more
                    If (PFD1.RNavA - PrevNavA) < 10 Then ' we turned up by one so increment the value
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N2K_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned down by more than ten so decrement the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N2K_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                ElseIf PFD1.RNavA < PrevNavA Then ' the knob has turned down by one or more
                    If (PrevNavA - PFD1.RNavA) < 10 Then ' turned down by one so decrement the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N2K_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned up more than 1 so increment the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N2K_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                End If
                If PFD1.RNavB > PrevNavB Then ' the knob has turned up by one or more
                    If (PFD1.RNavB - PrevNavB) < 10 Then ' we turned up by one so increment the value
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N2M_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned down by more than ten so decrement the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N2M_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                ElseIf PFD1.RNavB < PrevNavB Then ' the knob has turned down by one or more
                    If (PrevNavB - PFD1.RNavB) < 10 Then ' turned down by one so decrement the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N2M_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned up more than 1 so increment the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N2M_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                End If
                PrevNavA = PFD1.RNavA
                PrevNavB = PFD1.RNavB
                If PFD1.SNAV Then ' Push button that want to change to COn2
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N2_Swap, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    PFD1.SNAV = False
                End If
            End If
        End If

    End Sub

    'New Procedure: set_PFD1_Com
    '================================

    'Sub procedure:   set_PFD1_Com()

    'Summary:
    'Manages the com radio

    'Parameters:

    'Remarks:

    'Vars Used:
    'PFD1.NumCom
    'PFD1.RComA: byte
    'PFD1.RComB: byte
    'PrevComA: static Byte
    'PrevComB: static byte

    ' Decoder for the COM frequency function
    Private Sub set_PFD1_Com()
        ' This is the same decoder as Set_PFD1_Nav. The first call records a baseline, changes
        ' under 10 are real turns, and changes of 10 or more are rollovers with the direction
        ' reversed.
        Static Init As Boolean = True
        Static PrevComA As Byte
        Static PrevComB As Byte
        If Init Then
            Init = False
            PrevComA = PFD1.RComA
            PrevComB = PFD1.RComB
        Else
            ' Any NumCom value other than 1 drives COM2. The whole and fraction knobs and the swap
            ' button all follow that selection.
            If PFD1.NumCom = 1 Then ' we are controlling the active com 1
                If PFD1.RComA > PrevComA Then ' the knob has turned up by one or more
                    If (PFD1.RComA - PrevComA) < 10 Then ' we turned up by one so increment the value
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C1K_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned down by more than ten so decrement the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C1K_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                ElseIf PFD1.RComA < PrevComA Then ' the knob has turned down by one
                    If (PrevComA - PFD1.RComA) < 10 Then ' we turned down by one so decrement the value
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C1K_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned down by less one so increment the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C1K_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                End If
                If PFD1.RComB > PrevComB Then ' the knob has turned up by one or more
                    If (PFD1.RComB - PrevComB) < 10 Then ' we turned up by one so increment the value
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C1M_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned down by more than ten so decrement the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C1M_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                ElseIf PFD1.RComB < PrevComB Then ' the knob has turned down by one
                    If (PrevComB - PFD1.RComB) < 10 Then ' turned down by one so decrement the value
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C1M_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned down by more than ten so increment the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C1M_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                End If
                PrevComA = PFD1.RComA
                PrevComB = PFD1.RComB
                ' C1_Swap maps to COM_STBY_RADIO_SWAP and C2_Swap to COM2_RADIO_SWAP. A press that
                ' arrives before the first call is processed stays set until the next tick.
                If PFD1.SCOM Then ' Push button that want to change to COn2
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C1_Swap, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    PFD1.SCOM = False
                End If
            Else ' we are controlling the inactive so COM 2
                If PFD1.RComA > PrevComA Then ' the knob has turned up by one or more
                    If (PFD1.RComA - PrevComA) < 10 Then ' we turned up by one so increment the value
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C2K_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned down by more than ten so decrement the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C2K_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                ElseIf PFD1.RComA < PrevComA Then ' the knob has turned down by one
                    If (PrevComA - PFD1.RComA) < 10 Then ' we turned down by one so decrement the value
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C2K_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned down by less one so increment the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C2K_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                End If
                If PFD1.RComB > PrevComB Then ' the knob has turned up by one or more
                    If (PFD1.RComB - PrevComB) < 10 Then ' we turned up by one so increment the value
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C2M_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned down by more than ten so decrement the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C2M_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                ElseIf PFD1.RComB < PrevComB Then ' the knob has turned down by one
                    If (PrevComB - PFD1.RComB) < 10 Then ' turned down by one so decrement the value
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C2M_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned down by more than ten so increment the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C2M_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                End If
                PrevComA = PFD1.RComA
                PrevComB = PFD1.RComB
                If PFD1.SCOM Then ' Push button that want to change to COn2
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C2_Swap, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    PFD1.SCOM = False
                End If
            End If
        End If
    End Sub


    'New Procedure: Set_PFD1_Bug
    '================================

    'Sub procedure:   Set_PFD1_Bug
    ' Manages the bug function of assigning a heading in fsx 

    'Remarks:
    'Summary:
    'Manages the bug function of setting a heading

    'Vars Used:
    'PFD1.RHdg: byte
    'PrevBug: Static Byte
    'Init: Boolean
    'PFD1.SSynchro: boolean
    ' This handles the coarse setting of the automatic hdg bug of the aircraft
    ' Coming from the USB signal from 0 to 355 (being the absolute headings of a compas)
    ' By changing the variable O to another in which user set the compas in fsx we make this fucntion generic in the code
    Private Sub Set_PFD1_Bug()
        ' This is the heading bug decoder. It uses the same rollover rule as the radio knobs and
        ' sends at most one Bug_Inc or Bug_Dec per tick.
        Static Init As Boolean = True
        Static PrevBug As Byte
        If Init Then
            Init = False
            PrevBug = PFD1.RHdg
        Else
            ' Example: previous 3, now 5 sends one Bug_Inc; previous 3, now 200 is 197 apart, so
            ' it sends one Bug_Dec.
            If PFD1.RHdg > PrevBug Then ' the knob has turned up by one or more
                If (PFD1.RHdg - PrevBug) < 10 Then ' we turned up by one so increment the value
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.Bug_Inc, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                Else ' we turned down by more than ten so decrement the number
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.Bug_Dec, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                End If
            ElseIf PFD1.RHdg < PrevBug Then ' the knob has turned down by one
                If (PrevBug - PFD1.RHdg) < 10 Then ' we turned down by one so decrement the value
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.Bug_Dec, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                Else ' we turned down by less one so increment the number
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.Bug_Inc, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                End If
            End If
            PrevBug = PFD1.RHdg
            ' The sync button is honoured only after the first call. HeadingRef is a Double, and
            ' passing it as event data rounds it to a whole number, so 271.6 becomes 272.
            If PFD1.SSynchro Then
                Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.Bug_Set, HeadingRef, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                PFD1.SSynchro = False
            End If
        End If
    End Sub


    'New Procedure: Set_PFD1_Soft
    '================================

    'Sub procedure:   Set_PFD1_Soft
    ' Handles the soft button functions  ( these only play when manipulated in FSX)
    'The Major problem is that some soft keys state flip depending on their state and when you push them 
    'in fsx they will flip the state of the command causing two commands issued to reset the situation

    'Vars Used:
    'PFD1.soft1 - soft12: boolean

    Private Sub Set_PFD1_Soft()
        ' Each flag is one-shot: it sends one event and is then cleared, so a flag set again
        ' before the next tick still sends only one event.
        If PFD1.Soft1 Then
            Fsx_SimConnect.TransmitClientEvent(0, PFDSoft.s1, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.Soft1 = False
        End If
        If PFD1.Soft2 Then
            Fsx_SimConnect.TransmitClientEvent(0, PFDSoft.s2, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.Soft2 = False
        End If
        If PFD1.Soft3 Then
            Fsx_SimConnect.TransmitClientEvent(0, PFDSoft.s3, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.Soft3 = False
        End If
        If PFD1.Soft4 Then
            Fsx_SimConnect.TransmitClientEvent(0, PFDSoft.s4, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.Soft4 = False
        End If
        If PFD1.Soft5 Then
            Fsx_SimConnect.TransmitClientEvent(0, PFDSoft.s5, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.Soft5 = False
        End If
        If PFD1.Soft6 Then ' This one is a toggle in FSX so you need to repeat it 
            Fsx_SimConnect.TransmitClientEvent(0, PFDSoft.s6, 1, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.Soft6 = False
        End If
        If PFD1.Soft7 Then
            Fsx_SimConnect.TransmitClientEvent(0, PFDSoft.s7, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.Soft7 = False
        End If
        If PFD1.Soft8 Then
            Fsx_SimConnect.TransmitClientEvent(0, PFDSoft.s8, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.Soft8 = False
        End If
        If PFD1.Soft9 Then
            Fsx_SimConnect.TransmitClientEvent(0, PFDSoft.s9, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.Soft9 = False
        End If
        If PFD1.Soft10 Then
            Fsx_SimConnect.TransmitClientEvent(0, PFDSoft.s10, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.Soft10 = False
        End If
        If PFD1.Soft11 Then
            Fsx_SimConnect.TransmitClientEvent(0, PFDSoft.s11, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.Soft11 = False
        End If
        If PFD1.Soft12 Then
            Fsx_SimConnect.TransmitClientEvent(0, PFDSoft.s12, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.Soft12 = False
        End If

    End Sub

    'New Event: Set_PFD1_Alt_Ref
    '================================

    'Sub procedure:   Set_PFD1_Alt_Ref
    ' Handles the altitude selection for the auto pilot Altitude
    ' While you can't see the value of the reference in the G1000 ( the triangle selector is done by the sim but the changes are reflected on the text from the sim)
    ' We must keep track of the variable ourselves  as we get the ref from the AP_ALT_HOLD_VAR:Index  issuing a global variable 

    'Remarks:

    'Vars Used:
    'AP_Alt_Ref: double
    'PFD1.RAlt100: byte
    'PFD1.RAlt1k: byte
    'PrevAlt100: Byte
    'Prev1k: Byte
    'bSetVar: boolean


    Private Sub Set_PFD1_Alt_Ref()
        ' Proceess the PFD knobs to detect the positions of the knobs in the G1000
        Static Init As Boolean = True
        ' bSetVar collects changes from both knobs, so at most one altitude set goes out per tick.
        ' It is cleared right after sending.
        Static bSetVar As Boolean = False
        Static PrevAlt100 As Byte
        Static Prev1k As Byte
        ' The first call records both altitude knobs as the baseline and sends no altitude set.
        If Init Then
            Init = False
            PrevAlt100 = PFD1.RAlt100
            Prev1k = PFD1.RAlt1k

        Else
            ' First process the 100 ft bug
            If PFD1.RAlt100 > PrevAlt100 Then
                ' AP_Alt_Ref is overwritten on every sim frame by the data callback. These steps
                ' therefore adjust the sim's latest target, not a local running total. Example:
                ' the sim reports 4000 and the 100 ft knob moves up, so 4100 is sent.
                bSetVar = True
                ' the knob has turned up 
                If (PFD1.RAlt100 - PrevAlt100) < 10 Then
                    ' Turned up by one knob setting add 100 feet to the altitude
                    AP_Alt_Ref = AP_Alt_Ref + 100
                Else
                    ' turned down by one so take away from the setting by 100 feet
                    AP_Alt_Ref = AP_Alt_Ref - 100
                    ' The clamp is applied only after a decrease. The event data is unsigned, so a
                    ' negative target cannot be sent. Example: 60 minus 100 gives -40, which is
                    ' sent as 0.
                    If AP_Alt_Ref < 0 Then
                        AP_Alt_Ref = 0
                    End If
                End If
            ElseIf PFD1.RAlt100 < PrevAlt100 Then
                bSetVar = True
                ' the knob has turned down
                If (PrevAlt100 - PFD1.RAlt100) < 10 Then
                    ' we turned down by one knolb setting so remove to the altitude
                    AP_Alt_Ref = AP_Alt_Ref - 100
                    If AP_Alt_Ref < 0 Then
                        AP_Alt_Ref = 0
                    End If
                Else
                    ' we turned up by one thu add 100 feet to the altitude
                    AP_Alt_Ref = AP_Alt_Ref + 100
                End If
            End If
            ' Second process the 1000 ft bug
            If PFD1.RAlt1k > Prev1k Then
                ' The 100 ft step is applied before the 1000 ft step, and the clamp sits between
                ' them, so the order changes the result. Example: target 500 with the 100 knob up
                ' and the 1000 knob down in one tick gives 600, then -400, clamped to 0. The other
                ' order would end at 100.
                bSetVar = True
                ' the knob has turned up 
                If (PFD1.RAlt1k - Prev1k) < 10 Then
                    ' Turned up by one knob setting add 1000 feet to the altitude
                    AP_Alt_Ref = AP_Alt_Ref + 1000
                Else
                    ' turned down by one so take away from the setting by 1000 feet
                    AP_Alt_Ref = AP_Alt_Ref - 1000
                    If AP_Alt_Ref < 0 Then
                        AP_Alt_Ref = 0
                    End If
                End If
            ElseIf PFD1.RAlt1k < Prev1k Then
                bSetVar = True
                ' the knob has turned down
                If (Prev1k - PFD1.RAlt1k) < 10 Then
                    ' we turned down by one knolb setting so remove to the altitude
                    AP_Alt_Ref = AP_Alt_Ref - 1000
                    If AP_Alt_Ref < 0 Then
                        AP_Alt_Ref = 0
                    End If
                Else
                    ' we turned up by one thu add 1000 feet to the altitude
                    AP_Alt_Ref = AP_Alt_Ref + 1000
                End If
            End If
            PrevAlt100 = PFD1.RAlt100
            Prev1k = PFD1.RAlt1k
            ' One set event carries the combined change of both knobs. Example: 2050 with the 100
            ' knob up and the 1000 knob down sends 1150.
            If bSetVar Then
                bSetVar = False
                Fsx_SimConnect.TransmitClientEvent(0, APEvents.Ap_Alt_Set, AP_Alt_Ref, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            End If
        End If
    End Sub


    'New Procedure: Set_PFD1_AP
    '================================

    'Sub procedure:   Set_PFD1_AP
    'Handles the toggle autopilot functions for the G1000

    'Remarks:

    'Vars Used:
    'PFD1.AP: Boolean
    'PFD1.ALT: Boolean
    'PFD1.APR: Boolean
    'PFD1.HDG: Boolean
    'PFD1.NAV: Boolean
    'PFD1.NoseDn: Boolean
    'PFD1.NoseUP: Boolean
    'PFD1.FD5: Boolean

    Private Sub Set_PFD1_AP()
        ' Handles the some infrequent comands in the autopilot
        If PFD1.AP Then ' engage disengage the AP
            ' Each flag sends one event and is cleared. On the PFD the nose buttons send
            ' pitch-reference events; the MFD version of this method uses them to change the
            ' altitude target instead.
            Fsx_SimConnect.TransmitClientEvent(0, APEvents.AP_Master, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.AP = False
        End If
        If PFD1.ALT Then ' Altitude hold 
            Fsx_SimConnect.TransmitClientEvent(0, APEvents.AP_Alt, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.ALT = False
        End If
        If PFD1.APR Then
            ' APR hold
            Fsx_SimConnect.TransmitClientEvent(0, APEvents.AP_APR, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.APR = False
        End If
        If PFD1.HDG Then
            ' HDG hold 
            Fsx_SimConnect.TransmitClientEvent(0, APEvents.AP_HDG, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.HDG = False
        End If
        If PFD1.NAV Then
            ' Nav-GPS hold 
            Fsx_SimConnect.TransmitClientEvent(0, APEvents.AP_NAV, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.NAV = False
        End If
        If PFD1.FD5 Then
            ' Flight director
            Fsx_SimConnect.TransmitClientEvent(0, APEvents.AP_FD, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.FD5 = False
        End If
        If PFD1.NoseDn Then
            ' Nose dn
            Fsx_SimConnect.TransmitClientEvent(0, APEvents.AP_NoseD, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.NoseDn = False
        End If
        If PFD1.NoseUP Then
            ' Nose up
            Fsx_SimConnect.TransmitClientEvent(0, APEvents.AP_NoseU, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.NoseUP = False
        End If
        If PFD1.YD Then
            ' Invert yaw damper (Right now only ON) 
            Fsx_SimConnect.TransmitClientEvent(0, APEvents.AP_Yaw_Damp, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.YD = False
        End If
    End Sub


    'New Procedure: Set_PFD1_Course
    '================================

    'Sub procedure:   Set_PFD1_Course()

    'Summary:
    'Handles the nav course setting for the autopilot.

    'Parameters:

    'Remarks:
    ' While we see the COURSE value In the GPS, we don't see the KOHLSMANN value,  every funciton has to be cancelled if we want to see it work!!!! a lot of manipulation here
    ' In this function we grab the variable that was enabled by the sim and use it to deliver the function.

    'Vars Used:
    'OBS1Ref: double
    'PFD1.RCourse: byte
    'PFD1.RPress: byte
    'PrevPressure: Static Byte
    'PrevOBS1: Static Byte
    'Init: Boolean
    'PFD1.SYncCourse: boolean


    Private Sub Set_PFD1_Course()
        ' Proceess the PFD knobs to detect the positions of the knobs in the G1000
        Static Init As Boolean = True
        ' OBS and altimeter pressure use the same rollover decoder as the radio knobs, each with
        ' its own baseline.
        Static PrevOBS1 As Byte
        Static PrevPressure As Byte

        If Init Then
            Init = False
            PrevOBS1 = PFD1.RCourse
            PrevPressure = PFD1.RPress

        Else
            If PFD1.RCourse > PrevOBS1 Then
                '  the knob has turned 
                If (PFD1.RCourse - PrevOBS1) < 10 Then
                    ' Turned up by one knob setting
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.OBS1_Inc, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                Else
                    ' turned down by one
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.OBS1_Dec, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)

                End If
            ElseIf PFD1.RCourse < PrevOBS1 Then
                ' the knob has turned down
                If (PrevOBS1 - PFD1.RCourse) < 10 Then
                    ' we turned down by one knob setting
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.OBS1_Dec, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                Else
                    ' we turned up by one
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.OBS1_Inc, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                End If
            End If
            ' Process the altimeter pressure comands
            If PFD1.RPress > PrevPressure Then
                ' the knob has turned up 
                If (PFD1.RPress - PrevPressure) < 10 Then
                    ' Turned up by one knob setting
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.Kohlsmann_inc, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                Else
                    ' turned down by one
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.Kohlsmann_dec, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                End If
            ElseIf PFD1.RPress < PrevPressure Then
                If (PrevPressure - PFD1.RPress) < 10 Then
                    ' we turned down by one knob setting
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.Kohlsmann_dec, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                Else
                    ' we turned up by one
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.Kohlsmann_inc, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                End If
            End If
            PrevOBS1 = PFD1.RCourse
            PrevPressure = PFD1.RPress
        End If
        ' Unlike the knobs, the sync button is read outside the Init test, so a press on the very
        ' first call is sent too. OBS1Ref is sent rounded to whole degrees as event data.
        If PFD1.SYncCourse Then
            Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.OBS1_Set, OBS1Ref, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.SYncCourse = False
        End If
    End Sub


    'New Procedure: Set_PFD1_GPS
    '================================

    'Sub procedure:   Set_PFD1_GPS()

    'Summary:
    'Processes the GPS related comands.

    'Parameters:

    'Remarks:

    'Vars Used:
    'PFD1.RPage: byte
    'PFD1.RGroup: byte
    'PFD1.RZoom: byte
    'PrevPage: Static byte
    'PrevGroup: Static byte
    'PrevZoom: Static Byte
    'PFD1.FPL: Boolean
    'PFD1.GoDirect: boolean
    'PFD1.PROC: boolean
    'PFD1.Menu: boolean
    'PFD1.CLR: boolean
    'PFD1.ENT: boolean
    'PFD1.PushGPS: boolean


    Private Sub Set_PFD1_GPS()

        ' The page, group and zoom knobs use the same rollover decoder; turning the zoom knob up
        ' maps to zoom in.
        Static Init As Boolean = True
        Static PrevPage As Byte
        Static PrevGroup As Byte
        Static PrevZoom As Byte

        If Init Then
            Init = False
            PrevPage = PFD1.RPage
            PrevGroup = PFD1.RGroup
            PrevZoom = PFD1.RZoom
        Else


            If PFD1.RPage > PrevPage Then
                ' the knob has turned 
                If (PFD1.RPage - PrevPage) < 10 Then
                    ' Turned up by one knob setting
                    Fsx_SimConnect.TransmitClientEvent(0, PFD_GPSEvents.PKNOB_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                Else
                    ' turned down by one
                    Fsx_SimConnect.TransmitClientEvent(0, PFD_GPSEvents.PKNOB_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                End If
            ElseIf PFD1.RPage < PrevPage Then
                ' the knob has turned down
                If (PrevPage - PFD1.RPage) < 10 Then
                    ' we turned down by one knob setting
                    Fsx_SimConnect.TransmitClientEvent(0, PFD_GPSEvents.PKNOB_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                Else
                    ' we turned up by one
                    Fsx_SimConnect.TransmitClientEvent(0, PFD_GPSEvents.PKNOB_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                End If
            End If
            ' Group or power control
            If PFD1.RGroup > PrevGroup Then
                ' the knob has turned 
                If (PFD1.RGroup - PrevGroup) < 10 Then
                    ' Turned up by one knob setting
                    Fsx_SimConnect.TransmitClientEvent(0, PFD_GPSEvents.GKNOB_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                Else
                    ' turned down by one
                    Fsx_SimConnect.TransmitClientEvent(0, PFD_GPSEvents.GKNOB_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                End If
            ElseIf PFD1.RGroup < PrevGroup Then
                ' the knob has turned down
                If (PrevGroup - PFD1.RGroup) < 10 Then
                    ' we turned down by one knob setting
                    Fsx_SimConnect.TransmitClientEvent(0, PFD_GPSEvents.GKNOB_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                Else
                    ' we turned up by one
                    Fsx_SimConnect.TransmitClientEvent(0, PFD_GPSEvents.GKNOB_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                End If
            End If
            ' Zoom control
            If PFD1.RZoom > PrevZoom Then
                ' the knob has turned 
                If (PFD1.RZoom - PrevZoom) < 10 Then
                    ' Turned up by one knob setting
                    Fsx_SimConnect.TransmitClientEvent(0, PFD_GPSEvents.ZOOMIN, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                Else
                    ' turned down by one
                    Fsx_SimConnect.TransmitClientEvent(0, PFD_GPSEvents.ZOOMOUT, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                End If
            ElseIf PFD1.RZoom < PrevZoom Then
                ' the knob has turned down
                If (PrevZoom - PFD1.RZoom) < 10 Then
                    ' we turned down by one knob setting
                    Fsx_SimConnect.TransmitClientEvent(0, PFD_GPSEvents.ZOOMOUT, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                Else
                    ' we turned up by one
                    Fsx_SimConnect.TransmitClientEvent(0, PFD_GPSEvents.ZOOMIN, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                End If
            End If
            PrevGroup = PFD1.RGroup
            PrevPage = PFD1.RPage
            PrevZoom = PFD1.RZoom
        End If
        ' Here the individual functions in the GPS are evaluated for change
        ' contrary to the soft keys in the GPS these do not flip states so there is no need 
        ' to send them twice.
        If PFD1.FPL Then
            ' These buttons are read outside the Init test, so presses during the first call are
            ' sent as well.
            Fsx_SimConnect.TransmitClientEvent(0, PFD_GPSEvents.FPL, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.FPL = False
        End If
        If PFD1.GoDirect Then
            Fsx_SimConnect.TransmitClientEvent(0, PFD_GPSEvents.DIRECTO, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.GoDirect = False
        End If
        If PFD1.PROC Then
            Fsx_SimConnect.TransmitClientEvent(0, PFD_GPSEvents.PROC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.PROC = False
        End If
        If PFD1.Menu Then
            Fsx_SimConnect.TransmitClientEvent(0, PFD_GPSEvents.MENU, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.Menu = False
        End If
        If PFD1.CLR Then
            Fsx_SimConnect.TransmitClientEvent(0, PFD_GPSEvents.CLEAR, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.CLR = False
        End If
        If PFD1.ENT Then
            Fsx_SimConnect.TransmitClientEvent(0, PFD_GPSEvents.ENTER, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.ENT = False
        End If
        If PFD1.PushGPS Then
            Fsx_SimConnect.TransmitClientEvent(0, PFD_GPSEvents.CURSOR, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            PFD1.PushGPS = False
        End If

    End Sub

#End Region


#Region "MFD1 Routines"
    'New Subroutine: Process_MFD1
    '===============

    'Method:   Process_MFD1

    'Summary:
    'Processes the COM-NAV switching flags.

    'Parameters:

    'Remarks:
    'This procedure verifies if any switching between COM1-COM2 or NAV1-NAV2 
    'frequencies has been made and updates the displayed numer of the switched
    'frequency.


    'Vars Used:
    'MFD1.NumCom: byte

    Public Sub Process_MFD1()
        ' This is the same alternation as in Process_PFD1, applied to the MFD's own counters. Both
        ' panels drive the same sim radios, so the PFD and MFD selections can point at different
        ' radios at once.
        If MFD1.PushCom Then
            MFD1.NumCom += 1
            If MFD1.NumCom = 3 Then
                MFD1.NumCom = 1
            End If
            MFD1.PushCom = False
        End If

        If MFD1.PushNav Then
            MFD1.NumNav += 1
            If MFD1.NumNav = 3 Then
                MFD1.NumNav = 1
            End If
            MFD1.PushNav = False
        End If

        ' This runs after Process_PFD1 in each tick, so altitude changes from both panels in one
        ' tick add up. The MFD starts from the value the PFD routine left in AP_Alt_Ref.
        Set_MFD1_Nav()
        set_MFD1_Com()
        Set_MFD1_Bug()
        Set_MFD1_Soft()
        Set_MFD1_Alt_Ref()
        Set_MFD1_AP()
        Set_MFD1_Course()
        Set_MFD1_GPS()
    End Sub


    'New Procedure: Set_MFD1_Nav
    '================================

    'Sub procedure:   Set_MFD1_Nav
    '================= 
    'Summary:
    'Manages the nav radio

    'Parameters:

    'Remarks:

    'Vars Used:
    'MFD1.NumNav: byte
    'MFD1.RNavA:
    'MFD1.NavB: 
    'PrevMfdNavA: Static byte
    'PrevMfdNavB: Static byte
    'Init: static boolean

    Private Sub Set_MFD1_Nav()

        ' So first time Previous variable arent set default to force initialization
        Static Init As Boolean = True
        ' The MFD keeps baselines separate from the PFD decoder, so turning one panel never reads
        ' as a turn on the other.
        Static PrevMfdNavA As Byte
        Static PrevMfdNavB As Byte
        If Init Then
            Init = False
            PrevMfdNavA = MFD1.RNavA
            PrevMfdNavB = MFD1.RNavB
        Else
            ' Any NumNav value other than 1 drives NAV2, just as on the PFD.
            If MFD1.NumNav = 1 Then ' we are controlling num 1
                ' The rollover rule is the same as on the PFD: under 10 is a real turn, 10 or more
                ' reverses the direction.
                If MFD1.RNavA > PrevMfdNavA Then ' the knob has turned up by one or more
                    If (MFD1.RNavA - PrevMfdNavA) < 10 Then ' we turned up by one so increment the value
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N1K_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned down by more than ten so decrement the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N1K_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                ElseIf MFD1.RNavA < PrevMfdNavA Then ' the knob has turned down by one or more
                    If (PrevMfdNavA - MFD1.RNavA) < 10 Then ' turned down by one so decrement the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N1K_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned up more than 1 so increment the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N1K_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                End If
                If MFD1.RNavB > PrevMfdNavB Then ' the knob has turned up by one or more
                    If (MFD1.RNavB - PrevMfdNavB) < 10 Then ' we turned up by one so increment the value
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N1M_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned down by more than ten so decrement the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N1M_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                ElseIf MFD1.RNavB < PrevMfdNavB Then ' the knob has turned down by one or more
                    If (PrevMfdNavB - MFD1.RNavB) < 10 Then ' turned down by one so decrement the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N1M_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned up more than 1 so increment the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N1M_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                End If
                PrevMfdNavA = MFD1.RNavA
                PrevMfdNavB = MFD1.RNavB
                If MFD1.SNAV Then ' Push button that want to change to COn2
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N1_Swap, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    MFD1.SNAV = False
                End If
            Else ' we are controlling the inactive so NAV 2
                If MFD1.RNavA > PrevMfdNavA Then ' the knob has turned up by one or more
                    If (MFD1.RNavA - PrevMfdNavA) < 10 Then ' we turned up by one so increment the value
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N2K_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned down by more than ten so decrement the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N2K_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                ElseIf MFD1.RNavA < PrevMfdNavA Then ' the knob has turned down by one or more
                    If (PrevMfdNavA - MFD1.RNavA) < 10 Then ' turned down by one so decrement the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N2K_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned up more than 1 so increment the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N2K_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                End If
                If MFD1.RNavB > PrevMfdNavB Then ' the knob has turned up by one or more
                    If (MFD1.RNavB - PrevMfdNavB) < 10 Then ' we turned up by one so increment the value
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N2M_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned down by more than ten so decrement the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N2M_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                ElseIf MFD1.RNavB < PrevMfdNavB Then ' the knob has turned down by one or more
                    If (PrevMfdNavB - MFD1.RNavB) < 10 Then ' turned down by one so decrement the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N2M_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned up more than 1 so increment the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N2M_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                End If
                PrevMfdNavA = MFD1.RNavA
                PrevMfdNavB = MFD1.RNavB
                If MFD1.SNAV Then ' Push button that want to change to COn2
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.N2_Swap, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    MFD1.SNAV = False
                End If
            End If
        End If

    End Sub

    'New Procedure: set_MFD1_Com
    '================================

    'Sub procedure:   set_MFD1_Com()

    'Summary:
    'Manages the com radio

    'Parameters:

    'Remarks:

    'Vars Used:
    'MFD1.NumCom
    'MFD1.RComA: byte
    'MFD1.RComB: byte
    'PrevMfdComA: static Byte
    'PrevMfdComB: static byte

    ' Decoder for the COM frequency function
    Private Sub set_MFD1_Com()
        Static Init As Boolean = True
        Static PrevMfdComA As Byte
        Static PrevMfdComB As Byte
        ' The first call records a baseline and sends nothing, as in set_PFD1_Com.
        If Init Then
            Init = False
            PrevMfdComA = MFD1.RComA
            PrevMfdComB = MFD1.RComB
        Else
            ' Any NumCom value other than 1 drives COM2.
            If MFD1.NumCom = 1 Then ' we are controlling the active com 1
                If MFD1.RComA > PrevMfdComA Then ' the knob has turned up by one or more
                    If (MFD1.RComA - PrevMfdComA) < 10 Then ' we turned up by one so increment the value
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C1K_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned down by more than ten so decrement the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C1K_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                ElseIf MFD1.RComA < PrevMfdComA Then ' the knob has turned down by one
                    If (PrevMfdComA - MFD1.RComA) < 10 Then ' we turned down by one so decrement the value
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C1K_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned down by less one so increment the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C1K_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                End If
                If MFD1.RComB > PrevMfdComB Then ' the knob has turned up by one or more
                    If (MFD1.RComB - PrevMfdComB) < 10 Then ' we turned up by one so increment the value
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C1M_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned down by more than ten so decrement the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C1M_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                ElseIf MFD1.RComB < PrevMfdComB Then ' the knob has turned down by one
                    If (PrevMfdComB - MFD1.RComB) < 10 Then ' turned down by one so decrement the value
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C1M_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned down by more than ten so increment the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C1M_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                End If
                PrevMfdComA = MFD1.RComA
                PrevMfdComB = MFD1.RComB
                If MFD1.SCOM Then ' Push button that want to change to COn2
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C1_Swap, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    MFD1.SCOM = False
                End If
            Else ' we are controlling the inactive so COM 2
                If MFD1.RComA > PrevMfdComA Then ' the knob has turned up by one or more
                    If (MFD1.RComA - PrevMfdComA) < 10 Then ' we turned up by one so increment the value
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C2K_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned down by more than ten so decrement the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C2K_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                ElseIf MFD1.RComA < PrevMfdComA Then ' the knob has turned down by one
                    If (PrevMfdComA - MFD1.RComA) < 10 Then ' we turned down by one so decrement the value
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C2K_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned down by less one so increment the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C2K_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                End If
                If MFD1.RComB > PrevMfdComB Then ' the knob has turned up by one or more
                    If (MFD1.RComB - PrevMfdComB) < 10 Then ' we turned up by one so increment the value
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C2M_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned down by more than ten so decrement the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C2M_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                ElseIf MFD1.RComB < PrevMfdComB Then ' the knob has turned down by one
                    If (PrevMfdComB - MFD1.RComB) < 10 Then ' turned down by one so decrement the value
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C2M_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Else ' we turned down by more than ten so increment the number
                        Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C2M_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    End If
                End If
                PrevMfdComA = MFD1.RComA
                PrevMfdComB = MFD1.RComB
                If MFD1.SCOM Then ' Push button that want to change to COn2
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.C2_Swap, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    MFD1.SCOM = False
                End If
            End If
        End If
    End Sub


    'New Procedure: Set_MFD1_Bug
    '================================

    'Sub procedure:   Set_MFD1_Bug
    ' Manages the bug function of assigning a heading in fsx 

    'Remarks:
    'Summary:
    'Manages the bug function of setting a heading

    'Vars Used:
    'MFD1.RHdg: byte
    'PrevMfdBug: Static Byte
    'Init: Boolean
    'MFD1.SSynchro: boolean
    ' This handles the coarse setting of the automatic hdg bug of the aircraft
    ' Coming from the USB signal from 0 to 355 (being the absolute headings of a compas)
    ' By changing the variable O to another in which user set the compas in fsx we make this fucntion generic in the code
    Private Sub Set_MFD1_Bug()
        Static Init As Boolean = True
        Static PrevMfdBug As Byte
        ' The first call records a baseline. Sync is honoured only after that call, and HeadingRef
        ' is rounded to a whole number as event data.
        If Init Then
            Init = False
            PrevMfdBug = MFD1.RHdg
        Else
            If MFD1.RHdg > PrevMfdBug Then ' the knob has turned up by one or more
                If (MFD1.RHdg - PrevMfdBug) < 10 Then ' we turned up by one so increment the value
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.Bug_Inc, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                Else ' we turned down by more than ten so decrement the number
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.Bug_Dec, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                End If
            ElseIf MFD1.RHdg < PrevMfdBug Then ' the knob has turned down by one
                If (PrevMfdBug - MFD1.RHdg) < 10 Then ' we turned down by one so decrement the value
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.Bug_Dec, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                Else ' we turned down by less one so increment the number
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.Bug_Inc, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                End If
            End If
            PrevMfdBug = MFD1.RHdg
            If MFD1.SSynchro Then
                Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.Bug_Set, HeadingRef, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                MFD1.SSynchro = False
            End If
        End If
    End Sub


    'New Procedure: Set_MFD1_Soft
    '================================

    'Sub procedure:   Set_MFD1_Soft
    ' Handles the soft button functions  ( these only play when manipulated in FSX)
    'The Major problem is that some soft keys state flip depending on their state and when you push them 
    'in fsx they will flip the state of the command causing two commands issued to reset the situation

    'Vars Used:
    'MFD1.soft1 - soft12: boolean

    Private Sub Set_MFD1_Soft()
        If MFD1.Soft1 Then
            Fsx_SimConnect.TransmitClientEvent(0, MFDSoft.s1, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.Soft1 = False
        End If
        If MFD1.Soft2 Then
            Fsx_SimConnect.TransmitClientEvent(0, MFDSoft.s2, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.Soft2 = False
        End If
        If MFD1.Soft3 Then
            Fsx_SimConnect.TransmitClientEvent(0, MFDSoft.s3, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.Soft3 = False
        End If
        If MFD1.Soft4 Then
            Fsx_SimConnect.TransmitClientEvent(0, MFDSoft.s4, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.Soft4 = False
        End If
        If MFD1.Soft5 Then
            Fsx_SimConnect.TransmitClientEvent(0, MFDSoft.s5, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.Soft5 = False
        End If
        If MFD1.Soft6 Then ' This one is a toggle in FSX so you need to repeat it 
            Fsx_SimConnect.TransmitClientEvent(0, MFDSoft.s6, 1, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.Soft6 = False
        End If
        If MFD1.Soft7 Then
            Fsx_SimConnect.TransmitClientEvent(0, MFDSoft.s7, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.Soft7 = False
        End If
        If MFD1.Soft8 Then
            Fsx_SimConnect.TransmitClientEvent(0, MFDSoft.s8, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.Soft8 = False
        End If
        If MFD1.Soft9 Then
            Fsx_SimConnect.TransmitClientEvent(0, MFDSoft.s9, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.Soft9 = False
        End If
        If MFD1.Soft10 Then
            Fsx_SimConnect.TransmitClientEvent(0, MFDSoft.s10, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.Soft10 = False
        End If
        If MFD1.Soft11 Then
            Fsx_SimConnect.TransmitClientEvent(0, MFDSoft.s11, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.Soft11 = False
        End If
        If MFD1.Soft12 Then
            Fsx_SimConnect.TransmitClientEvent(0, MFDSoft.s12, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.Soft12 = False
        End If

    End Sub

    'New Event: Set_MFD1_Alt_Ref
    '================================

    'Sub procedure:   Set_MFD1_Alt_Ref
    ' Handles the altitude selection for the auto pilot Altitude
    ' While you can't see the value of the reference in the G1000 ( the triangle selector is done by the sim but the changes are reflected on the text from the sim)
    ' We must keep track of the variable ourselves  as we get the ref from the AP_ALT_HOLD_VAR:Index  issuing a global variable 

    'Remarks:

    'Vars Used:
    'AP_Alt_Ref: double
    'MFD1.RAlt100: byte
    'MFD1.RAlt1k: byte
    'PrevMfdAlt100: Byte
    'PrevMfd1k: Byte
    'bSetVar: boolean


    Private Sub Set_MFD1_Alt_Ref()
        ' Proceess the MFD knobs to detect the positions of the knobs in the G1000
        Static Init As Boolean = True
        ' As on the PFD, bSetVar collects both knobs into at most one altitude set per tick.
        Static bSetVar As Boolean = False
        Static PrevMfdAlt100 As Byte
        Static PrevMfd1k As Byte
        If Init Then
            Init = False
            PrevMfdAlt100 = MFD1.RAlt100
            PrevMfd1k = MFD1.RAlt1k

        Else
            ' First process the 100 ft bug
            If MFD1.RAlt100 > PrevMfdAlt100 Then
                ' This adjusts the same AP_Alt_Ref that the PFD and the sim data callback write.
                bSetVar = True
                ' the knob has turned up 
                If (MFD1.RAlt100 - PrevMfdAlt100) < 10 Then
                    ' Turned up by one knob setting add 100 feet to the altitude
                    AP_Alt_Ref = AP_Alt_Ref + 100
                Else
                    ' turned down by one so take away from the setting by 100 feet
                    AP_Alt_Ref = AP_Alt_Ref - 100
                    If AP_Alt_Ref < 0 Then
                        AP_Alt_Ref = 0
                    End If
                End If
            ElseIf MFD1.RAlt100 < PrevMfdAlt100 Then
                bSetVar = True
                ' the knob has turned down
                If (PrevMfdAlt100 - MFD1.RAlt100) < 10 Then
                    ' we turned down by one knolb setting so remove to the altitude
                    AP_Alt_Ref = AP_Alt_Ref - 100
                    If AP_Alt_Ref < 0 Then
                        AP_Alt_Ref = 0
                    End If
                Else
                    ' we turned up by one thu add 100 feet to the altitude
                    AP_Alt_Ref = AP_Alt_Ref + 100
                End If
            End If
            ' Second process the 1000 ft bug
            If MFD1.RAlt1k > PrevMfd1k Then
                bSetVar = True
                ' the knob has turned up 
                If (MFD1.RAlt1k - PrevMfd1k) < 10 Then
                    ' Turned up by one knob setting add 1000 feet to the altitude
                    AP_Alt_Ref = AP_Alt_Ref + 1000
                Else
                    ' turned down by one so take away from the setting by 1000 feet
                    AP_Alt_Ref = AP_Alt_Ref - 1000
                    If AP_Alt_Ref < 0 Then
                        AP_Alt_Ref = 0
                    End If
                End If
            ElseIf MFD1.RAlt1k < PrevMfd1k Then
                bSetVar = True
                ' the knob has turned down
                If (PrevMfd1k - MFD1.RAlt1k) < 10 Then
                    ' we turned down by one knolb setting so remove to the altitude
                    AP_Alt_Ref = AP_Alt_Ref - 1000
                    If AP_Alt_Ref < 0 Then
                        AP_Alt_Ref = 0
                    End If
                Else
                    ' we turned up by one thu add 1000 feet to the altitude
                    AP_Alt_Ref = AP_Alt_Ref + 1000
                End If
            End If
            PrevMfdAlt100 = MFD1.RAlt100
            PrevMfd1k = MFD1.RAlt1k
            ' One set event carries the combined change. The 100 ft step comes before the 1000 ft
            ' step, with the clamp at 0 between them.
            If bSetVar Then
                bSetVar = False
                Fsx_SimConnect.TransmitClientEvent(0, APEvents.Ap_Alt_Set, AP_Alt_Ref, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            End If
        End If
    End Sub


    'New Procedure: Set_MFD1_AP
    '================================

    'Sub procedure:   Set_MFD1_AP
    'Handles the toggle autopilot functions for the G1000

    'Remarks:

    'Vars Used:
    ' MFD1.AP: Boolean
    'MFD1.ALT: Boolean
    'MFD1.APR: Boolean
    'MFD1.HDG: Boolean
    'MFD1.NAV: Boolean
    'MFD1.NoseDn: Boolean
    'MFD1.NoseUP: Boolean
    'MFD1.FD5: Boolean

    Private Sub Set_MFD1_AP()
        ' Handles the some infrequent comands in the autopilot
        If MFD1.AP Then ' engage disengage the AP
            Fsx_SimConnect.TransmitClientEvent(0, APEvents.AP_Master, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.AP = False
        End If
        If MFD1.ALT Then ' Altitude hold 
            Fsx_SimConnect.TransmitClientEvent(0, APEvents.AP_Alt, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.ALT = False
        End If
        If MFD1.APR Then
            ' APR hold
            Fsx_SimConnect.TransmitClientEvent(0, APEvents.AP_APR, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.APR = False
        End If
        If MFD1.HDG Then
            ' HDG hold 
            Fsx_SimConnect.TransmitClientEvent(0, APEvents.AP_HDG, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.HDG = False
        End If
        If MFD1.NAV Then
            ' Nav-GPS hold 
            Fsx_SimConnect.TransmitClientEvent(0, APEvents.AP_NAV, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.NAV = False
        End If
        If MFD1.FD5 Then
            ' Flight director
            Fsx_SimConnect.TransmitClientEvent(0, APEvents.AP_FD, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.FD5 = False
        End If
        ' Unlike the PFD, the MFD nose buttons move the altitude target by 100 ft instead of
        ' sending pitch events.
        If MFD1.NoseDn Then
            ' We are mimicking the function with a change of altitude hold of 100 ft per push
            If AP_Alt_Ref > 0 Then
                ' The target is lowered only while it is above 0. The lowered value is kept until
                ' the next sim frame overwrites it.
                AP_Alt_Ref = AP_Alt_Ref - 100
            End If
            Fsx_SimConnect.TransmitClientEvent(0, APEvents.Ap_Alt_Set, AP_Alt_Ref, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.NoseDn = False
        End If
        If MFD1.NoseUP Then
            ' The raised value is sent but not stored, and AP_Alt_Ref catches up when the sim
            ' reports the new target. Example: target 3000, NoseUP sends 3100, and AP_Alt_Ref
            ' stays 3000 until the next frame.
            Fsx_SimConnect.TransmitClientEvent(0, APEvents.Ap_Alt_Set, AP_Alt_Ref + 100, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.NoseUP = False
        End If
        If MFD1.YD Then
            ' Invert yaw damper (Right now only ON) 
            Fsx_SimConnect.TransmitClientEvent(0, APEvents.AP_Yaw_Damp, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.YD = False
        End If
    End Sub


    'New Procedure: Set_MFD1_Course
    '================================

    'Sub procedure:   Set_MFD1_Course()

    'Summary:
    'Handles the nav course setting for the autopilot.

    'Parameters:

    'Remarks:
    'While we see the COURSE value In the GPS, we don't see the KOHLSMANN value,  every funciton has to be cancelled if we want to see it work!!!! a lot of manipulation here
    'Contrary to the PFD the MFD provides a single window from which we can get both the obs and the pressure, In this funciton we manage this situation
    'separating the course an pressure

    'Vars Used:
    'OBS1Ref: double
    'MFD1.RCourse: byte
    'MFD1.RPress: byte
    'PrevMfdPressure: Static Byte
    'PrevMfdOBS1: Static Byte
    'Init: Boolean
    'MFD1.SYncCourse: boolean

    Private Sub Set_MFD1_Course()
        ' Proceess the MFD knobs to detect the positions of the knobs in the G1000
        Static Init As Boolean = True
        Static PrevMfdOBS1 As Byte
        Static PrevMfdPressure As Byte

        ' The first call records the course and pressure baselines and sends nothing for the
        ' knobs.
        If Init Then
            Init = False
            PrevMfdOBS1 = MFD1.RCourse
            PrevMfdPressure = MFD1.RPress


        Else
            If MFD1.RCourse > PrevMfdOBS1 Then
                '  the knob has turned 
                If (MFD1.RCourse - PrevMfdOBS1) < 10 Then
                    ' Turned up by one knob setting
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.OBS1_Inc, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                Else
                    ' turned down by one
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.OBS1_Dec, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)

                End If
            ElseIf MFD1.RCourse < PrevMfdOBS1 Then
                ' the knob has turned down
                If (PrevMfdOBS1 - MFD1.RCourse) < 10 Then
                    ' we turned down by one knob setting
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.OBS1_Dec, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                Else
                    ' we turned up by one
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.OBS1_Inc, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                End If
            End If
            ' Process the altimeter pressure comands
            If MFD1.RPress > PrevMfdPressure Then
                ' the knob has turned up 
                If (MFD1.RPress - PrevMfdPressure) < 10 Then
                    ' Turned up by one knob setting
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.Kohlsmann_inc, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                Else
                    ' turned down by one
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.Kohlsmann_dec, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                End If
            ElseIf MFD1.RPress < PrevMfdPressure Then
                If (PrevMfdPressure - MFD1.RPress) < 10 Then
                    ' we turned down by one knob setting
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.Kohlsmann_dec, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                Else
                    ' we turned up by one
                    Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.Kohlsmann_inc, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                End If
            End If
            PrevMfdOBS1 = MFD1.RCourse
            PrevMfdPressure = MFD1.RPress
        End If
        ' The sync button is read outside the Init test, so it also works on the first call.
        If MFD1.SYncCourse Then
            Fsx_SimConnect.TransmitClientEvent(0, AvionicEvents.OBS1_Set, OBS1Ref, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.SYncCourse = False
        End If
    End Sub


    'New Procedure: Set_MFD1_GPS
    '================================

    'Sub procedure:   Set_MFD1_GPS

    'Summary:
    'Processes the GPS related comands.

    'Parameters:

    'Remarks:

    'Vars Used:
    'MFD1.RPage: byte
    'MFD1.RGroup: byte
    'MFD1.RZoom: byte
    'PrevMfdPage: Static byte
    'PrevMfdGroup: Static byte
    'PrevMfdZoom: Static Byte
    'MFD1.FPL: Boolean
    'MFD1.GoDirect: boolean
    'MFD1.PROC: boolean
    'MFD1.Menu: boolean
    'MFD1.CLR: boolean
    'MFD1.ENT: boolean
    'MFD1.PushGPS: boolean


    Private Sub Set_MFD1_GPS()

        Static Init As Boolean = True
        Static PrevMfdPage As Byte
        Static PrevMfdGroup As Byte
        Static PrevMfdZoom As Byte

        ' The first call records the page, group and zoom baselines.
        If Init Then
            Init = False
            PrevMfdPage = MFD1.RPage
            PrevMfdGroup = MFD1.RGroup
            PrevMfdZoom = MFD1.RZoom
        Else


            If MFD1.RPage > PrevMfdPage Then
                ' the knob has turned 
                If (MFD1.RPage - PrevMfdPage) < 10 Then
                    ' Turned up by one knob setting
                    Fsx_SimConnect.TransmitClientEvent(0, MFD_GPSEvents.PKNOB_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                Else
                    ' turned down by one
                    Fsx_SimConnect.TransmitClientEvent(0, MFD_GPSEvents.PKNOB_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                End If
            ElseIf MFD1.RPage < PrevMfdPage Then
                ' the knob has turned down
                If (PrevMfdPage - MFD1.RPage) < 10 Then
                    ' we turned down by one knob setting
                    Fsx_SimConnect.TransmitClientEvent(0, MFD_GPSEvents.PKNOB_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                Else
                    ' we turned up by one
                    Fsx_SimConnect.TransmitClientEvent(0, MFD_GPSEvents.PKNOB_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                End If
            End If
            ' Group or power control
            If MFD1.RGroup > PrevMfdGroup Then
                ' the knob has turned 
                If (MFD1.RGroup - PrevMfdGroup) < 10 Then
                    ' Turned up by one knob setting
                    Fsx_SimConnect.TransmitClientEvent(0, MFD_GPSEvents.GKNOB_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                Else
                    ' turned down by one
                    Fsx_SimConnect.TransmitClientEvent(0, MFD_GPSEvents.GKNOB_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                End If
            ElseIf MFD1.RGroup < PrevMfdGroup Then
                ' the knob has turned down
                If (PrevMfdGroup - MFD1.RGroup) < 10 Then
                    ' we turned down by one knob setting
                    Fsx_SimConnect.TransmitClientEvent(0, MFD_GPSEvents.GKNOB_DEC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                Else
                    ' we turned up by one
                    Fsx_SimConnect.TransmitClientEvent(0, MFD_GPSEvents.GKNOB_INC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                End If
            End If
            ' Zoom control
            If MFD1.RZoom > PrevMfdZoom Then
                ' the knob has turned 
                If (MFD1.RZoom - PrevMfdZoom) < 10 Then
                    ' Turned up by one knob setting
                    Fsx_SimConnect.TransmitClientEvent(0, MFD_GPSEvents.ZOOMIN, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                Else
                    ' turned down by one
                    Fsx_SimConnect.TransmitClientEvent(0, MFD_GPSEvents.ZOOMOUT, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                End If
            ElseIf MFD1.RZoom < PrevMfdZoom Then
                ' the knob has turned down
                If (PrevMfdZoom - MFD1.RZoom) < 10 Then
                    ' we turned down by one knob setting
                    Fsx_SimConnect.TransmitClientEvent(0, MFD_GPSEvents.ZOOMOUT, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                Else
                    ' we turned up by one
                    Fsx_SimConnect.TransmitClientEvent(0, MFD_GPSEvents.ZOOMIN, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                End If
            End If
            PrevMfdGroup = MFD1.RGroup
            PrevMfdPage = MFD1.RPage
            PrevMfdZoom = MFD1.RZoom
        End If
        ' Here the individual functions in the GPS are evaluated for change
        ' contrary to the soft keys in the GPS these do not flip states so there is no need 
        ' to send them twice.
        If MFD1.FPL Then
            ' These buttons are read outside the Init test, so presses during the first call are
            ' sent.
            Fsx_SimConnect.TransmitClientEvent(0, MFD_GPSEvents.FPL, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.FPL = False
        End If
        If MFD1.GoDirect Then
            Fsx_SimConnect.TransmitClientEvent(0, MFD_GPSEvents.DIRECTO, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.GoDirect = False
        End If
        If MFD1.PROC Then
            Fsx_SimConnect.TransmitClientEvent(0, MFD_GPSEvents.PROC, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.PROC = False
        End If
        If MFD1.Menu Then
            Fsx_SimConnect.TransmitClientEvent(0, MFD_GPSEvents.MENU, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.Menu = False
        End If
        If MFD1.CLR Then
            Fsx_SimConnect.TransmitClientEvent(0, MFD_GPSEvents.CLEAR, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.CLR = False
        End If
        If MFD1.ENT Then
            Fsx_SimConnect.TransmitClientEvent(0, MFD_GPSEvents.ENTER, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.ENT = False
        End If
        If MFD1.PushGPS Then
            Fsx_SimConnect.TransmitClientEvent(0, MFD_GPSEvents.CURSOR, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            MFD1.PushGPS = False
        End If

    End Sub

#End Region


#Region "Audio Panel Routines "
    ' Here we manage the received data from the USB for the audio function  
    ' Send them to fsx, same functions flip the state of the command so we  dont need to repeat 

    'Vars Used:
    'AUD.SMicCom1: boolean
    'AUD.SMicCom2: boolean
    'AUD.SCom1: boolean
    'AUD.SCom2: boolean
    'AUD.SMkr: boolean
    'AUD.SDME: boolean
    'AUD.SNav1: boolean
    'AUD.SNav2: boolean


    Private Sub Process_Audio()
        ' These are one-shot flags, as on the other panels: one event per press, then cleared.
        If AUD.SMicCom1 Then
            Fsx_SimConnect.TransmitClientEvent(0, AUDIO_Events.COM1_SELECT, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            AUD.SMicCom1 = False
        End If
        If AUD.SMicCom2 Then
            Fsx_SimConnect.TransmitClientEvent(0, AUDIO_Events.COM2_SELECT, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            AUD.SMicCom2 = False
        End If
        ' The COM1 button acts only while COM2 is the latched transmitter, and then it toggles
        ' receive-all. While COM1 transmits it sends nothing. The flag is cleared either way, so
        ' an ignored press is not retried.
        If AUD.SCom1 Then
            If C2trans Then
                Fsx_SimConnect.TransmitClientEvent(0, AUDIO_Events.COM_ALL_SET, 1, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            End If
            AUD.SCom1 = False
        End If
        ' This mirrors the COM1 case: the button acts only while COM1 is the latched transmitter.
        If AUD.SCom2 Then
            If C1trans Then
                Fsx_SimConnect.TransmitClientEvent(0, AUDIO_Events.COM_ALL_SET, 1, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            End If
            AUD.SCom2 = False
        End If
        If AUD.SMkr Then
            Fsx_SimConnect.TransmitClientEvent(0, AUDIO_Events.ID_MKR, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            AUD.SMkr = False
        End If
        If AUD.SDME Then
            Fsx_SimConnect.TransmitClientEvent(0, AUDIO_Events.ID_DME, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            AUD.SDME = False
        End If
        If AUD.SNav1 Then
            Fsx_SimConnect.TransmitClientEvent(0, AUDIO_Events.ID_VOR1, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            AUD.SNav1 = False
        End If
        If AUD.SNav2 Then
            Fsx_SimConnect.TransmitClientEvent(0, AUDIO_Events.ID_VOR2, 0, PriorityGroup.SIMCONNECT_GROUP_PRIORITY_HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            AUD.SNav2 = False
        End If

    End Sub

#End Region


    ''' <summary>
    ''' This polls every 50 ms, the interval set in the designer. Panels are processed in a fixed
    ''' order (PFD, MFD, audio), and a panel is skipped until its object exists. Nothing is
    ''' processed while the sim is not linked, since every event goes through Fsx_SimConnect.
    ''' </summary>
    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick
        If Fsx_SimConnect Is Nothing Then
            Exit Sub
        End If
        If PFD1 IsNot Nothing Then
            Process_PFD1()
        End If
        If MFD1 IsNot Nothing Then
            Process_MFD1()
        End If
        If AUD IsNot Nothing Then
            Process_Audio()
        End If
    End Sub

    Private Sub About_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles About.TextChanged

    End Sub
End Class
