' What the two stand-ins in this folder share: reading their input file line by line, and posting
' a notice to a window the way a Windows library does. Not part of the program.
Friend Module StandIn

    ''' <summary>
    ''' Opens the file named by the environment variable and hands each of its lines to Input on a
    ''' background thread. A FIFO is opened for reading and writing, so it neither blocks here nor
    ''' ends when a writer closes it. False when the variable is unset or the file cannot be opened.
    ''' </summary>
    Function Follow(ByVal variable As String, ByVal Input As Action(Of String)) As Boolean
        Dim path As String = Environment.GetEnvironmentVariable(variable)
        Dim reader As IO.StreamReader
        Try
            reader = New IO.StreamReader(New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite))
        Catch ex As Exception
            Return False
        End Try
        Dim thread As New Threading.Thread(Sub()
                                               Dim line As String = reader.ReadLine()
                                               While line IsNot Nothing
                                                   Input(line)
                                                   line = reader.ReadLine()
                                               End While
                                           End Sub)
        thread.IsBackground = True
        thread.Start()
        Return True
    End Function

    ' Under Mono a window message is posted by the internal XplatUI.PostMessage, found once.
    Private ReadOnly m_Msg As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.Msg")
    Private ReadOnly m_PostMessage As Reflection.MethodInfo = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUI").GetMethod("PostMessage", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic, Nothing, New Type() {GetType(IntPtr), m_Msg, GetType(IntPtr), GetType(IntPtr)}, Nothing)

    ''' <summary>
    ''' Posts a message to the window's queue.
    ''' </summary>
    Sub Post(ByVal window As IntPtr, ByVal message As Integer, ByVal wParam As Integer, ByVal lParam As Integer)
        m_PostMessage.Invoke(Nothing, New Object() {window, [Enum].ToObject(m_Msg, message), New IntPtr(wParam), New IntPtr(lParam)})
    End Sub
End Module
