''' <summary>
''' Polls a HID device from two background threads, exposes the values and button presses it reports
''' as properties, and drives its LEDs from properties the caller sets. The request thread sends two
''' query reports and then an LED report about every 20 ms until Halt sets the abort flag. Incoming
''' reports are not read in this class: a caller must hand each one to BufferIn. The receive thread
''' reparses the latest copy every 10 ms under a lock on that buffer. Button flags latch True on a
''' press edge and stay True until the caller writes False through their setters.
''' </summary>
Public Class Audio
    ''' <summary>
    ''' Product and vendor ids passed with every hidWriteEx call in this class, from both the
    ''' request loop and Set_Led.
    ''' </summary>
    Const PID As Integer = &H2B0
    Const VID As Integer = &HD59

    Private thRecep As Threading.Thread
    Private thRequest As Threading.Thread
    ''' <summary>
    ''' Both loops test this at the top of each pass, so Halt takes effect only after the current
    ''' iteration and its sleep finish.
    ''' </summary>
    Private aborting As Boolean = False

    ''' <summary>
    ''' Of the S fields, only SMicCom1/2, SMkr, SDME, SCom1/2 and SNav1/2 are written in this class.
    ''' Recep_Execute only ever sets them True, and only a caller writing False through their
    ''' property clears them.
    ''' </summary>
    Private m_S23 As Boolean
    Private m_S22 As Boolean
    Private m_S21 As Boolean
    Private m_S20 As Boolean
    Private m_SNav2 As Boolean
    Private m_SNav1 As Boolean
    Private m_S17 As Boolean
    Private m_S16 As Boolean
    Private m_S15 As Boolean
    Private m_S14 As Boolean
    Private m_SCom2 As Boolean
    Private m_SCom1 As Boolean
    Private m_S11 As Boolean
    Private m_S10 As Boolean
    Private m_S9 As Boolean
    Private m_S8 As Boolean
    Private m_SDME As Boolean
    Private m_SMkr As Boolean
    Private m_S5 As Boolean
    Private m_S4 As Boolean
    Private m_S3 As Boolean
    Private m_SMicCom2 As Boolean
    Private m_SMicCom1 As Boolean
    ''' <summary>
    ''' Raw bytes 3 and 2 of the last &amp;HC1 report parsed; each keeps its value until another
    ''' such report arrives, and is 0 before the first.
    ''' </summary>
    Private m_R2V As Byte
    Private m_R1V As Byte
    Private m_D21 As Boolean
    Private m_D20 As Boolean
    ''' <summary>
    ''' Set_Led reads the L fields on every pass of the request loop, so a value written through
    ''' their property reaches the device within about 20 ms.
    ''' </summary>
    Private m_LNav2 As Boolean
    Private m_LNav1 As Boolean
    Private m_D17 As Boolean
    Private m_D16 As Boolean
    Private m_D15 As Boolean
    Private m_D14 As Boolean
    Private m_LCom2 As Boolean
    Private m_LCom1 As Boolean
    Private m_D11 As Boolean
    Private m_D10 As Boolean
    Private m_D9 As Boolean
    Private m_D8 As Boolean
    Private m_LDME As Boolean
    Private m_LMkr As Boolean
    Private m_D5 As Boolean
    Private m_D4 As Boolean
    Private m_D3 As Boolean
    Private m_LC2Mic As Boolean
    Private m_LC1Mic As Boolean

    ''' <summary>
    ''' Eleven bytes (indices 0 to 10) holding the latest report passed to BufferIn. The array
    ''' object itself is the lock shared by that setter and Recep_Execute, so it must never be
    ''' replaced by another array.
    ''' </summary>
    Dim m_BufferIn(10) As Byte

#Region "Proprietes"
    ''' <summary>
    ''' Sets bit &amp;H8 of byte 2 in the LED report.
    ''' </summary>
    Public WriteOnly Property LC1Mic() As Boolean
        Set(ByVal Value As Boolean)
            m_LC1Mic = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets bit &amp;H2 of byte 2 in the LED report.
    ''' </summary>
    Public WriteOnly Property LC2Mic() As Boolean
        Set(ByVal Value As Boolean)
            m_LC2Mic = Value
        End Set
    End Property

    Public WriteOnly Property D3() As Boolean
        Set(ByVal Value As Boolean)
            m_D3 = Value
        End Set
    End Property

    Public WriteOnly Property D4() As Boolean
        Set(ByVal Value As Boolean)
            m_D4 = Value
        End Set
    End Property

    Public WriteOnly Property D5() As Boolean
        Set(ByVal Value As Boolean)
            m_D5 = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets bit &amp;H20 of byte 3 in the LED report.
    ''' </summary>
    Public WriteOnly Property LMkr() As Boolean
        Set(ByVal Value As Boolean)
            m_LMkr = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets bit &amp;H40 of byte 3 in the LED report.
    ''' </summary>
    Public WriteOnly Property LDME() As Boolean
        Set(ByVal Value As Boolean)
            m_LDME = Value
        End Set
    End Property

    Public WriteOnly Property D8() As Boolean
        Set(ByVal Value As Boolean)
            m_D8 = Value
        End Set
    End Property

    Public WriteOnly Property D9() As Boolean
        Set(ByVal Value As Boolean)
            m_D9 = Value
        End Set
    End Property

    Public WriteOnly Property D10() As Boolean
        Set(ByVal Value As Boolean)
            m_D10 = Value
        End Set
    End Property

    Public WriteOnly Property D11() As Boolean
        Set(ByVal Value As Boolean)
            m_D11 = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets bit &amp;H8 of byte 3 in the LED report.
    ''' </summary>
    Public WriteOnly Property LCom1() As Boolean
        Set(ByVal Value As Boolean)
            m_LCom1 = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets bit &amp;H10 of byte 4 in the LED report.
    ''' </summary>
    Public WriteOnly Property LCom2() As Boolean
        Set(ByVal Value As Boolean)
            m_LCom2 = Value
        End Set
    End Property

    Public WriteOnly Property D14() As Boolean
        Set(ByVal Value As Boolean)
            m_D14 = Value
        End Set
    End Property

    Public WriteOnly Property D15() As Boolean
        Set(ByVal Value As Boolean)
            m_D15 = Value
        End Set
    End Property

    Public WriteOnly Property D16() As Boolean
        Set(ByVal Value As Boolean)
            m_D16 = Value
        End Set
    End Property

    Public WriteOnly Property D17() As Boolean
        Set(ByVal Value As Boolean)
            m_D17 = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets bit &amp;H4 of byte 4 in the LED report.
    ''' </summary>
    Public WriteOnly Property LNav1() As Boolean
        Set(ByVal Value As Boolean)
            m_LNav1 = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets bit &amp;H2 of byte 4 in the LED report.
    ''' </summary>
    Public WriteOnly Property LNav2() As Boolean
        Set(ByVal Value As Boolean)
            m_LNav2 = Value
        End Set
    End Property

    Public WriteOnly Property D20() As Boolean
        Set(ByVal Value As Boolean)
            m_D20 = Value
        End Set
    End Property

    Public WriteOnly Property D21() As Boolean
        Set(ByVal Value As Boolean)
            m_D21 = Value
        End Set
    End Property

    Public ReadOnly Property R1V() As Byte
        Get
            Return m_R1V
        End Get
    End Property

    Public ReadOnly Property R2V() As Byte
        Get
            Return m_R2V
        End Get
    End Property

    ''' <summary>
    ''' Becomes True when byte 2 of a &amp;HC2 report changes to exactly &amp;H1. Write False to
    ''' re-arm it for the next press.
    ''' </summary>
    Public Property SMicCom1() As Boolean
        Get
            Return m_SMicCom1
        End Get
        Set(ByVal value As Boolean)
            m_SMicCom1 = value
        End Set
    End Property

    ''' <summary>
    ''' Latched when byte 2 of a &amp;HC2 report changes to exactly &amp;H2.
    ''' </summary>
    Public Property SMicCom2() As Boolean
        Get
            Return m_SMicCom2
        End Get
        Set(ByVal value As Boolean)
            m_SMicCom2 = value
        End Set
    End Property

    Public ReadOnly Property S3() As Boolean
        Get
            Return m_S3
        End Get
    End Property

    Public ReadOnly Property S4() As Boolean
        Get
            Return m_S4
        End Get
    End Property

    Public ReadOnly Property S5() As Boolean
        Get
            Return m_S5
        End Get
    End Property

    ''' <summary>
    ''' Latched when byte 2 of a &amp;HC2 report changes to exactly &amp;H20.
    ''' </summary>
    Public Property SMkr() As Boolean
        Get
            Return m_SMkr
        End Get
        Set(ByVal value As Boolean)
            m_SMkr = value
        End Set
    End Property

    ''' <summary>
    ''' Latched when byte 3 of a &amp;HC2 report changes to exactly &amp;H1.
    ''' </summary>
    Public Property SDME() As Boolean
        Get
            Return m_SDME
        End Get
        Set(ByVal value As Boolean)
            m_SDME = value
        End Set
    End Property

    Public ReadOnly Property S8() As Boolean
        Get
            Return m_S8
        End Get
    End Property

    Public ReadOnly Property S9() As Boolean
        Get
            Return m_S9
        End Get
    End Property

    Public ReadOnly Property S10() As Boolean
        Get
            Return m_S10
        End Get
    End Property

    Public ReadOnly Property S11() As Boolean
        Get
            Return m_S11
        End Get
    End Property

    ''' <summary>
    ''' Latched when byte 3 of a &amp;HC2 report changes to exactly &amp;H20.
    ''' </summary>
    Public Property SCom1() As Boolean
        Get
            Return m_SCom1
        End Get
        Set(ByVal value As Boolean)
            m_SCom1 = value
        End Set
    End Property

    ''' <summary>
    ''' Latched when byte 4 of a &amp;HC2 report changes to exactly &amp;H1.
    ''' </summary>
    Public Property SCom2() As Boolean
        Get
            Return m_SCom2
        End Get
        Set(ByVal value As Boolean)
            m_SCom2 = value
        End Set
    End Property

    Public ReadOnly Property S14() As Boolean
        Get
            Return m_S14
        End Get
    End Property

    Public ReadOnly Property S15() As Boolean
        Get
            Return m_S15
        End Get
    End Property

    Public ReadOnly Property S16() As Boolean
        Get
            Return m_S16
        End Get
    End Property

    Public ReadOnly Property S17() As Boolean
        Get
            Return m_S17
        End Get
    End Property

    ''' <summary>
    ''' Latched when byte 4 of a &amp;HC2 report changes to exactly &amp;H20.
    ''' </summary>
    Public Property SNav1() As Boolean
        Get
            Return m_SNav1
        End Get
        Set(ByVal value As Boolean)
            m_SNav1 = value
        End Set
    End Property

    ''' <summary>
    ''' Latched when byte 5 of a &amp;HC2 report changes to exactly &amp;H1.
    ''' </summary>
    Public Property SNav2() As Boolean
        Get
            Return m_SNav2
        End Get
        Set(ByVal value As Boolean)
            m_SNav2 = value
        End Set
    End Property

    Public ReadOnly Property S20() As Boolean
        Get
            Return m_S20
        End Get
    End Property

    Public ReadOnly Property S21() As Boolean
        Get
            Return m_S21
        End Get
    End Property

    Public ReadOnly Property S22() As Boolean
        Get
            Return m_S22
        End Get
    End Property

    Public ReadOnly Property S23() As Boolean
        Get
            Return m_S23
        End Get
    End Property

    ''' <summary>
    ''' Copies Value byte by byte. A value longer than 11 bytes throws IndexOutOfRangeException
    ''' partway through the copy. A shorter one leaves the later bytes of the previous report in
    ''' place.
    ''' </summary>
    Public WriteOnly Property BufferIn() As Byte()
        Set(ByVal Value As Byte())
            ' The lock waits out a parse in progress, so the receive thread never reads the kind
            ' of one report with the data of another.
            SyncLock m_BufferIn
                For index As Integer = 0 To Value.Length - 1
                    m_BufferIn(index) = Value(index)
                Next
            End SyncLock
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Both threads start here, so polling and LED writes begin as soon as an instance exists. They
    ''' are foreground threads by default and keep the process alive until Halt stops their loops.
    ''' </summary>
    Public Sub New()
        thRequest = New Threading.Thread(AddressOf Request_Execute)
        thRequest.Start()
        thRecep = New Threading.Thread(AddressOf Recep_Execute)
        thRecep.Start()
    End Sub

    ''' <summary>
    ''' The threads are not joined, so each may still finish one more pass after this returns.
    ''' </summary>
    Public Sub Halt()
        aborting = True
        Finalize()
    End Sub

    ''' <summary>
    ''' Each pass sends query &amp;H41, waits 10 ms, sends query &amp;H42 and then the LED report,
    ''' and waits 10 ms more. Each query therefore goes out about every 20 ms plus the write time.
    ''' </summary>
    Private Sub Request_Execute()
        ' Byte 0 stays 0 and byte 1 carries the command; the remaining bytes stay zero.
        Dim BufferOut(8) As Byte

        While Not (aborting)
            BufferOut(0) = &H0
            BufferOut(1) = &H41
            HIDDLLInterface.hidWriteEx(VID, PID, BufferOut(0))
            Threading.Thread.Sleep(10)

            BufferOut(0) = &H0
            BufferOut(1) = &H42
            HIDDLLInterface.hidWriteEx(VID, PID, BufferOut(0))

            Set_Led()

            Threading.Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>
    ''' The statics record whether each button test matched on the previous &amp;HC2 parse, so a
    ''' flag is raised only on the change from no match to match. The buffer is reparsed every 10 ms
    ''' whether or not a new report came in, and these statics keep a held button from latching
    ''' again. Example: byte 2 reading &amp;H1, &amp;H1, &amp;H0, &amp;H1 latches SMicCom1 on the
    ''' first and fourth parses only.
    ''' </summary>
    Private Sub Recep_Execute()
        Static DB4 As Byte = 0
        Static DB5 As Byte = 0
        Static DB6 As Byte = 0
        Static DB7 As Byte = 0
        Static DB15 As Byte = 0
        Static DB16 As Byte = 0
        Static DB17 As Byte = 0
        Static DB28 As Byte = 0

        While Not (aborting)
            ' Any other value of byte 1, including 0 before the first report is copied in, leaves
            ' the knobs and flags unchanged. The buffer stays locked until the whole report is read.
            Threading.Monitor.Enter(m_BufferIn)
            Select Case m_BufferIn(1)
                Case &HC1
                    m_R1V = m_BufferIn(2)
                    m_R2V = m_BufferIn(3)
                Case &HC2
                    If (m_BufferIn(2) = &H1) Then
                        If DB4 = 0 Then
                            m_SMicCom1 = True
                            DB4 = &H1
                        End If
                    Else
                        DB4 = 0
                    End If

                    If (m_BufferIn(2) = &H2) Then
                        If DB5 = 0 Then
                            m_SMicCom2 = True
                            DB5 = &H1
                        End If
                    Else
                        DB5 = 0
                    End If

                    If (m_BufferIn(3) = &H20) Then
                        If DB6 = 0 Then
                            m_SCom1 = True
                            DB6 = &H1
                        End If
                    Else
                        DB6 = 0
                    End If

                    If (m_BufferIn(4) = &H1) Then
                        If DB7 = 0 Then
                            m_SCom2 = True
                            DB7 = &H1
                        End If
                    Else
                        DB7 = 0
                    End If

                    ' Byte 2 is tested against three exact values, so any one report can latch at
                    ' most one of SMicCom1, SMicCom2 and SMkr. A value such as &H21 latches none
                    ' of them and re-arms all three.
                    If (m_BufferIn(2) = &H20) Then
                        If DB15 = 0 Then
                            m_SMkr = True
                            DB15 = &H1
                        End If
                    Else
                        DB15 = 0
                    End If

                    If (m_BufferIn(3) = &H1) Then
                        If DB16 = 0 Then
                            m_SDME = True
                            DB16 = &H1
                        End If
                    Else
                        DB16 = 0
                    End If

                    If (m_BufferIn(4) = &H20) Then
                        If DB17 = 0 Then
                            m_SNav1 = True
                            DB17 = &H1
                        End If
                    Else
                        DB17 = 0
                    End If

                    If (m_BufferIn(5) = &H1) Then
                        If DB28 = 0 Then
                            m_SNav2 = True
                            DB28 = &H1
                        End If
                    Else
                        DB28 = 0
                    End If

            End Select
            ' The lock is released before the sleep, so BufferIn can copy a new report during the
            ' 10 ms pause.
            Threading.Monitor.Exit(m_BufferIn)
            Threading.Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>
    ''' Builds command &amp;H1 with three LED bytes taken from the L fields and sends it. It runs
    ''' only on the request thread, right after the &amp;H42 query. Example: with LC1Mic, LCom1 and
    ''' LNav2 set, bytes 2 to 4 become &amp;H88, &amp;H08 and &amp;H02.
    ''' </summary>
    Private Sub Set_Led()

        Dim BufferOut(8) As Byte

        BufferOut(0) = &H0
        BufferOut(1) = &H1
        ' Bit &H80 is set in byte 2 of every LED report, whatever the fields hold.
        BufferOut(2) = &H80

        If m_LC1Mic Then BufferOut(2) = BufferOut(2) Or &H8
        If m_LC2Mic Then BufferOut(2) = BufferOut(2) Or &H2

        BufferOut(3) = &H0

        If m_LMkr Then BufferOut(3) = BufferOut(3) Or &H20
        If m_LDME Then BufferOut(3) = BufferOut(3) Or &H40
        If m_LCom1 Then BufferOut(3) = BufferOut(3) Or &H8

        BufferOut(4) = &H0

        If m_LCom2 Then BufferOut(4) = BufferOut(4) Or &H10
        If m_LNav1 Then BufferOut(4) = BufferOut(4) Or &H4
        If m_LNav2 Then BufferOut(4) = BufferOut(4) Or &H2

        HIDDLLInterface.hidWriteEx(VID, PID, BufferOut(0))

    End Sub
End Class
