/*
 * Solves a small dense linear system in place, and handles the grid export and level settings for
 * the 3-D value grid F. Gauss_Jordan reduces the 1-based arrays a and b of size nn until b holds
 * the solution, swapping rows only when a zero pivot appears. The text-box and check-box handlers
 * keep the start, count, interval and end of a series of levels consistent, and cache them in Sta,
 * Ed and Par. Button7_Click checks those settings, then runs Point_Calc, Calc_1 and Color_Calc in
 * that order. Point_Calc leaves FN, Inta, Sta, Ed and NmaxZ set for the later steps.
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
        /// Gauss-Jordan elimination on a[1..nn,1..nn] and b[1..nn], in place. Each pivot row is
        /// divided by its diagonal, and that column is then cleared from every other row, so a ends
        /// as the identity and b as the solution. Example: a=[[0,2],[1,1]], b=[4,3] swaps to
        /// [[1,1],[0,2]], b=[3,4]. Row 2 becomes [0,1] with b2=2, and clearing row 1 gives
        /// b1=3-2=1, so x=(1,2). Indices are held in byte variables, so they stay within 0–255.
        /// </summary>
        private void Gauss_Jordan()
        {
            double temp;
            double maxAbs;
            byte swapRow;
            double factor;
            byte row, col, other;
            // Only the first pivot is checked before the loop. Later zero pivots are found while
            // eliminating the row above them.
            if (Math.Abs(a[1, 1]) == 0.0)
            {
                maxAbs = 0.0;
                swapRow = 1;
                for (int rp = 1; rp <= nn; rp++)
                {
                    row = (byte)rp;
                    if (maxAbs < Math.Abs(a[row, 1]))
                    {
                        maxAbs = Math.Abs(a[row, 1]);
                        swapRow = row;
                    }
                }
                // The swap covers every column, because nothing has been eliminated yet.
                if (swapRow != 1)
                {
                    for (int rp = 1; rp <= nn; rp++)
                    {
                        col = (byte)rp;
                        temp = a[1, col];
                        a[1, col] = a[swapRow, col];
                        a[swapRow, col] = temp;
                    }
                    factor = b[1];
                    b[1] = b[swapRow];
                    b[swapRow] = factor;
                }
            }
            // Columns left of row are already zero in this row from earlier passes, so normalising
            // and eliminating can start at column row.
            for (int rp = 1; rp <= nn; rp++)
            {
                row = (byte)rp;
                temp = a[row, row];
                // A zero pivot that no swap removed means the matrix is singular. The run stops
                // with the sentinel 9.0E+150 in b[1] and leaves a and b partly reduced.
                if (temp == 0.0)
                {
                    b[1] = 9.0E+150;
                    return;
                }
                for (int rp2 = row; rp2 <= nn; rp2++)
                {
                    col = (byte)rp2;
                    a[row, col] /= temp;
                }
                b[row] /= temp;

                // swapRow starts at the next row, so it stays unchanged unless a nonzero candidate
                // is found below.
                maxAbs = 0.0;
                swapRow = (byte)(row + 1);
                for (int rp2 = 1; rp2 <= nn; rp2++)
                {
                    other = (byte)rp2;
                    if (other != row)
                    {
                        factor = a[other, row];
                        for (int rp3 = row; rp3 <= nn; rp3++)
                        {
                            col = (byte)rp3;
                            a[other, col] -= a[row, col] * factor;
                            // While clearing column row from the rows below, the updated entries
                            // in column row+1 are compared. This finds the row with the largest
                            // magnitude there, for use if the next diagonal has become zero.
                            if (row < nn & col == row + 1 & other > row)
                            {
                                // Row row+1 is the first row below to be updated, so this reads
                                // the next diagonal after this step has changed it.
                                if (a[row + 1, row + 1] == 0.0)
                                {
                                    if (maxAbs < Math.Abs(a[other, col]))
                                    {
                                        maxAbs = Math.Abs(a[other, col]);
                                        swapRow = other;
                                    }
                                }
                            }
                        }
                        b[other] -= b[row] * factor;
                    }
                }
                if (row < nn)
                {
                    // The next pivot is zero after elimination, so the best row found below is
                    // swapped in.
                    if (a[row + 1, row + 1] == 0.0)
                    {
                        if (swapRow != row + 1)
                        {
                            // Columns up to row are already zero in both rows, so only columns
                            // from row+1 on need swapping.
                            for (int rp2 = row + 1; rp2 <= nn; rp2++)
                            {
                                col = (byte)rp2;
                                temp = a[row + 1, col];
                                a[row + 1, col] = a[swapRow, col];
                                a[swapRow, col] = temp;
                            }
                            factor = b[row + 1];
                            b[row + 1] = b[swapRow];
                            b[swapRow] = factor;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Writes the grid to a text file. The first line holds Nx, Ny, Nz, the minimum coordinates
        /// and the spacings. All F values follow, with k changing fastest, then j, then i.
        /// </summary>
        private void Button5_Click(object sender, EventArgs e)
        {
            SaveFileDialog1.InitialDirectory = "";
            SaveFileDialog1.Filter = "grdファイル(*.grd)|*.grd|全てのファイル|*.*";
            SaveFileDialog1.FilterIndex = 1;
            if (SaveFileDialog1.ShowDialog() == DialogResult.OK)
            {
                Cursor = Cursors.WaitCursor;
                WindowsApplication1.My.MyProject.Forms.Form2.Visible = true;
                WindowsApplication1.My.MyProject.Forms.Form2.ProgressBar1.Visible = true;
                // File number 2 is used for the whole write and is closed at the end.
                FileSystem.FileOpen(2, SaveFileDialog1.FileName, OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1);
                FileSystem.Print(2, Nx);
                FileSystem.Print(2, Ny);
                FileSystem.Print(2, Nz);
                FileSystem.Print(2, Xmin);
                FileSystem.Print(2, Ymin);
                FileSystem.Print(2, Zmin);
                FileSystem.Print(2, Dx);
                FileSystem.Print(2, Dy);
                // PrintLine ends the header line. Print adds no line end, so the grid values
                // follow one another after it.
                FileSystem.PrintLine(2, Dz);
                for (i = 1; i <= Nx; i++)
                {
                    for (j = 1; j <= Ny; j++)
                    {
                        for (k = 1; k <= Nz; k++)
                        {
                            FileSystem.Print(2, F[i, j, k]);
                        }
                    }
                    // The progress bar advances once per x-slice. With Nx=4, i=1 shows 25.
                    WindowsApplication1.My.MyProject.Forms.Form2.ProgressBar1.Value = (int)Math.Round((double)i / Nx * 100.0);
                }
                FileSystem.FileClose(2);
                Cursor = Cursors.Default;
                WindowsApplication1.My.MyProject.Forms.Form2.Visible = false;
                WindowsApplication1.My.MyProject.Forms.Form2.ProgressBar1.Visible = false;
                Label8.Text = "出力済み";
            }
        }

        /// <summary>
        /// Shared rule of the three level-setting handlers: end = start + interval × (count − 1). A
        /// count of 1 forces the interval to 0. Example: start 10, interval 5, count 4 gives end
        /// 25. Conversion.Val reads an empty box as 0.
        /// </summary>
        private void StartT_TextChanged(object sender, EventArgs e)
        {
            if (Conversion.Val(FaceNT.Text) == 1.0)
                IntervalT.Text = Conversions.ToString(0);
            EndL.Text = Conversions.ToString(Conversion.Val(StartT.Text) + Conversion.Val(IntervalT.Text) * (Conversion.Val(FaceNT.Text) - 1.0));
            // Sta and Ed cache the series limits shown in the boxes.
            Sta = Conversion.Val(StartT.Text);
            Ed = Conversion.Val(EndL.Text);
        }

        /// <summary>
        /// Same recomputation as StartT_TextChanged, run when the count changes.
        /// </summary>
        private void FaceNT_TextChanged(object sender, EventArgs e)
        {
            if (Conversion.Val(FaceNT.Text) == 1.0)
                IntervalT.Text = Conversions.ToString(0);
            EndL.Text = Conversions.ToString(Conversion.Val(StartT.Text) + Conversion.Val(IntervalT.Text) * (Conversion.Val(FaceNT.Text) - 1.0));
            Sta = Conversion.Val(StartT.Text);
            Ed = Conversion.Val(EndL.Text);
        }

        /// <summary>
        /// Same recomputation, run when the interval changes.
        /// </summary>
        private void IntervalT_TextChanged(object sender, EventArgs e)
        {
            if (Conversion.Val(FaceNT.Text) == 1.0)
                IntervalT.Text = Conversions.ToString(0);
            EndL.Text = Conversions.ToString(Conversion.Val(StartT.Text) + Conversion.Val(IntervalT.Text) * (Conversion.Val(FaceNT.Text) - 1.0));
            Sta = Conversion.Val(StartT.Text);
            Ed = Conversion.Val(EndL.Text);
        }

        /// <summary>
        /// Shows the x range in the min/max labels. It runs when the check state changes in either
        /// direction.
        /// </summary>
        private void XOP_CheckedChanged(object sender, EventArgs e)
        {
            minL.Text = Conversions.ToString(Xmin);
            maxL.Text = Conversions.ToString(Xmax);
        }

        private void YOP_CheckedChanged(object sender, EventArgs e)
        {
            minL.Text = Conversions.ToString(Ymin);
            maxL.Text = Conversions.ToString(Ymax);
        }

        private void ZOP_CheckedChanged(object sender, EventArgs e)
        {
            minL.Text = Conversions.ToString(Zmin);
            maxL.Text = Conversions.ToString(Zmax);
        }

        /// <summary>
        /// Fills in a default series that spans the data range. Start defaults to Int(Fmin) and the
        /// count to 5. The interval is Int((Int(Fmax) − start)/(count − 1)) + 1, and the +1 makes
        /// the last level reach at least Int(Fmax). Example: Fmin 2.7, Fmax 41.3 gives start 2 and
        /// (41−2)/4=9.75, so 9+1=10 and levels 2,12,22,32,42.
        /// </summary>
        private void Button6_Click(object sender, EventArgs e)
        {
            if (Operators.CompareString(StartT.Text, "", false) == 0)
                StartT.Text = Conversions.ToString(Conversion.Int(Fmin));
            if (Operators.CompareString(FaceNT.Text, "", false) == 0)
                FaceNT.Text = Conversions.ToString(5);
            if (Conversion.Val(FaceNT.Text) - 1.0 != 0.0)
                IntervalT.Text = Conversions.ToString(Conversion.Int((Conversion.Val((object)Conversion.Int(Fmax)) - Conversion.Val(StartT.Text)) / (Conversion.Val(FaceNT.Text) - 1.0)) + 1.0);
            else if (Conversion.Val(FaceNT.Text) == 1.0)
                IntervalT.Text = Conversions.ToString(0);
        }

        /// <summary>
        /// Clamps the percentage to 0–100 and turns an empty box into 0. Each assignment writes a
        /// value already in range.
        /// </summary>
        private void ParcentT_TextChanged(object sender, EventArgs e)
        {
            if (Conversion.Val(ParcentT.Text) < 0.0)
                ParcentT.Text = Conversions.ToString(0);
            if (Conversion.Val(ParcentT.Text) > 100.0)
                ParcentT.Text = Conversions.ToString(100);
            if (Operators.CompareString(ParcentT.Text, "", false) == 0)
                ParcentT.Text = Conversions.ToString(0);
        }

        /// <summary>
        /// Unchecked means 0% and a locked box. Checked starts at 50%.
        /// </summary>
        private void ToumeiCK_CheckedChanged(object sender, EventArgs e)
        {
            if (!ToumeiCK.Checked)
            {
                ParcentT.Text = Conversions.ToString(0);
                ParcentT.Enabled = false;
            }
            if (ToumeiCK.Checked)
            {
                ParcentT.Text = Conversions.ToString(50);
                ParcentT.Enabled = true;
            }
            // Par is the fraction, so 50 becomes 0.5.
            Par = Conversion.Val(ParcentT.Text) / 100.0;
        }

        /// <summary>
        /// The single-value box is shown only while single-value mode is checked.
        /// </summary>
        private void TouchiVC_CheckedChanged(object sender, EventArgs e)
        {
            if (TouchiVC.Checked)
                TouchiVT.Visible = true;
            if (!TouchiVC.Checked)
                TouchiVT.Visible = false;
        }

        /// <summary>
        /// Runs the level calculation. Start, count and interval must be filled, and the count must
        /// not be negative. In single-value mode a value must also be given.
        /// </summary>
        private void Button7_Click(object sender, EventArgs e)
        {
            string argMsg;
            if (Operators.CompareString(StartT.Text, "", false) == 0 | Operators.CompareString(FaceNT.Text, "", false) == 0 | Operators.CompareString(IntervalT.Text, "", false) == 0 | Conversion.Val(FaceNT.Text) < 0.0)
                argMsg = Conversions.ToString((int)Interaction.MsgBox("開始値，面の数，間隔を正しく入力してください。", MsgBoxStyle.OkOnly, null));
            else if (TouchiVC.Checked & Operators.CompareString(TouchiVT.Text, "", false) == 0)
                argMsg = Conversions.ToString((int)Interaction.MsgBox("作成する等値面の値を入力してください。", MsgBoxStyle.OkOnly, null));
            else
            {
                Cursor = Cursors.WaitCursor;
                WindowsApplication1.My.MyProject.Forms.Form2.Visible = true;
                WindowsApplication1.My.MyProject.Forms.Form2.ProgressBar1.Visible = true;
                WindowsApplication1.My.MyProject.Forms.Form2.ProgressBar2.Visible = true;
                // Point_Calc sets FN, Inta, Sta, Ed and NmaxZ before the next two steps run.
                Point_Calc();
                Calc_1();
                Color_Calc();
                WindowsApplication1.My.MyProject.Forms.Form2.ProgressBar1.Visible = false;
                WindowsApplication1.My.MyProject.Forms.Form2.ProgressBar2.Visible = false;
                WindowsApplication1.My.MyProject.Forms.Form2.Visible = false;
                // Button11 becomes available only once both Button9 and Button10 are enabled.
                Button9.Enabled = true;
                Button14.Enabled = true;
                if (Button9.Enabled & Button10.Enabled)
                    Button11.Enabled = true;
                Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// For each level, counts the places where the level meets the grid. These are nodes equal
        /// to the level plus strict crossings on the +x, +y and +z edges from each node. NmaxZ
        /// keeps the largest count over all levels.
        /// </summary>
        private void Point_Calc()
        {
            double level = 0;
            NmaxZ = 0;
            FN = (long)Math.Round(Conversion.Val(FaceNT.Text));
            Inta = Conversion.Val(IntervalT.Text);
            Sta = Conversion.Val(StartT.Text);
            Ed = Conversion.Val(EndL.Text);
            // Single-value mode evaluates exactly one level, the value typed in TouchiVT.
            if (TouchiVC.Checked)
                FN = 1;

            for (m = 1; m <= FN; m++)
            {
                n = 0;
                if (!TouchiVC.Checked)
                    level = Conversion.Val(StartT.Text) + Inta * (m - 1);
                else if (TouchiVC.Checked)
                    level = Conversion.Val(TouchiVT.Text);

                for (i = 1; i <= Nx; i++)
                {
                    for (j = 1; j <= Ny; j++)
                    {
                        for (k = 1; k <= Nz; k++)
                        {
                            // Interior nodes first test whether their cell can contain the level
                            // at all. The cell's min and max are taken over its 8 corners, and
                            // corners holding the sentinel 9.0E+150 are skipped.
                            if (i < Nx & j < Ny & k < Nz)
                            {
                                // These start values lie below the sentinel. If every corner is a
                                // sentinel, Qmin stays above Qmax and the cell is skipped.
                                Qmin = 9.0E+100;
                                Qmax = -9.0E+100;
                                if (F[i, j, k] != 9.0E+150 & Qmin > F[i, j, k])
                                    Qmin = F[i, j, k];
                                if (F[i, j, k] != 9.0E+150 & Qmax < F[i, j, k])
                                    Qmax = F[i, j, k];
                                if (F[i + 1, j, k] != 9.0E+150 & Qmin > F[i + 1, j, k])
                                    Qmin = F[i + 1, j, k];
                                if (F[i, j + 1, k] != 9.0E+150 & Qmin > F[i, j + 1, k])
                                    Qmin = F[i, j + 1, k];
                                if (F[i, j, k + 1] != 9.0E+150 & Qmin > F[i, j, k + 1])
                                    Qmin = F[i, j, k + 1];
                                if (F[i + 1, j + 1, k] != 9.0E+150 & Qmin > F[i + 1, j + 1, k])
                                    Qmin = F[i + 1, j + 1, k];
                                if (F[i + 1, j, k + 1] != 9.0E+150 & Qmin > F[i + 1, j, k + 1])
                                    Qmin = F[i + 1, j, k + 1];
                                if (F[i, j + 1, k + 1] != 9.0E+150 & Qmin > F[i, j + 1, k + 1])
                                    Qmin = F[i, j + 1, k + 1];
                                if (F[i + 1, j + 1, k + 1] != 9.0E+150 & Qmin > F[i + 1, j + 1, k + 1])
                                    Qmin = F[i + 1, j + 1, k + 1];
                                if (F[i + 1, j, k] != 9.0E+150 & Qmax < F[i + 1, j, k])
                                    Qmax = F[i + 1, j, k];
                                if (F[i, j + 1, k] != 9.0E+150 & Qmax < F[i, j + 1, k])
                                    Qmax = F[i, j + 1, k];
                                if (F[i, j, k + 1] != 9.0E+150 & Qmax < F[i, j, k + 1])
                                    Qmax = F[i, j, k + 1];
                                if (F[i + 1, j + 1, k] != 9.0E+150 & Qmax < F[i + 1, j + 1, k])
                                    Qmax = F[i + 1, j + 1, k];
                                if (F[i + 1, j, k + 1] != 9.0E+150 & Qmax < F[i + 1, j, k + 1])
                                    Qmax = F[i + 1, j, k + 1];
                                if (F[i, j + 1, k + 1] != 9.0E+150 & Qmax < F[i, j + 1, k + 1])
                                    Qmax = F[i, j + 1, k + 1];
                                if (F[i + 1, j + 1, k + 1] != 9.0E+150 & Qmax < F[i + 1, j + 1, k + 1])
                                    Qmax = F[i + 1, j + 1, k + 1];
                            }
                            else
                            {
                                // Nodes on the upper faces have no full cell, so the range test is
                                // forced to pass and only their remaining edges are checked.
                                Qmin = level;
                                Qmax = level;
                            }

                            if (Qmin <= level & level <= Qmax)
                            {
                                if (i < Nx)
                                {
                                    // A strict crossing on the x edge, for example F=3 here and 7
                                    // at i+1 with level 5. Because the tests are strict, a node
                                    // equal to the level is counted once below and not again on
                                    // its edges.
                                    if (F[i, j, k] < level & level < F[i + 1, j, k] | level < F[i, j, k] & F[i + 1, j, k] < level)
                                    {
                                        n = n + 1;
                                    }
                                }
                                if (F[i, j, k] == level)
                                {
                                    n = n + 1;
                                }
                                if (j < Ny)
                                {
                                    if (F[i, j, k] < level & level < F[i, j + 1, k] | level < F[i, j, k] & F[i, j + 1, k] < level)
                                    {
                                        n = n + 1;
                                    }
                                }
                                if (k < Nz)
                                {
                                    if (F[i, j, k] < level & level < F[i, j, k + 1] | level < F[i, j, k] & F[i, j, k + 1] < level)
                                    {
                                        n = n + 1;
                                    }
                                }
                            }
                        }
                    }
                    // The progress bar restarts for each level.
                    WindowsApplication1.My.MyProject.Forms.Form2.ProgressBar1.Value = (int)Math.Round((double)i / Nx * 100.0);
                }
                if (NmaxZ < n)
                    NmaxZ = n;
            }
        }
    }
}
