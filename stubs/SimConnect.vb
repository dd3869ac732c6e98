' Stand-in for the managed SimConnect client and for the running Flight Simulator X behind it,
' which no machine here has. Lines of the file named by SIM_INPUT set sim variables (NAME = value),
' quit the sim (quit) or raise an exception (exception N); after each line the sim runs one frame.
' Transmitted events are printed to Console.Out as: event NAME data.
Namespace Global.Microsoft.FlightSimulator.SimConnect

    Public Enum SIMCONNECT_DATATYPE
        FLOAT64
    End Enum

    Public Enum SIMCONNECT_PERIOD
        SIM_FRAME
    End Enum

    Public Enum SIMCONNECT_DATA_REQUEST_FLAG
        [DEFAULT]
    End Enum

    Public Enum SIMCONNECT_EVENT_FLAG
        GROUPID_IS_PRIORITY
    End Enum

    Public Class SIMCONNECT_RECV
    End Class

    Public Class SIMCONNECT_RECV_OPEN
        Inherits SIMCONNECT_RECV
    End Class

    Public Class SIMCONNECT_RECV_EXCEPTION
        Inherits SIMCONNECT_RECV
        Public dwException As UInteger
    End Class

    Public Class SIMCONNECT_RECV_SIMOBJECT_DATA
        Inherits SIMCONNECT_RECV
        Public dwRequestID As UInteger
        Public dwData As Object()
    End Class

    Public Class SimConnect
        ' The stand-in's number for an exception it raises itself: an event ID never mapped.
        Const UNMAPPED_EVENT As UInteger = 1

        Public Event OnRecvOpen(ByVal sender As SimConnect, ByVal data As SIMCONNECT_RECV_OPEN)
        Public Event OnRecvQuit(ByVal sender As SimConnect, ByVal data As SIMCONNECT_RECV)
        Public Event OnRecvException(ByVal sender As SimConnect, ByVal data As SIMCONNECT_RECV_EXCEPTION)
        Public Event OnRecvSimobjectData(ByVal sender As SimConnect, ByVal data As SIMCONNECT_RECV_SIMOBJECT_DATA)

        ' The one running sim: its variables, and the connection that Input serves.
        Private Shared ReadOnly s_Values As New Dictionary(Of String, Double)
        Private Shared s_Current As SimConnect

        Private ReadOnly m_Window As IntPtr
        Private ReadOnly m_Message As Integer
        Private ReadOnly m_Messages As New Queue(Of SIMCONNECT_RECV)
        Private ReadOnly m_Definitions As New Dictionary(Of UInteger, List(Of String))
        Private ReadOnly m_Structures As New Dictionary(Of UInteger, Type)
        ' Each SIM_FRAME request's definition, by request ID.
        Private ReadOnly m_Requests As New Dictionary(Of UInteger, UInteger)
        Private ReadOnly m_Events As New Dictionary(Of UInteger, String)
        Private m_Quit As Boolean

        ''' <summary>
        ''' Unlike the managed SimConnect client, which throws a COMException when it cannot reach
        ''' the sim, this stub throws InvalidOperationException, and only when SIM_INPUT cannot be
        ''' followed; name, eventHandle and configIndex are ignored.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal window As IntPtr, ByVal message As UInteger, ByVal eventHandle As Threading.WaitHandle, ByVal configIndex As UInteger)
            m_Window = window
            m_Message = CInt(message)
            s_Current = Me
            If Not Global.SOLRIRIO.StandIn.Follow("SIM_INPUT", AddressOf Input) Then
                Throw New InvalidOperationException("The sim is not running: SIM_INPUT is unset or cannot be opened.")
            End If
            Queue(New SIMCONNECT_RECV_OPEN())
        End Sub

        ''' <summary>
        ''' Takes one input line for the running sim, then runs one frame.
        ''' </summary>
        Public Shared Sub Input(ByVal line As String)
            Dim connection As SimConnect = s_Current
            Dim words() As String = line.Trim().Split(" "c)
            If line.Contains("=") Then
                Dim parts() As String = line.Split("="c)
                SyncLock s_Values
                    s_Values(parts(0).Trim()) = Double.Parse(parts(1), Globalization.CultureInfo.InvariantCulture)
                End SyncLock
            ElseIf words(0) = "quit" Then
                connection.Queue(New SIMCONNECT_RECV())
                connection.m_Quit = True
            ElseIf words(0) = "exception" Then
                connection.Queue(New SIMCONNECT_RECV_EXCEPTION() With {.dwException = UInteger.Parse(words(1))})
            End If
            If Not connection.m_Quit Then connection.RunFrame()
        End Sub

        ''' <summary>
        ''' Every SIM_FRAME request gets its registered structure, laid out from the current values of
        ''' its definition's variables in definition order.
        ''' </summary>
        Private Sub RunFrame()
            SyncLock m_Messages
                For Each request As KeyValuePair(Of UInteger, UInteger) In m_Requests
                    Dim names As List(Of String) = m_Definitions(request.Value)
                    Dim block As IntPtr = Global.System.Runtime.InteropServices.Marshal.AllocHGlobal(names.Count * 8)
                    SyncLock s_Values
                        For i As Integer = 0 To names.Count - 1
                            Dim value As Double = 0
                            s_Values.TryGetValue(names(i), value)
                            Global.System.Runtime.InteropServices.Marshal.WriteInt64(block, i * 8, BitConverter.DoubleToInt64Bits(value))
                        Next
                    End SyncLock
                    Dim data As Object = Global.System.Runtime.InteropServices.Marshal.PtrToStructure(block, m_Structures(request.Value))
                    Global.System.Runtime.InteropServices.Marshal.FreeHGlobal(block)
                    Queue(New SIMCONNECT_RECV_SIMOBJECT_DATA() With {.dwRequestID = request.Key, .dwData = New Object() {data}})
                Next
            End SyncLock
        End Sub

        Private Sub Queue(ByVal message As SIMCONNECT_RECV)
            SyncLock m_Messages
                m_Messages.Enqueue(message)
            End SyncLock
            Global.SOLRIRIO.StandIn.Post(m_Window, m_Message, 0, 0)
        End Sub

        ''' <summary>
        ''' The stub ignores units, type, epsilon and datumID and lays every variable out as an
        ''' 8-byte double from its stored value, where SimConnect converts it to the given units and
        ''' type.
        ''' </summary>
        Public Sub AddToDataDefinition(ByVal defineID As [Enum], ByVal name As String, ByVal units As String, ByVal type As SIMCONNECT_DATATYPE, ByVal epsilon As Single, ByVal datumID As UInteger)
            Dim id As UInteger = Convert.ToUInt32(defineID)
            SyncLock m_Messages
                If Not m_Definitions.ContainsKey(id) Then m_Definitions(id) = New List(Of String)
                m_Definitions(id).Add(name)
            End SyncLock
        End Sub

        Public Sub RegisterDataDefineStruct(Of T)(ByVal defineID As [Enum])
            SyncLock m_Messages
                m_Structures(Convert.ToUInt32(defineID)) = GetType(T)
            End SyncLock
        End Sub

        ''' <summary>
        ''' The stub ignores objectID, period, flags, origin, interval and limit: every request gets
        ''' data on each frame, and a frame runs only after an input line, whereas SimConnect sends
        ''' at the period asked for.
        ''' </summary>
        Public Sub RequestDataOnSimObject(ByVal requestID As [Enum], ByVal defineID As [Enum], ByVal objectID As UInteger, ByVal period As SIMCONNECT_PERIOD, ByVal flags As SIMCONNECT_DATA_REQUEST_FLAG, ByVal origin As UInteger, ByVal interval As UInteger, ByVal limit As UInteger)
            SyncLock m_Messages
                m_Requests(Convert.ToUInt32(requestID)) = Convert.ToUInt32(defineID)
            End SyncLock
        End Sub

        Public Sub MapClientEventToSimEvent(ByVal eventID As [Enum], ByVal eventName As String)
            m_Events(Convert.ToUInt32(eventID)) = eventName
        End Sub

        ''' <summary>
        ''' objectID, groupID and flags are ignored, and a mapped event is only printed, so no sim
        ''' variable changes in answer to it, unlike SimConnect, where the sim acts on the event.
        ''' </summary>
        Public Sub TransmitClientEvent(ByVal objectID As UInteger, ByVal eventID As [Enum], ByVal data As UInteger, ByVal groupID As [Enum], ByVal flags As SIMCONNECT_EVENT_FLAG)
            Dim eventName As String = Nothing
            If m_Events.TryGetValue(Convert.ToUInt32(eventID), eventName) Then
                Console.WriteLine("event " & eventName & " " & data)
            Else
                Queue(New SIMCONNECT_RECV_EXCEPTION() With {.dwException = UNMAPPED_EVENT})
            End If
        End Sub

        ''' <summary>
        ''' Raises the handler of every queued message, on the caller's thread.
        ''' </summary>
        Public Sub ReceiveMessage()
            While True
                Dim message As SIMCONNECT_RECV
                SyncLock m_Messages
                    If m_Messages.Count = 0 Then Return
                    message = m_Messages.Dequeue()
                End SyncLock
                If TypeOf message Is SIMCONNECT_RECV_OPEN Then
                    RaiseEvent OnRecvOpen(Me, CType(message, SIMCONNECT_RECV_OPEN))
                ElseIf TypeOf message Is SIMCONNECT_RECV_EXCEPTION Then
                    RaiseEvent OnRecvException(Me, CType(message, SIMCONNECT_RECV_EXCEPTION))
                ElseIf TypeOf message Is SIMCONNECT_RECV_SIMOBJECT_DATA Then
                    RaiseEvent OnRecvSimobjectData(Me, CType(message, SIMCONNECT_RECV_SIMOBJECT_DATA))
                Else
                    RaiseEvent OnRecvQuit(Me, message)
                End If
            End While
        End Sub
    End Class
End Namespace
