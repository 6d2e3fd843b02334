' Rescales a form and every control beneath it between a 240-wide and a 480-wide screen, using the
' primary screen's bounds. Both procedures walk the list from GetAllControls and set each
' descendant's size, position and usually its font. They then treat the root control the same way,
' because that list holds only descendants. Each procedure acts on exactly one screen width and
' does nothing otherwise, so on any other display the layout is left untouched.
Option Strict On
Option Explicit On 

Module change
    Public Sub VGAtoQVGA(ByRef top As System.Windows.Forms.Control)
        Dim Cx, Left As Integer
        Dim Cy, newTop As Integer
        Dim tf As Single
        Dim hf, wf As Integer

        wf = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
        hf = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height

        ' Horizontal values scale by wf/480 and vertical ones by hf/640. On a 240x320 screen, a
        ' control 200 wide at Left 40 and 60 high becomes 100 wide at Left 20 and 30 high. CInt
        ' rounds halves to even, so a width of 5 gives 2.5 and then 2.
        If wf = 240 Then

            Dim ctl As Windows.Forms.Control
            For Each ctl In GetAllControls(top)
                'サイズと位置を縮小
                '幅と高さはVGAだと640x480 QVGAだと320x240だとする
                Cx = CInt(ctl.Width * wf / 480) '幅
                Left = CInt(ctl.Left * wf / 480) '幅
                Cy = CInt(ctl.Height * hf / 640) '高さ
                newTop = CInt(ctl.Top * hf / 640) '高さ

                ctl.Width = Cx
                ctl.Left = Left
                ctl.Height = Cy
                ctl.Top = newTop

                '必要に応じてFontも変更する（メニューバーは変更できない）
                If ctl.GetType.Name = "PictureBox" Or ctl.GetType.Name = "Panel" Or ctl.GetType.Name = "TabPage" Then
                Else
                    tf = ctl.Font.Size * hf / 640
                    ctl.Font = New System.Drawing.Font(ctl.Font.Name, tf, ctl.Font.Style)
                End If
            Next

            'フォーム
            Cx = CInt(top.Width * wf / 480) '幅
            Left = CInt(top.Left * wf / 480) '幅
            Cy = CInt(top.Height * hf / 640) '高さ
            newTop = CInt(top.Top * hf / 640) '高さ
            tf = top.Font.Size * hf / 640
            top.Width = Cx
            top.Left = Left
            top.Height = Cy
            top.Top = newTop
            top.Font = New System.Drawing.Font(top.Font.Name, tf, top.Font.Style)
        End If
    End Sub

    Public Sub QVGAtoVGA(ByRef top As System.Windows.Forms.Control)
        Dim Cx, Left As Integer
        Dim Cy, newTop As Integer
        Dim tf As Single
        Dim hf, wf As Integer

        wf = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
        hf = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height

        ' This reverses VGAtoQVGA. On a 480x640 screen, wf/240 and hf/320 both equal 2, so a
        ' control 100 wide at Top 30 becomes 200 wide at Top 60.
        If wf = 480 Then

            Dim ctl As Windows.Forms.Control
            For Each ctl In GetAllControls(top)
                '幅と高さはVGAだと640x480 QVGAだと320x240だとする
                Cx = CInt(ctl.Width * wf / 240) '幅
                Left = CInt(ctl.Left * wf / 240) '幅
                Cy = CInt(ctl.Height * hf / 320) '高さ
                newTop = CInt(ctl.Top * hf / 320) '高さ

                ctl.Width = Cx
                ctl.Left = Left
                ctl.Height = Cy
                ctl.Top = newTop

                '必要に応じてFontも変更する（メニューバーは変更できない）
                If ctl.GetType.Name = "PictureBox" Or ctl.GetType.Name = "Panel" Or ctl.GetType.Name = "TabPage" Then
                Else
                    tf = ctl.Font.Size * hf / 320
                    ctl.Font = New System.Drawing.Font(ctl.Font.Name, tf, ctl.Font.Style)
                End If
            Next

            'フォーム
            Cx = CInt(top.Width * wf / 240) '幅
            Left = CInt(top.Left * wf / 240) '幅
            Cy = CInt(top.Height * hf / 320) '高さ
            newTop = CInt(top.Top * hf / 320) '高さ
            tf = top.Font.Size * hf / 320
            top.Width = Cx
            top.Left = Left
            top.Height = Cy
            top.Top = newTop
            top.Font = New System.Drawing.Font(top.Font.Name, tf, top.Font.Style)
        End If
    End Sub
    ''' <summary>
    ''' Depth-first, with each parent listed after its children; a control with no children gives
    ''' an empty array.
    ''' </summary>
    Public Function GetAllControls(ByVal top As System.Windows.Forms.Control) As System.Windows.Forms.Control()
        Dim list As New System.Collections.ArrayList()
        Dim c As System.Windows.Forms.Control

        For Each c In top.Controls
            '子コントロールを再帰的に取得
            list.AddRange(GetAllControls(c))
            list.Add(c)
        Next c

        'Control[]にして返す
        Return DirectCast(list.ToArray(GetType(System.Windows.Forms.Control)), System.Windows.Forms.Control())
    End Function
End Module
