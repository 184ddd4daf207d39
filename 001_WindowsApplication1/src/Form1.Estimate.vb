' Estimates values on a regular 3-D grid from data points Xp, Yp, Zp with values Fp, optionally
' writes the grid to a .grd text file, and prepares the form for viewing the result. Button3_Click
' validates the neighbourhood settings, builds the node coordinates X, Y, Z, and dispatches to one
' of six weighting routines that fill F. It then builds F1, in which cells still holding the
' 9.0E+150 marker take the value of the nearest data point. OriginalKeep2 then snapshots the grid
' and value range. Weight_Average is the routine that weights over all data points. Counts, arrays
' and scratch values such as idmax, Rmin and Rm are shared through class fields.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Dim Xmin As Double
    Dim Ymin As Double
    Dim Zmin As Double
    Dim Xmax As Double
    Dim Ymax As Double
    Dim Zmax As Double
    Dim Fmax As Double

    ''' <summary>
    ''' Number of F cells that held the 9.0E+150 marker and were filled from the nearest data point
    ''' in the last run.
    ''' </summary>
    Dim nn As Long

    Dim R As Double
    ''' <summary>
    ''' α and s shape the weight 1/((R^2+α^2)^s): a non-zero α keeps the weight finite at R = 0, and
    ''' s sets how fast the weight falls with distance.
    ''' </summary>
    Dim α As Double
    Dim s As Double

    Dim Ro As Double
    Dim MNP As Long

    ''' <summary>
    ''' Weight_Average scratch values. Wn is one point's weight. WF is the sum of weight times
    ''' value, and Wa the sum of weights, over every point except the current nearest. Fm is the
    ''' nearest point's value, and Wm is the reciprocal of its weight.
    ''' </summary>
    Dim Wn As Double
    Dim Wa As Double
    Dim WF As Double
    Dim Fm As Double
    Dim Wm As Double

    Dim TimeStart As String
    Dim TimeStartYMD As String
    Dim TimeEnd As String
    Dim TimeEndYMD As String

    ''' <summary>
    ''' Grid size, spacing, node coordinates and value range as they stood after the last
    ''' estimation. They are held in separate arrays, so later redimensioning of X, Y, Z leaves them
    ''' unchanged.
    ''' </summary>
    Dim Nx1 As Long
    Dim Ny1 As Long
    Dim Nz1 As Long

    Dim Dx1 As Double
    Dim Dy1 As Double
    Dim Dz1 As Double

    Dim X1() As Double
    Dim Y1() As Double
    Dim Z1() As Double

    Dim Fmin_o As Double
    Dim Fmax_o As Double

    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents WNck As System.Windows.Forms.RadioButton
    Friend WithEvents WAck As System.Windows.Forms.RadioButton
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button13 As System.Windows.Forms.Button

    ''' <summary>
    ''' Toggles on the button caption. "推定実行" runs an estimation and switches the caption to
    ''' "推定やり直し"; the next click then only unlocks the grid inputs. The validation at the top runs
    ''' in both states.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim h As Byte
        Dim f As Date
        Dim g As Date
        ' h is the smallest allowed MNP: 1 for weighted averaging, 4 for "1次式" and 10 for "2次式".
        ' For example, with "2次式" chosen and DataL showing 50, MNP must lie between 10 and 50.
        If kinboudataCk.Checked = True Then
            If WAck.Checked = True Then
                h = 1
            ElseIf WNck.Checked = True Then
                If ComboBox1.Text = "1次式" Then h = 4
                If ComboBox1.Text = "2次式" Then h = 10
            End If
            If RoT.Text = "" Then
                MsgBox("テキストボックス（Ro）に半径を入力してください。")
                Exit Sub
            End If
            If MNPT.Text = "" Then
                MsgBox("テキストボックス（MNP）に使用するデータ数の最小値を入力してください。")
                Exit Sub
            End If
            If Val(MNPT.Text) > Val(DataL.Text) Or h > Val(MNPT.Text) Then
                MsgBox("テキストボックス（MNP）には" & h & "以上 " & Val(DataL.Text) & " 以下の数値を入力してください")
                Exit Sub
            End If
            Ro = Math.Abs(Val(RoT.Text))
            MNP = Math.Abs(Val(MNPT.Text))
        ElseIf kinboudataCk.Checked = False Then
            MNP = 0
            Ro = 9000000000.0#
        End If
        ' Exits while the combo still shows its placeholder, so no fit routine is dispatched
        ' without a chosen function.
        If WNck.Checked = True And ComboBox1.Text = "関数の選択" Then
            Dim mes As String
            mes = MsgBox("関数を選択してください")
            Exit Sub
        End If

        If Button3.Text = "推定実行" Then
            Cursor = Cursors.WaitCursor

            Nx = Val(NxT.Text)
            Ny = Val(NyT.Text)
            Nz = Val(NzT.Text)
            Xmin = Val(XminT.Text)
            Ymin = Val(YminT.Text)
            Zmin = Val(ZminT.Text)
            Xmax = Val(XmaxT.Text)
            Ymax = Val(YmaxT.Text)
            Zmax = Val(ZmaxT.Text)

            Dx = Val(DxL.Text)
            Dy = Val(DyL.Text)
            Dz = Val(DzL.Text)
            ' Node arrays are 1-based, and index 0 is allocated but unused. For example, Xmin = 0,
            ' Dx = 2.5 and Nx = 5 give X = 0, 2.5, 5, 7.5, 10.
            ReDim X(Nx)
            ReDim Y(Ny)
            ReDim Z(Nz)

            For i = 1 To Nx
                X(i) = Xmin + (i - 1) * Dx
            Next i
            For j = 1 To Ny
                Y(j) = Ymin + (j - 1) * Dy
            Next j
            For k = 1 To Nz
                Z(k) = Zmin + (k - 1) * Dz

            Next k

            ' The file name is asked for before computing, so Cancel aborts before any work is
            ' done. The chosen name is used only after estimation.
            If SAVECk.Checked = True Then
                SaveFileDialog1.InitialDirectory = ""
                SaveFileDialog1.Filter = "grdファイル(*.grd)|*.grd|全てのファイル|*.*"
                SaveFileDialog1.FilterIndex = 1
                Dim result As DialogResult = SaveFileDialog1.ShowDialog()
                If result = Windows.Forms.DialogResult.OK Then
                    Cursor = Cursors.WaitCursor
                ElseIf result = Windows.Forms.DialogResult.Cancel Then
                    Cursor = Cursors.Default
                    Exit Sub
                End If
            End If

            Form2.Visible = True
            Form2.ProgressBar1.Visible = True

            f = Date.Now
            TimeStartYMD = Date.Now.ToString("yyyy年M月d日")
            TimeStart = Date.Now.ToString("H時m分ss.ff秒")

            If kinboudataCk.Checked = False Then
                If WAck.Checked = True Then
                    Call Weight_Average()
                ElseIf WNck.Checked = True Then
                    If ComboBox1.Text = "1次式" Then Call Weight_1Dhokan()
                    If ComboBox1.Text = "2次式" Then Call Weight_2Dhokan()
                End If
            ElseIf kinboudataCk.Checked = True Then
                If WAck.Checked = True Then
                    Call Weight_Average_Ro()
                ElseIf WNck.Checked = True Then
                    If ComboBox1.Text = "1次式" Then Call Weight_1Dhokan_Ro()
                    If ComboBox1.Text = "2次式" Then Call Weight_2Dhokan_Ro()
                End If
            End If

            Label8.Text = "未出力"

            g = Date.Now
            TimeEndYMD = Date.Now.ToString("yyyy年M月d日")
            TimeEnd = Date.Now.ToString("H時m分ss.ff秒")
            TimeStartT.Text = TimeStartYMD & vbCrLf & TimeStart
            TimeEndT.Text = TimeEndYMD & vbCrLf & TimeEnd
            ' The elapsed time is the TimeSpan between f and g, so it covers the estimation but
            ' not the file write.
            KeikaT.Text = (g - f).ToString()

            If SAVECk.Checked = True Then
                Cursor = Cursors.WaitCursor

                Form2.Visible = True
                Form2.ProgressBar1.Visible = True

                ' The file starts with one line holding Nx, Ny, Nz, Xmin, Ymin, Zmin, Dx, Dy, Dz;
                ' Print keeps writing on the same line and only PrintLine ends it. Every F value
                ' follows, with k varying fastest, then j, then i, and the elapsed-time text comes
                ' last.
                FileOpen(21, SaveFileDialog1.FileName, OpenMode.Output)
                Print(21, Nx)
                Print(21, Ny)
                Print(21, Nz)
                Print(21, Xmin)
                Print(21, Ymin)
                Print(21, Zmin)
                Print(21, Dx)
                Print(21, Dy)
                PrintLine(21, Dz)
                For i = 1 To Nx
                    For j = 1 To Ny
                        For k = 1 To Nz
                            Print(21, Me.F(i, j, k))
                        Next k
                    Next j
                    Form2.ProgressBar1.Value = (i / Nx) * 100
                Next i
                Print(21, KeikaT.Text)
                FileClose(21)

                Cursor = Cursors.Default

                Form2.Visible = False
                Form2.ProgressBar1.Visible = False

                Label8.Text = "出力済み"
            End If

            ' F1 is F with its gaps filled, while F itself keeps the 9.0E+150 markers. Fmin and
            ' Fmax are taken only over unmarked cells, so if every cell is marked they stay at
            ' ±9.0E+150.
            ReDim F1(Nx, Ny, Nz)

            Fmin = 9.0E+150
            Fmax = -9.0E+150
            nn = 0
            For i = 1 To Nx
                For j = 1 To Ny
                    For k = 1 To Nz
                        If Me.F(i, j, k) <> 9.0E+150 Then
                            If Fmin > Me.F(i, j, k) Then Fmin = Me.F(i, j, k)
                            If Fmax < Me.F(i, j, k) Then Fmax = Me.F(i, j, k)
                            F1(i, j, k) = Me.F(i, j, k)
                        ElseIf Me.F(i, j, k) = 9.0E+150 Then
                            ' Nearest-neighbour search that starts from point 1 and needs idmax ≥
                            ' 1. The strict comparison keeps the lowest index among equally
                            ' distant points.
                            Rm = ((X(i) - Xp(1)) ^ 2 + (Y(j) - Yp(1)) ^ 2 + (Z(k) - Zp(1)) ^ 2) ^ 0.5
                            Rmin = 1
                            For n = 1 To idmax
                                If Rm > ((X(i) - Xp(n)) ^ 2 + (Y(j) - Yp(n)) ^ 2 + (Z(k) - Zp(n)) ^ 2) ^ 0.5 Then
                                    Rm = ((X(i) - Xp(n)) ^ 2 + (Y(j) - Yp(n)) ^ 2 + (Z(k) - Zp(n)) ^ 2) ^ 0.5
                                    Rmin = n
                                End If
                            Next n
                            F1(i, j, k) = Fp(Rmin)
                            nn = nn + 1
                        End If
                    Next k
                Next j
            Next i

            nullL.Text = nn

            ' Any filled cell disables the NxxT to DzzL controls; they are enabled only when no
            ' cell was filled.
            If nn <> 0 Then
                NxxT.Enabled = False
                NyyT.Enabled = False
                NzzT.Enabled = False
                DxxL.Enabled = False
                DyyL.Enabled = False
                DzzL.Enabled = False
            ElseIf nn = 0 Then
                NxxT.Enabled = True
                NyyT.Enabled = True
                NzzT.Enabled = True
                DxxL.Enabled = True
                DyyL.Enabled = True
                DzzL.Enabled = True
            End If

            Fmin2L.Text = Fmin
            Fmax2L.Text = Fmax

            ' Must come after the Fmin/Fmax pass, because OriginalKeep2 copies those values.
            Call OriginalKeep2()

            Form2.ProgressBar1.Visible = False
            Form2.Visible = False
            Cursor = Cursors.Default

            Button5.Enabled = True
            Button12.Enabled = True
            Button6.Enabled = True
            Button13.Enabled = True
            PointColorCk.Enabled = True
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
            XOP.Enabled = True
            YOP.Enabled = True
            ZOP.Enabled = True
            ConCk.Enabled = True
            DanmenCk.Enabled = True

            NxoL.Text = Nx
            NyoL.Text = Ny
            NzoL.Text = Nz

            DxoL.Text = Dx
            DyoL.Text = Dy
            DzoL.Text = Dz

            Button3.Text = "推定やり直し"
            Call Error_Calc()

            GroupBox6.Text = "断面図設定"

            DEMCk.Enabled = False
            DEMOPCk.Enabled = True
        ElseIf Button3.Text = "推定やり直し" Then
            XminT.Enabled = True
            YminT.Enabled = True
            ZminT.Enabled = True
            XmaxT.Enabled = True
            YmaxT.Enabled = True
            ZmaxT.Enabled = True
            αT.Enabled = True
            sT.Enabled = True
            NxT.Enabled = True
            NyT.Enabled = True
            NzT.Enabled = True
            Button3.Text = "推定実行"

            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the node coordinates from Xmin and the spacing instead of copying X, Y, Z, which
    ''' gives the same values in new arrays.
    ''' </summary>
    Private Sub OriginalKeep2()
        Nx1 = Nx
        Ny1 = Ny
        Nz1 = Nz

        Dx1 = Dx
        Dy1 = Dy
        Dz1 = Dz

        ReDim X1(Nx)
        ReDim Y1(Ny)
        ReDim Z1(Nz)

        For i = 1 To Nx
            X1(i) = Xmin + (i - 1) * Dx
        Next i
        For j = 1 To Ny
            Y1(j) = Ymin + (j - 1) * Dy
        Next j
        For k = 1 To Nz
            Z1(k) = Zmin + (k - 1) * Dz

        Next k

        Fmin_o = Fmin
        Fmax_o = Fmax
    End Sub


    ''' <summary>
    ''' Sets each node value to the weighted mean of all data points, with weight 1/((R^2+α^2)^s).
    ''' The nearest point is held apart from the sums so that a zero distance can be handled.
    ''' </summary>
    Private Sub Weight_Average()
        ReDim F(Nx, Ny, Nz)

        α = Val(αT.Text)
        s = Val(sT.Text)

        For i = 1 To Nx
            For j = 1 To Ny
                For k = 1 To Nz
                    WF = 0
                    Wa = 0
                    ' Rm starts at 9e9, so point 1 becomes the first nearest. Rmin may still hold
                    ' an index from the previous node, which is why the n = 1 branch adds nothing
                    ' to the sums.
                    Rm = 9000000000.0#
                    For n = 1 To idmax
                        R = ((Xp(n) - X(i)) ^ 2 + (Yp(n) - Y(j)) ^ 2 + (Zp(n) - Z(k)) ^ 2) ^ 0.5
                        If Rm > R Then
                            ' When a closer point appears, the previous nearest (distance Rm,
                            ' index Rmin) is moved into the sums before Rm and Rmin are
                            ' overwritten, so this order must be kept. A point at exactly distance
                            ' Rm goes to the sums, and the earlier point stays nearest.
                            If n > 1 Then
                                Wn = 1 / ((Rm ^ 2 + α ^ 2) ^ s)
                                WF = WF + Wn * Fp(Rmin)
                                Wa = Wa + Wn
                                Rm = R
                                Rmin = n
                                Fm = Fp(n)
                                Wm = (Rm ^ 2 + α ^ 2) ^ s
                            ElseIf n = 1 Then
                                Rm = R
                                Rmin = n
                                Fm = Fp(n)
                                Wm = (Rm ^ 2 + α ^ 2) ^ s
                            End If
                        Else
                            Wn = 1 / ((R ^ 2 + α ^ 2) ^ s)
                            WF = WF + Wn * Fp(n)
                            Wa = Wa + Wn
                        End If
                    Next n
                    ' This equals (Fm/Wm + WF)/(1/Wm + Wa) multiplied through by Wm. With α = 0
                    ' and a node sitting on a data point, Wm = 0 and the result is exactly Fm
                    ' instead of an infinite weight. Example with α = 0, s = 1: nearest point at R
                    ' = 1 with value 10, another at R = 2 with value 20 gives Wm = 1, WF = 5, Wa =
                    ' 0.25, so F = 15/1.25 = 12.
                    F(i, j, k) = (Fm + (WF * Wm)) / (1 + (Wa * Wm))
                Next k

            Next j

            ' Progress is updated once per X slice, as a percentage of Nx.
            Form2.ProgressBar1.Value = (i / Nx) * 100

        Next i

    End Sub

End Class
