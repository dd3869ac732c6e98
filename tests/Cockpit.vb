' Starts SOLRIRIOForm as the program does, over the stand-ins, and pumps its window messages while
' a test waits for what comes back. Forms, Console.Out and the stand-ins are shared by all tests,
' so they run one at a time.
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
    Private ReadOnly m_Plugged As New List(Of String)

    Public Sub New(Optional ByVal hid As Boolean = True, Optional ByVal sim As Boolean = True)
        Console.SetOut(m_Output)
        Environment.SetEnvironmentVariable("HID_INPUT", If(hid, IO.Path.GetTempFileName(), Nothing))
        Environment.SetEnvironmentVariable("SIM_INPUT", If(sim, IO.Path.GetTempFileName(), Nothing))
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
    ''' Plugs a panel (PID in hex) of the given vendor; it is unplugged again when the test ends.
    ''' </summary>
    Public Sub Plug(ByVal pid As String, Optional ByVal vid As String = "D59")
        HIDDLLInterface.Input("plug " & vid & " " & pid)
        m_Plugged.Add(pid)
        Pump(100)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each pid As String In m_Plugged
            HIDDLLInterface.Input("unplug " & pid)
        Next
        Pump(100)
        If Not Window.IsDisposed Then Window.Close()
        Pump(100)
        m_Answer.Stop()
        Console.SetOut(m_Console)
    End Sub
End Class
