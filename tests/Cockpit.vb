' Starts SOLRIRIOForm as the program does, over the stand-ins, and pumps its window messages while
' a test waits for what comes back. Forms, Console.Out and the stand-ins are shared by all tests,
' so they run one at a time. The stand-ins read /dev/null: the tests hand them their lines.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class Cockpit
    Implements IDisposable

    Public ReadOnly Window As SOLRIRIOForm
    ' The text of each dialog shown, in order. Each is answered as soon as it shows.
    Public ReadOnly Dialogs As New List(Of String)
    Private ReadOnly m_Text As New IO.StringWriter()
    Private ReadOnly m_Output As IO.TextWriter = IO.TextWriter.Synchronized(m_Text)
    Private ReadOnly m_Console As IO.TextWriter = Console.Out
    Private ReadOnly m_Answer As New Timer With {.Interval = 50}
    Private ReadOnly m_Pids As New List(Of String)
    Private ReadOnly m_Variables As New List(Of String)

    Public Sub New(Optional ByVal hid As Boolean = True, Optional ByVal sim As Boolean = True)
        Console.SetOut(m_Output)
        Environment.SetEnvironmentVariable("HID_INPUT", If(hid, "/dev/null", Nothing))
        Environment.SetEnvironmentVariable("SIM_INPUT", If(sim, "/dev/null", Nothing))
        AddHandler m_Answer.Tick, AddressOf AnswerDialogs
        m_Answer.Start()
        Window = New SOLRIRIOForm()
        Window.Show()
        Pump(100)
    End Sub

    Private Sub AnswerDialogs(ByVal sender As Object, ByVal e As EventArgs)
        For Each dialog As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If TypeOf dialog IsNot SOLRIRIOForm Then
                Dialogs.Add(CStr(dialog.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(dialog)))
                dialog.Close()
            End If
        Next
    End Sub

    Public Function Status(ByVal control As String) As String
        Return Window.Controls.Find(control, True)(0).Text
    End Function

    ''' <summary>
    ''' What the stand-ins printed so far.
    ''' </summary>
    Public Function Output() As String
        SyncLock m_Output
            Return m_Text.ToString()
        End SyncLock
    End Function

    Public Function WaitFor(ByVal done As Func(Of Boolean), Optional ByVal milliseconds As Integer = 3000) As Boolean
        Dim clock As Stopwatch = Stopwatch.StartNew()
        While Not done() AndAlso clock.ElapsedMilliseconds < milliseconds
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        End While
        Return done()
    End Function

    Public Sub Pump(ByVal milliseconds As Integer)
        WaitFor(Function() False, milliseconds)
    End Sub

    ''' <summary>
    ''' Hands a line to the HID stand-in. Panels plugged and reports set are cleared when the test ends.
    ''' </summary>
    Public Sub Hid(ByVal line As String)
        HIDDLLInterface.Input(line)
        Dim words() As String = line.Split(" "c)
        If words(0) = "plug" Then m_Pids.Add(words(2)) Else If words(0) <> "unplug" Then m_Pids.Add(words(0))
        Pump(100)
    End Sub

    ''' <summary>
    ''' Hands a line to the sim stand-in and lets its frame reach the window. Variables set are set
    ''' back to 0 when the test ends.
    ''' </summary>
    Public Sub Sim(ByVal line As String)
        SimConnect.Input(line)
        If line.Contains("=") Then m_Variables.Add(line.Split("="c)(0))
        Pump(100)
    End Sub

    ''' <summary>
    ''' The events sent to the sim so far, each as NAME data.
    ''' </summary>
    Public Function Events() As String()
        Return Output().Split(ControlChars.Lf).Where(Function(line) line.StartsWith("event ")).Select(Function(line) line.Substring(6).Trim()).ToArray()
    End Function

    ''' <summary>
    ''' Stops the window's timer and gives it a bezel of the test's own (PFD1 or MFD1 by product
    ''' ID), so that the test feeds its packets and runs each tick itself.
    ''' </summary>
    Public Function Bezel(ByVal pid As Integer) As PFD
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        CType(GetType(SOLRIRIOForm).GetProperty("Timer", flags).GetValue(Window), Timer).Stop()
        Dim panel As New PFD(pid)
        GetType(SOLRIRIOForm).GetField(If(pid = &H2AC, "PFD1", "MFD1"), flags).SetValue(Window, panel)
        Return panel
    End Function

    ''' <summary>
    ''' Hands the bezel one packet (byte 1 first, byte 0 is 0), waits out its button lockout, then
    ''' runs one tick of the window's routine for it.
    ''' </summary>
    Public Sub Tick(ByVal panel As PFD, ByVal pid As Integer, ByVal ParamArray packet() As Byte)
        panel.BufferIn = New Byte() {0}.Concat(packet).ToArray()
        Threading.Thread.Sleep(250)
        If pid = &H2AC Then Window.Process_PFD1() Else Window.Process_MFD1()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each pid As String In m_Pids.Distinct()
            HIDDLLInterface.Input("unplug " & pid)
            For Each kind As String In {"C1", "C2", "C3"}
                HIDDLLInterface.Input(pid & " 00 " & kind & " 00 00 00 00 00 00 00")
            Next
        Next
        For Each variable As String In m_Variables
            SimConnect.Input(variable & "= 0")
        Next
        Pump(100)
        If Not Window.IsDisposed Then Window.Close()
        Pump(100)
        m_Answer.Stop()
        Console.SetOut(m_Console)
    End Sub
End Class
