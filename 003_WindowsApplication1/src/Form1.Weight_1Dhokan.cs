/*
 * Fills the 3D grid F with values interpolated from scattered points Xp, Yp, Zp and Fp, which are
 * 1-based and number idmax, using either a distance-weighted average or a weighted local linear
 * fit, and also snapshots the grid geometry. Both interpolators visit every node i, j, k and scan
 * all points. They keep the nearest point apart in Rm, Rmin, Fm and Wm, and fold every other point
 * into weighted sums with weight 1/(R²+α²)^s. The node value is then formed with the nearest
 * point's weight multiplied out. Loop counters, sums and results are form fields, so the grid
 * arrays, point arrays and counts must be set before either method runs.
 */
using Microsoft.VisualBasic;
using System;
using System.Windows.Forms;

namespace WindowsApplication1
{
	public partial class Form1 : Form
	{
		/// <summary>
		/// Copies grid counts, spacings and the F range into the ...1 and _o fields and rebuilds
		/// 1-based coordinate arrays, leaving slot 0 of each array unused.
		/// </summary>
		private void OriginalKeep2()
		{
			Nx1 = Nx;
			Ny1 = Ny;
			Nz1 = Nz;
			Dx1 = Dx;
			Dy1 = Dy;
			Dz1 = Dz;
			X1 = new double[checked((int)(Nx + 1))];
			Y1 = new double[checked((int)(Ny + 1))];
			Z1 = new double[checked((int)(Nz + 1))];
			long num = Nx;
			for (i = 1L; i <= num; i = checked(i + 1L))
			{
				// Node 1 sits at Xmin; for example, Xmin = 0, Dx = 0.5 and i = 3 give X1[3] = 1.0.
				X1[(int)i] = (double)Xmin + (double)(i - 1L) * Dx;
			}
			long num3 = Ny;
			for (j = 1L; j <= num3; j = checked(j + 1L))
			{
				Y1[(int)j] = (double)Ymin + (double)(j - 1L) * Dy;
			}
			long num4 = Nz;
			for (k = 1L; k <= num4; k = checked(k + 1L))
			{
				Z1[(int)k] = (double)Zmin + (double)(k - 1L) * Dz;
			}
			Fmin_o = Fmin;
			Fmax_o = Fmax;
		}

		private void Weight_Average()
		{
			// F is reallocated on every call with slot 0 of each dimension unused, which matches
			// the 1-based loops.
			F = new double[checked((int)(Nx + 1)), checked((int)(Ny + 1)), checked((int)(Nz + 1))];
			// Conversion.Val reads the leading number of the text, so empty or non-numeric text
			// gives 0; with α = 0 a point lying exactly on a node makes Wm zero.
			α = Conversion.Val(αT.Text);
			s = Conversion.Val(sT.Text);
			long num = Nx;
			for (i = 1L; i <= num; i = checked(i + 1L))
			{
				long num3 = Ny;
				for (j = 1L; j <= num3; j = checked(j + 1L))
				{
					long num5 = Nz;
					for (k = 1L; k <= num5; k = checked(k + 1L))
					{
						WF = 0.0;
						Wa = 0.0;
						// Rm starts far above any expected distance, so point 1 becomes the first
						// nearest candidate.
						Rm = 9000000000.0;
						long num7 = idmax;
						for (n = 1L; n <= num7; n = checked(n + 1L))
						{
							R = Math.Pow(Math.Pow((double)Xp[(int)n] - X[(int)i], 2.0) + Math.Pow((double)Yp[(int)n] - Y[(int)j], 2.0) + Math.Pow((double)Zp[(int)n] - Z[(int)k], 2.0), 0.5);
							// Only a strictly closer point replaces the nearest; a point tied with
							// it goes to the else branch as an ordinary point.
							if (Rm > R)
							{
								if (n > 1)
								{
									// Rm and Rmin still describe the displaced nearest point here,
									// so its own weight is added to the sums before they are
									// overwritten.
									Wn = 1.0 / Math.Pow(Math.Pow(Rm, 2.0) + Math.Pow(α, 2.0), s);
									WF += (double)Wn * Fp[(int)Rmin];
									Wa += (double)Wn;
									Rm = (double)R;
									Rmin = n;
									Fm = (double)Fp[(int)n];
									// Wm is the reciprocal of the nearest point's weight, kept in
									// that form so it can be zero without a division.
									Wm = Math.Pow(Math.Pow(Rm, 2.0) + Math.Pow(α, 2.0), s);
								}
								else if (n == 1)
								{
									Rm = (double)R;
									Rmin = n;
									Fm = (double)Fp[(int)n];
									Wm = Math.Pow(Math.Pow(Rm, 2.0) + Math.Pow(α, 2.0), s);
								}
							}
							else
							{
								Wn = 1.0 / Math.Pow(Math.Pow(R, 2.0) + Math.Pow(α, 2.0), s);
								WF += (double)Wn * Fp[(int)n];
								Wa += (double)Wn;
							}
						}
						// Equals (Fm/Wm + WF)/(1/Wm + Wa), the weighted mean over all points,
						// multiplied through by Wm so that Wm = 0 gives exactly Fm. Example: Fm =
						// 2, Wm = 1, WF = 3 and Wa = 1 give 5/2 = 2.5.
						F[(int)i, (int)j, (int)k] = (Fm + WF * Wm) / (1.0 + Wa * Wm);
					}
				}
				// Progress in percent after each X slice: i = 5 of Nx = 20 shows 25.
				My.MyProject.Forms.Form2.ProgressBar1.Value = checked((int)Math.Round((double)i / (double)Nx * 100.0));
			}
		}

		private void Weight_1Dhokan()
		{
			// The four unknowns use indices 1 to 4 of a and b; index 0 is unused.
			a = new double[5, 5];
			b = new double[5];
			F = new double[checked((int)(Nx + 1)), checked((int)(Ny + 1)), checked((int)(Nz + 1))];
			nn = 4L;
			α = Conversion.Val(αT.Text);
			s = Conversion.Val(sT.Text);
			long num = Nx;
			for (i = 1L; i <= num; i = checked(i + 1L))
			{
				long num3 = Ny;
				for (j = 1L; j <= num3; j = checked(j + 1L))
				{
					long num5 = Nz;
					for (k = 1L; k <= num5; k = checked(k + 1L))
					{
						// Per-node weighted moments of the offsets (point minus node), their
						// products, and the value times each offset, all excluding the current
						// nearest point.
						WX = 0.0;
						WY = 0.0;
						WZ = 0.0;
						WXX = 0.0;
						WXY = 0.0;
						WXZ = 0.0;
						WYY = 0.0;
						WYZ = 0.0;
						WZZ = 0.0;
						WF = 0.0;
						WXF = 0.0;
						WYF = 0.0;
						WZF = 0.0;
						Wa = 0.0;
						Rm = 9000000000.0;
						long num7 = idmax;
						for (n = 1L; n <= num7; n = checked(n + 1L))
						{
							R = Math.Pow(Math.Pow((double)Xp[(int)n] - X[(int)i], 2.0) + Math.Pow((double)Yp[(int)n] - Y[(int)j], 2.0) + Math.Pow((double)Zp[(int)n] - Z[(int)k], 2.0), 0.5);
							if (Rm > R)
							{
								if (n > 1)
								{
									// As in Weight_Average, the displaced nearest point Rmin
									// enters every moment with its own weight before it is
									// replaced.
									Wn = 1.0 / Math.Pow(Math.Pow(Rm, 2.0) + Math.Pow(α, 2.0), s);
									Wa += (double)Wn;
									WX += Wn * ((double)Xp[(int)Rmin] - X[(int)i]);
									WXX += (double)Wn * ((double)(Xp[(int)Rmin] - X[(int)i]) * (double)(Xp[(int)Rmin] - X[(int)i]));
									WY += Wn * ((double)Yp[(int)Rmin] - Y[(int)j]);
									WYY += (double)Wn * ((double)(Yp[(int)Rmin] - Y[(int)j]) * (double)(Yp[(int)Rmin] - Y[(int)j]));
									WZ += Wn * ((double)Zp[(int)Rmin] - Z[(int)k]);
									WZZ += (double)Wn * Math.Pow((double)Zp[(int)Rmin] - Z[(int)k], 2.0);
									WXY += (double)Wn * ((double)(Xp[(int)Rmin] - X[(int)i]) * (double)(Yp[(int)Rmin] - Y[(int)j]));
									WXZ += (double)Wn * ((double)(Zp[(int)Rmin] - Z[(int)k]) * (double)(Xp[(int)Rmin] - X[(int)i]));
									WYZ += (double)Wn * ((double)(Zp[(int)Rmin] - Z[(int)k]) * (double)(Yp[(int)Rmin] - Y[(int)j]));
									WF += Wn * Fp[(int)Rmin];
									WXF += (double)Wn * ((double)Fp[(int)Rmin] * (double)(Xp[(int)Rmin] - X[(int)i]));
									WYF += (double)Wn * ((double)Fp[(int)Rmin] * (double)(Yp[(int)Rmin] - Y[(int)j]));
									WZF += (double)Wn * ((double)Fp[(int)Rmin] * (double)(Zp[(int)Rmin] - Z[(int)k]));
									Rm = (double)R;
									Rmin = n;
									Xm = (double)Xp[(int)n];
									Ym = (double)Yp[(int)n];
									Zm = (double)Zp[(int)n];
									Fm = (double)Fp[(int)n];
									Wm = Math.Pow(Math.Pow(Rm, 2.0) + Math.Pow(α, 2.0), s);
									// u, v and t are the nearest point's offset from the node;
									// after the scan they describe the final nearest point.
									u = Xm - X[(int)i];
									v = Ym - Y[(int)j];
									t = Zm - Z[(int)k];
								}
								else if (n == 1)
								{
									Rm = (double)R;
									Rmin = n;
									Xm = (double)Xp[(int)n];
									Ym = (double)Yp[(int)n];
									Zm = (double)Zp[(int)n];
									Fm = (double)Fp[(int)n];
									Wm = Math.Pow(Math.Pow(Rm, 2.0) + Math.Pow(α, 2.0), s);
									u = Xm - X[(int)i];
									v = Ym - Y[(int)j];
									t = Zm - Z[(int)k];
								}
							}
							else
							{
								Wn = 1.0 / Math.Pow(Math.Pow(R, 2.0) + Math.Pow(α, 2.0), s);
								Wa += (double)Wn;
								WX += Wn * ((double)Xp[(int)n] - X[(int)i]);
								WXX += (double)Wn * ((double)(Xp[(int)n] - X[(int)i]) * (double)(Xp[(int)n] - X[(int)i]));
								WY += Wn * ((double)Yp[(int)n] - Y[(int)j]);
								WYY += (double)Wn * ((double)(Yp[(int)n] - Y[(int)j]) * (double)(Yp[(int)n] - Y[(int)j]));
								WZ += Wn * ((double)Zp[(int)n] - Z[(int)k]);
								WZZ += (double)Wn * Math.Pow((double)Zp[(int)n] - Z[(int)k], 2.0);
								WXY += (double)Wn * ((double)(Xp[(int)n] - X[(int)i]) * (double)(Yp[(int)n] - Y[(int)j]));
								WXZ += (double)Wn * ((double)(Zp[(int)n] - Z[(int)k]) * (double)(Xp[(int)n] - X[(int)i]));
								WYZ += (double)Wn * ((double)(Zp[(int)n] - Z[(int)k]) * (double)(Yp[(int)n] - Y[(int)j]));
								WF += Wn * Fp[(int)n];
								WXF += (double)Wn * ((double)Fp[(int)n] * (double)(Xp[(int)n] - X[(int)i]));
								WYF += (double)Wn * ((double)Fp[(int)n] * (double)(Yp[(int)n] - Y[(int)j]));
								WZF += (double)Wn * ((double)Fp[(int)n] * (double)(Zp[(int)n] - Z[(int)k]));
							}
						}
						// An unchecked CheckBox1 selects the system below, whose rows are divided
						// by one offset component; a checked box selects the plain normal
						// equations.
						if (!CheckBox1.Checked)
						{
							// When the nearest point lies on the node its value is used directly,
							// since every branch below divides by u, v or t.
							if (u == 0.0 & v == 0.0 & t == 0.0)
							{
								F[(int)i, (int)j, (int)k] = (double)Fm;
							}
							else
							{
								// Rows are divided by the largest of |u|, |v| and |t|, which is
								// nonzero here. Ties take the first matching branch, so |u| = |v|
								// uses u. Example: u = 0.2, v = -0.5 and t = 0.1 divide by v.
								if (Math.Abs(u) >= Math.Abs(v) & Math.Abs(u) >= Math.Abs(t))
								{
									a[1, 1] = (double)(u * Wa - WX);
									a[1, 2] = 1.0 + Wm * WX / u;
									a[1, 3] = (double)(WY - v / u * WX);
									a[1, 4] = (double)(WZ - t / u * WX);
									a[2, 1] = (double)(u * WX - WXX);
									a[2, 2] = (double)(u + Wm * WXX / u);
									a[2, 3] = (double)(WXY - v / u * WXX);
									a[2, 4] = (double)(WXZ - t / u * WXX);
									a[3, 1] = (double)(u * WY - WXY);
									a[3, 2] = (double)(v + Wm * WXY / u);
									a[3, 3] = (double)(WYY - v / u * WXY);
									a[3, 4] = (double)(WYZ - t / u * WXY);
									a[4, 1] = (double)(u * WZ - WXZ);
									a[4, 2] = (double)(t + Wm * WXZ / u);
									a[4, 3] = (double)(WYZ - v / u * WXZ);
									a[4, 4] = (double)(WZZ - t / u * WXZ);
									// Each right-hand side pairs a value moment scaled by the
									// pivot offset with Fm times the matching offset moment.
									b[1] = (double)(u * WF - Fm * WX);
									b[2] = (double)(u * WXF - Fm * WXX);
									b[3] = (double)(u * WYF - Fm * WXY);
									b[4] = (double)(u * WZF - Fm * WXZ);
								}
								else if (Math.Abs(v) >= Math.Abs(u) & Math.Abs(v) >= Math.Abs(t))
								{
									// Same layout as the u branch, with v as the divisor, so the
									// Wm term moves to column 3.
									a[1, 1] = (double)(v * Wa - WY);
									a[1, 2] = (double)(WX - u / v * WY);
									a[1, 3] = 1.0 + Wm * WY / v;
									a[1, 4] = (double)(WZ - t / v * WY);
									a[2, 1] = (double)(v * WX - WXY);
									a[2, 2] = (double)(WXX - u / v * WXY);
									a[2, 3] = (double)(u + Wm * WXY / v);
									a[2, 4] = (double)(WXZ - t / v * WXY);
									a[3, 1] = (double)(v * WY - WYY);
									a[3, 2] = (double)(WXY - u / v * WYY);
									a[3, 3] = (double)(v + Wm * WYY / v);
									a[3, 4] = (double)(WYZ - t / v * WYY);
									a[4, 1] = (double)(v * WZ - WYZ);
									a[4, 2] = (double)(WXZ - u / v * WYZ);
									a[4, 3] = (double)(t + Wm * WYZ / v);
									a[4, 4] = (double)(WZZ - t / v * WYZ);
									b[1] = (double)(v * WF - Fm * WY);
									b[2] = (double)(v * WXF - Fm * WXY);
									b[3] = (double)(v * WYF - Fm * WYY);
									b[4] = (double)(v * WZF - Fm * WYZ);
								}
								else if (Math.Abs(t) >= Math.Abs(u) & Math.Abs(t) >= Math.Abs(v))
								{
									// Same layout again, with t as the divisor and the Wm term in
									// column 4.
									a[1, 1] = (double)(t * Wa - WZ);
									a[1, 2] = (double)(WX - u / t * WZ);
									a[1, 3] = (double)(WY - v / t * WZ);
									a[1, 4] = 1.0 + Wm * WZ / t;
									a[2, 1] = (double)(t * WX - WXZ);
									a[2, 2] = (double)(WXX - u / t * WXZ);
									a[2, 3] = (double)(WXY - v / t * WXZ);
									a[2, 4] = (double)(u + Wm * WXZ / t);
									a[3, 1] = (double)(t * WY - WYZ);
									a[3, 2] = (double)(WXY - u / t * WYZ);
									a[3, 3] = (double)(WYY - v / t * WYZ);
									a[3, 4] = (double)(v + Wm * WYZ / t);
									a[4, 1] = (double)(t * WZ - WZZ);
									a[4, 2] = (double)(WXZ - u / t * WZZ);
									a[4, 3] = (double)(WYZ - v / t * WZZ);
									a[4, 4] = (double)(t + Wm * WZZ / t);
									b[1] = (double)(t * WF - Fm * WZ);
									b[2] = (double)(t * WXF - Fm * WXZ);
									b[3] = (double)(t * WYF - Fm * WYZ);
									b[4] = (double)(t * WZF - Fm * WZZ);
								}
								// After Gauss_Jordan, b[1] is taken as the node value.
								Gauss_Jordan();
								F[(int)i, (int)j, (int)k] = b[1];
							}
						}
						else if (CheckBox1.Checked & Wm == 0.0)
						{
							// α = 0 and a point on the node: its weight is infinite, so it gives the value.
							F[(int)i, (int)j, (int)k] = Fm;
						}
						else if (CheckBox1.Checked)
						{
							// Checked: ordinary weighted least-squares normal equations,
							// multiplied through by Wm so the nearest point's weight 1/Wm becomes
							// 1. The matrix is symmetric.
							a[1, 1] = 1.0 + Wa * Wm;
							// The unknowns are the constant term followed by the X, Y and Z slopes
							// of F ≈ c1 + c2·dx + c3·dy + c4·dz, with offsets measured from the
							// node.
							a[1, 2] = u + WX * Wm;
							a[1, 3] = v + WY * Wm;
							a[1, 4] = t + WZ * Wm;
							a[2, 1] = u + WX * Wm;
							a[2, 2] = Math.Pow(u, 2.0) + WXX * Wm;
							a[2, 3] = u * v + WXY * Wm;
							a[2, 4] = u * t + WXZ * Wm;
							a[3, 1] = v + WY * Wm;
							a[3, 2] = u * v + WXY * Wm;
							a[3, 3] = Math.Pow(v, 2.0) + WYY * Wm;
							a[3, 4] = v * t + WYZ * Wm;
							a[4, 1] = t + WZ * Wm;
							a[4, 2] = u * t + WXZ * Wm;
							a[4, 3] = v * t + WYZ * Wm;
							a[4, 4] = Math.Pow(t, 2.0) + WZZ * Wm;
							// Right-hand sides are the weighted value moments, with the nearest
							// point contributing Fm and its offsets at weight 1.
							b[1] = Fm + WF * Wm;
							b[2] = u * Fm + WXF * Wm;
							b[3] = v * Fm + WYF * Wm;
							b[4] = t * Fm + WZF * Wm;
							// Because offsets are measured from the node, the constant term b[1]
							// is the fitted value at the node itself.
							Gauss_Jordan();
							F[(int)i, (int)j, (int)k] = b[1];
						}
					}
				}
				// Updated once per X slice, as in Weight_Average.
				My.MyProject.Forms.Form2.ProgressBar1.Value = checked((int)Math.Round((double)i / (double)Nx * 100.0));
			}
		}
	}
}
