' Builds a fixed 100-entry colour table and provides an exit button that can ask for confirmation.
' Color_BGR fills three parallel arrays, CoRF, CoGF and CoBF, with red, green and blue values
' scaled from 0–255 down to fractions between 0 and 1. Entry i of each array together gives one
' colour, and the table runs from blue through cyan, green and yellow to red. The routine then
' echoes every entry into three list boxes, so list position i−1 matches table index i.
' Button4_Click reads Label8's text to decide whether to ask before it ends the application.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "初期設定　配列の空をつぶす"
    ''' <summary>
    ''' Every component is written as an integer over 255, so each stored value is a fraction from 0
    ''' to 1. For example, 128 / 255 is about 0.502. Anything that reads these arrays must expect
    ''' fractions, not 0–255 bytes. The table is symmetric: for n from 2 to 34, entries n and 100−n
    ''' share the same green value and swap red with blue.
    ''' </summary>
    Private Sub Color_BGR()
        '------------------------------------------------------------------------------------------------
        'Subの名前：チャート
        '機能　　　：Redの値を配列CoRFに入れる
        '         　　Greenの値を配列CoGFに入れる
        '             Blueの値を配列CoBFに入れる
        '呼び出し元：Form1_Load
        '------------------------------------------------------------------------------------------------
        ColorNo = 100
        ' ReDim with an upper bound of ColorNo (100) gives 101 slots, 0 to 100, and throws away
        ' any earlier contents. Slot 0 is never assigned and stays at its default. The usable
        ' table is indices 1 to ColorNo, so the assignments below and the loop at the end must
        ' stay in step with ColorNo.
        ReDim CoRF(ColorNo)
        ReDim CoGF(ColorNo)
        ReDim CoBF(ColorNo)

        ' The first stage runs over entries 1–35. Red stays at 11 and blue at 255 while green
        ' climbs about 7 per entry. Entry 1 has green 0, and entry 14 has green 100/255, about
        ' 0.392.
        CoRF(1) = 11 / 255
        CoGF(1) = 0 / 255
        CoBF(1) = 255 / 255
        CoRF(2) = 11 / 255
        CoGF(2) = 16 / 255
        CoBF(2) = 255 / 255

        CoRF(3) = 11 / 255
        CoGF(3) = 23 / 255
        CoBF(3) = 255 / 255

        CoRF(4) = 11 / 255
        CoGF(4) = 30 / 255
        CoBF(4) = 255 / 255

        CoRF(5) = 11 / 255
        CoGF(5) = 37 / 255
        CoBF(5) = 255 / 255

        CoRF(6) = 11 / 255
        CoGF(6) = 44 / 255
        CoBF(6) = 255 / 255

        CoRF(7) = 11 / 255
        CoGF(7) = 51 / 255
        CoBF(7) = 255 / 255

        CoRF(8) = 11 / 255
        CoGF(8) = 58 / 255
        CoBF(8) = 255 / 255

        CoRF(9) = 11 / 255
        CoGF(9) = 65 / 255
        CoBF(9) = 255 / 255

        CoRF(10) = 11 / 255
        CoGF(10) = 72 / 255
        CoBF(10) = 255 / 255

        CoRF(11) = 11 / 255
        CoGF(11) = 79 / 255
        CoBF(11) = 255 / 255

        CoRF(12) = 11 / 255
        CoGF(12) = 86 / 255
        CoBF(12) = 255 / 255

        CoRF(13) = 11 / 255
        CoGF(13) = 93 / 255
        CoBF(13) = 255 / 255

        CoRF(14) = 11 / 255
        CoGF(14) = 100 / 255
        CoBF(14) = 255 / 255

        CoRF(15) = 11 / 255
        CoGF(15) = 107 / 255
        CoBF(15) = 255 / 255

        CoRF(16) = 11 / 255
        CoGF(16) = 114 / 255
        CoBF(16) = 255 / 255

        CoRF(17) = 11 / 255
        CoGF(17) = 121 / 255
        CoBF(17) = 255 / 255

        CoRF(18) = 11 / 255
        CoGF(18) = 128 / 255
        CoBF(18) = 255 / 255

        CoRF(19) = 11 / 255
        CoGF(19) = 135 / 255
        CoBF(19) = 255 / 255
        CoRF(20) = 11 / 255
        CoGF(20) = 142 / 255
        CoBF(20) = 255 / 255

        CoRF(21) = 11 / 255
        CoGF(21) = 149 / 255
        CoBF(21) = 255 / 255

        CoRF(22) = 11 / 255
        CoGF(22) = 156 / 255
        CoBF(22) = 255 / 255

        CoRF(23) = 11 / 255
        CoGF(23) = 163 / 255
        CoBF(23) = 255 / 255

        CoRF(24) = 11 / 255
        CoGF(24) = 170 / 255
        CoBF(24) = 255 / 255

        CoRF(25) = 11 / 255
        CoGF(25) = 177 / 255
        CoBF(25) = 255 / 255

        CoRF(26) = 11 / 255
        CoGF(26) = 184 / 255
        CoBF(26) = 255 / 255

        CoRF(27) = 11 / 255
        CoGF(27) = 191 / 255
        CoBF(27) = 255 / 255

        ' From entry 28 onward the green step widens from 7 to 8 (191 to 199). The shift keeps the
        ' run ending exactly at 255 at entry 35, which gives cyan-blue there.
        CoRF(28) = 11 / 255
        CoGF(28) = 199 / 255
        CoBF(28) = 255 / 255

        CoRF(29) = 11 / 255
        CoGF(29) = 207 / 255
        CoBF(29) = 255 / 255

        CoRF(30) = 11 / 255
        CoGF(30) = 215 / 255
        CoBF(30) = 255 / 255

        CoRF(31) = 11 / 255
        CoGF(31) = 223 / 255
        CoBF(31) = 255 / 255

        CoRF(32) = 11 / 255
        CoGF(32) = 231 / 255
        CoBF(32) = 255 / 255

        CoRF(33) = 11 / 255
        CoGF(33) = 239 / 255
        CoBF(33) = 255 / 255


        CoRF(34) = 11 / 255
        CoGF(34) = 247 / 255
        CoBF(34) = 255 / 255

        CoRF(35) = 11 / 255
        CoGF(35) = 255 / 255
        CoBF(35) = 255 / 255

        ' The second stage runs over entries 36–64. Green is held at 255 while red rises and blue
        ' falls by the same amounts. Entry 36 (R18, B247) is the mirror of entry 64 (R247, B18).
        CoRF(36) = 18 / 255
        CoGF(36) = 255 / 255
        CoBF(36) = 247 / 255

        CoRF(37) = 25 / 255
        CoGF(37) = 255 / 255
        CoBF(37) = 238 / 255


        CoRF(38) = 32 / 255
        CoGF(38) = 255 / 255
        CoBF(38) = 229 / 255

        CoRF(39) = 40 / 255
        CoGF(39) = 255 / 255
        CoBF(39) = 220 / 255

        CoRF(40) = 48 / 255
        CoGF(40) = 255 / 255
        CoBF(40) = 211 / 255

        CoRF(41) = 56 / 255
        CoGF(41) = 255 / 255
        CoBF(41) = 202 / 255

        CoRF(42) = 64 / 255
        CoGF(42) = 255 / 255
        CoBF(42) = 193 / 255

        CoRF(43) = 72 / 255
        CoGF(43) = 255 / 255
        CoBF(43) = 184 / 255

        CoRF(44) = 80 / 255
        CoGF(44) = 255 / 255
        CoBF(44) = 176 / 255

        CoRF(45) = 88 / 255
        CoGF(45) = 255 / 255
        CoBF(45) = 168 / 255

        CoRF(46) = 96 / 255
        CoGF(46) = 255 / 255
        CoBF(46) = 160 / 255

        CoRF(47) = 104 / 255
        CoGF(47) = 255 / 255
        CoBF(47) = 152 / 255

        CoRF(48) = 112 / 255
        CoGF(48) = 255 / 255
        CoBF(48) = 144 / 255

        CoRF(49) = 120 / 255
        CoGF(49) = 255 / 255
        CoBF(49) = 136 / 255

        ' This is the midpoint of the table. Red and blue both equal 128/255, about 0.502, with
        ' green at full, so this entry is balanced between the blue and red halves.
        CoRF(50) = 128 / 255
        CoGF(50) = 255 / 255
        CoBF(50) = 128 / 255

        CoRF(51) = 136 / 255
        CoGF(51) = 255 / 255
        CoBF(51) = 120 / 255

        CoRF(52) = 144 / 255
        CoGF(52) = 255 / 255
        CoBF(52) = 112 / 255

        CoRF(53) = 152 / 255
        CoGF(53) = 255 / 255
        CoBF(53) = 104 / 255

        CoRF(54) = 160 / 255
        CoGF(54) = 255 / 255
        CoBF(54) = 96 / 255

        CoRF(55) = 168 / 255
        CoGF(55) = 255 / 255
        CoBF(55) = 88 / 255

        CoRF(56) = 176 / 255
        CoGF(56) = 255 / 255
        CoBF(56) = 80 / 255

        CoRF(57) = 184 / 255
        CoGF(57) = 255 / 255
        CoBF(57) = 72 / 255

        CoRF(58) = 193 / 255
        CoGF(58) = 255 / 255
        CoBF(58) = 64 / 255

        CoRF(59) = 202 / 255
        CoGF(59) = 255 / 255
        CoBF(59) = 56 / 255

        CoRF(60) = 211 / 255
        CoGF(60) = 255 / 255
        CoBF(60) = 48 / 255

        CoRF(61) = 220 / 255
        CoGF(61) = 255 / 255
        CoBF(61) = 40 / 255

        CoRF(62) = 229 / 255
        CoGF(62) = 255 / 255
        CoBF(62) = 32 / 255

        CoRF(63) = 238 / 255
        CoGF(63) = 255 / 255
        CoBF(63) = 25 / 255
        CoRF(64) = 247 / 255
        CoGF(64) = 255 / 255
        CoBF(64) = 18 / 255

        ' Entry 65 is where red reaches 255, with blue down at its floor of 11. This is the yellow
        ' point, and from here on only green changes.
        CoRF(65) = 255 / 255
        CoGF(65) = 255 / 255
        CoBF(65) = 11 / 255

        ' The third stage runs over entries 66–100. Red stays at 255 and blue at 11 while green
        ' falls with the same steps used on the way up. Entry 66 has green 247, the same as entry
        ' 34, and entry 98 has green 16, the same as entry 2.
        CoRF(66) = 255 / 255
        CoGF(66) = 247 / 255
        CoBF(66) = 11 / 255

        CoRF(67) = 255 / 255
        CoGF(67) = 239 / 255
        CoBF(67) = 11 / 255

        CoRF(68) = 255 / 255
        CoGF(68) = 231 / 255
        CoBF(68) = 11 / 255

        CoRF(69) = 255 / 255
        CoGF(69) = 223 / 255
        CoBF(69) = 11 / 255

        CoRF(70) = 255 / 255
        CoGF(70) = 215 / 255
        CoBF(70) = 11 / 255

        CoRF(71) = 255 / 255
        CoGF(71) = 207 / 255
        CoBF(71) = 11 / 255

        CoRF(72) = 255 / 255
        CoGF(72) = 199 / 255
        CoBF(72) = 11 / 255

        CoRF(73) = 255 / 255
        CoGF(73) = 191 / 255
        CoBF(73) = 11 / 255

        CoRF(74) = 255 / 255
        CoGF(74) = 184 / 255
        CoBF(74) = 11 / 255

        CoRF(75) = 255 / 255
        CoGF(75) = 177 / 255
        CoBF(75) = 11 / 255

        CoRF(76) = 255 / 255
        CoGF(76) = 170 / 255
        CoBF(76) = 11 / 255

        CoRF(77) = 255 / 255
        CoGF(77) = 163 / 255
        CoBF(77) = 11 / 255

        CoRF(78) = 255 / 255
        CoGF(78) = 156 / 255
        CoBF(78) = 11 / 255


        CoRF(79) = 255 / 255
        CoGF(79) = 149 / 255
        CoBF(79) = 11 / 255

        CoRF(80) = 255 / 255
        CoGF(80) = 142 / 255
        CoBF(80) = 11 / 255

        CoRF(81) = 255 / 255
        CoGF(81) = 135 / 255
        CoBF(81) = 11 / 255

        CoRF(82) = 255 / 255
        CoGF(82) = 128 / 255
        CoBF(82) = 11 / 255


        CoRF(83) = 255 / 255
        CoGF(83) = 121 / 255
        CoBF(83) = 11 / 255

        CoRF(84) = 255 / 255
        CoGF(84) = 114 / 255
        CoBF(84) = 11 / 255

        CoRF(85) = 255 / 255
        CoGF(85) = 107 / 255
        CoBF(85) = 11 / 255

        CoRF(86) = 255 / 255
        CoGF(86) = 100 / 255
        CoBF(86) = 11 / 255

        CoRF(87) = 255 / 255
        CoGF(87) = 93 / 255
        CoBF(87) = 11 / 255

        CoRF(88) = 255 / 255
        CoGF(88) = 86 / 255
        CoBF(88) = 11 / 255

        CoRF(89) = 255 / 255
        CoGF(89) = 79 / 255
        CoBF(89) = 11 / 255

        CoRF(90) = 255 / 255
        CoGF(90) = 72 / 255
        CoBF(90) = 11 / 255

        CoRF(91) = 255 / 255
        CoGF(91) = 65 / 255
        CoBF(91) = 11 / 255

        CoRF(92) = 255 / 255
        CoGF(92) = 58 / 255
        CoBF(92) = 11 / 255

        CoRF(93) = 255 / 255
        CoGF(93) = 51 / 255
        CoBF(93) = 11 / 255

        CoRF(94) = 255 / 255
        CoGF(94) = 44 / 255
        CoBF(94) = 11 / 255

        CoRF(95) = 255 / 255
        CoGF(95) = 37 / 255
        CoBF(95) = 11 / 255
        CoRF(96) = 255 / 255
        CoGF(96) = 30 / 255
        CoBF(96) = 11 / 255

        CoRF(97) = 255 / 255
        CoGF(97) = 23 / 255
        CoBF(97) = 11 / 255

        CoRF(98) = 255 / 255
        CoGF(98) = 16 / 255
        CoBF(98) = 11 / 255

        ' The last two entries continue the 7-step fall past the mirrored range. Green is 9 at
        ' entry 99 and 2 at entry 100, about 0.0078, so the table ends at near pure red rather
        ' than at green 0.
        CoRF(99) = 255 / 255
        CoGF(99) = 9 / 255
        CoBF(99) = 11 / 255

        CoRF(100) = 255 / 255
        CoGF(100) = 2 / 255
        CoBF(100) = 11 / 255


        ' This loop runs from 1, not 0, so the unused slot 0 never appears in the lists. Items are
        ' added, never cleared, so calling Color_BGR a second time would append a duplicate set of
        ' 100 rows to each list box.
        For i = 1 To ColorNo
            ListBox2.Items.Add(CoRF(i))
            ListBox3.Items.Add(CoGF(i))
            ListBox4.Items.Add(CoBF(i))
        Next i
    End Sub
#End Region
#Region "終了"
    ''' <summary>
    ''' End stops the whole process at once. It does not close the form through the normal path.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        '-------------------------------------------------------------------------------------------------
        'Subの名前：フォーム終了
        '機能　　　：ボタンを押せば終了
        '呼び出し元：終了時
        '-------------------------------------------------------------------------------------------------
        If Label8.Text = "未出力" Then
            ' The question is shown only when Label8 holds the exact text 未出力, meaning the lattice
            ' data has not been output. Choosing OK ends the application. Cancel, or closing the
            ' dialog, returns with the form still open.
            If MessageBox.Show("格子データ未出力です。本当に終了しますか？", "確認", _
            MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.OK Then
                End
            End If
        Else
            End
        End If
    End Sub
#End Region


End Class
