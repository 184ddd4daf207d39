' Builds isosurface points from a 3-D scalar grid F and supports that work with distances from
' scattered points to grid nodes, a Gauss-Jordan solve of the system held in a and b, and export
' of the grid to a .grd text file. The settings handlers keep the start, interval, level-count and
' end-value boxes consistent and copy them into Sta, Ed and Par. Button7_Click validates the
' input, then runs Point_Calc, Calc_1 and Color_Calc in that order while Form2's progress bars are
' shown. Point_Calc walks every grid edge, stores interpolated crossings in the Lx/Ly/Lz arrays
' and numbers them per level.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    Dim Xmax As Double
    Dim Ymax As Double
    Dim Zmax As Double
    ''' <summary>
    ''' Level counter of Point_Calc's outer loop, kept at class level rather than local.
    ''' </summary>
    Dim m As Long


    '****等値面作成****
    Dim FN As Long
    ''' <summary>
    ''' In VB.NET one As clause types every name in the list, so all four are Double; Par is the
    ''' opacity as a fraction 0–1, set in ToumeiCK_CheckedChanged.
    ''' </summary>
    Dim Inta, Sta, Ed, Par As Double
    ''' <summary>
    ''' Index of the crossing point on the edge leaving node (i,j,k) toward +x, +y or +z; -1 means
    ''' that edge has no point.
    ''' </summary>
    Dim LxNo(,,), LyNo(,,), LzNo(,,) As Long
    ''' <summary>
    ''' Coordinates of the crossing on each node's x, y and z edge (this line and the next two); 9e9
    ''' marks an edge with no point.
    ''' </summary>
    Dim LxPX(,,), LxPY(,,), LxPZ(,,) As Double
    Dim LyPX(,,), LyPY(,,), LyPZ(,,) As Double
    Dim LzPX(,,), LzPY(,,), LzPZ(,,) As Double
    ''' <summary>
    ''' Largest last point index reached over all levels of one Point_Calc run.
    ''' </summary>
    Dim NmaxZ As Long
    ''' <summary>
    ''' Qmin and Qmax are scratch values: the minimum and maximum of the eight corners of the
    ''' current cell.
    ''' </summary>
    Dim Qmin As Double
    Dim Qmax As Double
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents Button14 As System.Windows.Forms.Button

    Private Sub Weight_Circlehokan()

    End Sub


#Region "重み"

    ''' <summary>
    ''' For every node, stores the distance to each of the idmax scattered points in R and the index
    ''' of the nearest point in Rmin.
    ''' </summary>
    Private Sub Calc_R()
        '*******重み計算******
        ReDim R(idmax, Nx, Ny, Nz), Rmin(Nx, Ny, Nz)
        For i = 1 To Nx
            For j = 1 To Ny
                For k = 1 To Nz
                    ' The 9e9 start is beaten by any real distance, so the first point always
                    ' becomes the nearest; with idmax = 0, Rmin stays 0.
                    Rm = 9000000000.0
                    For n = 1 To idmax
                        R(n, i, j, k) = ((Xp(n) - X(i)) ^ 2 + (Yp(n) - Y(j)) ^ 2 + (Zp(n) - Z(k)) ^ 2) ^ 0.5
                        If Rm > R(n, i, j, k) Then
                            Rm = R(n, i, j, k)
                            Rmin(i, j, k) = n
                        End If
                    Next n
                Next k
            Next j
            ' Progress advances once per x-slice, reaching 100 at i = Nx.
            Form2.ProgressBar1.Value = i / Nx * 100
        Next i
    End Sub

#End Region

#Region "連立方程式"
    ''' <summary>
    ''' Reduces a to the identity in place so that b ends up holding the solution. Example: a =
    ''' [[2,4],[1,3]], b = [6,4]; p=1 gives row 1 [1,2], b1=3, row 2 [0,1], b2=1; p=2 gives row 1
    ''' [1,0], b1=1, so x = (1,1).
    ''' </summary>
    Private Sub Gauss_Jordan()
        '******ガウスの消去法******
        Dim l As Integer
        Dim c, d As Double
        Dim p, q, r As Integer
        '*** 前進消去 ***
        For p = 1 To nn
            ' No rows are exchanged, so a(p,p) must be nonzero when its turn comes.
            c = a(p, p)
            For q = p To nn
                a(p, q) = a(p, q) / c
            Next q
            b(p) = b(p) / c
            For r = 1 To nn
                If r <> p Then
                    d = a(r, p)
                    ' Earlier steps have already zeroed the columns left of p in row p, so
                    ' starting at column p loses nothing.
                    For l = p To nn
                        a(r, l) = a(r, l) - a(p, l) * d
                    Next l
                    b(r) = b(r) - b(p) * d
                End If
            Next r
        Next p
    End Sub
#End Region

#Region "設定ファイルの読み込み"

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '****データの書き込み****
        '新しいファイル名を指定したとき
        SaveFileDialog1.InitialDirectory = ""

        SaveFileDialog1.Filter = "grdファイル(*.grd)|*.grd|全てのファイル|*.*"

        SaveFileDialog1.FilterIndex = 1

        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
            ' File number 2 is used; it must not already be open elsewhere.
            FileOpen(2, SaveFileDialog1.FileName, OpenMode.Output)
            ' Print adds no line break, so the nine header values share one line ended by
            ' PrintLine after Dz, and the F values follow.
            Print(2, Nx)
            Print(2, Ny)
            Print(2, Nz)
            Print(2, Xmin)
            Print(2, Ymin)
            Print(2, Zmin)
            Print(2, Dx)
            Print(2, Dy)
            PrintLine(2, Dz)
            ' Values are written with k varying fastest, then j, then i.
            For i = 1 To Nx
                For j = 1 To Ny
                    For k = 1 To Nz
                        Print(2, F(i, j, k))
                    Next k
                Next j
            Next i
            FileClose(2)
        End If

    End Sub

#End Region

#Region "等値面作成インターフェース"
    Private Sub StartT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' End value = start + interval × (count − 1); for example, start 10, interval 5 and count
        ' 4 give 25. A count of 1 forces the interval to 0, so the end equals the start.
        If Val(FaceNT.Text) = 1 Then IntervalT.Text = 0
        EndL.Text = Val(StartT.Text) + Val(IntervalT.Text) * (Val(FaceNT.Text) - 1)
        Sta = Val(StartT.Text)
        Ed = Val(EndL.Text)
    End Sub

    Private Sub FaceNT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Val(FaceNT.Text) = 1 Then IntervalT.Text = 0
        EndL.Text = Val(StartT.Text) + Val(IntervalT.Text) * (Val(FaceNT.Text) - 1)
        Sta = Val(StartT.Text)
        Ed = Val(EndL.Text)
    End Sub

    Private Sub IntervalT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Val(FaceNT.Text) = 1 Then IntervalT.Text = 0
        EndL.Text = Val(StartT.Text) + Val(IntervalT.Text) * (Val(FaceNT.Text) - 1)
        Sta = Val(StartT.Text)
        Ed = Val(EndL.Text)
    End Sub

#Region "断面の位置"
    Private Sub XOP_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Shows the range of the chosen section axis.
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
#End Region
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If StartT.Text = "" Then StartT.Text = Int(Fmin)
        If FaceNT.Text = "" Then
            FaceNT.Text = 5
        End If

        If Val(FaceNT.Text) - 1 <> 0 Then
            ' Picks a spacing that lets the levels pass Fmax; for example, start Int(0.3)=0,
            ' Int(17.8)=17 and 5 levels give Int(17/4)+1 = 5, so the levels are 0, 5, 10, 15, 20.
            IntervalT.Text = Int((Val(Int(Fmax)) - Val(StartT.Text)) / (Val(FaceNT.Text) - 1)) + 1
        ElseIf Val(FaceNT.Text) = 1 Then
            IntervalT.Text = 0
        End If

    End Sub

#Region "透明度"
    Private Sub ParcentT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Val("") is 0, so empty text skips both clamps and is caught by the last test.
        If Val(ParcentT.Text) < 0 Then ParcentT.Text = 0
        If Val(ParcentT.Text) > 100 Then ParcentT.Text = 100
        If ParcentT.Text = "" Then ParcentT.Text = 0
    End Sub

    Private Sub ToumeiCK_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ToumeiCK.Checked = False Then
            ParcentT.Text = 0
            ParcentT.Enabled = False
        End If
        If ToumeiCK.Checked = True Then
            ParcentT.Text = 50
            ParcentT.Enabled = True
        End If
        ' Converts the percentage into the 0–1 fraction.
        Par = Val(ParcentT.Text) / 100
    End Sub
#End Region

    Private Sub TouchiVC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If TouchiVC.Checked = True Then TouchiVT.Visible = True
        If TouchiVC.Checked = False Then TouchiVT.Visible = False
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' A level count of 0 still passes this check.
        If StartT.Text = "" Or FaceNT.Text = "" Or IntervalT.Text = "" Or Val(FaceNT.Text) < 0 Then
            Dim s As String = MsgBox("開始値，面の数，間隔を正しく入力してください。")

            Exit Sub
        End If

        If TouchiVC.Checked = True And TouchiVT.Text = "" Then
            Dim s As String = MsgBox("作成する等値面の値を入力してください。")
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor

        Form2.Visible = True
        Form2.ProgressBar1.Visible = True
        Form2.ProgressBar2.Visible = True

        ' Point_Calc rebuilds the per-edge arrays before Calc_1 and Color_Calc run.
        Point_Calc()
        Calc_1()
        Color_Calc()

        Form2.ProgressBar1.Visible = False
        Form2.ProgressBar2.Visible = False
        Form2.Visible = False

        Button9.Enabled = True
        Button14.Enabled = True
        ' Button11 is enabled only when Button10 was already enabled.
        If Button9.Enabled <> False And Button10.Enabled <> False Then Button11.Enabled = True


        Me.Cursor = Cursors.Default

    End Sub
#End Region
#Region "下準備"
    Private Sub Point_Calc()


        '****作成準備****
        ReDim LxNo(Nx, Ny, Nz), LyNo(Nx, Ny, Nz), LzNo(Nx, Ny, Nz)
        ReDim LxPX(Nx, Ny, Nz), LxPY(Nx, Ny, Nz), LxPZ(Nx, Ny, Nz)
        ReDim LyPX(Nx, Ny, Nz), LyPY(Nx, Ny, Nz), LyPZ(Nx, Ny, Nz)
        ReDim LzPX(Nx, Ny, Nz), LzPY(Nx, Ny, Nz), LzPZ(Nx, Ny, Nz)
        NmaxZ = 0

        FN = Val(FaceNT.Text)  '面数'
        Inta = Val(IntervalT.Text) '間隔'
        Sta = Val(StartT.Text) '開始値'
        Ed = Val(EndL.Text) '終了値'

        ' In single-value mode, exactly one level is built from TouchiVT.
        If TouchiVC.Checked = True Then
            FN = 1
        End If

        Dim F0 As Double

        '*******ポイントデータ作成*******
        For m = 1 To FN
            ' Point numbers restart at 0 for each level.
            n = 0
            If TouchiVC.Checked = False Then
                ' Level m is start + Inta × (m − 1); for example, start 0 and Inta 5 make level 3
                ' equal 10.
                F0 = Val(StartT.Text) + Inta * (m - 1)
            ElseIf TouchiVC.Checked = True Then
                F0 = Val(TouchiVT.Text)
            End If
            For i = 1 To Nx
                For j = 1 To Ny
                    For k = 1 To Nz


                        ' Each level resets every node, so after the loop the arrays hold only the
                        ' last level's points.
                        LxNo(i, j, k) = -1
                        LyNo(i, j, k) = -1
                        LzNo(i, j, k) = -1

                        LxPX(i, j, k) = 9000000000.0
                        LxPY(i, j, k) = 9000000000.0
                        LxPZ(i, j, k) = 9000000000.0

                        LyPX(i, j, k) = 9000000000.0
                        LyPY(i, j, k) = 9000000000.0
                        LyPZ(i, j, k) = 9000000000.0

                        LzPX(i, j, k) = 9000000000.0
                        LzPY(i, j, k) = 9000000000.0
                        LzPZ(i, j, k) = 9000000000.0
                        'クランプチェック
                        '*************
                        If i < Nx And j < Ny And k < Nz Then

                            Qmin = F(i, j, k)
                            Qmax = F(i, j, k)
                            If Qmin > F(i + 1, j, k) Then Qmin = F(i + 1, j, k)
                            If Qmin > F(i, j + 1, k) Then Qmin = F(i, j + 1, k)
                            If Qmin > F(i, j, k + 1) Then Qmin = F(i, j, k + 1)
                            If Qmin > F(i + 1, j + 1, k) Then Qmin = F(i + 1, j + 1, k)
                            If Qmin > F(i + 1, j, k + 1) Then Qmin = F(i + 1, j, k + 1)
                            If Qmin > F(i, j + 1, k + 1) Then Qmin = F(i, j + 1, k + 1)
                            If Qmin > F(i + 1, j + 1, k + 1) Then Qmin = F(i + 1, j + 1, k + 1)

                            If Qmax < F(i + 1, j, k) Then Qmax = F(i + 1, j, k)
                            If Qmax < F(i, j + 1, k) Then Qmax = F(i, j + 1, k)
                            If Qmax < F(i, j, k + 1) Then Qmax = F(i, j, k + 1)
                            If Qmax < F(i + 1, j + 1, k) Then Qmax = F(i + 1, j + 1, k)
                            If Qmax < F(i + 1, j, k + 1) Then Qmax = F(i + 1, j, k + 1)
                            If Qmax < F(i, j + 1, k + 1) Then Qmax = F(i, j + 1, k + 1)
                            If Qmax < F(i + 1, j + 1, k + 1) Then Qmax = F(i + 1, j + 1, k + 1)


                        Else

                            ' Nodes on the upper faces have no full cell, so setting both bounds
                            ' to F0 lets them pass the check.
                            Qmin = F0
                            Qmax = F0

                        End If


                        ' The comparison is inclusive, so a level equal to a corner value is still
                        ' examined.
                        If Qmin <= F0 And F0 <= Qmax Then '（クランプチェック）

                            'X方向
                            '*********
                            If i < Nx Then ' 1

                                ' Either ordering of the two end values counts, and one side is
                                ' strict, so equal end values never reach the division below.
                                If F(i, j, k) <= F0 And F0 < F(i + 1, j, k) Or F0 <= F(i, j, k) And F(i + 1, j, k) < F0 Then
                                    ' Linear interpolation measured back from X(i+1); for example,
                                    ' X 0→2 with F 1→5 and F0=2 gives 0.5·(2−5)+2 = 0.5.
                                    LxPX(i, j, k) = (X(i + 1) - X(i)) / (F(i + 1, j, k) - F(i, j, k)) * (F0 - F(i + 1, j, k)) + X(i + 1)
                                    LxPY(i, j, k) = Y(j)
                                    LxPZ(i, j, k) = Z(k)
                                    LxNo(i, j, k) = n
                                    n = n + 1
                                End If

                            ElseIf i >= Nx Then
                                ' On the last x-plane there is no +x neighbour, so a point is
                                ' recorded only where the node value equals F0 exactly.
                                If F(i, j, k) = F0 Then
                                    LxPX(i, j, k) = X(i)
                                    LxPY(i, j, k) = Y(j)
                                    LxPZ(i, j, k) = Z(k)
                                    LxNo(i, j, k) = n
                                    n = n + 1

                                End If
                            End If


                            'Y方向
                            '*********
                            If j < Ny Then ' 2

                                ' Both sides are strict here, so a node exactly equal to F0 gets
                                ' no y point, unlike the x test.
                                If F(i, j, k) < F0 And F0 < F(i, j + 1, k) Or F0 < F(i, j, k) And F(i, j + 1, k) < F0 Then
                                    LyPX(i, j, k) = X(i)
                                    LyPY(i, j, k) = (Y(j + 1) - Y(j)) / (F(i, j + 1, k) - F(i, j, k)) * (F0 - F(i, j + 1, k)) + Y(j + 1)
                                    LyPZ(i, j, k) = Z(k)
                                    LyNo(i, j, k) = n
                                    n = n + 1
                                End If

                            End If


                            'Z方向
                            '*********
                            If k < Nz Then ' 3

                                If F(i, j, k) < F0 And F0 < F(i, j, k + 1) Or F0 < F(i, j, k) And F(i, j, k + 1) < F0 Then

                                    LzPX(i, j, k) = X(i)
                                    LzPY(i, j, k) = Y(j)
                                    LzPZ(i, j, k) = (Z(k + 1) - Z(k)) / (F(i, j, k + 1) - F(i, j, k)) * (F0 - F(i, j, k + 1)) + Z(k + 1)
                                    LzNo(i, j, k) = n
                                    n = n + 1
                                End If

                            End If

                        End If
                    Next k
                Next j
                Form2.ProgressBar1.Value = i / Nx * 100
            Next i

            ' n−1 is the last index used in this level; it is −1 when the level produced no
            ' points.
            If NmaxZ < n - 1 Then NmaxZ = n - 1
        Next m

    End Sub
#End Region
End Class
