''' <summary>The main form: start, readings written into the KV, readings held while they can't be.</summary>
Public Class WedgeTests
    Implements IDisposable

    Private ReadOnly online As Color = CType(common.online_backcolor, Color)
    Private ReadOnly offline As Color = CType(common.offline_backcolor, Color)

    ''' <summary>
    ''' Closes the forms each test leaves open.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    <Fact()> _
    Public Sub Start_reads_the_ini_and_sets_terminator_and_model()
        Dim main As b_wedge = Start("BT-W150", "1", "127.0.0.1", "8600", "1", "7", "2", "200")
        Assert.True(main.Visible)
        ' pathcheck is the folder of the running assembly's first module, the folder Ini() uses.
        Assert.Equal(Path.GetDirectoryName(Ini()), common.pathcheck)
        Assert.Equal(New String() {"1", "127.0.0.1", "8600", "1", "7", "2", "200"}, common.status)
        ' Code 2 in status(5) gives LF.
        Assert.Equal(vbLf, common.terminator)
        Assert.Equal("BT-W150", common.strHttypeDef)
    End Sub

    <Fact()> _
    Public Sub A_reading_is_written_with_its_terminator_into_the_dm_words()
        Using kv As New KvListener()
            Dim main As b_wedge = Start("", "1", "127.0.0.1", kv.Port, "0", "3", "0", "100")
            Scanner.Scan("AB1")
            ' AB1 plus CR is four bytes, 41 42 31 0D, so (4+1)\2 = 2 words: 4142 and 310D.
            Assert.Equal("WRS DM100.H 2 4142 310D", kv.Take())
            ' write_done clears connectflag itself only when the KV can't be reached. After an OK
            ' it posts a disconnect to MsgWindow, so messages are pumped until the flag is 0.
            Pump(Function() main.connectflag = 0)
            Assert.Equal("AB1", main.strCodedata)
            Assert.Equal(online, main.BackColor)
            Assert.Equal(0, main.data_count)
        End Using
    End Sub

    <Fact()> _
    Public Sub A_reading_the_kv_cannot_take_is_held_and_sent_after_the_next_write()
        ' Nothing listens on this port, so the first write gets Nothing. The reading is held, the
        ' form turns to the offline colour, and write_done clears the flag.
        Dim port As String = FreePort().ToString()
        Dim main As b_wedge = Start("", "1", "127.0.0.1", port, "0", "3", "4", "100")
        Scanner.Scan("A")
        Pump(Function() main.data_count = 1 AndAlso main.BackColor = offline)
        Assert.Equal(0, main.connectflag)
        Using kv As New KvListener(CInt(port))
            Scanner.Scan("BC")
            Assert.Equal("WRS DM100.H 1 4243", kv.Take())
            ' Code 4 adds no terminator, so the held A is one byte, padded to 4100, and is written
            ' after BC.
            Assert.Equal("WRS DM100.H 1 4100", kv.Take())
            Pump(Function() main.data_count = 0 AndAlso main.connectflag = 0)
            Assert.Equal(online, main.BackColor)
        End Using
    End Sub

    <Fact()> _
    Public Sub A_reading_during_a_write_is_held_until_that_write_closes()
        Using kv As New KvListener()
            Dim main As b_wedge = Start("", "1", "127.0.0.1", kv.Port, "0", "3", "0", "7")
            ' The listener holds back its OK, so the first write stays under way and the second
            ' reading is held.
            kv.Answer.Reset()
            Scanner.Scan("1")
            Assert.Equal("WRS DM7.H 1 310D", kv.Take())
            Scanner.Scan("2")
            Pump(Function() main.data_count = 1)
            Assert.Equal(1, main.connectflag)
            kv.Answer.Set()
            Assert.Equal("WRS DM7.H 1 320D", kv.Take())
            Pump(Function() main.data_count = 0 AndAlso main.connectflag = 0)
        End Using
    End Sub

    <Fact()> _
    Public Sub Without_an_ini_the_settings_stay_and_a_two_byte_reading_fills_its_words()
        Dim kept() As String = {"1", "127.0.0.1", "0", "0", "3", "9", "1"}
        Using kv As New KvListener()
            kept(2) = kv.Port
            ' With no ini file, Load keeps the status already set. The clone keeps kept apart for
            ' the comparison.
            common.status = CType(kept.Clone(), String())
            Dim main As b_wedge = Start("")
            Assert.Equal(kept, common.status)
            Assert.Equal(vbCr, common.terminator)
            Scanner.Scan("ア")
            ' ア is two bytes in code page 932, so with CR there are three: (3+1)\2 = 2 words, the
            ' last padded to 0D00.
            Assert.Equal("WRS DM1.H 2 8341 0D00", kv.Take())
            Pump(Function() main.connectflag = 0)
        End Using
    End Sub

End Class
