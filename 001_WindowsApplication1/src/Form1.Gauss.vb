' Handles the isosurface settings, grid export and crossing counts for this form, and holds a
' Gaussian forward-elimination step with partial pivoting on the shared arrays a and b. The start,
' count and interval boxes keep EndL, Sta and Ed in step, using end = start + interval × (count −
' 1). Button7_Click checks the inputs, then runs Point_Calc, Calc_1 and Color_Calc in that order
' while Form2 shows progress. Point_Calc walks every node of the Nx×Ny×Nz grid F for each
' requested level and stores in NmaxZ the largest crossing count found for any one level.
' Button5_Click writes the grid size, origin, spacing and all F values to a text file.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Dim FN As Long              'データ数
    Dim Inta As Double          'データ間隔
    Dim Sta As Double           '開始値
    Dim Ed As Double            '終了値
    Dim Par As Double           'パーセンテージ
    ''' <summary>
    ''' Set by Point_Calc to the largest per-level crossing count n, and reset to 0 at the start of
    ''' each run.
    ''' </summary>
    Dim NmaxZ As Long           'N配列最大数
    ''' <summary>
    ''' Reset for each cell in Point_Calc to 9E+100 and -9E+100, so any real corner value replaces
    ''' them. If all eight corners are 9E+150, Qmin stays above Qmax and the cell is skipped.
    ''' </summary>
    Dim Qmin As Double          '点のF(z)の最小値
    Dim Qmax As Double          '点のF(z)の最大値

    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents Button14 As System.Windows.Forms.Button

    Private Sub Gauss()
        ' The Byte counters limit nn to at most 255 rows.
        Dim ii, p, pp, jj As Byte
        Dim t, c, f As Double
        p = 1
        'ピポット選択のためのループ
        t = Math.Abs(a(1, 1))
        ' Finds the largest magnitude in column 1. For a(1..3,1) = 2, -5, 1 this ends with t = 5
        ' and p = 2, so rows 1 and 2 are swapped below, along with b.
        For pp = 2 To nn
            If t < Math.Abs(a(pp, 1)) Then
                t = Math.Abs(a(pp, 1))
                p = pp
            End If
        Next pp  'ピポット要素がa(P, 1)に決定
        'ピポット交換
        If p <> 1 Then
            For jj = 1 To nn
                c = a(1, jj)
                a(1, jj) = a(p, jj)
                a(p, jj) = c
            Next jj
            f = b(1)
            b(1) = b(p)
            b(p) = f
        End If
        ' A zero pivot after the search means column 1 is all zero. The system is flagged
        ' singular by setting a(nn,nn)=1 and b(nn)=9E+150, the value Point_Calc treats as
        ' missing data.
        If Math.Abs(a(1, 1)) = 0 Then
            a(nn, nn) = 1
            b(nn) = 9.0E+150
            Exit Sub
        End If
        '前進消去
        For ii = 1 To nn - 1
            t = 0
            p = ii + 1
            For pp = ii + 1 To nn
                '-------- 係数ゼロ消去
                c = a(pp, ii) / a(ii, ii)
                ' Only columns to the right of ii are updated and a(pp,ii) is not zeroed, so
                ' entries below the diagonal keep their old values. Only the upper triangle and b
                ' hold the reduced system.
                For jj = ii + 1 To nn  'a()の計算
                    a(pp, jj) = a(pp, jj) - c * a(ii, jj)
                Next jj
                b(pp) = b(pp) - c * b(ii)
                'ピポット選択
                If ii < nn - 1 Then
                    If t < Math.Abs(a(pp, ii + 1)) Then
                        t = Math.Abs(a(pp, ii + 1))
                        p = pp
                    End If
                End If
            Next pp
            'ピポット交換 ii+1行とp行の入れ替え
            If ii < nn - 1 And p <> ii + 1 Then
                For jj = ii + 1 To nn
                    c = a(ii + 1, jj)
                    a(ii + 1, jj) = a(p, jj)
                    a(p, jj) = c
                Next jj
                f = b(ii + 1)
                b(ii + 1) = b(p)
                b(p) = f
            End If
            'ピポットが 0ならやめ
            If Math.Abs(a(ii + 1, ii + 1)) = 0 Then
                a(nn, nn) = 1
                b(nn) = 9.0E+150
                Exit Sub
            End If
        Next ii
    End Sub

    ''' <summary>
    ''' Writes Nx, Ny, Nz, the minima and the spacings, ending the header with PrintLine after Dz.
    ''' It then writes every F value with k varying fastest, then j, then i. File number 2 is fixed,
    ''' so it has to be closed before another FileOpen can use it.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button5.Click
        SaveFileDialog1.InitialDirectory = ""
        SaveFileDialog1.Filter = "grdファイル(*.grd)|*.grd|全てのファイル|*.*"
        SaveFileDialog1.FilterIndex = 1
        If SaveFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor
            Form2.Visible = True
            Form2.ProgressBar1.Visible = True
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
            For i = 1 To Nx
                For j = 1 To Ny
                    For k = 1 To Nz
                        Print(2, F(i, j, k))
                    Next k
                Next j
                ' Progress moves once per i slice: with Nx = 4, i = 1 gives 25.
                Form2.ProgressBar1.Value = i / Nx * 100
            Next i
            FileClose(2)
            Me.Cursor = Cursors.Default
            Form2.Visible = False
            Form2.ProgressBar1.Visible = False
            Label8.Text = "出力済み"
        End If
    End Sub

    ''' <summary>
    ''' Keeps the last level in EndL: start 10, interval 5 and count 4 give 10 + 5 × 3 = 25. A count
    ''' of 1 forces the interval to 0, so the end equals the start. FaceNT and IntervalT run the
    ''' same steps.
    ''' </summary>
    Private Sub StartT_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Val(FaceNT.Text) = 1 Then IntervalT.Text = 0
        EndL.Text = Val(StartT.Text) + Val(IntervalT.Text) * (Val(FaceNT.Text) - 1)
        Sta = Val(StartT.Text)
        Ed = Val(EndL.Text)
    End Sub

    Private Sub FaceNT_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Val(FaceNT.Text) = 1 Then IntervalT.Text = 0
        EndL.Text = Val(StartT.Text) + Val(IntervalT.Text) * (Val(FaceNT.Text) - 1)
        Sta = Val(StartT.Text)
        Ed = Val(EndL.Text)
    End Sub

    Private Sub IntervalT_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Val(FaceNT.Text) = 1 Then IntervalT.Text = 0
        EndL.Text = Val(StartT.Text) + Val(IntervalT.Text) * (Val(FaceNT.Text) - 1)
        Sta = Val(StartT.Text)
        Ed = Val(EndL.Text)
    End Sub

    ''' <summary>
    ''' Shows the range of the chosen axis in minL and maxL; YOP and ZOP do the same for Y and Z.
    ''' </summary>
    Private Sub XOP_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        minL.Text = Xmin
        maxL.Text = Xmax
    End Sub

    Private Sub YOP_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        minL.Text = Ymin
        maxL.Text = Ymax
    End Sub

    Private Sub ZOP_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        minL.Text = Zmin
        maxL.Text = Zmax
    End Sub

    ''' <summary>
    ''' Fills in defaults: start Int(Fmin), count 5, and an interval rounded up by adding 1 after
    ''' Int. For Fmin 0.3, Fmax 9.7 and count 5 this gives start 0 and Int(9 / 4) + 1 = 3, so the
    ''' levels 0, 3, 6, 9, 12 reach past Int(Fmax).
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If StartT.Text = "" Then StartT.Text = Int(Fmin)
        If FaceNT.Text = "" Then FaceNT.Text = 5
        If Val(FaceNT.Text) - 1 <> 0 Then
            IntervalT.Text = Int((Val(Int(Fmax)) - Val(StartT.Text)) / (Val(FaceNT.Text) - 1)) + 1
        ElseIf Val(FaceNT.Text) = 1 Then
            IntervalT.Text = 0
        End If

    End Sub

    Private Sub ParcentT_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Clamps the value to 0–100. Val of an empty box is 0, so an empty box passes the first
        ' two checks and is set to 0 by the third.
        If Val(ParcentT.Text) < 0 Then ParcentT.Text = 0
        If Val(ParcentT.Text) > 100 Then ParcentT.Text = 100
        If ParcentT.Text = "" Then ParcentT.Text = 0
    End Sub

    ''' <summary>
    ''' Unchecked forces 0 % and locks the box; checked resets it to 50. Par stores the fraction, so
    ''' 50 gives 0.5.
    ''' </summary>
    Private Sub ToumeiCK_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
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

    Private Sub TouchiVC_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If TouchiVC.Checked = True Then
            TouchiVT.Visible = True
        ElseIf TouchiVC.Checked = False Then
            TouchiVT.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' A negative count is refused, but 0 passes the check. Point_Calc runs first because it sets
    ''' FN, Inta, Sta, Ed and NmaxZ from the boxes before the other two calculations.
    ''' </summary>
    Private Sub Button7_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If StartT.Text = "" Or FaceNT.Text = "" Or IntervalT.Text = "" Or Val(FaceNT.Text) < 0 Then
            Dim ms As String
            ms = MsgBox("開始値，面の数，間隔を正しく入力してください。")
            Exit Sub
        End If
        If TouchiVC.Checked = True And TouchiVT.Text = "" Then
            Dim ms As String
            ms = MsgBox("作成する等値面の値を入力してください。")
            Exit Sub
        End If
        Me.Cursor = Cursors.WaitCursor
        Form2.Visible = True
        Form2.ProgressBar1.Visible = True
        Form2.ProgressBar2.Visible = True
        Call Point_Calc()
        Call Calc_1()
        Call Color_Calc()
        Form2.ProgressBar1.Visible = False
        Form2.ProgressBar2.Visible = False
        Form2.Visible = False
        Button9.Enabled = True
        Button14.Enabled = True
        ' Button9 has just been enabled, so this depends only on whether Button10 is already
        ' enabled.
        If Button9.Enabled = True And Button10.Enabled = True Then
            Button11.Enabled = True
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' For each level T, counts the grid points where the level meets the node itself or one of its
    ''' three edges toward +i, +j and +k. When TouchiVC is checked, the single typed value replaces
    ''' the series and FN becomes 1.
    ''' </summary>
    Private Sub Point_Calc()
        Dim T As Double     '値(実数)
        NmaxZ = 0
        FN = Val(FaceNT.Text)
        Inta = Val(IntervalT.Text)
        Sta = Val(StartT.Text)
        Ed = Val(EndL.Text)
        If TouchiVC.Checked = True Then FN = 1
        For m = 1 To FN
            ' n counts crossings for the current level only.
            n = 0
            If TouchiVC.Checked = False Then
                ' Level m is start + Inta × (m - 1), so start 0, interval 3 and m = 3 give 6.
                T = Val(StartT.Text) + Inta * (m - 1)
            ElseIf TouchiVC.Checked = True Then
                T = Val(TouchiVT.Text)
            End If
            'Fの各辺の3点チェック
            For i = 1 To Nx
                For j = 1 To Ny
                    For k = 1 To Nz
                        ' For nodes not on an upper face, Qmin and Qmax span the eight corners of
                        ' the cell, skipping 9E+150 values. Cells whose range cannot contain T are
                        ' passed over.
                        If i < Nx And j < Ny And k < Nz Then
                            Qmin = 9.0E+100
                            Qmax = -9.0E+100
                            If F(i, j, k) <> 9.0E+150 And Qmin > F(i, j, k) Then Qmin = F(i, j, k)      '第1面
                            If F(i, j, k) <> 9.0E+150 And Qmax < F(i, j, k) Then Qmax = F(i, j, k)
                            If F(i + 1, j, k) <> 9.0E+150 And Qmin > F(i + 1, j, k) Then Qmin = F(i + 1, j, k)
                            If F(i, j + 1, k) <> 9.0E+150 And Qmin > F(i, j + 1, k) Then Qmin = F(i, j + 1, k)
                            If F(i, j, k + 1) <> 9.0E+150 And Qmin > F(i, j, k + 1) Then Qmin = F(i, j, k + 1)
                            If F(i + 1, j + 1, k) <> 9.0E+150 And Qmin > F(i + 1, j + 1, k) Then Qmin = F(i + 1, j + 1, k)      '第2面
                            If F(i + 1, j, k + 1) <> 9.0E+150 And Qmin > F(i + 1, j, k + 1) Then Qmin = F(i + 1, j, k + 1)
                            If F(i, j + 1, k + 1) <> 9.0E+150 And Qmin > F(i, j + 1, k + 1) Then Qmin = F(i, j + 1, k + 1)
                            If F(i + 1, j + 1, k + 1) <> 9.0E+150 And Qmin > F(i + 1, j + 1, k + 1) Then Qmin = F(i + 1, j + 1, k + 1)
                            If F(i + 1, j, k) <> 9.0E+150 And Qmax < F(i + 1, j, k) Then Qmax = F(i + 1, j, k)      '第1面
                            If F(i, j + 1, k) <> 9.0E+150 And Qmax < F(i, j + 1, k) Then Qmax = F(i, j + 1, k)
                            If F(i, j, k + 1) <> 9.0E+150 And Qmax < F(i, j, k + 1) Then Qmax = F(i, j, k + 1)
                            If F(i + 1, j + 1, k) <> 9.0E+150 And Qmax < F(i + 1, j + 1, k) Then Qmax = F(i + 1, j + 1, k)      '第2面
                            If F(i + 1, j, k + 1) <> 9.0E+150 And Qmax < F(i + 1, j, k + 1) Then Qmax = F(i + 1, j, k + 1)
                            If F(i, j + 1, k + 1) <> 9.0E+150 And Qmax < F(i, j + 1, k + 1) Then Qmax = F(i, j + 1, k + 1)
                            If F(i + 1, j + 1, k + 1) <> 9.0E+150 And Qmax < F(i + 1, j + 1, k + 1) Then Qmax = F(i + 1, j + 1, k + 1)
                        Else
                            ' Nodes on an upper face have no full cell, so the range is set to T
                            ' and the edge tests always run for them.
                            Qmin = T
                            Qmax = T
                        End If
                        If Qmin <= T And T <= Qmax Then
                            'Fとの交点検出
                            If i < Nx Then
                                ' The strict tests count an edge only where the value changes side
                                ' of T: F = 2 and 4 with T = 3 counts, but 3 and 4 does not. A
                                ' node equal to T is counted once by the next test instead.
                                If F(i, j, k) < T And T < F(i + 1, j, k) Or T < F(i, j, k) And F(i + 1, j, k) < T Then
                                    n = n + 1
                                End If
                            End If
                            If F(i, j, k) = T Then
                                n = n + 1
                            End If
                            If j < Ny Then
                                If F(i, j, k) < T And T < F(i, j + 1, k) Or T < F(i, j, k) And F(i, j + 1, k) < T Then
                                    n = n + 1
                                End If
                            End If
                            If k < Nz Then
                                If F(i, j, k) < T And T < F(i, j, k + 1) Or T < F(i, j, k) And F(i, j, k + 1) < T Then
                                    n = n + 1
                                End If
                            End If
                        End If
                    Next k
                Next j
                Form2.ProgressBar1.Value = i / Nx * 100
            Next i
            ' NmaxZ keeps the largest n over all levels.
            If NmaxZ < n Then NmaxZ = n
        Next m
    End Sub
End Class
