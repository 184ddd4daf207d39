/*
 * Builds a 100-entry color ramp and handles two buttons: an exit button that asks for confirmation
 * when results are not yet output, and an estimation button that alternates between running a grid
 * estimation and unlocking the inputs for another run. A run reads the grid counts, minima and
 * spacing from the form and builds 1-based coordinate arrays X, Y and Z. It then calls one of six
 * Weight_* routines, chosen by the check boxes and ComboBox1, and copies the resulting grid F into
 * F1, filling any node F marks with 9e150 from the nearest data point. Finally it shows min/max
 * values, elapsed and clock times, sets Label8 to "未出力" (which Button4_Click checks) and calls
 * Error_Calc. All state passes through Form1 fields, including the loop counters i, j, k and n.
 */
using System;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace WindowsApplication1
{
    public partial class Form1 : System.Windows.Forms.Form
    {

        /// <summary>
        /// Fills three per-channel lookup tables with ColorNo entries, each stored as a fraction
        /// 0..1 (byte value / 255.0), then lists them in ListBox2..4. The arrays are sized ColorNo
        /// + 1 so entries use indices 1..ColorNo, and index 0 stays 0.
        /// </summary>
        private void Color_BGR()
        {
            // ColorNo sets both the array sizes and the listing loop, while the assignments below
            // are written out for indices 1 through 100; a smaller ColorNo makes those assignments
            // throw IndexOutOfRangeException, and a larger one leaves the extra entries at 0.
            ColorNo = 100L;

            // The checked cast throws OverflowException instead of wrapping if the size exceeds
            // the int range; with ColorNo = 100 each array has 101 slots.
            CoRF = new double[checked((int)(ColorNo + 1L))];
            CoGF = new double[checked((int)(ColorNo + 1L))];
            CoBF = new double[checked((int)(ColorNo + 1L))];
            // Entries 1–35 hold red at 11 and blue at 255, while green is 0 at entry 1 and 16 at
            // entry 2. Green then rises by 7 per entry to 191 at entry 27 and by 8 per entry to
            // 255 at entry 35.
            CoRF[1] = 11 / 255.0;
            CoGF[1] = 0 / 255.0;
            CoBF[1] = 255 / 255.0;
            CoRF[2] = 11 / 255.0;
            CoGF[2] = 16 / 255.0;
            CoBF[2] = 255 / 255.0;
            CoRF[3] = 11 / 255.0;
            CoGF[3] = 23 / 255.0;
            CoBF[3] = 255 / 255.0;
            CoRF[4] = 11 / 255.0;
            CoGF[4] = 30 / 255.0;
            CoBF[4] = 255 / 255.0;
            CoRF[5] = 11 / 255.0;
            CoGF[5] = 37 / 255.0;
            CoBF[5] = 255 / 255.0;
            CoRF[6] = 11 / 255.0;
            CoGF[6] = 44 / 255.0;
            CoBF[6] = 255 / 255.0;
            CoRF[7] = 11 / 255.0;
            CoGF[7] = 51 / 255.0;
            CoBF[7] = 255 / 255.0;
            CoRF[8] = 11 / 255.0;
            CoGF[8] = 58 / 255.0;
            CoBF[8] = 255 / 255.0;
            CoRF[9] = 11 / 255.0;
            CoGF[9] = 65 / 255.0;
            CoBF[9] = 255 / 255.0;
            CoRF[10] = 11 / 255.0;
            CoGF[10] = 72 / 255.0;
            CoBF[10] = 255 / 255.0;
            CoRF[11] = 11 / 255.0;
            CoGF[11] = 79 / 255.0;
            CoBF[11] = 255 / 255.0;
            CoRF[12] = 11 / 255.0;
            CoGF[12] = 86 / 255.0;
            CoBF[12] = 255 / 255.0;
            CoRF[13] = 11 / 255.0;
            CoGF[13] = 93 / 255.0;
            CoBF[13] = 255 / 255.0;
            CoRF[14] = 11 / 255.0;
            CoGF[14] = 100 / 255.0;
            CoBF[14] = 255 / 255.0;
            CoRF[15] = 11 / 255.0;
            CoGF[15] = 107 / 255.0;
            CoBF[15] = 255 / 255.0;
            CoRF[16] = 11 / 255.0;
            CoGF[16] = 114 / 255.0;
            CoBF[16] = 255 / 255.0;
            CoRF[17] = 11 / 255.0;
            CoGF[17] = 121 / 255.0;
            CoBF[17] = 255 / 255.0;
            CoRF[18] = 11 / 255.0;
            CoGF[18] = 128 / 255.0;
            CoBF[18] = 255 / 255.0;
            CoRF[19] = 11 / 255.0;
            CoGF[19] = 135 / 255.0;
            CoBF[19] = 255 / 255.0;
            CoRF[20] = 11 / 255.0;
            CoGF[20] = 142 / 255.0;
            CoBF[20] = 255 / 255.0;
            CoRF[21] = 11 / 255.0;
            CoGF[21] = 149 / 255.0;
            CoBF[21] = 255 / 255.0;
            CoRF[22] = 11 / 255.0;
            CoGF[22] = 156 / 255.0;
            CoBF[22] = 255 / 255.0;
            CoRF[23] = 11 / 255.0;
            CoGF[23] = 163 / 255.0;
            CoBF[23] = 255 / 255.0;
            CoRF[24] = 11 / 255.0;
            CoGF[24] = 170 / 255.0;
            CoBF[24] = 255 / 255.0;
            CoRF[25] = 11 / 255.0;
            CoGF[25] = 177 / 255.0;
            CoBF[25] = 255 / 255.0;
            CoRF[26] = 11 / 255.0;
            CoGF[26] = 184 / 255.0;
            CoBF[26] = 255 / 255.0;
            CoRF[27] = 11 / 255.0;
            CoGF[27] = 191 / 255.0;
            CoBF[27] = 255 / 255.0;
            CoRF[28] = 11 / 255.0;
            CoGF[28] = 199 / 255.0;
            CoBF[28] = 255 / 255.0;
            CoRF[29] = 11 / 255.0;
            CoGF[29] = 207 / 255.0;
            CoBF[29] = 255 / 255.0;
            CoRF[30] = 11 / 255.0;
            CoGF[30] = 215 / 255.0;
            CoBF[30] = 255 / 255.0;
            CoRF[31] = 11 / 255.0;
            CoGF[31] = 223 / 255.0;
            CoBF[31] = 255 / 255.0;
            CoRF[32] = 11 / 255.0;
            CoGF[32] = 231 / 255.0;
            CoBF[32] = 255 / 255.0;
            CoRF[33] = 11 / 255.0;
            CoGF[33] = 239 / 255.0;
            CoBF[33] = 255 / 255.0;
            CoRF[34] = 11 / 255.0;
            CoGF[34] = 247 / 255.0;
            CoBF[34] = 255 / 255.0;
            CoRF[35] = 11 / 255.0;
            CoGF[35] = 255 / 255.0;
            CoBF[35] = 255 / 255.0;
            // Entries 36–64 hold green at 255 while red rises from 18 to 247 and blue falls from
            // 247 to 18 in mirror steps. They pass through (128, 255, 128) at entry 50.
            CoRF[36] = 18 / 255.0;
            CoGF[36] = 255 / 255.0;
            CoBF[36] = 247 / 255.0;
            CoRF[37] = 25 / 255.0;
            CoGF[37] = 255 / 255.0;
            CoBF[37] = 238 / 255.0;
            CoRF[38] = 32 / 255.0;
            CoGF[38] = 255 / 255.0;
            CoBF[38] = 229 / 255.0;
            CoRF[39] = 40 / 255.0;
            CoGF[39] = 255 / 255.0;
            CoBF[39] = 220 / 255.0;
            CoRF[40] = 48 / 255.0;
            CoGF[40] = 255 / 255.0;
            CoBF[40] = 211 / 255.0;
            CoRF[41] = 56 / 255.0;
            CoGF[41] = 255 / 255.0;
            CoBF[41] = 202 / 255.0;
            CoRF[42] = 64 / 255.0;
            CoGF[42] = 255 / 255.0;
            CoBF[42] = 193 / 255.0;
            CoRF[43] = 72 / 255.0;
            CoGF[43] = 255 / 255.0;
            CoBF[43] = 184 / 255.0;
            CoRF[44] = 80 / 255.0;
            CoGF[44] = 255 / 255.0;
            CoBF[44] = 176 / 255.0;
            CoRF[45] = 88 / 255.0;
            CoGF[45] = 255 / 255.0;
            CoBF[45] = 168 / 255.0;
            CoRF[46] = 96 / 255.0;
            CoGF[46] = 255 / 255.0;
            CoBF[46] = 160 / 255.0;
            CoRF[47] = 104 / 255.0;
            CoGF[47] = 255 / 255.0;
            CoBF[47] = 152 / 255.0;
            CoRF[48] = 112 / 255.0;
            CoGF[48] = 255 / 255.0;
            CoBF[48] = 144 / 255.0;
            CoRF[49] = 120 / 255.0;
            CoGF[49] = 255 / 255.0;
            CoBF[49] = 136 / 255.0;
            CoRF[50] = 128 / 255.0;
            CoGF[50] = 255 / 255.0;
            CoBF[50] = 128 / 255.0;
            CoRF[51] = 136 / 255.0;
            CoGF[51] = 255 / 255.0;
            CoBF[51] = 120 / 255.0;
            CoRF[52] = 144 / 255.0;
            CoGF[52] = 255 / 255.0;
            CoBF[52] = 112 / 255.0;
            CoRF[53] = 152 / 255.0;
            CoGF[53] = 255 / 255.0;
            CoBF[53] = 104 / 255.0;
            CoRF[54] = 160 / 255.0;
            CoGF[54] = 255 / 255.0;
            CoBF[54] = 96 / 255.0;
            CoRF[55] = 168 / 255.0;
            CoGF[55] = 255 / 255.0;
            CoBF[55] = 88 / 255.0;
            CoRF[56] = 176 / 255.0;
            CoGF[56] = 255 / 255.0;
            CoBF[56] = 80 / 255.0;
            CoRF[57] = 184 / 255.0;
            CoGF[57] = 255 / 255.0;
            CoBF[57] = 72 / 255.0;
            CoRF[58] = 193 / 255.0;
            CoGF[58] = 255 / 255.0;
            CoBF[58] = 64 / 255.0;
            CoRF[59] = 202 / 255.0;
            CoGF[59] = 255 / 255.0;
            CoBF[59] = 56 / 255.0;
            CoRF[60] = 211 / 255.0;
            CoGF[60] = 255 / 255.0;
            CoBF[60] = 48 / 255.0;
            CoRF[61] = 220 / 255.0;
            CoGF[61] = 255 / 255.0;
            CoBF[61] = 40 / 255.0;
            CoRF[62] = 229 / 255.0;
            CoGF[62] = 255 / 255.0;
            CoBF[62] = 32 / 255.0;
            CoRF[63] = 238 / 255.0;
            CoGF[63] = 255 / 255.0;
            CoBF[63] = 25 / 255.0;
            CoRF[64] = 247 / 255.0;
            CoGF[64] = 255 / 255.0;
            CoBF[64] = 18 / 255.0;
            // Entries 65–100 hold red at 255 and blue at 11, while green falls by 8 per entry to
            // 191 at entry 73 and then by 7 per entry to 2 at entry 100. This mirrors the first
            // segment.
            CoRF[65] = 255 / 255.0;
            CoGF[65] = 255 / 255.0;
            CoBF[65] = 11 / 255.0;
            CoRF[66] = 255 / 255.0;
            CoGF[66] = 247 / 255.0;
            CoBF[66] = 11 / 255.0;
            CoRF[67] = 255 / 255.0;
            CoGF[67] = 239 / 255.0;
            CoBF[67] = 11 / 255.0;
            CoRF[68] = 255 / 255.0;
            CoGF[68] = 231 / 255.0;
            CoBF[68] = 11 / 255.0;
            CoRF[69] = 255 / 255.0;
            CoGF[69] = 223 / 255.0;
            CoBF[69] = 11 / 255.0;
            CoRF[70] = 255 / 255.0;
            CoGF[70] = 215 / 255.0;
            CoBF[70] = 11 / 255.0;
            CoRF[71] = 255 / 255.0;
            CoGF[71] = 207 / 255.0;
            CoBF[71] = 11 / 255.0;
            CoRF[72] = 255 / 255.0;
            CoGF[72] = 199 / 255.0;
            CoBF[72] = 11 / 255.0;
            CoRF[73] = 255 / 255.0;
            CoGF[73] = 191 / 255.0;
            CoBF[73] = 11 / 255.0;
            CoRF[74] = 255 / 255.0;
            CoGF[74] = 184 / 255.0;
            CoBF[74] = 11 / 255.0;
            CoRF[75] = 255 / 255.0;
            CoGF[75] = 177 / 255.0;
            CoBF[75] = 11 / 255.0;
            CoRF[76] = 255 / 255.0;
            CoGF[76] = 170 / 255.0;
            CoBF[76] = 11 / 255.0;
            CoRF[77] = 255 / 255.0;
            CoGF[77] = 163 / 255.0;
            CoBF[77] = 11 / 255.0;
            CoRF[78] = 255 / 255.0;
            CoGF[78] = 156 / 255.0;
            CoBF[78] = 11 / 255.0;
            CoRF[79] = 255 / 255.0;
            CoGF[79] = 149 / 255.0;
            CoBF[79] = 11 / 255.0;
            CoRF[80] = 255 / 255.0;
            CoGF[80] = 142 / 255.0;
            CoBF[80] = 11 / 255.0;
            CoRF[81] = 255 / 255.0;
            CoGF[81] = 135 / 255.0;
            CoBF[81] = 11 / 255.0;
            CoRF[82] = 255 / 255.0;
            CoGF[82] = 128 / 255.0;
            CoBF[82] = 11 / 255.0;
            CoRF[83] = 255 / 255.0;
            CoGF[83] = 121 / 255.0;
            CoBF[83] = 11 / 255.0;
            CoRF[84] = 255 / 255.0;
            CoGF[84] = 114 / 255.0;
            CoBF[84] = 11 / 255.0;
            CoRF[85] = 255 / 255.0;
            CoGF[85] = 107 / 255.0;
            CoBF[85] = 11 / 255.0;
            CoRF[86] = 255 / 255.0;
            CoGF[86] = 100 / 255.0;
            CoBF[86] = 11 / 255.0;
            CoRF[87] = 255 / 255.0;
            CoGF[87] = 93 / 255.0;
            CoBF[87] = 11 / 255.0;
            CoRF[88] = 255 / 255.0;
            CoGF[88] = 86 / 255.0;
            CoBF[88] = 11 / 255.0;
            CoRF[89] = 255 / 255.0;
            CoGF[89] = 79 / 255.0;
            CoBF[89] = 11 / 255.0;
            CoRF[90] = 255 / 255.0;
            CoGF[90] = 72 / 255.0;
            CoBF[90] = 11 / 255.0;
            CoRF[91] = 255 / 255.0;
            CoGF[91] = 65 / 255.0;
            CoBF[91] = 11 / 255.0;
            CoRF[92] = 255 / 255.0;
            CoGF[92] = 58 / 255.0;
            CoBF[92] = 11 / 255.0;
            CoRF[93] = 255 / 255.0;
            CoGF[93] = 51 / 255.0;
            CoBF[93] = 11 / 255.0;
            CoRF[94] = 255 / 255.0;
            CoGF[94] = 44 / 255.0;
            CoBF[94] = 11 / 255.0;
            CoRF[95] = 255 / 255.0;
            CoGF[95] = 37 / 255.0;
            CoBF[95] = 11 / 255.0;
            CoRF[96] = 255 / 255.0;
            CoGF[96] = 30 / 255.0;
            CoBF[96] = 11 / 255.0;
            CoRF[97] = 255 / 255.0;
            CoGF[97] = 23 / 255.0;
            CoBF[97] = 11 / 255.0;
            CoRF[98] = 255 / 255.0;
            CoGF[98] = 16 / 255.0;
            CoBF[98] = 11 / 255.0;
            CoRF[99] = 255 / 255.0;
            CoGF[99] = 9 / 255.0;
            CoBF[99] = 11 / 255.0;
            CoRF[100] = 255 / 255.0;
            CoGF[100] = 2 / 255.0;
            CoBF[100] = 11 / 255.0;
            // ListBox row r holds table index r + 1. Items.Add appends, so calling Color_BGR twice
            // lists the table twice.
            for (i = 1L; i <= ColorNo; i++)
            {
                ListBox2.Items.Add(CoRF[checked((int)i)]);
                ListBox3.Items.Add(CoGF[checked((int)i)]);
                ListBox4.Items.Add(CoBF[checked((int)i)]);
            }
        }

        /// <summary>
        /// Exits the application. If Label8 still shows "未出力", which Button3_Click sets after every
        /// estimation run, it first shows an OK/Cancel box and exits only on OK. Cancel leaves the
        /// application running.
        /// </summary>
        private void Button4_Click(object sender, EventArgs e)
        {
            // Passing false to CompareString selects binary comparison, so only an exact match of
            // the label text triggers the prompt.
            if (Operators.CompareString(Label8.Text, "未出力", false) == 0)
            {
                if (MessageBox.Show("格子データ未出力です。本当に終了しますか？", "確認", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) == DialogResult.OK)
                    ProjectData.EndApp();
            }
            else
            {
                // Any other Label8 text exits at once without a prompt.
                ProjectData.EndApp();
            }
        }

        /// <summary>
        /// One button with two modes, chosen by its own Text. "推定実行" runs the estimation and
        /// switches the text to "推定やり直し"; a click in that state only re-enables the grid inputs and
        /// switches back. The Ro/MNP validation below runs before either mode.
        /// </summary>
        private void Button3_Click(object sender, EventArgs e)
        {
            string c;
            double d, f, g;
            double l;
            long h;

            // With kinboudataCk checked, Ro and MNP come from the text boxes. Each failed check
            // returns before Ro or MNP is assigned, so a rejected click keeps their previous
            // values.
            if (kinboudataCk.Checked)
            {
                if (Operators.CompareString(RoT.Text, "", false) == 0)
                {
                    Interaction.MsgBox("テキストボックス（Ro）に半径を入力してください。");
                    return;
                }

                if (Operators.CompareString(MNPT.Text, "", false) == 0)
                {
                    Interaction.MsgBox("テキストボックス（MNP）に使用するデータ数の最小値を入力してください。");
                    return;
                }

                // MNP must lie between 1 and Val(DataL.Text). The single | evaluates both sides.
                // Conversion.Val reads only a leading number and gives 0 for non-numeric text, so
                // "abc" fails the lower bound. Example: with DataL at 50, "60" is rejected, and so
                // is "0.4".
                if (Conversion.Val(MNPT.Text) > Conversion.Val(DataL.Text) | 1 > Conversion.Val(MNPT.Text))
                {
                    Interaction.MsgBox("テキストボックス（MNP）には 1 以上 " + Conversions.ToString(Conversion.Val(DataL.Text)) + " 以下の数値を入力してください");
                    return;
                }

                // Abs turns negative entries positive. Math.Round uses round-half-to-even, so an
                // MNP entry of "2.5" becomes 2 and "3.5" becomes 4.
                Ro = Math.Abs(Conversion.Val(RoT.Text));
                MNP = checked((long)Math.Round(Math.Abs(Conversion.Val(MNPT.Text))));
            }
            else if (!kinboudataCk.Checked)
            {
                // Without kinboudataCk, MNP is 0 and Ro is a fixed 9e9, and the dispatch below
                // calls only the routines without the _Ro suffix.
                MNP = 0L;
                Ro = 9e+009d;
            }

            // If WNck is checked while ComboBox1 still shows "関数の選択", only a message box appears.
            // Nothing else runs, and the button does not change mode.
            if (WNck.Checked & Operators.CompareString(ComboBox1.Text, "関数の選択", false) == 0)
                c = Conversions.ToString((int)Interaction.MsgBox("関数を選択してください"));
            else if (Operators.CompareString(Button3.Text, "推定実行", false) == 0)
            {
                Cursor = Cursors.WaitCursor;
                // Grid counts are rounded to whole numbers; the checked casts throw
                // OverflowException for values outside the long range.
                Nx = checked((long)Math.Round(Conversion.Val(NxT.Text)));
                Ny = checked((long)Math.Round(Conversion.Val(NyT.Text)));
                Nz = checked((long)Math.Round(Conversion.Val(NzT.Text)));
                Xmin = Conversion.Val(XminT.Text);
                Ymin = Conversion.Val(YminT.Text);
                Zmin = Conversion.Val(ZminT.Text);
                // Within this method the maxima are only stored; the coordinates below are built
                // from the minima and the spacing read from DxL, DyL and DzL.
                Xmax = Conversion.Val(XmaxT.Text);
                Ymax = Conversion.Val(YmaxT.Text);
                Zmax = Conversion.Val(ZmaxT.Text);
                Dx = Conversion.Val(DxL.Text);
                Dy = Conversion.Val(DyL.Text);
                Dz = Conversion.Val(DzL.Text);
                // The coordinate arrays are 1-based, with X[i] = Xmin + (i-1)*Dx. Example: Xmin 0,
                // Dx 0.5 and Nx 3 give 0, 0.5 and 1.0 at indices 1..3. i, j and k are not declared
                // here, so these loops reuse class-level counters.
                X = new double[checked((int)(Nx + 1L))];
                Y = new double[checked((int)(Ny + 1L))];
                Z = new double[checked((int)(Nz + 1L))];
                for (i = 1L; i <= Nx; i++)
                    X[(int)i] = Xmin + (i - 1L) * Dx;
                for (j = 1L; j <= Ny; j++)
                    Y[(int)j] = Ymin + (j - 1L) * Dy;
                for (k = 1L; k <= Nz; k++)
                    Z[(int)k] = Zmin + (k - 1L) * Dz;
                // Form2 and its progress bar stay visible through the synchronous routine call and
                // the copy loop, and are hidden again further down.
                WindowsApplication1.My.MyProject.Forms.Form2.Visible = true;
                WindowsApplication1.My.MyProject.Forms.Form2.ProgressBar1.Visible = true;
                // DateAndTime.Timer returns seconds since midnight, and the elapsed time below is
                // the difference of two such readings.
                TimeStart = DateAndTime.Timer;
                // At most one of six routines runs. The choice goes by kinboudataCk (the _Ro
                // variants), then WAck or WNck, then ComboBox1 "1次式" or "2次式". If neither WAck nor
                // WNck is checked, or the combo holds other text, none runs and the loop below
                // reads F as it already stands.
                if (!kinboudataCk.Checked)
                {
                    if (WAck.Checked)
                        Weight_Average();
                    else if (WNck.Checked)
                    {
                        if (Operators.CompareString(ComboBox1.Text, "1次式", false) == 0)
                            Weight_1Dhokan();
                        else if (Operators.CompareString(ComboBox1.Text, "2次式", false) == 0)
                            Weight_2Dhokan();
                    }
                }
                else if (kinboudataCk.Checked)
                {
                    if (WAck.Checked)
                        Weight_Average_Ro();
                    else if (WNck.Checked)
                    {
                        if (Operators.CompareString(ComboBox1.Text, "1次式", false) == 0)
                            Weight_1Dhokan_Ro();
                        else if (Operators.CompareString(ComboBox1.Text, "2次式", false) == 0)
                            Weight_2Dhokan_Ro();
                    }
                }

                // F1 is allocated fresh on each run with the same 1-based shape as the grid. F is
                // indexed up to Nx, Ny and Nz, so it must be at least that large or the loop
                // throws IndexOutOfRangeException.
                F1 = new double[checked((int)(Nx + 1L)), checked((int)(Ny + 1L)), checked((int)(Nz + 1L))];
                // The sentinel start values let the first real value replace both. If every node
                // is 9e150, these sentinels are what gets displayed. Fmin and Fmax cover only
                // nodes with their own estimate, not those filled from a nearest point.
                Fmin = 9e150d;
                Fmax = -9e150d;
                nn = 0L;
                for (i = 1L; i <= Nx; i++)
                {
                    for (j = 1L; j <= Ny; j++)
                    {
                        for (k = 1L; k <= Nz; k++)
                        {
                            // A value of exactly 9e150 in F marks a node that received no
                            // estimate. checked() has no effect on reading a double.
                            if (checked(F[(int)i, (int)j, (int)k]) != 9e150d)
                            {
                                if (Fmin > checked(F[(int)i, (int)j, (int)k]))
                                    Fmin = checked(F[(int)i, (int)j, (int)k]);
                                if (Fmax < checked(F[(int)i, (int)j, (int)k]))
                                    Fmax = checked(F[(int)i, (int)j, (int)k]);
                                F1[(int)i, (int)j, (int)k] = F[(int)i, (int)j, (int)k];
                            }
                            else if (checked(F[(int)i, (int)j, (int)k]) == 9e150d)
                            {
                                // For an unestimated node, this searches data points 1..idmax for
                                // the smallest Euclidean distance, starting from point 1. The
                                // strict > keeps the lowest index on ties; example: distances 3, 2
                                // and 2 for points 1..3 give Rmin = 2.
                                Rm = Math.Pow(checked(Math.Pow(X[(int)i] - Xp[1], 2d) + Math.Pow(Y[(int)j] - Yp[1], 2d) + Math.Pow(Z[(int)k] - Zp[1], 2d)), 0.5d);
                                Rmin = 1L;
                                for (n = 1L; n <= idmax; n++)
                                {
                                    if (Rm > Math.Pow(checked(Math.Pow(X[(int)i] - Xp[(int)n], 2d) + Math.Pow(Y[(int)j] - Yp[(int)n], 2d) + Math.Pow(Z[(int)k] - Zp[(int)n], 2d)), 0.5d))
                                    {
                                        Rm = Math.Pow(checked(Math.Pow(X[(int)i] - Xp[(int)n], 2d) + Math.Pow(Y[(int)j] - Yp[(int)n], 2d) + Math.Pow(Z[(int)k] - Zp[(int)n], 2d)), 0.5d);
                                        Rmin = n;
                                    }
                                }

                                // The nearest point's value Fp[Rmin] fills the node, and nn counts
                                // how many nodes were filled this way.
                                F1[(int)i, (int)j, (int)k] = Fp[(int)Rmin];
                                nn = checked(nn + 1L);
                            }
                        }
                    }
                }

                nullL.Text = Conversions.ToString(nn);
                // If any node was filled from a nearest point, NxxT through DzzL are disabled.
                // They are enabled only when every node had its own estimate.
                if (nn != 0L)
                {
                    NxxT.Enabled = false;
                    NyyT.Enabled = false;
                    NzzT.Enabled = false;
                    DxxL.Enabled = false;
                    DyyL.Enabled = false;
                    DzzL.Enabled = false;
                }
                else if (nn == 0L)
                {
                    NxxT.Enabled = true;
                    NyyT.Enabled = true;
                    NzzT.Enabled = true;
                    DxxL.Enabled = true;
                    DyyL.Enabled = true;
                    DzzL.Enabled = true;
                }

                Fmin2L.Text = Conversions.ToString(Fmin);
                Fmax2L.Text = Conversions.ToString(Fmax);
                // OriginalKeep2 runs after F1 is complete and while Form2 is still showing.
                OriginalKeep2();
                WindowsApplication1.My.MyProject.Forms.Form2.ProgressBar1.Visible = false;
                WindowsApplication1.My.MyProject.Forms.Form2.Visible = false;
                Cursor = Cursors.Default;
                Button5.Enabled = true;
                Button12.Enabled = true;
                Button6.Enabled = true;
                Button13.Enabled = true;
                PointColorCk.Enabled = true;
                // The grid and parameter inputs stay locked until the other button mode unlocks
                // them. This keeps the values shown in NxoL..DzoL consistent with X, Y, Z and F1.
                XminT.Enabled = false;
                YminT.Enabled = false;
                ZminT.Enabled = false;
                XmaxT.Enabled = false;
                YmaxT.Enabled = false;
                ZmaxT.Enabled = false;
                NxT.Enabled = false;
                NyT.Enabled = false;
                NzT.Enabled = false;
                αT.Enabled = false;
                sT.Enabled = false;
                XOP.Enabled = true;
                YOP.Enabled = true;
                ZOP.Enabled = true;
                ConCk.Enabled = true;
                DanmenCk.Enabled = true;
                NxoL.Text = Conversions.ToString(Nx);
                NyoL.Text = Conversions.ToString(Ny);
                NzoL.Text = Conversions.ToString(Nz);
                DxoL.Text = Conversions.ToString(Dx);
                DyoL.Text = Conversions.ToString(Dy);
                DzoL.Text = Conversions.ToString(Dz);
                // Switches the button to its reset mode for the next click.
                Button3.Text = "推定やり直し";
                TimeEnd = DateAndTime.Timer;
                // f is the elapsed time in seconds. Hours and minutes use integer division of the
                // rounded seconds, and the seconds are cut to hundredths. Example: f = 3725.437
                // gives d = 1, then f = 125.437, g = 2 and l = Int(543.7)*0.01 = 5.43, shown as
                // 1時間2分5.43秒.
                f = TimeEnd - TimeStart;
                if (f > 3600d) { d = checked((long)Math.Round(f)) / 3600L; f %= 3600d; } else d = 0d;
                if (f > 60d) { g = checked((long)Math.Round(f)) / 60L; l = Conversion.Int(f % 60d * 100d) * 0.01d; } else { g = 0d; l = Conversion.Int(f * 100d) * 0.01d; }
                KeikaT.Text = Conversions.ToString(d) + "時間" + Conversions.ToString(g) + "分" + Conversions.ToString(l) + "秒";
                // The clock times are split the same way, but the seconds are rounded to whole
                // numbers. TimeStart and TimeEnd are overwritten with their remainders, so
                // afterwards they no longer hold the raw Timer readings. Example: 45296.6 gives d
                // = 12, remainder 2096.6, g = 2097/60 = 34 and h = 57, shown as 12時34分57秒.
                if (TimeStart > 3600d) { d = checked((long)Math.Round(TimeStart)) / 3600L; TimeStart %= 3600d; } else d = 0d; if (TimeStart > 60d) { g = checked((long)Math.Round(TimeStart)) / 60L; h = checked((long)Math.Round(TimeStart % 60d)); } else { g = 0d; h = checked((long)Math.Round(TimeStart)); }
                TimeStartT.Text = Conversions.ToString(d) + "時" + Conversions.ToString(g) + "分" + Conversions.ToString(h) + "秒";
                if (TimeEnd > 3600d) { d = checked((long)Math.Round(TimeEnd)) / 3600L; TimeEnd %= 3600d; } else d = 0d; if (TimeEnd > 60d) { g = checked((long)Math.Round(TimeEnd)) / 60L; h = checked((long)Math.Round(TimeEnd % 60d)); } else { g = 0d; h = checked((long)Math.Round(TimeEnd)); }
                TimeEndT.Text = Conversions.ToString(d) + "時" + Conversions.ToString(g) + "分" + Conversions.ToString(h) + "秒";
                // Marks the results as not yet output; Button4_Click reads this text to decide
                // whether to ask before exiting.
                Label8.Text = "未出力";
                // Error_Calc runs last, after every field and label of this run has been set.
                Error_Calc();
            }
            else if (Operators.CompareString(Button3.Text, "推定やり直し", false) == 0)
            {
                // The reset mode re-enables exactly the inputs the run mode locked and restores
                // the run text. It leaves F, F1 and Label8 as they are, so Button4 still prompts
                // before exiting.
                XminT.Enabled = true;
                YminT.Enabled = true;
                ZminT.Enabled = true;
                XmaxT.Enabled = true;
                YmaxT.Enabled = true;
                ZmaxT.Enabled = true;
                αT.Enabled = true;
                sT.Enabled = true;
                NxT.Enabled = true;
                NyT.Enabled = true;
                NzT.Enabled = true;
                Button3.Text = "推定実行";
            }
        }
    }
}
