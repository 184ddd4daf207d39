' Builds isosurfaces from a 3-D grid of values F on an Nx by Ny by Nz lattice with origin Xmin,
' Ymin, Zmin and spacings Dx, Dy, Dz. The start value, surface count and interval text boxes keep
' EndL, Sta and Ed in step, and Button6_Click can fill them from the data range Fmin to Fmax.
' Button7_Click validates the inputs, then runs Point_Calc, Calc_1 and Color_Calc in that order
' while Form2 shows progress bars. Point_Calc counts, for each level, the grid edges the level
' crosses and keeps the largest count in NmaxZ. Button5_Click writes the grid header and every F
' value to a .grd text file. The loop counters i, j, k, n and m are shared fields, not locals, so
' Point_Calc and Button5_Click both overwrite them.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Grid point counts per axis; F is read with indices 1..Nx, 1..Ny and 1..Nz.
    ''' </summary>
    Dim Nx, Ny, Nz As Long
    ''' <summary>
    ''' Fmin and Fmax give the data range. Button6_Click uses them for default levels, and
    ''' Point_Calc uses their difference to scale its tie-break offset.
    ''' </summary>
    Dim Xmin, Ymin, Zmin, Fmin As Double
    Dim Xmax, Ymax, Zmax, Fmax As Double
    ''' <summary>
    ''' Grid spacings, written to the .grd header after the origin.
    ''' </summary>
    Dim Dx, Dy, Dz As Double
    Dim i, j, k, n, nn, m As Long
    Dim F(,,) As Double
    Dim a(,) As Double
    Dim b() As Double
    ''' <summary>
    ''' Number of levels Point_Calc processes. It is forced to 1 when a single custom value is
    ''' chosen.
    ''' </summary>
    Dim FN As Long
    ''' <summary>
    ''' Inta is the level interval, Sta and Ed are the first and last level, and Par is the
    ''' transparent-face ratio as a fraction from 0 to 1.
    ''' </summary>
    Dim Inta, Sta, Ed, Par As Double
    ''' <summary>
    ''' Largest per-level crossing count n found by the last Point_Calc run.
    ''' </summary>
    Dim NmaxZ As Long
    Dim L(,) As Double
    ''' <summary>
    ''' Lowest and highest valid corner value of the cell at the current grid point.
    ''' </summary>
    Dim Qmin, Qmax As Double

    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents Button14 As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents maxL As System.Windows.Forms.Label
    Friend WithEvents minL As System.Windows.Forms.Label
    Friend WithEvents TouchiVT As System.Windows.Forms.TextBox
    Friend WithEvents TouchiVC As System.Windows.Forms.CheckBox
    Friend WithEvents ParcentT As System.Windows.Forms.TextBox
    Friend WithEvents ToumeiCK As System.Windows.Forms.CheckBox
    Friend WithEvents EndL As System.Windows.Forms.Label
    Friend WithEvents IntervalT As System.Windows.Forms.TextBox
    Friend WithEvents FaceNT As System.Windows.Forms.TextBox
    Friend WithEvents StartT As System.Windows.Forms.TextBox


#Region "ガウスの消去法(Gauss)"

    '-----------------------------------
    'ガウスの消去法
    '-----------------------------------
    Private Sub Gauss()
        Dim wk1, w As Double
        Dim wi, ip As Byte
        Dim mx, IK, KI, JK As Byte

        ' Partial pivoting for column 1 picks the row with the largest absolute value. For
        ' example, column values 2, -5, 3 give ip = 2.
        wk1 = Math.Abs(a(1, 1))
        ip = 1
        For mx = 2 To nn
            If wk1 < Math.Abs(a(mx, 1)) Then
                wk1 = Math.Abs(a(mx, 1))
                ip = mx
            End If
        Next mx

        ' Swaps all of row 1, together with b(1), with the pivot row, so the system stays
        ' equivalent.
        If ip <> 1 Then
            For mx = 1 To nn
                w = a(1, mx)
                a(1, mx) = a(ip, mx)
                a(ip, mx) = w
            Next mx
            w = b(1)
            b(1) = b(ip)
            b(ip) = w
        End If
        ' A zero pivot after the swap means the whole column is zero. The routine marks the system
        ' as singular by setting a(nn,nn) = 1 and b(nn) = 9.0E+150, then returns without
        ' eliminating.
        If Math.Abs(a(1, 1)) = 0 Then
            a(nn, nn) = 1
            b(nn) = 9.0E+150
            Exit Sub
        End If

        ' Forward elimination runs for each pivot column KI. Each lower row loses w times the
        ' pivot row, and only columns right of KI are updated because this routine never reads
        ' column KI below the diagonal again. No back substitution happens here.
        For KI = 1 To nn - 1
            wk1 = 0.0#
            ip = KI + 1
            For IK = KI + 1 To nn
                w = a(IK, KI) / a(KI, KI)
                For JK = KI + 1 To nn
                    a(IK, JK) = a(IK, JK) - w * a(KI, JK)
                Next
                b(IK) = b(IK) - w * b(KI)
                ' While eliminating, the loop also finds the row with the largest entry in the
                ' next column, so choosing the next pivot needs no extra pass. This is skipped at
                ' the last column, where there is no next pivot.
                If KI < nn - 1 Then
                    If wk1 < Math.Abs(a(IK, KI + 1)) Then
                        wk1 = Math.Abs(a(IK, KI + 1))
                        ip = IK
                    End If
                End If
            Next IK

            ' Only columns KI+1 to nn are swapped because the earlier columns of these rows are no
            ' longer read.
            If KI < nn - 1 And ip <> KI + 1 Then
                For wi = KI + 1 To nn
                    w = a(KI + 1, wi)
                    a(KI + 1, wi) = a(ip, wi)
                    a(ip, wi) = w
                Next
                w = b(KI + 1)
                b(KI + 1) = b(ip)
                b(ip) = w
            End If

            ' If the new pivot is zero, the routine sets the same singular marker as for column 1
            ' and stops.
            If Math.Abs(a(KI + 1, KI + 1)) = 0 Then
                a(nn, nn) = 1.0#
                b(nn) = 9.0E+150
                Exit Sub
            End If
        Next KI

    End Sub

#End Region

#Region "Grdファイルを保存(Button5_Click)"

    '-----------------------------------
    'Grdファイルの保存
    '-----------------------------------
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SaveFileDialog1.InitialDirectory = ""
        SaveFileDialog1.Filter = "grdファイル(*.grd)|*.grd|全てのファイル|*.*"
        SaveFileDialog1.FilterIndex = 1

        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Cursor = Cursors.WaitCursor
            Form2.Visible = True
            Form2.ProgressBar1.Visible = True

            ' File number 2 is opened through the VB runtime. Each Print appends to the current
            ' line in print zones, and PrintLine ends the nine-value header line (counts, origin,
            ' spacings).
            FileOpen(2, SaveFileDialog1.FileName, OpenMode.Output)
            Print(2, Nx)
            Print(2, Ny)
            Print(2, Nz)
            Print(2, Xmin)
            Print(2, Ymin)
            Print(2, Zmin)
            Print(2, Dx)
            Print(2, Dy)
            PrintLine(2, Dz)
            ' All F values follow on one line, with i outermost and k innermost.
            For i = 1 To Nx
                For j = 1 To Ny
                    For k = 1 To Nz
                        Print(2, F(i, j, k))
                    Next k
                Next j
                ' Percent done after each i slice. For example, Nx = 50 and i = 10 give 20.
                Form2.ProgressBar1.Value = (i / Nx) * 100
            Next i
            FileClose(2)

            Cursor = Cursors.Default
            Form2.Visible = False
            Form2.ProgressBar1.Visible = False
            Label8.Text = "出力済み"
        End If
    End Sub

#End Region

#Region "オブジェクトの設定(XYZ_SelectedIndexChanged, StartT_TextChanged, Button6_Click, ParcentT_TextChanged, ToumeiCK_CheckedChanged, TouchiVC_CheckedChanged)"

    '-------------------------------------
    '開始値の数字が変更された時の処理
    '-------------------------------------
    Private Sub StartT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' With a single surface the interval is forced to 0, so the end value equals the start
        ' value.
        If Val(FaceNT.Text) = 1 Then
            IntervalT.Text = 0
        End If
        ' End = start + interval × (count − 1). For example, start 10, interval 5 and count 4 give
        ' 25.
        EndL.Text = Val(StartT.Text) + Val(IntervalT.Text) * (Val(FaceNT.Text) - 1)
        Sta = Val(StartT.Text)
        Ed = Val(EndL.Text)
    End Sub

    '-------------------------------------
    '面の数が変更された場合の処理
    '-------------------------------------
    Private Sub FaceNT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Same body as StartT_TextChanged, so editing any of the three fields refreshes EndL, Sta
        ' and Ed.
        If Val(FaceNT.Text) = 1 Then
            IntervalT.Text = 0
        End If
        EndL.Text = Val(StartT.Text) + Val(IntervalT.Text) * (Val(FaceNT.Text) - 1)
        Sta = Val(StartT.Text)
        Ed = Val(EndL.Text)
    End Sub

    '---------------------------------------
    '間隔の数が変更された場合の処理
    '---------------------------------------
    Private Sub IntervalT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Same recalculation, triggered by the interval field.
        If Val(FaceNT.Text) = 1 Then
            IntervalT.Text = 0
        End If
        EndL.Text = Val(StartT.Text) + Val(IntervalT.Text) * (Val(FaceNT.Text) - 1)
        Sta = Val(StartT.Text)
        Ed = Val(EndL.Text)
    End Sub

    '-------------------------------------
    '座標値変更トリガー(X,Y,Z)最大最小
    '-------------------------------------
    Private Sub XOP_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Shows the coordinate range of the axis selected by this option.
        minL.Text = Xmin
        maxL.Text = Xmax
    End Sub

    Private Sub YOP_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        minL.Text = Ymin
        maxL.Text = Ymax
    End Sub

    Private Sub ZOP_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        minL.Text = Zmin
        maxL.Text = Zmax
    End Sub

    '----------------------------------------------------------
    'Fmin,Fmaxの開始値と間隔(面の数と終了点)を自動設定
    '----------------------------------------------------------
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Empty fields default to a start of Int(Fmin) and 5 surfaces.
        If StartT.Text = "" Then
            StartT.Text = Int(Fmin)
        End If
        If FaceNT.Text = "" Then
            FaceNT.Text = 5
        End If

        If Val(FaceNT.Text) - 1 <> 0 Then
            ' Interval = Int((Int(Fmax) − start) / (count − 1)) + 1. The +1 pushes the last level
            ' above Int(Fmax). For example, start 0, Fmax 20.7 and 5 surfaces give Int(20/4) + 1 =
            ' 6, so the levels are 0, 6, 12, 18 and 24.
            IntervalT.Text = Int((Val(Int(Fmax)) - Val(StartT.Text)) / (Val(FaceNT.Text) - 1)) + 1
        ElseIf Val(FaceNT.Text) = 1 Then
            IntervalT.Text = 0
        End If
    End Sub

    '------------------------------------------------------------
    '接触面積比の文字列が変化した時のトリガ(0~100%制約)
    '------------------------------------------------------------
    Private Sub ParcentT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Clamps the ratio to 0..100. An empty box reads as Val 0 and so passes the first two
        ' checks, so it is set to 0 separately.
        If Val(ParcentT.Text) < 0 Then ParcentT.Text = 0
        If Val(ParcentT.Text) > 100 Then ParcentT.Text = 100
        If ParcentT.Text = "" Then ParcentT.Text = 0
    End Sub

    '------------------------------------------------------------------
    '透明面がチェックされた時，透明面の接触面積比を入力可能にする
    '------------------------------------------------------------------
    Private Sub ToumeiCK_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Unchecked forces the ratio to 0 and locks the box. Checked gives a default of 50.
        If ToumeiCK.Checked = False Then
            ParcentT.Text = 0
            ParcentT.Enabled = False
        End If

        If ToumeiCK.Checked = True Then
            ParcentT.Text = 50
            ParcentT.Enabled = True
        End If

        ' Par is taken from the box after the reset. For example, 50 gives 0.5.
        Par = Val(ParcentT.Text) / 100
    End Sub

    '------------------------------------------------------------------
    '等値面の作成状態を"任意指定"にした場合，作成マーカーを表示
    '------------------------------------------------------------------
    Private Sub TouchiVC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Shows the single-value box only in custom-value mode.
        If TouchiVC.Checked = True Then
            TouchiVT.Visible = True
        End If

        If TouchiVC.Checked = False Then
            TouchiVT.Visible = False
        End If
    End Sub

#End Region

#Region "等値面の作成(等値面作成ボタン,Button7_Click)"

    '----------------------------------------------------------
    '作成された点の候補の座標の計算等を含む関数
    '----------------------------------------------------------
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim V As String

        ' Rejects empty level fields or a negative surface count before any calculation.
        If StartT.Text = "" Or FaceNT.Text = "" Or IntervalT.Text = "" Or Val(FaceNT.Text) < 0 Then
            V = MsgBox("開始値，面の数，間隔を正しく入力してください。")

        ElseIf TouchiVC.Checked = True And TouchiVT.Text = "" Then
            V = MsgBox("作成する等値面の値を入力してください。")

        Else
            Cursor = Cursors.WaitCursor
            Form2.Visible = True
            Form2.ProgressBar1.Visible = True
            Form2.ProgressBar2.Visible = True


            ' The steps run in a fixed order, starting with Point_Calc, which sets NmaxZ.
            Point_Calc() '点の候補の座標の計算を含む関数
            Calc_1()
            Color_Calc()

            Form2.ProgressBar1.Visible = False
            Form2.ProgressBar2.Visible = False
            Form2.Visible = False
            ' Button11 is enabled only once Button10 is enabled too.
            Button9.Enabled = True
            Button14.Enabled = True

            If Button9.Enabled = True And Button10.Enabled = True Then
                Button11.Enabled = True
            End If

            Cursor = Cursors.Default
        End If
    End Sub
    '-----------------------------------------------------------
    '点の候補の座標の計算等を含む関数(手順2)
    '-----------------------------------------------------------
    Private Sub Point_Calc()
        Dim Q, Ffa, Ffb As Double

        ' NmaxZ is reset on every run, so it reflects only the current levels.
        NmaxZ = 0

        ' The text fields are read again, so the run uses the values currently shown.
        FN = Val(FaceNT.Text)
        Inta = Val(IntervalT.Text)
        Sta = Val(StartT.Text)
        Ed = Val(EndL.Text)

        If TouchiVC.Checked = True Then
            FN = 1
        End If

        For m = 1 To FN
            n = 0
            If TouchiVC.Checked = False Then
                ' Level value for step m. For example, start 0 and interval 6 give 0, 6, 12 and so
                ' on.
                Q = Val(StartT.Text) + Inta * (m - 1)
            ElseIf TouchiVC.Checked = True Then
                Q = Val(TouchiVT.Text)
            End If

            For i = 1 To Nx
                For j = 1 To Ny
                    For k = 1 To Nz

                        '各点を頂点とする，種8点に統一している
                        If i < Nx And j < Ny And k < Nz Then

                            Qmin = 9.0E+100
                            Qmax = -9.0E+100

                            If F(i, j, k) <> 9.0E+150 And Qmin > F(i, j, k) Then Qmin = F(i, j, k)
                            If F(i, j, k) <> 9.0E+150 And Qmax < F(i, j, k) Then Qmax = F(i, j, k)

                            If F(i + 1, j, k) <> 9.0E+150 And Qmin > F(i + 1, j, k) Then Qmin = F(i + 1, j, k)
                            If F(i, j + 1, k) <> 9.0E+150 And Qmin > F(i, j + 1, k) Then Qmin = F(i, j + 1, k)
                            If F(i, j, k + 1) <> 9.0E+150 And Qmin > F(i, j, k + 1) Then Qmin = F(i, j, k + 1)

                            If F(i + 1, j + 1, k) <> 9.0E+150 And Qmin > F(i + 1, j + 1, k) Then Qmin = F(i + 1, j + 1, k)
                            If F(i + 1, j, k + 1) <> 9.0E+150 And Qmin > F(i + 1, j, k + 1) Then Qmin = F(i + 1, j, k + 1)
                            If F(i, j + 1, k + 1) <> 9.0E+150 And Qmin > F(i, j + 1, k + 1) Then Qmin = F(i, j + 1, k + 1)

                            If F(i + 1, j + 1, k + 1) <> 9.0E+150 And Qmin > F(i + 1, j + 1, k + 1) Then Qmin = F(i + 1, j + 1, k + 1)
                            If F(i + 1, j, k) <> 9.0E+150 And Qmax < F(i + 1, j, k) Then Qmax = F(i + 1, j, k)
                            If F(i, j + 1, k) <> 9.0E+150 And Qmax < F(i, j + 1, k) Then Qmax = F(i, j + 1, k)
                            If F(i, j, k + 1) <> 9.0E+150 And Qmax < F(i, j, k + 1) Then Qmax = F(i, j, k + 1)

                            If F(i + 1, j + 1, k) <> 9.0E+150 And Qmax < F(i + 1, j + 1, k) Then Qmax = F(i + 1, j + 1, k)
                            If F(i + 1, j, k + 1) <> 9.0E+150 And Qmax < F(i + 1, j, k + 1) Then Qmax = F(i + 1, j, k + 1)
                            If F(i, j + 1, k + 1) <> 9.0E+150 And Qmax < F(i, j + 1, k + 1) Then Qmax = F(i, j + 1, k + 1)

                            If F(i + 1, j + 1, k + 1) <> 9.0E+150 And Qmax < F(i + 1, j + 1, k + 1) Then Qmax = F(i + 1, j + 1, k + 1)

                        Else
                            ' Points on the upper faces have no full cell. Setting Qmin = Qmax = Q
                            ' lets their remaining forward edges still be tested.
                            Qmin = Q
                            Qmax = Q
                        End If

                        ' Only points whose cell range contains Q check their three forward edges
                        ' (+x, +y, +z). Each edge whose two valid endpoints bracket Q adds 1 to n.
                        If Qmin <= Q And Q <= Qmax Then
                            If i < Nx Then
                                If F(i, j, k) <> 9.0E+150 And F(i + 1, j, k) <> 9.0E+150 Then
                                    Ffa = F(i, j, k)
                                    Ffb = F(i + 1, j, k)
                                    ' An endpoint exactly equal to Q is nudged up by (Fmax − Fmin)
                                    ' × 1E-10, so an exact hit counts only on edges toward a lower
                                    ' neighbour. For example, with Fmin 0, Fmax 10 and Q = F = 5,
                                    ' a neighbour of 7 is not counted but a neighbour of 3 is.
                                    If F(i, j, k) = Q Then Ffa = F(i, j, k) + (Fmax - Fmin) * 1.0E-10
                                    If F(i + 1, j, k) = Q Then Ffb = F(i + 1, j, k) + (Fmax - Fmin) * 1.0E-10
                                    ' And binds tighter than Or, so this tests (Ffa ≤ Q ≤ Ffb) Or
                                    ' (Ffb ≤ Q ≤ Ffa).
                                    If Ffa <= Q And Q <= Ffb Or Q <= Ffa And Ffb <= Q Then
                                        n = n + 1
                                    End If
                                End If
                            End If

                            If j < Ny Then
                                If F(i, j, k) <> 9.0E+150 And F(i, j + 1, k) <> 9.0E+150 Then
                                    Ffa = F(i, j, k)
                                    Ffb = F(i, j + 1, k)
                                    If F(i, j, k) = Q Then Ffa = F(i, j, k) + (Fmax - Fmin) * 1.0E-10
                                    If F(i, j + 1, k) = Q Then Ffb = F(i, j + 1, k) + (Fmax - Fmin) * 1.0E-10
                                    If Ffa <= Q And Q <= Ffb Or Q <= Ffa And Ffb <= Q Then
                                        n = n + 1
                                    End If
                                End If
                            End If

                            If k < Nz Then
                                If F(i, j, k) <> 9.0E+150 And F(i, j, k + 1) <> 9.0E+150 Then

                                    Ffa = F(i, j, k)
                                    Ffb = F(i, j, k + 1)
                                    If F(i, j, k) = Q Then Ffa = F(i, j, k) + (Fmax - Fmin) * 1.0E-10
                                    If F(i, j, k + 1) = Q Then Ffb = F(i, j, k + 1) + (Fmax - Fmin) * 1.0E-10
                                    If Ffa <= Q And Q <= Ffb Or Q <= Ffa And Ffb < Q Then
                                        n = n + 1
                                    End If
                                End If
                            End If
                        End If

                    Next k
                Next j

                ' Progress is reported after each x slice of the current level.
                Form2.ProgressBar1.Value = (i / Nx) * 100
            Next i
            ' Keeps the largest count over all levels. For example, counts of 120, 340 and 90
            ' leave NmaxZ = 340.
            If NmaxZ < n Then NmaxZ = n
        Next m
    End Sub

#End Region

End Class
