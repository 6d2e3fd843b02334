' A settings form for the scanner that loads values from the shared common.status array into its
' controls and lets the user edit them. The array holds the address at index 1, the port at 2, the
' light_combo flag at 3, the small_combo flag at 4, the terminator code at 5 and the dm_text
' number at 6. Load checks each stored value against a range and falls back to defaults if parsing
' fails. Focus and key handlers move the user through the four octet boxes, the port box, the dm
' box and the end button, checking each field when it loses focus. end_status, reached by the end
' button or F1, writes indexes 0 to 6 to the settings file and closes the form.
Imports Bt.SysLib.Display
Imports Syrivo.CommLib
Imports Bt.ScanLib.Settings
Imports Bt.ScanLib.Control
Imports System.IO

Public Class user_setting

    ''' <summary>
    ''' Holds the last accepted text of each octet. Invalid entries are restored from it, and
    ''' end_status joins it into the saved address, so it must always match what was accepted.
    ''' </summary>
    Dim ip() As String = {"192", "168", "100", "1"}
    ''' <summary>
    ''' Lets the shared handlers turn a sender into an octet index 0 to 3, which matches the
    ''' positions in ip.
    ''' </summary>
    Private textlist() As TextBox

    Private Sub user_setting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Any exception here jumps to the Catch, such as Integer.Parse on a non-numeric entry or
        ' an address with fewer than four parts. Controls filled before the failure keep their
        ' values.
        Try
            'QVGA表示をVGAに強制拡大
            change.QVGAtoVGA(Me)
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None

            '各テキストボックスにイベントハンドラを追加する
            'テキストボックスに配列でアクセスできるようにする
            textlist = New TextBox() {iptext1, iptext2, iptext3, iptext4}

            For i As Integer = 0 To 3
                AddHandler textlist(i).GotFocus, AddressOf textlist_focus
                AddHandler textlist(i).LostFocus, AddressOf textlist_lostfocus
                AddHandler textlist(i).KeyDown, AddressOf textlist_keydown
            Next

            ' light_combo is enabled only for the four listed strHttypeDef values. Setting Checked
            ' raises CheckStateChanged when the state differs, which applies the light setting and
            ' rewrites status(3).
            If strHttypeDef <> "BT-W85" And strHttypeDef <> "BT-W150" _
                             And strHttypeDef <> "BT-W75" And strHttypeDef <> "BT-W155" Then
                light_combo.Enabled = False
            Else
                If common.status(3) = "0" Then
                    light_combo.Checked = False

                Else
                    light_combo.Checked = True

                End If
            End If

            ' Only "7" counts as checked. The CheckStateChanged handler writes back "7" or "3".
            If strHttypeDef <> "BT-W150" Then
                small_combo.Enabled = False
            Else
                If common.status(4) = "7" Then
                    small_combo.Checked = True
                Else
                    small_combo.Checked = False

                End If
            End If

            ' Maps terminator codes 0 to 4 to the combo text, and any other code shows CR.
            ' end_status does the reverse mapping.
            If common.status(5) = "0" Then
                ComboBox1.Text = "CR"
            ElseIf common.status(5) = "1" Then
                ComboBox1.Text = "CR+LF"
            ElseIf common.status(5) = "2" Then
                ComboBox1.Text = "LF"
            ElseIf common.status(5) = "3" Then
                ComboBox1.Text = "Tab"
            ElseIf common.status(5) = "4" Then
                ComboBox1.Text = "None"
            Else
                ComboBox1.Text = "CR"
            End If

            ' Focuses the first octet, whose GotFocus handler highlights it before the boxes are
            ' filled.
            init_set()

            ip = common.status(1).Split(".")

            If (Integer.Parse(ip(0)) > 223 Or Integer.Parse(ip(0)) < 1) Then
                iptext1.Text = "192"
            Else
                iptext1.Text = ip(0)
            End If

            If (Integer.Parse(ip(1)) > 255 Or Integer.Parse(ip(1)) < 0) Then
                iptext2.Text = "168"
            Else
                iptext2.Text = ip(1)
            End If

            If (Integer.Parse(ip(2)) > 255 Or Integer.Parse(ip(2)) < 0) Then
                iptext3.Text = "100"
            Else
                iptext3.Text = ip(2)
            End If

            If (Integer.Parse(ip(3)) > 254 Or Integer.Parse(ip(3)) < 1) Then
                iptext4.Text = "10"
            Else
                iptext4.Text = ip(3)
            End If
            ' Rebuilds ip from the displayed text so that later reverts and the save use what the
            ' boxes show.
            ip = New String() {iptext1.Text, iptext2.Text, iptext3.Text, iptext4.Text}

            ' Only the box gets the default here. status(2) changes only when port_text loses
            ' focus with a valid value.
            If (Integer.Parse(common.status(2)) < 1024 Or Integer.Parse(common.status(2)) > 65535) Then
                port_text.Text = "8501"
            Else
                port_text.Text = common.status(2)
            End If

            If (Integer.Parse(common.status(6)) < 1 Or Integer.Parse(common.status(6)) > 65534) Then
                dm_text.Text = "11000"
            Else
                dm_text.Text = common.status(6)
            End If
            ' Hidden while this form is open. end_status shows it again just before closing.
            b_wedge.Visible = False
        Catch
            ' Resets status(0) and puts default address, port and dm values into both
            ' common.status and the boxes.
            common.status(0) = "1"

            common.status(1) = "192.168.100.10"
            ReDim ip(3)
            ip(0) = "192"
            ip(1) = "168"
            ip(2) = "100"
            ip(3) = "1"

            iptext1.Text = ip(0)
            iptext2.Text = ip(1)
            iptext3.Text = ip(2)
            iptext4.Text = ip(3)

            common.status(2) = "8501"
            port_text.Text = common.status(2)

            common.status(6) = "11000"


            dm_text.Text = common.status(6)
            b_wedge.Visible = False
        End Try

    End Sub

    ''' <summary>
    ''' Shows the address and port controls and focuses the first octet with its text selected, so
    ''' typing replaces it. Called from Load and radio_wlan_CheckedChanged.
    ''' </summary>
    Private Sub init_set()
        host_label.Visible = True
        iplabel1.Visible = True
        iplabel2.Visible = True
        iplabel3.Visible = True
        iptext1.Visible = True
        iptext2.Visible = True
        iptext3.Visible = True
        iptext4.Visible = True
        port_text.Visible = True
        portno_label.Visible = True
        iptext1.Focus()

        iptext1.SelectAll()

    End Sub

    ''' <summary>
    ''' Finds the sender's position in textlist by Equals. If no box matches, the loop ends with i
    ''' equal to textlist.Length. There is no As clause, so the result comes back as Object and
    ''' callers convert it to Integer.
    ''' </summary>
    Private Function get_textfocus(ByVal sender As Object)

        Dim i As Integer
        For i = 0 To textlist.Length - 1
            If textlist(i).Equals(sender) Then
                Exit For
            End If
        Next
        Return i

    End Function

    ''' <summary>
    ''' On Enter, non-numeric text is reverted to ip(p) and focus stays put. Numeric text moves
    ''' focus to the next octet, or from the fourth octet to port_text. Moving focus fires
    ''' textlist_lostfocus, which does the range checks. Errors are swallowed.
    ''' </summary>
    Private Sub textlist_keydown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try

            If e.KeyCode = Keys.Enter Then

                Dim p As Integer = get_textfocus(sender)
                If Not IsNumeric(textlist(p).Text) Then
                    common.ng()
                    textlist(p).Text = ip(p)
                    textlist(p).SelectAll()
                Else

                    If p = 3 Then
                        port_text.Focus()
                    Else
                        textlist(p + 1).Focus()
                    End If
                End If
            End If
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' The Enter chain runs port, then dm, then the end button. Each move fires the LostFocus check
    ''' of the box being left.
    ''' </summary>
    Private Sub port_text_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles port_text.KeyDown

        If e.KeyCode = Keys.Enter Then
            dm_text.Focus()


        End If

    End Sub

    ''' <summary>
    ''' Uses the same key call and orange highlight as the other entry boxes. The highlight is
    ''' cleared only when LostFocus accepts the value.
    ''' </summary>
    Private Sub dm_text_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles dm_text.GotFocus

        btSetKeyCharacter(6)
        dm_text.ForeColor = Color.White
        dm_text.BackColor = Color.Orange
        dm_text.SelectAll()

    End Sub

    Private Sub dm_text_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dm_text.KeyDown
        If e.KeyCode = Keys.Enter Then
            end_button.Focus()
        End If
    End Sub

    Private Sub textlist_focus(ByVal sender As Object, ByVal e As System.EventArgs)

        btSetKeyCharacter(6)
        Dim p As Integer = get_textfocus(sender)
        textlist(p).ForeColor = Color.White
        textlist(p).BackColor = Color.Orange
        textlist(p).SelectAll()

    End Sub

    Private Sub port_text_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles port_text.GotFocus

        btSetKeyCharacter(6)

        port_text.ForeColor = Color.White
        port_text.BackColor = Color.Orange
        port_text.SelectAll()

    End Sub

    ''' <summary>
    ''' Green while focused, and end_button_LostFocus returns it to PaleGreen.
    ''' </summary>
    Private Sub end_button_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles end_button.GotFocus
        end_button.ForeColor = Color.White
        end_button.BackColor = Color.Green
    End Sub

    ''' <summary>
    ''' Checks run in this order: numeric, no decimal point, single-byte characters, then range by
    ''' position. Any failure sounds common.ng, restores ip(p) and takes focus back, so the box
    ''' keeps its highlight until a valid value is entered.
    ''' </summary>
    Private Sub textlist_lostfocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim p As Integer = get_textfocus(sender)
        If Not IsNumeric(textlist(p).Text) Then
            common.ng()
            textlist(p).Text = ip(p)
            textlist(p).SelectAll()
            textlist(p).Focus()
        Else

            ' IsNumeric accepts "1.5", so a decimal point is rejected separately.
            If textlist(p).Text.IndexOf(".") <> -1 Then
                common.ng()
                textlist(p).Text = ip(p)
                textlist(p).SelectAll()
                textlist(p).Focus()
            ElseIf (textlist(p).Text.Length <> System.Text.Encoding.GetEncoding("SHIFT_JIS").GetByteCount(textlist(p).Text)) Then
                common.ng()
                textlist(p).Text = ip(p)
                textlist(p).SelectAll()
                textlist(p).Focus()
            Else
                If p = 0 Then

                    ' CDbl compares the value before CInt stores it.
                    If (CDbl(textlist(p).Text) > 223 Or CDbl(textlist(p).Text) < 1) Then
                        common.ng()
                        MessageBox.Show("Set IPaddress range 1-223 in 1 octet.", "Alert", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                        textlist(p).Text = ip(p)
                        textlist(p).SelectAll()
                        textlist(p).Focus()
                        Exit Sub
                    End If

                    ' Stores the value in normalised form, so "007" becomes "7" in ip. The box
                    ' keeps the typed text, but the save uses ip.
                    ip(p) = CInt(textlist(p).Text).ToString()


                ElseIf p = 3 Then
                    If (CDbl(textlist(p).Text) > 254 Or CDbl(textlist(p).Text) < 1) Then
                        common.ng()
                        MessageBox.Show("Set IPaddress range 1-254 in 4 octet.", "Alert", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                        textlist(p).Text = ip(p)
                        textlist(p).SelectAll()
                        textlist(p).Focus()
                        Exit Sub
                    End If
                    ip(p) = CInt(textlist(p).Text).ToString()

                Else

                    If (CDbl(textlist(p).Text) > 255 Or CDbl(textlist(p).Text) < 0) Then
                        common.ng()
                        MessageBox.Show("Set IPaddress range 0-255 in 2, 3 octet.", "Alert", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                        textlist(p).Text = ip(p)
                        textlist(p).SelectAll()
                        textlist(p).Focus()
                        Exit Sub
                    End If

                    ip(p) = CInt(textlist(p).Text).ToString()
                End If

                ' Reached only on success, so the highlight stays on a box that was rejected.
                textlist(p).ForeColor = Color.Black
                textlist(p).BackColor = Color.White

            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the same check sequence as the octets, but restores from and commits straight into
    ''' common.status(2).
    ''' </summary>
    Private Sub port_text_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles port_text.LostFocus

        If Not IsNumeric(port_text.Text) Then
            common.ng()
            port_text.Text = common.status(2)
            port_text.SelectAll()
            port_text.Focus()
        Else

            If port_text.Text.IndexOf(".") <> -1 Then
                common.ng()
                port_text.Text = common.status(2)
                port_text.SelectAll()
                port_text.Focus()
            ElseIf (port_text.Text.Length <> System.Text.Encoding.GetEncoding("SHIFT_JIS").GetByteCount(port_text.Text)) Then
                common.ng()
                port_text.Text = common.status(2)
                port_text.SelectAll()
                port_text.Focus()
            Else

                If (CDbl(port_text.Text) > 65535 Or CDbl(port_text.Text) < 1024) Then
                    common.ng()

                    MessageBox.Show("Set Port No range 1024-65535.", "Alert", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                    port_text.Text = common.status(2)
                    port_text.SelectAll()
                    port_text.Focus()

                Else
                    ' CUInt drops leading zeros, so "08501" becomes "8501". MaxLength 5
                    ' allows up to 99999, and the check above catches values over 65535.
                    common.status(2) = CUInt(port_text.Text).ToString()
                    port_text.ForeColor = Color.Black
                    port_text.BackColor = Color.White

                End If
            End If
        End If

    End Sub

    Private Sub end_button_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles end_button.LostFocus

        end_button.ForeColor = Color.Black
        end_button.BackColor = Color.PaleGreen

    End Sub

    Private Sub end_button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles end_button.Click

        end_status()
    End Sub


    ''' <summary>
    ''' Sets status(0) to "1" and shows the address fields again through init_set.
    ''' </summary>
    Private Sub radio_wlan_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        common.status(0) = "1"
        init_set()
    End Sub

    Private Sub user_setting_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F1 saves and closes the same way the end button does.
        If (e.KeyCode = Keys.F1) Then
            end_status()
        ElseIf (e.KeyCode = Keys.Back) Then
        End If
    End Sub

    ''' <summary>
    ''' Calls btScanEnable, then writes status 0 to 4, sets status(5) and common.terminator from the
    ''' combo, and writes 5 and 6. Each value goes on its own CRLF-ended line in Shift_JIS. Then it
    ''' applies the keys, shows b_wedge and closes.
    ''' </summary>
    Private Sub end_status()

        Dim sw As System.IO.StreamWriter

        btScanEnable()
        'INIファイルを保存する
        common.status(1) = ip(0) + "." + ip(1) + "." + ip(2) + "." + ip(3)

        ' Passing False replaces any existing file instead of appending to it.
        sw = New StreamWriter(common.pathcheck + "\" + common.setting_file, False, System.Text.Encoding.GetEncoding("Shift_Jis"))

        sw.Write(common.status(0) + vbCrLf)
        sw.Write(common.status(1) + vbCrLf)
        sw.Write(common.status(2) + vbCrLf)
        sw.Write(common.status(3) + vbCrLf)
        sw.Write(common.status(4) + vbCrLf)

        ' Must run before status(5) is written below, or the old code would be saved. For example,
        ' "Tab" gives "3" and vbTab, and unknown text falls back to "0" and vbCr.
        If ComboBox1.Text = "CR" Then
            common.status(5) = "0"
            common.terminator = vbCr
        ElseIf ComboBox1.Text = "CR+LF" Then
            common.status(5) = "1"
            common.terminator = vbCrLf
        ElseIf ComboBox1.Text = "LF" Then
            common.status(5) = "2"
            common.terminator = vbLf
        ElseIf ComboBox1.Text = "Tab" Then
            common.status(5) = "3"
            common.terminator = vbTab
        ElseIf ComboBox1.Text = "None" Then
            common.status(5) = "4"
            common.terminator = ""
        Else
            common.status(5) = "0"
            common.terminator = vbCr
        End If

        sw.Write(common.status(5) + vbCrLf)

        sw.Write(common.status(6) + vbCrLf)

        sw.Close()
        'FORM上にないパラメータを設定し、config設定と合わせておく
        common.keyset(common.set_key_all)
        b_wedge.Visible = True
        ' Dispose after Close releases the form, so it is not used again after this call.
        Me.Close()
        Me.Dispose()

    End Sub

    ''' <summary>
    ''' Applies the light change at once through common.light_setting. status(3) reaches the file
    ''' only when end_status runs.
    ''' </summary>
    Private Sub light_combo_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles light_combo.CheckStateChanged

        If light_combo.Checked Then
            common.light_setting(1)
            common.status(3) = "1"

        Else
            common.light_setting(0)
            common.status(3) = "0"
        End If

    End Sub


    ''' <summary>
    ''' Checked stores "7" and calls small_setting(7, 3). Unchecked stores "3" and calls
    ''' small_setting(3, 1). Load treats only "7" as checked.
    ''' </summary>
    Private Sub small_combo_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles small_combo.CheckStateChanged

        If small_combo.Checked Then
            common.status(4) = "7"
            common.small_setting(7, 3)
        Else
            common.status(4) = "3"
            common.small_setting(3, 1)
        End If

    End Sub

    ''' <summary>
    ''' Uses the same checks as port_text, with a range of 1-65534, and commits to status(6). CUInt
    ''' drops leading zeros, so "011000" is stored as "11000".
    ''' </summary>
    Private Sub dm_text_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles dm_text.LostFocus

        If Not IsNumeric(dm_text.Text) Then
            common.ng()
            dm_text.Text = common.status(6)
            dm_text.SelectAll()
            dm_text.Focus()
        Else

            If dm_text.Text.IndexOf(".") <> -1 Then
                common.ng()
                dm_text.Text = common.status(6)
                dm_text.SelectAll()
                dm_text.Focus()
            ElseIf (dm_text.Text.Length <> System.Text.Encoding.GetEncoding("SHIFT_JIS").GetByteCount(dm_text.Text)) Then
                common.ng()
                dm_text.Text = common.status(6)
                dm_text.SelectAll()
                dm_text.Focus()
            Else

                If (CDbl(dm_text.Text) > 65534 Or CDbl(dm_text.Text) < 1) Then
                    common.ng()

                    MessageBox.Show("Set Port No range 1-65534.", "Alert", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                    dm_text.Text = common.status(6)
                    dm_text.SelectAll()
                    dm_text.Focus()

                Else
                    common.status(6) = CUInt(dm_text.Text).ToString()
                    dm_text.ForeColor = Color.Black
                    dm_text.BackColor = Color.White

                End If
            End If
        End If

    End Sub


End Class
