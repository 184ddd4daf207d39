/*
 * Exports a cross-section either as a VRML scene or as a grid text file, depending on the current
 * caption of Button10. The handler first checks the range, section and angle inputs. It then asks
 * for a target file, opens it under file number 5, writes the header and lets the section helpers
 * (XDanmen, YDanmen, ZDanmen, DEMDanmen) and the point and grid helpers run while the file is
 * open. Danmen is always called after a new position is stored in DanmenT and before the matching
 * section helper. The grid branch reads the shared fields Nx, Ny, Nz, the minima, the spacings and
 * Q.
 */
using System;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace WindowsApplication1
{
    public partial class Form1
    {
        /// <summary>
        /// Runs all validation, the file dialog, writing, closing and, for VRML only, the preview.
        /// Each failed check ends the handler before any file is opened.
        /// </summary>
        private void Button10_Click(object sender, EventArgs e)
        {
            // Holds the MsgBox and InputBox results. For the yes/no prompts it is compared to 1,
            // which is the value of MsgBoxResult.Ok.
            string s;
            // Wraps FileNo, because FileSystem.FileClose takes an array of file numbers.
            int[] test;

            // The `|` operator evaluates every test. An empty box is caught by the string
            // comparison, because Conversion.Val("") returns 0 and would pass the sign test on
            // FaceNT.
            if (string.Compare(StartT.Text, "") == 0 | string.Compare(FaceNT.Text, "") == 0 | string.Compare(IntervalT.Text, "") == 0 | Conversion.Val(FaceNT.Text) < 0)
            {
                // Shows a message only. The handler then ends without writing anything.
                s = Conversions.ToString(Interaction.MsgBox("開始値，終了値, 面の数，間隔を正しく入力してください。"));
            }
            else if (string.Compare(DanmenT.Text, "") == 0 && !ZOP.Checked)
            {
                // A blank section position is allowed only when the Z option is checked. In that
                // case the Z path can cut along the DEM surface, or ZDanmen runs on whatever
                // Danmen derives from the empty box.
                s = Conversions.ToString(Interaction.MsgBox("断面を切る位置を入力してください。"));
            }
            else if (string.Compare(DanmenT.Text, "") != 0 && !(Conversion.Val(minL.Text) <= Conversion.Val(DanmenT.Text) & Conversion.Val(DanmenT.Text) <= Conversion.Val(maxL.Text)))
            {
                // Example: with minL 0 and maxL 100, a DanmenT of 150 lands here, while 0 and 100
                // themselves pass because both bounds are inclusive.
                s = Conversions.ToString(Interaction.MsgBox("範囲外です"));
            }
            else
            {
                // Runs Danmen before SitenOK and before the angle checks below, so those calls
                // happen even when a later check ends the handler.
                Danmen();

                SitenOK();

                // Viewpoint azimuth must lie in [0, 360). For example 360 or -1 ends the handler
                // silently with no message, and so does an empty box, which the explicit string
                // test catches.
                if (Conversion.Val(θT.Text) < 0 | 360 <= Conversion.Val(θT.Text) | string.Compare(θT.Text, "") == 0)
                {
                    return;
                }

                // Viewpoint elevation must lie in [-90, 90], with both ends allowed.
                if (Conversion.Val(φT.Text) < -90 | 90 < Conversion.Val(φT.Text) | string.Compare(φT.Text, "") == 0)
                {
                    return;
                }

                // Light trend uses the same half-open [0, 360) range as the viewpoint azimuth.
                if (Conversion.Val(LightTrendT.Text) < 0 | 360 <= Conversion.Val(LightTrendT.Text) | string.Compare(LightTrendT.Text, "") == 0)
                {
                    return;
                }

                // Light dip uses the same closed [-90, 90] range as the viewpoint elevation.
                if (Conversion.Val(LightDipT.Text) < -90 | 90 < Conversion.Val(LightDipT.Text) | string.Compare(LightDipT.Text, "") == 0)
                {
                    return;
                }

                // The caption selects the output format here and again after the dialog. If it
                // matches neither caption, the dialog keeps its previous filter, and no branch
                // below writes anything into the opened file.
                if (string.Compare(Button10.Text, "断面図（VRML）出力") == 0)
                {
                    // Clears the initial directory and picks the *.wrl filter as the default
                    // entry.
                    SaveFileDialog1.InitialDirectory = "";
                    SaveFileDialog1.Filter = "wrlファイル(*.wrl)|*.wrl|全てのファイル|*.*";
                    SaveFileDialog1.FilterIndex = 1;
                }
                else if (string.Compare(Button10.Text, "断面図（格子）出力") == 0)
                {
                    // Same setup as the VRML branch, but with the *.grd filter.
                    SaveFileDialog1.InitialDirectory = "";
                    SaveFileDialog1.Filter = "格子データファイル(*.grd)|*.grd|全てのファイル|*.*";
                    SaveFileDialog1.FilterIndex = 1;
                }

                // Cancelling the dialog ends the handler without opening a file.
                if (SaveFileDialog1.ShowDialog() == DialogResult.OK)
                {
                    // A fixed file number is used. OpenMode.Output creates the file or truncates
                    // an existing one.
                    FileNo = 5;
                    FileSystem.FileOpen(FileNo, SaveFileDialog1.FileName, OpenMode.Output);

                    if (string.Compare(Button10.Text, "断面図（VRML）出力") == 0)
                    {
                        // Writes the VRML 2.0 header line, which must come first in the file.
                        FileSystem.PrintLine(FileNo, "#VRML V2.0 utf8");

                        FileSystem.PrintLine(FileNo, "NavigationInfo {");

                        // The else-if is the exact complement of the if, so exactly one headlight
                        // line is written.
                        if (hedlightCk.Checked)
                        {
                            FileSystem.PrintLine(FileNo, "headlight TRUE");
                        }
                        else if (hedlightCk.Checked == false)
                        {
                            FileSystem.PrintLine(FileNo, "headlight FALSE");
                        }

                        FileSystem.PrintLine(FileNo, "}");

                        FileSystem.PrintLine(FileNo, "Background{");
                        FileSystem.PrintLine(FileNo, "skyColor[");

                        // An unchecked BackCk gives a black sky and a checked one gives a white
                        // sky.
                        if (BackCk.Checked == false)
                        {
                            FileSystem.PrintLine(FileNo, "0 0 0");
                        }
                        else if (BackCk.Checked)
                        {
                            FileSystem.PrintLine(FileNo, "1 1 1");
                        }

                        FileSystem.PrintLine(FileNo, "]");
                        FileSystem.PrintLine(FileNo, "}");

                        FileSystem.PrintLine(FileNo, "Viewpoint{");
                        // PrintLine writes the keyword and each number as separate print items on
                        // one line, so the VRML fields stay whitespace-separated.
                        FileSystem.PrintLine(FileNo, "position", cx, cy, cz);
                        // Rotates the camera about the X axis by (90 − φc) degrees, converted to
                        // radians. Example: φc = 30 gives 60° × π / 180 ≈ 1.047.
                        FileSystem.PrintLine(FileNo, "orientation", 1, 0, 0, (90 - φc) * Math.PI / 180d);
                        FileSystem.PrintLine(FileNo, "}");

                        // Emits the directional light only when the headlight is off, so the scene
                        // always has one main light source. Direction comes from bx, by, bz and
                        // the ambient intensity is fixed at 0.5.
                        if ((hedlightCk.Checked == false))
                        {
                            FileSystem.PrintLine(FileNo, "DirectionalLight{");
                            FileSystem.PrintLine(FileNo, "direction", bx, by, bz);
                            FileSystem.PrintLine(FileNo, "ambientIntensity", 0.5);
                            FileSystem.PrintLine(FileNo, "}");
                        }

                        // The checked direction option picks the first section, written through
                        // XDanmen, YDanmen or ZDanmen/DEMDanmen. Unless SokumenCk is checked, the
                        // user is then offered the two other directions in a fixed order.
                        if (XOP.Checked)
                        {
                            // No Danmen call is needed here because Danmen already ran once, on
                            // the validated DanmenT value.
                            XDanmen();

                            if (SokumenCk.Checked == false)
                            {
                                s = Conversions.ToString(Interaction.MsgBox("Y方向の断面を切りますか？", MsgBoxStyle.OkCancel));
                                // Only OK continues. Cancel skips this direction and moves on to
                                // the next prompt.
                                if (Conversions.ToDouble(s) == 1d)
                                {
                                    // The direction options are switched before the position
                                    // prompt. They stay switched even if the user then cancels, so
                                    // the form keeps the last direction offered.
                                    XOP.Checked = false;

                                    YOP.Checked = true;

                                    ZOP.Checked = false;

                                    while (true)
                                    {
                                        s = Interaction.InputBox("次の断面を切る位置を入力してOKボタンをクリックしてください。必要がなければキャンセルボタンをクリックしてください。", "断面を切る位置の選択");
                                        // InputBox returns an empty string both for Cancel and for
                                        // an empty entry, and either one stops asking for this
                                        // direction.
                                        if (string.Compare(s, "") == 0)
                                        {
                                            break;
                                        }

                                        // The typed text is reduced to its leading number and
                                        // written back. Example: "12abc" becomes 12, while text
                                        // with no leading number becomes 0 and is then
                                        // range-checked like any other value.
                                        DanmenT.Text = Conversions.ToString(Conversion.Val(s));

                                        // The position must lie in [minL, maxL], both ends
                                        // included. If it does not, the loop shows a message and
                                        // asks again until the user gives a valid value or
                                        // cancels.
                                        if (Conversion.Val(minL.Text) <= Conversion.Val(DanmenT.Text) & Conversion.Val(DanmenT.Text) <= Conversion.Val(maxL.Text))
                                        {
                                            Danmen();

                                            YDanmen();

                                            break;
                                        }
                                        else
                                        {
                                            s = Conversions.ToString(Interaction.MsgBox("範囲外です"));
                                        }
                                    }
                                }

                                // Offered whether or not the Y section was accepted.
                                s = Conversions.ToString(Interaction.MsgBox("Z方向の断面を切りますか？", MsgBoxStyle.OkCancel));
                                if (Conversions.ToDouble(s) == 1d)
                                {
                                    XOP.Checked = false;

                                    YOP.Checked = false;

                                    ZOP.Checked = true;


                                    while (true)
                                    {
                                        s = Interaction.InputBox("次の断面を切る位置を入力してOKボタンをクリックしてください。「DEM」と入力すれば地形面で断面が切れます。必要がなければキャンセルボタンをクリックしてください。", "断面を切る位置の選択");

                                        if (string.Compare(s, "") == 0)
                                        {
                                            break;
                                        }

                                        // The "DEM" keyword is honoured only when DEMCk is
                                        // checked. Otherwise it falls through to Conversion.Val,
                                        // becomes 0, and is range-checked as an ordinary position.
                                        if (DEMCk.Checked & string.Compare(s, "DEM") == 0)
                                        {
                                            // DanmenT is cleared before Danmen so that Danmen runs
                                            // on an empty position, matching the blank-position
                                            // case the first validation allows.
                                            DanmenT.Text = "";

                                            Danmen();

                                            DEMDanmen();

                                            break;
                                        }

                                        DanmenT.Text = Conversions.ToString(Conversion.Val(s));

                                        if (Conversion.Val(minL.Text) <= Conversion.Val(DanmenT.Text) & Conversion.Val(DanmenT.Text) <= Conversion.Val(maxL.Text))
                                        {
                                            // With DEMCk checked, a valid numeric position still
                                            // produces the DEM-surface section rather than
                                            // ZDanmen.
                                            if (!(DEMCk.Checked))
                                            {
                                                Danmen();
                                                ZDanmen();
                                            }
                                            else if (DEMCk.Checked)
                                            {
                                                Danmen();
                                                DEMDanmen();
                                            }

                                            break;
                                        }
                                        else
                                        {
                                            s = Conversions.ToString(Interaction.MsgBox("範囲外です"));
                                        }
                                    }
                                }
                            }
                        }
                        else if (YOP.Checked)
                        {
                            // Mirrors the X branch with the roles swapped. Y is written first,
                            // then X and Z are offered in that order.
                            YDanmen();

                            if (SokumenCk.Checked == false)
                            {
                                s = Conversions.ToString(Interaction.MsgBox("X方向の断面を切りますか？", MsgBoxStyle.OkCancel));
                                if (Conversions.ToDouble(s) == 1d)
                                {
                                    XOP.Checked = true;

                                    YOP.Checked = false;

                                    ZOP.Checked = false;

                                    while (true)
                                    {
                                        s = Interaction.InputBox("次の断面を切る位置を入力してOKボタンをクリックしてください。必要がなければキャンセルボタンをクリックしてください。", "断面を切る位置の選択");

                                        if (string.Compare(s, "") == 0)
                                        {
                                            break;
                                        }

                                        DanmenT.Text = Conversions.ToString(Conversion.Val(s));

                                        // Same inclusive [minL, maxL] test and re-prompt behaviour
                                        // as the other position loops.
                                        if (Conversion.Val(minL.Text) <= Conversion.Val(DanmenT.Text) & Conversion.Val(DanmenT.Text) <= Conversion.Val(maxL.Text))
                                        {
                                            Danmen();

                                            XDanmen();

                                            break;
                                        }
                                        else
                                        {
                                            s = Conversions.ToString(Interaction.MsgBox("範囲外です"));
                                        }
                                    }
                                }

                                s = Conversions.ToString(Interaction.MsgBox("Z方向の断面を切りますか？", MsgBoxStyle.OkCancel));
                                if (Conversions.ToDouble(s) == 1d)
                                {
                                    XOP.Checked = false;

                                    YOP.Checked = false;

                                    ZOP.Checked = true;

                                    while (true)
                                    {
                                        s = Interaction.InputBox("次の断面を切る位置を入力してOKボタンをクリックしてください。「DEM」と入力すれば地形面で断面が切れます。必要がなければキャンセルボタンをクリックしてください。", "断面を切る位置の選択");

                                        if (string.Compare(s, "") == 0)
                                        {
                                            break;
                                        }

                                        // Identical DEM handling to the Z prompt in the X branch.
                                        if (DEMCk.Checked & string.Compare(s, "DEM") == 0)
                                        {
                                            DanmenT.Text = "";

                                            Danmen();

                                            DEMDanmen();

                                            break;
                                        }

                                        DanmenT.Text = Conversions.ToString(Conversion.Val(s));

                                        if (Conversion.Val(minL.Text) <= Conversion.Val(DanmenT.Text) & Conversion.Val(DanmenT.Text) <= Conversion.Val(maxL.Text))
                                        {
                                            if (!(DEMCk.Checked))
                                            {
                                                Danmen();
                                                ZDanmen();
                                            }
                                            else if (DEMCk.Checked)
                                            {
                                                Danmen();
                                                DEMDanmen();
                                            }

                                            break;
                                        }
                                        else
                                        {
                                            s = Conversions.ToString(Interaction.MsgBox("範囲外です"));
                                        }
                                    }
                                }
                            }
                        }
                        else if (ZOP.Checked)
                        {
                            // The first Z section follows DEMCk just as the later prompts do.
                            // DanmenT may be blank here because the initial validation allows that
                            // for Z.
                            if (DEMCk.Checked)
                            {
                                DEMDanmen();
                            }
                            else
                            {
                                ZDanmen();
                            }

                            if (SokumenCk.Checked == false)
                            {
                                // After a Z or DEM section, X and then Y are offered, each through
                                // the same OK prompt and position loop.
                                s = Conversions.ToString(Interaction.MsgBox("X方向の断面を切りますか？", MsgBoxStyle.OkCancel));
                                if (Conversions.ToDouble(s) == 1d)
                                {
                                    XOP.Checked = true;

                                    YOP.Checked = false;

                                    ZOP.Checked = false;

                                    while (true)
                                    {
                                        s = Interaction.InputBox("次の断面を切る位置を入力してOKボタンをクリックしてください。必要がなければキャンセルボタンをクリックしてください。", "断面を切る位置の選択");

                                        if (string.Compare(s, "") == 0)
                                        {
                                            break;
                                        }

                                        DanmenT.Text = Conversions.ToString(Conversion.Val(s));

                                        if (Conversion.Val(minL.Text) <= Conversion.Val(DanmenT.Text) & Conversion.Val(DanmenT.Text) <= Conversion.Val(maxL.Text))
                                        {
                                            Danmen();

                                            XDanmen();

                                            break;
                                        }
                                        else
                                        {
                                            s = Conversions.ToString(Interaction.MsgBox("範囲外です"));
                                        }
                                    }
                                }

                                // Offered whether or not the X section was accepted.
                                s = Conversions.ToString(Interaction.MsgBox("Y方向の断面を切りますか？", MsgBoxStyle.OkCancel));
                                if (Conversions.ToDouble(s) == 1d)
                                {
                                    XOP.Checked = false;

                                    YOP.Checked = true;

                                    ZOP.Checked = false;

                                    while (true)
                                    {
                                        s = Interaction.InputBox("次の断面を切る位置を入力してOKボタンをクリックしてください。必要がなければキャンセルボタンをクリックしてください。", "断面を切る位置の選択");

                                        if (string.Compare(s, "") == 0)
                                        {
                                            break;
                                        }

                                        DanmenT.Text = Conversions.ToString(Conversion.Val(s));

                                        if (Conversion.Val(minL.Text) <= Conversion.Val(DanmenT.Text) & Conversion.Val(DanmenT.Text) <= Conversion.Val(maxL.Text))
                                        {
                                            Danmen();

                                            YDanmen();

                                            break;
                                        }
                                        else
                                        {
                                            s = Conversions.ToString(Interaction.MsgBox("範囲外です"));
                                        }
                                    }
                                }
                            }
                        }

                        // These helpers run after all sections, so their output follows the
                        // section output in the scene. Points are added when either point option
                        // is checked.
                        if (PointColorCk.Checked | PointCk.Checked)
                            PointData();

                        if (GridLineCk.Checked)
                            GridLine();

                        if (GridS3Ck.Checked)
                            GridS3();
                    }
                    else if (string.Compare(Button10.Text, "断面図（格子）出力") == 0)
                    {
                        // Only one grid is written: the first checked direction in X, Y, Z order.
                        // The grid branch has no prompts for more sections.
                        if (XOP.Checked)
                        {
                            // The header holds the two grid counts, the two minima and two
                            // spacings. Each spacing is the base step times the value in its box.
                            // Example: Dy = 10 with YDT "2" gives 20.
                            FileSystem.PrintLine(FileNo, Ny, Nz, Ymin, Zmin, Dy * Conversion.Val(YDT.Text), Dz * Conversion.Val(ZDT.Text));
                            // The shared index fields are reused as loop variables and cast to int
                            // for the array access. Indices run from 1 to the count, both ends
                            // included.
                            for (j = 1L; j <= Ny; j++)
                            {
                                // Print adds no line break, so every Q value follows the header as
                                // one continuous record. The outer index varies slowest. Example:
                                // Ny = 2, Nz = 3 writes Q[1,1], Q[1,2], Q[1,3], Q[2,1] and so on.
                                for (k = 1L; k <= Nz; k++)
                                    FileSystem.Print(FileNo, Q[(int)j, (int)k]);
                            }
                        }
                        else if (YOP.Checked)
                        {
                            // For a Y section the grid spans X and Z, with Q indexed by those two
                            // counts.
                            FileSystem.PrintLine(FileNo, Nx, Nz, Xmin, Zmin, Dx * Conversion.Val(XDT.Text), Dz * Conversion.Val(ZDT.Text));
                            for (i = 1L; i <= Nx; i++)
                            {
                                for (k = 1L; k <= Nz; k++)
                                    FileSystem.Print(FileNo, Q[(int)i, (int)k]);
                            }
                        }
                        else if (ZOP.Checked)
                        {
                            // For a Z section the grid spans X and Y.
                            FileSystem.PrintLine(FileNo, Nx, Ny, Xmin, Ymin, Dx * Conversion.Val(XDT.Text), Dy * Conversion.Val(YDT.Text));
                            for (i = 1L; i <= Nx; i++)
                            {
                                for (j = 1L; j <= Ny; j++)
                                    FileSystem.Print(FileNo, Q[(int)i, (int)j]);
                            }
                        }
                    }

                    test = new int[] { FileNo };
                    // The file is closed before the preview so that all buffered output is on disk
                    // when the browser loads it.
                    FileSystem.FileClose(test);

                    // Only VRML output is previewed. The grid file is written without being shown.
                    if (string.Compare(Button10.Text, "断面図（VRML）出力") == 0)
                    {
                        My.MyProject.Forms.Form5.Text = "VRML_断面図";
                        My.MyProject.Forms.Form5.Visible = true;
                        // Shows the preview form and opens the saved .wrl file in its embedded
                        // browser.
                        My.MyProject.Forms.Form5.WebBrowser1.Navigate(SaveFileDialog1.FileName);
                    }
                }
            }
        }
    }
}
