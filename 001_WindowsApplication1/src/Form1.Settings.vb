' Settings panel of Form1: a reset button returns the controls to their no-data state, and text
' and check handlers keep the contour start, interval, face count and end consistent and paired
' checkboxes exclusive. The handlers also write shared fields such as Sta, Ed, Par and Rc. SitenOK
' turns the view and light boxes into a camera point (cx, cy, cz) and a light vector (bx, by, bz).
' Danmen reads Inta, Sta and Ed from the boxes before it dispatches a section calculation, and
' DEMDanmen_Calc depends on that order for Sta, Ed and ColorNo. With Option Strict Off, numbers
' can be assigned straight to Text properties.
Option Strict Off
Imports System.Math

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the panel to its no-data state. Assignments here can fire the other handlers, so
    ''' some shared fields also change: the transparency reset sets Par, and RT = 0 sets Rc to 0.
    ''' </summary>
    Private Sub Button15_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button15.Click
        DEMCk.Enabled = False
        DEMOPCk.Checked = False
        Grid3DOPCk.Checked = True
        DEMOPCk.Enabled = False

        Label8.Text = "未入力"
        DataL.Text = "NoData"
        FileNameL.Text = "測定データファイルは開かれていません"
        DEMFileNameL.Text = "格子データ（DEM）ファイルは開かれていません"
        XminL.Text = "Xmin"
        YminL.Text = "Ymin"
        ZminL.Text = "Zmin"
        XmaxL.Text = "Xmax"
        YmaxL.Text = "Ymax"
        ZmaxL.Text = "Zmax"
        FminL.Text = "Fmin"
        FmaxL.Text = "Fmax"
        Xmin2L.Text = "NoData"
        Ymin2L.Text = "NoData"
        Zmin2L.Text = "NoData"
        Xmax2L.Text = "NoData"
        Ymax2L.Text = "NoData"
        Zmax2L.Text = "NoData"
        Nx2L.Text = "NoData"
        Ny2L.Text = "NoData"
        Nz2L.Text = "NoData"
        Dx2L.Text = "NoData"
        Dy2L.Text = "NoData"
        Dz2L.Text = "NoData"
        XminT.Text = ""
        YminT.Text = ""
        ZminT.Text = ""
        XmaxT.Text = ""
        YmaxT.Text = ""
        ZmaxT.Text = ""
        NxT.Text = ""
        NyT.Text = ""
        NzT.Text = ""
        αT.Text = 0
        sT.Text = 4

        XminT.Enabled = False
        YminT.Enabled = False
        ZminT.Enabled = False
        XmaxT.Enabled = False
        YmaxT.Enabled = False
        ZmaxT.Enabled = False

        NxT.Enabled = False
        NyT.Enabled = False
        NzT.Enabled = False

        αT.Enabled = False
        sT.Enabled = False

        ' Checking WAck fires its handler, which hides ComboBox1; the explicit hide below covers
        ' the case where WAck was already checked.
        WAck.Checked = True
        WNck.Checked = False
        ComboBox1.Text = "関数の選択"
        ComboBox1.Visible = False

        CheckBox1.Checked = False
        Button3.Text = "推定実行"
        Button3.Enabled = False
        Fmin2L.Text = "Fmin"
        Fmax2L.Text = "Fmax"

        TouchiVC.Checked = False
        TouchiVT.Text = ""
        TouchiVT.Visible = False
        StartT.Text = ""
        IntervalT.Text = ""
        FaceNT.Text = ""
        EndL.Text = "End"

        XGridCk.Checked = False
        YGridCk.Checked = False
        ZGridCk.Checked = False

        ToumeiCK.Checked = False
        ParcentT.Text = 0
        ParcentT.Enabled = False

        DtT.Text = 3
        EDtT.Text = 0.5

        ' If this changes XOP, its handler copies Xmin and Xmax into minL and maxL, and the
        ' placeholder text set just after overwrites them.
        XOP.Checked = True
        YOP.Checked = False
        ZOP.Checked = False
        minL.Text = "min"
        maxL.Text = "max"
        DanmenT.Text = ""
        ConCk.Checked = False
        DanmenCk.Checked = False
        XDT.Text = 1
        YDT.Text = 1
        ZDT.Text = 1

        PointColorCk.Checked = False
        GridLineCk.Checked = False
        GridS3Ck.Checked = False

        BackCk.Checked = False
        Button5.Enabled = False
        Button9.Enabled = False
        Button10.Enabled = False
        Button11.Enabled = False
        Button12.Enabled = False
        Button13.Enabled = False
        Button14.Enabled = False
        Form3.Visible = False
        Form4.Visible = False

        RL.Text = 0
        θT.Text = 195
        φT.Text = 55
        RT.Text = 0

        hedlightCk.Checked = False
        LightTrendT.Text = 180
        LightDipT.Text = 45
        GroupBox11.Text = "視点方向と視点伏角"
        Label15.Text = "視点方向"
        Label16.Text = "視点伏角"
        Label13.Enabled = False
        Label14.Enabled = False
        Label13.Text = 0
        Label14.Text = 0
        XOP.Enabled = False
        YOP.Enabled = False
        ZOP.Enabled = False
        ConCk.Enabled = False
        DanmenCk.Enabled = False
        ListBox1.Items.Clear()

        Button12.Text = "測定点出力"

        NxxT.Enabled = True
        NyyT.Enabled = True
        NzzT.Enabled = True
        DxxL.Enabled = True
        DyyL.Enabled = True
        DzzL.Enabled = True
    End Sub


    ''' <summary>
    ''' Only the checked transition does anything; the combo box is hidden again only when WAck
    ''' becomes checked.
    ''' </summary>
    Private Sub WNck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WNck.CheckedChanged
        If WNck.Checked = True Then
            ComboBox1.Visible = True
        End If
    End Sub


    Private Sub WAck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WAck.CheckedChanged
        If WAck.Checked = True Then
            ComboBox1.Visible = False
        End If
    End Sub


    Private Sub RT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RT.TextChanged
        ' Val gives 0 for empty or non-numeric text, so clearing the box sets Rc to 0.
        Rc = Val(RT.Text)
    End Sub


    ''' <summary>
    ''' Fills in defaults: Start = Int(Fmin), 5 faces, and an integer interval rounded up so the end
    ''' reaches at least Int(Fmax). For example, Fmin 2.7, Fmax 47.3 and 5 faces give
    ''' Int((47-2)/4)+1 = 12, so End = 2+12*4 = 50. The assignments fire the TextChanged handlers
    ''' below, but the values written here last are the ones that remain.
    ''' </summary>
    Private Sub Button6_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        If StartT.Text = "" = True Then
            StartT.Text = Int(Fmin)
        End If

        If FaceNT.Text = "" = True Then
            FaceNT.Text = 5
        End If

        If Val(FaceNT.Text) - 1 <> 0 Then
            IntervalT.Text = Int((Val(Int(Fmax)) - (Val(StartT.Text))) / (Val(FaceNT.Text) - 1)) + 1
            EndT.Text = Val(StartT.Text) + Val(IntervalT.Text) * (Val(FaceNT.Text) - 1)
        ElseIf Val(FaceNT.Text) = 1 Then
            IntervalT.Text = 0
            EndT.Text = Val(StartT.Text) + Val(IntervalT.Text) * (Val(FaceNT.Text) - 1)
        End If
    End Sub


    Private Sub TouchiVC_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TouchiVC.CheckedChanged
        If TouchiVC.Checked Then TouchiVT.Visible = True
        If TouchiVC.Checked = False Then TouchiVT.Visible = False
    End Sub


    ''' <summary>
    ''' With start, end and face count fixed, the interval is recomputed and truncated to 4
    ''' decimals. For example, start 0, end 10 and 4 faces give Int(33333.3)/10000 = 3.3333, so EndL
    ''' = 9.9999. Writing IntervalT re-enters IntervalT_TextChanged, which derives EndL the same
    ''' way.
    ''' </summary>
    Private Sub StartT_TextChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartT.TextChanged
        If Val(FaceNT.Text) > 1 Then
            Sta = Val(StartT.Text)
            IntervalT.Text = Int(((Val(EndT.Text) - (Val(StartT.Text))) / (Val(FaceNT.Text) - 1)) * 10000) / 10000
            EndL.Text = Val(StartT.Text) + Val(IntervalT.Text) * (Val(FaceNT.Text) - 1)
            Ed = Val(EndL.Text)
        End If

        ' Buttons 9 and 14 stay enabled only while all four contour boxes contain text.
        If StartT.Text = "" Or EndT.Text = "" Or IntervalT.Text = "" Or FaceNT.Text = "" Then
            Button9.Enabled = False
            Button14.Enabled = False
        Else
            Button9.Enabled = True
            Button14.Enabled = True
        End If
    End Sub


    ''' <summary>
    ''' Same derivation as for the start box, run when the number of faces changes.
    ''' </summary>
    Private Sub FaceNT_TextChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FaceNT.TextChanged
        If Val(FaceNT.Text) > 1 Then
            Sta = Val(StartT.Text)
            IntervalT.Text = Int(((Val(EndT.Text) - Val(StartT.Text)) / (Val(FaceNT.Text) - 1)) * 10000) / 10000
            EndL.Text = Val(StartT.Text) + Val(IntervalT.Text) * (Val(FaceNT.Text) - 1)
            Ed = Val(EndL.Text)
        End If

        If StartT.Text = "" Or EndT.Text = "" Or IntervalT.Text = "" Or FaceNT.Text = "" Then
            Button9.Enabled = False
            Button14.Enabled = False
        Else
            Button9.Enabled = True
            Button14.Enabled = True
        End If
    End Sub


    ''' <summary>
    ''' An edited interval keeps the start and face count and moves the end: start 0, interval 2.5
    ''' and 5 faces give EndL = 10.
    ''' </summary>
    Private Sub IntervalT_TextChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IntervalT.TextChanged
        If Val(FaceNT.Text) > 1 Then
            Sta = Val(StartT.Text)
            EndL.Text = Val(StartT.Text) + Val(IntervalT.Text) * (Val(FaceNT.Text) - 1)
            Ed = Val(EndL.Text)
        End If

        If StartT.Text = "" Or EndT.Text = "" Or IntervalT.Text = "" Or FaceNT.Text = "" Then
            Button9.Enabled = False
            Button14.Enabled = False
        Else
            Button9.Enabled = True
            Button14.Enabled = True
        End If
    End Sub


    ''' <summary>
    ''' Par holds opacity as a fraction, so 50 becomes 0.5. Writing ParcentT already runs its
    ''' handler, which sets Par too.
    ''' </summary>
    Private Sub ToumeiCK_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToumeiCK.CheckedChanged
        If ToumeiCK.Checked = False Then
            ParcentT.Text = 0
            ParcentT.Enabled = False
        End If

        If ToumeiCK.Checked = True Then
            ParcentT.Text = 50
            ParcentT.Enabled = True
        End If

        Par = Val(ParcentT.Text) / 100
    End Sub


    ''' <summary>
    ''' Clamps the percentage to 0..100. Each correction writes Text and re-enters this handler with
    ''' the corrected value, so 150 ends as "100" and Par = 1. Empty text passes both clamps as Val
    ''' 0 and is then set to "0".
    ''' </summary>
    Private Sub ParcentT_TextChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ParcentT.TextChanged
        If Val(ParcentT.Text) < 0 Then
            ParcentT.Text = 0
        End If

        If Val(ParcentT.Text) > 100 Then
            ParcentT.Text = 100
        End If

        If ParcentT.Text = "" Then
            ParcentT.Text = 0
        End If

        Par = Val(ParcentT.Text) / 100
    End Sub


    ''' <summary>
    ''' minL and maxL are the bounds Danmen checks the cut position against, so each axis option
    ''' loads its own data range here.
    ''' </summary>
    Private Sub XOP_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XOP.CheckedChanged
        minL.Text = Xmin
        maxL.Text = Xmax
    End Sub


    Private Sub YOP_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles YOP.CheckedChanged
        minL.Text = Ymin
        maxL.Text = Ymax
    End Sub


    Private Sub ZOP_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZOP.CheckedChanged
        minL.Text = Zmin
        maxL.Text = Zmax
    End Sub


    ''' <summary>
    ''' Contours and grid sections exclude each other. Contours are refused unless start, face count
    ''' and interval are filled, and unchecking re-enters this handler, which then exits at once.
    ''' </summary>
    Private Sub ConCk_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConCk.CheckedChanged
        If ConCk.Checked = False Then Exit Sub

        If ConCk.Checked = True Then
            DanmenCk.Checked = False

            If StartT.Text = "" Or FaceNT.Text = "" Or IntervalT.Text = "" = True Then
                ConCk.Checked = False
                Exit Sub
            Else
            End If
        End If
    End Sub


    ''' <summary>
    ''' Grid sections turn contours off, and button 10's caption switches between VRML section
    ''' output and grid section output.
    ''' </summary>
    Private Sub DanmenCk_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DanmenCk.CheckedChanged
        If DanmenCk.Checked = True Then ConCk.Checked = False
        If DanmenCk.Checked = False Then
            Button10.Text = "断面図（VRML）出力"
        ElseIf DanmenCk.Checked = True Then
            Button10.Text = "断面図（格子）出力"
        End If
    End Sub


    ''' <summary>
    ''' Unchecking the other box fires its handler, which acts only on True, so the two boxes cannot
    ''' loop.
    ''' </summary>
    Private Sub GridLineCk_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GridLineCk.CheckedChanged
        If GridLineCk.Checked = True Then GridS3Ck.Checked = False
    End Sub


    Private Sub GridS3Ck_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GridS3Ck.CheckedChanged
        If GridS3Ck.Checked = True Then GridLineCk.Checked = False
    End Sub


    ''' <summary>
    ''' Validates the view inputs and computes the camera. The box centre, scaled by XDT, YDT and
    ''' ZDT, is rotated about the origin by θc = 180 - θ; θ = 195 gives θc = -15, a 15° rotation.
    ''' Button5's enabled state chooses the loaded data bounds or the typed bounds. An out-of-range
    ''' dip exits after θc, ax, ay and az are updated, leaving cx, cy and cz from the previous call.
    ''' </summary>
    Private Sub SitenOK()
        Dim centerX, centerY As Double
        Dim msg As String

        If θT.Text = "" Or φT.Text = "" Or RT.Text = "" Then
            msg = MsgBox("視点設定を正しく行ってください。")
        Else
            If 0 <= Val(θT.Text) And Val(θT.Text) < 360 Then
                θc = 180 - Val(θT.Text)

                If Button5.Enabled = True Then
                    centerX = (Xmax + Xmin) * Val(XDT.Text) / 2
                    centerY = (Ymax + Ymin) * Val(YDT.Text) / 2
                    az = (Zmax + Zmin) * Val(ZDT.Text) / 2
                ElseIf Button5.Enabled = False Then
                    centerX = (Val(XmaxT.Text) + Val(XminT.Text)) * Val(XDT.Text) / 2
                    centerY = (Val(YmaxT.Text) + Val(YminT.Text)) * Val(YDT.Text) / 2
                    az = (Val(ZmaxT.Text) + Val(ZminT.Text)) * Val(ZDT.Text) / 2
                End If

                ax = centerX * Cos(-θc * PI / 180) - centerY * Sin(-θc * PI / 180)
                ay = centerX * Sin(-θc * PI / 180) + centerY * Cos(-θc * PI / 180)
            Else
                msg = MsgBox("視点方向は0以上360未満の数値を入力してください。")
                Exit Sub
            End If

            If -90 <= Val(φT.Text) And Val(φT.Text) <= 90 Then
                φc = Val(φT.Text)
            Else
                msg = MsgBox("視点伏角は-90以上90以下の数値を入力してください。")
                Exit Sub
            End If

            Rc = Val(RT.Text)

            ' The camera sits Rc from the rotated centre: cy moves back by Rc·cos|φ|, and cz = az
            ' ± √(Rc² - (Rc·cos|φ|)²) = az ± Rc·sin|φ|, with the sign taken from φ. For example,
            ' Rc 100 and φ 55 give cy = ay - 57.36 and cz = az + 81.92. Rc 0 puts the camera on
            ' the centre.
            cx = ax
            cy = ay - Rc * Cos(Abs(φc * PI / 180))

            If φc < 0 Then
                cz = az - (Rc ^ 2 - (cy - ay) ^ 2) ^ 0.5
            ElseIf φc >= 0 Then
                cz = az + (Rc ^ 2 - (cy - ay) ^ 2) ^ 0.5
            End If

            ' The light vector is computed only when the head-light option is off; otherwise bx,
            ' by and bz keep their earlier values.
            If hedlightCk.Checked = False Then
                If LightTrendT.Text = "" Or LightDipT.Text = "" = True Then
                    msg = MsgBox("光源設定を正しく行なってください。")
                    Exit Sub
                End If

                If Val(LightTrendT.Text) < 0 Or Val(LightTrendT.Text) >= 360 = True Then
                    msg = MsgBox("光源方向は0以上360未満の数値を入力してください。")
                    Exit Sub
                End If

                If Val(LightDipT.Text) < -90 Or Val(LightDipT.Text) > 90 = True Then
                    msg = MsgBox("光源伏角は-90以上90以下の数値を入力してください。")
                    Exit Sub
                End If

                ' The light trend is shifted by the same view rotation: trend 180 with θ 195 gives
                ' 165. Negative sums are wrapped by +360, and sums of 360 or more give the same
                ' sine and cosine anyway.
                LightT = Val(LightTrendT.Text) + (180 - Val(θT.Text))

                If LightT < 0 Then
                    LightT = LightT + 360
                End If

                ' Unit vector from trend and dip: trend 165 and dip 45 give bx ≈ -0.183, by ≈
                ' 0.683 and bz = -sin(45°) ≈ -0.707, with bz = -sin(dip) for either sign of the
                ' dip.
                bx = Sin(-LightT * PI / 180) * Cos(Abs(Val(LightDipT.Text)) * PI / 180)
                by = -Cos(-LightT * PI / 180) * Cos(Abs(Val(LightDipT.Text)) * PI / 180)

                If Val(LightDipT.Text) < 0 Then
                    bz = -Sin(Val(LightDipT.Text) * PI / 180)
                ElseIf Val(LightDipT.Text) >= 0 Then
                    bz = -Sin(Val(LightDipT.Text) * PI / 180)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Colored point output excludes the plain point option, and button 12's caption follows the
    ''' choice.
    ''' </summary>
    Private Sub PointColorCk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PointColorCk.CheckedChanged
        If PointColorCk.Checked = True Then PointCk.Checked = False
        If PointColorCk.Checked = True Then
            Button12.Text = "測定点カラー出力"
        ElseIf PointColorCk.Checked = False Then
            Button12.Text = "測定点出力"
        End If
    End Sub

    ''' <summary>
    ''' Loads Inta, Sta and Ed from the boxes before any calculation, so sections and colours use
    ''' the current contour settings. Ed comes from the computed EndL, not from EndT.
    ''' </summary>
    Private Sub Danmen()
        Inta = Val(IntervalT.Text)
        Sta = Val(StartT.Text)
        Ed = Val(EndL.Text)
        ' Each cut starts from the stored terrain, which an earlier Z cut may have lowered.
        If DEMCk.Checked = True Then F2D = F2D2.Clone()

        ' An empty position is accepted only for a Z cut on DEM data, where the section follows
        ' the terrain surface instead of a fixed level.
        If DanmenT.Text = "" = True Then
            If ZOP.Checked And DEMCk.Checked = True Then
                Me.Cursor = Cursors.WaitCursor
                Form2.Visible = True
                Form2.ProgressBar1.Visible = True
                DEMDanmen_Calc()
                If ConCk.Checked = True Then Calc_ContourDEM()
                Form2.ProgressBar1.Visible = False
                Form2.Visible = False
                Me.Cursor = Cursors.Default
            Else
                Dim msg As String
                msg = MsgBox("断面を切る位置を入力してください。")
            End If
        Else
            ' The position must lie within the minL..maxL range set by the axis options. After a
            ' reset both labels hold placeholder text, which Val reads as 0, so only 0 passes.
            If Val(minL.Text) <= Val(DanmenT.Text) And Val(DanmenT.Text) <= Val(maxL.Text) Then
                Me.Cursor = Cursors.WaitCursor
                Form2.Visible = True
                Form2.ProgressBar1.Visible = True

                ' CountL counts the accepted cuts.
                CountL.Text = Val(CountL.Text) + 1

                Dim count As Long
                count = Val(CountL.Text)

                If XOP.Checked = True Then
                    XOP_Calc()
                    If ConCk.Checked = True Then Calc_ContourX()
                ElseIf YOP.Checked = True Then
                    YOP_Calc()
                    If ConCk.Checked = True Then Calc_ContourY()
                ElseIf ZOP.Checked = True Then
                    ZOP_Calc()

                    ' On DEM data, Z contours come from the DEM contour routine.
                    If ConCk.Checked = True Then
                        If DEMCk.Checked = False Then
                            Calc_ContourZ()
                        ElseIf DEMCk.Checked = True Then
                            Calc_ContourDEM()
                        End If
                    End If
                End If

                Form2.ProgressBar1.Visible = False
                Form2.Visible = False
                Me.Cursor = Cursors.Default
            Else
                Dim msg As String
                msg = MsgBox("範囲外です")
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' For each grid column, finds the layer k whose height band Zmin+(k-1)·Dz .. Zmin+k·Dz
    ''' contains the terrain height F2D(i,j). It then interpolates F linearly between levels k and
    ''' k+1. The loops start at 1, so index 0 of Q and CLF is never filled here.
    ''' </summary>
    Private Sub DEMDanmen_Calc()
        ReDim Q(Nx, Ny)
        ReDim CLF(Nx, Ny)

        For i = 1 To Nx
            For j = 1 To Ny
                For k = 1 To Nz - 1
                    ' 9.0E+150 marks "no layer found". It is rewritten before each test, so it
                    ' survives only if no band matches, and a height on a band boundary takes the
                    ' lower band because of Exit For.
                    Q(i, j) = 9.0E+150
                    If Zmin + (k - 1) * Dz <= F2D(i, j) And F2D(i, j) <= Zmin + k * Dz Then
                        ' Equivalent to F(k) + (F(k+1)-F(k))·(h-Z(k))/(Z(k+1)-Z(k)). For example,
                        ' Z 10..20, F 3..5 and h = 15 give Q = 4.
                        Q(i, j) = (F(i, j, k) - F(i, j, k + 1)) * (F2D(i, j) - Z(k)) / (Z(k) - Z(k + 1)) + F(i, j, k)

                        Exit For
                    End If
                Next k
            Next j
        Next i

        If DanmenCk.Checked = False Then
            ' Splits Sta..Ed into ColorNo equal classes. Sta 0, Ed 10 and ColorNo 5 give CoDf = 2,
            ' so Q = 5.3 falls in class 3, Q = -1 in class 1 and Q = 8.5 in class 5. Class 0 marks
            ' cells with no value.
            CoDf = (Ed - Sta) / ColorNo

            For i = 1 To Nx
                For j = 1 To Ny
                    If Q(i, j) = 9.0E+150 Then
                        CLF(i, j) = 0

                    ElseIf Q(i, j) < Sta Then
                        CLF(i, j) = 1

                    ElseIf Q(i, j) >= Sta + CoDf * (ColorNo - 1) Then
                        CLF(i, j) = ColorNo
                    Else
                        For n = 1 To ColorNo
                            If Q(i, j) >= Sta + CoDf * (n - 1) And Q(i, j) < Sta + CoDf * n Then
                                CLF(i, j) = n
                            End If
                        Next
                    End If

                Next
                ' Progress is reported once per row as a percentage of Nx.
                Form2.ProgressBar1.Value = i / Nx * 100
            Next
        End If
    End Sub

End Class
