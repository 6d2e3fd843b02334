' Holds shared settings and device helpers: connection defaults, the data terminator, the detected
' model string and online/offline colours, plus procedures that call the Bt system and scan
' libraries. keyset enables keys, ng gives buzzer, LED and vibration feedback, and light_setting
' and small_setting push scanner properties. The two setting procedures act only when strHttypeDef
' names a matching model, so it must be set before they are called to have any effect. Failures
' are reported with message boxes and are not thrown.
Imports Bt.LibDef
Imports Bt.SysLib
Imports Bt.ScanLib
Imports Syrivo.CommLib


Module common

    Public Const set_key_all As UInt32 = 134217727
    Public Const set_key_disable As UInt32 = 0
    Public pathcheck As String
    Public modulescheck() As System.Reflection.Module
    Public Const setting_file = "keyboardwedge.ini"
    Public online_backcolor As Object = System.Drawing.Color.PeachPuff      '←ピーチパフ
    Public offline_backcolor As Object = System.Drawing.Color.Gray

    Public status() As String = New String() {"1", "192.168.100.10", "8501", "1", "3", "0", "11000"}      'データ圧縮しない　ipadrr　ip port 通信方法　接続待ち受けタイムアウト　ボーレート
    Public terminator As String = vbCr
    Public strHttypeDef As String = ""

    Public Sub keyset(ByVal keycode As Integer)
        Dim ret As Integer = 0
        Dim msg As String = ""

        ' CUInt throws OverflowException for a negative keycode before the device call runs. A
        ' nonzero return only shows a message; nothing is retried.
        ret = Bt.SysLib.Device.btSetKeyEnable(CUInt(keycode))
        If (ret <> 0) Then
            msg = "btSetKeyEnable error ret[" & ret & "]"
            MessageBox.Show(msg, "Error")
        End If
    End Sub

    Public Sub ng()
        Dim msg As String = ""
        Dim ret As Integer = 0
        Dim Buzzer As New BT_BUZZER_PARAM
        Dim Led As New BT_LED_PARAM
        Dim Vibrator As New BT_VIBRATOR_PARAM

        ' The buzzer, LED and vibrator each pulse twice with equal on and off times.
        Buzzer.dwOn = 100
        Buzzer.dwOff = 100
        Buzzer.dwCount = 2
        Buzzer.bTone = 1
        Buzzer.bVolume = 3

        Led.dwOn = 100
        Led.dwOff = 100
        Led.dwCount = 2
        Led.bColor = 1

        Vibrator.dwOn = 100
        Vibrator.dwOff = 100
        Vibrator.dwCount = 2

        ' The outputs run in order, and the first nonzero return stops the rest, so a buzzer
        ' failure means no LED or vibration.
        Try
            ret = Bt.SysLib.Device.btBuzzer(1, Buzzer)
            If (ret <> 0) Then
                msg = "btBuzzer error ret[" & ret & "]"
                MessageBox.Show(msg, "Error")
                Exit Sub
            End If

            ret = Bt.SysLib.Device.btLED(1, Led)
            If (ret <> 0) Then
                msg = "btLED error ret[" & ret & "]"
                MessageBox.Show(msg, "Error")
                Exit Sub
            End If

            ret = Bt.SysLib.Device.btVibrator(1, Vibrator)
            If (ret <> 0) Then
                msg = "btVibrator error ret[" & ret & "]"
                MessageBox.Show(msg, "Error")
                Exit Sub
            End If
        Catch excep As Exception
            MessageBox.Show(excep.ToString)
        End Try

    End Sub

    Public Sub light_setting(ByVal lightset As UInt32)
        Dim ret As Integer = 0
        Dim msg As String = ""
        Dim propid As UInt32 = 0
        Dim value As IntPtr = Nothing

        ' Only these four model strings reach the device; any other value returns without doing
        ' anything.
        If (strHttypeDef = "BT-W85" Or strHttypeDef = "BT-W150" Or strHttypeDef = "BT-W75" Or strHttypeDef = "BT-W155") Then

            propid = 3842
            ' The value is passed through unmanaged memory sized to a UInt32. CInt throws
            ' OverflowException for values above Int32.MaxValue, and the buffer is freed once the
            ' property call returns.
            value = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(System.Runtime.InteropServices.Marshal.SizeOf(lightset))
            System.Runtime.InteropServices.Marshal.WriteInt32(value, CInt(lightset))
            ret = Bt.ScanLib.Setting.btScanSetProperty(propid, value)
            System.Runtime.InteropServices.Marshal.FreeCoTaskMem(value)

            If (ret <> 0) Then
                msg = "btScanSetProperty error ret[" & ret & "]"
                MessageBox.Show(msg, "Error")
            Else
                Return
            End If
        Else
            Return
        End If

    End Sub

    Public Sub small_setting(ByVal qrflgset As UInt16, ByVal dmflgset As UInt16)
        Dim ret As Integer = 0
        Dim msg As String = ""
        Dim propid As UInt32 = 0
        Dim value As IntPtr = Nothing

        Dim qr As BT_CODESET_QR
        Dim dm As BT_CODESET_DM
        qr.flgset = qrflgset
        ' Both settings accept lengths from 1 up to their max, 7089 for QR and 3116 for DM. Only
        ' the flag words come from the caller.
        qr.max = 7089
        qr.min = 1
        dm.flgset = dmflgset
        dm.max = 3116
        dm.min = 1

        ' Only the BT-W150 model receives these settings. The QR structure is sent first; if it
        ' fails, ng signals the error and the DM structure is never sent.
        If (strHttypeDef = "BT-W150") Then

            propid = 8192
            value = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(System.Runtime.InteropServices.Marshal.SizeOf(qr))
            System.Runtime.InteropServices.Marshal.StructureToPtr(qr, value, True)
            ret = Bt.ScanLib.Setting.btScanSetProperty(propid, value)
            System.Runtime.InteropServices.Marshal.FreeCoTaskMem(value)

            If (ret <> 0) Then
                ng()
                msg = "btScanSetProperty error ret[" & ret & "]"
                MessageBox.Show(msg, "Error")
                Exit Sub
            End If

            propid = 8704
            value = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(System.Runtime.InteropServices.Marshal.SizeOf(dm))
            System.Runtime.InteropServices.Marshal.StructureToPtr(dm, value, True)
            ret = Bt.ScanLib.Setting.btScanSetProperty(propid, value)
            System.Runtime.InteropServices.Marshal.FreeCoTaskMem(value)

            If (ret <> 0) Then
                ng()
                msg = "btScanSetProperty error ret[" & ret & "]"
                MessageBox.Show(msg, "Error")
                Exit Sub
            Else
                Return
            End If
        Else
            Return
        End If

    End Sub

End Module
