/*
 * Measures how closely a tricubic fit over a regular 3D grid reproduces sample values, and
 * computes two grid-wide derivative sums. Error_Calc runs its stages in a fixed order: Spline_3D,
 * then three PARPQ passes that fill Fxx, Fyy and Fzz, then a per-point evaluation, and last a
 * finite-difference pass. All the arrays, grid sizes and loop counters it uses (i, j, k, n, m, ii,
 * jj, kk and others) are Form1 fields shared with other methods, not locals. Form2's progress bar
 * is shown during the run and restarts for each stage, and the results are written to labels at
 * the end.
 */
using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Windows.Forms;

namespace WindowsApplication1
{
    public partial class Form1 : System.Windows.Forms.Form
    {
        /// <summary>
        /// Produces point statistics (count of evaluated points, exact matches, minimum and maximum
        /// absolute error, summed absolute and relative error) and the sums p and q, writes them to
        /// labels and then enables Button21.
        /// </summary>
        private void Error_Calc()
        {
            double ac = 0.0;
            double ad = 0.0;
            double ae = 0.0;
            double c;
            long d;
            double e;
            double f;
            double g;
            double h;
            double l;
            double o;
            double p;
            double q;
            long r;
            long w;
            long x;
            long y;
            long z;
            long aa;
            double ab;
            double af;
            var ag = new double[4, 4, 4];
            long loopTo1, loopTo2, loopTo3, loopTo4, loopTo5, loopTo6, loopTo7, loopTo8, loopTo9, loopTo10;
            long loopTo11, loopTo12, loopTo13, loopTo14, loopTo15, loopTo16, loopTo17, loopTo18, loopTo19;

            // Points are numbered from 1 to idmax, so the size idmax+1 leaves index 0 unused. Both
            // arrays are reallocated on every call, so results from an earlier run are dropped.
            Fpp = new double[(int)System.Math.Round((double)(idmax + 1))];

            Fsa = new double[(int)System.Math.Round((double)(idmax + 1))];

            // The same progress bar serves every stage below, and each stage drives it from 0 to
            // 100 by its own outer loop counter.
            My.MyProject.Forms.Form2.Visible = true;
            My.MyProject.Forms.Form2.ProgressBar1.Visible = true;

            // Called before the passes below, which read Fx, Fy and Fz, and before the evaluation,
            // which also reads F1 and the mixed-derivative arrays.
            Spline_3D();


            // Fresh zeroed storage over the 1-based grid. Each of the three passes below fills one
            // of these arrays.
            Fxx = new double[(int)(Nx1 + 1), (int)(Ny1 + 1), (int)(Nz1 + 1)];

            Fyy = new double[(int)(Nx1 + 1), (int)(Ny1 + 1), (int)(Nz1 + 1)];

            Fzz = new double[(int)(Nx1 + 1), (int)(Ny1 + 1), (int)(Nz1 + 1)];


            // nn is the length of one grid line for the current direction. The five work arrays
            // are sized nn+1 for 1-based use and are reallocated per direction, because Nx1, Ny1
            // and Nz1 can differ.
            nn = Nx1;
            AAS = new double[(int)(nn + 1)];

            AB = new double[(int)(nn + 1)];

            SM = new double[(int)(nn + 1)];

            AMU = new double[(int)(nn + 1)];

            ALM = new double[(int)(nn + 1)];


            // Reset to 2.0 before each direction's pass along with the fresh arrays, so nothing
            // carries over from the previous direction.
            AMU1 = 2.0;
            ALMN = 2.0;

            {
                var withBlock = this;
                // x pass: for every grid line along x (fixed j and k), SM is loaded from Fx, PARPQ
                // runs, and SM is then copied into Fxx for that line.
                for (k = 1L, loopTo1 = Nz1; k <= loopTo1; k++)
                {
                    for (j = 1L, loopTo2 = Ny1; j <= loopTo2; j++)
                    {
                        // The two ends use a one-sided difference scaled by 4/Dx1, and interior
                        // nodes use 3/(2·Dx1) times a central difference. For Fx values 0, 1, 4
                        // with Dx1 = 1: SM[1] = 4, SM[2] = 1.5·(4−0) = 6, SM[3] = (4−1)·4 = 12.
                        SM[1] = (Fx[2, (int)j, (int)k] - Fx[1, (int)j, (int)k]) * 4.0 / Dx1;
                        SM[(int)nn] = (Fx[(int)nn, (int)j, (int)k] - Fx[(int)(nn - 1L), (int)j, (int)k]) * 4.0 / Dx1;

                        {
                            var withBlock1 = this;
                            for (i = 2L, loopTo3 = nn - 1L; i <= loopTo3; i++)
                                SM[(int)i] = 3.0 / (2.0 * Dx1) * (Fx[(int)(i + 1L), (int)j, (int)k] - Fx[(int)(i - 1L), (int)j, (int)k]);
                        }

                        // PARPQ takes no arguments, so the line's data goes in through the shared
                        // nn and SM, and whatever SM holds on return is taken as the result.
                        withBlock.PARPQ();

                        {
                            var withBlock2 = this;
                            for (i = 1L, loopTo4 = nn; i <= loopTo4; i++)
                                Fxx[(int)i, (int)j, (int)k] = SM[(int)i];
                        }
                    }

                    // Progress follows the outer k loop. For example, k = 3 of Nz1 = 12 gives
                    // round(25.0) = 25.
                    My.MyProject.Forms.Form2.ProgressBar1.Value = (int)System.Math.Round(k / (double)Nz1 * 100.0);
                }



                // y pass, same pattern: nn = Ny1, one line along y for each (i, k), with the
                // result stored in Fyy.
                nn = Ny1;
                AAS = new double[(int)(nn + 1)];

                AB = new double[(int)(nn + 1)];

                SM = new double[(int)(nn + 1)];

                AMU = new double[(int)(nn + 1)];

                ALM = new double[(int)(nn + 1)];


                AMU1 = 2.0;
                ALMN = 2.0;

                for (k = 1L, loopTo5 = Nz1; k <= loopTo5; k++)
                {
                    for (i = 1L, loopTo6 = Nx1; i <= loopTo6; i++)
                    {
                        SM[1] = (Fy[(int)i, 2, (int)k] - Fy[(int)i, 1, (int)k]) * 4.0 / Dy1;
                        SM[(int)nn] = (Fy[(int)i, (int)nn, (int)k] - Fy[(int)i, (int)(nn - 1L), (int)k]) * 4.0 / Dy1;

                        {
                            var withBlock3 = this;
                            for (j = 2L, loopTo7 = nn - 1L; j <= loopTo7; j++)
                                SM[(int)j] = 3.0 / (2.0 * Dy1) * (Fy[(int)i, (int)(j + 1L), (int)k] - Fy[(int)i, (int)(j - 1L), (int)k]);
                        }

                        withBlock.PARPQ();


                        {
                            var withBlock4 = this;
                            for (j = 1L, loopTo8 = nn; j <= loopTo8; j++)
                                Fyy[(int)i, (int)j, (int)k] = SM[(int)j];
                        }
                    }

                    My.MyProject.Forms.Form2.ProgressBar1.Value = (int)System.Math.Round(k / (double)Nz1 * 100.0);
                }



                // z pass: nn = Nz1, one line along z for each (i, j). The outer loop here is i, so
                // progress follows i/Nx1.
                nn = Nz1;
                AAS = new double[(int)(nn + 1)];

                AB = new double[(int)(nn + 1)];

                SM = new double[(int)(nn + 1)];

                AMU = new double[(int)(nn + 1)];

                ALM = new double[(int)(nn + 1)];


                AMU1 = 2.0;
                ALMN = 2.0;

                for (i = 1L, loopTo9 = Nx1; i <= loopTo9; i++)
                {
                    for (j = 1L, loopTo10 = Ny1; j <= loopTo10; j++)
                    {
                        SM[1] = (Fz[(int)i, (int)j, 2] - Fz[(int)i, (int)j, 1]) * 4.0 / Dz1;
                        SM[(int)nn] = (Fz[(int)i, (int)j, (int)nn] - Fz[(int)i, (int)j, (int)(nn - 1L)]) * 4.0 / Dz1;

                        {
                            var withBlock5 = this;
                            for (k = 2L, loopTo11 = nn - 1L; k <= loopTo11; k++)
                                SM[(int)k] = 3.0 / (2.0 * Dz1) * (Fz[(int)i, (int)j, (int)(k + 1L)] - Fz[(int)i, (int)j, (int)(k - 1L)]);
                        }

                        withBlock.PARPQ();


                        {
                            var withBlock6 = this;
                            for (k = 1L, loopTo12 = nn; k <= loopTo12; k++)
                                Fzz[(int)i, (int)j, (int)k] = SM[(int)k];
                        }
                    }

                    My.MyProject.Forms.Form2.ProgressBar1.Value = (int)System.Math.Round(i / (double)Nx1 * 100.0);
                }



                // Accumulators for the point loop. d counts evaluated points and m counts exact
                // matches. f is the minimum absolute error, with −1 meaning none seen yet. e is
                // the maximum and can start at 0 because absolute errors are never negative. h and
                // g sum absolute errors, and ab sums relative errors.
                o = 9000000000.0d;
                l = 0.0;
                h = 0.0;
                g = 0.0;
                ab = 0.0;

                m = 0L;

                d = 0L;

                f = -1.0d;

                e = 0.0;

                {
                    var withBlock7 = this;
                    // Each sample point n from 1 to idmax is either skipped or evaluated against
                    // the fit.
                    for (n = 1L, loopTo13 = idmax; n <= loopTo13; n++)
                    {
                        // A point outside the box X[1]..X[Nx], Y[1]..Y[Ny], Z[1]..Z[Nz] is skipped
                        // entirely. Its Fpp and Fsa entries stay 0 from allocation, and it is not
                        // counted in d.
                        if (Xp[(int)n] < X[1] | X[(int)Nx] < Xp[(int)n] | Yp[(int)n] < Y[1] | Y[(int)Ny] < Yp[(int)n] | Zp[(int)n] < Z[1] | Z[(int)Nz] < Zp[(int)n])
                        {
                        }
                        else
                        {
                            // The linear search keeps the first cell whose closed interval holds
                            // the coordinate, so a point exactly on an interior node goes to the
                            // lower cell. For example, Xp = X[3] matches i = 2, since X[2] ≤ Xp ≤
                            // X[3].
                            for (i = 1L, loopTo14 = Nx - 1L; i <= loopTo14; i++)
                            {
                                if (X[(int)i] <= Xp[(int)n] & Xp[(int)n] <= X[(int)(i + 1L)])
                                {
                                    ii = i;
                                    break;
                                }
                            }

                            for (j = 1L, loopTo15 = Ny - 1L; j <= loopTo15; j++)
                            {
                                if (Y[(int)j] <= Yp[(int)n] & Yp[(int)n] <= Y[(int)(j + 1L)])
                                {
                                    jj = j;
                                    break;
                                }
                            }

                            for (k = 1L, loopTo16 = Nz - 1L; k <= loopTo16; k++)
                            {
                                if (Z[(int)k] <= Zp[(int)n] & Zp[(int)n] <= Z[(int)(k + 1L)])
                                {
                                    kk = k;
                                    break;
                                }
                            }

                            // b holds 64 inputs in eight blocks of eight corners: F1, Fx, Fy, Fz,
                            // Fxy, Fyz, Fxz, Fxyz. Within each block the corner order varies k
                            // fastest, then j, then i: (ii,jj,kk), (ii,jj,kk+1), (ii,jj+1,kk), …,
                            // (ii+1,jj+1,kk+1).
                            b[1] = F1[(int)ii, (int)jj, (int)kk];
                            b[2] = F1[(int)ii, (int)jj, (int)(kk + 1L)];
                            b[3] = F1[(int)ii, (int)(jj + 1L), (int)kk];
                            b[4] = F1[(int)ii, (int)(jj + 1L), (int)(kk + 1L)];
                            b[5] = F1[(int)(ii + 1L), (int)jj, (int)kk];
                            b[6] = F1[(int)(ii + 1L), (int)jj, (int)(kk + 1L)];
                            b[7] = F1[(int)(ii + 1L), (int)(jj + 1L), (int)kk];
                            b[8] = F1[(int)(ii + 1L), (int)(jj + 1L), (int)(kk + 1L)];
                            // Multiplying by the cell widths turns each derivative into one with
                            // respect to a unit local coordinate. The local coordinate used below
                            // is t = (X1[ii+1] − x)/Dx1, which falls as x grows, so each
                            // derivative order flips sign. That gives − for single derivatives, +
                            // for two-factor mixed terms and − for Fxyz.
                            b[9] = -Dx1 * Fx[(int)ii, (int)jj, (int)kk];
                            b[10] = -Dx1 * Fx[(int)ii, (int)jj, (int)(kk + 1L)];
                            b[11] = -Dx1 * Fx[(int)ii, (int)(jj + 1L), (int)kk];
                            b[12] = -Dx1 * Fx[(int)ii, (int)(jj + 1L), (int)(kk + 1L)];
                            b[13] = -Dx1 * Fx[(int)(ii + 1L), (int)jj, (int)kk];
                            b[14] = -Dx1 * Fx[(int)(ii + 1L), (int)jj, (int)(kk + 1L)];
                            b[15] = -Dx1 * Fx[(int)(ii + 1L), (int)(jj + 1L), (int)kk];
                            b[16] = -Dx1 * Fx[(int)(ii + 1L), (int)(jj + 1L), (int)(kk + 1L)];
                            b[17] = -Dy1 * Fy[(int)ii, (int)jj, (int)kk];
                            b[18] = -Dy1 * Fy[(int)ii, (int)jj, (int)(kk + 1L)];
                            b[19] = -Dy1 * Fy[(int)ii, (int)(jj + 1L), (int)kk];
                            b[20] = -Dy1 * Fy[(int)ii, (int)(jj + 1L), (int)(kk + 1L)];
                            b[21] = -Dy1 * Fy[(int)(ii + 1L), (int)jj, (int)kk];
                            b[22] = -Dy1 * Fy[(int)(ii + 1L), (int)jj, (int)(kk + 1L)];
                            b[23] = -Dy1 * Fy[(int)(ii + 1L), (int)(jj + 1L), (int)kk];
                            b[24] = -Dy1 * Fy[(int)(ii + 1L), (int)(jj + 1L), (int)(kk + 1L)];
                            b[25] = -Dz1 * Fz[(int)ii, (int)jj, (int)kk];
                            b[26] = -Dz1 * Fz[(int)ii, (int)jj, (int)(kk + 1L)];
                            b[27] = -Dz1 * Fz[(int)ii, (int)(jj + 1L), (int)kk];
                            b[28] = -Dz1 * Fz[(int)ii, (int)(jj + 1L), (int)(kk + 1L)];
                            b[29] = -Dz1 * Fz[(int)(ii + 1L), (int)jj, (int)kk];
                            b[30] = -Dz1 * Fz[(int)(ii + 1L), (int)jj, (int)(kk + 1L)];
                            b[31] = -Dz1 * Fz[(int)(ii + 1L), (int)(jj + 1L), (int)kk];
                            b[32] = -Dz1 * Fz[(int)(ii + 1L), (int)(jj + 1L), (int)(kk + 1L)];
                            b[33] = Dx1 * Dy1 * Fxy[(int)ii, (int)jj, (int)kk];
                            b[34] = Dx1 * Dy1 * Fxy[(int)ii, (int)jj, (int)(kk + 1L)];
                            b[35] = Dx1 * Dy1 * Fxy[(int)ii, (int)(jj + 1L), (int)kk];
                            b[36] = Dx1 * Dy1 * Fxy[(int)ii, (int)(jj + 1L), (int)(kk + 1L)];
                            b[37] = Dx1 * Dy1 * Fxy[(int)(ii + 1L), (int)jj, (int)kk];
                            b[38] = Dx1 * Dy1 * Fxy[(int)(ii + 1L), (int)jj, (int)(kk + 1L)];
                            b[39] = Dx1 * Dy1 * Fxy[(int)(ii + 1L), (int)(jj + 1L), (int)kk];
                            b[40] = Dx1 * Dy1 * Fxy[(int)(ii + 1L), (int)(jj + 1L), (int)(kk + 1L)];
                            b[41] = Dy1 * Dz1 * Fyz[(int)ii, (int)jj, (int)kk];
                            b[42] = Dy1 * Dz1 * Fyz[(int)ii, (int)jj, (int)(kk + 1L)];
                            b[43] = Dy1 * Dz1 * Fyz[(int)ii, (int)(jj + 1L), (int)kk];
                            b[44] = Dy1 * Dz1 * Fyz[(int)ii, (int)(jj + 1L), (int)(kk + 1L)];
                            b[45] = Dy1 * Dz1 * Fyz[(int)(ii + 1L), (int)jj, (int)kk];
                            b[46] = Dy1 * Dz1 * Fyz[(int)(ii + 1L), (int)jj, (int)(kk + 1L)];
                            b[47] = Dy1 * Dz1 * Fyz[(int)(ii + 1L), (int)(jj + 1L), (int)kk];
                            b[48] = Dy1 * Dz1 * Fyz[(int)(ii + 1L), (int)(jj + 1L), (int)(kk + 1L)];
                            b[49] = Dx1 * Dz1 * Fxz[(int)ii, (int)jj, (int)kk];
                            b[50] = Dx1 * Dz1 * Fxz[(int)ii, (int)jj, (int)(kk + 1L)];
                            b[51] = Dx1 * Dz1 * Fxz[(int)ii, (int)(jj + 1L), (int)kk];
                            b[52] = Dx1 * Dz1 * Fxz[(int)ii, (int)(jj + 1L), (int)(kk + 1L)];
                            b[53] = Dx1 * Dz1 * Fxz[(int)(ii + 1L), (int)jj, (int)kk];
                            b[54] = Dx1 * Dz1 * Fxz[(int)(ii + 1L), (int)jj, (int)(kk + 1L)];
                            b[55] = Dx1 * Dz1 * Fxz[(int)(ii + 1L), (int)(jj + 1L), (int)kk];
                            b[56] = Dx1 * Dz1 * Fxz[(int)(ii + 1L), (int)(jj + 1L), (int)(kk + 1L)];
                            b[57] = -Dx1 * Dy1 * Dz1 * Fxyz[(int)ii, (int)jj, (int)kk];
                            b[58] = -Dx1 * Dy1 * Dz1 * Fxyz[(int)ii, (int)jj, (int)(kk + 1L)];
                            b[59] = -Dx1 * Dy1 * Dz1 * Fxyz[(int)ii, (int)(jj + 1L), (int)kk];
                            b[60] = -Dx1 * Dy1 * Dz1 * Fxyz[(int)ii, (int)(jj + 1L), (int)(kk + 1L)];
                            b[61] = -Dx1 * Dy1 * Dz1 * Fxyz[(int)(ii + 1L), (int)jj, (int)kk];
                            b[62] = -Dx1 * Dy1 * Dz1 * Fxyz[(int)(ii + 1L), (int)jj, (int)(kk + 1L)];
                            b[63] = -Dx1 * Dy1 * Dz1 * Fxyz[(int)(ii + 1L), (int)(jj + 1L), (int)kk];
                            b[64] = -Dx1 * Dy1 * Dz1 * Fxyz[(int)(ii + 1L), (int)(jj + 1L), (int)(kk + 1L)];

                            // Each row r of the 64×64 matrix a, dotted with b, gives one
                            // coefficient. The counters y, z, aa place it in ag with aa varying
                            // fastest: r = 1 → (0,0,0), r = 2 → (0,0,1), r = 5 → (0,1,0), r = 17 →
                            // (1,0,0), r = 64 → (3,3,3).
                            y = 0L;
                            z = 0L;
                            aa = 0L;

                            for (r = 1L; r <= 64L; r++)
                            {
                                c = 0.0d;

                                for (w = 1L; w <= 64L; w++)
                                    c += b[(int)w] * a[(int)r, (int)w];
                                ag[(int)y, (int)z, (int)aa] = c;
                                aa = aa + 1L;

                                if (aa == 4L)
                                {
                                    z = z + 1L;
                                    aa = 0L;
                                }

                                if (z == 4L)
                                {
                                    y = y + 1L;
                                    z = 0L;
                                }
                            }

                            // Evaluates the sum of ag[r,w,x]·u^r·v^w·t^x, with each base being the
                            // distance from the point to the cell's upper node divided by the cell
                            // width. If the point sits exactly on X1[ii+1], Y1[jj+1], Z1[kk+1],
                            // every base is 0, and since Math.Pow(0, 0) is 1 the result is
                            // ag[0,0,0].
                            af = 0.0d;

                            for (r = 0L; r <= 3L; r++)
                            {
                                for (w = 0L; w <= 3L; w++)
                                {
                                    for (x = 0L; x <= 3L; x++)
                                        af += ag[(int)r, (int)w, (int)x] * System.Math.Pow((X1[(int)(ii + 1L)] - Xp[(int)n]) / Dx1, (double)r) * System.Math.Pow((Y1[(int)(jj + 1L)] - Yp[(int)n]) / Dy1, (double)w) * System.Math.Pow((Z1[(int)(kk + 1L)] - Zp[(int)n]) / Dz1, (double)x);
                                }
                            }

                            Fpp[(int)n] = af;

                            // Fsa[n] is the absolute error between the fitted value Fpp and the
                            // sample value Fp.
                            Fsa[(int)n] = System.Math.Abs(Fpp[(int)n] - Fp[(int)n]);

                            // Relative error is added to ab, except when Fp is exactly 0, where
                            // the absolute error is added so there is no division by zero. For
                            // example, Fp = 2 and Fpp = 2.5 adds 0.25.
                            if (Fp[(int)n] == 0.0d)
                                ab += System.Math.Abs(Fpp[(int)n] - Fp[(int)n]);
                            else
                                ab += System.Math.Abs((Fpp[(int)n] - Fp[(int)n]) / Fp[(int)n]);


                            // The first evaluated point seeds the minimum from the −1 marker, and
                            // later points can only lower it. If no point is evaluated, f keeps −1
                            // and that is what ErrorMinL shows.
                            if (f == -1.0d)
                                f = Fsa[(int)n];


                            if (e < Fsa[(int)n])
                                e = Fsa[(int)n];


                            if (f > Fsa[(int)n])
                                f = Fsa[(int)n];

                            d = d + 1L;

                            // Exact matches are counted in m. All other points add their absolute
                            // error to h and g, so h ends up equal to the total absolute error
                            // over all evaluated points.
                            if (Fsa[(int)n] == 0.0d)
                                m = m + 1L;
                            else
                            {
                                h += System.Math.Abs(Fpp[(int)n] - Fp[(int)n]);
                                g += System.Math.Abs(Fpp[(int)n] - Fp[(int)n]);
                            }
                        }

                        // Runs for every n, including skipped points, so the bar reaches 100 at n
                        // = idmax.
                        My.MyProject.Forms.Form2.ProgressBar1.Value = (int)System.Math.Round(n / (double)idmax * 100.0);
                    }




                    // Second stage: p and q are weighted sums over all grid nodes of squared first
                    // and second differences of F1, each multiplied by the cell volume
                    // Dx1·Dy1·Dz1.
                    p = 0.0;
                    q = 0.0;



                    // Overwrites Fx, Fy, Fz, Fxx, Fyy, Fzz, Fxy, Fyz and Fxz with finite
                    // differences of F1, leaving Fxyz alone. The values the point evaluation read
                    // are gone after this loop, so it must stay after that evaluation.
                    for (i = 1L, loopTo17 = Nx1; i <= loopTo17; i++)
                    {
                        for (j = 1L, loopTo18 = Ny1; j <= loopTo18; j++)
                        {
                            for (k = 1L, loopTo19 = Nz1; k <= loopTo19; k++)
                            {
                                // Per-direction weights are 0.5 at the first and last index and
                                // 1.0 inside, as in the trapezoidal rule. Every index from 1 to
                                // the count falls into one of the two branches.
                                if (i == 1L | i == Nx1)
                                    ac = 0.5d;
                                else if (1L < i & i < Nx1)
                                    ac = 1.0;

                                if (j == 1L | j == Ny1)
                                    ad = 0.5d;
                                else if (1L < j & j < Ny1)
                                    ad = 1.0;

                                if (k == 1L | k == Nz1)
                                    ae = 0.5d;
                                else if (1L < k & k < Nz1)
                                    ae = 1.0;
                                //'   ' yoko hidari gawa

                                if (i == 1L)
                                {
                                    // At the first node: forward first difference, and a second
                                    // difference over nodes 1, 2, 3, so F1 must have at least
                                    // three nodes along x.
                                    Fx[(int)i, (int)j, (int)k] = (F1[(int)(i + 1L), (int)j, (int)k] - F1[(int)i, (int)j, (int)k]) / Dx1;
                                    Fxx[(int)i, (int)j, (int)k] = (F1[(int)(i + 2L), (int)j, (int)k] - 2.0d * F1[(int)(i + 1L), (int)j, (int)k] + F1[(int)i, (int)j, (int)k]) / System.Math.Pow(Dx1, 2.0d);
                                }
                                else if (i == Nx1)
                                {
                                    // At the last node Fx is set to 0, and Fxx uses the backward
                                    // stencil over i−2, i−1, i.
                                    Fx[(int)i, (int)j, (int)k] = 0.0d;
                                    Fxx[(int)i, (int)j, (int)k] = (F1[(int)i, (int)j, (int)k] - 2.0d * F1[(int)(i - 1L), (int)j, (int)k] + F1[(int)(i - 2L), (int)j, (int)k]) / System.Math.Pow(Dx1, 2.0d);
                                }
                                else
                                {
                                    // Interior nodes: forward first difference and central second
                                    // difference. For F1 = 1, 4, 9 at i = 1, 2, 3 with Dx1 = 1: at
                                    // i = 2, Fx = 9 − 4 = 5 and Fxx = 9 − 8 + 1 = 2.
                                    Fx[(int)i, (int)j, (int)k] = (F1[(int)(i + 1L), (int)j, (int)k] - F1[(int)i, (int)j, (int)k]) / Dx1;
                                    Fxx[(int)i, (int)j, (int)k] = (F1[(int)(i + 1L), (int)j, (int)k] - 2.0d * F1[(int)i, (int)j, (int)k] + F1[(int)(i - 1L), (int)j, (int)k]) / System.Math.Pow(Dx1, 2.0d);
                                }
                                //'--hukasa gawa-------
                                if (j == 1L)
                                {
                                    // Same three-case stencil along y, using Dy1.
                                    Fy[(int)i, (int)j, (int)k] = (F1[(int)i, (int)(j + 1L), (int)k] - F1[(int)i, (int)j, (int)k]) / Dy1;
                                    Fyy[(int)i, (int)j, (int)k] = (F1[(int)i, (int)(j + 2L), (int)k] - 2.0d * F1[(int)i, (int)(j + 1L), (int)k] + F1[(int)i, (int)j, (int)k]) / System.Math.Pow(Dy1, 2.0d);
                                }
                                else if (j == Ny1)
                                {
                                    Fy[(int)i, (int)j, (int)k] = 0.0d;
                                    Fyy[(int)i, (int)j, (int)k] = (F1[(int)i, (int)j, (int)k] - 2.0d * F1[(int)i, (int)(j - 1L), (int)k] + F1[(int)i, (int)(j - 2L), (int)k]) / System.Math.Pow(Dy1, 2.0d);
                                }
                                else
                                {
                                    Fy[(int)i, (int)j, (int)k] = (F1[(int)i, (int)(j + 1L), (int)k] - F1[(int)i, (int)j, (int)k]) / Dy1;
                                    Fyy[(int)i, (int)j, (int)k] = (F1[(int)i, (int)(j + 1L), (int)k] - 2.0d * F1[(int)i, (int)j, (int)k] + F1[(int)i, (int)(j - 1L), (int)k]) / System.Math.Pow(Dy1, 2.0d);
                                }
                                //'------en men no hou ----------
                                if (k == 1L)
                                {
                                    // Same three-case stencil along z, using Dz1.
                                    Fz[(int)i, (int)j, (int)k] = (F1[(int)i, (int)j, (int)(k + 1L)] - F1[(int)i, (int)j, (int)k]) / Dz1;
                                    Fzz[(int)i, (int)j, (int)k] = (F1[(int)i, (int)j, (int)(k + 2L)] - 2.0d * F1[(int)i, (int)j, (int)(k + 1L)] + F1[(int)i, (int)j, (int)k]) / System.Math.Pow(Dz1, 2.0d);
                                }
                                else if (k == Nz1)
                                {
                                    Fz[(int)i, (int)j, (int)k] = 0.0d;
                                    Fzz[(int)i, (int)j, (int)k] = (F1[(int)i, (int)j, (int)k] - 2.0d * F1[(int)i, (int)j, (int)(k - 1L)] + F1[(int)i, (int)j, (int)(k - 2L)]) / System.Math.Pow(Dz1, 2.0d);
                                }
                                else
                                {
                                    Fz[(int)i, (int)j, (int)k] = (F1[(int)i, (int)j, (int)(k + 1L)] - F1[(int)i, (int)j, (int)k]) / Dz1;
                                    Fzz[(int)i, (int)j, (int)k] = (F1[(int)i, (int)j, (int)(k + 1L)] - 2.0d * F1[(int)i, (int)j, (int)k] + F1[(int)i, (int)j, (int)(k - 1L)]) / System.Math.Pow(Dz1, 2.0d);
                                }

                                //---------2 kai no sabun----------

                                if (i < Nx1 & j < Ny1)
                                    Fxy[(int)i, (int)j, (int)k] = (F1[(int)i, (int)j, (int)k] - F1[(int)(i + 1L), (int)j, (int)k] - F1[(int)i, (int)(j + 1L), (int)k] + F1[(int)(i + 1L), (int)(j + 1L), (int)k]) / (Dx1 * Dy1);
                                else
                                    Fxy[(int)i, (int)j, (int)k] = 0.0d;

                                // Mixed differences (Fxy above, then Fyz and Fxz) combine the four
                                // corners of one cell face, and are set to 0 where the forward
                                // node does not exist. For example, F1 = 0, 1, 1, 3 at (j,k),
                                // (j+1,k), (j,k+1), (j+1,k+1) with unit widths gives Fyz = 0 − 1 −
                                // 1 + 3 = 1.
                                if (j < Ny1 & k < Nz1)
                                    Fyz[(int)i, (int)j, (int)k] = (F1[(int)i, (int)j, (int)k] - F1[(int)i, (int)(j + 1L), (int)k] - F1[(int)i, (int)j, (int)(k + 1L)] + F1[(int)i, (int)(j + 1L), (int)(k + 1L)]) / (Dy1 * Dz1);
                                else
                                    Fyz[(int)i, (int)j, (int)k] = 0.0d;

                                if (i < Nx1 & k < Nz1)
                                    Fxz[(int)i, (int)j, (int)k] = (F1[(int)i, (int)j, (int)k] - F1[(int)(i + 1L), (int)j, (int)k] - F1[(int)i, (int)j, (int)(k + 1L)] + F1[(int)(i + 1L), (int)j, (int)(k + 1L)]) / (Dx1 * Dz1);
                                else
                                    Fxz[(int)i, (int)j, (int)k] = 0.0d;


                                // Each squared first difference is weighted by the product of the
                                // other two directions' weights. At corner node (1,1,1), Fx² gets
                                // 0.5·0.5 = 0.25.
                                p += (ad * ae * System.Math.Pow(Fx[(int)i, (int)j, (int)k], 2.0d) + ac * ae * System.Math.Pow(Fy[(int)i, (int)j, (int)k], 2.0d) + ac * ad * System.Math.Pow(Fz[(int)i, (int)j, (int)k], 2.0d)) * Dx1 * Dy1 * Dz1;

                                // Squared second differences are weighted by ac·ad·ae (0.125 at a
                                // corner). The mixed terms each take the weight of the direction
                                // they do not involve: Fxy² by ae, Fyz² by ac, and Fxz² by ad.
                                q += (ac * ad * ae * (System.Math.Pow(Fxx[(int)i, (int)j, (int)k], 2.0d) + System.Math.Pow(Fyy[(int)i, (int)j, (int)k], 2.0d) + System.Math.Pow(Fzz[(int)i, (int)j, (int)k], 2.0d)) + (ae * System.Math.Pow(Fxy[(int)i, (int)j, (int)k], 2.0d) + ac * System.Math.Pow(Fyz[(int)i, (int)j, (int)k], 2.0d) + ad * System.Math.Pow(Fxz[(int)i, (int)j, (int)k], 2.0d))) * Dx1 * Dy1 * Dz1;
                            }
                        }

                        // Progress follows the outer i loop of this stage.
                        My.MyProject.Forms.Form2.ProgressBar1.Value = (int)System.Math.Round(i / (double)Nx1 * 100.0);
                    }
                }


                // Hides the progress window now that all stages are done.
                My.MyProject.Forms.Form2.Visible = false;
                My.MyProject.Forms.Form2.ProgressBar1.Visible = false;
                // With no evaluated points, both totals show 0 instead of h and ab.
                if (d == 0L)
                {
                    allgosa.Text = Conversions.ToString(0);
                    SoutaiT.Text = "±" + Conversions.ToString(0);
                }
                else
                {
                    allgosa.Text = "±" + Conversions.ToString(h);
                    SoutaiT.Text = "±" + Conversions.ToString(ab);
                }

                // d − m is the number of points with nonzero error. It is evaluated in a checked
                // context, so an overflow throws. NaL shows the leading number Val parses from
                // DataL.Text, which is 0 when the text has none.
                NpL.Text = Conversions.ToString(checked(d - m));
                NaL.Text = Conversions.ToString(Conversion.Val(DataL.Text));
                N0L.Text = Conversions.ToString(m);
                // e and f are the largest and smallest absolute errors among evaluated points.
                ErrorMaxL.Text = Conversions.ToString(e);
                ErrorMinL.Text = Conversions.ToString(f);
                // J1L and J2L show the first- and second-difference sums p and q.
                J1L.Text = Conversions.ToString(p);
                J2L.Text = Conversions.ToString(q);
                // Button21 is enabled only once a full run has reached this point.
                Button21.Enabled = true;
            }
        }
        private void avelgosa_Click(object sender, EventArgs e)
        {
        }
        /// <summary>
        /// Each of the three grid-size boxes re-runs TextOK2 on every edit.
        /// </summary>
        private void NxxT_TextChanged(object sender, EventArgs e)
        {
            TextOK2();
        }
        private void NyyT_TextChanged(object sender, EventArgs e)
        {
            TextOK2();
        }
        private void NzzT_TextChanged(object sender, EventArgs e)
        {
            TextOK2();
        }
    }
}
