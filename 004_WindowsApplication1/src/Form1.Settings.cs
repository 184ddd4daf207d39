using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace WindowsApplication1
{
	public partial class Form1 : System.Windows.Forms.Form
	{
		private void Button15_Click(object sender, System.EventArgs e)
		{
			GroupBox6.Text = "断面図設定";
			DEMCk.Checked = false;
			Button21.Enabled = false;
			SokumenCk.Enabled = false;
			J1L.Text = "J1";
			J2L.Text = "J2";
			NaL.Text = "Na";
			N0L.Text = "N0";
			NpL.Text = "Np";
			ErrorMaxL.Text = "Error_max";
			ErrorMinL.Text = "Error_min";
			allgosa.Text = "all";
			SoutaiT.Text = "Soutai";
			ColorGridCk.Checked = false;
			SokumenCk.Checked = false;
			Button6.Enabled = false;
			TimeStartT.Text = "Start";
			TimeEndT.Text = "End";
			KeikaT.Text = "Keika";
			kinboudataCk.Checked = false;
			SAVECk.Checked = false;
			DEMCk.Enabled = false;
			DEMOPCk.Checked = false;
			Grid3DOPCk.Checked = true;
			DEMOPCk.Enabled = false;
			Label8.Text = "未入力";
			DataL.Text = "NoData";
			FileNameL.Text = "測定データファイルは開かれていません";
			DEMFileNameL.Text = "格子データファイルは開かれていません";
			XminL.Text = "Xmin";
			YminL.Text = "Ymin";
			ZminL.Text = "Zmin";
			XmaxL.Text = "Xmax";
			YmaxL.Text = "Ymax";
			ZmaxL.Text = "Zmax";
			FminL.Text = "Fmin";
			FmaxL.Text = "Fmax";
			Xmin2L.Text = "NoData";
			Ymin2L.Text = "NoData";
			Zmin2L.Text = "NoData";
			Xmax2L.Text = "NoData";
			Ymax2L.Text = "NoData";
			Zmax2L.Text = "NoData";
			Nx2L.Text = "NoData";
			Ny2L.Text = "NoData";
			Nz2L.Text = "NoData";
			Dx2L.Text = "NoData";
			Dy2L.Text = "NoData";
			Dz2L.Text = "NoData";
			XminT.Text = "";
			YminT.Text = "";
			ZminT.Text = "";
			XmaxT.Text = "";
			YmaxT.Text = "";
			ZmaxT.Text = "";
			NxT.Text = "";
			NyT.Text = "";
			NzT.Text = "";
			αT.Text = Conversions.ToString(0);
			sT.Text = Conversions.ToString(4);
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
			WAck.Checked = true;
			WNck.Checked = false;
			ComboBox1.Text = "関数の選択";
			ColorTableCom.Text = "カラーテーブルの選択";
			ComboBox1.Visible = false;
			CheckBox1.Checked = false;
			// '推定線設定
			Button3.Text = "推定実行";
			Button3.Enabled = false;
			Fmin2L.Text = "Fmin";
			Fmax2L.Text = "Fmax";
			TouchiVC.Checked = false;
			TouchiVT.Text = "";
			TouchiVT.Visible = false;
			StartT.Text = "";
			FaceNT.Text = "";
			EndT.Text = "";
			IntervalT.Text = "";
			StartT.Enabled = false;
			FaceNT.Enabled = false;
			EndT.Enabled = false;
			IntervalT.Enabled = false;
			EndL.Text = "End";
			XGridCk.Checked = false;
			YGridCk.Checked = false;
			ZGridCk.Checked = false;
			// '軸方向設定
			ToumeiCK.Checked = false;
			ParcentT.Text = Conversions.ToString(0);
			ParcentT.Enabled = false;
			DtT.Text = Conversions.ToString(3);
			EDtT.Text = Conversions.ToString(0.5);
			// '設定
			XOP.Checked = true;
			YOP.Checked = false;
			ZOP.Checked = false;
			minL.Text = "min";
			maxL.Text = "max";
			// '断面図
			DanmenT.Text = "";
			DanmenT.Enabled = false;
			ConCk.Checked = false;
			DanmenCk.Checked = false;
			// '情報設定
			XDT.Text = Conversions.ToString(1);
			YDT.Text = Conversions.ToString(1);
			ZDT.Text = Conversions.ToString(1);
			PointColorCk.Checked = false;
			PointColorCk.Enabled = false;
			GridLineCk.Checked = false;
			GridS3Ck.Checked = false;
			BackCk.Checked = false;
			Button5.Enabled = false;
			Button9.Enabled = false;
			Button10.Enabled = false;
			Button11.Enabled = false;
			Button12.Enabled = false;
			Button13.Enabled = false;
			Button14.Enabled = false;
			WindowsApplication1.My.MyProject.Forms.Form2.Visible = false;
			WindowsApplication1.My.MyProject.Forms.Form3.Visible = false;
			WindowsApplication1.My.MyProject.Forms.Form4.Visible = false;
			WindowsApplication1.My.MyProject.Forms.Form5.Visible = false;
			// '視点設定
			RL.Text = Conversions.ToString(0);
			θT.Text = Conversions.ToString(195);
			φT.Text = Conversions.ToString(55);
			RT.Text = Conversions.ToString(0);
			hedlightCk.Checked = false;
			LightTrendT.Text = Conversions.ToString(180);
			LightDipT.Text = Conversions.ToString(45);
			GroupBox11.Text = "視点方向と視点伏角";
			Label15.Text = "視点方向";
			Label16.Text = "視点伏角";
			Label13.Enabled = false;
			Label14.Enabled = false;
			Label13.Text = Conversions.ToString(0);
			Label14.Text = Conversions.ToString(0);
			XOP.Enabled = false;
			YOP.Enabled = false;
			ZOP.Enabled = false;
			ConCk.Enabled = false;
			DanmenCk.Enabled = false;
			ListBox1.Items.Clear();
			Button12.Text = "測定点出力";
			NxxT.Enabled = false;
			NyyT.Enabled = false;
			NzzT.Enabled = false;
			DxxL.Text = "Dxx";
			DyyL.Text = "Dyy";
			DzzL.Text = "Dzz";
			NxoL.Text = "Nx";
			NyoL.Text = "Ny";
			NzoL.Text = "Nz";
			DxoL.Text = "Dx";
			DyoL.Text = "Dy";
			DzoL.Text = "Dz";
			Button20.Text = "オリジナルに戻す";
			Button20.Enabled = false;
		}

		private void WNck_CheckedChanged(object sender, System.EventArgs e)
		{
			// '重み関数フラグ
			if (WNck.Checked)
				ComboBox1.Visible = true;
		}

		private void WAck_CheckedChanged(object sender, System.EventArgs e)
		{
			// '重み関数フラグ
			if (WAck.Checked)
				ComboBox1.Visible = false;
		}

		private void RT_TextChanged(object sender, System.EventArgs e)
		{
			Rc = Conversion.Val(RT.Text);
		}

		private void Button6_Click_1(object sender, System.EventArgs e)
		{
			if (StartT.Text == "")
				StartT.Text = Conversions.ToString(Conversion.Int(Fmin));
			if (FaceNT.Text == "")
				FaceNT.Text = Conversions.ToString(5);
			if (Conversion.Val(FaceNT.Text) - 1 != 0)
			{
				IntervalT.Text = Conversions.ToString(Conversion.Int((Conversion.Val(Conversion.Int(Fmax)) - Conversion.Val(StartT.Text)) / (Conversion.Val(FaceNT.Text) - 1)) + 1);
				EndT.Text = Conversions.ToString(Conversion.Val(StartT.Text) + Conversion.Val(IntervalT.Text) * (Conversion.Val(FaceNT.Text) - 1));
			}
			else if (Conversion.Val(FaceNT.Text) == 1)
			{
				IntervalT.Text = Conversions.ToString(0);
				EndT.Text = Conversions.ToString(Conversion.Val(StartT.Text) + Conversion.Val(IntervalT.Text) * (Conversion.Val(FaceNT.Text) - 1));
			}
		}

		private void TouchiVC_CheckedChanged_1(object sender, System.EventArgs e)
		{
			if (TouchiVC.Checked)
				TouchiVT.Visible = true;
			if (!TouchiVC.Checked)
				TouchiVT.Visible = false;
		}

		private void StartT_TextChanged_1(object sender, System.EventArgs e)
		{
			if (Conversion.Val(FaceNT.Text) > 1)
			{
				Sta = Conversion.Val(StartT.Text);
				IntervalT.Text = Conversions.ToString((Conversion.Val(EndT.Text) - Conversion.Val(StartT.Text)) / (Conversion.Val(FaceNT.Text) - 1));
				EndL.Text = Conversions.ToString(Conversion.Val(StartT.Text) + Conversion.Val(IntervalT.Text) * (Conversion.Val(FaceNT.Text) - 1));
				Ed = Conversion.Val(EndL.Text);
			}
			if (StartT.Text == "" || EndT.Text == "" || IntervalT.Text == "" || FaceNT.Text == "")
			{
				Button9.Enabled = false;
				Button14.Enabled = false;
				Button13.Enabled = false;
			}
			else
			{
				Button9.Enabled = true;
				Button14.Enabled = true;
				Button13.Enabled = true;
			}
		}

		private void FaceNT_TextChanged_1(object sender, System.EventArgs e)
		{
			if (Conversion.Val(FaceNT.Text) > 1)
			{
				Sta = Conversion.Val(StartT.Text);
				IntervalT.Text = Conversions.ToString((Conversion.Val(EndT.Text) - Conversion.Val(StartT.Text)) / (Conversion.Val(FaceNT.Text) - 1));
				EndL.Text = Conversions.ToString(Conversion.Val(StartT.Text) + Conversion.Val(IntervalT.Text) * (Conversion.Val(FaceNT.Text) - 1));
				Ed = Conversion.Val(EndL.Text);
			}
			if (StartT.Text == "" || EndT.Text == "" || IntervalT.Text == "" || FaceNT.Text == "")
			{
				Button9.Enabled = false;
				Button14.Enabled = false;
				Button13.Enabled = false;
			}
			else
			{
				Button9.Enabled = true;
				Button14.Enabled = true;
				Button13.Enabled = true;
			}
		}

		private void IntervalT_TextChanged_1(object sender, System.EventArgs e)
		{
			if (Conversion.Val(FaceNT.Text) > 1)
			{
				Sta = Conversion.Val(StartT.Text);
				EndL.Text = Conversions.ToString(Conversion.Val(StartT.Text) + Conversion.Val(IntervalT.Text) * (Conversion.Val(FaceNT.Text) - 1));
				EndT.Text = Conversions.ToString(Conversion.Val(StartT.Text) + Conversion.Val(IntervalT.Text) * (Conversion.Val(FaceNT.Text) - 1));
				Ed = Conversion.Val(EndL.Text);
			}
			if (StartT.Text == "" || EndT.Text == "" || IntervalT.Text == "" || FaceNT.Text == "")
			{
				Button9.Enabled = false;
				Button14.Enabled = false;
				Button13.Enabled = false;
			}
			else
			{
				Button9.Enabled = true;
				Button14.Enabled = true;
				Button13.Enabled = true;
			}
		}

		private void ToumeiCK_CheckedChanged_1(object sender, System.EventArgs e)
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
			Par = Conversion.Val(ParcentT.Text) / 100;
		}

		private void ParcentT_TextChanged_1(object sender, System.EventArgs e)
		{
			if (Conversion.Val(ParcentT.Text) < 0)
				ParcentT.Text = Conversions.ToString(0);
			if (Conversion.Val(ParcentT.Text) > 100)
				ParcentT.Text = Conversions.ToString(100);
			if (ParcentT.Text == "")
				ParcentT.Text = Conversions.ToString(0);
			Par = Conversion.Val(ParcentT.Text) / 100;
		}

		private void XOP_CheckedChanged_1(object sender, System.EventArgs e)
		{
			minL.Text = Conversions.ToString(Xmin);
			maxL.Text = Conversions.ToString(Xmax);
			Ck_Change();
		}

		private void YOP_CheckedChanged_1(object sender, System.EventArgs e)
		{
			minL.Text = Conversions.ToString(Ymin);
			maxL.Text = Conversions.ToString(Ymax);
			Ck_Change();
		}

		private void ZOP_CheckedChanged_1(object sender, System.EventArgs e)
		{
			minL.Text = Conversions.ToString(Zmin);
			maxL.Text = Conversions.ToString(Zmax);
			Ck_Change();
		}

		private void ConCk_CheckedChanged_1(object sender, System.EventArgs e)
		{
			if (!ConCk.Checked)
				return;
			if (ConCk.Checked)
			{
				DanmenCk.Checked = false;
				if (StartT.Text == "" || FaceNT.Text == "" || IntervalT.Text == "")
				{
					ConCk.Checked = false;
				}
			}
		}

		private void DanmenCk_CheckedChanged_1(object sender, System.EventArgs e)
		{
			if (DanmenCk.Checked)
				ConCk.Checked = false;
			if (!DanmenCk.Checked)
				Button10.Text = "断面図（VRML）出力";
			else if (DanmenCk.Checked)
				Button10.Text = "断面図（格子）出力";
		}

		private void GridLineCk_CheckedChanged_1(object sender, System.EventArgs e)
		{
			if (GridLineCk.Checked)
				GridS3Ck.Checked = false;
		}

		private void GridS3Ck_CheckedChanged_1(object sender, System.EventArgs e)
		{
			if (GridS3Ck.Checked)
				GridLineCk.Checked = false;
		}

		private void SitenOK()
		{
			// '視点方向、伏角を調整
			double INDEX = 0;
			double INDEX1 = 0;
			string Msg;
			if (θT.Text == "" | φT.Text == "" | RT.Text == "")
			{
				Msg = Conversions.ToString((int)Interaction.MsgBox("視点設定を正しく行ってください。", MsgBoxStyle.OkOnly));
			}
			else
			{
				if (0 <= Conversion.Val(θT.Text) & Conversion.Val(θT.Text) < 360)
				{
					θc = 180 - Conversion.Val(θT.Text);
					if (Button5.Enabled)
					{
						INDEX = (Xmax + Xmin) * Conversion.Val(XDT.Text) / 2;
						INDEX1 = (Ymax + Ymin) * Conversion.Val(YDT.Text) / 2;
						az = (Zmax + Zmin) * Conversion.Val(ZDT.Text) / 2;
					}
					else if (!Button5.Enabled)
					{
						INDEX = (Conversion.Val(XmaxT.Text) + Conversion.Val(XminT.Text)) * Conversion.Val(XDT.Text) / 2;
						INDEX1 = (Conversion.Val(YmaxT.Text) + Conversion.Val(YminT.Text)) * Conversion.Val(YDT.Text) / 2;
						az = (Conversion.Val(ZmaxT.Text) + Conversion.Val(ZminT.Text)) * Conversion.Val(ZDT.Text) / 2;
					}
					ax = INDEX * Math.Cos(-θc * 3.141592653589793 / 180) - INDEX1 * Math.Sin(-θc * 3.141592653589793 / 180);
					ay = INDEX * Math.Sin(-θc * 3.141592653589793 / 180) + INDEX1 * Math.Cos(-θc * 3.141592653589793 / 180);
				}
				else
				{
					Msg = Conversions.ToString((int)Interaction.MsgBox("視点方向は0以上360未満の数値を入力してください。", MsgBoxStyle.OkOnly));
					return;
				}
				if (-90 <= Conversion.Val(φT.Text) & Conversion.Val(φT.Text) <= 90)
					φc = Conversion.Val(φT.Text);
				else
				{
					Msg = Conversions.ToString((int)Interaction.MsgBox("視点伏角は-90以上90以下の数値を入力してください。", MsgBoxStyle.OkOnly));
					return;
				}
				// '距離の設定

				Rc = Conversion.Val(RT.Text);
				cx = ax;
				cy = ay - Rc * Math.Cos(Math.Abs(φc * 3.141592653589793 / 180));
				if (φc < 0)
					cz = az - Math.Pow(Math.Pow(Rc, 2) - Math.Pow(cy - ay, 2), 0.5);
				else if (φc >= 0)
					cz = az + Math.Pow(Math.Pow(Rc, 2) - Math.Pow(cy - ay, 2), 0.5);
				// '光源の設定
				if (!hedlightCk.Checked)
				{
					if (LightTrendT.Text == "" || LightDipT.Text == "")
					{
						Msg = Conversions.ToString((int)Interaction.MsgBox("光源設定を正しく行なってください。", MsgBoxStyle.OkOnly));
						return;
					}
					if (Conversion.Val(LightTrendT.Text) < 0 | 360 <= Conversion.Val(LightTrendT.Text))
					{
						Msg = Conversions.ToString((int)Interaction.MsgBox("光源方向は0以上360未満の数値を入力してください。", MsgBoxStyle.OkOnly));
						return;
					}
					if (Conversion.Val(LightDipT.Text) < -90 | 90 < Conversion.Val(LightDipT.Text))
					{
						Msg = Conversions.ToString((int)Interaction.MsgBox("光源伏角は-90以上90以下の数値を入力してください。", MsgBoxStyle.OkOnly));
						return;
					}
					LightT = Conversion.Val(LightTrendT.Text) + (180 - Conversion.Val(θT.Text));
					if (LightT < 0)
						LightT = LightT + 360;
					bx = Math.Sin(-LightT * 3.141592653589793 / 180) * Math.Cos(Math.Abs(Conversion.Val(LightDipT.Text)) * 3.141592653589793 / 180);
					by = -Math.Cos(-LightT * 3.141592653589793 / 180) * Math.Cos(Math.Abs(Conversion.Val(LightDipT.Text)) * 3.141592653589793 / 180);
					if (Conversion.Val(LightDipT.Text) < 0)
						bz = -Math.Sin(Conversion.Val(LightDipT.Text) * 3.141592653589793 / 180);
					else if (Conversion.Val(LightDipT.Text) >= 0)
						bz = -Math.Sin(Conversion.Val(LightDipT.Text) * 3.141592653589793 / 180);
				}
			}
		}

		private void PointColorCk_CheckedChanged(object sender, System.EventArgs e)
		{
			if (PointColorCk.Checked)
				PointCk.Checked = false;
			if (PointColorCk.Checked)
				Button12.Text = "測定点カラー出力";
			else if (!PointColorCk.Checked)
				Button12.Text = "測定点出力";
		}

		private void Danmen()
		{
			long CNT;
			string Msg;
			Inta = Conversion.Val(IntervalT.Text);
			Sta = Conversion.Val(StartT.Text);
			Ed = Conversion.Val(EndL.Text);
			if (DanmenT.Text == "")
			{
				if (ZOP.Checked & DEMCk.Checked)
				{
					// '読み込みの間カーソルを砂時計にする
					this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
					WindowsApplication1.My.MyProject.Forms.Form2.Visible = true;
					WindowsApplication1.My.MyProject.Forms.Form2.ProgressBar1.Visible = true;
					DEMDanmen_Calc();
					if (ConCk.Checked)
						Calc_ContourDEM();
					WindowsApplication1.My.MyProject.Forms.Form2.ProgressBar1.Visible = false;
					WindowsApplication1.My.MyProject.Forms.Form2.Visible = false;
					this.Cursor = System.Windows.Forms.Cursors.Default;
				}
				else
				{
					Msg = Conversions.ToString((int)Interaction.MsgBox("断面を切る位置を入力してください。", MsgBoxStyle.OkOnly));
				}
			}
			else
			{
				if (Conversion.Val(minL.Text) <= Conversion.Val(DanmenT.Text) & Conversion.Val(DanmenT.Text) <= Conversion.Val(maxL.Text))
				{
					this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
					WindowsApplication1.My.MyProject.Forms.Form2.Visible = true;
					WindowsApplication1.My.MyProject.Forms.Form2.ProgressBar1.Visible = true;
					CountL.Text = Conversions.ToString(Conversion.Val(CountL.Text) + 1);
					CNT = (long)Math.Round(Conversion.Val(CountL.Text));
					if (XOP.Checked)
					{
						XOP_Calc();
						if (ConCk.Checked)
							Calc_ContourX();
					}
					else if (YOP.Checked)
					{
						YOP_Calc();
						if (ConCk.Checked)
							Calc_ContourY();
					}
					else if (ZOP.Checked)
					{
						ZOP_Calc();
						if (ConCk.Checked)
						{
							if (!DEMCk.Checked)
								Calc_ContourZ();
							else if (DEMCk.Checked)
								Calc_ContourDEM();
						}
					}
					WindowsApplication1.My.MyProject.Forms.Form2.ProgressBar1.Visible = false;
					WindowsApplication1.My.MyProject.Forms.Form2.Visible = false;
					this.Cursor = System.Windows.Forms.Cursors.Default;
				}
				else
				{
					Msg = Conversions.ToString((int)Interaction.MsgBox("範囲外です", MsgBoxStyle.OkOnly));
				}
			}
		}
	}
}
