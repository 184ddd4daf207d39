' Handles the settings controls of Form1: the range and face-count inputs for the surfaces, the
' viewpoint and light inputs, and the cross-section and contour options. Text-changed handlers
' keep derived values up to date as the fields are edited, so later button clicks can read them.
' These include the end value, the zoom radius and shared fields such as Sta, Ed, Rc and Par.
' Button7 runs the main calculation and Button8 a cross-section, and each enables its own output
' button. In these handlers Button11 is enabled only once both have run. GroupBox11 draws a
' compass and a dip diagram; the mouse position over it fills the view fields or the light fields,
' depending on whether GroupBox10 or GroupBox12 was clicked last.
Option Explicit On

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Hides ComboBox1 whenever WAck becomes checked; unchecking it does not show the ComboBox
    ''' again.
    ''' </summary>
    Private Sub WAck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If WAck.Checked Then ComboBox1.Visible = False
    End Sub

    Private Sub θT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles θT.TextChanged


    End Sub

    Private Sub φT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles φT.TextChanged
    End Sub

    Private Sub RT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RT.TextChanged
        ' Keeps Rc in step with the radius field, including when Bairitu or Button16 rewrite that
        ' field.
        Rc = Val(RT.Text)
    End Sub

    '「計算条件を決定」ボタン----------------------------------
    Private Sub Button6_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        ' Blank fields get defaults: the start value becomes the integer part of Fmin and the face
        ' count becomes 5. Writing these fields runs their TextChanged handlers, which recompute
        ' EndL.
        If StartT.Text = "" Then StartT.Text = "" & Int(Fmin)
        If FaceNT.Text = "" Then FaceNT.Text = "5"
        If Not (Val(FaceNT.Text) - 1 = 0) Then
            ' The interval is chosen so that start + interval*(faces-1) reaches at least
            ' Int(Fmax). For example, start 0, Fmax 100 and 5 faces give Int(100/4)+1 = 26, and
            ' the end value becomes 104. A single face gets interval 0, which avoids dividing by
            ' zero.
            IntervalT.Text = "" & (Int((Val(Int(Fmax)) - Val(StartT.Text)) / (Val(FaceNT.Text) - 1)) + 1)
        ElseIf Val(FaceNT.Text) = 1 Then
            IntervalT.Text = "0"
        End If
    End Sub


    ''' <summary>
    ''' The iso-surface value field is visible only while TouchiVC is checked; Button7_Click_1 then
    ''' requires that field to be filled.
    ''' </summary>
    Private Sub TouchiVC_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TouchiVC.CheckedChanged
        If TouchiVC.Checked Then TouchiVT.Visible = True
        If Not TouchiVC.Checked Then TouchiVT.Visible = False
    End Sub


    Private Sub StartT_TextChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartT.TextChanged
        If Val(FaceNT.Text) = 1 Then IntervalT.Text = "0"
        ' End value of the last face. For example, start 10, interval 5 and 4 faces give 10 + 5*3
        ' = 25. The same lines run in all three range handlers, so Sta and Ed follow whichever
        ' field was edited.
        EndL.Text = "" & (Val(StartT.Text) + Val(IntervalT.Text) * (Val(FaceNT.Text) - 1))
        Sta = Val(StartT.Text)
        Ed = Val(EndL.Text)
    End Sub

    Private Sub FaceNT_TextChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FaceNT.TextChanged
        ' With one face the interval is forced to 0, so the end value equals the start value.
        If Val(FaceNT.Text) = 1 Then IntervalT.Text = "0"
        EndL.Text = "" & (Val(StartT.Text) + Val(IntervalT.Text) * (Val(FaceNT.Text) - 1))
        Sta = Val(StartT.Text)
        Ed = Val(EndL.Text)
    End Sub

    Private Sub IntervalT_TextChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IntervalT.TextChanged
        If Val(FaceNT.Text) = 1 Then IntervalT.Text = "0"
        EndL.Text = "" & (Val(StartT.Text) + Val(IntervalT.Text) * (Val(FaceNT.Text) - 1))
        Sta = Val(StartT.Text)
        Ed = Val(EndL.Text)
    End Sub


    Private Sub ToumeiCK_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToumeiCK.CheckedChanged
        ' Turning transparency off forces 0 percent and locks the field; turning it on starts at
        ' 50 percent.
        If ToumeiCK.Checked = False Then
            ParcentT.Text = "0"
            ParcentT.Enabled = False
        End If
        If ToumeiCK.Checked = True Then
            ParcentT.Text = "50"
            ParcentT.Enabled = True
        End If
        ' Par holds the fraction, for example 50 becomes 0.5. ParcentT's own handler has already
        ' clamped the value written just above.
        Par = Val(ParcentT.Text) / 100
    End Sub

    Private Sub ParcentT_TextChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ParcentT.TextChanged
        ' Clamps the value to 0–100. An empty box gives Val 0, so only the third check catches it
        ' and writes "0". Each rewrite of Text re-enters this handler with an in-range value.
        If Val(ParcentT.Text) < 0 Then ParcentT.Text = "0"
        If Val(ParcentT.Text) > 100 Then ParcentT.Text = "100"
        If ParcentT.Text = "" Then ParcentT.Text = "0"
    End Sub

    Private Sub Button7_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        ' A blank range field or a negative face count blocks the calculation; a face count of 0
        ' passes this check.
        If StartT.Text = "" Or FaceNT.Text = "" Or IntervalT.Text = "" Or Val(FaceNT.Text) < 0 Then
            '計算条件が正しく設定されていない場合------------
            Dim ack As String
            ack = "" & MsgBox("開始値，面の数，間隔を正しく入力してください。", MsgBoxStyle.OkOnly)
        ElseIf TouchiVC.Checked = True And TouchiVT.Text = "" Then
            '等値面を作成する際の値が未入力の場合-------------
            Dim ack As String
            ack = "" & MsgBox("作成する等値面の値を入力してください。", MsgBoxStyle.OkOnly)
        Else
            '計算中にプログレスバーを表示----------------------
            Me.Cursor = Cursors.WaitCursor
            ' Form2 and its progress bars stay visible while the three routines run, and are
            ' hidden once they return.
            Form2.Visible = True
            Form2.ProgressBar1.Visible = True
            Form2.ProgressBar2.Visible = True

            ' The coordinate, surface and color-map routines run in this order on the UI thread,
            ' with the wait cursor showing.
            Point_Calc()    '座標計算などのルーチン---------------------
            Calc_1()        '面作成のルーチン
            Color_Calc()    '色マップ作成のルーチン---------------------

            Form2.ProgressBar1.Visible = False
            Form2.ProgressBar2.Visible = False

            Form2.Visible = False '計算が終わったらプログレスバーを消す

            Button9.Enabled = True 'vrml出力できるように
            Button14.Enabled = True 'Grid出力できるように

            ' Button11 needs both this main output (Button9) and a cross-section output (Button10,
            ' enabled in Button8_Click_1). The same check there lets the two runs happen in either
            ' order.
            If Button9.Enabled = True And Button10.Enabled = True Then Button11.Enabled = True

            Me.Cursor = Cursors.Default
        End If
    End Sub


    '計算条件を決定ボタンここまで--------------------------------------------------------
    Private Sub XOP_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XOP.CheckedChanged
        ' Shows the selected axis's data range; Button8_Click_1 accepts a cut position only within
        ' minL..maxL.
        minL.Text = "" & Xmin
        maxL.Text = "" & Xmax

    End Sub

    Private Sub YOP_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles YOP.CheckedChanged
        minL.Text = "" & Ymin
        maxL.Text = "" & Ymax

    End Sub

    Private Sub ZOP_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZOP.CheckedChanged
        minL.Text = "" & Zmin
        maxL.Text = "" & Zmax

    End Sub

    Private Sub ConCk_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConCk.CheckedChanged
        ' Only the checking transition acts, so setting ConCk.Checked = False below re-enters this
        ' handler and exits at once.
        If ConCk.Checked = False Then Exit Sub

        If ConCk.Checked = True Then
            ' Contour mode and plain cross-section mode exclude each other. Contours also need the
            ' range fields; without them the box unchecks itself and Button8 stays disabled.
            DanmenCk.Checked = False
            If StartT.Text = "" Or FaceNT.Text = "" Or IntervalT.Text = "" Then
                Button8.Enabled = False
                ConCk.Checked = False
            Else
                Button8.Enabled = True
            End If
        End If
    End Sub

    Private Sub DanmenCk_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DanmenCk.CheckedChanged
        If DanmenCk.Checked = True Then
            ' Checking DanmenCk clears ConCk and enables Button8 without requiring the range
            ' fields.
            ConCk.Checked = False
            Button8.Enabled = True
        End If

    End Sub
    Private Sub GridLineCk_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GridLineCk.CheckedChanged
        If GridLineCk.Checked = True Then
            ' GridLineCk and GridS3Ck act as a pair of exclusive options. When one clears the
            ' other, the re-entered handler does nothing because that box is now unchecked.
            GridS3Ck.Checked = False
        End If
    End Sub


    Private Sub GridS3Ck_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GridS3Ck.CheckedChanged
        If GridS3Ck.Checked = True Then
            GridLineCk.Checked = False
        End If
    End Sub
    ''' <summary>
    ''' Converts the view and light fields into shared values: the rotated, scaled data center (ax,
    ''' ay, az), the camera position (cx, cy, cz) and, unless the head light is on, the light
    ''' direction (bx, by, bz).
    ''' </summary>
    Private Sub SitenOK()
        Dim ax2 As Double
        Dim ay2 As Double
        Dim ack2 As String

        ' An empty field shows a message and stops the method.
        If θT.Text = "" Or φT.Text = "" Or RT.Text = "" Then
            Dim ack As String
            ack = "" & MsgBox("視点設定を正しく行ってください。", MsgBoxStyle.OkOnly)
            Exit Sub
            '画面上ではそのまま回転(180-θ,φ), (視線方向，視線伏角をそのまま)6/25-------------
        End If

        ' Both θ and φ are checked before anything changes.
        If Not (-90 <= Val(φT.Text) And Val(φT.Text) <= 90) Then
            ack2 = "" & MsgBox("視点伏角は-90以上90以下の数値を入力してください。", MsgBoxStyle.OkOnly)
            Exit Sub
        End If

        If 0 <= Val(θT.Text) And Val(θT.Text) < 360 Then
            θc = 180 - Val(θT.Text) 'プログラム上θは反時計回りを前提に設定されているため--
            ax2 = (Xmax + Xmin) * Val(XDT.Text) / 2
            ay2 = (Ymax + Ymin) * Val(YDT.Text) / 2
            az = (Zmax + Zmin) * Val(ZDT.Text) / 2
            ' Rotates the scaled center (ax2, ay2) about the Z axis by -θc degrees; az needs no
            ' rotation. With θc 0 the center is unchanged.
            ax = ax2 * Math.Cos(-θc * Math.PI / 180) - ay2 * Math.Sin(-θc * Math.PI / 180)
            ay = ax2 * Math.Sin(-θc * Math.PI / 180) + ay2 * Math.Cos(-θc * Math.PI / 180)
        Else
            ack2 = "" & MsgBox("視点方向は0以上360未満の数値を入力してください。", MsgBoxStyle.OkOnly)
            Exit Sub
        End If

        If -90 <= Val(φT.Text) And Val(φT.Text) <= 90 Then
            φc = Val(φT.Text)
        Else
            ack2 = "" & MsgBox("視点伏角は-90以上90以下の数値を入力してください。", MsgBoxStyle.OkOnly)
            Exit Sub
        End If

        '例.1 視点方向θ=0; X増加                -90とする例
        '例.2 視線ベクトル a0=(1.5,0,2.0)⇔ca0(2.5, 1, 2)=(2.5, 1.5, 4.0) と考える a0,cd0, ca0は3次元

        Rc = Val(RT.Text)
        cx = ax
        ' The camera sits at distance Rc from the center, in the Y-Z plane through ax. cy drops by
        ' Rc*cos|φ|, and cz moves by the remaining sqrt(Rc² - (Rc cos|φ|)²) = Rc*sin|φ|, upward
        ' for φ ≥ 0 and downward for φ < 0. For example, Rc 10 and φ 30 give cy = ay - 8.66 and cz
        ' = az + 5.
        cy = ay - Rc * Math.Cos(Math.Abs(φc * Math.PI / 180))
        If φc < 0 Then
            cz = az - (Rc ^ 2 - (cy - ay) ^ 2) ^ 0.5
        ElseIf φc >= 0 Then
            cz = az + (Rc ^ 2 - (cy - ay) ^ 2) ^ 0.5
        End If

        ' With the head light on, bx, by and bz keep whatever values they already had.
        If Not hedlightCk.Checked Then
            ' The light trend is shifted by the same 180 - θ as the view. For example, trend 180
            ' with θ 195 gives 165, and trend 0 with θ 270 gives -90, which wraps to 270. Values
            ' of 360 or more are left as they are, because sine and cosine repeat every 360
            ' degrees.
            LightT = Val(LightTrendT.Text) + (180 - Val(θT.Text))
            If LightT < 0 Then LightT = LightT + 360

            ' (bx, by, bz) is a unit vector: its horizontal part cos|dip| is split by the trend,
            ' and its vertical part is -sin(dip). For example, LightT 180 with dip 45 gives (0,
            ' 0.707, -0.707).
            bx = (Math.Sin(-LightT * Math.PI / 180) * Math.Cos(Math.Abs(Val(LightDipT.Text)) * Math.PI / 180))
            by = (-Math.Cos(-LightT * Math.PI / 180) * Math.Cos(Math.Abs(Val(LightDipT.Text)) * Math.PI / 180))
            If Val(LightDipT.Text) < 0 Then
                bz = -Math.Sin(Val(LightDipT.Text) * Math.PI / 180)
            ElseIf Val(LightDipT.Text) >= 0 Then '0とかにしたときに-方向に反射しないように-----
                bz = -Math.Sin(Val(LightDipT.Text) * Math.PI / 180)
            End If
        End If

    End Sub

    Private Sub PointCk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PointCk.CheckedChanged



    End Sub

    '「断面出力」ボタン-------------------------------------------------
    Private Sub Button8_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        ' Refreshes the shared range values before the axis routines run.
        Inta = Val(IntervalT.Text)
        Sta = Val(StartT.Text)
        Ed = Val(EndL.Text)
        If DanmenT.Text = "" Then
            Dim ack As String
            ack = "" & MsgBox("断面を切る位置を入力してください。", MsgBoxStyle.OkOnly)
        ElseIf Val(minL.Text) <= Val(DanmenT.Text) And Val(DanmenT.Text) <= Val(maxL.Text) Then
            Me.Cursor = Cursors.WaitCursor
            Form2.Visible = True
            Form2.ProgressBar1.Visible = True

            ' CountL counts cross-section requests; it is incremented before the calculation
            ' starts.
            CountL.Text = "" & (Val(CountL.Text) + 1)
            Dim MeshCount As Long = CLng(Val(CountL.Text))

            ' The checked axis option picks the section routine, followed by that axis's contour
            ' routine when ConCk is on.
            If XOP.Checked Then
                XOP_Calc()
                If ConCk.Checked Then Calc_ContourX()
            ElseIf YOP.Checked Then
                YOP_Calc()
                If ConCk.Checked Then Calc_ContourY()
            ElseIf ZOP.Checked Then
                ZOP_Calc()
                If ConCk.Checked Then Calc_ContourZ()
            End If

            ' Button10's caption shows which output the section will produce: grid when DanmenCk
            ' is checked, VRML otherwise.
            If Not DanmenCk.Checked Then
                Button10.Text = "断面図（VRML）出力"
            ElseIf DanmenCk.Checked Then
                Button10.Text = "断面図（格子）出力"
            End If
            Form2.ProgressBar1.Visible = False
            Form2.Visible = False
            Button10.Enabled = True
            If Button9.Enabled = True And Button10.Enabled = True Then Button11.Enabled = True
            Me.Cursor = Cursors.Default
        Else
            Dim ack As String
            ack = "" & MsgBox("範囲外です", MsgBoxStyle.OkOnly)
        End If
    End Sub
    '断面出力がここまで---------------------------------------------------
    '「vrml出力」ボタンの動作は同じ

    Private Sub Button16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button16.Click
        ' Resets the view to defaults. Each scale change runs Bairitu, and RT is then set again
        ' here from the resulting RL.
        XDT.Text = "1"
        YDT.Text = "1"
        ZDT.Text = "1"
        θT.Text = "195"
        φT.Text = "55"
        RT.Text = "" & Int(2.5 * Val(RL.Text)) 'θ,φ の初期値は本パッケージ作成者オリジナルのデフォルト系を踏襲--
    End Sub
    Private Sub Bairitu()
        ' RL is half the diagonal of the scaled data box, and RT starts at 2.5 times RL,
        ' truncated. For example, extents 6, 8 and 0 at scale 1 give RL 5 and RT Int(12.5) = 12.
        ' Every scale edit overwrites any radius typed by hand.
        RL.Text = "" & ((((Xmax - Xmin) * Val(XDT.Text) / 2) ^ 2 + ((Ymax - Ymin) * Val(YDT.Text) / 2) ^ 2 + ((Zmax - Zmin) * Val(ZDT.Text) / 2) ^ 2) ^ 0.5)
        RT.Text = "" & Int(2.5 * Val(RL.Text))
    End Sub


    Private Sub XDT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XDT.TextChanged
        ' Any axis scale edit recomputes RL and RT.
        Call Bairitu()
    End Sub

    Private Sub YDT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles YDT.TextChanged
        Call Bairitu()
    End Sub

    Private Sub ZDT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZDT.TextChanged
        Call Bairitu()
    End Sub

    Private Sub GroupBox11_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GroupBox11.MouseDown
        ' The caption set by GroupBox10 or GroupBox12 decides whether a click fills the view
        ' fields or the light fields, so these strings must match those handlers exactly. The
        ' upper area (Y ≤ 180) holds the direction compass and the lower area the dip diagram.
        If GroupBox11.Text = "視点方向と視点伏角" Then
            If e.Y <= 180 Then
                θT.Text = "" & Val(Label13.Text)
            ElseIf 180 < e.Y Then
                φT.Text = "" & Val(Label14.Text)
            End If
        ElseIf GroupBox11.Text = "光源方向と光源伏角" Then
            If e.Y <= 180 Then
                LightTrendT.Text = "" & Val(Label13.Text)
            ElseIf 180 < e.Y Then
                LightDipT.Text = "" & Val(Label14.Text)
            End If
        End If
    End Sub

    Private Sub GroupBox11_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GroupBox11.MouseMove
        If e.Y <= 180 Then
            Label13.Visible = True
            Label14.Visible = False
            If 85 <= e.X Then
                ' Compass angle, measured clockwise from north around the center (85, 85):
                ' acos(-(Y-85)/distance), where the two 35s cancel. For example, (120, 85) gives
                ' acos(0) = 90 (east), and (85, 50) gives 0.
                Label13.Text = "" & Int(Math.Acos((-35 * (e.Y - 85)) / (35 * ((e.X - 85) ^ 2 + (e.Y - 85) ^ 2) ^ 0.5)) * 180 / Math.PI)
            ElseIf 85 > e.X Then
                ' Left of the center the angle is mirrored; for example, (50, 85) gives 360 - 90 =
                ' 270 (west).
                Label13.Text = "" & Int(360 - (Math.Acos((-35 * (e.Y - 85)) / (35 * ((e.X - 85) ^ 2 + (e.Y - 85) ^ 2) ^ 0.5)) * 180 / Math.PI))
            End If
        ElseIf 180 < e.Y Then
            Label13.Visible = False
            Label14.Visible = True
            ' Dip angle around (130, 275): acos(-(Y-275)/distance) - 90, where the two 75s cancel.
            ' For example, (55, 275) gives 0, (130, 200) gives -90 and (77, 222) gives -45,
            ' matching the labels drawn in Paint.
            Label14.Text = "" & Int(Math.Acos((-75 * (e.Y - 275)) / (75 * ((e.X - 130) ^ 2 + (e.Y - 275) ^ 2) ^ 0.5)) * 180 / Math.PI - 90)
        End If
    End Sub

    Private Sub GroupBox11_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles GroupBox11.Paint
        Dim myfont As New System.Drawing.Font("Times New Roman", 9.0F)

        ' Compass circle of radius 35 centered at (85, 85), the same center that MouseMove uses.
        e.Graphics.DrawEllipse(Pens.Black, 50, 50, 70, 70)
        e.Graphics.DrawLine(Pens.Black, 85, 40, 85, 130)
        e.Graphics.DrawLine(Pens.Black, 40, 85, 130, 85)
        Dim s As System.String = "0 (北)"
        e.Graphics.DrawString(s, myfont, Brushes.Black, 80, 20)
        s = "90"
        e.Graphics.DrawString(s, myfont, Brushes.Black, 132, 78)
        s = "(東)"
        e.Graphics.DrawString(s, myfont, Brushes.Black, 137, 90)
        s = "180 (南)"
        e.Graphics.DrawString(s, myfont, Brushes.Black, 75, 135)
        s = "270"
        e.Graphics.DrawString(s, myfont, Brushes.Black, 12, 78)
        s = "(西)"
        e.Graphics.DrawString(s, myfont, Brushes.Black, 17, 90)


        ' Dip diagram: a vertical axis runs from -90 at the top (Y 200) to 90 at the bottom (Y
        ' 350) through (130, 275). The 0 line and the ±45 lines are drawn from that point.
        e.Graphics.DrawLine(Pens.Black, 130, 200, 125, 210)
        e.Graphics.DrawLine(Pens.Black, 130, 200, 135, 210)
        s = "－90"
        e.Graphics.DrawString(s, myfont, Brushes.Black, 110, 180)

        e.Graphics.DrawLine(Pens.Black, 130, 200, 130, 350)
        s = "90"
        e.Graphics.DrawString(s, myfont, Brushes.Black, 120, 355)
        e.Graphics.DrawLine(Pens.Black, 130, 350, 125, 340)
        e.Graphics.DrawLine(Pens.Black, 130, 350, 135, 340)

        e.Graphics.DrawLine(Pens.Black, 55, 275, 130, 275)
        s = "0"
        e.Graphics.DrawString(s, myfont, Brushes.Black, 38, 267)
        e.Graphics.DrawLine(Pens.Black, 55, 275, 65, 270)
        e.Graphics.DrawLine(Pens.Black, 55, 275, 65, 280)

        e.Graphics.DrawLine(Pens.Black, 77, 222, 87, 225)
        s = "－45"
        e.Graphics.DrawString(s, myfont, Brushes.Black, 46, 206)
        e.Graphics.DrawLine(Pens.Black, 130, 275, 77, 222)
        e.Graphics.DrawLine(Pens.Black, 77, 222, 80, 232)

        e.Graphics.DrawLine(Pens.Black, 77, 328, 87, 325)
        s = "45"
        e.Graphics.DrawString(s, myfont, Brushes.Black, 58, 330)
        e.Graphics.DrawLine(Pens.Black, 130, 275, 77, 328)
        e.Graphics.DrawLine(Pens.Black, 77, 328, 80, 318)

        ' The font is created on every paint, so it is disposed here.
        myfont.Dispose()
    End Sub


    Private Sub TabPage4_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Hides both angle readouts.
        Label13.Visible = False
        Label14.Visible = False
    End Sub

    Private Sub hedlightCk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hedlightCk.CheckedChanged
        ' The head light ignores the trend and dip fields, so they stay disabled while it is on.
        If hedlightCk.Checked Then
            LightTrendT.Enabled = False
            LightDipT.Enabled = False
        ElseIf Not hedlightCk.Checked Then
            LightTrendT.Enabled = True
            LightDipT.Enabled = True
        End If
    End Sub

    Private Sub Button17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button17.Click
        ' Unchecking the head light re-enables the fields through its handler before the defaults
        ' 180 and 45 are written.
        hedlightCk.Checked = False
        LightTrendT.Text = "180"
        LightDipT.Text = "45"
    End Sub

    Private Sub GroupBox10_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GroupBox10.MouseClick
        ' Switches GroupBox11 to view picking; its caption is the mode flag that
        ' GroupBox11_MouseDown reads.
        GroupBox11.Text = "視点方向と視点伏角"
        Label15.Text = "視点方向"
        Label16.Text = "視点伏角"
    End Sub

    Private Sub GroupBox12_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GroupBox12.MouseClick
        ' Switches GroupBox11 to light picking, using the other caption that GroupBox11_MouseDown
        ' checks.
        GroupBox11.Text = "光源方向と光源伏角"
        Label15.Text = "光源方向"
        Label16.Text = "光源伏角"
    End Sub

End Class
