' Estimates a value at every node of a regular 3-D grid from scattered measured points (Xp, Yp,
' Zp, Fp), weighting each point by 1 / (R ^ 2 + α ^ 2) ^ s. Button3 toggles between running an
' estimate and unlocking the inputs. A run builds the node coordinates, then one weighting routine
' reads α and s, calls Calc_R and fills F node by node, and Button3_Click afterwards scans F for
' its range. All routines share state through form fields, including loop counters, accumulators
' and the nearest-point values. Weight_Average takes a weighted mean, and Weight_1Dhokan fits a
' local weighted linear function and keeps its value at the node.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    '-------グリッド上データ-------------
    Dim Nx As Long
    Dim Ny As Long
    Dim Nz As Long
    ''' <summary>
    ''' Grid origin; with the spacings below, node i lies at Xmin + (i - 1) * Dx, so Xmin = 0 and Dx
    ''' = 0.5 give X(3) = 1.0.
    ''' </summary>
    Dim Xmin As Double
    Dim Ymin As Double
    Dim Zmin As Double
    ''' <summary>
    ''' Smallest and largest estimate in F, found after each run and shown in Fmin2L and Fmax2L.
    ''' </summary>
    Dim Fmin As Double
    Dim Fmax As Double
    Dim Dx As Double
    Dim Dy As Double
    Dim Dz As Double
    '-------実測データ-------------
    Dim Xp() As Double
    Dim Yp() As Double
    Dim Zp() As Double
    Dim Fp() As Double
    '-------------------------------
    Dim i, j, k, n As Long
    Dim nn As Long
    Dim idmax As Long
    Dim X() As Double
    Dim Y() As Double
    Dim Z() As Double
    ''' <summary>
    ''' Estimated value at node (i, j, k), reallocated at the start of each weighting routine.
    ''' </summary>
    Dim F(,,) As Double
    ''' <summary>
    ''' Indexed as R(point, i, j, k) and used as the distance of point n from node (i, j, k) in the
    ''' weight formula.
    ''' </summary>
    Dim R(,,,) As Double
    ''' <summary>
    ''' Weight parameters read from αT and sT on each run; α keeps the weight finite when a distance
    ''' is zero, and s sets how fast the weight falls off.
    ''' </summary>
    Dim α As Double
    Dim s As Long
    ''' <summary>
    ''' Per node, the index of the one point handled apart from the others in the weighting loops.
    ''' </summary>
    Dim Rmin(,,) As Double
    '-------W計算------------------------
    Dim Wn As Double
    Dim Wa As Double
    Dim WX As Double
    Dim WY As Double
    Dim WZ As Double
    Dim WXY As Double
    Dim WYZ As Double
    Dim WXZ As Double
    Dim WXX As Double
    Dim WYY As Double
    Dim WZZ As Double
    Dim WF As Double
    Dim WXF As Double
    Dim WYF As Double
    Dim WZF As Double
    '-------最近点-----------------------
    Dim Rm As Double
    Dim Xm As Double
    Dim Ym As Double
    Dim Zm As Double
    Dim Fm As Double
    Dim Wm As Double
    '-----------------------------------------
    Dim u, v, t As Double
    ''' <summary>
    ''' Coefficients and right side of the 4 x 4 linear system handed to Gauss_Jordan.
    ''' </summary>
    Dim a(,) As Double
    Dim b() As Double
    Dim L(,,) As Double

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
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents WNck As System.Windows.Forms.RadioButton
    Friend WithEvents WAck As System.Windows.Forms.RadioButton
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button12 As System.Windows.Forms.Button
    Friend WithEvents Button13 As System.Windows.Forms.Button
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' In function mode the combo box must leave its placeholder text before a run is allowed.
        If WNck.Checked = True And ComboBox1.Text = "関数の選択" Then
            Dim dummy As String
            dummy = MsgBox("関数を選択してください")
            Exit Sub

        End If

        ' The button caption holds the state: run while it reads 推定実行, unlock the inputs while it
        ' reads 推定やり直し.
        If Button3.Text = "推定実行" Then
            Me.Cursor = Cursors.WaitCursor
            ' Node coordinates are rebuilt on every run from the current origin, spacing and
            ' counts.
            ReDim X(Nx)
            ReDim Y(Ny)
            ReDim Z(Nz)
            For i = 1 To Nx
                X(i) = Xmin + (i - 1) * Dx
            Next
            For j = 1 To Ny
                Y(j) = Ymin + (j - 1) * Dy
            Next
            For k = 1 To Nz
                Z(k) = Zmin + (k - 1) * Dz
            Next
            ' Form2 shows the progress bar, which each routine advances once per x slice.
            Form2.Visible = True
            Form2.ProgressBar1.Visible = True

            ' The radio buttons choose plain weighted averaging or a fitted function; in function
            ' mode the combo text chooses which fit.
            If WAck.Checked = True Then
                Call Weight_Average()
            ElseIf WNck.Checked = True Then
                If ComboBox1.Text = "1次式" Then
                    Call Weight_1Dhokan()
                ElseIf ComboBox1.Text = "球の方程式" Then
                    Call Weight_Circlehokan()
                ElseIf ComboBox1.Text = "2次式" Then
                    Call Weight_2Dhokan()
                End If
            End If

            ' The range scan starts from node (1, 1, 1) and needs F already filled by the chosen
            ' routine.
            Fmin = F(1, 1, 1)
            Fmax = F(1, 1, 1)
            For i = 1 To Nx
                For j = 1 To Ny
                    For k = 1 To Nz
                        If Fmin > F(i, j, k) Then
                            Fmin = F(i, j, k)
                        End If
                        If Fmax < F(i, j, k) Then
                            Fmax = F(i, j, k)
                        End If
                    Next k
                Next j
            Next i

            Fmin2L.Text = Fmin
            Fmax2L.Text = Fmax
            Form2.ProgressBar1.Visible = False
            Form2.Visible = False
            Me.Cursor = Cursors.Default
            '-------ボタンの有効化-------------
            Button5.Enabled = True
            Button12.Enabled = True
            Button6.Enabled = True
            Button7.Enabled = True
            Button8.Enabled = True
            Button13.Enabled = True
            PointCk.Enabled = True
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
            Button3.Text = "推定やり直し"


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
        End If
    End Sub

    '-------加重平均----------
    Private Sub Weight_Average()

        ' Weighted mean per node, with the picked point's weight kept as its reciprocal Wm.
        ReDim F(Nx, Ny, Nz)
        α = Val(αT.Text)
        s = Val(sT.Text)
        Call Calc_R()
        For i = 1 To Nx
            For j = 1 To Ny
                For k = 1 To Nz
                    WF = 0
                    Wa = 0
                    For n = 1 To idmax
                        ' Only the point whose index equals Rmin(i, j, k) goes to this branch;
                        ' every other point is added to the sums.
                        If Rmin(i, j, k) - n = 0 Then
                            Rm = R(Rmin(i, j, k), i, j, k)
                            Fm = Fp(n)
                            ' Wm is not inverted here, so Wm = 0 when α = 0 and the point sits on
                            ' the node.
                            Wm = (Rm ^ 2 + α ^ 2) ^ s
                        Else
                            Wn = 1 / (R(n, i, j, k) ^ 2 + α ^ 2) ^ s
                            WF = WF + Wn * Fp(n)
                            Wa = Wa + Wn

                        End If

                    Next
                    ' This is (Fm / Wm + WF) / (1 / Wm + Wa) multiplied through by Wm. With α = 0
                    ' and s = 1, a picked point at distance 1 with F = 10 and another at distance
                    ' 2 with F = 20 give Wm = 1, WF = 5, Wa = 0.25 and F = 15 / 1.25 = 12; with Wm
                    ' = 0 it gives exactly Fm.
                    F(i, j, k) = (Fm + WF * Wm) / (1 + Wa * Wm)

                Next k
            Next j
            ' Progress is set once per x index, reaching 100 at i = Nx.
            Form2.ProgressBar1.Value = i / Nx * 100
        Next i
    End Sub

    '-------1次式----------
    Private Sub Weight_1Dhokan()
        ' Fits F ≈ c0 + cx * dx + cy * dy + cz * dz around each node, with offsets measured from
        ' the node, so the constant term is the estimate there.
        ReDim F(Nx, Ny, Nz)
        nn = 4
        α = Val(αT.Text)
        s = Val(sT.Text)
        Call Calc_R()
        For i = 1 To Nx
            For j = 1 To Ny
                For k = 1 To Nz
                    ' All sums restart at zero for each node.
                    WX = 0
                    WY = 0
                    WZ = 0
                    WXX = 0
                    WXY = 0
                    WXZ = 0
                    WYY = 0
                    WYZ = 0
                    WZZ = 0
                    WF = 0
                    WXF = 0
                    WYF = 0
                    WZF = 0
                    Wa = 0
                    For n = 1 To idmax
                        ' The picked point is not added to the sums; it enters the system only
                        ' through Fm, Wm and u, v, t.
                        If Rmin(i, j, k) - n = 0 Then
                            Rm = R(Rmin(i, j, k), i, j, k)
                            Xm = Xp(n)
                            Ym = Yp(n)
                            Zm = Zp(n)
                            Fm = Fp(n)
                            Wm = (Rm ^ 2 + α ^ 2) ^ s
                            u = Xm - X(i)
                            v = Ym - Y(j)
                            t = Zm - Z(k)
                        Else
                            ' Other points add their weight times offsets and products of offsets,
                            ' each offset taken from the current node.
                            Wn = 1 / (R(n, i, j, k) ^ 2 + α ^ 2) ^ s
                            Wa = Wa + Wn
                            WX = WX + Wn * (Xp(n) - X(i))
                            WXX = WXX + Wn * (Xp(n) - X(i)) * (Xp(n) - X(i))
                            WY = WY + Wn * (Yp(n) - Y(j))
                            WYY = WYY + Wn * (Yp(n) - Y(j)) * (Yp(n) - Y(j))
                            WZ = WZ + Wn * (Zp(n) - Z(k))
                            WZZ = WZZ + Wn * (Zp(n) - Z(k)) ^ 2
                            WXY = WXY + Wn * (Xp(n) - X(i)) * (Yp(n) - Y(j))
                            WXZ = WXZ + Wn * (Zp(n) - Z(k)) * (Xp(n) - X(i))
                            WYZ = WYZ + Wn * (Zp(n) - Z(k)) * (Yp(n) - Y(j))
                            WF = WF + Wn * Fp(n)
                            WXF = WXF + Wn * Fp(n) * (Xp(n) - X(i))
                            WYF = WYF + Wn * Fp(n) * (Yp(n) - Y(j))
                            WZF = WZF + Wn * Fp(n) * (Zp(n) - Z(k))
                        End If
                    Next n

                    ' Unchecked, the fit is built with the picked point entering through Fm, Wm
                    ' and its offsets u, v, t, in one of three arrangements.
                    If CheckBox1.Checked = False Then
                        ' A picked point lying exactly on the node gives its own value, with no
                        ' system solved.
                        If u = 0 And v = 0 And t = 0 Then
                            F(i, j, k) = Fm
                        Else
                            ' The branch is chosen by the largest of |u|, |v| and |t|; since they
                            ' are not all zero here, exactly one branch runs and its divisor is
                            ' nonzero.
                            If (Math.Abs(u) >= Math.Abs(v)) And (Math.Abs(u) >= Math.Abs(t)) Then
                                ' In this branch the x row (row 2) holds the equation built from
                                ' Wa and the plain sums, row 1 holds the one built from the x
                                ' products, and column 2 carries the Wm terms.
                                a(2, 1) = u * Wa - WX
                                a(2, 2) = 1 + Wm * WX / u
                                a(2, 3) = WY - v / u * WX
                                a(2, 4) = WZ - t / u * WX
                                a(1, 1) = u * WX - WXX
                                a(1, 2) = u + Wm * WXX / u
                                a(1, 3) = WXY - v / u * WXX
                                a(1, 4) = WXZ - t / u * WXX
                                a(3, 1) = u * WY - WXY
                                a(3, 2) = v + Wm * WXY / u
                                a(3, 3) = WYY - v / u * WXY
                                a(3, 4) = WYZ - t / u * WXY
                                a(4, 1) = u * WZ - WXZ
                                a(4, 2) = t + Wm * WXZ / u
                                a(4, 3) = WYZ - v / u * WXZ
                                a(4, 4) = WZZ - t / u * WXZ
                                b(2) = u * WF - Fm * WX
                                b(1) = u * WXF - Fm * WXX
                                b(3) = u * WYF - Fm * WXY
                                b(4) = u * WZF - Fm * WXZ
                            ElseIf (Math.Abs(v) >= Math.Abs(u)) And (Math.Abs(v) >= Math.Abs(t)) Then
                                a(3, 1) = v * Wa - WY
                                a(3, 2) = WX - u / v * WY
                                a(3, 3) = 1 + Wm * WY / v
                                a(3, 4) = WZ - t / v * WY
                                a(2, 1) = v * WX - WXY
                                a(2, 2) = WXX - u / v * WXY
                                a(2, 3) = u + Wm * WXY / v
                                a(2, 4) = WXZ - t / v * WXY
                                a(1, 1) = v * WY - WYY
                                a(1, 2) = WXY - u / v * WYY
                                a(1, 3) = v + Wm * WYY / v
                                a(1, 4) = WYZ - t / v * WYY
                                a(4, 1) = v * WZ - WYZ
                                a(4, 2) = WXZ - u / v * WYZ
                                a(4, 3) = t + Wm * WYZ / v
                                a(4, 4) = WZZ - t / v * WYZ
                                b(3) = v * WF - Fm * WY
                                b(2) = v * WXF - Fm * WXY
                                b(1) = v * WYF - Fm * WYY
                                b(4) = v * WZF - Fm * WYZ
                            ElseIf (Math.Abs(t) >= Math.Abs(u)) And (Math.Abs(t) >= Math.Abs(v)) Then
                                a(4, 1) = t * Wa - WZ
                                a(4, 2) = WX - u / t * WZ
                                a(4, 3) = WY - v / t * WZ
                                a(4, 4) = 1 + Wm * WZ / t
                                a(2, 1) = t * WX - WXZ
                                a(2, 2) = WXX - u / t * WXZ
                                a(2, 3) = WXY - v / t * WXZ
                                a(2, 4) = u + Wm * WXZ / t
                                a(3, 1) = t * WY - WYZ
                                a(3, 2) = WXY - u / t * WYZ
                                a(3, 3) = WYY - v / t * WYZ
                                a(3, 4) = v + Wm * WYZ / t
                                a(1, 1) = t * WZ - WZZ
                                a(1, 2) = WXZ - u / t * WZZ
                                a(1, 3) = WYZ - v / t * WZZ
                                a(1, 4) = t + Wm * WZZ / t
                                b(4) = t * WF - Fm * WZ
                                b(2) = t * WXF - Fm * WXZ
                                b(3) = t * WYF - Fm * WYZ
                                b(1) = t * WZF - Fm * WZZ
                            End If
                            ' F takes b(1) once Gauss_Jordan has run on a and b.
                            Call Gauss_Jordan()
                            F(i, j, k) = b(1)
                        End If
                    ElseIf CheckBox1.Checked = True And Wm = 0 Then
                        ' α = 0 and a point on the node: its weight is infinite, so it gives the value.
                        F(i, j, k) = Fm
                    ElseIf CheckBox1.Checked = True Then
                        ' Checked, the nearest point joins the weighted normal equations with
                        ' weight 1 / Wm, scaled by Wm.
                        a(1, 1) = 1 + Wa * Wm
                        ' Unknowns run constant term, then x, y and z slopes, and the matrix is
                        ' symmetric, for example a(1, 2) equals a(2, 1).
                        a(1, 2) = u + WX * Wm
                        a(1, 3) = v + WY * Wm
                        a(1, 4) = t + WZ * Wm
                        a(2, 1) = u + WX * Wm
                        a(2, 2) = u ^ 2 + WXX * Wm
                        a(2, 3) = u * v + WXY * Wm
                        a(2, 4) = u * t + WXZ * Wm
                        a(3, 1) = v + WY * Wm
                        a(3, 2) = u * v + WXY * Wm
                        a(3, 3) = v ^ 2 + WYY * Wm
                        a(3, 4) = v * t + WYZ * Wm
                        a(4, 1) = t + WZ * Wm
                        a(4, 2) = u * t + WXZ * Wm
                        a(4, 3) = v * t + WYZ * Wm
                        a(4, 4) = t ^ 2 + WZZ * Wm
                        ' Each right-side entry pairs the picked point's value, times its offset,
                        ' with the matching weighted sum of the other points scaled by Wm.
                        b(1) = Fm + WF * Wm
                        b(2) = u * Fm + WXF * Wm
                        b(3) = v * Fm + WYF * Wm
                        b(4) = t * Fm + WZF * Wm
                        Call Gauss_Jordan()
                        ' b(1) is taken as the constant term of the fitted function, which is the
                        ' value at the node because all offsets are measured from it.
                        F(i, j, k) = b(1)
                    End If
                Next k
            Next j
            ' Progress is updated once per x slice, as in Weight_Average.
            Form2.ProgressBar1.Value = i / Nx * 100
        Next i
    End Sub

End Class
