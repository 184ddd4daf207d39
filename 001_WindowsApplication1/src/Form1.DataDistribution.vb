' Handlers on Form1 for writing the selected data points and their bounding box as a VRML scene,
' opening VRML files in Form3's browser control, and keeping the slice-range and color-table
' inputs in step with the buttons that depend on them. Point coordinates (Xp, Yp, Zp, idmax), the
' view values (cx, cy, cz, θc, φc) and the color arrays (CoRF, CoGF, CoBF, ColorNo) are form-wide
' state shared with other routines. Button10 and Button11 are switched by two handlers,
' DanmenT_TextChanged and DEMCk_CheckedChanged, so whichever event fires last sets their state.
Imports System.IO 'ファイルの入出力に必要　
Imports System.Math
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the VRML scene to a fixed path, then opens it in Form3. SaveFileDialog1 is never
    ''' shown; its FileName only carries the path to the Navigate call. Input is accepted only if θ
    ''' and LightTrend lie in [0, 360) and φ and LightDip in [-90, 90].
    ''' </summary>
    Private Sub Button22_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button22.Click
        'VRML出力(選択点)
        SitenOK()   '格子点データOK　OKなら計算結果,OFならFalse

        Dim xX As Double
        Dim yY As Double
        'θ
        If Val(θT.Text) < 0 Or 360 <= Val(θT.Text) Or θT.Text = "" Then
            Exit Sub
        End If
        'φ
        If Val(φT.Text) < -90 Or 90 < Val(φT.Text) Or φT.Text = "" Then
            Exit Sub
        End If
        'LightTrend
        If Val(LightTrendT.Text) < 0 Or 360 <= Val(LightTrendT.Text) Or LightTrendT.Text = "" Then
            Exit Sub
        End If
        'LightDip
        If Val(LightDipT.Text) < -90 Or 90 < Val(LightDipT.Text) Or LightDipT.Text = "" Then
            Exit Sub
        End If
        FileNo = 10
        SaveFileDialog1.FileName = "c:\Point.wrl"
        FileOpen(FileNo, SaveFileDialog1.FileName, OpenMode.Output)

        PrintLine(FileNo, "#VRML V2.0 utf8")
        PrintLine(FileNo, "NavigationInfo {")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "Background{")
        PrintLine(FileNo, "skyColor[")
        PrintLine(FileNo, "0 0 0")
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")

        PrintLine(FileNo, "Viewpoint{")
        PrintLine(FileNo, "position", cx, cy, cz)
        ' Turns the camera about the X axis by (90 - φc) degrees, converted to radians. For
        ' example, φc = 30 gives 60° (about 1.047 rad).
        PrintLine(FileNo, "orientation", 1, 0, 0, (90 - φc) * PI / 180)
        PrintLine(FileNo, "}")

        '選択点
        For i = 1 To idmax
            ' Turns each scaled point by -θc about Z, the same angle the bounding box gets through
            ' its Transform rotation, so points and box stay aligned. For example, θc = 90 sends
            ' scaled (1, 0) to (0, -1).
            xX = Xp(i) * Val(XDT.Text) * Cos(-θc * PI / 180) - Yp(i) * Val(YDT.Text) * Sin(-θc * PI / 180)
            yY = Xp(i) * Val(XDT.Text) * Sin(-θc * PI / 180) + Yp(i) * Val(YDT.Text) * Cos(-θc * PI / 180)
            PrintLine(FileNo, "Transform{")
            PrintLine(FileNo, "translation", xX, yY, Zp(i) * Val(ZDT.Text))
            PrintLine(FileNo, "children Shape{")
            PrintLine(FileNo, "appearance Appearance{")
            PrintLine(FileNo, "material Material{")
            ' Print without a line break keeps the keyword and its three components on one line.
            Print(FileNo, "diffuseColor")
            Print(FileNo, 0.8)
            Print(FileNo, 0.8)
            PrintLine(FileNo, 0.8)    '点の色
            PrintLine(FileNo, "}")
            PrintLine(FileNo, "}")
            PrintLine(FileNo, "geometry Sphere{")
            Print(FileNo, "radius")
            ' The radius is one hundredth of the mean scaled extent of the three axes. For
            ' example, scaled extents of 100, 100 and 10 give (100+100+10)/3/100 = 0.7.
            PrintLine(FileNo, ((Val(XmaxT.Text) - Val(XminT.Text)) * Val(XDT.Text) + (Val(YmaxT.Text) - Val(YminT.Text)) * Val(YDT.Text) + (Val(ZmaxT.Text) - Val(ZminT.Text)) * Val(ZDT.Text)) / 3 / 100) '点の大きさ
            PrintLine(FileNo, "}")
            PrintLine(FileNo, "}")
            PrintLine(FileNo, "}")
        Next

        'データ50％エリア
        PrintLine(FileNo, "Transform{")
        PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * PI / 180))
        PrintLine(FileNo, "children Shape{")
        PrintLine(FileNo, "geometry IndexedLineSet{")
        PrintLine(FileNo, "coord Coordinate{")
        PrintLine(FileNo, "point[")
        Print(FileNo, Val(XminT.Text) * Val(XDT.Text))
        Print(FileNo, Val(YminT.Text) * Val(YDT.Text))
        Print(FileNo, Val(ZminT.Text) * Val(ZDT.Text))
        PrintLine(FileNo, ",")    '1:Xmin-Ymin-Zmin
        Print(FileNo, Val(XmaxT.Text) * Val(XDT.Text))
        Print(FileNo, Val(YminT.Text) * Val(YDT.Text))
        Print(FileNo, Val(ZminT.Text) * Val(ZDT.Text))
        PrintLine(FileNo, ",")    '2: Xmax-Ymin-Zmin
        Print(FileNo, Val(XmaxT.Text) * Val(XDT.Text))
        Print(FileNo, Val(YmaxT.Text) * Val(YDT.Text))
        Print(FileNo, Val(ZminT.Text) * Val(ZDT.Text))
        PrintLine(FileNo, ",")    '3: Xmax-Ymax-Zmin
        PrintLine(FileNo, Val(XminT.Text) * Val(XDT.Text), Val(YmaxT.Text) * Val(YDT.Text), Val(ZminT.Text) * Val(ZDT.Text), ",")  '4: Xmin-Ymax-Zmin
        PrintLine(FileNo, Val(XminT.Text) * Val(XDT.Text), Val(YminT.Text) * Val(YDT.Text), Val(ZmaxT.Text) * Val(ZDT.Text), ",")  '5: Xmin-Ymin-Zmax
        PrintLine(FileNo, Val(XmaxT.Text) * Val(XDT.Text), Val(YminT.Text) * Val(YDT.Text), Val(ZmaxT.Text) * Val(ZDT.Text), ",")  '6: Xmax-Ymin-Zmax
        PrintLine(FileNo, Val(XmaxT.Text) * Val(XDT.Text), Val(YmaxT.Text) * Val(YDT.Text), Val(ZmaxT.Text) * Val(ZDT.Text), ",")  '7: Xmax-Ymax-Zmax
        PrintLine(FileNo, Val(XminT.Text) * Val(XDT.Text), Val(YmaxT.Text) * Val(YDT.Text), Val(ZmaxT.Text) * Val(ZDT.Text), ",")  '8: Xmin-Ymax-Zmax
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "coordIndex[")
        ' Vertices 0-3 are the Zmin face and 4-7 the Zmax face. Each face is a closed loop back to
        ' its first vertex, and the four pairs after it are the vertical edges. A -1 ends each
        ' polyline.
        PrintLine(FileNo, "0 , 1 , 2 , 3 , 0 , -1 ,")
        PrintLine(FileNo, "4 , 5 , 6 , 7 , 4 , -1 , ")
        PrintLine(FileNo, "0 , 4 , -1 , ")
        PrintLine(FileNo, "1 , 5 , -1 , ")
        PrintLine(FileNo, "2 , 6 , -1 , ")
        PrintLine(FileNo, "3 , 7 , -1 , ")
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "color Color{")
        PrintLine(FileNo, "color[")
        PrintLine(FileNo, "0.5 0.5 0.5 ,")
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        ' Colors are given per vertex, so colorIndex has 24 entries, one for every coordIndex
        ' entry including the -1 separators. All of them point at the single gray color.
        PrintLine(FileNo, "colorIndex[")
        PrintLine(FileNo, "0,0,0,0,0,0,")
        PrintLine(FileNo, "0,0,0,0,0,0,")
        PrintLine(FileNo, "0,0,0,")
        PrintLine(FileNo, "0,0,0,")
        PrintLine(FileNo, "0,0,0,")
        PrintLine(FileNo, "0,0,0,")
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")

        Dim FileNoAry(0) As Integer '変数をすべて使用しないで自動的にWrite関連の命令後にClose 
        ' FileClose takes a list of file numbers. Passing a one-element array closes only FileNo.
        FileNoAry(0) = FileNo : FileClose(FileNoAry)

        Form3.Visible = True
        Form3.WebBrowser1.Navigate(SaveFileDialog1.FileName)
    End Sub

    Private Sub PointCk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PointCk.CheckedChanged
        ' Checking PointCk clears PointColorCk, but unchecking it leaves PointColorCk unchanged.
        If PointCk.Checked = True Then
            PointColorCk.Checked = False
        End If
    End Sub

    Private Sub EndT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EndT.TextChanged
        ' FaceNT must be above 1 because the interval divides by FaceNT - 1.
        If Val(FaceNT.Text) > 1 Then
            Sta = Val(StartT.Text)
            ' The interval is truncated to 4 decimals. For example, start 0, end 10 and FaceNT 4
            ' give 3.3333. Int rounds toward negative infinity, so a range of -10 over 3 steps
            ' gives -3.3334.
            IntervalT.Text = Int(10000 * ((Val(EndT.Text) - Val(StartT.Text)) / (Val(FaceNT.Text) - 1))) / 10000
            ' EndL shows the end actually reached with the truncated interval (9.9999 in the
            ' example above), which can differ from EndT.
            EndL.Text = Val(StartT.Text) + Val(IntervalT.Text) * (Val(FaceNT.Text) - 1)
            Ed = Val(EndT.Text)
        End If

        ' Button9 and Button14 stay disabled until all four range fields have text.
        If StartT.Text = "" Or EndT.Text = "" Or IntervalT.Text = "" Or FaceNT.Text = "" Then
            Button9.Enabled = False
            Button14.Enabled = False
        Else
            Button9.Enabled = True
            Button14.Enabled = True
        End If
    End Sub

    Private Sub kinboudataCk_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles kinboudataCk.CheckedChanged
        If kinboudataCk.Checked = True Then
            RoT.Enabled = True
            MNPT.Enabled = True
        ElseIf kinboudataCk.Checked = False Then
            RoT.Enabled = False
            MNPT.Enabled = False
        End If
    End Sub

    Private Sub Button23_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button23.Click
        '３次元格子推定
        'ファイルを開く
        OpenFileDialog1.InitialDirectory = ""
        OpenFileDialog1.Filter = "VRMLファイル（*.wrl）|*.wrl"
        OpenFileDialog1.FilterIndex = 1
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            ' Each opened file is added to ListBox1, even if its path is already listed, so it can
            ' be reopened later by double-clicking.
            ListBox1.Items.Add(OpenFileDialog1.FileName)
            Form3.Show()
            Form3.WebBrowser1.Navigate(OpenFileDialog1.FileName)
        End If
    End Sub

    Private Sub ListBox1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.DoubleClick
        '３次元格子推定
        Form3.Show()
        ' ListBox1.Text is the selected path added by Button23_Click.
        Form3.WebBrowser1.Navigate(ListBox1.Text)
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Draws the weighting formula W_p = 1 / (R_p² + α²)^s on the group box, with subscripts and
    ''' exponents in smaller fonts at fixed pixel offsets. Drawing happens only while Form2 is
    ''' hidden.
    ''' </summary>
    Private Sub GroupBox3_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles GroupBox3.Paint
        '３次元格子推定
        If Form2.Visible = False Then
            Dim g As Graphics = GroupBox3.CreateGraphics()
            Dim fnt As New Font("Times New Roman", 9)
            Dim fnt1 As New Font("Times New Roman", 7)
            Dim fnt2 As New Font("Times New Roman", 5)

            ' This line is the fraction bar. The "1" is drawn above it and the denominator below
            ' it.
            e.Graphics.DrawLine(Pens.Black, 45, 32, 110, 32)
            Dim st As String
            st = "W   ="
            e.Graphics.DrawString(st, fnt, Brushes.Black, 10, 25)
            st = "p"
            e.Graphics.DrawString(st, fnt1, Brushes.Black, 22, 28)
            st = "1"
            e.Graphics.DrawString(st, fnt, Brushes.Black, 75, 15)
            st = "(R      + α   )"
            e.Graphics.DrawString(st, fnt, Brushes.Black, 45, 35)
            st = "p"
            e.Graphics.DrawString(st, fnt1, Brushes.Black, 60, 38)
            st = "2"
            e.Graphics.DrawString(st, fnt1, Brushes.Black, 66, 32)
            st = "2"
            e.Graphics.DrawString(st, fnt1, Brushes.Black, 92, 32)
            st = "s"
            e.Graphics.DrawString(st, fnt, Brushes.Black, 105, 28)
            st = "R   ：データと格子点の距離"
            e.Graphics.DrawString(st, fnt1, Brushes.Black, 10, 60)
            st = "p"
            e.Graphics.DrawString(st, fnt2, Brushes.Black, 18, 63)
            st = "p： n 個のデータ(=1,2,3,・・・n)"
            e.Graphics.DrawString(st, fnt1, Brushes.Black, 10, 75)
        End If
    End Sub

    Private Sub DanmenT_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DanmenT.TextChanged
        ' Button10 and Button11 are also set by DEMCk_CheckedChanged.
        If DanmenT.Text = "" Then
            Button10.Enabled = False
            Button11.Enabled = False
        Else
            Button10.Enabled = True
            Button11.Enabled = True
        End If
    End Sub

    Private Sub DtT_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DtT.TextChanged
    End Sub

    Private Sub ColorTableCom_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ColorTableCom.SelectedIndexChanged
        Dim ColorTable$
        Dim rF, gF, bF As Double
        ColorTable = ColorTableCom.SelectedItem
        ' Each preset clears the three component lists before its Color_ routine runs, then shows
        ' ColorNo in Label25.
        If ColorTable = "デフォルトカラー(155色)" Then                                            '155色カラテーブル
            ListBox2.Items.Clear()
            ListBox3.Items.Clear()
            ListBox4.Items.Clear()
            Color_Default()
            Label25.Text = ColorNo
        ElseIf ColorTable = "青→緑→赤カラー(100色)" Then                                             '100色カラテーブル
            ListBox2.Items.Clear()
            ListBox3.Items.Clear()
            ListBox4.Items.Clear()
            Color_BGR()
            Label25.Text = ColorNo
        ElseIf ColorTable = "地形カラー(60色)" Then                                               '60色カラテーブル
            ListBox2.Items.Clear()
            ListBox3.Items.Clear()
            ListBox4.Items.Clear()
            Color_Surf()
            Label25.Text = ColorNo
        ElseIf ColorTable = "ファイルから入力" Then
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.InitialDirectory = ""
            OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*"
            OpenFileDialog1.FilterIndex = 1
            If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                FileOpen(15, OpenFileDialog1.FileName, OpenMode.Input)
                Try
                Input(15, ColorNo)
                Label25.Text = ColorNo
                ListBox2.Items.Clear()
                ListBox3.Items.Clear()
                ListBox4.Items.Clear()
                ' The arrays are 1-based; element 0 is left unused.
                ReDim CoRF(ColorNo)
                ReDim CoGF(ColorNo)
                ReDim CoBF(ColorNo)
                For i = 1 To ColorNo
                    Input(15, rF)
                    Input(15, gF)
                    Input(15, bF)
                    ' Scales each component to the range 0 to 1. For example, 255, 128, 0 becomes
                    ' 1, about 0.502, 0.
                    CoRF(i) = rF / 255              '255で割る、値は0から1
                    CoGF(i) = gF / 255
                    CoBF(i) = bF / 255
                    ListBox2.Items.Add(CoRF(i))
                    ListBox3.Items.Add(CoGF(i))
                    ListBox4.Items.Add(CoBF(i))
                Next
                Finally
                Dim FileNoAry(0) As Integer '変数をすべて使用しないで自動的にWrite関連の命令後にClose 
                ' Finally closes file 15 even if an Input call fails partway. In that case the
                ' arrays and lists keep the colors read so far.
                FileNoAry(0) = 15 : FileClose(FileNoAry)
                End Try
            End If
        End If
        If Form4.Visible = True Then
            ' Hiding and reshowing PictureBox1 makes Form4 redraw with the newly chosen table.
            Form4.PictureBox1.Visible = False : Form4.PictureBox1.Visible = True
        End If
    End Sub

    Private Sub DEMCk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DEMCk.CheckedChanged
        ' The buttons are enabled only when both DEMCk and ZOP are checked. They are disabled only
        ' when both are unchecked and DanmenT is empty. Any other combination leaves them
        ' unchanged.
        If DEMCk.Checked = True And ZOP.Checked = True Then
            Button10.Enabled = True
            Button11.Enabled = True
        ElseIf DEMCk.Checked = False And ZOP.Checked = False And DanmenT.Text = "" Then
            Button10.Enabled = False
            Button11.Enabled = False
        End If
    End Sub
End Class
