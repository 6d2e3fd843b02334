Imports System.Collections.Concurrent
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program's forms as the program does, on the test's thread, and feeds them: the
''' scanner's standard input, keyboardwedge.ini in the program folder, a KV listener on 127.0.0.1.
''' </summary>
Friend Module Wedge

    Friend ReadOnly Scanner As New ScannerInput()

    Friend Function Ini() As String
        Return Path.Combine(Path.GetDirectoryName(GetType(b_wedge).Assembly.Location), "keyboardwedge.ini")
    End Function

    ''' <summary>Shows the main form on a terminal of the model, with keyboardwedge.ini holding lines (none: no file).</summary>
    Friend Function Start(ByVal model As String, ByVal ParamArray lines() As String) As b_wedge
        Environment.SetEnvironmentVariable("BT_MODEL", model)
        File.Delete(Ini())
        If lines.Length > 0 Then File.WriteAllText(Ini(), String.Join(vbCrLf, lines) & vbCrLf, System.Text.Encoding.GetEncoding("Shift_JIS"))
        Console.SetIn(Scanner)
        Dim main As b_wedge = BTKVwedge_E.My.MyProject.Forms.b_wedge
        main.Show()
        Return main
    End Function

    ''' <summary>Opens the settings screen with the main form's Setting button.</summary>
    Friend Function OpenSettings(ByVal main As b_wedge) As user_setting
        main.setting_button.PerformClick()
        Return BTKVwedge_E.My.MyProject.Forms.user_setting
    End Function

    Friend Sub CloseAll()
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            f.Close()
        Next
        Application.DoEvents()
    End Sub

    ''' <summary>Runs the thread's messages until done() holds, for ten seconds at most.</summary>
    Friend Sub Pump(ByVal done As Func(Of Boolean))
        Dim limit As Date = Date.Now.AddSeconds(10)
        Dim ok As Boolean = done()
        Do Until ok OrElse Date.Now > limit
            Application.DoEvents()
            Thread.Sleep(10)
            ok = done()
        Loop
        Assert.True(ok, "timed out")
    End Sub

    ''' <summary>Raises an event that the program wires to a control, as the form would.</summary>
    Friend Sub Raise(ByVal target As Control, ByVal method As String, ByVal args As EventArgs)
        GetType(Control).GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, New Object() {args})
    End Sub

    ''' <summary>Moves the focus off a box: its LostFocus checks run.</summary>
    Friend Sub LeaveBox(ByVal box As TextBox, ByVal text As String)
        box.Text = text
        Raise(box, "OnLostFocus", EventArgs.Empty)
    End Sub

    ''' <summary>What the terminal stand-in prints while act runs.</summary>
    Friend Function Printed(ByVal act As Action) As String
        Dim before As TextWriter = Console.Out
        Dim out As New StringWriter()
        Console.SetOut(out)
        Try
            act()
        Finally
            Console.SetOut(before)
        End Try
        Return out.ToString()
    End Function

    Friend Function FreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
    End Function

End Module

''' <summary>Standard input for the scanner stand-in: each line given is one barcode read.</summary>
Friend Class ScannerInput
    Inherits TextReader

    Private ReadOnly lines As New BlockingCollection(Of String)

    Public Sub Scan(ByVal line As String)
        lines.Add(line)
    End Sub

    Public Overrides Function ReadLine() As String
        Return lines.Take()
    End Function
End Class

''' <summary>A KV on 127.0.0.1: takes each command up to CR and answers OK, once let go.</summary>
Friend Class KvListener
    Implements IDisposable

    Public ReadOnly Commands As New BlockingCollection(Of String)
    Public ReadOnly Answer As New ManualResetEventSlim(True)
    Private ReadOnly listener As TcpListener

    Public Sub New(Optional ByVal port As Integer = 0)
        listener = New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Dim t As New Thread(AddressOf serve)
        t.IsBackground = True
        t.Start()
    End Sub

    Public ReadOnly Property Port() As String
        Get
            Return CType(listener.LocalEndpoint, IPEndPoint).Port.ToString()
        End Get
    End Property

    ''' <summary>The next command received, pumping the form's messages meanwhile.</summary>
    Public Function Take() As String
        Dim command As String = Nothing
        Pump(Function() Commands.TryTake(command))
        Return command
    End Function

    Private Sub serve()
        Try
            Do
                Using client As TcpClient = listener.AcceptTcpClient()
                    Dim stream As NetworkStream = client.GetStream()
                    Dim command As New System.Text.StringBuilder()
                    Dim b As Integer = stream.ReadByte()
                    Do While b >= 0 AndAlso b <> 13
                        command.Append(ChrW(b))
                        b = stream.ReadByte()
                    Loop
                    Commands.Add(command.ToString())
                    Answer.Wait()
                    stream.Write(System.Text.Encoding.ASCII.GetBytes("OK" & vbCrLf), 0, 4)
                End Using
            Loop
        Catch
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Stop()
    End Sub
End Class

''' <summary>Answers each message box the program shows with OK, as the user would, and keeps its caption.</summary>
Friend Class Alerts
    Implements IDisposable

    Public ReadOnly Captions As New List(Of String)
    Private WithEvents timer As New System.Windows.Forms.Timer()

    Public Sub New()
        timer.Interval = 50
        timer.Start()
    End Sub

    Private Sub answer(ByVal sender As Object, ByVal e As EventArgs) Handles timer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.GetType().Name = "MessageBoxForm" Then
                Captions.Add(f.Text)
                f.Close()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub
End Class
