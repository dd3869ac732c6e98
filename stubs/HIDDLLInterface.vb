' Stand-in for the MCHID.dll HID library and for the USB panels on its bus, which no machine here
' has. Lines of the file named by HID_INPUT (numbers in hex) plug and unplug panels and set the
' reports they answer with; notices reach the window given to hidConnect as WM_DEVICECHANGE
' messages, and the writes the panels are sent are printed to Console.Out.
Public Module HIDDLLInterface
    Public Const WM_DEVICECHANGE As Integer = &H219

    ''' <summary>
    ''' One plugged panel. Its handle stays known after it has left the bus.
    ''' </summary>
    Private Class Panel
        Public Vid As Integer
        Public Pid As Integer
        Public OnBus As Boolean = True
        Public Notify As Boolean
        ' Answers not sent yet, one of each kind, and answers announced but not read yet.
        Public Waiting As New List(Of Byte())
        Public Sent As New Queue(Of Byte())
        Public LastSent As Long = -20
    End Class

    Private ReadOnly m_Panels As New Dictionary(Of Integer, Panel)
    ' The reports by PID, then by byte 1; the last printed write by PID and byte 1.
    Private ReadOnly m_Reports As New Dictionary(Of Integer, Dictionary(Of Byte, Byte()))
    Private ReadOnly m_Writes As New Dictionary(Of String, String)
    Private ReadOnly m_Clock As Stopwatch = Stopwatch.StartNew()
    Private m_Window As IntPtr

    ''' <summary>
    ''' Each panel sends one waiting answer at a time, the next no sooner than 20 ms after the last.
    ''' </summary>
    Sub New()
        Dim sender As New Threading.Thread(Sub()
                                               While True
                                                   Threading.Thread.Sleep(2)
                                                   SyncLock m_Panels
                                                       For Each entry As KeyValuePair(Of Integer, Panel) In m_Panels
                                                           Dim panel As Panel = entry.Value
                                                           If panel.Waiting.Count > 0 AndAlso m_Clock.ElapsedMilliseconds - panel.LastSent >= 20 Then
                                                               panel.Sent.Enqueue(panel.Waiting(0))
                                                               panel.Waiting.RemoveAt(0)
                                                               panel.LastSent = m_Clock.ElapsedMilliseconds
                                                               StandIn.Post(m_Window, WM_DEVICECHANGE, 4, entry.Key)
                                                           End If
                                                       Next
                                                   End SyncLock
                                               End While
                                           End Sub)
        sender.IsBackground = True
        sender.Start()
    End Sub

    Public Function hidConnect(ByVal window As IntPtr) As Boolean
        m_Window = window
        Return StandIn.Follow("HID_INPUT", AddressOf Input)
    End Function

    ''' <summary>
    ''' Takes one input line: plug VID PID, unplug PID, or a report PID b0 ... b8.
    ''' </summary>
    Public Sub Input(ByVal line As String)
        Dim words() As String = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        If words.Length = 0 Then Return
        SyncLock m_Panels
            Select Case words(0).ToLower()
                Case "plug"
                    Dim handle As Integer = m_Panels.Count + 1
                    m_Panels(handle) = New Panel With {.Vid = Convert.ToInt32(words(1), 16), .Pid = Convert.ToInt32(words(2), 16)}
                    StandIn.Post(m_Window, WM_DEVICECHANGE, 1, handle)
                Case "unplug"
                    Dim pid As Integer = Convert.ToInt32(words(1), 16)
                    For Each entry As KeyValuePair(Of Integer, Panel) In m_Panels
                        If entry.Value.OnBus AndAlso entry.Value.Pid = pid Then
                            entry.Value.OnBus = False
                            StandIn.Post(m_Window, WM_DEVICECHANGE, 2, entry.Key)
                        End If
                    Next
                Case Else
                    Dim pid As Integer = Convert.ToInt32(words(0), 16)
                    Dim report(8) As Byte
                    For i As Integer = 0 To 8
                        report(i) = Convert.ToByte(words(i + 1), 16)
                    Next
                    If Not m_Reports.ContainsKey(pid) Then m_Reports(pid) = New Dictionary(Of Byte, Byte())
                    m_Reports(pid)(report(1)) = report
            End Select
        End SyncLock
    End Sub

    Public Function hidGetVendorID(ByVal handle As Integer) As Integer
        SyncLock m_Panels
            Return m_Panels(handle).Vid
        End SyncLock
    End Function

    Public Function hidGetProductID(ByVal handle As Integer) As Integer
        SyncLock m_Panels
            Return m_Panels(handle).Pid
        End SyncLock
    End Function

    Public Sub hidSetReadNotify(ByVal handle As Integer, ByVal notify As Boolean)
        SyncLock m_Panels
            m_Panels(handle).Notify = notify
        End SyncLock
    End Sub

    ''' <summary>
    ''' Copies the oldest announced answer into the 9 bytes from first on.
    ''' </summary>
    Public Function hidRead(ByVal handle As Integer, ByRef first As Byte) As Boolean
        Dim answer() As Byte
        SyncLock m_Panels
            If m_Panels(handle).Sent.Count = 0 Then Return False
            answer = m_Panels(handle).Sent.Dequeue()
        End SyncLock
        Runtime.CompilerServices.Unsafe.CopyBlock(first, answer(0), 9)
        Return True
    End Function

    ''' <summary>
    ''' Takes the 9 bytes from first on. A panel on the bus prints a write that differs from its last
    ''' one of the same byte 1, and answers with its report of that kind while notification is on.
    ''' </summary>
    Public Sub hidWriteEx(ByVal vid As Integer, ByVal pid As Integer, ByRef first As Byte)
        Dim data(8) As Byte
        Runtime.CompilerServices.Unsafe.CopyBlock(data(0), first, 9)
        SyncLock m_Panels
            For Each panel As Panel In m_Panels.Values
                If panel.OnBus AndAlso panel.Vid = vid AndAlso panel.Pid = pid Then
                    Dim text As String = BitConverter.ToString(data).Replace("-", " ")
                    Dim key As String = pid & " " & data(1)
                    If Not m_Writes.ContainsKey(key) OrElse m_Writes(key) <> text Then
                        m_Writes(key) = text
                        Console.WriteLine("write " & pid.ToString("X") & " " & text)
                    End If
                    Dim report() As Byte = Nothing
                    If panel.Notify AndAlso m_Reports.ContainsKey(pid) AndAlso m_Reports(pid).TryGetValue(data(1) Or CByte(&H80), report) Then
                        Dim index As Integer = panel.Waiting.FindIndex(Function(waiting) waiting(1) = report(1))
                        If index < 0 Then panel.Waiting.Add(report) Else panel.Waiting(index) = report
                    End If
                End If
            Next
        End SyncLock
    End Sub
End Module
