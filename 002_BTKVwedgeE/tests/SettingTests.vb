''' <summary>The settings screen: opened from the main form, filled, checked, saved, applied.</summary>
Public Class SettingTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit disposes the class after each test, so every form a test leaves open is closed and the
    ''' next test's Start and OpenSettings get new default forms.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    ''' <summary>
    ''' Starts the main form on the model with these ini lines, then presses its Setting button.
    ''' </summary>
    Private Shared Function Open(ByVal model As String, ByVal ParamArray lines() As String) As user_setting
        Return OpenSettings(Start(model, lines))
    End Function

    ''' <summary>Enters text in the box and leaves it, answering any alert; returns what the terminal printed.</summary>
    Private Shared Function Enter(ByVal box As TextBox, ByVal text As String, ByVal alerted As Boolean) As String
        ' The alerts timer ticks only while this thread pumps messages, which a modal message box
        ' does. A box shown during LeaveBox is therefore closed from inside its own loop, and
        ' LeaveBox can return.
        Using alerts As New Alerts()
            Enter = Printed(Sub() LeaveBox(box, text))
            Assert.Equal(alerted, alerts.Captions.Count > 0)
        End Using
    End Function

    <Fact()> _
    Public Sub The_settings_screen_opens_from_the_main_form_filled_from_status()
        Dim main As b_wedge = Start("BT-W150", "1", "127.0.0.1", "8600", "1", "7", "1", "200")
        Dim setting As user_setting = OpenSettings(main)
        Assert.True(setting.Visible)
        ' Opening the settings screen hides the main form.
        Assert.False(main.Visible)
        ' The host in status(1) is split over the four octet boxes. Code 1 in status(5) is shown
        ' as CR+LF.
        Assert.Equal(New String() {"127", "0", "0", "1", "8600", "200", "CR+LF"}, _
            New String() {setting.iptext1.Text, setting.iptext2.Text, setting.iptext3.Text, setting.iptext4.Text, setting.port_text.Text, setting.dm_text.Text, setting.ComboBox1.Text})
        Assert.True(setting.light_combo.Enabled AndAlso setting.light_combo.Checked)
        Assert.True(setting.small_combo.Enabled AndAlso setting.small_combo.Checked)
        CloseAll()
        setting = Open("", "1", "127.0.0", "8600", "0", "3", "0", "200")
        Assert.Equal("192.168.100.1", String.Join(".", setting.iptext1.Text, setting.iptext2.Text, setting.iptext3.Text, setting.iptext4.Text))
        ' On this 480-wide screen a tab control's nested label is scaled once, with the tab control.
        Dim form As New Form(), tabs As New TabControl(), page As New TabPage(), label As New Label()
        tabs.Font = New Font("Tahoma", 8)
        page.Controls.Add(label) : tabs.TabPages.Add(page) : form.Controls.Add(tabs)
        change.QVGAtoVGA(form)
        ' The label sets no font, so it takes the tab control's 8-point font, and 16 is that
        ' doubled once.
        Assert.Equal(16.0F, label.Font.Size)
    End Sub

    <Fact()> _
    Public Sub Illumination_is_offered_on_four_models_and_small_codes_on_one()
        ' The empty name matches none of the models, so both boxes stay disabled.
        For Each model As String In New String() {"BT-W85", "BT-W150", "BT-W75", "BT-W155", "BT-A500", ""}
            Dim setting As user_setting = Open(model, "1", "127.0.0.1", "8600", "0", "3", "0", "200")
            Assert.Equal(model <> "BT-A500" AndAlso model <> "", setting.light_combo.Enabled)
            Assert.Equal(model = "BT-W150", setting.small_combo.Enabled)
            CloseAll()
        Next
    End Sub

    <Fact()> _
    Public Sub A_value_refused_gives_ng_and_the_last_accepted_value_back()
        Dim setting As user_setting = Open("", "1", "127.0.0.1", "8600", "0", "3", "0", "200")
        ' A non-number in an octet box is refused without an alert. The box goes back to its last
        ' accepted value, and the buzzer, LED and vibrator each run with count 2.
        Dim out As String = Enter(setting.iptext2, "x", False)
        Assert.Equal("0", setting.iptext2.Text)
        Assert.Contains("btBuzzer 1 on 100 off 100 count 2 tone 1 volume 3", out)
        Assert.Contains("btLED 1 on 100 off 100 count 2 color 1", out)
        Assert.Contains("btVibrator 1 on 100 off 100 count 2", out)
        ' This port is refused with a message box instead.
        Enter(setting.port_text, "80", True)
        Assert.Equal("8600", setting.port_text.Text)
    End Sub

    <Fact()> _
    Public Sub Octets_port_and_dm_keep_to_their_ranges()
        Dim setting As user_setting = Open("", "1", "127.0.0.1", "8600", "0", "3", "0", "200")
        ' Each case is the box, the text entered, whether an alert is expected, and the box's text
        ' afterwards. The refused borders here are 224 for the first octet, 256 for the third, 0
        ' and 255 for the fourth, 65536 for the port, and 0 and 65535 for DM. Accepted text stays
        ' as typed but counts as its number: 010 as 10 (so the refused 1.5 brings back 10), 1e2 as
        ' 100, 1,024 and &H400 as 1024.
        Dim cases As New List(Of Tuple(Of TextBox, String, Boolean, String)) From {
            Tuple.Create(setting.iptext1, "224", True, "127"), Tuple.Create(setting.iptext1, "010", False, "010"),
            Tuple.Create(setting.iptext1, "1.5", False, "10"), Tuple.Create(setting.iptext3, "256", True, "0"),
            Tuple.Create(setting.iptext3, "255", False, "255"), Tuple.Create(setting.iptext4, "0", True, "1"),
            Tuple.Create(setting.iptext4, "255", True, "1"), Tuple.Create(setting.iptext4, "254", False, "254"),
            Tuple.Create(setting.port_text, "65536", True, "8600"), Tuple.Create(setting.port_text, "1,024", False, "1,024"),
            Tuple.Create(setting.iptext2, "1e2", False, "1e2"),
            Tuple.Create(setting.dm_text, "0", True, "200"), Tuple.Create(setting.dm_text, "65535", True, "200"),
            Tuple.Create(setting.dm_text, "x", False, "200"), Tuple.Create(setting.dm_text, "&H400", False, "&H400"),
            Tuple.Create(setting.dm_text, "65534", False, "65534")}
        For Each c In cases
            Enter(c.Item1, c.Item2, c.Item3)
            Assert.Equal(c.Item4, c.Item1.Text)
        Next
        ' Port and DM are already in status as numbers before Back is pressed. The last accepted
        ' DM, 65534, replaced 1024.
        Assert.Equal(New String() {"1024", "65534"}, New String() {common.status(2), common.status(6)})
        setting.end_button.PerformClick()
        ' The host is joined from the octets' numbers, not their typed text.
        Assert.Equal("10.100.255.254", common.status(1))
    End Sub

    <Fact()> _
    Public Sub Back_saves_the_ini_applies_the_terminator_and_shows_the_main_form()
        Dim main As b_wedge = Start("", "1", "127.0.0.1", "8600", "0", "3", "0", "200")
        Dim setting As user_setting = OpenSettings(main)
        setting.ComboBox1.Text = "Tab"
        ' The ini is deleted first, so the lines read back can only come from this Back press.
        File.Delete(Ini())
        Dim out As String = Printed(Sub() setting.end_button.PerformClick())
        ' Tab is saved as code 3 at index 5; the other lines are status as loaded.
        Assert.Equal(New String() {"1", "127.0.0.1", "8600", "0", "3", "3", "200"}, File.ReadAllLines(Ini(), System.Text.Encoding.GetEncoding("Shift_JIS")))
        Assert.Equal(vbTab, common.terminator)
        Assert.Contains("btSetKeyEnable 134217727", out)
        Assert.True(main.Visible)
        ' Back closes the settings screen rather than hiding it.
        Assert.True(setting.IsDisposed)
    End Sub

    <Fact()> _
    Public Sub The_terminator_code_maps_both_ways_and_F1_saves()
        ' Code 9 matches no terminator. Load treats it as CR, the combo shows CR, and saving
        ' writes CR back as code 0, which the check on index 5 expects.
        Dim codes() As String = {"0", "1", "2", "3", "4", "9"}
        Dim texts() As String = {"CR", "CR+LF", "LF", "Tab", "None", "CR"}
        Dim terminators() As String = {vbCr, vbCrLf, vbLf, vbTab, "", vbCr}
        For i As Integer = 0 To codes.Length - 1
            Dim main As b_wedge = Start("", "1", "127.0.0.1", "8600", "0", "3", codes(i), "200")
            Assert.Equal(terminators(i), common.terminator)
            Dim setting As user_setting = OpenSettings(main)
            Assert.Equal(texts(i), setting.ComboBox1.Text)
            ' A terminator no code gives, so the next check proves that F1 itself applied the
            ' combo's code.
            common.terminator = "?"
            Raise(setting, "OnKeyDown", New KeyEventArgs(Keys.F1))
            Assert.Equal(terminators(i), common.terminator)
            Assert.Equal(If(i = 5, "0", codes(i)), File.ReadAllLines(Ini())(5))
            CloseAll()
        Next
    End Sub

    <Fact()> _
    Public Sub Illumination_and_small_codes_reach_the_scanner_on_the_listed_models()
        Dim setting As user_setting = Open("BT-W150", "1", "127.0.0.1", "8600", "0", "3", "0", "200")
        ' CR is removed so the comparison does not depend on the line end WriteLine uses.
        Assert.Equal("btScanSetProperty 3842 1" & vbLf, Printed(Sub() Raise(setting.light_combo, "OnClick", EventArgs.Empty)).Replace(vbCr, ""))
        Assert.Equal("btScanSetProperty 8192 7" & vbLf & "btScanSetProperty 8704 3" & vbLf, Printed(Sub() Raise(setting.small_combo, "OnClick", EventArgs.Empty)).Replace(vbCr, ""))
        ' The clicks record the boxes' state in status(3) and status(4).
        Assert.Equal(New String() {"1", "7"}, New String() {common.status(3), common.status(4)})
        CloseAll()
        Open("BT-W85", "1", "127.0.0.1", "8600", "1", "3", "0", "200")
        ' On BT-W85 small_setting prints nothing even when called directly.
        Assert.Equal("", Printed(Sub() common.small_setting(7, 3)))
        Assert.Equal("btScanSetProperty 3842 0" & vbLf, Printed(Sub() common.light_setting(0)).Replace(vbCr, ""))
        ' Changing common.strHttypeDef without restarting is enough: light_setting then prints
        ' nothing for BT-A500.
        common.strHttypeDef = "BT-A500"
        Assert.Equal("", Printed(Sub() common.light_setting(1)))
    End Sub
End Class
