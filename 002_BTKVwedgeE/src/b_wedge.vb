Imports Bt.LibDef
Imports Microsoft.WindowsCE.Forms
Imports System.IO
Imports System.Net.Sockets

''' <summary>
''' Main form of the wedge. Each reading that MsgWindow hands over in strCodedata is written, followed
''' by common.terminator, into the KV's DM words from number status(6) on, at host status(1) and port
''' status(2). A reading that can't be written now is held until the next write closes its connection.
''' </summary>
Public Class b_wedge

    ''' <summary>Readings held since the last offline_send.</summary>
    Public data_count As Integer = 0
    ''' <summary>1 while a write to the KV is under way.</summary>
    Public connectflag As Integer = 0

    Private held As New List(Of String)
    Private msgwin As MsgWindow
    Private codedata As String = ""

    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(My.Forms.b_wedge)
    End Sub

    Private Sub b_wedge_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim model As New System.Text.StringBuilder(32)

        common.modulescheck = System.Reflection.Assembly.GetExecutingAssembly().GetModules()
        common.pathcheck = Path.GetDirectoryName(common.modulescheck(0).FullyQualifiedName)

        ' keyboardwedge.ini holds one value a line, in the order end_status writes them.
        Dim file As String = common.pathcheck + "\" + common.setting_file
        If System.IO.File.Exists(file) Then
            Dim lines() As String = System.IO.File.ReadAllLines(file, System.Text.Encoding.GetEncoding("Shift_Jis"))
            For i As Integer = 0 To Math.Min(lines.Length, common.status.Length) - 1
                common.status(i) = lines(i)
            Next
        End If

        ' The codes are those end_status saves for the ComboBox1 texts; any other code means CR.
        If common.status(5) = "1" Then
            common.terminator = vbCrLf
        ElseIf common.status(5) = "2" Then
            common.terminator = vbLf
        ElseIf common.status(5) = "3" Then
            common.terminator = vbTab
        ElseIf common.status(5) = "4" Then
            common.terminator = ""
        Else
            common.terminator = vbCr
        End If

        Bt.SysLib.Device.btGetModelName(model)
        common.strHttypeDef = model.ToString()

        msgwin = New MsgWindow()
        Bt.ScanLib.Control.btScanEnable()
    End Sub

    Private Sub b_wedge_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        msgwin.Dispose()
    End Sub

    ''' <summary>
    ''' The last reading. Setting it writes the reading to the KV on a worker thread, or holds it while
    ''' a write is under way.
    ''' </summary>
    Public Property strCodedata() As String
        Get
            Return codedata
        End Get
        Set(ByVal value As String)
            Dim data As String = value + common.terminator
            Dim host As String = common.status(1)
            Dim port As Integer = CInt(common.status(2))
            Dim dm As Integer = CInt(common.status(6))

            codedata = value
            code_label.Text = value
            If connectflag <> 0 Then
                hold(data)
                Return
            End If
            connectflag = 1
            Dim writer As New System.Threading.Thread(Sub() write_done(data, kv_write(host, port, dm, data)))
            writer.IsBackground = True
            writer.Start()
        End Set
    End Property

    ''' <summary>
    ''' Runs on the worker thread after a write. Back on the form's thread, a reading the KV did not take
    ''' is held; a write that reached the KV closed its connection, which MsgWindow is told of, and one
    ''' that did not ends here.
    ''' </summary>
    Private Sub write_done(ByVal data As String, ByVal reply As String)
        Me.BeginInvoke(New MethodInvoker(Sub()
                                             show_link(reply)
                                             If reply <> "OK" Then hold(data)
                                             If reply Is Nothing Then
                                                 connectflag = 0
                                             Else
                                                 MessageWindow.PostMessage(Message.Create(msgwin.Hwnd, WindowMessage.BT_MESSAGE_COMMUNICATION, New IntPtr(CommMessage.BT_MSG_COMM_DISCONNECT), IntPtr.Zero))
                                             End If
                                         End Sub))
    End Sub

    Private Sub hold(ByVal data As String)
        held.Add(data)
        data_count = data_count + 1
    End Sub

    ''' <summary>
    ''' Writes the held readings in the order they came; those the KV does not take stay held.
    ''' </summary>
    Public Sub offline_send()
        Do While held.Count > 0
            Dim reply As String = kv_write(common.status(1), CInt(common.status(2)), CInt(common.status(6)), held(0))
            show_link(reply)
            If reply <> "OK" Then Exit Do
            held.RemoveAt(0)
        Loop
    End Sub

    Private Sub show_link(ByVal reply As String)
        If reply Is Nothing Then
            Me.BackColor = common.offline_backcolor
        Else
            Me.BackColor = common.online_backcolor
        End If
    End Sub

    ''' <summary>
    ''' Writes data into the DM words from dm on with the KV host-link command
    ''' "WRS DM&lt;dm&gt;.H &lt;count&gt; &lt;word&gt; ..." and CR: two characters a word, the first in the
    ''' upper byte, the last word padded with 0. Returns the KV's reply, Nothing when it can't be reached.
    ''' </summary>
    Private Shared Function kv_write(ByVal host As String, ByVal port As Integer, ByVal dm As Integer, ByVal data As String) As String
        Dim bytes() As Byte = System.Text.Encoding.GetEncoding(932).GetBytes(data)
        Dim count As Integer = (bytes.Length + 1) \ 2
        Dim command As New System.Text.StringBuilder("WRS DM" & dm & ".H " & count)

        For i As Integer = 0 To count - 1
            Dim low As Integer = 0
            If 2 * i + 1 < bytes.Length Then low = bytes(2 * i + 1)
            command.Append(" " & (bytes(2 * i) * 256 + low).ToString("X4"))
        Next
        command.Append(vbCr)

        Try
            Using client As New TcpClient()
                If Not client.ConnectAsync(host, port).Wait(3000) Then Return Nothing
                Dim stream As NetworkStream = client.GetStream()
                Dim request() As Byte = System.Text.Encoding.ASCII.GetBytes(command.ToString())
                stream.ReadTimeout = 3000
                stream.Write(request, 0, request.Length)
                Try
                    Return New StreamReader(stream, System.Text.Encoding.ASCII).ReadLine()
                Catch
                    Return ""
                End Try
            End Using
        Catch
            Return Nothing
        End Try
    End Function

    Private Sub setting_button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles setting_button.Click
        user_setting.Show()
    End Sub

    ''' <summary>
    ''' F1 opens the settings screen, the same as the Setting button.
    ''' </summary>
    Private Sub b_wedge_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If (e.KeyCode = Keys.F1) Then
            user_setting.Show()
        End If
    End Sub

End Class
