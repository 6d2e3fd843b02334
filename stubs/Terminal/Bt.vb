' Stand-in for the terminal's SDK (Bt.LibDef, Bt.SysLib, Bt.ScanLib), which this machine can't
' have. Not the terminal's code: the scanner reads one barcode a line from the program's standard
' input; the buzzer, LED, vibrator, key and scanner-property calls print one line each with the
' values they got and return 0; the terminal's model is the environment variable BT_MODEL.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports Microsoft.WindowsCE.Forms

Namespace Bt.LibDef

    Public Enum WindowMessage As Integer
        BT_MESSAGE_SCAN = &H8001
        BT_MESSAGE_COMMUNICATION = &H8002
    End Enum

    Public Enum CommMessage As Integer
        BT_MSG_COMM_DISCONNECT = 2
    End Enum

    Public Enum ScanMessage As Integer
        BT_MSG_SCAN_DATA_DETECTED = 1
    End Enum

    Public Structure BT_BUZZER_PARAM
        Public dwOn, dwOff, dwCount As UInt32
        Public bTone, bVolume As Byte
    End Structure

    Public Structure BT_LED_PARAM
        Public dwOn, dwOff, dwCount As UInt32
        Public bColor As Byte
    End Structure

    Public Structure BT_VIBRATOR_PARAM
        Public dwOn, dwOff, dwCount As UInt32
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure BT_CODESET_QR
        Public flgset, max, min As UInt32
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure BT_CODESET_DM
        Public flgset, max, min As UInt32
    End Structure

    ''' <summary>Filled by btScanGetData with the number of bytes read.</summary>
    Public Structure BT_SCAN_REPORT
        Public dataSize As Int32
    End Structure

    Public Structure BT_SCAN_QR_REPORT
        Public dataSize As Int32
    End Structure

End Namespace

Namespace Bt.SysLib

    Public Class Device
        Public Shared Function btSetKeyEnable(ByVal keys As UInt32) As Int32
            Console.WriteLine("btSetKeyEnable " & keys)
            Return 0
        End Function

        Public Shared Function btBuzzer(ByVal ctrl As Int32, ByVal p As Bt.LibDef.BT_BUZZER_PARAM) As Int32
            Console.WriteLine("btBuzzer " & ctrl & " on " & p.dwOn & " off " & p.dwOff & " count " & p.dwCount & " tone " & p.bTone & " volume " & p.bVolume)
            Return 0
        End Function

        Public Shared Function btLED(ByVal ctrl As Int32, ByVal p As Bt.LibDef.BT_LED_PARAM) As Int32
            Console.WriteLine("btLED " & ctrl & " on " & p.dwOn & " off " & p.dwOff & " count " & p.dwCount & " color " & p.bColor)
            Return 0
        End Function

        Public Shared Function btVibrator(ByVal ctrl As Int32, ByVal p As Bt.LibDef.BT_VIBRATOR_PARAM) As Int32
            Console.WriteLine("btVibrator " & ctrl & " on " & p.dwOn & " off " & p.dwOff & " count " & p.dwCount)
            Return 0
        End Function

        ''' <summary>The terminal's model name, such as BT-W150.</summary>
        Public Shared Function btGetModelName(ByVal model As System.Text.StringBuilder) As Int32
            model.Length = 0
            model.Append(Environment.GetEnvironmentVariable("BT_MODEL"))
            Return 0
        End Function
    End Class

    Public Class Display
        Public Shared Function btSetKeyCharacter(ByVal mode As Int32) As Int32
            Console.WriteLine("btSetKeyCharacter " & mode)
            Return 0
        End Function
    End Class

End Namespace

Namespace Bt.ScanLib

    Public Class Setting
        ''' <summary>Prints the property id and the 4-byte value that value points to.</summary>
        Public Shared Function btScanSetProperty(ByVal propid As UInt32, ByVal value As IntPtr) As Int32
            Console.WriteLine("btScanSetProperty " & propid & " " & Marshal.ReadInt32(value))
            Return 0
        End Function
    End Class

    Public Class Control
        Private Shared ReadOnly reads As New Queue(Of Byte())
        Private Shared reader As System.Threading.Thread

        ''' <summary>Starts reading standard input, unless a reader is already at it.</summary>
        Public Shared Function btScanEnable() As Int32
            SyncLock reads
                If reader Is Nothing OrElse Not reader.IsAlive Then
                    reader = New System.Threading.Thread(AddressOf read_input)
                    reader.IsBackground = True
                    reader.Start()
                End If
            End SyncLock
            Return 0
        End Function

        ''' <summary>Each line is one read: its Shift_JIS bytes are queued and every message window told.</summary>
        Private Shared Sub read_input()
            Dim line As String = Console.In.ReadLine()
            Do While line IsNot Nothing
                Dim targets As New List(Of IntPtr)
                SyncLock reads
                    reads.Enqueue(System.Text.Encoding.GetEncoding(932).GetBytes(line))
                End SyncLock
                SyncLock MessageWindow.windows
                    targets.AddRange(MessageWindow.windows.Keys)
                End SyncLock
                For Each hwnd As IntPtr In targets
                    MessageWindow.PostMessage(Message.Create(hwnd, Bt.LibDef.WindowMessage.BT_MESSAGE_SCAN, New IntPtr(Bt.LibDef.ScanMessage.BT_MSG_SCAN_DATA_DETECTED), IntPtr.Zero))
                Next
                line = Console.In.ReadLine()
            Loop
        End Sub

        ''' <summary>The size in bytes of the oldest read not yet taken, 0 when none waits.</summary>
        Public Shared Function btScanGetDataSize(ByVal ticket As UInt32) As Int32
            SyncLock reads
                If reads.Count = 0 Then Return 0
                Return reads.Peek().Length
            End SyncLock
        End Function

        ''' <summary>Takes the oldest read into buf; returns the number of bytes copied.</summary>
        Public Shared Function btScanGetData(ByRef codetype As UInt32, ByVal buf() As Byte, ByRef report As Bt.LibDef.BT_SCAN_REPORT, ByRef qrreport As Bt.LibDef.BT_SCAN_QR_REPORT) As Int32
            Dim data() As Byte
            SyncLock reads
                If reads.Count = 0 Then Return 0
                data = reads.Dequeue()
            End SyncLock
            Dim n As Integer = Math.Min(data.Length, buf.Length)
            Array.Copy(data, buf, n)
            report.dataSize = n
            qrreport.dataSize = n
            Return n
        End Function
    End Class

End Namespace
