/*
 * Limits many numeric text boxes to number-like keystrokes and recomputes derived labels and
 * button states whenever a range or count box changes. Each KeyPress handler applies the same
 * three-step filter to one keystroke at a time. The TextChanged handlers all call TextOK, which
 * reads the six min/max boxes and three count boxes through Conversion.Val, writes RL, RT, minL,
 * maxL, the three step labels and RoT, and turns Button22 and Button3 on or off. The closing
 * handler asks for confirmation while Label8 shows a fixed marker string, and the load handler
 * fills two combo boxes before calling Color_Default.
 */
namespace WindowsApplication1
{
    using System;



    using System.Diagnostics;


    using System.Windows.Forms;



    using Microsoft.VisualBasic;

    using Microsoft.VisualBasic.CompilerServices;

    public partial class Form1 : System.Windows.Forms.Form
    {

    /// <summary>
    /// Setting e.Handled to true drops the keystroke. The three checks run in order and later ones
    /// override earlier ones: every non-digit is first blocked, then '.', '-', 'e', 'E' and
    /// backspace are let through again. Digits are never blocked.
    /// </summary>
    private void RT_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            // char.IsDigit is Unicode-aware, so digits from other scripts also pass, and
            // Conversion.Val may read them differently from ASCII digits.
            if (!char.IsDigit(e.KeyChar))
                e.Handled = true;
            // Only single keys are checked, not their position, so entries such as "1-2" or "..5"
            // can still be typed. Conversion.Val later reads only the leading numeric part of such
            // text.
            if ((e.KeyChar.ToString() == "." | e.KeyChar.ToString() == "-" | e.KeyChar.ToString() == "e" | e.KeyChar.ToString() == "E"))
                e.Handled = false;
            // Char 8 is the backspace key, which would otherwise have been blocked by the first
            // check.
            if ((System.Char)e.KeyChar == (System.Char)8)
            {
                e.Handled = false;
                // Writes to the debug output only and has no effect on the text box.
                Debug.WriteLine("Backspace");
            }
        }

        /// <summary>
        /// Same filter as RT_KeyPress, so a change to the allowed keys has to be made in each copy.
        /// </summary>
        private void XDT_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (!char.IsDigit(e.KeyChar))
                e.Handled = true;
            if ((e.KeyChar.ToString() == "." | e.KeyChar.ToString() == "-" | e.KeyChar.ToString() == "e" | e.KeyChar.ToString() == "E"))
                e.Handled = false;
            if ((System.Char)e.KeyChar == (System.Char)8)
            {
                e.Handled = false;
                Debug.WriteLine("Backspace");
            }

        }

        private void YDT_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (!char.IsDigit(e.KeyChar))
                e.Handled = true;
            if ((e.KeyChar.ToString() == "." | e.KeyChar.ToString() == "-" | e.KeyChar.ToString() == "e" | e.KeyChar.ToString() == "E"))
                e.Handled = false;
            if ((System.Char)e.KeyChar == (System.Char)8)
            {
                e.Handled = false;
                Debug.WriteLine("Backspace");
            }

        }

        /// <summary>
        /// Same filter as RT_KeyPress.
        /// </summary>
        private void ZDT_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (!char.IsDigit(e.KeyChar))
                e.Handled = true;
            if ((e.KeyChar.ToString() == "." | e.KeyChar.ToString() == "-" | e.KeyChar.ToString() == "e" | e.KeyChar.ToString() == "E"))
                e.Handled = false;
            if ((System.Char)e.KeyChar == (System.Char)8)
            {
                e.Handled = false;
                Debug.WriteLine("Backspace");
            }

        }

        private void LightTrendT_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (!char.IsDigit(e.KeyChar))
                e.Handled = true;
            if ((e.KeyChar.ToString() == "." | e.KeyChar.ToString() == "-" | e.KeyChar.ToString() == "e" | e.KeyChar.ToString() == "E"))
                e.Handled = false;
            if ((System.Char)e.KeyChar == (System.Char)8)
            {
                e.Handled = false;
                Debug.WriteLine("Backspace");
            }

        }

        private void LightDipT_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (!char.IsDigit(e.KeyChar))
                e.Handled = true;
            if ((e.KeyChar.ToString() == "." | e.KeyChar.ToString() == "-" | e.KeyChar.ToString() == "e" | e.KeyChar.ToString() == "E"))
                e.Handled = false;
            if ((System.Char)e.KeyChar == (System.Char)8)
            {
                e.Handled = false;
                Debug.WriteLine("Backspace");
            }

        }

        /// <summary>
        /// Same filter as RT_KeyPress.
        /// </summary>
        private void StartT_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (!char.IsDigit(e.KeyChar))
                e.Handled = true;
            if ((e.KeyChar.ToString() == "." | e.KeyChar.ToString() == "-" | e.KeyChar.ToString() == "e" | e.KeyChar.ToString() == "E"))
                e.Handled = false;
            if ((System.Char)e.KeyChar == (System.Char)8)
            {
                e.Handled = false;
                Debug.WriteLine("Backspace");
            }

        }

        private void EndT_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (!char.IsDigit(e.KeyChar))
                e.Handled = true;
            if ((e.KeyChar.ToString() == "." | e.KeyChar.ToString() == "-" | e.KeyChar.ToString() == "e" | e.KeyChar.ToString() == "E"))
                e.Handled = false;
            if ((System.Char)e.KeyChar == (System.Char)8)
            {
                e.Handled = false;
                Debug.WriteLine("Backspace");
            }

        }

        private void FaceNT_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (!char.IsDigit(e.KeyChar))
                e.Handled = true;
            if ((e.KeyChar.ToString() == "." | e.KeyChar.ToString() == "-" | e.KeyChar.ToString() == "e" | e.KeyChar.ToString() == "E"))
                e.Handled = false;
            if ((System.Char)e.KeyChar == (System.Char)8)
            {
                e.Handled = false;
                Debug.WriteLine("Backspace");
            }

        }

        private void IntervalT_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (!char.IsDigit(e.KeyChar))
                e.Handled = true;
            if ((e.KeyChar.ToString() == "." | e.KeyChar.ToString() == "-" | e.KeyChar.ToString() == "e" | e.KeyChar.ToString() == "E"))
                e.Handled = false;
            if ((System.Char)e.KeyChar == (System.Char)8)
            {
                e.Handled = false;
                Debug.WriteLine("Backspace");
            }

        }

        private void TouchiVT_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (!char.IsDigit(e.KeyChar))
                e.Handled = true;
            if ((e.KeyChar.ToString() == "." | e.KeyChar.ToString() == "-" | e.KeyChar.ToString() == "e" | e.KeyChar.ToString() == "E"))
                e.Handled = false;
            if ((System.Char)e.KeyChar == (System.Char)8)
            {
                e.Handled = false;
                Debug.WriteLine("Backspace");
            }

        }

        private void DanmenT_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (!char.IsDigit(e.KeyChar))
                e.Handled = true;
            if ((e.KeyChar.ToString() == "." | e.KeyChar.ToString() == "-" | e.KeyChar.ToString() == "e" | e.KeyChar.ToString() == "E"))
                e.Handled = false;
            if ((System.Char)e.KeyChar == (System.Char)8)
            {
                e.Handled = false;
                Debug.WriteLine("Backspace");
            }

        }

        /// <summary>
        /// Same filter as RT_KeyPress.
        /// </summary>
        private void NxxT_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (!char.IsDigit(e.KeyChar))
                e.Handled = true;
            if ((e.KeyChar.ToString() == "." | e.KeyChar.ToString() == "-" | e.KeyChar.ToString() == "e" | e.KeyChar.ToString() == "E"))
                e.Handled = false;
            if ((System.Char)e.KeyChar == (System.Char)8)
            {
                e.Handled = false;
                Debug.WriteLine("Backspace");
            }

        }

        private void NyyT_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (!char.IsDigit(e.KeyChar))
                e.Handled = true;
            if ((e.KeyChar.ToString() == "." | e.KeyChar.ToString() == "-" | e.KeyChar.ToString() == "e" | e.KeyChar.ToString() == "E"))
                e.Handled = false;
            if ((System.Char)e.KeyChar == (System.Char)8)
            {
                e.Handled = false;
                Debug.WriteLine("Backspace");
            }

        }

        private void NzzT_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (!char.IsDigit(e.KeyChar))
                e.Handled = true;
            if ((e.KeyChar.ToString() == "." | e.KeyChar.ToString() == "-" | e.KeyChar.ToString() == "e" | e.KeyChar.ToString() == "E"))
                e.Handled = false;
            if ((System.Char)e.KeyChar == (System.Char)8)
            {
                e.Handled = false;
                Debug.WriteLine("Backspace");
            }

        }

        private void DtT_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (!char.IsDigit(e.KeyChar))
                e.Handled = true;
            if ((e.KeyChar.ToString() == "." | e.KeyChar.ToString() == "-" | e.KeyChar.ToString() == "e" | e.KeyChar.ToString() == "E"))
                e.Handled = false;
            if ((System.Char)e.KeyChar == (System.Char)8)
            {
                e.Handled = false;
                Debug.WriteLine("Backspace");
            }

        }

        /// <summary>
        /// Same filter as RT_KeyPress; it is the last copy of the filter in this file.
        /// </summary>
        private void EDtT_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (!char.IsDigit(e.KeyChar))
                e.Handled = true;
            if ((e.KeyChar.ToString() == "." | e.KeyChar.ToString() == "-" | e.KeyChar.ToString() == "e" | e.KeyChar.ToString() == "E"))
                e.Handled = false;
            if ((System.Char)e.KeyChar == (System.Char)8)
            {
                e.Handled = false;
                Debug.WriteLine("Backspace");
            }

        }

        /// <summary>
        /// The TextChanged handlers do nothing beyond calling TextOK, so editing any one box
        /// refreshes every derived value at once.
        /// </summary>
        private void XminT_TextChanged(System.Object sender, System.EventArgs e)
        {
            TextOK();
        }

        private void YminT_TextChanged(System.Object sender, System.EventArgs e)
        {
            TextOK();
        }

        private void ZminT_TextChanged(System.Object sender, System.EventArgs e)
        {
            TextOK();
        }

        private void XmaxT_TextChanged(System.Object sender, System.EventArgs e)
        {
            TextOK();
        }

        private void YmaxT_TextChanged(System.Object sender, System.EventArgs e)
        {
            TextOK();
        }

        private void ZmaxT_TextChanged(System.Object sender, System.EventArgs e)
        {
            TextOK();
        }

        private void NxT_TextChanged(System.Object sender, System.EventArgs e)
        {
            TextOK();
        }

        private void NyT_TextChanged(System.Object sender, System.EventArgs e)
        {
            TextOK();
        }

        private void NzT_TextChanged(System.Object sender, System.EventArgs e)
        {
            TextOK();
        }

        /// <summary>
        /// Recomputes all derived values from the current box texts on each call and keeps no state
        /// of its own. Conversion.Val turns empty or non-numeric text into 0, so the arithmetic
        /// runs even while boxes are blank.
        /// </summary>
        private void TextOK()
        {
            // Takes the square root of the summed squared half-ranges, which is half the box
            // diagonal. For X 0..6, Y 0..8 and Z 0..0 this is (3² + 4² + 0²)^0.5 = 5.
            RL.Text = Conversions.ToString(Math.Pow(Math.Pow((Conversion.Val(XmaxT.Text) - Conversion.Val(XminT.Text)) / 2, 2) + Math.Pow((Conversion.Val(YmaxT.Text) - Conversion.Val(YminT.Text)) / 2, 2) + Math.Pow((Conversion.Val(ZmaxT.Text) - Conversion.Val(ZminT.Text)) / 2, 2), 0.5));
            // Reads RL.Text back, so RL must be written before this line. Conversion.Int rounds
            // down, so RL = 5 gives Int(12.5) = 12. This overwrites whatever was typed into RT.
            RT.Text = Conversions.ToString(Conversion.Int(2.5 * Conversion.Val(RL.Text)));
            // Shows the parsed value, not the raw text: "12abc" displays as 12 and an empty box as
            // 0.
            minL.Text = Conversions.ToString(Conversion.Val(XminT.Text));
            maxL.Text = Conversions.ToString(Conversion.Val(XmaxT.Text));
            // The step is the range divided by the number of gaps, for example Xmin 0, Xmax 10 and
            // Nx 11 give 10 / 10 = 1. Requiring Nx > 1 avoids dividing by zero. A range of zero,
            // or a negative range, still fails the check or yields a zero or negative step
            // respectively. The '&' operator evaluates both sides, which is harmless here because
            // neither side has side effects.
            if (Conversion.Val(NxT.Text) > 1 & (Conversion.Val(XmaxT.Text) - Conversion.Val(XminT.Text)) != 0)
                DxL.Text = Conversions.ToString((Conversion.Val(XmaxT.Text) - Conversion.Val(XminT.Text)) / (Conversion.Val(NxT.Text) - 1));
            else
            {
                // "Dx" acts as a sentinel meaning no valid step. The Button3 check below compares
                // against this exact text.
                DxL.Text = "Dx";
            }
            // Same rule for Y as for X, for example Y 0..4 with Ny 5 gives 1.
            if (Conversion.Val(NyT.Text) > 1 & (Conversion.Val(YmaxT.Text) - Conversion.Val(YminT.Text)) != 0)
                DyL.Text = Conversions.ToString((Conversion.Val(YmaxT.Text) - Conversion.Val(YminT.Text)) / (Conversion.Val(NyT.Text) - 1));
            else
            {
                DyL.Text = "Dy";
            }
            // Same rule for Z. A count of exactly 1 falls into the sentinel branch.
            if (Conversion.Val(NzT.Text) > 1 & (Conversion.Val(ZmaxT.Text) - Conversion.Val(ZminT.Text)) != 0)
                DzL.Text = Conversions.ToString((Conversion.Val(ZmaxT.Text) - Conversion.Val(ZminT.Text)) / (Conversion.Val(NzT.Text) - 1));
            else
            {
                // Sentinel read by the Button3 check below.
                DzL.Text = "Dz";
            }
            // Tests the raw text, not the parsed value. A box holding only "-" or "." therefore
            // counts as filled, even though Val reads it as 0.
            if (XminT.Text == "" | YminT.Text == "" | ZminT.Text == "" | XmaxT.Text == "" | YmaxT.Text == "" | ZmaxT.Text == "")
            {
                // While any bound is missing, Button22 is off and RoT is cleared.
                Button22.Enabled = false;
                RoT.Text = "";
            }
            else
            {
                // Button22 is enabled as soon as all six bounds are non-empty. Nothing here checks
                // that each min is below its max.
                Button22.Enabled = true;
                // Uses the full diagonal, not the half used for RL, adds 0.999999, divides by 5
                // and rounds down. A diagonal of 10 gives Int(10.999999 / 5) = 2, and a diagonal
                // of 5 gives Int(5.999999 / 5) = 1.
                RoT.Text = Conversions.ToString(Conversion.Int((0.999999 + Math.Pow(Math.Pow(Conversion.Val(XmaxT.Text) - Conversion.Val(XminT.Text), 2) + Math.Pow(Conversion.Val(YmaxT.Text) - Conversion.Val(YminT.Text), 2) + Math.Pow(Conversion.Val(ZmaxT.Text) - Conversion.Val(ZminT.Text), 2), 0.5)) / 5));
            }
            // Button3 needs all three steps to be valid, so a single sentinel label disables it.
            if (DxL.Text == "Dx" | DyL.Text == "Dy" | DzL.Text == "Dz")
                Button3.Enabled = false;
            else
            {
                Button3.Enabled = true;
            }
        }

        /// <summary>
        /// Cancelling the FormClosingEventArgs keeps the form open.
        /// </summary>
        private void Form1_FormClosing(System.Object sender, System.Windows.Forms.FormClosingEventArgs e)
        {
            // The prompt appears only while Label8 shows this exact marker string. Any other text
            // closes the form without asking. Choosing OK lets the close proceed.
            if (Label8.Text == "未出力")
                if (MessageBox.Show("格子データ未出力です。本当に終了しますか？", "確認", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) == DialogResult.Cancel)
                    e.Cancel = true;
        }

        /// <summary>
        /// Runs once when the form loads.
        /// </summary>
        private void Form1_Load(System.Object sender, System.EventArgs e)
        {
            // Items are appended, so their indices follow this order, 0 to 3, with the file option
            // last at index 3.
            ColorTableCom.Items.Add("デフォルトカラー(155色)");
            ColorTableCom.Items.Add("青→緑→赤カラー(100色)");
            ColorTableCom.Items.Add("地形カラー(60色)");
            ColorTableCom.Items.Add("ファイルから入力");
            // Adds two entries, at indices 0 and 1.
            ComboBox1.Items.Add("1次式");
            ComboBox1.Items.Add("2次式");

            // Runs after both combo boxes have been filled.
            Color_Default();

        }
    }
}
