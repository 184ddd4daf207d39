/*
 * Loads scattered points from a comma-separated file of id, X, Y, Z and F records into 1-based
 * arrays and shows each column's range. When a grid already exists, it also fills the grid's unset
 * nodes from the nearest point and then calls Error_Calc. The file is read twice: a first pass
 * counts records up to a terminating id of 0, and a second pass fills arrays sized from that
 * count. Edits to the six bound boxes and three node-count boxes all go to TextOK, which derives
 * the half-diagonal, the node spacings and whether Button22 and Button3 are enabled. Closing asks
 * for confirmation while Label8 shows its not-yet-output text, and loading fills the colour and
 * expression combo boxes.
 */
using System;
using System.Windows.Forms;
using Microsoft.VisualBasic;

namespace WindowsApplication1
{
    public partial class Form1 : System.Windows.Forms.Form
    {
        private void Button1_Click(object sender, EventArgs e)
        {
            // S1 only receives the four value fields that the counting pass skips over.
            double S1 = 0;

            OpenFileDialog1.InitialDirectory = "";
            OpenFileDialog1.FileName = "";

            OpenFileDialog1.Filter = "CSV(カンマ区切り)ファイル|*.csv|全てのファイル|*.*";
            // FilterIndex is 1-based, so 2 preselects the second entry, all files.
            OpenFileDialog1.FilterIndex = 2;

            if (OpenFileDialog1.ShowDialog() == DialogResult.OK)
            {
                Cursor = Cursors.WaitCursor;

                double RR1;
                double RRk;
                double RRR;
                double RR;
                try
                {
                // Every Input and FileClose below uses file number 1, opened here.
                FileSystem.FileOpen(1, OpenFileDialog1.FileName, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1);

                j = 1;

                // Resetting i to 1 at the end of each pass means i+=1 always yields 2, so the loop
                // only ends when an id of 0 is read. A file without that terminator reaches end of
                // file, and the catch then closes the file, restores the cursor and rethrows.
                for (i = 1; i <= 2; i += 1)
                {
                    // Each record is five fields read in order: id, X, Y, Z, F.
                    FileSystem.Input(1, ref id);
                    if (id == 0)
                        break;
                    FileSystem.Input(1, ref S1);
                    FileSystem.Input(1, ref S1);
                    FileSystem.Input(1, ref S1);
                    FileSystem.Input(1, ref S1);
                    j++;
                    i = 1;
                }

                // j starts at 1 and grows once per non-terminator record, so three records before
                // the 0 give j = 4 and idmax = 3.
                idmax = j - 1;
                FileSystem.FileClose(1);

                // Reopening restarts reading at the first record.
                FileSystem.FileOpen(1, OpenFileDialog1.FileName, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1);

                // The arrays are indexed 1..idmax, and element 0 stays unused.
                Xp = new double[idmax + 1];
                Yp = new double[idmax + 1];
                Zp = new double[idmax + 1];
                Fp = new double[idmax + 1];

                for (i = 1; i <= idmax; i++)
                {
                    // The id is read only to move past it to the coordinates.
                    FileSystem.Input(1, ref id);
                    FileSystem.Input(1, ref Xp[(int)i]);
                    FileSystem.Input(1, ref Yp[(int)i]);
                    FileSystem.Input(1, ref Zp[(int)i]);
                    FileSystem.Input(1, ref Fp[(int)i]);
                }
                FileSystem.FileClose(1);
                }
                catch
                {
                    FileSystem.FileClose(1);
                    Cursor = Cursors.Default;
                    throw;
                }

                FileNameL.Text = OpenFileDialog1.FileName;

                // Seeding from element 1 needs at least one record before the terminator; with
                // idmax 0 the arrays have length 1 and index 1 is out of range.
                XminP = Xp[1];
                YminP = Yp[1];
                ZminP = Zp[1];
                FminP = Fp[1];
                XmaxP = Xp[1];
                YmaxP = Yp[1];
                ZmaxP = Zp[1];
                FmaxP = Fp[1];

                for (i = 1; i <= idmax; i++)
                {
                    if (XminP > Xp[(int)i])
                        XminP = Xp[(int)i];
                    if (XmaxP < Xp[(int)i])
                        XmaxP = Xp[(int)i];
                    if (YminP > Yp[(int)i])
                        YminP = Yp[(int)i];
                    if (YmaxP < Yp[(int)i])
                        YmaxP = Yp[(int)i];
                    if (ZminP > Zp[(int)i])
                        ZminP = Zp[(int)i];
                    if (ZmaxP < Zp[(int)i])
                        ZmaxP = Zp[(int)i];
                    if (FminP > Fp[(int)i])
                        FminP = Fp[(int)i];
                    if (FmaxP < Fp[(int)i])
                        FmaxP = Fp[(int)i];
                }


                XminL.Text = Convert.ToString(XminP);
                XmaxL.Text = Convert.ToString(XmaxP);
                YminL.Text = Convert.ToString(YminP);
                YmaxL.Text = Convert.ToString(YmaxP);
                ZminL.Text = Convert.ToString(ZminP);
                ZmaxL.Text = Convert.ToString(ZmaxP);
                FminL.Text = Convert.ToString(FminP);
                FmaxL.Text = Convert.ToString(FmaxP);

                XminT.Enabled = true;
                YminT.Enabled = true;
                ZminT.Enabled = true;
                XmaxT.Enabled = true;
                YmaxT.Enabled = true;
                ZmaxT.Enabled = true;
                NxT.Enabled = true;
                NyT.Enabled = true;
                NzT.Enabled = true;
                αT.Enabled = true;
                sT.Enabled = true;

                // Button12 only becomes usable once Fmin2L holds text other than "Fmin".
                if (Fmin2L.Text != "Fmin")
                    Button12.Enabled = true;

                My.MyProject.Forms.Form2.Visible = true;
                My.MyProject.Forms.Form2.ProgressBar1.Visible = true;

                double Dx;
                double Dy;
                double Dz;
                double Dxk;
                double Dyk;
                double Dzk;

                Dx = 0;
                Dy = 0;
                Dz = 0;
                Dxk = 0;
                Dyk = 0;
                Dzk = 0;

                // For each point, Dxk, Dyk and Dzk are the smallest gap to any other point,
                // measured separately along each axis, so the three may come from different
                // neighbours. Dividing each by idmax before adding makes Dx, Dy and Dz the mean of
                // these gaps. With a single point the inner loop never updates, and the 9e+150
                // start value is what gets added.
                for (i = 1; i <= idmax; i++)
                {

                    Dxk = 9e+150;
                    Dyk = 9e+150;
                    Dzk = 9e+150;

                    for (j = 1; j <= idmax; j++)
                    {
                        if (i != j)
                        {
                            RR1 = Math.Abs(Xp[(int)i] - Xp[(int)j]);
                            RRk = Math.Abs(Yp[(int)i] - Yp[(int)j]);
                            RRR = Math.Abs(Zp[(int)i] - Zp[(int)j]);

                            if (Dxk > RR1)
                                Dxk = RR1;
                            if (Dyk > RRk)
                                Dyk = RRk;
                            if (Dzk > RRR)
                                Dzk = RRR;
                        }
                    }
                    Dx += Dxk / idmax;
                    Dy += Dyk / idmax;
                    Dz += Dzk / idmax;

                    // Progress is the share of points done; point 3 of 4 gives round(75) = 75.
                    My.MyProject.Forms.Form2.ProgressBar1.Value = (int)(Math.Round(i / (double)idmax * 100));

                }

                My.MyProject.Forms.Form2.Visible = false;
                My.MyProject.Forms.Form2.ProgressBar1.Visible = false;

                DataL.Text = Convert.ToString(idmax);
                PointColorCk.Enabled = true;

                // Grid filling runs only when Xmin2L holds something other than "NoData".
                if (Xmin2L.Text != "NoData")
                {
                    for (i = 1; i <= Nx; i++)
                    {
                        for (j = 1; j <= Ny; j++)
                        {
                            for (k = 1; k <= Nz; k++)
                            {
                                // F1 is written only for nodes whose F value equals 9e+150; other
                                // nodes leave F1 as it was.
                                if (F[(int)i, (int)j, (int)k] == 9e+150)
                                {
                                    // Rm starts as the distance to point 1, and the search uses a
                                    // strict comparison, so among equally near points the lowest
                                    // index wins.
                                    Rm = Math.Pow(Math.Pow(X[(int)i] - Xp[1], 2) + Math.Pow(Y[(int)j] - Yp[1], 2) + Math.Pow(Z[(int)k] - Zp[1], 2), 0.5);
                                    Rmin = 1;


                                    for (n = 1; n <= idmax; n++)
                                    {
                                        RR = Math.Pow(Math.Pow(X[(int)i] - Xp[(int)n], 2) + Math.Pow(Y[(int)j] - Yp[(int)n], 2) + Math.Pow(Z[(int)k] - Zp[(int)n], 2), 0.5);
                                        if (Rm > RR)
                                        {
                                            Rm = RR;
                                            Rmin = n;
                                        }
                                    }

                                    checked
                                    {
                                        F1[(int)i, (int)j, (int)k] = Fp[(int)Rmin];
                                    }

                                }
                            }
                        }
                    }
                    // Error_Calc runs after the nearest-point values are in F1.
                    Error_Calc();
                }

                Cursor = Cursors.Default;

            }
        }

        /// <summary>
        /// Each of the nine bound and count boxes recomputes every derived label through TextOK.
        /// </summary>
        private void XminT_TextChanged(object sender, EventArgs e)
        {
            TextOK();
        }
        private void YminT_TextChanged(object sender, EventArgs e)
        {
            TextOK();
        }
        private void ZminT_TextChanged(object sender, EventArgs e)
        {
            TextOK();
        }
        private void XmaxT_TextChanged(object sender, EventArgs e)
        {
            TextOK();
        }
        private void YmaxT_TextChanged(object sender, EventArgs e)
        {
            TextOK();
        }
        private void ZmaxT_TextChanged(object sender, EventArgs e)
        {
            TextOK();
        }
        private void NxT_TextChanged(object sender, EventArgs e)
        {
            TextOK();
        }
        private void NyT_TextChanged(object sender, EventArgs e)
        {
            TextOK();
        }
        private void NzT_TextChanged(object sender, EventArgs e)
        {
            TextOK();
        }


        /// <summary>
        /// Conversion.Val reads the leading number of each box and gives 0 for empty or non-numeric
        /// text, so every calculation here runs even on partial input.
        /// </summary>
        private void TextOK()
        {
            // RL is half the length of the box diagonal: bounds 0..6, 0..8 and 0..0 give halves 3,
            // 4 and 0, so RL = 5.
            RL.Text = Convert.ToString(Math.Pow(Math.Pow((Conversion.Val(XmaxT.Text) - Conversion.Val(XminT.Text)) / 2, 2) + Math.Pow((Conversion.Val(YmaxT.Text) - Conversion.Val(YminT.Text)) / 2, 2) + Math.Pow((Conversion.Val(ZmaxT.Text) - Conversion.Val(ZminT.Text)) / 2, 2), 0.5));
            // RT re-parses RL's text and truncates 2.5 times it, so RL = 5 gives RT = 12.
            RT.Text = Convert.ToString(Conversion.Int(2.5 * Conversion.Val(RL.Text)));

            minL.Text = Convert.ToString(Conversion.Val(XminT.Text));
            maxL.Text = Convert.ToString(Conversion.Val(XmaxT.Text));

            // Spacing is the range divided by the number of intervals, computed only with more
            // than one node and a non-zero range; X from 0 to 10 with 6 nodes gives Dx = 2.
            // Otherwise the label goes back to "Dx", which the Button3 test below reads.
            if (Conversion.Val(NxT.Text) > 1 & (Conversion.Val(XmaxT.Text) - Conversion.Val(XminT.Text)) != 0)
                DxL.Text = Convert.ToString((Conversion.Val(XmaxT.Text) - Conversion.Val(XminT.Text)) / (Conversion.Val(NxT.Text) - 1));
            else {
                DxL.Text = "Dx";
            }
            if (Conversion.Val(NyT.Text) > 1 & (Conversion.Val(YmaxT.Text) - Conversion.Val(YminT.Text)) != 0)
                DyL.Text = Convert.ToString((Conversion.Val(YmaxT.Text) - Conversion.Val(YminT.Text)) / (Conversion.Val(NyT.Text) - 1));
            else {
                DyL.Text = "Dy";
            }
            if (Conversion.Val(NzT.Text) > 1 & (Conversion.Val(ZmaxT.Text) - Conversion.Val(ZminT.Text)) != 0)
                DzL.Text = Convert.ToString((Conversion.Val(ZmaxT.Text) - Conversion.Val(ZminT.Text)) / (Conversion.Val(NzT.Text) - 1));
            else {
                DzL.Text = "Dz";
            }

            // Button22 needs all six bound boxes non-empty. RoT then truncates (0.999999 + full
            // diagonal) / 5, so a diagonal of 10 gives 10.999999 / 5 ≈ 2.2 and RoT = 2.
            if (XminT.Text == "" | YminT.Text == "" | ZminT.Text == "" | XmaxT.Text == "" | YmaxT.Text == "" | ZmaxT.Text == "")
            {
                Button22.Enabled = false;
                RoT.Text = "";
            }
            else {
                Button22.Enabled = true;
                RoT.Text = Convert.ToString(Conversion.Int((0.999999 + Math.Pow(Math.Pow(Conversion.Val(XmaxT.Text) - Conversion.Val(XminT.Text), 2) + Math.Pow(Conversion.Val(YmaxT.Text) - Conversion.Val(YminT.Text), 2) + Math.Pow(Conversion.Val(ZmaxT.Text) - Conversion.Val(ZminT.Text), 2), 0.5)) / 5.0d));
            }


            // Button3 is enabled only when all three spacing labels hold computed values rather
            // than the texts "Dx", "Dy" and "Dz".
            if (DxL.Text == "Dx" | DyL.Text == "Dy" | DzL.Text == "Dz")
                Button3.Enabled = false;
            else {
                Button3.Enabled = true;
            }

        }

        private void Form1_FormClosing(object sender, FormClosingEventArgs e)
        {
            // While Label8 reads 未出力 (not output), closing asks whether to exit with grid data not
            // yet written; choosing Cancel sets e.Cancel and keeps the form open.
            if (Label8.Text == "未出力")
                if (MessageBox.Show("格子データ未出力です。本当に終了しますか？", "確認", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) == DialogResult.Cancel)
                    e.Cancel = true;
        }

        private void Form1_Load(object sender, EventArgs e)
        {
            // Four colour table choices are offered, the last of which reads the table from a
            // file.
            ColorTableCom.Items.Add("デフォルトカラー(155色)");
            ColorTableCom.Items.Add("青→緑→赤カラー(100色)");
            ColorTableCom.Items.Add("地形カラー(60色)");
            ColorTableCom.Items.Add("ファイルから入力");

            // ComboBox1 offers a first-order and a second-order expression.
            ComboBox1.Items.Add("1次式");
            ComboBox1.Items.Add("2次式");

            // Color_Default runs after both lists are filled.
            Color_Default();
        }

    }

}
