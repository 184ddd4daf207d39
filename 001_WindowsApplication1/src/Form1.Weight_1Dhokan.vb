' Interpolates scattered 3D samples (Xp, Yp, Zp, Fp) onto the grid F(i, j, k) with a
' distance-weighted local linear fit around each node. For each node, a single pass over the
' samples keeps the nearest one apart and folds every other sample into weighted moment fields,
' using weight 1 / (R^2 + α^2)^s. These moments fill the 4 × 4 system a, b. With CheckBox1
' cleared, the fit is forced through the nearest sample; with it checked, that sample only gets
' its own weight 1/Wm. Gauss() then works on a and b, the node value is read from row nn, and
' Form2's progress bar advances once per X slice.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Weighted sums for the current node: W alone is the weight, each axis letter multiplies in
    ''' that sample's offset from the node, and F multiplies in its value, so WXY is Σ
    ''' Wn·(Xp−X(i))·(Yp−Y(j)) and WZF is Σ Wn·Fp·(Zp−Z(k)).
    ''' </summary>
    Dim WX As Double
    Dim WY As Double
    Dim WZ As Double
    Dim WXY As Double
    Dim WYZ As Double
    Dim WXZ As Double
    Dim WXX As Double
    Dim WYY As Double
    Dim WZZ As Double
    Dim WXF As Double
    Dim WYF As Double
    Dim WZF As Double
    Dim WXXY As Double
    Dim WXYZ As Double
    Dim WXXZ As Double
    Dim WXXX As Double
    Dim WXYY As Double
    Dim WXZZ As Double
    Dim WYYZ As Double
    Dim WYYY As Double
    Dim WYZZ As Double
    Dim WZZZ As Double
    Dim WXXYY As Double
    Dim WXYYZ As Double
    Dim WXXYZ As Double
    Dim WXXXY As Double
    Dim WXYYY As Double
    Dim WXYZZ As Double
    Dim WYYZZ As Double
    Dim WYYYZ As Double
    Dim WYZZZ As Double
    Dim WXXZZ As Double
    Dim WXXXZ As Double
    Dim WXZZZ As Double
    Dim WXXXX As Double
    Dim WYYYY As Double
    Dim WZZZZ As Double
    Dim WXYF As Double
    Dim WYZF As Double
    Dim WXZF As Double
    Dim WXXF As Double
    Dim WYYF As Double
    Dim WZZF As Double
    ''' <summary>
    ''' Coordinates of the nearest sample found so far for the current node; Fm, Rm and Rmin hold
    ''' its value, distance and index.
    ''' </summary>
    Dim Xm As Double
    Dim Ym As Double
    Dim Zm As Double
    ''' <summary>
    ''' Offset from the node to the nearest sample; it decides both the exact-hit case and which
    ''' axis the constrained system divides by.
    ''' </summary>
    Dim u As Double
    Dim v As Double
    Dim t As Double
    ''' <summary>
    ''' Coefficient matrix and right side of the 4 × 4 system, indexed from 1; Gauss() takes no
    ''' arguments and the result is read back from these same arrays.
    ''' </summary>
    Dim a(,) As Double
    Dim b() As Double

    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox


    Private Sub Weight_1Dhokan()

        ' Index 0 is never used; ReDim without Preserve clears F, so every node is recomputed on
        ' each call.
        ReDim a(4, 4), b(4), F(Nx, Ny, Nz)

        ' nn is the order of the system and also the row from which the node value is read.
        nn = 4

        α = Val(αT.Text)
        ' Val gives 0 for text that does not start with a number, so an empty box means α = 0 or s
        ' = 0; with s = 0 every weight becomes 1.
        s = Val(sT.Text)
        For i = 1 To Nx

            For j = 1 To Ny

                For k = 1 To Nz

                    ' Only the sums are cleared per node; the nearest-sample fields need no reset
                    ' because n = 1 always overwrites them.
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
                    '↑変数の初期化(ループ内)

                    For n = 1 To idmax

                        R = ((Xp(n) - X(i)) ^ 2 + (Yp(n) - Y(j)) ^ 2 + (Zp(n) - Z(k)) ^ 2) ^ 0.5
                        '↑距離Rの計算
                        If n = 1 Then
                            '↓格子から一番近い点の情報を記録
                            Rm = R
                            ' Rmin keeps the index so the sample can be folded into the sums later
                            ' if a closer one appears.
                            Rmin = n
                            Xm = Xp(n)
                            Ym = Yp(n)
                            Zm = Zp(n)
                            Fm = Fp(n)
                            ' Wm is the reciprocal of the nearest sample's weight, e.g. Rm = 1, α
                            ' = 1, s = 1 gives Wm = 2, weight 0.5.
                            Wm = (Rm ^ 2 + α ^ 2) ^ s
                            '↓近い点と格子の距離
                            u = Xm - X(i)
                            v = Ym - Y(j)
                            t = Zm - Z(k)

                        ElseIf n > 1 Then
                            '↓近い点の更新する場合
                            If Rm > R Then
                                '近い点の重み付け準備
                                Wn = 1 / ((Rm ^ 2 + α ^ 2) ^ s)

                                ' The old nearest sample is demoted into the sums; its weight uses
                                ' Rm before Rm is overwritten below, so these lines must stay
                                ' ahead of the update.
                                Wa = Wa + Wn
                                WX = WX + Wn * (Xp(Rmin) - X(i))
                                WXX = WXX + Wn * (Xp(Rmin) - X(i)) * (Xp(Rmin) - X(i))
                                WY = WY + Wn * (Yp(Rmin) - Y(j))
                                WYY = WYY + Wn * (Yp(Rmin) - Y(j)) * (Yp(Rmin) - Y(j))
                                WZ = WZ + Wn * (Zp(Rmin) - Z(k))
                                WZZ = WZZ + Wn * (Zp(Rmin) - Z(k)) ^ 2
                                WXY = WXY + Wn * (Xp(Rmin) - X(i)) * (Yp(Rmin) - Y(j))
                                WXZ = WXZ + Wn * (Zp(Rmin) - Z(k)) * (Xp(Rmin) - X(i))
                                WYZ = WYZ + Wn * (Zp(Rmin) - Z(k)) * (Yp(Rmin) - Y(j))
                                WF = WF + Wn * Fp(Rmin)
                                WXF = WXF + Wn * Fp(Rmin) * (Xp(Rmin) - X(i))
                                WYF = WYF + Wn * Fp(Rmin) * (Yp(Rmin) - Y(j))
                                WZF = WZF + Wn * Fp(Rmin) * (Zp(Rmin) - Z(k))
                                ''↓近い点の更新
                                Rm = R
                                Rmin = n
                                Xm = Xp(n)
                                Ym = Yp(n)
                                Zm = Zp(n)
                                Fm = Fp(n)
                                Wm = (Rm ^ 2 + α ^ 2) ^ s
                                u = Xm - X(i)
                                v = Ym - Y(j)
                                t = Zm - Z(k)
                            Else
                                '新たな重み付け用準備
                                Wn = 1 / ((R ^ 2 + α ^ 2) ^ s)

                                ' Ties (R = Rm) land here, so among equally distant samples the
                                ' earlier index stays nearest; e.g. α = 1, s = 1, R = 1 gives Wn =
                                ' 0.5.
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
                        End If
                    Next

                    ' Cleared: the plane must pass through the nearest sample, and the other
                    ' samples only fit its slopes.
                    If CheckBox1.Checked = False Then
                        ' A sample exactly on the node gives the value directly and skips the
                        ' solve; this also guarantees below that u, v, t are not all zero.
                        If u = 0 And v = 0 And t = 0 Then
                            F(i, j, k) = Fm
                            GoTo line
                        End If
                        '↑uvtと格子の距離

                        If Math.Abs(u) >= Math.Abs(v) And Math.Abs(u) >= Math.Abs(t) Then
                            '近い点のデータをaに代入
                            a(1, 4) = u * Wa - WX
                            ' Rows are the constant, x, y and z moment equations; column 4 is the
                            ' node value, columns 2, 3, 1 the x, y, z slopes, and the dividing
                            ' axis's column instead holds 1, u, v, t plus Wm-scaled moments over
                            ' that offset. The divisor is the offset of largest magnitude, so it
                            ' is nonzero; ties go to the earlier test. E.g. u = 2, v = −3, t = 1
                            ' takes the v branch and divides by −3.
                            a(1, 2) = 1 + Wm * WX / u
                            a(1, 3) = WY - v / u * WX
                            a(1, 1) = WZ - t / u * WX
                            a(2, 4) = u * WX - WXX
                            a(2, 2) = u + Wm * WXX / u
                            a(2, 3) = WXY - v / u * WXX
                            a(2, 1) = WXZ - t / u * WXX
                            a(3, 4) = u * WY - WXY
                            a(3, 2) = v + Wm * WXY / u
                            a(3, 3) = WYY - v / u * WXY
                            a(3, 1) = WYZ - t / u * WXY
                            a(4, 4) = u * WZ - WXZ
                            a(4, 2) = t + Wm * WXZ / u
                            a(4, 3) = WYZ - v / u * WXZ
                            a(4, 1) = WZZ - t / u * WXZ

                            ' Each moment equation with the nearest value Fm carried to the right
                            ' side, scaled by the dividing offset.
                            b(1) = u * WF - Fm * WX
                            b(2) = u * WXF - Fm * WXX
                            b(3) = u * WYF - Fm * WXY
                            b(4) = u * WZF - Fm * WXZ

                        ElseIf Math.Abs(v) >= Math.Abs(u) And Math.Abs(v) >= Math.Abs(t) Then
                            ' Same system with v as divisor; the y column now carries the 1, u, v,
                            ' t terms.
                            a(1, 4) = v * Wa - WY
                            a(1, 2) = WX - u / v * WY
                            a(1, 3) = 1 + Wm * WY / v
                            a(1, 1) = WZ - t / v * WY
                            a(2, 4) = v * WX - WXY
                            a(2, 2) = WXX - u / v * WXY
                            a(2, 3) = u + Wm * WXY / v
                            a(2, 1) = WXZ - t / v * WXY
                            a(3, 4) = v * WY - WYY
                            a(3, 2) = WXY - u / v * WYY
                            a(3, 3) = v + Wm * WYY / v
                            a(3, 1) = WYZ - t / v * WYY
                            a(4, 4) = v * WZ - WYZ
                            a(4, 2) = WXZ - u / v * WYZ
                            a(4, 3) = t + Wm * WYZ / v
                            a(4, 1) = WZZ - t / v * WYZ

                            b(1) = v * WF - Fm * WY
                            b(2) = v * WXF - Fm * WXY
                            b(3) = v * WYF - Fm * WYY
                            b(4) = v * WZF - Fm * WYZ

                        ElseIf Math.Abs(t) >= Math.Abs(u) And Math.Abs(t) >= Math.Abs(v) Then
                            ' Same system with t as divisor; the z column now carries the 1, u, v,
                            ' t terms.
                            a(1, 4) = t * Wa - WZ
                            a(1, 2) = WX - u / t * WZ
                            a(1, 3) = WY - v / t * WZ
                            a(1, 1) = 1 + Wm * WZ / t
                            a(2, 4) = t * WX - WXZ
                            a(2, 2) = WXX - u / t * WXZ
                            a(2, 3) = WXY - v / t * WXZ
                            a(2, 1) = u + Wm * WXZ / t
                            a(3, 4) = t * WY - WYZ
                            a(3, 2) = WXY - u / t * WYZ
                            a(3, 3) = WYY - v / t * WYZ
                            a(3, 1) = v + Wm * WYZ / t
                            a(4, 4) = t * WZ - WZZ
                            a(4, 2) = WXZ - u / t * WZZ
                            a(4, 3) = WYZ - v / t * WZZ
                            a(4, 1) = t + Wm * WZZ / t

                            b(1) = t * WF - Fm * WZ
                            b(2) = t * WXF - Fm * WXZ
                            b(3) = t * WYF - Fm * WYZ
                            b(4) = t * WZF - Fm * WZZ
                        End If

                        ' Column 4, the node value, sits last (nn = 4) so it is the unknown read
                        ' as b(nn) / a(nn, nn) after Gauss().
                        Gauss()

                        F(i, j, k) = b(nn) / a(nn, nn)
' Exact hits jump here past the solve and leave the If.
line:
                    ElseIf CheckBox1.Checked And Wm = 0 Then
                        ' α = 0 and a point on the node: its weight is infinite, so it gives the value.
                        F(i, j, k) = Fm
                    ElseIf CheckBox1.Checked Then

                        ' Checked: weighted least-squares plane with the nearest sample at weight
                        ' 1/Wm; every row is multiplied by Wm, so that sample enters with weight 1
                        ' and the rest with Wn·Wm. E.g. α = 0, s = 1, Rm = 0.5 and another sample
                        ' at R = 1 give Wm = 0.25 and scaled weights 1 and 0.25, the same 4 : 1
                        ' ratio as 4 and 1.
                        a(1, 4) = 1 + Wa * Wm
                        a(1, 2) = u + WX * Wm
                        a(1, 3) = v + WY * Wm
                        a(1, 1) = t + WZ * Wm
                        a(2, 4) = u + WX * Wm
                        a(2, 2) = u ^ 2 + WXX * Wm
                        a(2, 3) = u * v + WXY * Wm
                        a(2, 1) = u * t + WXZ * Wm
                        a(3, 4) = v + WY * Wm
                        a(3, 2) = u * v + WXY * Wm
                        a(3, 3) = v ^ 2 + WYY * Wm
                        a(3, 1) = v * t + WYZ * Wm
                        a(4, 4) = t + WZ * Wm
                        a(4, 2) = u * t + WXZ * Wm
                        a(4, 3) = v * t + WYZ * Wm
                        a(4, 1) = t ^ 2 + WZZ * Wm

                        ' Weighted sums of the value times 1, u, v, t in the same scaling; column
                        ' 4 is again the node value.
                        b(1) = Fm + WF * Wm
                        b(2) = u * Fm + WXF * Wm
                        b(3) = v * Fm + WYF * Wm
                        b(4) = t * Fm + WZF * Wm

                        Gauss()

                        F(i, j, k) = b(nn) / a(nn, nn)

                    End If

                Next

            Next

            ' Set once per X slice; i / Nx * 100 is a Double converted to the bar's integer Value,
            ' reaching 100 when i = Nx.
            Form2.ProgressBar1.Value = i / Nx * 100

        Next

    End Sub

End Class
