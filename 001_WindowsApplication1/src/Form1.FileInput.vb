' Loads observation points from a comma-separated file and a saved grid or section grid from a grd
' file into the form's shared fields, and keeps the grid boxes, derived labels and buttons in step
' with them. Button1_Click counts records up to an id of 0, rereads them into 1-based arrays Xp,
' Yp, Zp and Fp, and shows their ranges. When a grid is already loaded, it then fills that grid's
' empty cells in F1 from the nearest point. Button2_Click reads either a full 3D grid into X, Y,
' Z, F and F1 or a 2D grid into F2D and F2D2, depending on which option box is checked. Every
' change to a bound or count box runs TextOK, and all handlers share the loop counters i, j, k and
' n declared here.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Dim Nx As Long                 'X軸データ数
    Dim Ny As Long                 'Y軸データ数
    Dim Nz As Long                 'Z軸データ数
    Dim Fmin As Double             '観測データの最小値
    Dim XminP, YminP, ZminP, FminP As Double '観測点の最小値
    Dim XmaxP, YmaxP, ZmaxP, FmaxP As Double '観測点の最大値
    Dim Dx As Double               'X軸方向のデータ間隔
    Dim Dy As Double               'Y軸方向のデータ間隔
    Dim Dz As Double               'Z軸方向のデータ間隔
    ''' <summary>
    ''' Xp, Yp, Zp and Fp are filled from index 1 to idmax in file order; index 0 is allocated but
    ''' never written.
    ''' </summary>
    Dim Xp() As Double             '観測点の各X座標データ
    Dim Yp() As Double             '観測点の各Y座標データ
    Dim Zp() As Double             '観測点の各Z座標データ
    Dim Fp() As Double             '観測点の各観測データ
    ''' <summary>
    ''' These counters are form fields, not locals, so every handler here and any routine it calls
    ''' share and overwrite them.
    ''' </summary>
    Dim i, j, k, n As Long         'FOR NEXT変数
    Dim id As Long                 '観測データID番号
    Dim idmax As Long              '観測データID番号最大値
    Dim X() As Double              '格子点のX座標データ
    Dim Y() As Double              '格子点のY座標データ
    Dim Z() As Double              '格子点のZ座標データ
    ''' <summary>
    ''' A cell equal to 9.0E+150 is treated as empty; F keeps the loaded values and F1 receives the
    ''' filled ones.
    ''' </summary>
    Dim F(,,) As Double            '観測データ
    Dim Rmin As Long               '最近傍点のID番号
    Dim Rm As Double               '観測点と格子点の距離
    Dim L(,) As Double             '観測点の差し渡し距離
    Dim F1(,,) As Double           '推定データ

    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents FileNameL As System.Windows.Forms.Label
    Friend WithEvents ZmaxT As System.Windows.Forms.TextBox
    Friend WithEvents YmaxT As System.Windows.Forms.TextBox
    Friend WithEvents XmaxT As System.Windows.Forms.TextBox
    Friend WithEvents ZminT As System.Windows.Forms.TextBox
    Friend WithEvents YminT As System.Windows.Forms.TextBox
    Friend WithEvents XminT As System.Windows.Forms.TextBox
    Friend WithEvents sT As System.Windows.Forms.TextBox
    Friend WithEvents αT As System.Windows.Forms.TextBox
    Friend WithEvents NzT As System.Windows.Forms.TextBox
    Friend WithEvents NyT As System.Windows.Forms.TextBox
    Friend WithEvents NxT As System.Windows.Forms.TextBox
    Friend WithEvents FmaxL As System.Windows.Forms.Label
    Friend WithEvents FminL As System.Windows.Forms.Label
    Friend WithEvents ZmaxL As System.Windows.Forms.Label
    Friend WithEvents YmaxL As System.Windows.Forms.Label
    Friend WithEvents XmaxL As System.Windows.Forms.Label
    Friend WithEvents ZminL As System.Windows.Forms.Label
    Friend WithEvents YminL As System.Windows.Forms.Label
    Friend WithEvents XminL As System.Windows.Forms.Label
    Friend WithEvents DzL As System.Windows.Forms.Label
    Friend WithEvents DyL As System.Windows.Forms.Label
    Friend WithEvents DxL As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button12 As System.Windows.Forms.Button
    Friend WithEvents DataL As System.Windows.Forms.Label
    Friend WithEvents Xmin2L As System.Windows.Forms.Label

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim X99 As Double
        OpenFileDialog1.InitialDirectory = ""      'はじめにフォルダ名を設定する
        OpenFileDialog1.FileName = ""              'ファイル名を設定する
        OpenFileDialog1.Filter = "CSV(カンマ区切り)ファイル|*.csv|全てのファイル|*.*"   'フィルタ　リストから選択
        OpenFileDialog1.FilterIndex = 2                      'ディフォルトは2[全てのファイル|*.*]

        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor
            Try
            FileOpen(1, OpenFileDialog1.FileName, OpenMode.Input)

            ' The first pass only counts records: j starts at 1 and rises once per record.
            j = 1
            i = 1

            ' Setting i to 1 and then 2 on each pass keeps the While test true, so the loop ends
            ' only when an id of 0 is read. Without that record, reading past the end raises an
            ' error, and the Catch then closes the file and rethrows.
            Do
                Input(1, id)
                If id = 0 Then Exit Do
                Input(1, X99)
                Input(1, X99)
                Input(1, X99)
                Input(1, X99)
                j = j + 1
                i = 1
                i = i + 1
            Loop While i <= 2

            ' Three records followed by a 0 id leave j at 4, so idmax is 3.
            idmax = j - 1

            FileClose(1)

            ' The file is reopened so the second pass starts again at the first record.
            FileOpen(1, OpenFileDialog1.FileName, OpenMode.Input)
            ReDim Xp(0 To idmax)
            ReDim Yp(0 To idmax)
            ReDim Zp(0 To idmax)
            ReDim Fp(0 To idmax)

            Form2.Visible = True
            Form2.ProgressBar1.Visible = True

            For i = 1 To idmax
                ' The id read here is discarded; points are stored by their position in the file,
                ' not by their id.
                Input(1, id)
                Input(1, Xp(i))
                Input(1, Yp(i))
                Input(1, Zp(i))
                Input(1, Fp(i))
                ' With idmax = 4, the bar shows 25, 50, 75 and 100.
                Form2.ProgressBar1.Value = ((i / idmax) * 100)
            Next
            Form2.Visible = False
            Form2.ProgressBar1.Visible = False
            FileClose(1)
            Catch
                ' A bad record must not leave file number 1 open for the next load.
                FileClose(1)
                Me.Cursor = Cursors.Default
                Throw
            End Try

            FileNameL.Text = OpenFileDialog1.FileName
            ' Each range is seeded from the first point so it always lies within the data; this
            ' needs at least one record before the 0 id.
            XminP = Xp(1)
            YminP = Yp(1)
            ZminP = Zp(1)
            FminP = Fp(1)
            XmaxP = Xp(1)
            YmaxP = Yp(1)
            ZmaxP = Zp(1)
            FmaxP = Fp(1)

            For i = 1 To idmax
                If XminP > Xp(i) Then XminP = Xp(i)
                If XmaxP < Xp(i) Then XmaxP = Xp(i)
                If YminP > Yp(i) Then YminP = Yp(i)
                If YmaxP < Yp(i) Then YmaxP = Yp(i)
                If ZminP > Zp(i) Then ZminP = Zp(i)
                If ZmaxP < Zp(i) Then ZmaxP = Zp(i)
                If FminP > Fp(i) Then FminP = Fp(i)
                If FmaxP < Fp(i) Then FmaxP = Fp(i)
            Next

            XminL.Text = XminP
            XmaxL.Text = XmaxP
            YminL.Text = YminP
            YmaxL.Text = YmaxP
            ZminL.Text = ZminP
            ZmaxL.Text = ZmaxP
            FminL.Text = FminP
            FmaxL.Text = FmaxP

            XminT.Enabled = True
            YminT.Enabled = True
            ZminT.Enabled = True
            XmaxT.Enabled = True
            YmaxT.Enabled = True
            ZmaxT.Enabled = True
            NxT.Enabled = True
            NyT.Enabled = True
            NzT.Enabled = True
            αT.Enabled = True
            sT.Enabled = True

            ' Fmin2L keeps its placeholder text until a grid sets it, as Button2_Click does, so
            ' Button12 waits for both points and a grid.
            If Fmin2L.Text <> "Fmin" Then
                Button12.Enabled = True
            End If
            DataL.Text = idmax
            PointColorCk.Enabled = True

            ' Xmin2L is changed from "NoData" when a grid is present. Only cells marked 9.0E+150
            ' in F are assigned in F1; loaded values are left as they are.
            If Xmin2L.Text <> "NoData" Then
                For i = 1 To Nx
                    For j = 1 To Ny
                        For k = 1 To Nz
                            If F(i, j, k) = 9.0E+150 Then
                                ' The search is seeded with point 1. The strict > test keeps the
                                ' earlier point on a tie, so F1 takes the value of the first
                                ' nearest point by straight-line distance.
                                Rm = ((X(i) - Xp(1)) ^ 2 + (Y(j) - Yp(1)) ^ 2 + (Z(k) - Zp(1)) ^ 2) ^ 0.5
                                Rmin = 1
                                For n = 1 To idmax
                                    If Rm > ((X(i) - Xp(n)) ^ 2 + (Y(j) - Yp(n)) ^ 2 + (Z(k) - Zp(n)) ^ 2) ^ 0.5 Then
                                        Rm = ((X(i) - Xp(n)) ^ 2 + (Y(j) - Yp(n)) ^ 2 + (Z(k) - Zp(n)) ^ 2) ^ 0.5
                                        Rmin = n
                                    End If
                                Next n
                                F1(i, j, k) = Fp(Rmin)
                            End If
                        Next k
                    Next j
                Next i
                Call Error_Calc()
            End If
            Me.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim X99 As Double
        Dim Nx2D, Ny2D As Long
        OpenFileDialog1.InitialDirectory = ""      'はじめにフォルダ名を設定する
        OpenFileDialog1.FileName = ""              'ファイル名を設定する
        OpenFileDialog1.Filter = "grdファイル(*.grd)|*.grd|全てのファイル|*.*"   'フィルタ　リストから選択
        OpenFileDialog1.FilterIndex = 2                      'ディフォルトは2[全てのファイル|*.*]

        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor
            Try
            FileOpen(1, OpenFileDialog1.FileName, OpenMode.Input)
            Form2.Visible = True
            Form2.ProgressBar1.Visible = True

            ' The 3D branch runs first, so if both options are checked, only the 3D grid is read.
            If Grid3DOPCk.Checked = True Then
                ' The file Button5 writes: Nx Ny Nz Xmin Ymin Zmin Dx Dy Dz, then F with k fastest,
                ' then j, then i, and 9.0E+150 for an empty cell.
                Input(1, Nx)
                Input(1, Ny)
                Input(1, Nz)
                Input(1, Xmin)
                Input(1, Ymin)
                Input(1, Zmin)
                Input(1, Dx)
                Input(1, Dy)
                Input(1, Dz)
                ' Node i sits at Xmin + (i - 1) * Dx. For example, Xmin 0, Nx 11 and Dx 0.5 give
                ' Xmax 5.
                Xmax = Xmin + (Nx - 1) * Dx
                Ymax = Ymin + (Ny - 1) * Dy
                Zmax = Zmin + (Nz - 1) * Dz
                ' Each array runs from 0 to its count, and only indices from 1 upward are used.
                ReDim X(Nx), Y(Ny), Z(Nz), F(Nx, Ny, Nz), F1(Nx, Ny, Nz)
                For i = 1 To Nx
                    X(i) = Xmin + (i - 1) * Dx
                Next i
                For j = 1 To Ny
                    Y(j) = Ymin + (j - 1) * Dy
                Next j
                For k = 1 To Nz
                    Z(k) = Zmin + (k - 1) * Dz
                Next k

                ' F1 is the filled copy; an empty cell stays empty until points are loaded.
                Fmin = 9.0E+150
                Fmax = -9.0E+150
                nn = 0
                For i = 1 To Nx
                    For j = 1 To Ny
                        For k = 1 To Nz
                            ' Values are read with k changing fastest, so the file order must
                            ' match the nesting i, j, k.
                            Input(1, F(i, j, k))
                            F1(i, j, k) = F(i, j, k)
                            If F(i, j, k) = 9.0E+150 Then
                                nn = nn + 1
                            Else
                                If Fmin > F(i, j, k) Then Fmin = F(i, j, k)
                                If Fmax < F(i, j, k) Then Fmax = F(i, j, k)
                            End If
                        Next k
                    Next j
                    ' The bar moves once per X slice, for example by 10 per slice when Nx is 10.
                    Form2.ProgressBar1.Value = i / Nx * 100
                Next i

                Xmin2L.Text = Xmin
                Ymin2L.Text = Ymin
                Zmin2L.Text = Zmin
                Xmax2L.Text = Xmax
                Ymax2L.Text = Ymax
                Zmax2L.Text = Zmax
                Nx2L.Text = Nx
                Ny2L.Text = Ny
                Nz2L.Text = Nz
                Dx2L.Text = Dx
                Dy2L.Text = Dy
                Dz2L.Text = Dz

                ' The grid box shows the grid, which also sets the spacings, radii and section range.
                XminT.Text = Xmin
                YminT.Text = Ymin
                ZminT.Text = Zmin
                XmaxT.Text = Xmax
                YmaxT.Text = Ymax
                ZmaxT.Text = Zmax
                NxT.Text = Nx
                NyT.Text = Ny
                NzT.Text = Nz

                ' From here on the window stands as after an estimate.
                nullL.Text = nn
                ' These three boxes can be used only when the loaded grid has no empty cells.
                NxxT.Enabled = (nn = 0)
                NyyT.Enabled = (nn = 0)
                NzzT.Enabled = (nn = 0)
                Fmin2L.Text = Fmin
                Fmax2L.Text = Fmax
                ' This runs after F, F1, Fmin and Fmax are set, so it sees the complete grid.
                Call OriginalKeep2()

                Button5.Enabled = True
                Button12.Enabled = True
                Button6.Enabled = True
                Button13.Enabled = True
                PointColorCk.Enabled = True
                XOP.Enabled = True
                YOP.Enabled = True
                ZOP.Enabled = True
                ConCk.Enabled = True
                DanmenCk.Enabled = True

                GroupBox6.Text = "断面図設定"
                DEMCk.Enabled = False
                DEMOPCk.Enabled = True
            ElseIf DEMOPCk.Checked = True Then
                ' The section grid Button10 writes for a Z cut: Nx Ny Xmin Ymin Dx Dy, then the
                ' heights with the second index fastest, on the grid's X(i) and Y(j).
                Input(1, Nx2D)
                Input(1, Ny2D)
                Input(1, X99)
                Input(1, X99)
                Input(1, X99)
                Input(1, X99)
                ' F2D2 starts as an exact copy of F2D, matching how F1 starts as a copy of F.
                ReDim F2D(Nx2D, Ny2D), F2D2(Nx2D, Ny2D)
                For i = 1 To Nx2D
                    For j = 1 To Ny2D
                        Input(1, F2D(i, j))
                        F2D2(i, j) = F2D(i, j)
                    Next j
                    Form2.ProgressBar1.Value = i / Nx2D * 100
                Next i
                DEMFileNameL.Text = OpenFileDialog1.FileName
                GroupBox6.Text = "断面図設定（地形面DEM入力済）"
                DEMCk.Enabled = True
            End If
            ' On success the file is closed here; on any read error the Catch closes it and
            ' restores the cursor before the error moves on.
            FileClose(1)
            Catch
                FileClose(1)
                Me.Cursor = Cursors.Default
                Throw
            End Try
            Form2.Visible = False
            Form2.ProgressBar1.Visible = False
            Me.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub XminT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XminT.TextChanged
        Call TextOK()
    End Sub

    Private Sub YminT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles YminT.TextChanged
        Call TextOK()
    End Sub

    Private Sub ZminT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZminT.TextChanged
        Call TextOK()
    End Sub

    Private Sub XmaxT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XmaxT.TextChanged
        Call TextOK()
    End Sub

    Private Sub YmaxT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles YmaxT.TextChanged
        Call TextOK()
    End Sub

    Private Sub ZmaxT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZmaxT.TextChanged
        Call TextOK()
    End Sub

    Private Sub NxT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NxT.TextChanged
        Call TextOK()
    End Sub

    Private Sub NyT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NyT.TextChanged
        Call TextOK()
    End Sub

    Private Sub NzT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NzT.TextChanged
        Call TextOK()
    End Sub

    Private Sub TextOK()                'テキストボックスに入力が終了している場合
        ' RL is half the box diagonal. A box from 0 to 10 on every axis gives (25 + 25 + 25) ^ 0.5
        ' ≈ 8.66, and RT becomes Int(21.65) = 21.
        RL.Text = (((Val(XmaxT.Text) - Val(XminT.Text)) / 2) ^ 2 + ((Val(YmaxT.Text) - Val(YminT.Text)) / 2) ^ 2 + ((Val(ZmaxT.Text) - Val(ZminT.Text)) / 2) ^ 2) ^ 0.5
        RT.Text = Int(2.5 * Val(RL.Text))
        ' Val reads an empty or non-numeric box as 0, so the labels and spacings never raise an
        ' error while the user is typing.
        minL.Text = Val(XminT.Text)
        maxL.Text = Val(XmaxT.Text)

        ' The spacing is span / (count - 1). For example, 0 to 10 with 11 nodes gives 1. A count
        ' of 1 or less, or a zero span, puts the placeholder back instead of dividing by zero.
        If Val(NxT.Text) > 1 And (Val(XmaxT.Text) - Val(XminT.Text)) <> 0 Then
            DxL.Text = (Val(XmaxT.Text) - Val(XminT.Text)) / (Val(NxT.Text) - 1)
        Else
            DxL.Text = "Dx"
        End If

        If Val(NyT.Text) > 1 And (Val(YmaxT.Text) - Val(YminT.Text)) <> 0 Then
            DyL.Text = (Val(YmaxT.Text) - Val(YminT.Text)) / (Val(NyT.Text) - 1)
        Else
            DyL.Text = "Dy"
        End If

        If Val(NzT.Text) > 1 And (Val(ZmaxT.Text) - Val(ZminT.Text)) <> 0 Then
            DzL.Text = (Val(ZmaxT.Text) - Val(ZminT.Text)) / (Val(NzT.Text) - 1)
        Else
            DzL.Text = "Dz"
        End If

        ' Button22 needs all six bounds typed, but not the counts.
        If XminT.Text = "" Or YminT.Text = "" Or ZminT.Text = "" Or XmaxT.Text = "" Or YmaxT.Text = "" Or ZmaxT.Text = "" Then
            Button22.Enabled = False
            RoT.Text = ""
        Else    '変化率
            Button22.Enabled = True
            ' This is the full diagonal plus 0.999999, divided by 5 and truncated. The 0-to-10 box
            ' gives (17.32 + 0.999999) / 5 ≈ 3.66, so RoT shows 3.
            RoT.Text = Int((0.999999 + ((Val(XmaxT.Text) - Val(XminT.Text)) ^ 2 + (Val(YmaxT.Text) - Val(YminT.Text)) ^ 2 + (Val(ZmaxT.Text) - Val(ZminT.Text)) ^ 2) ^ 0.5) / 5)
        End If

        ' Button3 is enabled only when all three spacing labels hold numbers rather than their
        ' placeholders.
        If DxL.Text = "Dx" Or DyL.Text = "Dy" Or DzL.Text = "Dz" Then
            Button3.Enabled = False
        Else
            Button3.Enabled = True
        End If
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is stopped only when Label8 shows its not-yet-written text and the user picks
        ' Cancel; in every other case the form closes.
        If Label8.Text = "未出力" Then
            If MessageBox.Show("格子データ未出力です。本当に終了しますか？", "確認", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then e.Cancel = True
        End If
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Items are added in a fixed order, so each entry's list index stays the same between
        ' runs.
        ColorTableCom.Items.Add("デフォルトカラー(155色)")
        ColorTableCom.Items.Add("青→緑→赤カラー(100色)")
        ColorTableCom.Items.Add("地形カラー(60色)")
        ColorTableCom.Items.Add("ファイルから入力")
        ComboBox1.Items.Add("1次式")
        ComboBox1.Items.Add("2次式")
        Color_Default()
    End Sub

End Class
