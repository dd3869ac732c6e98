''' <summary>
''' Keeps the input state of a HID device, identified by the Pid given to the constructor, and keeps
''' that state current on two worker threads started by the constructor. PfdExecute writes three
''' short reports to the device in a loop. The caller copies each packet it receives into BufferIn,
''' which raises DataAvailable. RecExecute then parses the packet under a lock on the same array.
''' Byte 1 of the packet selects the layout. Packets of type 193 turn button bytes into flags that
''' latch True on a press, and the caller clears a flag by setting its property to False. Packets of
''' type 194 and 195 store raw values that the R-prefixed properties return halved.
''' </summary>
Public Class PFD
    ''' <summary>
    ''' Besides holding the last packet, this array is the lock object shared by the BufferIn setter
    ''' and RecExecute. The shown code only writes it element by element, so both sides always lock
    ''' the same object.
    ''' </summary>
    Private m_BufferIn(10) As Byte

    Private m_NumCom As Byte = 1
    Public Property NumCom() As Byte
        Get
            Return m_NumCom
        End Get
        Set(value As Byte)
            m_NumCom = value
        End Set
    End Property

    Private m_NumNav As Byte = 1
    Public Property NumNav() As Byte
        Get
            Return m_NumNav
        End Get
        Set(value As Byte)
            m_NumNav = value
        End Set
    End Property

    ''' <summary>
    ''' Raw bytes (0 to 255) copied from packets of type 194 and 195, widened to Short. Each field
    ''' keeps its last value until a packet of the same type overwrites it.
    ''' </summary>
    Private m_RZoom As Short
    Private m_RHdg As Short
    Private m_RS38 As Short
    Private m_RS37 As Short
    Private m_RS45B As Short
    Private m_RS45A As Short
    Private m_RS44B As Short
    Private m_RS44A As Short
    Private m_RS43B As Short
    Private m_RS43A As Short
    Private m_RS42B As Short
    Private m_RS42A As Short
    Private m_RS41B As Short
    Private m_RS41A As Short
    ''' <summary>
    ''' The division yields a Double, and the conversion back to Short rounds halves to the even
    ''' number. A raw 7 gives 3.5 and returns 4, a raw 5 gives 2.5 and returns 2, and a raw 255
    ''' returns 128, so results run from 0 to 128. The other halved properties below work the same
    ''' way.
    ''' </summary>
    Public ReadOnly Property RNavA() As Short
        Get
            Return m_RS41A / 2
        End Get
    End Property
    Public ReadOnly Property RNavB() As Short
        Get
            Return m_RS41B / 2
        End Get
    End Property
    Public ReadOnly Property RAlt100() As Short
        Get
            Return m_RS42A / 2
        End Get
    End Property
    Public ReadOnly Property RAlt1k() As Short
        Get
            Return m_RS42B / 2
        End Get
    End Property
    Public ReadOnly Property RComA() As Short
        Get
            Return m_RS43A / 2
        End Get
    End Property
    Public ReadOnly Property RComB() As Short
        Get
            Return m_RS43B / 2
        End Get
    End Property
    Public ReadOnly Property RCourse() As Short
        Get
            Return m_RS44A / 2
        End Get
    End Property
    Public ReadOnly Property RPress() As Short
        Get
            Return m_RS44B / 2
        End Get
    End Property
    Public ReadOnly Property RPage() As Short
        Get
            Return m_RS45A / 2
        End Get
    End Property
    Public ReadOnly Property RGroup() As Short
        Get
            Return m_RS45B / 2
        End Get
    End Property


    Public ReadOnly Property RS37() As Short
        Get
            Return m_RS37
        End Get
    End Property
    Public ReadOnly Property RS38() As Short
        Get
            Return m_RS38
        End Get
    End Property


    ''' <summary>
    ''' Comes from byte 6 of a type 195 packet. Byte 5 of that packet is skipped.
    ''' </summary>
    Public ReadOnly Property RHdg() As Short
        Get
            Return m_RHdg / 2
        End Get
    End Property
    ''' <summary>
    ''' Comes from byte 8 of a type 195 packet. Byte 7 is skipped.
    ''' </summary>
    Public ReadOnly Property RZoom() As Short
        Get
            Return m_RZoom / 2
        End Get
    End Property

    'Buttons
    Private m_S45 As Boolean
    Private m_S44 As Boolean
    Private m_PushCom As Boolean
    Private m_S42 As Boolean
    Private m_PushNav As Boolean
    Private m_S40 As Boolean
    Private m_SSynchro As Boolean
    Private m_S38 As Boolean
    Private m_S37 As Boolean
    Private m_S36 As Boolean
    Private m_S35 As Boolean
    Private m_S34 As Boolean
    Private m_S33 As Boolean
    Private m_S32 As Boolean
    Private m_S31 As Boolean
    Private m_S30 As Boolean
    Private m_S29 As Boolean
    Private m_S28 As Boolean
    Private m_S27 As Boolean

    Private m_SCOM As Boolean

    Private m_Soft12 As Boolean
    Private m_Soft11 As Boolean
    Private m_Soft10 As Boolean
    Private m_Soft9 As Boolean
    Private m_Soft8 As Boolean
    Private m_Soft7 As Boolean
    Private m_Soft6 As Boolean
    Private m_Soft5 As Boolean
    Private m_Soft4 As Boolean
    Private m_Soft3 As Boolean
    Private m_Soft2 As Boolean
    Private m_Soft1 As Boolean

    Private m_SNAV As Boolean
    ''' <summary>
    ''' Fields m_S1 to m_S12 are raised by RecExecute from bytes 2 and 3 of a type 193 packet. They
    ''' are read through the named properties FLC to NoseUP, and S8 and S11 keep their field names.
    ''' </summary>
    Private m_S12 As Boolean
    Private m_S11 As Boolean
    Private m_S10 As Boolean
    Private m_S9 As Boolean
    Private m_S8 As Boolean
    Private m_S7 As Boolean
    Private m_S6 As Boolean
    Private m_S5 As Boolean
    Private m_S4 As Boolean
    Private m_S3 As Boolean
    Private m_S2 As Boolean
    Private m_S1 As Boolean

    Private m_Rel7 As Boolean
    Private m_Rel6 As Boolean
    Private m_Rel5 As Boolean
    Private m_Rel4 As Boolean
    Private m_Rel3 As Boolean
    Private m_Rel2 As Boolean
    Private m_Rel1 As Boolean

    Public WriteOnly Property Rel1() As Boolean
        Set(value As Boolean)
            m_Rel1 = value
        End Set
    End Property
    Public WriteOnly Property Rel2() As Boolean
        Set(value As Boolean)
            m_Rel2 = value
        End Set
    End Property
    Public WriteOnly Property Rel3() As Boolean
        Set(value As Boolean)
            m_Rel3 = value
        End Set
    End Property
    Public WriteOnly Property Rel4() As Boolean
        Set(value As Boolean)
            m_Rel4 = value
        End Set
    End Property
    Public WriteOnly Property Rel5() As Boolean
        Set(value As Boolean)
            m_Rel5 = value
        End Set
    End Property
    Public WriteOnly Property Rel6() As Boolean
        Set(value As Boolean)
            m_Rel6 = value
        End Set
    End Property
    Public WriteOnly Property Rel7() As Boolean
        Set(value As Boolean)
            m_Rel7 = value
        End Set
    End Property

    ''' <summary>
    ''' RecExecute sets this flag to True when a press begins, and nothing in this class sets it
    ''' back. It stays True across later packets until the caller writes False, so a reader can take
    ''' a press at its own pace. Every button property with a setter below follows the same pattern.
    ''' </summary>
    Public Property FLC() As Boolean
        Get
            Return m_S1
        End Get
        Set(value As Boolean)
            m_S1 = value
        End Set
    End Property

    Public Property YD() As Boolean
        Get
            Return m_S2
        End Get
        Set(value As Boolean)
            m_S2 = value
        End Set
    End Property

    Public Property AP() As Boolean
        Get
            Return m_S3
        End Get
        Set(value As Boolean)
            m_S3 = value
        End Set
    End Property

    Public Property HDG() As Boolean
        Get
            Return m_S4
        End Get
        Set(value As Boolean)
            m_S4 = value
        End Set
    End Property

    Public Property FD5() As Boolean
        Get
            Return m_S5
        End Get
        Set(value As Boolean)
            m_S5 = value
        End Set
    End Property
    Public Property APR() As Boolean
        Get
            Return m_S6
        End Get
        Set(value As Boolean)
            m_S6 = value
        End Set
    End Property

    Public Property NAV() As Boolean
        Get
            Return m_S7
        End Get
        Set(value As Boolean)
            m_S7 = value
        End Set
    End Property
    Public Property S8() As Boolean
        Get
            Return m_S8
        End Get
        Set(value As Boolean)
            m_S8 = value
        End Set
    End Property

    Public Property ALT() As Boolean
        Get
            Return m_S9
        End Get
        Set(value As Boolean)
            m_S9 = value
        End Set
    End Property

    Public Property NoseDn() As Boolean
        Get
            Return m_S10
        End Get
        Set(value As Boolean)
            m_S10 = value
        End Set
    End Property
    Public Property S11() As Boolean
        Get
            Return m_S11
        End Get
        Set(value As Boolean)
            m_S11 = value
        End Set
    End Property


    Public Property NoseUP() As Boolean
        Get
            Return m_S12
        End Get
        Set(value As Boolean)
            m_S12 = value
        End Set
    End Property

    Public Property SNAV() As Boolean
        Get
            Return m_SNAV
        End Get
        Set(value As Boolean)
            m_SNAV = value
        End Set
    End Property

    ''' <summary>
    ''' Soft1 to Soft3 are raised from bytes &amp;H20, &amp;H40 and &amp;H80 of packet byte 3. Soft4
    ''' to Soft11 take one bit each of byte 4, and Soft12 is &amp;H1 of byte 5.
    ''' </summary>
    Public Property Soft1() As Boolean
        Get
            Return m_Soft1
        End Get
        Set(value As Boolean)
            m_Soft1 = value
        End Set
    End Property
    Public Property Soft2() As Boolean
        Get
            Return m_Soft2
        End Get
        Set(value As Boolean)
            m_Soft2 = value
        End Set
    End Property
    Public Property Soft3() As Boolean
        Get
            Return m_Soft3
        End Get
        Set(value As Boolean)
            m_Soft3 = value
        End Set
    End Property
    Public Property Soft4() As Boolean
        Get
            Return m_Soft4
        End Get
        Set(value As Boolean)
            m_Soft4 = value
        End Set
    End Property
    Public Property Soft5() As Boolean
        Get
            Return m_Soft5
        End Get
        Set(value As Boolean)
            m_Soft5 = value
        End Set
    End Property
    Public Property Soft6() As Boolean
        Get
            Return m_Soft6
        End Get
        Set(value As Boolean)
            m_Soft6 = value
        End Set
    End Property
    Public Property Soft7() As Boolean
        Get
            Return m_Soft7
        End Get
        Set(value As Boolean)
            m_Soft7 = value
        End Set
    End Property
    Public Property Soft8() As Boolean
        Get
            Return m_Soft8
        End Get
        Set(value As Boolean)
            m_Soft8 = value
        End Set
    End Property
    Public Property Soft9() As Boolean
        Get
            Return m_Soft9
        End Get
        Set(value As Boolean)
            m_Soft9 = value
        End Set
    End Property
    Public Property Soft10() As Boolean
        Get
            Return m_Soft10
        End Get
        Set(value As Boolean)
            m_Soft10 = value
        End Set
    End Property
    Public Property Soft11() As Boolean
        Get
            Return m_Soft11
        End Get
        Set(value As Boolean)
            m_Soft11 = value
        End Set
    End Property
    Public Property Soft12() As Boolean
        Get
            Return m_Soft12
        End Get
        Set(value As Boolean)
            m_Soft12 = value
        End Set
    End Property

    ''' <summary>
    ''' Raised when byte 5 of a type 193 packet equals &amp;H2.
    ''' </summary>
    Public Property SCOM() As Boolean
        Get
            Return m_SCOM
        End Get
        Set(value As Boolean)
            m_SCOM = value
        End Set
    End Property

    Public ReadOnly Property S27() As Boolean
        Get
            Return m_S27
        End Get
    End Property
    Public ReadOnly Property S28() As Boolean
        Get
            Return m_S28
        End Get
    End Property
    Public ReadOnly Property S29() As Boolean
        Get
            Return m_S29
        End Get
    End Property
    Public ReadOnly Property S30() As Boolean
        Get
            Return m_S30
        End Get
    End Property

    ''' <summary>
    ''' Menu, GoDirect, PROC, FPL, ENT and CLR are raised by byte 5 values &amp;H4, &amp;H8,
    ''' &amp;H10, &amp;H20, &amp;H40 and &amp;H80 in that order.
    ''' </summary>
    Public Property Menu() As Boolean
        Get
            Return m_S31
        End Get
        Set(value As Boolean)
            m_S31 = value
        End Set
    End Property

    Public Property GoDirect() As Boolean
        Get
            Return m_S32
        End Get
        Set(value As Boolean)
            m_S32 = value
        End Set
    End Property

    Public Property PROC() As Boolean
        Get
            Return m_S33
        End Get
        Set(value As Boolean)
            m_S33 = value
        End Set
    End Property

    Public Property FPL() As Boolean
        Get
            Return m_S34
        End Get
        Set(value As Boolean)
            m_S34 = value
        End Set
    End Property
    Public Property ENT() As Boolean
        Get
            Return m_S35
        End Get
        Set(value As Boolean)
            m_S35 = value
        End Set
    End Property
    Public Property CLR() As Boolean
        Get
            Return m_S36
        End Get
        Set(value As Boolean)
            m_S36 = value
        End Set
    End Property

    Public ReadOnly Property S37() As Boolean
        Get
            Return m_S37
        End Get
    End Property
    Public ReadOnly Property S38() As Boolean
        Get
            Return m_S38
        End Get
    End Property

    ''' <summary>
    ''' Raised when byte 6 of a type 193 packet equals &amp;H40.
    ''' </summary>
    Public Property SSynchro() As Boolean
        Get
            Return m_SSynchro
        End Get
        Set(value As Boolean)
            m_SSynchro = value
        End Set
    End Property
    Public ReadOnly Property S40() As Boolean
        Get
            Return m_S40
        End Get
    End Property

    ''' <summary>
    ''' PushNav, PushCom, SYncCourse and PushGPS are raised by byte 6 values &amp;H1, &amp;H4,
    ''' &amp;H8 and &amp;H10.
    ''' </summary>
    Public Property PushNav() As Boolean
        Get
            Return m_PushNav
        End Get
        Set(value As Boolean)
            m_PushNav = value
        End Set
    End Property
    Public ReadOnly Property S42() As Boolean
        Get
            Return m_S42
        End Get
    End Property
    Public Property PushCom() As Boolean
        Get
            Return m_PushCom
        End Get
        Set(value As Boolean)
            m_PushCom = value
        End Set
    End Property
    Public Property SYncCourse() As Boolean
        Get
            Return m_S44
        End Get
        Set(value As Boolean)
            m_S44 = value
        End Set
    End Property
    Public Property PushGPS() As Boolean
        Get
            Return m_S45
        End Get
        Set(value As Boolean)
            m_S45 = value
        End Set
    End Property

    Public WriteOnly Property BufferIn() As Byte()
        Set(value As Byte())
            ' The receive buffer holds 11 bytes, indexes 0 to 10. A longer array fails on index
            ' 11. A shorter one overwrites only the front of the buffer and leaves older bytes
            ' behind it.
            ' The lock waits out a parse in progress, so the receive thread never reads a mix of
            ' two packets.
            SyncLock m_BufferIn
                For i As Integer = 0 To value.Length - 1
                    m_BufferIn(i) = value(i)
                Next
            End SyncLock
            ' The flag is raised after the lock is let go, so the next check by RecExecute finds
            ' the whole packet copied. Packets copied in before that check replace one another,
            ' and only the last one is parsed.
            DataAvailable = True
        End Set
    End Property

    ''' <summary>
    ''' Passed unchanged to every hidWriteEx call in PfdExecute.
    ''' </summary>
    Private m_Pid As Integer

    Private PfdThread As Threading.Thread
    ''' <summary>
    ''' Each worker loop checks this flag only at the top of a pass. A thread stops after it
    ''' finishes its current pass and sleep, which takes up to about 50 ms for PfdExecute.
    ''' </summary>
    Private aborting As Boolean = False

    Private RecThread As Threading.Thread
    ''' <summary>
    ''' Raised by the BufferIn setter and cleared by RecExecute before each parse.
    ''' </summary>
    Private DataAvailable As Boolean = False

    ''' <summary>
    ''' m_Pid is assigned before either thread starts, so the first write already uses it. Both
    ''' threads run as soon as the constructor returns. They are foreground threads by default, so
    ''' they keep running until Halt sets aborting.
    ''' </summary>
    Public Sub New(ByVal Pid As Integer)

        m_Pid = Pid

        PfdThread = New System.Threading.Thread(AddressOf PfdExecute)
        PfdThread.Start()
        RecThread = New System.Threading.Thread(AddressOf RecExecute)
        RecThread.Start()
    End Sub

    ''' <summary>
    ''' Setting aborting lets both loops end after their current pass. Halt does not wait for the
    ''' threads to finish.
    ''' </summary>
    Public Sub Halt()
        aborting = True
        Me.Finalize()
    End Sub

    ''' <summary>
    ''' Polls DataAvailable every 10 ms and parses the buffered packet under the array's lock. A
    ''' type 193 packet is turned into press flags, but only when no other 193 packet was accepted
    ''' in about the last nine passes. Types 194 and 195 update the raw value fields.
    ''' </summary>
    Private Sub RecExecute()
        ' Plain locals are enough here because this method runs once, for the life of its thread.
        Dim LatchStartPacket As Boolean = False
        Dim LatchStartCount As Byte = 0


        ' Each Tmp value is the edge memory for one button. It holds 1 while the button's byte
        ' matched in the last accepted type 193 packet and 0 otherwise, and a flag is raised only
        ' on a change from 0 to 1. Static locals in an instance method are kept per object, so two
        ' instances do not share them.
        Static Soft1tmp As Byte = 0
        Static Soft2tmp As Byte = 0
        Static Soft3tmp As Byte = 0
        Static Soft4tmp As Byte = 0
        Static Soft5tmp As Byte = 0
        Static Soft6tmp As Byte = 0
        Static Soft7tmp As Byte = 0
        Static Soft8tmp As Byte = 0
        Static Soft9tmp As Byte = 0
        Static Soft10tmp As Byte = 0
        Static Soft11tmp As Byte = 0
        Static Soft12tmp As Byte = 0

        Static PushNavTmp As Byte = 0
        Static PushComTmp As Byte = 0
        Static SNAVtmp As Byte = 0
        Static SCOMtmp As Byte = 0

        Static FLCtmp As Byte = 0
        Static YDtmp As Byte = 0
        Static APtmp As Byte = 0
        Static HDGtmp As Byte = 0
        Static FD5tmp As Byte = 0
        Static NAVtmp As Byte = 0
        Static Rel7tmp As Byte = 0
        Static ALTtmp As Byte = 0
        Static NoseDntmp As Byte = 0
        Static Rel6tmp As Byte = 0
        Static NoseUPtmp As Byte = 0
        Static APRtmp As Byte = 0

        Static SYncCourseTmp As Byte = 0
        Static SSynchroTmp As Byte = 0
        Static MenuTmp As Byte = 0
        Static GoDirecttmp As Byte = 0
        Static PROCtmp As Byte = 0
        Static FPLtmp As Byte = 0
        Static ENTtmp As Byte = 0
        Static CLRtmp As Byte = 0
        Static PushGPSTmp As Byte = 0

        While Not aborting

            If DataAvailable Then
                ' The flag is cleared before parsing. A new packet that arrives while parsing is
                ' still running is copied in once the lock is let go, raises the flag again and is
                ' picked up on the next pass.
                DataAvailable = False
                ' The buffer stays locked until the whole packet is parsed.
                Threading.Monitor.Enter(m_BufferIn)
                ' Byte 1 chooses the layout. Any value other than 193, 194 or 195 is dropped, even
                ' though DataAvailable has already been cleared for it.
                Select Case m_BufferIn(1)
                    Case 193 'New Set
                        ' While the latch is on, a type 193 packet is used up without being
                        ' parsed. The Tmp values keep their state, so a button still held after
                        ' the latch clears does not fire again.
                        If Not LatchStartPacket Then
                            ' The single case always matches, so every button test below runs on
                            ' each accepted packet.
                            Select Case 1
                                Case 1
                                    ' The tests compare the whole byte for equality instead of
                                    ' masking bits. If byte 6 is &H05, it matches neither &H1
                                    ' (PushNav) nor &H4 (PushCom), and both Tmp values drop to 0.
                                    If m_BufferIn(6) = &H1 Then 'S = 13 'R41B.1
                                        If PushNavTmp = 0 Then
                                            m_PushNav = True
                                            PushNavTmp = 1
                                        End If
                                    Else
                                        PushNavTmp = 0
                                    End If

                                    If m_BufferIn(6) = &H4 Then 'S = 13 'R41B.4
                                        If PushComTmp = 0 Then
                                            m_PushCom = True
                                            PushComTmp = 1
                                        End If
                                    Else
                                        PushComTmp = 0
                                    End If

                                    ' Byte 3 also carries ALT, NoseDn, S11, NoseUP and Soft1 to
                                    ' Soft3 on the other bits. Because the test needs equality,
                                    ' SNAV fires only when &H10 is the only bit set.
                                    If m_BufferIn(3) = &H10 Then 'S = 38 R42B.4
                                        If SNAVtmp = 0 Then
                                            m_SNAV = True
                                            SNAVtmp = 1
                                        End If
                                    Else
                                        SNAVtmp = 0
                                    End If
                                    ' Shares byte 5 with Soft12 (&H1) and with Menu to CLR (&H4 to
                                    ' &H80).
                                    If m_BufferIn(5) = &H2 Then  'S = 25 "R43B.1
                                        If SCOMtmp = 0 Then
                                            m_SCOM = True
                                            SCOMtmp = 1
                                        End If
                                    Else
                                        SCOMtmp = 0
                                    End If

                                    If m_BufferIn(6) = &H40 Then ' S = 13 "R41B.6
                                        If SSynchroTmp = 0 Then
                                            m_SSynchro = True
                                            SSynchroTmp = 1
                                        End If
                                    Else
                                        SSynchroTmp = 0
                                    End If

                                    ' Byte 2 gives one bit to each of the eight buttons m_S1 to
                                    ' m_S8. Example: with FLC held (&H01), adding YD makes &H03,
                                    ' which matches neither button and resets both Tmp values to
                                    ' 0. Releasing YD brings back &H01, and FLC fires again.
                                    If m_BufferIn(2) = &H1 Then
                                        If FLCtmp = 0 Then
                                            m_S1 = True
                                            FLCtmp = 1
                                        End If
                                    Else
                                        FLCtmp = 0
                                    End If
                                    If m_BufferIn(2) = &H2 Then
                                        If YDtmp = 0 Then
                                            m_S2 = True
                                            YDtmp = 1
                                        End If
                                    Else
                                        YDtmp = 0
                                    End If
                                    If m_BufferIn(2) = &H4 Then
                                        If APtmp = 0 Then
                                            m_S3 = True
                                            APtmp = 1
                                        End If
                                    Else
                                        APtmp = 0
                                    End If
                                    If m_BufferIn(2) = &H8 Then
                                        If HDGtmp = 0 Then
                                            m_S4 = True
                                            HDGtmp = 1
                                        End If
                                    Else
                                        HDGtmp = 0
                                    End If
                                    If m_BufferIn(2) = &H10 Then
                                        If FD5tmp = 0 Then
                                            m_S5 = True
                                            FD5tmp = 1
                                        End If
                                    Else
                                        FD5tmp = 0
                                    End If
                                    If m_BufferIn(2) = &H20 Then
                                        If APRtmp = 0 Then
                                            m_S6 = True
                                            APRtmp = 1
                                        End If
                                    Else
                                        APRtmp = 0
                                    End If
                                    If m_BufferIn(2) = &H40 Then
                                        If NAVtmp = 0 Then
                                            m_S7 = True
                                            NAVtmp = 1
                                        End If
                                    Else
                                        NAVtmp = 0
                                    End If
                                    ' Rel7tmp is only the edge memory for m_S8. It does not read
                                    ' or write m_Rel7.
                                    If m_BufferIn(2) = &H80 Then
                                        If Rel7tmp = 0 Then
                                            m_S8 = True
                                            Rel7tmp = 1
                                        End If
                                    Else
                                        Rel7tmp = 0
                                    End If


                                    If m_BufferIn(3) = &H1 Then
                                        If ALTtmp = 0 Then
                                            m_S9 = True
                                            ALTtmp = 1
                                        End If
                                    Else
                                        ALTtmp = 0
                                    End If
                                    If m_BufferIn(3) = &H2 Then
                                        If NoseDntmp = 0 Then
                                            m_S10 = True
                                            NoseDntmp = 1
                                        End If
                                    Else
                                        NoseDntmp = 0
                                    End If
                                    ' Rel6tmp is likewise only the edge memory for m_S11 and does
                                    ' not touch m_Rel6.
                                    If m_BufferIn(3) = &H4 Then
                                        If Rel6tmp = 0 Then
                                            m_S11 = True
                                            Rel6tmp = 1
                                        End If
                                    Else
                                        Rel6tmp = 0
                                    End If
                                    If m_BufferIn(3) = &H8 Then
                                        If NoseUPtmp = 0 Then
                                            m_S12 = True
                                            NoseUPtmp = 1
                                        End If
                                    Else
                                        NoseUPtmp = 0
                                    End If
                                    ' Soft1 to Soft3 sit in the upper bits of byte 3, next to the
                                    ' mode buttons in its lower bits.
                                    If m_BufferIn(3) = &H20 Then
                                        If Soft1tmp = 0 Then
                                            m_Soft1 = True
                                            Soft1tmp = 1
                                        End If
                                    Else
                                        Soft1tmp = 0
                                    End If
                                    If m_BufferIn(3) = &H40 Then
                                        If Soft2tmp = 0 Then
                                            m_Soft2 = True
                                            Soft2tmp = 1
                                        End If
                                    Else
                                        Soft2tmp = 0
                                    End If
                                    If m_BufferIn(3) = &H80 Then
                                        If Soft3tmp = 0 Then
                                            m_Soft3 = True
                                            Soft3tmp = 1
                                        End If
                                    Else
                                        Soft3tmp = 0
                                    End If

                                    ' Byte 4 maps bit &H1 to Soft4 up through bit &H80 to Soft11,
                                    ' and all eight bit values are in use.
                                    If m_BufferIn(4) = &H1 Then 'R43B.1
                                        If Soft4tmp = 0 Then
                                            m_Soft4 = True
                                            Soft4tmp = 1
                                        End If
                                    Else
                                        Soft4tmp = 0
                                    End If
                                    If m_BufferIn(4) = &H2 Then 'R43B.2
                                        If Soft5tmp = 0 Then
                                            m_Soft5 = True
                                            Soft5tmp = 1
                                        End If
                                    Else
                                        Soft5tmp = 0
                                    End If
                                    If m_BufferIn(4) = &H4 Then 'R43B.3
                                        If Soft6tmp = 0 Then
                                            m_Soft6 = True
                                            Soft6tmp = 1
                                        End If
                                    Else
                                        Soft6tmp = 0
                                    End If
                                    If m_BufferIn(4) = &H8 Then 'R43B.4
                                        If Soft7tmp = 0 Then
                                            m_Soft7 = True
                                            Soft7tmp = 1
                                        End If
                                    Else
                                        Soft7tmp = 0
                                    End If
                                    If m_BufferIn(4) = &H10 Then 'R43B.5
                                        If Soft8tmp = 0 Then
                                            m_Soft8 = True
                                            Soft8tmp = 1
                                        End If
                                    Else
                                        Soft8tmp = 0
                                    End If

                                    If m_BufferIn(4) = &H20 Then 'R43B.6
                                        If Soft9tmp = 0 Then
                                            m_Soft9 = True
                                            Soft9tmp = 1
                                        End If
                                    Else
                                        Soft9tmp = 0
                                    End If
                                    If m_BufferIn(4) = &H40 Then 'R43B.7
                                        If Soft10tmp = 0 Then
                                            m_Soft10 = True
                                            Soft10tmp = 1
                                        End If
                                    Else
                                        Soft10tmp = 0
                                    End If
                                    If m_BufferIn(4) = &H80 Then 'R43B.8
                                        If Soft11tmp = 0 Then
                                            m_Soft11 = True
                                            Soft11tmp = 1
                                        End If
                                    Else
                                        Soft11tmp = 0
                                    End If

                                    ' Soft12 takes the lowest bit of byte 5, and SCOM takes &H2
                                    ' (tested near the top of this block).
                                    If m_BufferIn(5) = &H1 Then 'R44B.1
                                        If Soft12tmp = 0 Then
                                            m_Soft12 = True
                                            Soft12tmp = 1
                                        End If
                                    Else
                                        Soft12tmp = 0
                                    End If


                                    If m_BufferIn(5) = &H4 Then 'R44B.3
                                        If MenuTmp = 0 Then
                                            m_S31 = True
                                            MenuTmp = 1
                                        End If
                                    Else
                                        MenuTmp = 0
                                    End If

                                    If m_BufferIn(5) = &H8 Then 'R44B.4
                                        If GoDirectTmp = 0 Then
                                            m_S32 = True
                                            GoDirectTmp = 1
                                        End If
                                    Else
                                        GoDirectTmp = 0
                                    End If

                                    If m_BufferIn(5) = &H10 Then 'R44B.5
                                        If PROCTmp = 0 Then
                                            m_S33 = True
                                            PROCTmp = 1
                                        End If
                                    Else
                                        PROCTmp = 0
                                    End If

                                    If m_BufferIn(5) = &H20 Then 'R44B.6
                                        If FPLTmp = 0 Then
                                            m_S34 = True
                                            FPLTmp = 1
                                        End If
                                    Else
                                        FPLTmp = 0
                                    End If
                                    If m_BufferIn(5) = &H40 Then 'R44B.7
                                        If ENTTmp = 0 Then
                                            m_S35 = True
                                            ENTTmp = 1
                                        End If
                                    Else
                                        ENTTmp = 0
                                    End If
                                    If m_BufferIn(5) = &H80 Then 'R44B.8
                                        If CLRTmp = 0 Then
                                            m_S36 = True
                                            CLRTmp = 1
                                        End If
                                    Else
                                        CLRTmp = 0
                                    End If

                                    ' Byte 6 carries PushNav (&H1), PushCom (&H4), SYncCourse
                                    ' (&H8), PushGPS (&H10) and SSynchro (&H40). Equality here
                                    ' means two of them pressed together raise neither flag.
                                    If m_BufferIn(6) = &H10 Then 'R45A.1
                                        If PushGPSTmp = 0 Then
                                            m_S45 = True
                                            PushGPSTmp = 1
                                        End If
                                    Else
                                        PushGPSTmp = 0
                                    End If
                                    If m_BufferIn(6) = &H8 Then 'R45A.2
                                        If SYncCourseTmp = 0 Then
                                            m_S44 = True
                                            SYncCourseTmp = 1
                                        End If
                                    Else
                                        SYncCourseTmp = 0
                                    End If



                            End Select

                            ' The latch is set only after a packet has been parsed, and the
                            ' counter restarts from 0, so a burst of repeated 193 packets counts
                            ' as a single press.
                            LatchStartPacket = True
                            LatchStartCount = 0
                        End If

                    Case 194 'New Set
                        ' A type 194 packet fills seven fields from bytes 2 to 8 in order, so
                        ' every index read stays within the 11-byte buffer.
                        m_RS41A = m_BufferIn(2)
                        m_RS41B = m_BufferIn(3)
                        m_RS42A = m_BufferIn(4)
                        m_RS42B = m_BufferIn(5)
                        m_RS43A = m_BufferIn(6)
                        m_RS43B = m_BufferIn(7)
                        m_RS44A = m_BufferIn(8)

                    Case 195 'New Set
                        ' A type 195 packet reads bytes 2, 3, 4, 6 and 8. Fields not listed here
                        ' keep the values from earlier packets.
                        m_RS44B = m_BufferIn(2)
                        m_RS45A = m_BufferIn(3)
                        m_RS45B = m_BufferIn(4)
                        m_RHdg = m_BufferIn(6)
                        m_RZoom = m_BufferIn(8)

                End Select
                ' Releasing here lets a BufferIn setter that was waiting copy the next packet. The
                ' lock covers the whole Select, so no field update overlaps a copy.
                Threading.Monitor.Exit(m_BufferIn)
            End If




            ' The counter counts loop passes, not packets, and it runs whether or not data
            ' arrived. The pass that accepts a 193 packet counts 1, and the latch clears on the
            ' ninth pass after it. That drops type 193 packets for roughly 100 ms at 10 ms of
            ' sleep per pass.
            If LatchStartPacket Then
                LatchStartCount += 1
                If LatchStartCount = 10 Then
                    LatchStartPacket = False
                End If
            End If

            ' The sleep sets the latch timing above and caps how often a pass runs.
            Threading.Thread.Sleep(10)

        End While


    End Sub


    ''' <summary>
    ''' Writes three reports to the device in a fixed order, about every 50 ms, until Halt sets
    ''' aborting. Only byte 1 changes between the three writes.
    ''' </summary>
    Private Sub PfdExecute()


        ' Indexes 0 to 8 give nine bytes. Dim fills them with zeros, and only bytes 0 and 1 are
        ' ever assigned afterwards, so bytes 2 to 8 stay 0 in every write.
        Dim Buffer(8) As Byte

        While Not aborting
            Buffer(0) = &H0
            Buffer(1) = &H41 'A
            ' Buffer(0) is passed as the first element of the report. The constant 3417 and m_Pid
            ' go unchanged to every call.
            HIDDLLInterface.hidWriteEx(3417, m_Pid, Buffer(0))
            Buffer(1) = &H42 'B
            HIDDLLInterface.hidWriteEx(3417, m_Pid, Buffer(0))
            Buffer(1) = &H43 'C
            HIDDLLInterface.hidWriteEx(3417, m_Pid, Buffer(0))


            ' One cycle of three writes runs about every 50 ms, plus the time the writes take.
            Threading.Thread.Sleep(50)

        End While
    End Sub
End Class
