' Estimates a value F(i, j, k) at every node of an Nx by Ny by Nz grid from scattered points Xp,
' Yp, Zp with values Fp. It fits a quadratic in the offsets from the node, using inverse-distance
' weights 1/(R² + α²)^s. The point whose index is Rmin(i, j, k) is held apart as point m, and
' CheckBox1 decides how m enters the fit. When checked, m simply joins ordinary weighted
' least-squares normal equations. When unchecked, m's value is built into the system by
' eliminating the term of the axis with the largest offset. Calc_R must run first to supply R and
' Rmin, and Gauss_Jordan solves the shared 10×10 a and b in place.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " 重み付き"
    ''' <summary>
    '''重み付き内外挿によりブロックの値を求める
    ''' </summary>
    Private Sub Weight_2Dhokan()

        '--------------------------------------------------
        '補間データ格納配列をつくる
        ReDim F(Nx, Ny, Nz)
        nn = 10
        α = Val(αT.Text)
        'g値を探すときのsのもとを取得
        s = Val(sT.Text)

        ' Calc_R runs before the grid loop because the loop reads R(n, i, j, k) as the distance
        ' from point n to the node and Rmin(i, j, k) as a point index. α and s were just parsed
        ' with Val, which takes the leading number of the text and ignores anything after it.
        Call Calc_R() '内外差比判定用計算

        ' F was reallocated above without Preserve, so results from an earlier run are discarded.
        ' The loops start at 1, so index 0 of each dimension is never filled here.
        For i = 1 To Nx
            For j = 1 To Ny
                For k = 1 To Nz
                    '重み付き平均を求める（i,j,kの値を用いる）
                    'Thissetを設定P351
                    Wa = 0#
                    ' These sums are not declared in this method, so they keep their values from
                    ' the previous node and must be zeroed first. Each name lists the offsets
                    ' multiplied together. For example WXXY = Σ Wn·dx²·dy with dx = Xp(n) − X(i),
                    ' dy = Yp(n) − Y(j), dz = Zp(n) − Z(k). Wa is Σ Wn.
                    WX = 0#
                    WY = 0#
                    WZ = 0#
                    WXY = 0#
                    WYZ = 0#
                    WXZ = 0#
                    WXX = 0#
                    WYY = 0#
                    WZZ = 0#
                    WXXY = 0#
                    WXYZ = 0#
                    WXXZ = 0#
                    WXXX = 0#
                    WXYY = 0#
                    WXZZ = 0#
                    WYYZ = 0#
                    WYYY = 0#
                    WYZZ = 0#
                    WZZZ = 0#
                    '4次追加
                    WXXYY = 0#
                    ' Fourth-order sums are needed only where two quadratic basis terms multiply,
                    ' e.g. (dx·dy)·(dx·dy) gives WXXYY and dx²·dx² gives WXXXX.
                    WXYYZ = 0#
                    WXXYZ = 0#
                    WXXXY = 0#
                    WXYYY = 0#
                    WXYZZ = 0#
                    WYYZZ = 0#
                    WYYYZ = 0#
                    WYZZZ = 0#
                    WXXZZ = 0#
                    WXXXZ = 0#
                    WXZZZ = 0#
                    WXXXX = 0#
                    WYYYY = 0#
                    WZZZZ = 0#
                    ' The F-weighted sums go up to second order, one for each of the ten basis
                    ' terms, and they become the right-hand sides of the systems below.
                    WF = 0#
                    WXF = 0#
                    WYF = 0#
                    WZF = 0#
                    WXYF = 0#
                    WYZF = 0#
                    WXZF = 0#
                    WXXF = 0#
                    WYYF = 0#
                    WZZF = 0#

                    ' Each data point goes one of two ways. The point whose index equals Rmin(i,
                    ' j, k) is stored as point m, and every other point is added into the sums, so
                    ' m never appears in them. If no n matches, Rm, u, v, t, Fm and Wm keep the
                    ' values they had at the previous node.
                    For n = 1 To idmax
                        If Rmin(i, j, k) - n = 0 Then
                            ' Wm is (Rm² + α²)^s, which is the reciprocal of the weight the other
                            ' points receive, not the weight itself. Example: α = 0, s = 1, Rm = 2
                            ' gives Wm = 4, where the matching weight would be 0.25. u, v and t
                            ' are m's offsets from the node and serve below as the basis terms
                            ' evaluated at m.
                            Rm = R(Rmin(i, j, k), i, j, k)
                            Xm = Xp(n) : Ym = Yp(n) : Zm = Zp(n) : Fm = Fp(n)
                            Wm = (Rm ^ 2 + α ^ 2) ^ s
                            u = Xm - X(i) : v = Ym - Y(j) : t = Zm - Z(k)

                        Else
                            ' Example: R = 3, α = 1, s = 1 gives Wn = 1/(9 + 1) = 0.1, so nearer
                            ' points weigh more, and a larger s sharpens that. This is Double
                            ' arithmetic, so a zero denominator yields Infinity instead of raising
                            ' an error.
                            Wn = 1 / ((R(n, i, j, k) ^ 2 + α ^ 2) ^ s) '距離による重み（求めたいk番目を含める）
                            Wa = Wa + Wn
                            ' All products below are moments of the ten basis terms used by both
                            ' systems, in this column order: 1, dx, dy, dz, dx·dy, dy·dz, dx·dz,
                            ' dx², dy², dz².
                            WX = WX + Wn * (Xp(n) - X(i))
                            WY = WY + Wn * (Yp(n) - Y(j))
                            WZ = WZ + Wn * (Zp(n) - Z(k))
                            WXY = WXY + Wn * (Xp(n) - X(i)) * (Yp(n) - Y(j))
                            WYZ = WYZ + Wn * (Yp(n) - Y(j)) * (Zp(n) - Z(k))
                            WXZ = WXZ + Wn * (Zp(n) - Z(k)) * (Xp(n) - X(i))
                            WXX = WXX + Wn * (Xp(n) - X(i)) ^ 2
                            WYY = WYY + Wn * (Yp(n) - Y(j)) ^ 2
                            WZZ = WZZ + Wn * (Zp(n) - Z(k)) ^ 2
                            WXXY = WXXY + Wn * (Xp(n) - X(i)) ^ 2 * (Yp(n) - Y(j))
                            WXYZ = WXYZ + Wn * (Xp(n) - X(i)) * (Yp(n) - Y(j)) * (Zp(n) - Z(k))
                            WXXZ = WXXZ + Wn * (Xp(n) - X(i)) ^ 2 * (Zp(n) - Z(k))
                            WXXX = WXXX + Wn * (Xp(n) - X(i)) ^ 3
                            WXYY = WXYY + Wn * (Xp(n) - X(i)) * (Yp(n) - Y(j)) ^ 2
                            WXZZ = WXZZ + Wn * (Xp(n) - X(i)) * (Zp(n) - Z(k)) ^ 2
                            WYYZ = WYYZ + Wn * (Yp(n) - Y(j)) ^ 2 * (Zp(n) - Z(k))
                            WYYY = WYYY + Wn * (Yp(n) - Y(j)) ^ 3
                            WYZZ = WYZZ + Wn * (Yp(n) - Y(j)) * (Zp(n) - Z(k)) ^ 2
                            WZZZ = WZZZ + Wn * (Zp(n) - Z(k)) ^ 3
                            '4次追加
                            WXXYY = WXXYY + Wn * (Xp(n) - X(i)) ^ 2 * (Yp(n) - Y(j)) ^ 2
                            WXYYZ = WXYYZ + Wn * (Xp(n) - X(i)) * (Yp(n) - Y(j)) ^ 2 * (Zp(n) - Z(k))
                            WXXYZ = WXXYZ + Wn * (Xp(n) - X(i)) ^ 2 * (Yp(n) - Y(j)) * (Zp(n) - Z(k))
                            WXXXY = WXXXY + Wn * (Xp(n) - X(i)) ^ 3 * (Yp(n) - Y(j))
                            WXYYY = WXYYY + Wn * (Xp(n) - X(i)) * (Yp(n) - Y(j)) ^ 3
                            WXYZZ = WXYZZ + Wn * (Xp(n) - X(i)) * (Yp(n) - Y(j)) * (Zp(n) - Z(k)) ^ 2
                            WYYZZ = WYYZZ + Wn * (Yp(n) - Y(j)) ^ 2 * (Zp(n) - Z(k)) ^ 2
                            WYYYZ = WYYYZ + Wn * (Yp(n) - Y(j)) ^ 3 * (Zp(n) - Z(k))
                            WYZZZ = WYZZZ + Wn * (Yp(n) - Y(j)) * (Zp(n) - Z(k)) ^ 3
                            WXXZZ = WXXZZ + Wn * (Xp(n) - X(i)) ^ 2 * (Zp(n) - Z(k)) ^ 2
                            WXXXZ = WXXXZ + Wn * (Xp(n) - X(i)) ^ 3 * (Zp(n) - Z(k))
                            WXZZZ = WXZZZ + Wn * (Xp(n) - X(i)) * (Zp(n) - Z(k)) ^ 3
                            WXXXX = WXXXX + Wn * (Xp(n) - X(i)) ^ 4
                            WYYYY = WYYYY + Wn * (Yp(n) - Y(j)) ^ 4
                            WZZZZ = WZZZZ + Wn * (Zp(n) - Z(k)) ^ 4
                            WF = WF + Wn * Fp(n)
                            WXF = WXF + Wn * (Xp(n) - X(i)) * Fp(n)
                            WYF = WYF + Wn * (Yp(n) - Y(j)) * Fp(n)
                            WZF = WZF + Wn * (Zp(n) - Z(k)) * Fp(n)
                            WXYF = WXYF + Wn * (Xp(n) - X(i)) * (Yp(n) - Y(j)) * Fp(n)
                            WYZF = WYZF + Wn * (Yp(n) - Y(j)) * (Zp(n) - Z(k)) * Fp(n)
                            WXZF = WXZF + Wn * (Xp(n) - X(i)) * (Zp(n) - Z(k)) * Fp(n)
                            WXXF = WXXF + Wn * (Xp(n) - X(i)) ^ 2 * Fp(n)
                            WYYF = WYYF + Wn * (Yp(n) - Y(j)) ^ 2 * Fp(n)
                            WZZF = WZZF + Wn * (Zp(n) - Z(k)) ^ 2 * Fp(n)
                        End If
                    Next n

                    ' Unchecked, point m is worked into an eliminated system, or copied when it
                    ' sits on the node. Checked, the code first takes Fm when Wm = 0 and otherwise
                    ' builds plain normal equations.
                    If CheckBox1.Checked = False Then
                        ' Exact zero on all three offsets means point m lies exactly on the node,
                        ' so its own value is used and no system is solved. A point that is merely
                        ' very close still goes through the elimination below.
                        If u = 0 And v = 0 And t = 0 Then '外分なら
                            F(i, j, k) = Fm
                        Else

                            ' The branch divides by the offset of largest magnitude. Ties go to u,
                            ' then v, so the t branch runs only when |t| is strictly largest. The
                            ' offsets are not all zero here, so the divisor is never zero.
                            ' Example: u = 0, v = −3, t = 2 selects the v branch and never divides
                            ' by u.
                            If Math.Abs(u) >= Math.Abs(v) And Math.Abs(u) >= Math.Abs(t) Then
                                'uで除する演算が分母でのゼロ除算を招いてしまう。
                                '分母が最大になる数値を用いる

                                a(2, 1) = u * Wa - WX
                                ' The second index of a is the column and the first is the
                                ' equation. In this branch equation 2 tests against the constant
                                ' term and equation 1 tests against dx, while equations 3 to 10
                                ' follow the basis order. Column 1 holds Σ Wn·φr·(u − dx) for test
                                ' term φr. Example: a(2, 1) = u·Wa − WX.
                                a(1, 1) = u * WX - WXX
                                a(3, 1) = u * WY - WXY
                                a(4, 1) = u * WZ - WXZ
                                a(5, 1) = u * WXY - WXXY
                                a(6, 1) = u * WYZ - WXYZ
                                a(7, 1) = u * WXZ - WXXZ
                                a(8, 1) = u * WXX - WXXX
                                a(9, 1) = u * WYY - WXYY
                                a(10, 1) = u * WZZ - WXZZ
                                ' Column 2, the position of the dx coefficient, is the only column
                                ' that mixes point m's own terms with Wm. It holds φr(m) + Wm·Σ
                                ' Wn·φr·dx/u. Example: for the constant equation this is 1 +
                                ' Wm·WX/u, and for the dx equation it is u + Wm·WXX/u.
                                a(2, 2) = 1 + Wm * WX / u
                                a(1, 2) = u + Wm * WXX / u
                                a(3, 2) = v + Wm * WXY / u
                                a(4, 2) = t + Wm * WXZ / u
                                a(5, 2) = u * v + Wm * WXXY / u
                                a(6, 2) = v * t + Wm * WXYZ / u
                                a(7, 2) = u * t + Wm * WXXZ / u
                                a(8, 2) = u ^ 2 + Wm * WXXX / u
                                a(9, 2) = v ^ 2 + Wm * WXYY / u
                                a(10, 2) = t ^ 2 + Wm * WXZZ / u
                                ' Columns 3 to 10 share one pattern: Σ Wn·φr·(φc − φc(m)·dx/u).
                                ' This expresses the dx coefficient through point m's value and
                                ' removes it from the other columns. For column 3, φc(m)/u is v/u.
                                a(2, 3) = WY - v / u * WX
                                a(1, 3) = WXY - v / u * WXX
                                a(3, 3) = WYY - v / u * WXY
                                a(4, 3) = WYZ - v / u * WXZ
                                a(5, 3) = WXYY - v / u * WXXY
                                a(6, 3) = WYYZ - v / u * WXYZ
                                a(7, 3) = WXYZ - v / u * WXXZ
                                a(8, 3) = WXXY - v / u * WXXX
                                a(9, 3) = WYYY - v / u * WXYY
                                a(10, 3) = WYZZ - v / u * WXZZ
                                a(2, 4) = WZ - t / u * WX
                                a(1, 4) = WXZ - t / u * WXX
                                a(3, 4) = WYZ - t / u * WXY
                                a(4, 4) = WZZ - t / u * WXZ
                                a(5, 4) = WXYZ - t / u * WXXY
                                a(6, 4) = WYZZ - t / u * WXYZ
                                a(7, 4) = WXZZ - t / u * WXXZ
                                a(8, 4) = WXXZ - t / u * WXXX
                                a(9, 4) = WYYZ - t / u * WXYY
                                a(10, 4) = WZZZ - t / u * WXZZ
                                ' For column 5, φc(m) = u·v, so φc(m)/u reduces to v and no
                                ' division is left. Example: a(2, 5) = WXY − v·WX.
                                a(2, 5) = WXY - v * WX
                                a(1, 5) = WXXY - v * WXX
                                a(3, 5) = WXYY - v * WXY
                                a(4, 5) = WXYZ - v * WXZ
                                a(5, 5) = WXXYY - v * WXXY
                                a(6, 5) = WXYYZ - v * WXYZ
                                a(7, 5) = WXXYZ - v * WXXZ
                                a(8, 5) = WXXXY - v * WXXX
                                a(9, 5) = WXYYY - v * WXYY
                                a(10, 5) = WXYZZ - v * WXZZ
                                ' For column 6, φc(m) = v·t does not contain u, so the factor
                                ' stays v·t/u.
                                a(2, 6) = WYZ - v * t / u * WX
                                a(1, 6) = WXYZ - v * t / u * WXX
                                a(3, 6) = WYYZ - v * t / u * WXY
                                a(4, 6) = WYZZ - v * t / u * WXZ
                                a(5, 6) = WXYYZ - v * t / u * WXXY
                                a(6, 6) = WYYZZ - v * t / u * WXYZ
                                a(7, 6) = WXYZZ - v * t / u * WXXZ
                                a(8, 6) = WXXYZ - v * t / u * WXXX
                                a(9, 6) = WYYYZ - v * t / u * WXYY
                                a(10, 6) = WYZZZ - v * t / u * WXZZ
                                a(2, 7) = WXZ - t * WX
                                a(1, 7) = WXXZ - t * WXX
                                a(3, 7) = WXYZ - t * WXY
                                a(4, 7) = WXZZ - t * WXZ
                                a(5, 7) = WXXYZ - t * WXXY
                                a(6, 7) = WXYZZ - t * WXYZ
                                a(7, 7) = WXXZZ - t * WXXZ
                                a(8, 7) = WXXXZ - t * WXXX
                                a(9, 7) = WXYYZ - t * WXYY
                                a(10, 7) = WXZZZ - t * WXZZ
                                ' For column 8, φc(m) = u², so the factor reduces to u. Example:
                                ' a(8, 8) = WXXXX − u·WXXX.
                                a(2, 8) = WXX - u * WX
                                a(1, 8) = WXXX - u * WXX
                                a(3, 8) = WXXY - u * WXY
                                a(4, 8) = WXXZ - u * WXZ
                                a(5, 8) = WXXXY - u * WXXY
                                a(6, 8) = WXXYZ - u * WXYZ
                                a(7, 8) = WXXXZ - u * WXXZ
                                a(8, 8) = WXXXX - u * WXXX
                                a(9, 8) = WXXYY - u * WXYY
                                a(10, 8) = WXXZZ - u * WXZZ
                                ' Columns 9 and 10 hold squares of the other axes, v² and t², and
                                ' both still divide by u.
                                a(2, 9) = WYY - v ^ 2 / u * WX
                                a(1, 9) = WXYY - v ^ 2 / u * WXX
                                a(3, 9) = WYYY - v ^ 2 / u * WXY
                                a(4, 9) = WYYZ - v ^ 2 / u * WXZ
                                a(5, 9) = WXYYY - v ^ 2 / u * WXXY
                                a(6, 9) = WYYYZ - v ^ 2 / u * WXYZ
                                a(7, 9) = WXYYZ - v ^ 2 / u * WXXZ
                                a(8, 9) = WXXYY - v ^ 2 / u * WXXX
                                a(9, 9) = WYYYY - v ^ 2 / u * WXYY
                                a(10, 9) = WYYZZ - v ^ 2 / u * WXZZ
                                a(2, 10) = WZZ - t ^ 2 / u * WX
                                a(1, 10) = WXZZ - t ^ 2 / u * WXX
                                a(3, 10) = WYZZ - t ^ 2 / u * WXY
                                a(4, 10) = WZZZ - t ^ 2 / u * WXZ
                                a(5, 10) = WXYZZ - t ^ 2 / u * WXXY
                                a(6, 10) = WYZZZ - t ^ 2 / u * WXYZ
                                a(7, 10) = WXZZZ - t ^ 2 / u * WXXZ
                                a(8, 10) = WXXZZ - t ^ 2 / u * WXXX
                                a(9, 10) = WYYZZ - t ^ 2 / u * WXYY
                                a(10, 10) = WZZZZ - t ^ 2 / u * WXZZ

                                ' Each right side is u·Σ Wn·φr·Fp − Fm·Σ Wn·φr·dx, with the same
                                ' equation order as the rows above. This is where point m's value
                                ' enters the system. Example: b(2) = u·WF − Fm·WX.
                                b(2) = u * WF - Fm * WX
                                b(1) = u * WXF - Fm * WXX
                                b(3) = u * WYF - Fm * WXY
                                b(4) = u * WZF - Fm * WXZ
                                b(5) = u * WXYF - Fm * WXXY
                                b(6) = u * WYZF - Fm * WXYZ
                                b(7) = u * WXZF - Fm * WXXZ
                                b(8) = u * WXXF - Fm * WXXX
                                b(9) = u * WYYF - Fm * WXYY
                                b(10) = u * WZZF - Fm * WXZZ

                            ElseIf Math.Abs(v) >= Math.Abs(u) And Math.Abs(v) >= Math.Abs(t) Then
                                ' This branch repeats the construction with dy as the eliminated
                                ' axis. Equation 3 tests the constant term and equation 1 tests
                                ' dy, and column 3 is the one carrying Wm. Column 1 is Σ Wn·φr·(v
                                ' − dy), and every division is by v.
                                a(3, 1) = v * Wa - WY
                                a(2, 1) = v * WX - WXY
                                a(1, 1) = v * WY - WYY
                                a(4, 1) = v * WZ - WYZ
                                a(5, 1) = v * WXY - WXYY
                                a(6, 1) = v * WYZ - WYYZ
                                a(7, 1) = v * WXZ - WXYZ
                                a(8, 1) = v * WXX - WXXY
                                a(9, 1) = v * WYY - WYYY
                                a(10, 1) = v * WZZ - WYZZ
                                ' The dx column now becomes WX − (u/v)·WY for the constant
                                ' equation, following Σ Wn·φr·(φc − φc(m)·dy/v).
                                a(3, 2) = WX - u / v * WY
                                a(2, 2) = WXX - u / v * WXY
                                a(1, 2) = WXY - u / v * WYY
                                a(4, 2) = WXZ - u / v * WYZ
                                a(5, 2) = WXXY - u / v * WXYY
                                a(6, 2) = WXYZ - u / v * WYYZ
                                a(7, 2) = WXXZ - u / v * WXYZ
                                a(8, 2) = WXXX - u / v * WXXY
                                a(9, 2) = WXYY - u / v * WYYY
                                a(10, 2) = WXZZ - u / v * WYZZ
                                ' The Wm column is φr(m) + Wm·Σ Wn·φr·dy/v. Example: 1 + Wm·WY/v
                                ' for the constant equation, and v + Wm·WYY/v for the dy equation.
                                a(3, 3) = 1 + Wm * WY / v
                                a(2, 3) = u + Wm * WXY / v
                                a(1, 3) = v + Wm * WYY / v
                                a(4, 3) = t + Wm * WYZ / v
                                a(5, 3) = u * v + Wm * WXYY / v
                                a(6, 3) = v * t + Wm * WYYZ / v
                                a(7, 3) = u * t + Wm * WXYZ / v
                                a(8, 3) = u ^ 2 + Wm * WXXY / v
                                a(9, 3) = v ^ 2 + Wm * WYYY / v
                                a(10, 3) = t ^ 2 + Wm * WYZZ / v
                                a(3, 4) = WZ - t / v * WY
                                a(2, 4) = WXZ - t / v * WXY
                                a(1, 4) = WYZ - t / v * WYY
                                a(4, 4) = WZZ - t / v * WYZ
                                a(5, 4) = WXYZ - t / v * WXYY
                                a(6, 4) = WYZZ - t / v * WYYZ
                                a(7, 4) = WXZZ - t / v * WXYZ
                                a(8, 4) = WXXZ - t / v * WXXY
                                a(9, 4) = WYYZ - t / v * WYYY
                                a(10, 4) = WZZZ - t / v * WYZZ
                                ' Here u·v/v reduces to u, so column 5 carries no division.
                                a(3, 5) = WXY - u * WY
                                a(2, 5) = WXXY - u * WXY
                                a(1, 5) = WXYY - u * WYY
                                a(4, 5) = WXYZ - u * WYZ
                                a(5, 5) = WXXYY - u * WXYY
                                a(6, 5) = WXYYZ - u * WYYZ
                                a(7, 5) = WXXYZ - u * WXYZ
                                a(8, 5) = WXXXY - u * WXXY
                                a(9, 5) = WXYYY - u * WYYY
                                a(10, 5) = WXYZZ - u * WYZZ
                                ' Likewise v·t/v reduces to t for column 6, while column 7 keeps
                                ' u·t/v because u·t has no v factor.
                                a(3, 6) = WYZ - t * WY
                                a(2, 6) = WXYZ - t * WXY
                                a(1, 6) = WYYZ - t * WYY
                                a(4, 6) = WYZZ - t * WYZ
                                a(5, 6) = WXYYZ - t * WXYY
                                a(6, 6) = WYYZZ - t * WYYZ
                                a(7, 6) = WXYZZ - t * WXYZ
                                a(8, 6) = WXXYZ - t * WXXY
                                a(9, 6) = WYYYZ - t * WYYY
                                a(10, 6) = WYZZZ - t * WYZZ
                                a(3, 7) = WXZ - u * t / v * WY
                                a(2, 7) = WXXZ - u * t / v * WXY
                                a(1, 7) = WXYZ - u * t / v * WYY
                                a(4, 7) = WXZZ - u * t / v * WYZ
                                a(5, 7) = WXXYZ - u * t / v * WXYY
                                a(6, 7) = WXYZZ - u * t / v * WYYZ
                                a(7, 7) = WXXZZ - u * t / v * WXYZ
                                a(8, 7) = WXXXZ - u * t / v * WXXY
                                a(9, 7) = WXYYZ - u * t / v * WYYY
                                a(10, 7) = WXZZZ - u * t / v * WYZZ
                                a(3, 8) = WXX - u ^ 2 / v * WY
                                a(2, 8) = WXXX - u ^ 2 / v * WXY
                                a(1, 8) = WXXY - u ^ 2 / v * WYY
                                a(4, 8) = WXXZ - u ^ 2 / v * WYZ
                                a(5, 8) = WXXXY - u ^ 2 / v * WXYY
                                a(6, 8) = WXXYZ - u ^ 2 / v * WYYZ
                                a(7, 8) = WXXXZ - u ^ 2 / v * WXYZ
                                a(8, 8) = WXXXX - u ^ 2 / v * WXXY
                                a(9, 8) = WXXYY - u ^ 2 / v * WYYY
                                a(10, 8) = WXXZZ - u ^ 2 / v * WYZZ
                                ' Column 9 uses v²/v = v. Example: a(9, 9) = WYYYY − v·WYYY.
                                a(3, 9) = WYY - v * WY
                                a(2, 9) = WXYY - v * WXY
                                a(1, 9) = WYYY - v * WYY
                                a(4, 9) = WYYZ - v * WYZ
                                a(5, 9) = WXYYY - v * WXYY
                                a(6, 9) = WYYYZ - v * WYYZ
                                a(7, 9) = WXYYZ - v * WXYZ
                                a(8, 9) = WXXYY - v * WXXY
                                a(9, 9) = WYYYY - v * WYYY
                                a(10, 9) = WYYZZ - v * WYZZ
                                a(3, 10) = WZZ - t ^ 2 / v * WY
                                a(2, 10) = WXZZ - t ^ 2 / v * WXY
                                a(1, 10) = WYZZ - t ^ 2 / v * WYY
                                a(4, 10) = WZZZ - t ^ 2 / v * WYZ
                                a(5, 10) = WXYZZ - t ^ 2 / v * WXYY
                                a(6, 10) = WYZZZ - t ^ 2 / v * WYYZ
                                a(7, 10) = WXZZZ - t ^ 2 / v * WXYZ
                                a(8, 10) = WXXZZ - t ^ 2 / v * WXXY
                                a(9, 10) = WYYZZ - t ^ 2 / v * WYYY
                                a(10, 10) = WZZZZ - t ^ 2 / v * WYZZ

                                ' The right sides are v·Σ Wn·φr·Fp − Fm·Σ Wn·φr·dy. Example: b(3)
                                ' = v·WF − Fm·WY.
                                b(3) = v * WF - Fm * WY
                                b(2) = v * WXF - Fm * WXY
                                b(1) = v * WYF - Fm * WYY
                                b(4) = v * WZF - Fm * WYZ
                                b(5) = v * WXYF - Fm * WXYY
                                b(6) = v * WYZF - Fm * WYYZ
                                b(7) = v * WXZF - Fm * WXYZ
                                b(8) = v * WXXF - Fm * WXXY
                                b(9) = v * WYYF - Fm * WYYY
                                b(10) = v * WZZF - Fm * WYZZ

                            ElseIf Math.Abs(t) >= Math.Abs(u) And Math.Abs(t) >= Math.Abs(v) Then

                                ' Here dz is the eliminated axis, with equation 4 testing the
                                ' constant and equation 1 testing dz, and column 4 carrying Wm.
                                ' Since one of the three branches always runs, all 100 entries of
                                ' a and all 10 of b are rewritten for every node that reaches a
                                ' solve.
                                a(4, 1) = t * Wa - WZ
                                a(2, 1) = t * WX - WXZ
                                a(3, 1) = t * WY - WYZ
                                a(1, 1) = t * WZ - WZZ
                                a(5, 1) = t * WXY - WXYZ
                                a(6, 1) = t * WYZ - WYZZ
                                a(7, 1) = t * WXZ - WXZZ
                                a(8, 1) = t * WXX - WXXZ
                                a(9, 1) = t * WYY - WYYZ
                                a(10, 1) = t * WZZ - WZZZ
                                ' Columns 2 and 3 take u/t and v/t, following Σ Wn·φr·(φc −
                                ' φc(m)·dz/t).
                                a(4, 2) = WX - u / t * WZ
                                a(2, 2) = WXX - u / t * WXZ
                                a(3, 2) = WXY - u / t * WYZ
                                a(1, 2) = WXZ - u / t * WZZ
                                a(5, 2) = WXXY - u / t * WXYZ
                                a(6, 2) = WXYZ - u / t * WYZZ
                                a(7, 2) = WXXZ - u / t * WXZZ
                                a(8, 2) = WXXX - u / t * WXXZ
                                a(9, 2) = WXYY - u / t * WYYZ
                                a(10, 2) = WXZZ - u / t * WZZZ
                                a(4, 3) = WY - v / t * WZ
                                a(2, 3) = WXY - v / t * WXZ
                                a(3, 3) = WYY - v / t * WYZ
                                a(1, 3) = WYZ - v / t * WZZ
                                a(5, 3) = WXYY - v / t * WXYZ
                                a(6, 3) = WYYZ - v / t * WYZZ
                                a(7, 3) = WXYZ - v / t * WXZZ
                                a(8, 3) = WXXY - v / t * WXXZ
                                a(9, 3) = WYYY - v / t * WYYZ
                                a(10, 3) = WYZZ - v / t * WZZZ
                                ' The Wm column is φr(m) + Wm·Σ Wn·φr·dz/t. Example: 1 + Wm·WZ/t
                                ' for the constant equation.
                                a(4, 4) = 1 + Wm * WZ / t
                                a(2, 4) = u + Wm * WXZ / t
                                a(3, 4) = v + Wm * WYZ / t
                                a(1, 4) = t + Wm * WZZ / t
                                a(5, 4) = u * v + Wm * WXYZ / t
                                a(6, 4) = v * t + Wm * WYZZ / t
                                a(7, 4) = u * t + Wm * WXZZ / t
                                a(8, 4) = u ^ 2 + Wm * WXXZ / t
                                a(9, 4) = v ^ 2 + Wm * WYYZ / t
                                a(10, 4) = t ^ 2 + Wm * WZZZ / t
                                ' Column 5 keeps u·v/t because u·v has no t factor.
                                a(4, 5) = WXY - u * v / t * WZ
                                a(2, 5) = WXXY - u * v / t * WXZ
                                a(3, 5) = WXYY - u * v / t * WYZ
                                a(1, 5) = WXYZ - u * v / t * WZZ
                                a(5, 5) = WXXYY - u * v / t * WXYZ
                                a(6, 5) = WXYYZ - u * v / t * WYZZ
                                a(7, 5) = WXXYZ - u * v / t * WXZZ
                                a(8, 5) = WXXXY - u * v / t * WXXZ
                                a(9, 5) = WXYYY - u * v / t * WYYZ
                                a(10, 5) = WXYZZ - u * v / t * WZZZ
                                ' Columns 6 and 7 reduce to v and u, because v·t/t = v and u·t/t =
                                ' u.
                                a(4, 6) = WYZ - v * WZ
                                a(2, 6) = WXYZ - v * WXZ
                                a(3, 6) = WYYZ - v * WYZ
                                a(1, 6) = WYZZ - v * WZZ
                                a(5, 6) = WXYYZ - v * WXYZ
                                a(6, 6) = WYYZZ - v * WYZZ
                                a(7, 6) = WXYZZ - v * WXZZ
                                a(8, 6) = WXXYZ - v * WXXZ
                                a(9, 6) = WYYYZ - v * WYYZ
                                a(10, 6) = WYZZZ - v * WZZZ
                                a(4, 7) = WXZ - u * WZ
                                a(2, 7) = WXXZ - u * WXZ
                                a(3, 7) = WXYZ - u * WYZ
                                a(1, 7) = WXZZ - u * WZZ
                                a(5, 7) = WXXYZ - u * WXYZ
                                a(6, 7) = WXYZZ - u * WYZZ
                                a(7, 7) = WXXZZ - u * WXZZ
                                a(8, 7) = WXXXZ - u * WXXZ
                                a(9, 7) = WXYYZ - u * WYYZ
                                a(10, 7) = WXZZZ - u * WZZZ
                                a(4, 8) = WXX - u ^ 2 / t * WZ
                                a(2, 8) = WXXX - u ^ 2 / t * WXZ
                                a(3, 8) = WXXY - u ^ 2 / t * WYZ
                                a(1, 8) = WXXZ - u ^ 2 / t * WZZ
                                a(5, 8) = WXXXY - u ^ 2 / t * WXYZ
                                a(6, 8) = WXXYZ - u ^ 2 / t * WYZZ
                                a(7, 8) = WXXXZ - u ^ 2 / t * WXZZ
                                a(8, 8) = WXXXX - u ^ 2 / t * WXXZ
                                a(9, 8) = WXXYY - u ^ 2 / t * WYYZ
                                a(10, 8) = WXXZZ - u ^ 2 / t * WZZZ
                                a(4, 9) = WYY - v ^ 2 / t * WZ
                                a(2, 9) = WXYY - v ^ 2 / t * WXZ
                                a(3, 9) = WYYY - v ^ 2 / t * WYZ
                                a(1, 9) = WYYZ - v ^ 2 / t * WZZ
                                a(5, 9) = WXYYY - v ^ 2 / t * WXYZ
                                a(6, 9) = WYYYZ - v ^ 2 / t * WYZZ
                                a(7, 9) = WXYYZ - v ^ 2 / t * WXZZ
                                a(8, 9) = WXXYY - v ^ 2 / t * WXXZ
                                a(9, 9) = WYYYY - v ^ 2 / t * WYYZ
                                a(10, 9) = WYYZZ - v ^ 2 / t * WZZZ
                                ' Column 10 uses t²/t = t. Example: a(4, 10) = WZZ − t·WZ.
                                a(4, 10) = WZZ - t * WZ
                                a(2, 10) = WXZZ - t * WXZ
                                a(3, 10) = WYZZ - t * WYZ
                                a(1, 10) = WZZZ - t * WZZ
                                a(5, 10) = WXYZZ - t * WXYZ
                                a(6, 10) = WYZZZ - t * WYZZ
                                a(7, 10) = WXZZZ - t * WXZZ
                                a(8, 10) = WXXZZ - t * WXXZ
                                a(9, 10) = WYYZZ - t * WYYZ
                                a(10, 10) = WZZZZ - t * WZZZ

                                ' The right sides are t·Σ Wn·φr·Fp − Fm·Σ Wn·φr·dz. Example: b(4)
                                ' = t·WF − Fm·WZ.
                                b(4) = t * WF - Fm * WZ
                                b(2) = t * WXF - Fm * WXZ
                                b(3) = t * WYF - Fm * WYZ
                                b(1) = t * WZF - Fm * WZZ
                                b(5) = t * WXYF - Fm * WXYZ
                                b(6) = t * WYZF - Fm * WYZZ
                                b(7) = t * WXZF - Fm * WXZZ
                                b(8) = t * WXXF - Fm * WXXZ
                                b(9) = t * WYYF - Fm * WYYZ
                                b(10) = t * WZZF - Fm * WZZZ
                            End If
                            ' Gauss_Jordan takes no arguments, so it works on the shared a and b,
                            ' and the node value is read back from b(1) afterwards.
                            Call Gauss_Jordan()
                            ' This value is stored only for the node currently being computed. a
                            ' and b are rebuilt from scratch for the next node.
                            F(i, j, k) = b(1)
                        End If
                    ElseIf CheckBox1.Checked = True And Wm = 0 Then
                        ' α = 0 and a point on the node: its weight is infinite, so it gives the value.
                        F(i, j, k) = Fm
                    ElseIf CheckBox1.Checked = True Then
                        '通常の2次元のHokan計算
                        a(1, 1) = 1 + Wa * Wm
                        ' These are the full weighted normal equations, with point m included at
                        ' weight 1/Wm and the whole system multiplied by Wm. Each entry is
                        ' φr(m)·φc(m) + Wm·Σ Wn·φr·φc. Row 1 is the constant-term equation, so its
                        ' entries are just the basis terms at m plus their first- and second-order
                        ' sums.
                        a(1, 2) = u + WX * Wm
                        a(1, 3) = v + WY * Wm
                        a(1, 4) = t + WZ * Wm
                        a(1, 5) = u * v + WXY * Wm
                        a(1, 6) = v * t + WYZ * Wm
                        a(1, 7) = u * t + WXZ * Wm
                        a(1, 8) = u ^ 2 + WXX * Wm
                        a(1, 9) = v ^ 2 + WYY * Wm
                        a(1, 10) = t ^ 2 + WZZ * Wm
                        ' The matrix is symmetric, so a(r, c) equals a(c, r). For example a(1, 2)
                        ' and a(2, 1) are both u + WX·Wm. Row 2 multiplies every term of row 1 by
                        ' dx.
                        a(2, 1) = u + WX * Wm
                        a(2, 2) = u ^ 2 + WXX * Wm
                        a(2, 3) = u * v + WXY * Wm
                        a(2, 4) = u * t + WXZ * Wm
                        ' Example: a(2, 5) is dx·(dx·dy), giving u²·v at m and WXXY in the sums.
                        a(2, 5) = u ^ 2 * v + WXXY * Wm
                        a(2, 6) = u * v * t + WXYZ * Wm
                        a(2, 7) = u ^ 2 * t + WXXZ * Wm
                        a(2, 8) = u ^ 3 + WXXX * Wm
                        a(2, 9) = u * v ^ 2 + WXYY * Wm
                        a(2, 10) = u * t ^ 2 + WXZZ * Wm
                        a(3, 1) = v + WY * Wm
                        a(3, 2) = u * v + WXY * Wm
                        a(3, 3) = v ^ 2 + WYY * Wm
                        a(3, 4) = v * t + WYZ * Wm
                        a(3, 5) = u * v ^ 2 + WXYY * Wm
                        a(3, 6) = v ^ 2 * t + WYYZ * Wm
                        a(3, 7) = u * v * t + WXYZ * Wm
                        a(3, 8) = u ^ 2 * v + WXXY * Wm
                        a(3, 9) = v ^ 3 + WYYY * Wm
                        a(3, 10) = v * t ^ 2 + WYZZ * Wm
                        a(4, 1) = t + WZ * Wm
                        a(4, 2) = u * t + WXZ * Wm
                        a(4, 3) = v * t + WYZ * Wm
                        a(4, 4) = t ^ 2 + WZZ * Wm
                        a(4, 5) = u * v * t + WXYZ * Wm
                        a(4, 6) = v * t ^ 2 + WYZZ * Wm
                        a(4, 7) = u * t ^ 2 + WXZZ * Wm
                        a(4, 8) = u ^ 2 * t + WXXZ * Wm
                        a(4, 9) = v ^ 2 * t + WYYZ * Wm
                        a(4, 10) = t ^ 3 + WZZZ * Wm
                        a(5, 1) = u * v + WXY * Wm
                        a(5, 2) = u ^ 2 * v + WXXY * Wm
                        a(5, 3) = u * v ^ 2 + WXYY * Wm
                        a(5, 4) = u * v * t + WXYZ * Wm
                        ' Products of two quadratic terms need the fourth-order sums. Example:
                        ' (dx·dy)² gives u²·v² + WXXYY·Wm.
                        a(5, 5) = u ^ 2 * v ^ 2 + WXXYY * Wm
                        a(5, 6) = u * v ^ 2 * t + WXYYZ * Wm
                        a(5, 7) = u ^ 2 * v * t + WXXYZ * Wm
                        a(5, 8) = u ^ 3 * v + WXXXY * Wm
                        a(5, 9) = u * v ^ 3 + WXYYY * Wm
                        a(5, 10) = u * v * t ^ 2 + WXYZZ * Wm
                        a(6, 1) = v * t + WYZ * Wm
                        a(6, 2) = u * v * t + WXYZ * Wm
                        a(6, 3) = v ^ 2 * t + WYYZ * Wm
                        a(6, 4) = v * t ^ 2 + WYZZ * Wm
                        a(6, 5) = u * v ^ 2 * t + WXYYZ * Wm
                        a(6, 6) = v ^ 2 * t ^ 2 + WYYZZ * Wm
                        a(6, 7) = u * v * t ^ 2 + WXYZZ * Wm
                        a(6, 8) = u ^ 2 * v * t + WXXYZ * Wm
                        a(6, 9) = v ^ 3 * t + WYYYZ * Wm
                        a(6, 10) = v * t ^ 3 + WYZZZ * Wm
                        a(7, 1) = u * t + WXZ * Wm
                        a(7, 2) = u ^ 2 * t + WXXZ * Wm
                        a(7, 3) = u * v * t + WXYZ * Wm
                        a(7, 4) = u * t ^ 2 + WXZZ * Wm
                        a(7, 5) = u ^ 2 * v * t + WXXYZ * Wm
                        a(7, 6) = u * v * t ^ 2 + WXYZZ * Wm
                        a(7, 7) = u ^ 2 * t ^ 2 + WXXZZ * Wm
                        a(7, 8) = u ^ 3 * t + WXXXZ * Wm
                        a(7, 9) = u * v ^ 2 * t + WXYYZ * Wm
                        a(7, 10) = u * t ^ 3 + WXZZZ * Wm
                        a(8, 1) = u ^ 2 + WXX * Wm
                        a(8, 2) = u ^ 3 + WXXX * Wm
                        a(8, 3) = u ^ 2 * v + WXXY * Wm
                        a(8, 4) = u ^ 2 * t + WXXZ * Wm
                        a(8, 5) = u ^ 3 * v + WXXXY * Wm
                        a(8, 6) = u ^ 2 * v * t + WXXYZ * Wm
                        a(8, 7) = u ^ 3 * t + WXXXZ * Wm
                        ' The largest powers appear on the diagonal of the square terms: dx²·dx²
                        ' gives u⁴ + WXXXX·Wm.
                        a(8, 8) = u ^ 4 + WXXXX * Wm
                        a(8, 9) = u ^ 2 * v ^ 2 + WXXYY * Wm
                        a(8, 10) = u ^ 2 * t ^ 2 + WXXZZ * Wm
                        a(9, 1) = v ^ 2 + WYY * Wm
                        a(9, 2) = u * v ^ 2 + WXYY * Wm
                        a(9, 3) = v ^ 3 + WYYY * Wm
                        a(9, 4) = v ^ 2 * t + WYYZ * Wm
                        a(9, 5) = u * v ^ 3 + WXYYY * Wm
                        a(9, 6) = v ^ 3 * t + WYYYZ * Wm
                        a(9, 7) = u * v ^ 2 * t + WXYYZ * Wm
                        a(9, 8) = u ^ 2 * v ^ 2 + WXXYY * Wm
                        a(9, 9) = v ^ 4 + WYYYY * Wm
                        a(9, 10) = v ^ 2 * t ^ 2 + WYYZZ * Wm
                        a(10, 1) = t ^ 2 + WZZ * Wm
                        a(10, 2) = u * t ^ 2 + WXZZ * Wm
                        a(10, 3) = v * t ^ 2 + WYZZ * Wm
                        a(10, 4) = t ^ 3 + WZZZ * Wm
                        a(10, 5) = u * v * t ^ 2 + WXYZZ * Wm
                        a(10, 6) = v * t ^ 3 + WYZZZ * Wm
                        a(10, 7) = u * t ^ 3 + WXZZZ * Wm
                        a(10, 8) = u ^ 2 * t ^ 2 + WXXZZ * Wm
                        a(10, 9) = v ^ 2 * t ^ 2 + WYYZZ * Wm
                        a(10, 10) = t ^ 4 + WZZZZ * Wm
                        ' Each right side is φr(m)·Fm + Wm·Σ Wn·φr·Fp. Example: b(2) = u·Fm +
                        ' WXF·Wm.
                        b(1) = Fm + WF * Wm
                        b(2) = u * Fm + WXF * Wm
                        b(3) = v * Fm + WYF * Wm
                        b(4) = t * Fm + WZF * Wm
                        b(5) = u * v * Fm + WXYF * Wm
                        b(6) = v * t * Fm + WYZF * Wm
                        b(7) = u * t * Fm + WXZF * Wm
                        b(8) = u ^ 2 * Fm + WXXF * Wm
                        b(9) = v ^ 2 * Fm + WYYF * Wm
                        b(10) = t ^ 2 * Fm + WZZF * Wm
                        ' The solve overwrites a and b, which is why the matrix is rebuilt for
                        ' every node.
                        Call Gauss_Jordan()
                        ' b(1) is the coefficient of the constant basis term. At the node all
                        ' offsets are zero, so every other term drops out and this coefficient is
                        ' the fitted value there.
                        F(i, j, k) = b(1)
                    End If
                Next k
                ' The value depends only on i, so it is set again, unchanged, for each j. The
                ' Double result is converted to Integer with round-half-to-even. Example: Nx = 8,
                ' i = 1 gives 12.5, which becomes 12, and i = Nx gives 100.
                Form2.ProgressBar1.Value = (i / Nx) * 100
            Next j
        Next i

    End Sub

#End Region

End Class
