/*
 * Builds a 3-D grid of values F at the nodes (X[i], Y[j], Z[k]) from scattered samples (Xp[n],
 * Yp[n], Zp[n]) with values Fp[n]. It fits a ten-term quadratic in the offsets from each node to
 * the samples within radius Ro and stores the fit's first unknown. For each node, the sample loop
 * keeps the nearest in-range sample apart (Xm, Ym, Zm, Fm, its offsets u, v, t and Wm) and folds
 * every other in-range sample into moment sums weighted by 1/(R²+α²)^s. With CheckBox1 unchecked,
 * one coefficient is eliminated through the nearest sample's offsets; with it checked, the nearest
 * sample joins an ordinary weighted least-squares system, and either system is written into the
 * shared a and b before Gauss_Jordan is called and b[1] becomes the node value. Nodes with fewer
 * than MNP in-range samples get 9E+150 unless, in unchecked mode, the nearest sits on the node,
 * and α and s come from the αT and sT text boxes while Form2's progress bar follows the outer
 * index.
 */
using System;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace WindowsApplication1
{
    [DesignerGenerated()]
    public partial class Form1 : System.Windows.Forms.Form
    {
        /// <summary>
        /// Each node from 1 to Nx, Ny, Nz is handled on its own, but the sums, nearest-sample
        /// fields and loop counters are form members, so each node's pass must clear them first, as
        /// the body does. Before the call, Xp, Yp, Zp and Fp must be filled for indices 1..idmax,
        /// X, Y and Z for 1..Nx, 1..Ny and 1..Nz, and Ro and MNP must be set. Any earlier F is
        /// replaced.
        /// </summary>
        private void Weight_2Dhokan_Ro()
        {
            // Each dimension gets one extra slot because indexing is 1-based. The loops never
            // touch index 0, so the zero planes of F stay at 0.0. The checked casts throw
            // OverflowException if a count plus one does not fit in an int.
            F = new double[checked((int)(Nx + 1L)), checked((int)(Ny + 1L)), checked((int)(Nz + 1L))];
            // The ten unknowns live at indices 1..10, so index 0 of a and b is never used. Both
            // are refilled for each fitted node and are handed to Gauss_Jordan through the form
            // rather than as arguments.
            a = new double[11, 11];
            b = new double[11];
            // num counts the samples within Ro for the current node, the nearest included. It must
            // start at zero so that the first in-range sample takes the nearest-only branch
            // instead of the displacement branch.
            long num = 0L;
            // nn is set to 10, matching the ten unknowns held at indices 1..10 of a and b.
            nn = 10L;
            // Conversion.Val reads the leading numeric part of the text, so "2.5m" gives 2.5 and
            // text that starts with no number gives 0. With α at 0, the term R²+α² is zero for a
            // sample exactly on a node, which is the situation the Wm == 0 test further down
            // catches.
            α = Conversion.Val(αT.Text);
            s = Conversion.Val(sT.Text);
            // i, j, k and n are form members rather than locals, so they keep their last values
            // after the method returns. Each loop bound is copied into a local before its loop
            // starts.
            long num2 = Nx;
            for (i = 1L; i <= num2; i = checked(i + 1L))
            {
                long num3 = Ny;
                for (j = 1L; j <= num3; j = checked(j + 1L))
                {
                    long num4 = Nz;
                    for (k = 1L; k <= num4; k = checked(k + 1L))
                    {
                        // The per-node accumulators must be zeroed here because they are form
                        // members and would otherwise carry over from the previous node. Each name
                        // lists the offset factors it sums, weighted by Wn, with dx = Xp − X[i],
                        // dy = Yp − Y[j] and dz = Zp − Z[k]. For example, Wa is Σ Wn, WX is Σ
                        // Wn·dx, WXXY is Σ Wn·dx²·dy, and WZZZZ is Σ Wn·dz⁴.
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
                        // The names ending in F are the same weighted sums multiplied by the
                        // sample value, for example WXYF = Σ Wn·dx·dy·Fp. They make up the
                        // right-hand side of the system.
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
                        // Rm holds the distance of the nearest in-range sample found so far.
                        // Starting it at 9E+09 lets the first sample within Ro replace it, as long
                        // as Ro stays below that value.
                        Rm = 9E+09;
                        // Every sample is tested against every node, so the work grows with
                        // Nx·Ny·Nz·idmax.
                        long num5 = idmax;
                        for (n = 1L; n <= num5; n = checked(n + 1L))
                        {
                            // Euclidean distance from sample n to the node. For a sample at (3, 4,
                            // 0) and a node at (0, 0, 0), R = √(9 + 16 + 0) = 5.
                            R = Math.Pow(Math.Pow(Xp[checked((int)n)] - X[(int)i], 2.0) + Math.Pow(Yp[checked((int)n)] - Y[(int)j], 2.0) + Math.Pow(Zp[checked((int)n)] - Z[(int)k], 2.0), 0.5);
                            // Samples farther than Ro are ignored entirely and are not counted in
                            // num. A sample exactly at distance Ro is included.
                            if (R <= Ro)
                            {
                                // Only a strictly smaller distance replaces the nearest. When two
                                // samples are equally close, the one with the lower index stays
                                // nearest and the other goes into the sums.
                                if (Rm > R)
                                {
                                    // A nearer sample has arrived after another was already
                                    // nearest, so the previous nearest (index Rmin, distance Rm)
                                    // is moved into the sums before it is replaced. This keeps
                                    // every in-range sample except the final nearest in the sums
                                    // exactly once.
                                    if (num > 0L)
                                    {
                                        // Weight of the displaced nearest, computed from its own
                                        // distance Rm before Rm is overwritten. For Rm = 2, α = 1
                                        // and s = 1 it is 1/(4 + 1) = 0.2; for s = 2 it is 1/25 =
                                        // 0.04.
                                        Wn = 1.0 / Math.Pow(Math.Pow(Rm, 2.0) + Math.Pow(α, 2.0), s);
                                        // checked has no effect on double arithmetic, so these
                                        // sums never throw. A result too large for a double
                                        // becomes infinity instead.
                                        Wa = checked(Wa + Wn);
                                        WX = checked(WX + Wn * (Xp[(int)Rmin] - X[(int)i]));
                                        WY = checked(WY + Wn * (Yp[(int)Rmin] - Y[(int)j]));
                                        WZ = checked(WZ + Wn * (Zp[(int)Rmin] - Z[(int)k]));
                                        WXY = checked(WXY + Wn * (Xp[(int)Rmin] - X[(int)i]) * (Yp[(int)Rmin] - Y[(int)j]));
                                        WYZ = checked(WYZ + Wn * (Yp[(int)Rmin] - Y[(int)j]) * (Zp[(int)Rmin] - Z[(int)k]));
                                        WXZ = checked(WXZ + Wn * (Zp[(int)Rmin] - Z[(int)k]) * (Xp[(int)Rmin] - X[(int)i]));
                                        WXX = checked(WXX + Wn * Math.Pow(Xp[(int)Rmin] - X[(int)i], 2.0));
                                        WYY = checked(WYY + Wn * Math.Pow(Yp[(int)Rmin] - Y[(int)j], 2.0));
                                        WZZ = checked(WZZ + Wn * Math.Pow(Zp[(int)Rmin] - Z[(int)k], 2.0));
                                        WXXY = checked(WXXY + Wn * Math.Pow(Xp[(int)Rmin] - X[(int)i], 2.0) * (Yp[(int)Rmin] - Y[(int)j]));
                                        WXYZ = checked(WXYZ + Wn * (Xp[(int)Rmin] - X[(int)i]) * (Yp[(int)Rmin] - Y[(int)j]) * (Zp[(int)Rmin] - Z[(int)k]));
                                        WXXZ = checked(WXXZ + Wn * Math.Pow(Xp[(int)Rmin] - X[(int)i], 2.0) * (Zp[(int)Rmin] - Z[(int)k]));
                                        // Third- and fourth-order sums are kept because the system
                                        // multiplies pairs of quadratic basis terms. For example,
                                        // dx² times dx·dy needs WXXXY, and dx² times dx² needs
                                        // WXXXX.
                                        WXXX = checked(WXXX + Wn * Math.Pow(Xp[(int)Rmin] - X[(int)i], 3.0));
                                        WXYY = checked(WXYY + Wn * (Xp[(int)Rmin] - X[(int)i]) * Math.Pow(Yp[(int)Rmin] - Y[(int)j], 2.0));
                                        WXZZ = checked(WXZZ + Wn * (Xp[(int)Rmin] - X[(int)i]) * Math.Pow(Zp[(int)Rmin] - Z[(int)k], 2.0));
                                        WYYZ = checked(WYYZ + Wn * Math.Pow(Yp[(int)Rmin] - Y[(int)j], 2.0) * (Zp[(int)Rmin] - Z[(int)k]));
                                        WYYY = checked(WYYY + Wn * Math.Pow(Yp[(int)Rmin] - Y[(int)j], 3.0));
                                        WYZZ = checked(WYZZ + Wn * (Yp[(int)Rmin] - Y[(int)j]) * Math.Pow(Zp[(int)Rmin] - Z[(int)k], 2.0));
                                        WZZZ = checked(WZZZ + Wn * Math.Pow(Zp[(int)Rmin] - Z[(int)k], 3.0));
                                        WXXYY = checked(WXXYY + Wn * Math.Pow(Xp[(int)Rmin] - X[(int)i], 2.0) * Math.Pow(Yp[(int)Rmin] - Y[(int)j], 2.0));
                                        WXYYZ = checked(WXYYZ + Wn * (Xp[(int)Rmin] - X[(int)i]) * Math.Pow(Yp[(int)Rmin] - Y[(int)j], 2.0) * (Zp[(int)Rmin] - Z[(int)k]));
                                        WXXYZ = checked(WXXYZ + Wn * Math.Pow(Xp[(int)Rmin] - X[(int)i], 2.0) * (Yp[(int)Rmin] - Y[(int)j]) * (Zp[(int)Rmin] - Z[(int)k]));
                                        WXXXY = checked(WXXXY + Wn * Math.Pow(Xp[(int)Rmin] - X[(int)i], 3.0) * (Yp[(int)Rmin] - Y[(int)j]));
                                        WXYYY = checked(WXYYY + Wn * (Xp[(int)Rmin] - X[(int)i]) * Math.Pow(Yp[(int)Rmin] - Y[(int)j], 3.0));
                                        WXYZZ = checked(WXYZZ + Wn * (Xp[(int)Rmin] - X[(int)i]) * (Yp[(int)Rmin] - Y[(int)j]) * Math.Pow(Zp[(int)Rmin] - Z[(int)k], 2.0));
                                        WYYZZ = checked(WYYZZ + Wn * Math.Pow(Yp[(int)Rmin] - Y[(int)j], 2.0) * Math.Pow(Zp[(int)Rmin] - Z[(int)k], 2.0));
                                        WYYYZ = checked(WYYYZ + Wn * Math.Pow(Yp[(int)Rmin] - Y[(int)j], 3.0) * (Zp[(int)Rmin] - Z[(int)k]));
                                        WYZZZ = checked(WYZZZ + Wn * (Yp[(int)Rmin] - Y[(int)j]) * Math.Pow(Zp[(int)Rmin] - Z[(int)k], 3.0));
                                        WXXZZ = checked(WXXZZ + Wn * Math.Pow(Xp[(int)Rmin] - X[(int)i], 2.0) * Math.Pow(Zp[(int)Rmin] - Z[(int)k], 2.0));
                                        WXXXZ = checked(WXXXZ + Wn * Math.Pow(Xp[(int)Rmin] - X[(int)i], 3.0) * (Zp[(int)Rmin] - Z[(int)k]));
                                        WXZZZ = checked(WXZZZ + Wn * (Xp[(int)Rmin] - X[(int)i]) * Math.Pow(Zp[(int)Rmin] - Z[(int)k], 3.0));
                                        WXXXX = checked(WXXXX + Wn * Math.Pow(Xp[(int)Rmin] - X[(int)i], 4.0));
                                        WYYYY = checked(WYYYY + Wn * Math.Pow(Yp[(int)Rmin] - Y[(int)j], 4.0));
                                        WZZZZ = checked(WZZZZ + Wn * Math.Pow(Zp[(int)Rmin] - Z[(int)k], 4.0));
                                        // The value-weighted sums use Fp at the displaced index
                                        // Rmin, matching the offsets used in the sums above.
                                        WF = checked(WF + Wn * Fp[(int)Rmin]);
                                        WXF = checked(WXF + Wn * (Xp[(int)Rmin] - X[(int)i]) * Fp[(int)Rmin]);
                                        WYF = checked(WYF + Wn * (Yp[(int)Rmin] - Y[(int)j]) * Fp[(int)Rmin]);
                                        WZF = checked(WZF + Wn * (Zp[(int)Rmin] - Z[(int)k]) * Fp[(int)Rmin]);
                                        WXYF = checked(WXYF + Wn * (Xp[(int)Rmin] - X[(int)i]) * (Yp[(int)Rmin] - Y[(int)j]) * Fp[(int)Rmin]);
                                        WYZF = checked(WYZF + Wn * (Yp[(int)Rmin] - Y[(int)j]) * (Zp[(int)Rmin] - Z[(int)k]) * Fp[(int)Rmin]);
                                        WXZF = checked(WXZF + Wn * (Xp[(int)Rmin] - X[(int)i]) * (Zp[(int)Rmin] - Z[(int)k]) * Fp[(int)Rmin]);
                                        WXXF = checked(WXXF + Wn * Math.Pow(Xp[(int)Rmin] - X[(int)i], 2.0) * Fp[(int)Rmin]);
                                        WYYF = checked(WYYF + Wn * Math.Pow(Yp[(int)Rmin] - Y[(int)j], 2.0) * Fp[(int)Rmin]);
                                        WZZF = checked(WZZF + Wn * Math.Pow(Zp[(int)Rmin] - Z[(int)k], 2.0) * Fp[(int)Rmin]);
                                        // The new sample becomes the nearest. Its distance, index,
                                        // coordinates and value are kept so that the fit after the
                                        // loop can treat it apart from the sums.
                                        Rm = R;
                                        Rmin = n;
                                        Xm = Xp[checked((int)n)];
                                        Ym = Yp[checked((int)n)];
                                        Zm = Zp[checked((int)n)];
                                        Fm = Fp[checked((int)n)];
                                        // Wm is (Rm² + α²)^s, the reciprocal of the weight the Wn
                                        // formula would give the nearest sample. With Rm = 1, α =
                                        // 1 and s = 1 it is 2, standing for a weight of 0.5. It is
                                        // zero when Rm and α are both 0 and s is positive.
                                        Wm = Math.Pow(Math.Pow(Rm, 2.0) + Math.Pow(α, 2.0), s);
                                        // u, v and t are the nearest sample's offsets from the
                                        // node, measured the same way as dx, dy and dz in the
                                        // sums, so the nearest's terms line up with the moments.
                                        u = Xm - X[checked((int)i)];
                                        v = Ym - Y[checked((int)j)];
                                        t = Zm - Z[checked((int)k)];
                                    }
                                    else if (num == 0L)
                                    {
                                        // This branch handles the first point found within Ro.
                                        // Nothing has been summed yet, so the point only becomes
                                        // the nearest candidate.
                                        Rm = R;
                                        Rmin = n;
                                        Xm = Xp[checked((int)n)];
                                        Ym = Yp[checked((int)n)];
                                        Zm = Zp[checked((int)n)];
                                        Fm = Fp[checked((int)n)];
                                        // Same reciprocal weight as for a later nearest, computed
                                        // here from the first in-range distance.
                                        Wm = Math.Pow(Math.Pow(Rm, 2.0) + Math.Pow(α, 2.0), s);
                                        // u, v and t are form members and are not cleared per
                                        // node. They describe the current node only once num is
                                        // above zero, which is why the coincidence test after the
                                        // loop also checks num.
                                        u = Xm - X[checked((int)i)];
                                        v = Ym - Y[checked((int)j)];
                                        t = Zm - Z[checked((int)k)];
                                    }
                                }
                                else
                                {
                                    // A sample in range but not nearer than the current nearest
                                    // goes straight into the sums, weighted by its own distance R.
                                    // A sample whose distance ties with Rm also lands here.
                                    Wn = 1.0 / Math.Pow(Math.Pow(R, 2.0) + Math.Pow(α, 2.0), s);
                                    Wa = checked(Wa + Wn);
                                    WX = checked(WX + Wn * (Xp[(int)n] - X[(int)i]));
                                    WY = checked(WY + Wn * (Yp[(int)n] - Y[(int)j]));
                                    WZ = checked(WZ + Wn * (Zp[(int)n] - Z[(int)k]));
                                    WXY = checked(WXY + Wn * (Xp[(int)n] - X[(int)i]) * (Yp[(int)n] - Y[(int)j]));
                                    WYZ = checked(WYZ + Wn * (Yp[(int)n] - Y[(int)j]) * (Zp[(int)n] - Z[(int)k]));
                                    WXZ = checked(WXZ + Wn * (Zp[(int)n] - Z[(int)k]) * (Xp[(int)n] - X[(int)i]));
                                    WXX = checked(WXX + Wn * Math.Pow(Xp[(int)n] - X[(int)i], 2.0));
                                    WYY = checked(WYY + Wn * Math.Pow(Yp[(int)n] - Y[(int)j], 2.0));
                                    WZZ = checked(WZZ + Wn * Math.Pow(Zp[(int)n] - Z[(int)k], 2.0));
                                    WXXY = checked(WXXY + Wn * Math.Pow(Xp[(int)n] - X[(int)i], 2.0) * (Yp[(int)n] - Y[(int)j]));
                                    WXYZ = checked(WXYZ + Wn * (Xp[(int)n] - X[(int)i]) * (Yp[(int)n] - Y[(int)j]) * (Zp[(int)n] - Z[(int)k]));
                                    WXXZ = checked(WXXZ + Wn * Math.Pow(Xp[(int)n] - X[(int)i], 2.0) * (Zp[(int)n] - Z[(int)k]));
                                    WXXX = checked(WXXX + Wn * Math.Pow(Xp[(int)n] - X[(int)i], 3.0));
                                    WXYY = checked(WXYY + Wn * (Xp[(int)n] - X[(int)i]) * Math.Pow(Yp[(int)n] - Y[(int)j], 2.0));
                                    WXZZ = checked(WXZZ + Wn * (Xp[(int)n] - X[(int)i]) * Math.Pow(Zp[(int)n] - Z[(int)k], 2.0));
                                    WYYZ = checked(WYYZ + Wn * Math.Pow(Yp[(int)n] - Y[(int)j], 2.0) * (Zp[(int)n] - Z[(int)k]));
                                    WYYY = checked(WYYY + Wn * Math.Pow(Yp[(int)n] - Y[(int)j], 3.0));
                                    WYZZ = checked(WYZZ + Wn * (Yp[(int)n] - Y[(int)j]) * Math.Pow(Zp[(int)n] - Z[(int)k], 2.0));
                                    WZZZ = checked(WZZZ + Wn * Math.Pow(Zp[(int)n] - Z[(int)k], 3.0));
                                    WXXYY = checked(WXXYY + Wn * Math.Pow(Xp[(int)n] - X[(int)i], 2.0) * Math.Pow(Yp[(int)n] - Y[(int)j], 2.0));
                                    WXYYZ = checked(WXYYZ + Wn * (Xp[(int)n] - X[(int)i]) * Math.Pow(Yp[(int)n] - Y[(int)j], 2.0) * (Zp[(int)n] - Z[(int)k]));
                                    WXXYZ = checked(WXXYZ + Wn * Math.Pow(Xp[(int)n] - X[(int)i], 2.0) * (Yp[(int)n] - Y[(int)j]) * (Zp[(int)n] - Z[(int)k]));
                                    WXXXY = checked(WXXXY + Wn * Math.Pow(Xp[(int)n] - X[(int)i], 3.0) * (Yp[(int)n] - Y[(int)j]));
                                    WXYYY = checked(WXYYY + Wn * (Xp[(int)n] - X[(int)i]) * Math.Pow(Yp[(int)n] - Y[(int)j], 3.0));
                                    WXYZZ = checked(WXYZZ + Wn * (Xp[(int)n] - X[(int)i]) * (Yp[(int)n] - Y[(int)j]) * Math.Pow(Zp[(int)n] - Z[(int)k], 2.0));
                                    WYYZZ = checked(WYYZZ + Wn * Math.Pow(Yp[(int)n] - Y[(int)j], 2.0) * Math.Pow(Zp[(int)n] - Z[(int)k], 2.0));
                                    WYYYZ = checked(WYYYZ + Wn * Math.Pow(Yp[(int)n] - Y[(int)j], 3.0) * (Zp[(int)n] - Z[(int)k]));
                                    WYZZZ = checked(WYZZZ + Wn * (Yp[(int)n] - Y[(int)j]) * Math.Pow(Zp[(int)n] - Z[(int)k], 3.0));
                                    WXXZZ = checked(WXXZZ + Wn * Math.Pow(Xp[(int)n] - X[(int)i], 2.0) * Math.Pow(Zp[(int)n] - Z[(int)k], 2.0));
                                    WXXXZ = checked(WXXXZ + Wn * Math.Pow(Xp[(int)n] - X[(int)i], 3.0) * (Zp[(int)n] - Z[(int)k]));
                                    WXZZZ = checked(WXZZZ + Wn * (Xp[(int)n] - X[(int)i]) * Math.Pow(Zp[(int)n] - Z[(int)k], 3.0));
                                    WXXXX = checked(WXXXX + Wn * Math.Pow(Xp[(int)n] - X[(int)i], 4.0));
                                    WYYYY = checked(WYYYY + Wn * Math.Pow(Yp[(int)n] - Y[(int)j], 4.0));
                                    WZZZZ = checked(WZZZZ + Wn * Math.Pow(Zp[(int)n] - Z[(int)k], 4.0));
                                    // Value-weighted sums for sample n, using the same offsets and
                                    // weight as the moment sums above.
                                    WF = checked(WF + Wn * Fp[(int)n]);
                                    WXF = checked(WXF + Wn * (Xp[(int)n] - X[(int)i]) * Fp[(int)n]);
                                    WYF = checked(WYF + Wn * (Yp[(int)n] - Y[(int)j]) * Fp[(int)n]);
                                    WZF = checked(WZF + Wn * (Zp[(int)n] - Z[(int)k]) * Fp[(int)n]);
                                    WXYF = checked(WXYF + Wn * (Xp[(int)n] - X[(int)i]) * (Yp[(int)n] - Y[(int)j]) * Fp[(int)n]);
                                    WYZF = checked(WYZF + Wn * (Yp[(int)n] - Y[(int)j]) * (Zp[(int)n] - Z[(int)k]) * Fp[(int)n]);
                                    WXZF = checked(WXZF + Wn * (Xp[(int)n] - X[(int)i]) * (Zp[(int)n] - Z[(int)k]) * Fp[(int)n]);
                                    WXXF = checked(WXXF + Wn * Math.Pow(Xp[(int)n] - X[(int)i], 2.0) * Fp[(int)n]);
                                    WYYF = checked(WYYF + Wn * Math.Pow(Yp[(int)n] - Y[(int)j], 2.0) * Fp[(int)n]);
                                    WZZF = checked(WZZF + Wn * Math.Pow(Zp[(int)n] - Z[(int)k], 2.0) * Fp[(int)n]);
                                }
                                // Trace with distances 3, 1, 2 in index order: the first sample
                                // becomes nearest, and the second displaces it, so the first
                                // enters the sums with R = 3. The third enters the sums with R =
                                // 2. num ends at 3, with two samples in the sums and the second as
                                // nearest.
                                num = checked(num + 1L);
                            }
                        }
                        // Unchecked, the system eliminates one coefficient through the nearest
                        // sample's offsets. Checked, the nearest sample is one more weighted term
                        // in a plain least-squares system.
                        if (!CheckBox1.Checked)
                        {
                            // The num > 0 part is needed because u, v and t may be left over from
                            // an earlier node. The test uses exact floating-point equality, so a
                            // sample off the node by any tiny amount goes through the fit instead.
                            if (num > 0L & u == 0.0 & v == 0.0 & t == 0.0)
                            {
                                // Fm is taken as-is once any point lies within Ro. A coincident node
                                // is never marked as sparse.
                                F[checked((int)i), checked((int)j), checked((int)k)] = Fm;
                            }
                            else if (num < MNP)
                            {
                                // Fewer than MNP samples within Ro and no sample on the node, so
                                // no fit is attempted. For example, with num = 3 and MNP = 5 the
                                // node gets 9E+150.
                                F[checked((int)i), checked((int)j), checked((int)k)] = 9E+150;
                            }
                            else
                            {
                                // The unchecked system divides by one offset of the nearest
                                // sample, and the offset with the largest magnitude is chosen.
                                // Once num > 0 and the coincident case is excluded, that offset is
                                // nonzero. Ties go to u before v and v before t, so u = 2, v = −2,
                                // t = 1 takes this u branch.
                                if (Math.Abs(u) >= Math.Abs(v) & Math.Abs(u) >= Math.Abs(t))
                                {
                                    // In the u branch, rows follow the basis 1, dx, dy, dz, dx·dy,
                                    // dy·dz, dx·dz, dx², dy², dz², but rows 1 and 2 are swapped:
                                    // row 2 carries the constant basis and row 1 the dx basis.
                                    // Column 1 is Σ Wn·basis·(u − dx), which gives u·Wa − WX for
                                    // row 2 and u·WX − WXX for row 1.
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
                                    // Column 2 belongs to the eliminated dx coefficient. It holds
                                    // the nearest sample's basis value plus Wm times Σ Wn·basis·dx
                                    // divided by u; row 6, for example, is v·t + Wm·WXYZ/u. It is
                                    // the only column in this branch that uses Wm.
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
                                    // Columns 3 to 10 hold Σ Wn·basis·(m − m₀·dx/u), where m is
                                    // the column's monomial and m₀ its value at the nearest
                                    // sample. Column 3 uses m = dy and m₀ = v, so with u = 2 and v
                                    // = 1 its row 2 is WY − 0.5·WX.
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
                                    // Column 5 uses m = dx·dy with m₀ = u·v, and u·v/u reduces to
                                    // v, so no division appears. Columns 7 and 8 reduce the same
                                    // way, to t and u.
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
                                    // Column 6 uses m = dy·dz with m₀ = v·t, which gives the
                                    // factor v·t/u.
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
                                    // Columns 9 and 10 use dy² and dz², which give the factors
                                    // v²/u and t²/u.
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
                                    // The right-hand side is Σ Wn·basis·(u·Fp − Fm·dx) in the same
                                    // swapped row order as the matrix. b[2] uses the constant
                                    // basis and b[1] the dx basis.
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
                                    // The v branch repeats the construction with v as divisor.
                                    // Rows 1 and 3 swap, so row 3 carries the constant basis and
                                    // row 1 the dy basis, and column 1 is Σ Wn·basis·(v − dy).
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
                                    // Column 2 is now an ordinary monomial column for dx, Σ
                                    // Wn·basis·(dx − (u/v)·dy), because the eliminated coefficient
                                    // is the dy one.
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
                                    // Column 3 takes the role column 2 had in the u branch: the
                                    // nearest sample's basis value plus Wm·Σ Wn·basis·dy/v.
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
                                    // For dx·dy the factor u·v/v reduces to u. For dy·dz (column
                                    // 6) and dy² (column 9) it reduces to t and v.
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
                                    // Column 7 (dx·dz) keeps the full factor u·t/v, and columns 8
                                    // and 10 use u²/v and t²/v.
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
                                    // Right-hand side Σ Wn·basis·(v·Fp − Fm·dy), in the same
                                    // swapped row order as the v-branch matrix.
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
                                    // Reached when t has the largest magnitude. Rows 1 and 4 swap,
                                    // and column 1 is Σ Wn·basis·(t − dz).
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
                                    // Column 4 is the Wm column in the t branch: the nearest basis
                                    // value plus Wm·Σ Wn·basis·dz/t.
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
                                    // Column 5 (dx·dy) keeps the full factor u·v/t. Columns 6
                                    // (dy·dz), 7 (dx·dz) and 10 (dz²) reduce to v, u and t.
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
                                    // Right-hand side Σ Wn·basis·(t·Fp − Fm·dz), in the t branch's
                                    // swapped row order.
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
                                // Gauss_Jordan works on the form's a and b, which must be fully
                                // filled for indices 1..10 before the call. Whatever it leaves in
                                // b[1] is taken as the node value.
                                Gauss_Jordan();
                                // b[1] is the entry for the first unknown, whose column is the one
                                // built from (offset − dx, dy or dz) in each branch.
                                F[checked((int)i), checked((int)j), checked((int)k)] = b[1];
                            }
                        }
                        else
                        {
                            // In this mode, a coincident nearest point is short-circuited only when
                            // its weight is infinite (Wm is zero). Otherwise it goes through the fit
                            // like any other node.
                            if (num < MNP)
                            {
                                // Same sparse-node marker as in the other mode, but it is checked
                                // before any coincidence test.
                                F[checked((int)i), checked((int)j), checked((int)k)] = 9E+150;
                            }
                            else if (Wm == 0.0)
                            {
                                // Wm is zero when Rm = 0, α = 0 and s > 0, as when a sample sits
                                // exactly on the node. Every Wm term below would then vanish and
                                // leave only the nearest sample's single outer product, so its
                                // value is used directly. With α = 0.5 and s = 1, a coincident
                                // sample gives Wm = 0.25 and is fitted normally.
                                F[checked((int)i), checked((int)j), checked((int)k)] = Fm;
                            }
                            else
                            {
                                // The matrix is Σ w·basis_r·basis_c for the basis 1, dx, dy, dz,
                                // dx·dy, dy·dz, dx·dz, dx², dy², dz², multiplied through by Wm.
                                // The nearest sample then contributes its plain basis products,
                                // and each other sample contributes Wn·Wm times them. For Wm = 2
                                // and a sample with Wn = 0.2, that sample's terms are scaled by
                                // 0.4 while the nearest's are scaled by 1.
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
                                // The matrix is symmetric, so row r, column c equals row c, column
                                // r; a[2,1] and a[1,2] are both u + WX·Wm. A change to one entry
                                // must be mirrored in its partner.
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
                                // b[r] is Fm times the nearest's basis value r, plus Wm times the
                                // matching value-weighted sum. For the constant basis this is Fm +
                                // WF·Wm.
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
                                // Same solver call as in the other mode. Row and column 1 belong
                                // to the constant basis, the only basis term that is nonzero at
                                // zero offset, and b[1] is stored afterwards.
                                Gauss_Jordan();
                                F[checked((int)i), checked((int)j), checked((int)k)] = b[1];
                            }
                        }
                        // num must return to zero here. Otherwise the next node's first in-range
                        // sample would take the displacement branch and add the previous node's
                        // nearest, with its stale Rmin and Rm, to the new sums.
                        num = 0L;
                    }
                    // The progress bar depends on i alone but is set once per (i, j) pair, so it
                    // shows the same value Ny times for each i. Halves round to even: i = 1 with
                    // Nx = 8 gives 12.5, which becomes 12, and i = Nx gives 100.
                    WindowsApplication1.My.MyProject.Forms.Form2.ProgressBar1.Value = checked((int)Math.Round(unchecked((double)i / (double)Nx * 100.0)));
                }
            }
        }
    }
}
