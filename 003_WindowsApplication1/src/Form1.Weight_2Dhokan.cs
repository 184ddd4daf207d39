/*
 * Estimates a value at every node of an Nx by Ny by Nz grid from scattered observations Xp, Yp,
 * Zp, Fp (indices 1 to idmax) by fitting a weighted quadratic in the offsets from the node, then
 * keeping only the fitted constant term. Each observation gets weight 1/(R²+α²)^s, with α and s
 * read from two text boxes. One pass over the observations picks out the nearest one and keeps it
 * apart as Fm, offsets u, v, t and inverse weight Wm, while every other observation is added into
 * weighted moment sums held in form fields. CheckBox1 selects one of two ways to build a 10 by 10
 * system in the fields a and b from those sums, and after Gauss_Jordan is called, b[1] is stored
 * in F[i, j, k]. A progress bar on Form2 is set from the outer index after each pass of the middle
 * loop.
 */
using System;
using System.Windows.Forms;
using Microsoft.VisualBasic;

namespace WindowsApplication1
{
public partial class Form1 : System.Windows.Forms.Form
{
    // 形状係数を入力
    private void Weight_2Dhokan()
    {
        // a and b are sized 11 so the code can use indices 1 to 10, one for each basis term of the
        // quadratic: 1, dx, dy, dz, dx·dy, dy·dz, dx·dz, dx², dy², dz². Here dx = Xp − X[i], dy =
        // Yp − Y[j] and dz = Zp − Z[k]. Index 0 is never written here. Fresh arrays are made on
        // each call, so no coefficient from an earlier run is left behind.
        a = new double[11, 11];
        b = new double[11];
        // F gets one extra slot per axis so that grid nodes can be indexed from 1, as the loops
        // do; the slots at index 0 keep their default of 0. The field is given a new array on
        // every call rather than cleared.
        F = new double[Nx + 1, Ny + 1, Nz + 1];
        // nn is set to 10, the number of rows and columns this method fills in a and b; it is not
        // read again in this method.
        nn = 10L;
        //反映させる形状係数の入力（相関半径；α、指数乗数；s）
        α = Conversion.Val(αT.Text);
        // Conversion.Val reads the leading number of the text and yields 0 when there is none, so
        // blank boxes give α = 0 and s = 0. With s = 0 every weight is 1. With α = 0 and s > 0, an
        // observation lying on a node has an infinite weight, which is why Wm == 0 is handled on
        // its own later. Example: α = 2, s = 1 and R = 1 give a weight of 1/(1+4) = 0.2.
        s = Conversion.Val(sT.Text);
        // 格子点(i,j,k)における推定値の推定
        for (i = 1L; i <= Nx; i++)
        {
            // X[i], Y[j] and Z[k] give the node's coordinate on each axis. Every node from (1, 1,
            // 1) to (Nx, Ny, Nz) is visited once and its value written to F[i, j, k].
            for (j = 1L; j <= Ny; j++)
            {
                for (k = 1L; k <= Nz; k++)
                {
                    // All accumulators are form fields, so they must be zeroed for every node;
                    // otherwise sums from the previous node would carry into this one. Each name
                    // lists the offset factors it weights: WXXY is Σ w·dx²·dy and Wa is Σ w. A
                    // trailing F also multiplies by Fp, so WXF = Σ w·dx·Fp. Moments run to fourth
                    // order because the product of two quadratic basis terms reaches degree four.
                    Wa = 0.0;
                    WX = 0.0;
                    WY = 0.0;
                    WZ = 0.0;
                    WXY = 0.0;
                    WYZ = 0.0;
                    WXZ = 0.0;
                    WXX = 0.0;
                    WYY = 0.0;
                    WZZ = 0.0;
                    WXXY = 0.0;
                    WXYZ = 0.0;
                    WXXZ = 0.0;
                    WXXX = 0.0;
                    WXYY = 0.0;
                    WXZZ = 0.0;
                    WYYZ = 0.0;
                    WYYY = 0.0;
                    WYZZ = 0.0;
                    WZZZ = 0.0;
                    WXXYY = 0.0;
                    WXYYZ = 0.0;
                    WXXYZ = 0.0;
                    WXXXY = 0.0;
                    WXYYY = 0.0;
                    WXYZZ = 0.0;
                    WYYZZ = 0.0;
                    WYYYZ = 0.0;
                    WYZZZ = 0.0;
                    WXXZZ = 0.0;
                    WXXXZ = 0.0;
                    WXZZZ = 0.0;
                    WXXXX = 0.0;
                    WYYYY = 0.0;
                    WZZZZ = 0.0;
                    // The value sums only go to second order, since each pairs Fp with a single
                    // basis term of degree at most two; they feed the right-hand side b.
                    WF = 0.0;
                    WXF = 0.0;
                    WYF = 0.0;
                    WZF = 0.0;
                    WXYF = 0.0;
                    WYZF = 0.0;
                    WXZF = 0.0;
                    WXXF = 0.0;
                    WYYF = 0.0;
                    WZZF = 0.0;
                    // Rm starts at 9.0E+09 so that the first observation nearer than that becomes
                    // the current nearest. From then on Rm tracks the distance of the nearest
                    // observation found so far.
                    Rm = 9.0E+09;
                    // 推定に利用する割合の高い観測値を選抜
                    for (n = 1L; n <= idmax; n++)
                    {
                        // R is the straight-line distance from observation n to the node; offsets
                        // of (1, 2, 2) give R = 3.
                        R = Math.Pow((Math.Pow((Xp[n] - X[i]), 2.0) + Math.Pow((Yp[n] - Y[j]), 2.0) + Math.Pow((Zp[n] - Z[k]), 2.0)), 0.5);
                        // The test is strict. An observation exactly as near as the current
                        // nearest goes to the else branch and is summed, so the earliest of
                        // several equally near observations stays the nearest.
                        if (Rm > R)
                        {
                            // A new nearest point displaces the old one, which from now on counts
                            // as an ordinary observation. Its terms are added to the sums using
                            // the index Rmin and distance Rm before either is overwritten below.
                            // Done in the other order, the new point would be summed and the old
                            // one lost. Every observation except the final nearest thus enters the
                            // sums once.
                            if (n > 1L)
                            {
                                // Wn uses the displaced point's own distance Rm, which is the same
                                // weight formula the else branch applies to observation n.
                                Wn = 1.0 / Math.Pow((Math.Pow(Rm, 2.0) + Math.Pow(α, 2.0)), s);
                                Wa = Wa + Wn;
                                // These sums match those of the else branch but read the displaced
                                // point through Rmin rather than through n.
                                WX = WX + Wn * (Xp[Rmin] - X[i]);
                                WY = WY + Wn * (Yp[Rmin] - Y[j]);
                                WZ = WZ + Wn * (Zp[Rmin] - Z[k]);
                                WXY = WXY + Wn * ((Xp[Rmin] - X[i]) * (Yp[Rmin] - Y[j]));
                                WYZ = WYZ + Wn * ((Yp[Rmin] - Y[j]) * (Zp[Rmin] - Z[k]));
                                WXZ = WXZ + Wn * ((Zp[Rmin] - Z[k]) * (Xp[Rmin] - X[i]));
                                WXX = WXX + Wn * (Math.Pow((Xp[Rmin] - X[i]), 2.0));
                                WYY = WYY + Wn * (Math.Pow((Yp[Rmin] - Y[j]), 2.0));
                                WZZ = WZZ + Wn * (Math.Pow((Zp[Rmin] - Z[k]), 2.0));
                                WXXY = WXXY + Wn * ((Math.Pow((Xp[Rmin] - X[i]), 2.0)) * (Yp[Rmin] - Y[j]));
                                WXYZ = WXYZ + Wn * ((Xp[Rmin] - X[i]) * (Yp[Rmin] - Y[j]) * (Zp[Rmin] - Z[k]));
                                WXXZ = WXXZ + Wn * ((Math.Pow((Xp[Rmin] - X[i]), 2.0)) * (Zp[Rmin] - Z[k]));
                                WXXX = WXXX + Wn * (Math.Pow((Xp[Rmin] - X[i]), 3.0));
                                WXYY = WXYY + Wn * ((Xp[Rmin] - X[i]) * (Math.Pow((Yp[Rmin] - Y[j]), 2.0)));
                                WXZZ = WXZZ + Wn * ((Xp[Rmin] - X[i]) * (Math.Pow((Zp[Rmin] - Z[k]), 2.0)));
                                WYYZ = WYYZ + Wn * ((Math.Pow((Yp[Rmin] - Y[j]), 2.0)) * (Zp[Rmin] - Z[k]));
                                WYYY = WYYY + Wn * (Math.Pow((Yp[Rmin] - Y[j]), 3.0));
                                WYZZ = WYZZ + Wn * ((Yp[Rmin] - Y[j]) * (Math.Pow((Zp[Rmin] - Z[k]), 2.0)));
                                WZZZ = WZZZ + Wn * (Math.Pow((Zp[Rmin] - Z[k]), 3.0));
                                WXXYY = WXXYY + Wn * ((Math.Pow((Xp[Rmin] - X[i]), 2.0)) * (Math.Pow((Yp[Rmin] - Y[j]), 2.0)));
                                WXYYZ = WXYYZ + Wn * ((Xp[Rmin] - X[i]) * (Math.Pow((Yp[Rmin] - Y[j]), 2.0)) * (Zp[Rmin] - Z[k]));
                                WXXYZ = WXXYZ + Wn * ((Math.Pow((Xp[Rmin] - X[i]), 2.0)) * (Yp[Rmin] - Y[j]) * (Zp[Rmin] - Z[k]));
                                WXXXY = WXXXY + Wn * ((Math.Pow((Xp[Rmin] - X[i]), 3.0)) * (Yp[Rmin] - Y[j]));
                                WXYYY = WXYYY + Wn * ((Xp[Rmin] - X[i]) * (Math.Pow((Yp[Rmin] - Y[j]), 3.0)));
                                WXYZZ = WXYZZ + Wn * ((Xp[Rmin] - X[i]) * (Yp[Rmin] - Y[j]) * (Math.Pow((Zp[Rmin] - Z[k]), 2.0)));
                                WYYZZ = WYYZZ + Wn * ((Math.Pow((Yp[Rmin] - Y[j]), 2.0)) * (Math.Pow((Zp[Rmin] - Z[k]), 2.0)));
                                WYYYZ = WYYYZ + Wn * ((Math.Pow((Yp[Rmin] - Y[j]), 3.0)) * (Zp[Rmin] - Z[k]));
                                WYZZZ = WYZZZ + Wn * ((Yp[Rmin] - Y[j]) * (Math.Pow((Zp[Rmin] - Z[k]), 3.0)));
                                WXXZZ = WXXZZ + Wn * ((Math.Pow((Xp[Rmin] - X[i]), 2.0)) * (Math.Pow((Zp[Rmin] - Z[k]), 2.0)));
                                WXXXZ = WXXXZ + Wn * ((Math.Pow((Xp[Rmin] - X[i]), 3.0)) * (Zp[Rmin] - Z[k]));
                                WXZZZ = WXZZZ + Wn * ((Xp[Rmin] - X[i]) * (Math.Pow((Zp[Rmin] - Z[k]), 3.0)));
                                WXXXX = WXXXX + Wn * (Math.Pow((Xp[Rmin] - X[i]), 4.0));
                                WYYYY = WYYYY + Wn * (Math.Pow((Yp[Rmin] - Y[j]), 4.0));
                                WZZZZ = WZZZZ + Wn * (Math.Pow((Zp[Rmin] - Z[k]), 4.0));
                                WF = WF + Wn * Fp[Rmin];
                                WXF = WXF + Wn * ((Xp[Rmin] - X[i]) * Fp[Rmin]);
                                WYF = WYF + Wn * ((Yp[Rmin] - Y[j]) * Fp[Rmin]);
                                WZF = WZF + Wn * ((Zp[Rmin] - Z[k]) * Fp[Rmin]);
                                WXYF = WXYF + Wn * ((Xp[Rmin] - X[i]) * (Yp[Rmin] - Y[j]) * Fp[Rmin]);
                                WYZF = WYZF + Wn * ((Yp[Rmin] - Y[j]) * (Zp[Rmin] - Z[k]) * Fp[Rmin]);
                                WXZF = WXZF + Wn * ((Xp[Rmin] - X[i]) * (Zp[Rmin] - Z[k]) * Fp[Rmin]);
                                WXXF = WXXF + Wn * ((Math.Pow((Xp[Rmin] - X[i]), 2.0)) * Fp[Rmin]);
                                WYYF = WYYF + Wn * ((Math.Pow((Yp[Rmin] - Y[j]), 2.0)) * Fp[Rmin]);
                                WZZF = WZZF + Wn * ((Math.Pow((Zp[Rmin] - Z[k]), 2.0)) * Fp[Rmin]);
                                // Only now is observation n recorded as the nearest, with its
                                // index, coordinates, value and offsets u, v, t from the node.
                                Rm = R;
                                Rmin = n;
                                Xm = Xp[n];
                                Ym = Yp[n];
                                Zm = Zp[n];
                                Fm = Fp[n];
                                // Wm is the reciprocal of the nearest point's weight, not the
                                // weight itself. Example: α = 0, s = 1 and Rm = 2 give Wm = 4,
                                // which is a weight of 0.25. Wm is 0 when Rm and α are both 0 and
                                // s > 0.
                                Wm = Math.Pow((Math.Pow(Rm, 2.0) + Math.Pow(α, 2.0)), s);
                                u = Xm - X[i];
                                v = Ym - Y[j];
                                t = Zm - Z[k];

                            }
                            else if (n == 1L)
                            {
                                // The first observation has no earlier nearest to displace, so it
                                // is only recorded and not added to the sums.
                                Rm = R;
                                Rmin = n;
                                Xm = Xp[n];
                                Ym = Yp[n];
                                Zm = Zp[n];
                                Fm = Fp[n];
                                Wm = Math.Pow((Math.Pow(Rm, 2.0) + Math.Pow(α, 2.0)), s);
                                u = Xm - X[i];
                                v = Ym - Y[j];
                                t = Zm - Z[k];
                            }
                        }
                        else
                        {
                            // Observation n is not nearer than the current nearest, so it is
                            // weighted by its own distance and added to every moment sum.
                            Wn = 1.0 / Math.Pow((Math.Pow(R, 2.0) + Math.Pow(α, 2.0)), s);
                            Wa = Wa + Wn;
                            WX = WX + Wn * (Xp[n] - X[i]);
                            WY = WY + Wn * (Yp[n] - Y[j]);
                            WZ = WZ + Wn * (Zp[n] - Z[k]);
                            WXY = WXY + Wn * ((Xp[n] - X[i]) * (Yp[n] - Y[j]));
                            WYZ = WYZ + Wn * ((Yp[n] - Y[j]) * (Zp[n] - Z[k]));
                            WXZ = WXZ + Wn * ((Zp[n] - Z[k]) * (Xp[n] - X[i]));
                            WXX = WXX + Wn * (Math.Pow((Xp[n] - X[i]), 2.0));
                            WYY = WYY + Wn * (Math.Pow((Yp[n] - Y[j]), 2.0));
                            WZZ = WZZ + Wn * (Math.Pow((Zp[n] - Z[k]), 2.0));
                            WXXY = WXXY + Wn * ((Math.Pow((Xp[n] - X[i]), 2.0)) * (Yp[n] - Y[j]));
                            WXYZ = WXYZ + Wn * ((Xp[n] - X[i]) * (Yp[n] - Y[j]) * (Zp[n] - Z[k]));
                            WXXZ = WXXZ + Wn * ((Math.Pow((Xp[n] - X[i]), 2.0)) * (Zp[n] - Z[k]));
                            WXXX = WXXX + Wn * (Math.Pow((Xp[n] - X[i]), 3.0));
                            WXYY = WXYY + Wn * ((Xp[n] - X[i]) * (Math.Pow((Yp[n] - Y[j]), 2.0)));
                            WXZZ = WXZZ + Wn * ((Xp[n] - X[i]) * (Math.Pow((Zp[n] - Z[k]), 2.0)));
                            WYYZ = WYYZ + Wn * ((Math.Pow((Yp[n] - Y[j]), 2.0)) * (Zp[n] - Z[k]));
                            WYYY = WYYY + Wn * (Math.Pow((Yp[n] - Y[j]), 3.0));
                            WYZZ = WYZZ + Wn * ((Yp[n] - Y[j]) * (Math.Pow((Zp[n] - Z[k]), 2.0)));
                            WZZZ = WZZZ + Wn * (Math.Pow((Zp[n] - Z[k]), 3.0));
                            WXXYY = WXXYY + Wn * ((Math.Pow((Xp[n] - X[i]), 2.0)) * (Math.Pow((Yp[n] - Y[j]), 2.0)));
                            WXYYZ = WXYYZ + Wn * ((Xp[n] - X[i]) * (Math.Pow((Yp[n] - Y[j]), 2.0)) * (Zp[n] - Z[k]));
                            WXXYZ = WXXYZ + Wn * ((Math.Pow((Xp[n] - X[i]), 2.0)) * (Yp[n] - Y[j]) * (Zp[n] - Z[k]));
                            WXXXY = WXXXY + Wn * ((Math.Pow((Xp[n] - X[i]), 3.0)) * (Yp[n] - Y[j]));
                            WXYYY = WXYYY + Wn * ((Xp[n] - X[i]) * (Math.Pow((Yp[n] - Y[j]), 3.0)));
                            WXYZZ = WXYZZ + Wn * ((Xp[n] - X[i]) * (Yp[n] - Y[j]) * (Math.Pow((Zp[n] - Z[k]), 2.0)));
                            WYYZZ = WYYZZ + Wn * ((Math.Pow((Yp[n] - Y[j]), 2.0)) * (Math.Pow((Zp[n] - Z[k]), 2.0)));
                            WYYYZ = WYYYZ + Wn * ((Math.Pow((Yp[n] - Y[j]), 3.0)) * (Zp[n] - Z[k]));
                            WYZZZ = WYZZZ + Wn * ((Yp[n] - Y[j]) * (Math.Pow((Zp[n] - Z[k]), 3.0)));
                            WXXZZ = WXXZZ + Wn * ((Math.Pow((Xp[n] - X[i]), 2.0)) * (Math.Pow((Zp[n] - Z[k]), 2.0)));
                            WXXXZ = WXXXZ + Wn * ((Math.Pow((Xp[n] - X[i]), 3.0)) * (Zp[n] - Z[k]));
                            WXZZZ = WXZZZ + Wn * ((Xp[n] - X[i]) * (Math.Pow((Zp[n] - Z[k]), 3.0)));
                            WXXXX = WXXXX + Wn * (Math.Pow((Xp[n] - X[i]), 4.0));
                            WYYYY = WYYYY + Wn * (Math.Pow((Yp[n] - Y[j]), 4.0));
                            WZZZZ = WZZZZ + Wn * (Math.Pow((Zp[n] - Z[k]), 4.0));
                            WF = WF + Wn * Fp[n];
                            WXF = WXF + Wn * ((Xp[n] - X[i]) * Fp[n]);
                            WYF = WYF + Wn * ((Yp[n] - Y[j]) * Fp[n]);
                            WZF = WZF + Wn * ((Zp[n] - Z[k]) * Fp[n]);
                            WXYF = WXYF + Wn * ((Xp[n] - X[i]) * (Yp[n] - Y[j]) * Fp[n]);
                            WYZF = WYZF + Wn * ((Yp[n] - Y[j]) * (Zp[n] - Z[k]) * Fp[n]);
                            WXZF = WXZF + Wn * ((Xp[n] - X[i]) * (Zp[n] - Z[k]) * Fp[n]);
                            WXXF = WXXF + Wn * ((Math.Pow((Xp[n] - X[i]), 2.0)) * Fp[n]);
                            WYYF = WYYF + Wn * ((Math.Pow((Yp[n] - Y[j]), 2.0)) * Fp[n]);
                            WZZF = WZZF + Wn * ((Math.Pow((Zp[n] - Z[k]), 2.0)) * Fp[n]);

                        }
                    }
                    // 最短抽出を利用するかどうか
                    if (CheckBox1.Checked == false)
                    {
                        // 最短抽出の推定値からの距離が０の場合の扱い
                        if (u == 0.0 & v == 0.0 & t == 0.0)
                        {
                            // When the nearest observation sits exactly on the node, its value is
                            // taken as is and no system is built or solved. This also keeps the
                            // divisions by u, v or t below away from an all-zero offset.
                            F[i, j, k] = Fm;
                        }
                        else
                        {
                            // 分母（u,v,t)が最大値を示す係数マトリックスで割る。
                            if (Math.Abs(u) >= Math.Abs(v) & Math.Abs(u) >= Math.Abs(t))
                            {
                                // Reached when |u| is at least |v| and |t|. Let λ = (fit at
                                // nearest − Fm)/Wm, so the fit at the nearest point equals Fm +
                                // Wm·λ. That relation removes the dx coefficient, which means
                                // dividing by u, and choosing the largest offset keeps the divisor
                                // nonzero. Row 2 holds the equation tested against 1 and row 1 the
                                // one tested against dx. Rows 3 to 10 follow dy, dz, dx·dy, dy·dz,
                                // dx·dz, dx², dy², dz². Column 1 is the constant term, Σ w·φr·(u −
                                // dx).
                                a[2, 1] = u * Wa - WX;
                                a[1, 1] = u * WX - WXX;
                                a[3, 1] = u * WY - WXY;
                                a[4, 1] = u * WZ - WXZ;
                                a[5, 1] = u * WXY - WXXY;
                                a[6, 1] = u * WYZ - WXYZ;
                                a[7, 1] = u * WXZ - WXXZ;
                                a[8, 1] = u * WXX - WXXX;
                                a[9, 1] = u * WYY - WXYY;
                                a[10, 1] = u * WZZ - WXZZ;

                                // Column 2 replaces the removed dx coefficient and multiplies u·λ.
                                // Each entry is φr at the nearest point plus Wm·Σ w·φr·dx/u. Wm
                                // appears only as a factor, so these entries stay finite as the
                                // nearest point's weight grows.
                                a[2, 2] = 1.0 + Wm * WX / u;
                                a[1, 2] = u + Wm * WXX / u;
                                a[3, 2] = v + Wm * WXY / u;
                                a[4, 2] = t + Wm * WXZ / u;
                                a[5, 2] = u * v + Wm * WXXY / u;
                                a[6, 2] = v * t + Wm * WXYZ / u;
                                a[7, 2] = u * t + Wm * WXXZ / u;
                                a[8, 2] = Math.Pow(u, 2.0) + Wm * WXXX / u;
                                a[9, 2] = Math.Pow(v, 2.0) + Wm * WXYY / u;
                                a[10, 2] = Math.Pow(t, 2.0) + Wm * WXZZ / u;

                                // Columns 3 to 10 are Σ w·φr·(φc − φc(nearest)·dx/u) and each
                                // multiplies u times that term's coefficient. For column 3, dy is
                                // v at the nearest point, which gives WY − (v/u)·WX in row 2.
                                a[2, 3] = WY - v / u * WX;
                                a[1, 3] = WXY - v / u * WXX;
                                a[3, 3] = WYY - v / u * WXY;
                                a[4, 3] = WYZ - v / u * WXZ;
                                a[5, 3] = WXYY - v / u * WXXY;
                                a[6, 3] = WYYZ - v / u * WXYZ;
                                a[7, 3] = WXYZ - v / u * WXXZ;
                                a[8, 3] = WXXY - v / u * WXXX;
                                a[9, 3] = WYYY - v / u * WXYY;
                                a[10, 3] = WYZZ - v / u * WXZZ;

                                a[2, 4] = WZ - t / u * WX;
                                a[1, 4] = WXZ - t / u * WXX;
                                a[3, 4] = WYZ - t / u * WXY;
                                a[4, 4] = WZZ - t / u * WXZ;
                                a[5, 4] = WXYZ - t / u * WXXY;
                                a[6, 4] = WYZZ - t / u * WXYZ;
                                a[7, 4] = WXZZ - t / u * WXXZ;
                                a[8, 4] = WXXZ - t / u * WXXX;
                                a[9, 4] = WYYZ - t / u * WXYY;
                                a[10, 4] = WZZZ - t / u * WXZZ;

                                a[2, 5] = WXY - v * WX;
                                a[1, 5] = WXXY - v * WXX;
                                a[3, 5] = WXYY - v * WXY;
                                a[4, 5] = WXYZ - v * WXZ;
                                a[5, 5] = WXXYY - v * WXXY;
                                a[6, 5] = WXYYZ - v * WXYZ;
                                a[7, 5] = WXXYZ - v * WXXZ;
                                a[8, 5] = WXXXY - v * WXXX;
                                a[9, 5] = WXYYY - v * WXYY;
                                a[10, 5] = WXYZZ - v * WXZZ;

                                // Column 6 is dy·dz, which is v·t at the nearest point, so the
                                // share removed along with dx is v·t/u.
                                a[2, 6] = WYZ - v * t / u * WX;
                                a[1, 6] = WXYZ - v * t / u * WXX;
                                a[3, 6] = WYYZ - v * t / u * WXY;
                                a[4, 6] = WYZZ - v * t / u * WXZ;
                                a[5, 6] = WXYYZ - v * t / u * WXXY;
                                a[6, 6] = WYYZZ - v * t / u * WXYZ;
                                a[7, 6] = WXYZZ - v * t / u * WXXZ;
                                a[8, 6] = WXXYZ - v * t / u * WXXX;
                                a[9, 6] = WYYYZ - v * t / u * WXYY;
                                a[10, 6] = WYZZZ - v * t / u * WXZZ;

                                a[2, 7] = WXZ - t * WX;
                                a[1, 7] = WXXZ - t * WXX;
                                a[3, 7] = WXYZ - t * WXY;
                                a[4, 7] = WXZZ - t * WXZ;
                                a[5, 7] = WXXYZ - t * WXXY;
                                a[6, 7] = WXYZZ - t * WXYZ;
                                a[7, 7] = WXXZZ - t * WXXZ;
                                a[8, 7] = WXXXZ - t * WXXX;
                                a[9, 7] = WXYYZ - t * WXYY;
                                a[10, 7] = WXZZZ - t * WXZZ;

                                // Column 8 is dx², which is u² at the nearest point, and u²/u = u,
                                // so no division remains in this column.
                                a[2, 8] = WXX - u * WX;
                                a[1, 8] = WXXX - u * WXX;
                                a[3, 8] = WXXY - u * WXY;
                                a[4, 8] = WXXZ - u * WXZ;
                                a[5, 8] = WXXXY - u * WXXY;
                                a[6, 8] = WXXYZ - u * WXYZ;
                                a[7, 8] = WXXXZ - u * WXXZ;
                                a[8, 8] = WXXXX - u * WXXX;
                                a[9, 8] = WXXYY - u * WXYY;
                                a[10, 8] = WXXZZ - u * WXZZ;

                                a[2, 9] = WYY - Math.Pow(v, 2.0) / u * WX;
                                a[1, 9] = WXYY - Math.Pow(v, 2.0) / u * WXX;
                                a[3, 9] = WYYY - Math.Pow(v, 2.0) / u * WXY;
                                a[4, 9] = WYYZ - Math.Pow(v, 2.0) / u * WXZ;
                                a[5, 9] = WXYYY - Math.Pow(v, 2.0) / u * WXXY;
                                a[6, 9] = WYYYZ - Math.Pow(v, 2.0) / u * WXYZ;
                                a[7, 9] = WXYYZ - Math.Pow(v, 2.0) / u * WXXZ;
                                a[8, 9] = WXXYY - Math.Pow(v, 2.0) / u * WXXX;
                                a[9, 9] = WYYYY - Math.Pow(v, 2.0) / u * WXYY;
                                a[10, 9] = WYYZZ - Math.Pow(v, 2.0) / u * WXZZ;

                                a[2, 10] = WZZ - Math.Pow(t, 2.0) / u * WX;
                                a[1, 10] = WXZZ - Math.Pow(t, 2.0) / u * WXX;
                                a[3, 10] = WYZZ - Math.Pow(t, 2.0) / u * WXY;
                                a[4, 10] = WZZZ - Math.Pow(t, 2.0) / u * WXZ;
                                a[5, 10] = WXYZZ - Math.Pow(t, 2.0) / u * WXXY;
                                a[6, 10] = WYZZZ - Math.Pow(t, 2.0) / u * WXYZ;
                                a[7, 10] = WXZZZ - Math.Pow(t, 2.0) / u * WXXZ;
                                a[8, 10] = WXXZZ - Math.Pow(t, 2.0) / u * WXXX;
                                a[9, 10] = WYYZZ - Math.Pow(t, 2.0) / u * WXYY;
                                a[10, 10] = WZZZZ - Math.Pow(t, 2.0) / u * WXZZ;

                                // The right side is u·Σ w·φr·Fp − Fm·Σ w·φr·dx, with the nearest
                                // value carried over from the substitution. Only b[1], the
                                // constant, is read after solving, so the u scaling of the other
                                // unknowns does not change the result.
                                b[2] = u * WF - Fm * WX;
                                b[1] = u * WXF - Fm * WXX;
                                b[3] = u * WYF - Fm * WXY;
                                b[4] = u * WZF - Fm * WXZ;
                                b[5] = u * WXYF - Fm * WXXY;
                                b[6] = u * WYZF - Fm * WXYZ;
                                b[7] = u * WXZF - Fm * WXXZ;
                                b[8] = u * WXXF - Fm * WXXX;
                                b[9] = u * WYYF - Fm * WXYY;
                                b[10] = u * WZZF - Fm * WXZZ;
                            }
                            else if (Math.Abs(v) >= Math.Abs(u) & Math.Abs(v) >= Math.Abs(t))
                            {
                                // Reached when the u test fails and |v| is at least |u| and |t|;
                                // ties between u and v have already gone to the u branch. Here the
                                // dy coefficient is removed with v as the divisor. Row 3 is the
                                // equation tested against 1, row 1 the one against dy and row 2
                                // the one against dx. Column 1 is still the constant, now Σ
                                // w·φr·(v − dy). Example: u = 0.5, v = −2, t = 1 lands here.
                                a[3, 1] = v * Wa - WY;
                                a[2, 1] = v * WX - WXY;
                                a[1, 1] = v * WY - WYY;
                                a[4, 1] = v * WZ - WYZ;
                                a[5, 1] = v * WXY - WXYY;
                                a[6, 1] = v * WYZ - WYYZ;
                                a[7, 1] = v * WXZ - WXYZ;
                                a[8, 1] = v * WXX - WXXY;
                                a[9, 1] = v * WYY - WYYY;
                                a[10, 1] = v * WZZ - WYZZ;

                                // Column 2 now multiplies v times the dx coefficient, with entries
                                // Σ w·φr·(dx − (u/v)·dy).
                                a[3, 2] = WX - u / v * WY;
                                a[2, 2] = WXX - u / v * WXY;
                                a[1, 2] = WXY - u / v * WYY;
                                a[4, 2] = WXZ - u / v * WYZ;
                                a[5, 2] = WXXY - u / v * WXYY;
                                a[6, 2] = WXYZ - u / v * WYYZ;
                                a[7, 2] = WXXZ - u / v * WXYZ;
                                a[8, 2] = WXXX - u / v * WXXY;
                                a[9, 2] = WXYY - u / v * WYYY;
                                a[10, 2] = WXZZ - u / v * WYZZ;

                                // Column 3 takes the role column 2 had in the u branch. Its
                                // entries are φr at the nearest point plus Wm·Σ w·φr·dy/v, and it
                                // multiplies v·λ.
                                a[3, 3] = 1.0 + Wm * WY / v;
                                a[2, 3] = u + Wm * WXY / v;
                                a[1, 3] = v + Wm * WYY / v;
                                a[4, 3] = t + Wm * WYZ / v;
                                a[5, 3] = u * v + Wm * WXYY / v;
                                a[6, 3] = v * t + Wm * WYYZ / v;
                                a[7, 3] = u * t + Wm * WXYZ / v;
                                a[8, 3] = Math.Pow(u, 2.0) + Wm * WXXY / v;
                                a[9, 3] = Math.Pow(v, 2.0) + Wm * WYYY / v;
                                a[10, 3] = Math.Pow(t, 2.0) + Wm * WYZZ / v;

                                a[3, 4] = WZ - t / v * WY;
                                a[2, 4] = WXZ - t / v * WXY;
                                a[1, 4] = WYZ - t / v * WYY;
                                a[4, 4] = WZZ - t / v * WYZ;
                                a[5, 4] = WXYZ - t / v * WXYY;
                                a[6, 4] = WYZZ - t / v * WYYZ;
                                a[7, 4] = WXZZ - t / v * WXYZ;
                                a[8, 4] = WXXZ - t / v * WXXY;
                                a[9, 4] = WYYZ - t / v * WYYY;
                                a[10, 4] = WZZZ - t / v * WYZZ;

                                a[3, 5] = WXY - u * WY;
                                a[2, 5] = WXXY - u * WXY;
                                a[1, 5] = WXYY - u * WYY;
                                a[4, 5] = WXYZ - u * WYZ;
                                a[5, 5] = WXXYY - u * WXYY;
                                a[6, 5] = WXYYZ - u * WYYZ;
                                a[7, 5] = WXXYZ - u * WXYZ;
                                a[8, 5] = WXXXY - u * WXXY;
                                a[9, 5] = WXYYY - u * WYYY;
                                a[10, 5] = WXYZZ - u * WYZZ;

                                a[3, 6] = WYZ - t * WY;
                                a[2, 6] = WXYZ - t * WXY;
                                a[1, 6] = WYYZ - t * WYY;
                                a[4, 6] = WYZZ - t * WYZ;
                                a[5, 6] = WXYYZ - t * WXYY;
                                a[6, 6] = WYYZZ - t * WYYZ;
                                a[7, 6] = WXYZZ - t * WXYZ;
                                a[8, 6] = WXXYZ - t * WXXY;
                                a[9, 6] = WYYYZ - t * WYYY;
                                a[10, 6] = WYZZZ - t * WYZZ;

                                a[3, 7] = WXZ - u * t / v * WY;
                                a[2, 7] = WXXZ - u * t / v * WXY;
                                a[1, 7] = WXYZ - u * t / v * WYY;
                                a[4, 7] = WXZZ - u * t / v * WYZ;
                                a[5, 7] = WXXYZ - u * t / v * WXYY;
                                a[6, 7] = WXYZZ - u * t / v * WYYZ;
                                a[7, 7] = WXXZZ - u * t / v * WXYZ;
                                a[8, 7] = WXXXZ - u * t / v * WXXY;
                                a[9, 7] = WXYYZ - u * t / v * WYYY;
                                a[10, 7] = WXZZZ - u * t / v * WYZZ;

                                // Column 8 is dx², which is u² at the nearest point, so its share
                                // of dy is u²/v.
                                a[3, 8] = WXX - Math.Pow(u, 2.0) / v * WY;
                                a[2, 8] = WXXX - Math.Pow(u, 2.0) / v * WXY;
                                a[1, 8] = WXXY - Math.Pow(u, 2.0) / v * WYY;
                                a[4, 8] = WXXZ - Math.Pow(u, 2.0) / v * WYZ;
                                a[5, 8] = WXXXY - Math.Pow(u, 2.0) / v * WXYY;
                                a[6, 8] = WXXYZ - Math.Pow(u, 2.0) / v * WYYZ;
                                a[7, 8] = WXXXZ - Math.Pow(u, 2.0) / v * WXYZ;
                                a[8, 8] = WXXXX - Math.Pow(u, 2.0) / v * WXXY;
                                a[9, 8] = WXXYY - Math.Pow(u, 2.0) / v * WYYY;
                                a[10, 8] = WXXZZ - Math.Pow(u, 2.0) / v * WYZZ;

                                a[3, 9] = WYY - v * WY;
                                a[2, 9] = WXYY - v * WXY;
                                a[1, 9] = WYYY - v * WYY;
                                a[4, 9] = WYYZ - v * WYZ;
                                a[5, 9] = WXYYY - v * WXYY;
                                a[6, 9] = WYYYZ - v * WYYZ;
                                a[7, 9] = WXYYZ - v * WXYZ;
                                a[8, 9] = WXXYY - v * WXXY;
                                a[9, 9] = WYYYY - v * WYYY;
                                a[10, 9] = WYYZZ - v * WYZZ;

                                a[3, 10] = WZZ - Math.Pow(t, 2.0) / v * WY;
                                a[2, 10] = WXZZ - Math.Pow(t, 2.0) / v * WXY;
                                a[1, 10] = WYZZ - Math.Pow(t, 2.0) / v * WYY;
                                a[4, 10] = WZZZ - Math.Pow(t, 2.0) / v * WYZ;
                                a[5, 10] = WXYZZ - Math.Pow(t, 2.0) / v * WXYY;
                                a[6, 10] = WYZZZ - Math.Pow(t, 2.0) / v * WYYZ;
                                a[7, 10] = WXZZZ - Math.Pow(t, 2.0) / v * WXYZ;
                                a[8, 10] = WXXZZ - Math.Pow(t, 2.0) / v * WXXY;
                                a[9, 10] = WYYZZ - Math.Pow(t, 2.0) / v * WYYY;
                                a[10, 10] = WZZZZ - Math.Pow(t, 2.0) / v * WYZZ;

                                // The right side mirrors the u branch with v and dy: v·Σ w·φr·Fp −
                                // Fm·Σ w·φr·dy.
                                b[3] = v * WF - Fm * WY;
                                b[2] = v * WXF - Fm * WXY;
                                b[1] = v * WYF - Fm * WYY;
                                b[4] = v * WZF - Fm * WYZ;
                                b[5] = v * WXYF - Fm * WXYY;
                                b[6] = v * WYZF - Fm * WYYZ;
                                b[7] = v * WXZF - Fm * WXYZ;
                                b[8] = v * WXXF - Fm * WXXY;
                                b[9] = v * WYYF - Fm * WYYY;
                                b[10] = v * WZZF - Fm * WYZZ;
                            }
                            else if (Math.Abs(t) >= Math.Abs(u) & Math.Abs(t) >= Math.Abs(v))
                            {
                                // Reached when neither earlier test holds. For finite offsets one
                                // of |u|, |v|, |t| is the largest, so one of the three branches
                                // runs and every entry of a and b from 1 to 10 is set before the
                                // solve. Here the dz coefficient is removed with t as the divisor.
                                // Row 4 tests against 1 and row 1 against dz, and column 1 is Σ
                                // w·φr·(t − dz). Example: u = 1, v = −1, t = 3 comes here.
                                a[4, 1] = t * Wa - WZ;
                                a[2, 1] = t * WX - WXZ;
                                a[3, 1] = t * WY - WYZ;
                                a[1, 1] = t * WZ - WZZ;
                                a[5, 1] = t * WXY - WXYZ;
                                a[6, 1] = t * WYZ - WYZZ;
                                a[7, 1] = t * WXZ - WXZZ;
                                a[8, 1] = t * WXX - WXXZ;
                                a[9, 1] = t * WYY - WYYZ;
                                a[10, 1] = t * WZZ - WZZZ;

                                a[4, 2] = WX - u / t * WZ;
                                a[2, 2] = WXX - u / t * WXZ;
                                a[3, 2] = WXY - u / t * WYZ;
                                a[1, 2] = WXZ - u / t * WZZ;
                                a[5, 2] = WXXY - u / t * WXYZ;
                                a[6, 2] = WXYZ - u / t * WYZZ;
                                a[7, 2] = WXXZ - u / t * WXZZ;
                                a[8, 2] = WXXX - u / t * WXXZ;
                                a[9, 2] = WXYY - u / t * WYYZ;
                                a[10, 2] = WXZZ - u / t * WZZZ;

                                a[4, 3] = WY - v / t * WZ;
                                a[2, 3] = WXY - v / t * WXZ;
                                a[3, 3] = WYY - v / t * WYZ;
                                a[1, 3] = WYZ - v / t * WZZ;
                                a[5, 3] = WXYY - v / t * WXYZ;
                                a[6, 3] = WYYZ - v / t * WYZZ;
                                a[7, 3] = WXYZ - v / t * WXZZ;
                                a[8, 3] = WXXY - v / t * WXXZ;
                                a[9, 3] = WYYY - v / t * WYYZ;
                                a[10, 3] = WYZZ - v / t * WZZZ;

                                // Column 4 carries t·λ here. Its entries are φr at the nearest
                                // point plus Wm·Σ w·φr·dz/t.
                                a[4, 4] = 1.0 + Wm * WZ / t;
                                a[2, 4] = u + Wm * WXZ / t;
                                a[3, 4] = v + Wm * WYZ / t;
                                a[1, 4] = t + Wm * WZZ / t;
                                a[5, 4] = u * v + Wm * WXYZ / t;
                                a[6, 4] = v * t + Wm * WYZZ / t;
                                a[7, 4] = u * t + Wm * WXZZ / t;
                                a[8, 4] = Math.Pow(u, 2.0) + Wm * WXXZ / t;
                                a[9, 4] = Math.Pow(v, 2.0) + Wm * WYYZ / t;
                                a[10, 4] = Math.Pow(t, 2.0) + Wm * WZZZ / t;

                                // Column 5 is dx·dy, which is u·v at the nearest point, so its
                                // share of dz is u·v/t. The entry is Σ w·φr·(dx·dy − (u·v/t)·dz).
                                a[4, 5] = WXY - u * v / t * WZ;
                                a[2, 5] = WXXY - u * v / t * WXZ;
                                a[3, 5] = WXYY - u * v / t * WYZ;
                                a[1, 5] = WXYZ - u * v / t * WZZ;
                                a[5, 5] = WXXYY - u * v / t * WXYZ;
                                a[6, 5] = WXYYZ - u * v / t * WYZZ;
                                a[7, 5] = WXXYZ - u * v / t * WXZZ;
                                a[8, 5] = WXXXY - u * v / t * WXXZ;
                                a[9, 5] = WXYYY - u * v / t * WYYZ;
                                a[10, 5] = WXYZZ - u * v / t * WZZZ;

                                a[4, 6] = WYZ - v * WZ;
                                a[2, 6] = WXYZ - v * WXZ;
                                a[3, 6] = WYYZ - v * WYZ;
                                a[1, 6] = WYZZ - v * WZZ;
                                a[5, 6] = WXYYZ - v * WXYZ;
                                a[6, 6] = WYYZZ - v * WYZZ;
                                a[7, 6] = WXYZZ - v * WXZZ;
                                a[8, 6] = WXXYZ - v * WXXZ;
                                a[9, 6] = WYYYZ - v * WYYZ;
                                a[10, 6] = WYZZZ - v * WZZZ;

                                a[4, 7] = WXZ - u * WZ;
                                a[2, 7] = WXXZ - u * WXZ;
                                a[3, 7] = WXYZ - u * WYZ;
                                a[1, 7] = WXZZ - u * WZZ;
                                a[5, 7] = WXXYZ - u * WXYZ;
                                a[6, 7] = WXYZZ - u * WYZZ;
                                a[7, 7] = WXXZZ - u * WXZZ;
                                a[8, 7] = WXXXZ - u * WXXZ;
                                a[9, 7] = WXYYZ - u * WYYZ;
                                a[10, 7] = WXZZZ - u * WZZZ;

                                a[4, 8] = WXX - Math.Pow(u, 2.0) / t * WZ;
                                a[2, 8] = WXXX - Math.Pow(u, 2.0) / t * WXZ;
                                a[3, 8] = WXXY - Math.Pow(u, 2.0) / t * WYZ;
                                a[1, 8] = WXXZ - Math.Pow(u, 2.0) / t * WZZ;
                                a[5, 8] = WXXXY - Math.Pow(u, 2.0) / t * WXYZ;
                                a[6, 8] = WXXYZ - Math.Pow(u, 2.0) / t * WYZZ;
                                a[7, 8] = WXXXZ - Math.Pow(u, 2.0) / t * WXZZ;
                                a[8, 8] = WXXXX - Math.Pow(u, 2.0) / t * WXXZ;
                                a[9, 8] = WXXYY - Math.Pow(u, 2.0) / t * WYYZ;
                                a[10, 8] = WXXZZ - Math.Pow(u, 2.0) / t * WZZZ;

                                a[4, 9] = WYY - Math.Pow(v, 2.0) / t * WZ;
                                a[2, 9] = WXYY - Math.Pow(v, 2.0) / t * WXZ;
                                a[3, 9] = WYYY - Math.Pow(v, 2.0) / t * WYZ;
                                a[1, 9] = WYYZ - Math.Pow(v, 2.0) / t * WZZ;
                                a[5, 9] = WXYYY - Math.Pow(v, 2.0) / t * WXYZ;
                                a[6, 9] = WYYYZ - Math.Pow(v, 2.0) / t * WYZZ;
                                a[7, 9] = WXYYZ - Math.Pow(v, 2.0) / t * WXZZ;
                                a[8, 9] = WXXYY - Math.Pow(v, 2.0) / t * WXXZ;
                                a[9, 9] = WYYYY - Math.Pow(v, 2.0) / t * WYYZ;
                                a[10, 9] = WYYZZ - Math.Pow(v, 2.0) / t * WZZZ;

                                a[4, 10] = WZZ - t * WZ;
                                a[2, 10] = WXZZ - t * WXZ;
                                a[3, 10] = WYZZ - t * WYZ;
                                a[1, 10] = WZZZ - t * WZZ;
                                a[5, 10] = WXYZZ - t * WXYZ;
                                a[6, 10] = WYZZZ - t * WYZZ;
                                a[7, 10] = WXZZZ - t * WXZZ;
                                a[8, 10] = WXXZZ - t * WXXZ;
                                a[9, 10] = WYYZZ - t * WYYZ;
                                a[10, 10] = WZZZZ - t * WZZZ;

                                // The right side with t and dz is t·Σ w·φr·Fp − Fm·Σ w·φr·dz.
                                b[4] = t * WF - Fm * WZ;
                                b[2] = t * WXF - Fm * WXZ;
                                b[3] = t * WYF - Fm * WYZ;
                                b[1] = t * WZF - Fm * WZZ;
                                b[5] = t * WXYF - Fm * WXYZ;
                                b[6] = t * WYZF - Fm * WYZZ;
                                b[7] = t * WXZF - Fm * WXZZ;
                                b[8] = t * WXXF - Fm * WXXZ;
                                b[9] = t * WYYF - Fm * WYYZ;
                                b[10] = t * WZZF - Fm * WZZZ;
                            }
                            // ガウス－ジョルダンの消去法
                            Gauss_Jordan();

                            // 推定モデル(Weighted Average）
                            F[i, j, k] = b[1];
                        }
                    }
                    else if (Wm == 0.0)
                    {
                        // α = 0 and a point on the node: its weight is infinite, so it gives the value.
                        F[i, j, k] = Fm;
                    }
                    else
                    {
                        // With CheckBox1 checked and Wm nonzero, these are the plain normal
                        // equations of the weighted least-squares fit over all observations. They
                        // are multiplied through by Wm, so the nearest point's weight becomes 1
                        // and every other weight becomes w·Wm. Entry a[r, c] is φr·φc at the
                        // nearest point plus Wm·Σ w·φr·φc, so the matrix is symmetric and its rows
                        // are in natural order. Example: a[1, 1] = 1 + Wa·Wm. An observation on
                        // the node does not force the node's value here.
                        a[1, 1] = 1.0 + Wa * Wm;
                        a[1, 2] = u + WX * Wm;
                        a[1, 3] = v + WY * Wm;
                        a[1, 4] = t + WZ * Wm;
                        a[1, 5] = u * v + WXY * Wm;
                        a[1, 6] = v * t + WYZ * Wm;
                        a[1, 7] = u * t + WXZ * Wm;
                        a[1, 8] = Math.Pow(u, 2.0) + WXX * Wm;
                        a[1, 9] = Math.Pow(v, 2.0) + WYY * Wm;
                        a[1, 10] = Math.Pow(t, 2.0) + WZZ * Wm;

                        // Row 2 is the equation tested against dx, so each entry is dx times a
                        // basis term; for example, a[2, 5] = u²·v + Wm·WXXY.
                        a[2, 1] = u + WX * Wm;
                        a[2, 2] = Math.Pow(u, 2.0) + WXX * Wm;
                        a[2, 3] = u * v + WXY * Wm;
                        a[2, 4] = u * t + WXZ * Wm;
                        a[2, 5] = Math.Pow(u, 2.0) * v + WXXY * Wm;
                        a[2, 6] = u * v * t + WXYZ * Wm;
                        a[2, 7] = Math.Pow(u, 2.0) * t + WXXZ * Wm;
                        a[2, 8] = Math.Pow(u, 3.0) + WXXX * Wm;
                        a[2, 9] = u * Math.Pow(v, 2.0) + WXYY * Wm;
                        a[2, 10] = u * Math.Pow(t, 2.0) + WXZZ * Wm;

                        a[3, 1] = v + WY * Wm;
                        a[3, 2] = u * v + WXY * Wm;
                        a[3, 3] = Math.Pow(v, 2.0) + WYY * Wm;
                        a[3, 4] = v * t + WYZ * Wm;
                        a[3, 5] = u * Math.Pow(v, 2.0) + WXYY * Wm;
                        a[3, 6] = Math.Pow(v, 2.0) * t + WYYZ * Wm;
                        a[3, 7] = u * v * t + WXYZ * Wm;
                        a[3, 8] = Math.Pow(u, 2.0) * v + WXXY * Wm;
                        a[3, 9] = Math.Pow(v, 3.0) + WYYY * Wm;
                        a[3, 10] = v * Math.Pow(t, 2.0) + WYZZ * Wm;

                        a[4, 1] = t + WZ * Wm;
                        a[4, 2] = u * t + WXZ * Wm;
                        a[4, 3] = v * t + WYZ * Wm;
                        a[4, 4] = Math.Pow(t, 2.0) + WZZ * Wm;
                        a[4, 5] = u * v * t + WXYZ * Wm;
                        a[4, 6] = v * Math.Pow(t, 2.0) + WYZZ * Wm;
                        a[4, 7] = u * Math.Pow(t, 2.0) + WXZZ * Wm;
                        a[4, 8] = Math.Pow(u, 2.0) * t + WXXZ * Wm;
                        a[4, 9] = Math.Pow(v, 2.0) * t + WYYZ * Wm;
                        a[4, 10] = Math.Pow(t, 3.0) + WZZZ * Wm;

                        // Rows 5 to 7 pair a cross term with each basis term, as in a[5, 5] =
                        // u²·v² + Wm·WXXYY.
                        a[5, 1] = u * v + WXY * Wm;
                        a[5, 2] = Math.Pow(u, 2.0) * v + WXXY * Wm;
                        a[5, 3] = u * Math.Pow(v, 2.0) + WXYY * Wm;
                        a[5, 4] = u * v * t + WXYZ * Wm;
                        a[5, 5] = Math.Pow(u, 2.0) * Math.Pow(v, 2.0) + WXXYY * Wm;
                        a[5, 6] = u * Math.Pow(v, 2.0) * t + WXYYZ * Wm;
                        a[5, 7] = Math.Pow(u, 2.0) * v * t + WXXYZ * Wm;
                        a[5, 8] = Math.Pow(u, 3.0) * v + WXXXY * Wm;
                        a[5, 9] = u * Math.Pow(v, 3.0) + WXYYY * Wm;
                        a[5, 10] = u * v * Math.Pow(t, 2.0) + WXYZZ * Wm;

                        a[6, 1] = v * t + WYZ * Wm;
                        a[6, 2] = u * v * t + WXYZ * Wm;
                        a[6, 3] = Math.Pow(v, 2.0) * t + WYYZ * Wm;
                        a[6, 4] = v * Math.Pow(t, 2.0) + WYZZ * Wm;
                        a[6, 5] = u * Math.Pow(v, 2.0) * t + WXYYZ * Wm;
                        a[6, 6] = Math.Pow(v, 2.0) * Math.Pow(t, 2.0) + WYYZZ * Wm;
                        a[6, 7] = u * v * Math.Pow(t, 2.0) + WXYZZ * Wm;
                        a[6, 8] = Math.Pow(u, 2.0) * v * t + WXXYZ * Wm;
                        a[6, 9] = Math.Pow(v, 3.0) * t + WYYYZ * Wm;
                        a[6, 10] = v * Math.Pow(t, 3.0) + WYZZZ * Wm;

                        a[7, 1] = u * t + WXZ * Wm;
                        a[7, 2] = Math.Pow(u, 2.0) * t + WXXZ * Wm;
                        a[7, 3] = u * v * t + WXYZ * Wm;
                        a[7, 4] = u * Math.Pow(t, 2.0) + WXZZ * Wm;
                        a[7, 5] = Math.Pow(u, 2.0) * v * t + WXXYZ * Wm;
                        a[7, 6] = u * v * Math.Pow(t, 2.0) + WXYZZ * Wm;
                        a[7, 7] = Math.Pow(u, 2.0) * Math.Pow(t, 2.0) + WXXZZ * Wm;
                        a[7, 8] = Math.Pow(u, 3.0) * t + WXXXZ * Wm;
                        a[7, 9] = u * Math.Pow(v, 2.0) * t + WXYYZ * Wm;
                        a[7, 10] = u * Math.Pow(t, 3.0) + WXZZZ * Wm;

                        // Rows 8 to 10 pair a square with each basis term, so the fourth-order
                        // moments appear here, as in a[8, 8] = u⁴ + Wm·WXXXX.
                        a[8, 1] = Math.Pow(u, 2.0) + WXX * Wm;
                        a[8, 2] = Math.Pow(u, 3.0) + WXXX * Wm;
                        a[8, 3] = Math.Pow(u, 2.0) * v + WXXY * Wm;
                        a[8, 4] = Math.Pow(u, 2.0) * t + WXXZ * Wm;
                        a[8, 5] = Math.Pow(u, 3.0) * v + WXXXY * Wm;
                        a[8, 6] = Math.Pow(u, 2.0) * v * t + WXXYZ * Wm;
                        a[8, 7] = Math.Pow(u, 3.0) * t + WXXXZ * Wm;
                        a[8, 8] = Math.Pow(u, 4.0) + WXXXX * Wm;
                        a[8, 9] = Math.Pow(u, 2.0) * Math.Pow(v, 2.0) + WXXYY * Wm;
                        a[8, 10] = Math.Pow(u, 2.0) * Math.Pow(t, 2.0) + WXXZZ * Wm;

                        a[9, 1] = Math.Pow(v, 2.0) + WYY * Wm;
                        a[9, 2] = u * Math.Pow(v, 2.0) + WXYY * Wm;
                        a[9, 3] = Math.Pow(v, 3.0) + WYYY * Wm;
                        a[9, 4] = Math.Pow(v, 2.0) * t + WYYZ * Wm;
                        a[9, 5] = u * Math.Pow(v, 3.0) + WXYYY * Wm;
                        a[9, 6] = Math.Pow(v, 3.0) * t + WYYYZ * Wm;
                        a[9, 7] = u * Math.Pow(v, 2.0) * t + WXYYZ * Wm;
                        a[9, 8] = Math.Pow(u, 2.0) * Math.Pow(v, 2.0) + WXXYY * Wm;
                        a[9, 9] = Math.Pow(v, 4.0) + WYYYY * Wm;
                        a[9, 10] = Math.Pow(v, 2.0) * Math.Pow(t, 2.0) + WYYZZ * Wm;

                        a[10, 1] = Math.Pow(t, 2.0) + WZZ * Wm;
                        a[10, 2] = u * Math.Pow(t, 2.0) + WXZZ * Wm;
                        a[10, 3] = v * Math.Pow(t, 2.0) + WYZZ * Wm;
                        a[10, 4] = Math.Pow(t, 3.0) + WZZZ * Wm;
                        a[10, 5] = u * v * Math.Pow(t, 2.0) + WXYZZ * Wm;
                        a[10, 6] = v * Math.Pow(t, 3.0) + WYZZZ * Wm;
                        a[10, 7] = u * Math.Pow(t, 3.0) + WXZZZ * Wm;
                        a[10, 8] = Math.Pow(u, 2.0) * Math.Pow(t, 2.0) + WXXZZ * Wm;
                        a[10, 9] = Math.Pow(v, 2.0) * Math.Pow(t, 2.0) + WYYZZ * Wm;
                        a[10, 10] = Math.Pow(t, 4.0) + WZZZZ * Wm;

                        // The right side is φr at the nearest point times Fm, plus Wm·Σ w·φr·Fp.
                        // After the solve, b[1] is the constant term, which is the fitted
                        // quadratic at zero offset, that is, at the node itself.
                        b[1] = Fm + WF * Wm;
                        b[2] = u * Fm + WXF * Wm;
                        b[3] = v * Fm + WYF * Wm;
                        b[4] = t * Fm + WZF * Wm;
                        b[5] = u * v * Fm + WXYF * Wm;
                        b[6] = v * t * Fm + WYZF * Wm;
                        b[7] = u * t * Fm + WXZF * Wm;
                        b[8] = Math.Pow(u, 2.0) * Fm + WXXF * Wm;
                        b[9] = Math.Pow(v, 2.0) * Fm + WYYF * Wm;
                        b[10] = Math.Pow(t, 2.0) * Fm + WZZF * Wm;
                        // ガウス－ジョルダンの消去法
                        Gauss_Jordan();

                        // 推定モデル
                        F[i, j, k] = b[1];
                    }

                }
                //プログレスバーの表示
                My.MyProject.Forms.Form2.ProgressBar1.Value = ((int)(Math.Round((double)i / Nx * 100.0)));
            }
        }
    }
}
}
