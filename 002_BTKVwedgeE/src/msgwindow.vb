' Receives device window messages and feeds their results into b_wedge's shared state, then passes
' every message on to the base handler. A disconnect flushes any buffered data through
' offline_send and clears connectflag. A scan-data notice reads the scanned bytes and stores them
' as text in strCodedata.
Imports Bt.LibDef
Imports Microsoft.WindowsCE.Forms

Public Class MsgWindow
    Inherits MessageWindow
    ''' <summary>
    ''' WndProc
    ''' </summary>
    ''' <param name="msg"></param>
    ''' <remarks></remarks>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Security", "CA2122:DoNotIndirectlyExposeMethodsWithLinkDemands")> _
    Protected Overrides Sub WndProc(ByRef msg As Microsoft.WindowsCE.Forms.Message)

        Select Case (msg.Msg)
            Case WindowMessage.BT_MESSAGE_COMMUNICATION    '通信メッセージ
                If (msg.WParam.ToInt32 = CommMessage.BT_MSG_COMM_DISCONNECT) Then              '切断完了時
                    ' data_count is cleared only after offline_send returns, while connectflag is
                    ' cleared on every disconnect.
                    If (b_wedge.data_count <> 0) Then
                        b_wedge.offline_send()
                        b_wedge.data_count = 0
                    End If
                    b_wedge.connectflag = 0

                End If
            Case WindowMessage.BT_MESSAGE_SCAN     'スキャンメッセージ
                If (msg.WParam.ToInt32 = ScanMessage.BT_MSG_SCAN_DATA_DETECTED) Then
                    Dim buf() As Byte = Nothing    'バッファ
                    Dim len As Integer = 0     'バイト数
                    Dim hScanTicket As UInt32 = 0    'スキャンデータハンドル
                    Dim dummydata As UInt32 = 0
                    Dim dummyqr As New BT_SCAN_QR_REPORT
                    Dim dummyitf As New BT_SCAN_REPORT
                    len = Bt.ScanLib.Control.btScanGetDataSize(hScanTicket)
                    ReDim buf(len - 1)
                    Bt.ScanLib.Control.btScanGetData(dummydata, buf, dummyitf, dummyqr)
                    ' The bytes are decoded with code page 932 (Shift-JIS). A reported size of 0
                    ' gives an empty array and an empty string.
                    b_wedge.strCodedata = System.Text.Encoding.GetEncoding(932).GetString(buf, 0, len)

                End If
        End Select

        MyBase.WndProc(msg)

    End Sub

End Class
