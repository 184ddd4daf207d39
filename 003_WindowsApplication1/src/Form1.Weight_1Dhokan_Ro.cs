/*
 * Estimates a value at each node (X[i], Y[j], Z[k]) of a 3D grid from scattered points (Xp, Yp,
 * Zp, Fp, indices 1 to idmax). Only points within distance Ro of the node are used, each weighted
 * by 1/(R²+α²)^s, with α and s read from the αT and sT text boxes. Weight_Average_Ro takes a
 * weighted mean. Weight_1Dhokan_Ro accumulates weighted moment sums of point offsets and values,
 * builds a 4x4 system in a and b for Gauss_Jordan, and picks one of two formulations with
 * CheckBox1. Both methods share form fields for loop counters, sums and nearest-point state, and
 * write into F.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Windows.Forms;

namespace WindowsApplication1
{
    public partial class Form1 : Form
    {
        /// <summary>
        /// For each node, the nearest in-range point is held apart in Rm, Rmin, Fm and Wm. Every
        /// other in-range point adds its weight to Wa and its weight times value to WF. A held
        /// point only joins the sums once a nearer point displaces it.
        /// </summary>
        private void Weight_Average_Ro()
        {
            // F is rebuilt on each call and sized one larger per axis, so indices 1 to Nx, Ny and
            // Nz are used directly and index 0 stays unused.
            F = new double[(int)Nx + 1, (int)Ny + 1, (int)Nz + 1];
            α = Conversion.Val(αT.Text);
            s = Conversion.Val(sT.Text);
            long count = 0L;
            var loopTo = Nx;
            // In the checked block, the long-to-int index casts and the progress-bar conversion
            // throw OverflowException instead of wrapping.
            checked
            {
                for (i = 1L; i <= loopTo; i++)
                {
                    var loopTo1 = Ny;
                    for (j = 1L; j <= loopTo1; j++)
                    {
                        var loopTo2 = Nz;
                        for (k = 1L; k <= loopTo2; k++)
                        {
                            // Sums restart for each node. Rm starts at 9e9, so the first in-range
                            // point becomes the held nearest.
                            WF = 0.0D;
                            Wa = 0.0D;
                            Rm = 9000000000.0D;
                            var loopTo3 = idmax;
                            for (n = 1L; n <= loopTo3; n++)
                            {
                                R = Math.Pow(Math.Pow(Xp[(int)n] - X[(int)i], 2.0D) + Math.Pow(Yp[(int)n] - Y[(int)j], 2.0D) + Math.Pow(Zp[(int)n] - Z[(int)k], 2.0D), 0.5D);
                                // Points farther than Ro are ignored and not counted.
                                if (R <= Ro)
                                {
                                    if (Rm > R)
                                    {
                                        // A nearest point is already held, so it is moved into the
                                        // sums before the new one replaces it.
                                        if (count > 0L)
                                        {
                                            // Wn must use the old Rm before Rm = R runs.
                                            // Reordering would give the displaced point the new
                                            // point's weight.
                                            Wn = 1.0D / Math.Pow(Math.Pow(Rm, 2.0D) + Math.Pow(α, 2.0D), s);
                                            WF += Wn * Fp[(int)Rmin];
                                            Wa += Wn;
                                            Rm = R;
                                            Rmin = n;
                                            Fm = Fp[(int)n];
                                            // Wm stores the reciprocal of the nearest weight,
                                            // (R²+α²)^s, so it can be zero without a division by
                                            // zero.
                                            Wm = Math.Pow(Math.Pow(Rm, 2.0D) + Math.Pow(α, 2.0D), s);
                                        }
                                        else if (count == 0L)
                                        {
                                            Rm = R;
                                            Rmin = n;
                                            Fm = Fp[(int)n];
                                            Wm = Math.Pow(Math.Pow(Rm, 2.0D) + Math.Pow(α, 2.0D), s);
                                        }
                                    }
                                    else
                                    {
                                        // Points at equal or greater distance go straight into the
                                        // sums. With a tie, the first of the equal points stays
                                        // held as nearest.
                                        Wn = 1.0D / Math.Pow(Math.Pow(R, 2.0D) + Math.Pow(α, 2.0D), s);
                                        WF += Wn * Fp[(int)n];
                                        Wa += Wn;
                                    }

                                    // count includes the held nearest point.
                                    ++count;
                                }
                            }

                            // Nodes with fewer than MNP points in range get 9E+150 instead of an
                            // estimate.
                            if (count < MNP)
                            {
                                F[(int)i, (int)j, (int)k] = 9E+150D;
                            }
                            else
                            {
                                // This is (Fm/Wm + WF)/(1/Wm + Wa) multiplied through by Wm, so Wm
                                // = 0 simply yields Fm. Example with α=0 and s=1: nearest at R=1
                                // with F=10 gives Wm=1; another at R=2 with F=20 gives Wn=0.25;
                                // (10+5)/(1+0.25)=12.
                                F[(int)i, (int)j, (int)k] = (Fm + WF * Wm) / (1.0D + Wa * Wm);
                            }

                            // Only count is reset here. The nearest-point fields are overwritten
                            // by the next node's first in-range point.
                            count = 0L;
                        }
                    }

                    // Progress is the finished share of X slices. For example, Nx=50 after i=1
                    // shows 2.
                    My.MyProject.Forms.Form2.ProgressBar1.Value = (int)Math.Round(i / (double)Nx * 100.0D);
                }
            }
        }

        /// <summary>
        /// This uses the same search and nearest-point holding as Weight_Average_Ro. It also sums
        /// weighted offsets dx, dy, dz (point minus node), their products, and F times each offset.
        /// These sums fill a 4x4 system whose b[1] after Gauss_Jordan becomes the node value.
        /// </summary>
        private void Weight_1Dhokan_Ro()
        {
            // a and b are sized 5 so rows and columns 1 to 4 can be indexed directly. nn is set to
            // 4 to match those four rows.
            a = new double[5, 5];
            b = new double[5];
            F = new double[(int)Nx + 1, (int)Ny + 1, (int)Nz + 1];
            long count = 0L;
            nn = 4L;
            α = Conversion.Val(αT.Text);
            s = Conversion.Val(sT.Text);
            var loopTo = Nx;
            checked
            {
                for (i = 1L; i <= loopTo; i++)
                {
                    var loopTo1 = Ny;
                    for (j = 1L; j <= loopTo1; j++)
                    {
                        var loopTo2 = Nz;
                        for (k = 1L; k <= loopTo2; k++)
                        {
                            // WX..WZZ hold Σw·d and Σw·d·d', WF holds Σw·F, and WXF..WZF hold
                            // Σw·F·d. All of them exclude the held nearest point.
                            WX = 0.0D;
                            WY = 0.0D;
                            WZ = 0.0D;
                            WXX = 0.0D;
                            WXY = 0.0D;
                            WXZ = 0.0D;
                            WYY = 0.0D;
                            WYZ = 0.0D;
                            WZZ = 0.0D;
                            WF = 0.0D;
                            WXF = 0.0D;
                            WYF = 0.0D;
                            WZF = 0.0D;
                            Wa = 0.0D;
                            Rm = 9000000000.0D;
                            var loopTo3 = idmax;
                            for (n = 1L; n <= loopTo3; n++)
                            {
                                R = Math.Pow(Math.Pow(Xp[(int)n] - X[(int)i], 2.0D) + Math.Pow(Yp[(int)n] - Y[(int)j], 2.0D) + Math.Pow(Zp[(int)n] - Z[(int)k], 2.0D), 0.5D);
                                if (R <= Ro)
                                {
                                    if (Rm > R)
                                    {
                                        if (count > 0L)
                                        {
                                            // The displaced nearest is flushed using its own
                                            // offsets through Rmin and its weight through the old
                                            // Rm. These lines must run before Rm and Rmin are
                                            // reassigned.
                                            Wn = 1.0D / Math.Pow(Math.Pow(Rm, 2.0D) + Math.Pow(α, 2.0D), s);
                                            Wa += Wn;
                                            WX += Wn * (Xp[(int)Rmin] - X[(int)i]);
                                            WXX += Wn * (Xp[(int)Rmin] - X[(int)i]) * (Xp[(int)Rmin] - X[(int)i]);
                                            WY += Wn * (Yp[(int)Rmin] - Y[(int)j]);
                                            WYY += Wn * (Yp[(int)Rmin] - Y[(int)j]) * (Yp[(int)Rmin] - Y[(int)j]);
                                            WZ += Wn * (Zp[(int)Rmin] - Z[(int)k]);
                                            WZZ += Wn * Math.Pow(Zp[(int)Rmin] - Z[(int)k], 2.0D);
                                            WXY += Wn * (Xp[(int)Rmin] - X[(int)i]) * (Yp[(int)Rmin] - Y[(int)j]);
                                            WXZ += Wn * (Zp[(int)Rmin] - Z[(int)k]) * (Xp[(int)Rmin] - X[(int)i]);
                                            WYZ += Wn * (Zp[(int)Rmin] - Z[(int)k]) * (Yp[(int)Rmin] - Y[(int)j]);
                                            WF += Wn * Fp[(int)Rmin];
                                            WXF += Wn * Fp[(int)Rmin] * (Xp[(int)Rmin] - X[(int)i]);
                                            WYF += Wn * Fp[(int)Rmin] * (Yp[(int)Rmin] - Y[(int)j]);
                                            WZF += Wn * Fp[(int)Rmin] * (Zp[(int)Rmin] - Z[(int)k]);
                                            Rm = R;
                                            Rmin = n;
                                            Xm = Xp[(int)n];
                                            Ym = Yp[(int)n];
                                            Zm = Zp[(int)n];
                                            Fm = Fp[(int)n];
                                            Wm = Math.Pow(Math.Pow(Rm, 2.0D) + Math.Pow(α, 2.0D), s);
                                            // u, v and t are the held nearest point's offsets from
                                            // the node. Both formulations below use them apart
                                            // from the sums.
                                            u = Xm - X[(int)i];
                                            v = Ym - Y[(int)j];
                                            t = Zm - Z[(int)k];
                                        }
                                        else if (count == 0L)
                                        {
                                            Rm = R;
                                            Rmin = n;
                                            Xm = Xp[(int)n];
                                            Ym = Yp[(int)n];
                                            Zm = Zp[(int)n];
                                            Fm = Fp[(int)n];
                                            Wm = Math.Pow(Math.Pow(Rm, 2.0D) + Math.Pow(α, 2.0D), s);
                                            u = Xm - X[(int)i];
                                            v = Ym - Y[(int)j];
                                            t = Zm - Z[(int)k];
                                        }
                                    }
                                    else
                                    {
                                        // Same sums for a point that does not become the nearest.
                                        Wn = 1.0D / Math.Pow(Math.Pow(R, 2.0D) + Math.Pow(α, 2.0D), s);
                                        Wa += Wn;
                                        WX += Wn * (Xp[(int)n] - X[(int)i]);
                                        WXX += Wn * (Xp[(int)n] - X[(int)i]) * (Xp[(int)n] - X[(int)i]);
                                        WY += Wn * (Yp[(int)n] - Y[(int)j]);
                                        WYY += Wn * (Yp[(int)n] - Y[(int)j]) * (Yp[(int)n] - Y[(int)j]);
                                        WZ += Wn * (Zp[(int)n] - Z[(int)k]);
                                        WZZ += Wn * Math.Pow(Zp[(int)n] - Z[(int)k], 2.0D);
                                        WXY += Wn * (Xp[(int)n] - X[(int)i]) * (Yp[(int)n] - Y[(int)j]);
                                        WXZ += Wn * (Zp[(int)n] - Z[(int)k]) * (Xp[(int)n] - X[(int)i]);
                                        WYZ += Wn * (Zp[(int)n] - Z[(int)k]) * (Yp[(int)n] - Y[(int)j]);
                                        WF += Wn * Fp[(int)n];
                                        WXF += Wn * Fp[(int)n] * (Xp[(int)n] - X[(int)i]);
                                        WYF += Wn * Fp[(int)n] * (Yp[(int)n] - Y[(int)j]);
                                        WZF += Wn * Fp[(int)n] * (Zp[(int)n] - Z[(int)k]);
                                    }

                                    ++count;
                                }
                            }

                            // When CheckBox1 is unchecked, the system divides by the nearest
                            // point's largest offset component.
                            if (!CheckBox1.Checked)
                            {
                                // A point sitting exactly on the node supplies the value directly.
                                // This check comes before the MNP check, so it applies even with
                                // fewer than MNP points. It also guarantees u, v and t are not all
                                // zero below.
                                if (count > 0L & u == 0.0D & v == 0.0D & t == 0.0D)
                                {
                                    F[(int)i, (int)j, (int)k] = Fm;
                                }
                                else if (count < MNP)
                                {
                                    F[(int)i, (int)j, (int)k] = 9E+150D;
                                }
                                else
                                {
                                    // The axis with the largest |offset| becomes the divisor, so
                                    // the divisor is nonzero. For example, u=0.5, v=-2 and t=1
                                    // selects the v branch. On ties, u is tried first, then v.
                                    if (Math.Abs(u) >= Math.Abs(v) & Math.Abs(u) >= Math.Abs(t))
                                    {
                                        // Row 2 holds the plain weight sums and row 1 the
                                        // dx-weighted sums. Column 2 carries the Wm/u term, and
                                        // each b entry is u times a sum minus Fm times a sum.
                                        a[2, 1] = u * Wa - WX;
                                        a[2, 2] = 1.0D + Wm * WX / u;
                                        a[2, 3] = WY - v / u * WX;
                                        a[2, 4] = WZ - t / u * WX;
                                        a[1, 1] = u * WX - WXX;
                                        a[1, 2] = u + Wm * WXX / u;
                                        a[1, 3] = WXY - v / u * WXX;
                                        a[1, 4] = WXZ - t / u * WXX;
                                        a[3, 1] = u * WY - WXY;
                                        a[3, 2] = v + Wm * WXY / u;
                                        a[3, 3] = WYY - v / u * WXY;
                                        a[3, 4] = WYZ - t / u * WXY;
                                        a[4, 1] = u * WZ - WXZ;
                                        a[4, 2] = t + Wm * WXZ / u;
                                        a[4, 3] = WYZ - v / u * WXZ;
                                        a[4, 4] = WZZ - t / u * WXZ;
                                        b[2] = u * WF - Fm * WX;
                                        b[1] = u * WXF - Fm * WXX;
                                        b[3] = u * WYF - Fm * WXY;
                                        b[4] = u * WZF - Fm * WXZ;
                                    }
                                    else if (Math.Abs(v) >= Math.Abs(u) & Math.Abs(v) >= Math.Abs(t))
                                    {
                                        // Same pattern with v as divisor. Row 3 holds the plain
                                        // sums, row 1 the dy-weighted sums, and column 3 carries
                                        // Wm/v.
                                        a[3, 1] = v * Wa - WY;
                                        a[3, 2] = WX - u / v * WY;
                                        a[3, 3] = 1.0D + Wm * WY / v;
                                        a[3, 4] = WZ - t / v * WY;
                                        a[2, 1] = v * WX - WXY;
                                        a[2, 2] = WXX - u / v * WXY;
                                        a[2, 3] = u + Wm * WXY / v;
                                        a[2, 4] = WXZ - t / v * WXY;
                                        a[1, 1] = v * WY - WYY;
                                        a[1, 2] = WXY - u / v * WYY;
                                        a[1, 3] = v + Wm * WYY / v;
                                        a[1, 4] = WYZ - t / v * WYY;
                                        a[4, 1] = v * WZ - WYZ;
                                        a[4, 2] = WXZ - u / v * WYZ;
                                        a[4, 3] = t + Wm * WYZ / v;
                                        a[4, 4] = WZZ - t / v * WYZ;
                                        b[3] = v * WF - Fm * WY;
                                        b[2] = v * WXF - Fm * WXY;
                                        b[1] = v * WYF - Fm * WYY;
                                        b[4] = v * WZF - Fm * WYZ;
                                    }
                                    else if (Math.Abs(t) >= Math.Abs(u) & Math.Abs(t) >= Math.Abs(v))
                                    {
                                        // Same pattern with t as divisor. Row 4 holds the plain
                                        // sums, row 1 the dz-weighted sums, and column 4 carries
                                        // Wm/t.
                                        a[4, 1] = t * Wa - WZ;
                                        a[4, 2] = WX - u / t * WZ;
                                        a[4, 3] = WY - v / t * WZ;
                                        a[4, 4] = 1.0D + Wm * WZ / t;
                                        a[2, 1] = t * WX - WXZ;
                                        a[2, 2] = WXX - u / t * WXZ;
                                        a[2, 3] = WXY - v / t * WXZ;
                                        a[2, 4] = u + Wm * WXZ / t;
                                        a[3, 1] = t * WY - WYZ;
                                        a[3, 2] = WXY - u / t * WYZ;
                                        a[3, 3] = WYY - v / t * WYZ;
                                        a[3, 4] = v + Wm * WYZ / t;
                                        a[1, 1] = t * WZ - WZZ;
                                        a[1, 2] = WXZ - u / t * WZZ;
                                        a[1, 3] = WYZ - v / t * WZZ;
                                        a[1, 4] = t + Wm * WZZ / t;
                                        b[4] = t * WF - Fm * WZ;
                                        b[2] = t * WXF - Fm * WXZ;
                                        b[3] = t * WYF - Fm * WYZ;
                                        b[1] = t * WZF - Fm * WZZ;
                                    }

                                    // Gauss_Jordan works on the shared a and b fields. The node
                                    // value is read from b[1] after the call.
                                    Gauss_Jordan();
                                    F[(int)i, (int)j, (int)k] = b[1];
                                }
                            }
                            else if (CheckBox1.Checked)
                            {
                                // When CheckBox1 is checked, a symmetric weighted least-squares
                                // system is built over basis 1, dx, dy, dz.
                                if (count < MNP)
                                {
                                    F[(int)i, (int)j, (int)k] = 9E+150D;
                                }
                                else if (Wm == 0.0D)
                                {
                                    // α = 0 and a point on the node: its weight is infinite, so it gives the value.
                                    F[(int)i, (int)j, (int)k] = Fm;
                                }
                                else
                                {
                                    // Every weight is multiplied by Wm, so the held nearest point
                                    // gets weight 1 and enters as its own row terms 1, u, v and t.
                                    // The matrix is symmetric, for example a[1,2] equals a[2,1].
                                    a[1, 1] = 1.0D + Wa * Wm;
                                    a[1, 2] = u + WX * Wm;
                                    a[1, 3] = v + WY * Wm;
                                    a[1, 4] = t + WZ * Wm;
                                    a[2, 1] = u + WX * Wm;
                                    a[2, 2] = Math.Pow(u, 2.0D) + WXX * Wm;
                                    a[2, 3] = u * v + WXY * Wm;
                                    a[2, 4] = u * t + WXZ * Wm;
                                    a[3, 1] = v + WY * Wm;
                                    a[3, 2] = u * v + WXY * Wm;
                                    a[3, 3] = Math.Pow(v, 2.0D) + WYY * Wm;
                                    a[3, 4] = v * t + WYZ * Wm;
                                    a[4, 1] = t + WZ * Wm;
                                    a[4, 2] = u * t + WXZ * Wm;
                                    a[4, 3] = v * t + WYZ * Wm;
                                    a[4, 4] = Math.Pow(t, 2.0D) + WZZ * Wm;
                                    // The right-hand side uses the same scaling: the nearest
                                    // point's F times 1, u, v and t, plus the scaled F sums of the
                                    // other points.
                                    b[1] = Fm + WF * Wm;
                                    b[2] = u * Fm + WXF * Wm;
                                    b[3] = v * Fm + WYF * Wm;
                                    b[4] = t * Fm + WZF * Wm;
                                    // With unknowns ordered constant, then x, y and z slopes, b[1]
                                    // read after Gauss_Jordan is taken as the fit's value at zero
                                    // offset, the node.
                                    Gauss_Jordan();
                                    F[(int)i, (int)j, (int)k] = b[1];
                                }
                            }

                            // count is reset for the next node; the sums are reset at the top of
                            // its loop.
                            count = 0L;
                        }
                    }

                    // Progress is updated once per finished X slice, the same way as in
                    // Weight_Average_Ro.
                    My.MyProject.Forms.Form2.ProgressBar1.Value = (int)Math.Round(i / (double)Nx * 100.0D);
                }
            }
        }
    }
}
