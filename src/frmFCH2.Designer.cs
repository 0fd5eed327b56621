using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Torlafen.Net;
using System;
using System.Windows.Forms;

namespace Torlafen.Net
{
	public partial class frmFCH2 : System.Windows.Forms.Form
	{
		private void CommandB52_Click(System.Object sender, System.EventArgs e)
		{
			L_Part = 5;
			double Kcal = default;
			double NetKcal = default;
			int ErrCode = default;
			string OutText;
			string NetKcalText;
			string KcalText;
			string s = Strings.Trim(TextB51.Text);
			double val = default;
			if (M82_Libra.IsAppDbl(s, ref val))
			{
				val *= 1000.0;
				string FormulaText = Text1[0].Text;
				int compCode = default;
				string fcaption = M40_FCH.GetCompName(FormulaText, ref compCode);
				double MW = default;
				if (compCode > 1)
				{
					MW = M40_FCH.GetPetroMW(Conversion.Val(Text6[1].Text), Conversion.Val(Text6[0].Text), Conversion.Val(Text6[2].Text), Conversion.Val(Text6[3].Text));
				}
				else
				{
					MW = M40_FCH.GetTableMW(fcaption, compCode, FormulaText);
				}

				if (!M43_Burn.IsTableFHeatCalc(MW, FormulaText, false, val, ref Kcal, ref ErrCode))
				{
					OutText = "Heat of formation can't be calculated!";
					M84_Libra2.ErrBeep();
					Interaction.MsgBox(OutText, MsgBoxStyle.Critical);
				}
				else
				{
					Kcal /= 1000.0;
					KcalText = Conversion.Str(M05_Common.RoundAdv(Kcal, 1));
					if (M82_Libra.IsAppDbl(Text51.Text, ref NetKcal))
					{
						NetKcalText = Conversion.Str(M05_Common.RoundAdv(NetKcal, 1));
						OutText = M11_DESC2.Msg(1823) + " " + NetKcalText + "\r" + "\n";
						OutText = OutText + M11_DESC2.Msg(1822) + " " + KcalText + "\r" + "\n" + "\r" + "\n";
						OutText += M11_DESC2.Msg(892);
						if (Interaction.MsgBox(OutText, MsgBoxStyle.OkCancel | MsgBoxStyle.Question, M11_DESC2.Msg(1842)) != MsgBoxResult.Ok)
						{
							return;
						}
					}
					Text51.Text = KcalText;
					cmdSave.PerformClick();
				}
			}
			else
			{
				M84_Libra2.ErrBeep();
			}
		}

		private void optCalculateA5_CheckedChanged(System.Object sender, EventArgs e)
		{
			SetButtons();
			if (optCalculateA5.Checked == true)
			{
				optCalculateB5.Checked = false;
				CalcCombustionHeats();
			}
		}

		private void optCalculateB5_CheckedChanged(System.Object sender, EventArgs e)
		{
			SetButtons();
			if (optCalculateB5.Checked == true)
			{
				optCalculateA5.Checked = false;
				CalcCombustionHeats();
			}
		}

		private void Text11_GotFocus(System.Object sender, System.EventArgs e)
		{
			L_Part = 0;
			SetEnabled(L_Part);
		}

		private void Text11_TextChanged(System.Object sender, EventArgs e)
		{
			SetButtons();
		}

		private void Text11_KeyDown(System.Object eventSender, KeyEventArgs eventArgs)
		{
			Keys KeyCode = eventArgs.KeyCode;
			L_KeyDownText = Text11.Text;
			if (Text11.SelectionStart == Strings.Len(Text11.Text))
			{
				if (KeyCode == Keys.Right)
				{
					Text12.Focus();
				}
			}
		}

		private void Text11_KeyPress(System.Object eventSender, KeyPressEventArgs eventArgs)
		{
			int KeyAscii = (int)(Strings.Asc(eventArgs.KeyChar));
			M84_Libra2.NameWithoutDiacritics(ref KeyAscii);
			eventArgs.KeyChar = Strings.Chr(KeyAscii);
		}

		private void Text12_GotFocus(System.Object sender, System.EventArgs e)
		{
			L_Part = 0;
			SetEnabled(L_Part);
		}

		private void Text12_KeyDown(System.Object eventSender, KeyEventArgs eventArgs)
		{
			Keys KeyCode = eventArgs.KeyCode;

			L_KeyDownText = Text12.Text;
			if (Text12.SelectionStart == 0)
			{
				if (KeyCode == Keys.Left)
				{
					Text11.Focus();
				}
			}
			if (Text12.SelectionStart == Strings.Len(Text12.Text))
			{
				if (KeyCode == Keys.Right)
				{
					Combo14.Focus();
				}
			}
		}

		private void Text12_TextChanged(System.Object sender, EventArgs e)
		{
		}

		private void Combo14_SelectedIndexChanged(System.Object sender, EventArgs e)
		{
			if (M02_Declar.IgnoreClick)
				return;
			L_Part = 0;
			SetEnabled(0);
			Text14.Text = Combo14.Text;
			Text13.Text = "";
			if (Combo14.SelectedIndex >= 0)
			{
				Text13.Text = ((clsItemMembers)Combo14.SelectedItem).Value;
			}
			SetButtons();
		}

		private void Combo14_GotFocus(System.Object sender, System.EventArgs e)
		{
			L_Part = 0;
			SetEnabled(L_Part);
		}

		private void Text15_TextChanged(System.Object sender, EventArgs e)
		{
		}

		private void Text15_GotFocus(System.Object sender, System.EventArgs e)
		{
			L_Part = 0;
			SetEnabled(L_Part);
		}

		private void Text15_KeyDown(System.Object eventSender, KeyEventArgs eventArgs)
		{
			Keys KeyCode = eventArgs.KeyCode;
			switch (KeyCode)
			{
				case Keys.Left:
					{
						Combo14.Focus();
						return;
					}

				case Keys.Right:
					{
						Text1[7].Focus();
						return;
					}
				default:
					{
						L_KeyDownText = Text15.Text;
						break;
					}
			}
		}

		private void Text15_KeyUp(System.Object eventSender, KeyEventArgs eventArgs)
		{
			Text15.Text = L_KeyDownText;
		}


		private void Text17_GotFocus(System.Object sender, System.EventArgs e)
		{
			L_Part = 1;
			SetEnabled(L_Part);
		}

		private void Text17_KeyDown(System.Object eventSender, KeyEventArgs eventArgs)
		{
			Keys KeyCode = eventArgs.KeyCode;
			switch (KeyCode)
			{
				case Keys.Left:
					{
						Text1[5].Focus();
						return;
					}

				case Keys.Right:
					{
						Text1[8].Focus();
						return;
					}
				default:
					{
						L_KeyDownText = Text1[7].Text;
						break;
					}
			}
		}

		private void Text17_KeyPress(System.Object eventSender, KeyPressEventArgs eventArgs)
		{
			eventArgs.KeyChar = '0';
			eventArgs.Handled = true;
		}

		private void Text17_KeyUp(System.Object eventSender, KeyEventArgs eventArgs)
		{
			Text1[7].Text = L_KeyDownText;
		}

		private void Text17_TextChanged(System.Object sender, EventArgs e)
		{
		}

		private void Text18_GotFocus(System.Object sender, System.EventArgs e)
		{
			L_Part = 1;
			SetEnabled(L_Part);
		}

		private void Text18_KeyDown(System.Object eventSender, KeyEventArgs eventArgs)
		{
			Keys KeyCode = eventArgs.KeyCode;

			L_KeyDownText = Text1[8].Text;
			if (Text1[8].SelectionStart == 0)
			{
				if (KeyCode == Keys.Left)
				{
					Text1[7].Focus();
				}
			}
		}

		private void Text18_KeyPress(System.Object eventSender, KeyPressEventArgs eventArgs)
		{
			int KeyAscii = (int)(Strings.Asc(eventArgs.KeyChar));
			M84_Libra2.NumberWithDot(ref KeyAscii, L_KeyDownText);
			eventArgs.KeyChar = Strings.Chr(KeyAscii);
		}

		private void Text21_TextChanged(System.Object sender, EventArgs e)
		{
		}

		private void Text21_KeyPress(System.Object eventSender, KeyPressEventArgs eventArgs)
		{
			int KeyAscii = (int)(Strings.Asc(eventArgs.KeyChar));
			M84_Libra2.NameWithoutDiacritics(ref KeyAscii);
			eventArgs.KeyChar = Strings.Chr(KeyAscii);
		}


		private void Text25_TextChanged(System.Object sender, EventArgs e)
		{
		}

		private void Text25_KeyDown(System.Object eventSender, KeyEventArgs eventArgs)
		{
			Keys KeyCode = eventArgs.KeyCode;
			switch (KeyCode)
			{
				case Keys.Left:
					{
						Combo14.Focus();
						return;
					}

				case Keys.Right:
					{
						Text1[7].Focus();
						return;
					}
				default:
					{
						L_KeyDownText = Text25.Text;
						break;
					}
			}
		}

		private void Text25_KeyUp(System.Object eventSender, KeyEventArgs eventArgs)
		{
			Text25.Text = L_KeyDownText;
		}

		private void Text30_TextChanged(System.Object sender, EventArgs e)
		{
			SetButtons();
		}

		private void Text30_GotFocus(System.Object sender, System.EventArgs e)
		{
			L_Part = 3;
			SetEnabled(L_Part);
		}

		private void Text30_KeyDown(System.Object eventSender, KeyEventArgs eventArgs)
		{
			Keys KeyCode = eventArgs.KeyCode;

			L_KeyDownText = Text3[0].Text;
			if (Text3[0].SelectionStart == 0)
			{
				switch (KeyCode)
				{
					case Keys.Left:
					case Keys.Up:
						{
							Text6[Text6.GetUpperBound(0)].Focus();
							break;
						}
				}
			}
			if (Text3[0].SelectionStart == Strings.Len(Text3[0].Text))
			{
				switch (KeyCode)
				{
					case Keys.Return:
					case Keys.Right:
					case Keys.Down:
						{
							Text3[1].Focus();
							break;
						}
				}
			}
		}

		private void Text30_KeyPress(System.Object eventSender, KeyPressEventArgs eventArgs)
		{
			int KeyAscii = (int)(Strings.Asc(eventArgs.KeyChar));
			M84_Libra2.NumberWithDot(ref KeyAscii, L_KeyDownText);
			eventArgs.KeyChar = Strings.Chr(KeyAscii);
		}

		private void Text31_TextChanged(System.Object sender, EventArgs e)
		{
			SetButtons();
		}

		private void Text31_GotFocus(System.Object sender, System.EventArgs e)
		{
			L_Part = 3;
			SetEnabled(L_Part);
		}

		private void Text31_KeyDown(System.Object eventSender, KeyEventArgs eventArgs)
		{
			Keys KeyCode = eventArgs.KeyCode;

			L_KeyDownText = Text3[1].Text;
			if (Text3[1].SelectionStart == 0)
			{
				switch (KeyCode)
				{
					case Keys.Left:
					case Keys.Up:
						{
							Text3[0].Focus();
							break;
						}
				}
			}
			if (Text3[1].SelectionStart == Strings.Len(Text3[1].Text))
			{
				switch (KeyCode)
				{
					case Keys.Return:
					case Keys.Right:
					case Keys.Down:
						{
							Text3[2].Focus();
							break;
						}
				}
			}
		}

		private void Text31_KeyPress(System.Object eventSender, KeyPressEventArgs eventArgs)
		{
			int KeyAscii = (int)(Strings.Asc(eventArgs.KeyChar));
			M84_Libra2.NumberWithDot(ref KeyAscii, L_KeyDownText);
			eventArgs.KeyChar = Strings.Chr(KeyAscii);
		}

		private void Text32_TextChanged(System.Object sender, EventArgs e)
		{
			SetButtons();
		}

		private void Text32_GotFocus(System.Object sender, System.EventArgs e)
		{
			L_Part = 3;
			SetEnabled(L_Part);
		}

		private void Text32_KeyDown(System.Object eventSender, KeyEventArgs eventArgs)
		{
			Keys KeyCode = eventArgs.KeyCode;

			L_KeyDownText = Text3[2].Text;
			if (Text3[2].SelectionStart == 0)
			{
				switch (KeyCode)
				{
					case Keys.Left:
					case Keys.Up:
						{
							Text3[1].Focus();
							break;
						}
				}
			}
			if (Text3[2].SelectionStart == Strings.Len(Text3[2].Text))
			{
				switch (KeyCode)
				{
					case Keys.Return:
					case Keys.Right:
					case Keys.Down:
						{
							Text3[3].Focus();
							break;
						}
				}
			}
		}

		private void Text32_KeyPress(System.Object eventSender, KeyPressEventArgs eventArgs)
		{
			int KeyAscii = (int)(Strings.Asc(eventArgs.KeyChar));
			M84_Libra2.NumberWithDot(ref KeyAscii, L_KeyDownText);
			eventArgs.KeyChar = Strings.Chr(KeyAscii);
		}

		private void Text33_TextChanged(System.Object sender, EventArgs e)
		{
			SetButtons();
		}

		private void Text33_GotFocus(System.Object sender, System.EventArgs e)
		{
			L_Part = 3;
			SetEnabled(L_Part);
		}

		private void Text33_KeyDown(System.Object eventSender, KeyEventArgs eventArgs)
		{
			Keys KeyCode = eventArgs.KeyCode;

			L_KeyDownText = Text3[3].Text;
			if (Text3[3].SelectionStart == 0)
			{
				switch (KeyCode)
				{
					case Keys.Left:
					case Keys.Up:
						{
							Text3[2].Focus();
							break;
						}
				}
			}
			if (Text3[3].SelectionStart == Strings.Len(Text3[3].Text))
			{
				switch (KeyCode)
				{
					case Keys.Return:
					case Keys.Right:
					case Keys.Down:
						{
							Text3[4].Focus();
							break;
						}
				}
			}
		}

		private void Text33_KeyPress(System.Object eventSender, KeyPressEventArgs eventArgs)
		{
			int KeyAscii = (int)(Strings.Asc(eventArgs.KeyChar));
			M84_Libra2.NumberWithDot(ref KeyAscii, L_KeyDownText);
			eventArgs.KeyChar = Strings.Chr(KeyAscii);
		}

		private void Text34_TextChanged(System.Object sender, EventArgs e)
		{
			SetButtons();
		}

		private void Text34_GotFocus(System.Object sender, System.EventArgs e)
		{
			L_Part = 3;
			SetEnabled(L_Part);
		}

		private void Text34_KeyDown(System.Object eventSender, KeyEventArgs eventArgs)
		{
			Keys KeyCode = eventArgs.KeyCode;
			L_KeyDownText = Text3[4].Text;
			if (Text3[4].SelectionStart == 0)
			{
				switch (KeyCode)
				{
					case Keys.Left:
					case Keys.Up:
						{
							Text3[3].Focus();
							break;
						}
				}
			}
			if (Text3[4].SelectionStart == Strings.Len(Text3[4].Text))
			{
				switch (KeyCode)
				{
					case Keys.Return:
					case Keys.Right:
					case Keys.Down:
						{
							Text4[0].Focus();
							break;
						}
				}
			}
		}

		private void Text34_KeyPress(System.Object eventSender, KeyPressEventArgs eventArgs)
		{
			int KeyAscii = (int)(Strings.Asc(eventArgs.KeyChar));
			M84_Libra2.NumberWithDot(ref KeyAscii, L_KeyDownText);
			eventArgs.KeyChar = Strings.Chr(KeyAscii);
		}

		private void Text40_TextChanged(System.Object sender, EventArgs e)
		{
			SetButtons();
		}

		private void Text40_GotFocus(System.Object sender, System.EventArgs e)
		{
			L_Part = 4;
			SetEnabled(L_Part);
		}

		private void Text40_KeyDown(System.Object eventSender, KeyEventArgs eventArgs)
		{
			Keys KeyCode = eventArgs.KeyCode;

			L_KeyDownText = Text4[0].Text;
			if (Text4[0].SelectionStart == 0)
			{
				switch (KeyCode)
				{
					case Keys.Left:
					case Keys.Up:
						{
							Text3[Text3.GetUpperBound(0)].Focus();
							break;
						}
				}
			}
			if (Text4[0].SelectionStart == Strings.Len(Text4[0].Text))
			{
				switch (KeyCode)
				{
					case Keys.Return:
					case Keys.Right:
					case Keys.Down:
						{
							Text4[1].Focus();
							break;
						}
				}
			}
		}

		private void Text40_KeyPress(System.Object eventSender, KeyPressEventArgs eventArgs)
		{
			int KeyAscii = (int)(Strings.Asc(eventArgs.KeyChar));
			M84_Libra2.NumberWithDot(ref KeyAscii, L_KeyDownText);
			eventArgs.KeyChar = Strings.Chr(KeyAscii);
		}

		private void Text41_TextChanged(System.Object sender, EventArgs e)
		{
			SetButtons();
		}

		private void Text41_GotFocus(System.Object sender, System.EventArgs e)
		{
			L_Part = 4;
			SetEnabled(L_Part);
		}

		private void Text41_KeyDown(System.Object eventSender, KeyEventArgs eventArgs)
		{
			Keys KeyCode = eventArgs.KeyCode;

			L_KeyDownText = Text4[1].Text;
			if (Text4[1].SelectionStart == 0)
			{
				switch (KeyCode)
				{
					case Keys.Left:
					case Keys.Up:
						{
							Text4[0].Focus();
							break;
						}
				}
			}
			if (Text4[1].SelectionStart == Strings.Len(Text4[1].Text))
			{
				switch (KeyCode)
				{
					case Keys.Return:
					case Keys.Right:
					case Keys.Down:
						{
							Text4[2].Focus();
							break;
						}
				}
			}
		}

		private void Text41_KeyPress(System.Object eventSender, KeyPressEventArgs eventArgs)
		{
			int KeyAscii = (int)(Strings.Asc(eventArgs.KeyChar));
			M84_Libra2.NumberWithDot(ref KeyAscii, L_KeyDownText);
			eventArgs.KeyChar = Strings.Chr(KeyAscii);
		}

		private void Text42_TextChanged(System.Object sender, EventArgs e)
		{
			SetButtons();
		}

		private void Text42_GotFocus(System.Object sender, System.EventArgs e)
		{
			L_Part = 4;
			SetEnabled(L_Part);
		}

		private void Text42_KeyDown(System.Object eventSender, KeyEventArgs eventArgs)
		{
			Keys KeyCode = eventArgs.KeyCode;

			L_KeyDownText = Text4[2].Text;
			if (Text4[2].SelectionStart == 0)
			{
				switch (KeyCode)
				{
					case Keys.Left:
					case Keys.Up:
						{
							Text4[1].Focus();
							break;
						}
				}
			}
			if (Text4[2].SelectionStart == Strings.Len(Text4[2].Text))
			{
				switch (KeyCode)
				{
					case Keys.Return:
					case Keys.Right:
					case Keys.Down:
						{
							Text4[3].Focus();
							break;
						}
				}
			}
		}

		private void Text42_KeyPress(System.Object eventSender, KeyPressEventArgs eventArgs)
		{
			int KeyAscii = (int)(Strings.Asc(eventArgs.KeyChar));
			M84_Libra2.NumberWithDot(ref KeyAscii, L_KeyDownText);
			eventArgs.KeyChar = Strings.Chr(KeyAscii);
		}

		private void Text43_TextChanged(System.Object sender, EventArgs e)
		{
			SetButtons();
		}

		private void Text43_GotFocus(System.Object sender, System.EventArgs e)
		{
			L_Part = 4;
			SetEnabled(L_Part);
		}

		private void Text43_KeyDown(System.Object eventSender, KeyEventArgs eventArgs)
		{
			Keys KeyCode = eventArgs.KeyCode;

			L_KeyDownText = Text4[3].Text;
			if (Text4[3].SelectionStart == 0)
			{
				switch (KeyCode)
				{
					case Keys.Left:
					case Keys.Up:
						{
							Text4[2].Focus();
							break;
						}
				}
			}
			if (Text4[3].SelectionStart == Strings.Len(Text4[3].Text))
			{
				switch (KeyCode)
				{
					case Keys.Return:
					case Keys.Right:
					case Keys.Down:
						{
							Text51.Focus();
							break;
						}
				}
			}
		}

		private void Text43_KeyPress(System.Object eventSender, KeyPressEventArgs eventArgs)
		{
			int KeyAscii = (int)(Strings.Asc(eventArgs.KeyChar));
			M84_Libra2.NumberWithDot(ref KeyAscii, L_KeyDownText);
			eventArgs.KeyChar = Strings.Chr(KeyAscii);
		}

		private void Text51_TextChanged(System.Object sender, EventArgs e)
		{
			SetButtons();
		}

		private void Text51_GotFocus(System.Object sender, System.EventArgs e)
		{
			L_Part = 5;
			SetEnabled(L_Part);
			Text51.Focus();
			cmdSave.Enabled = (Text51.Text.Trim() != "");
		}

		private void Text51_KeyDown(System.Object eventSender, KeyEventArgs eventArgs)
		{
			Keys KeyCode = eventArgs.KeyCode;

			L_KeyDownText = Text51.Text;
			if (Text51.SelectionStart == 0)
			{
				switch (KeyCode)
				{
					case Keys.Left:
					case Keys.Up:
						{
							Text4[Text4.GetUpperBound(0)].Focus();
							break;
						}
				}
			}
			if (Text51.SelectionStart == Strings.Len(Text51.Text))
			{
				switch (KeyCode)
				{
					case Keys.Return:
					case Keys.Right:
					case Keys.Down:
						{
							if (TextA51.Visible && TextA51.Enabled)
							{
								TextA51.Focus();
							}
							else
							{
								Text6[0].Focus();
							}
							break;
						}
				}
			}
		}

		private void Text51_KeyPress(System.Object eventSender, KeyPressEventArgs eventArgs)
		{
			int KeyAscii = (int)(Strings.Asc(eventArgs.KeyChar));
			M84_Libra2.NumberWithDot(ref KeyAscii, L_KeyDownText);
			eventArgs.KeyChar = Strings.Chr(KeyAscii);
		}

		private void TextA51_TextChanged(System.Object sender, EventArgs e)
		{
			SetButtons();
		}

		private void TextA51_GotFocus(System.Object sender, System.EventArgs e)
		{
			L_Part = 5;
			SetEnabled(L_Part);
		}

		private void TextA51_KeyDown(System.Object eventSender, KeyEventArgs eventArgs)
		{
			Keys KeyCode = eventArgs.KeyCode;
			L_KeyDownText = TextA51.Text;
			if (TextA51.SelectionStart == 0)
			{
				switch (KeyCode)
				{
					case Keys.Left:
					case Keys.Up:
						{
							Text4[0].Focus();
							break;
						}
				}
			}
			if (TextA51.SelectionStart == Strings.Len(TextA51.Text))
			{
				switch (KeyCode)
				{
					case Keys.Return:
					case Keys.Right:
					case Keys.Down:
						{
							Text6[0].Focus();
							break;
						}
				}
			}
		}

		private void TextA51_KeyPress(System.Object eventSender, KeyPressEventArgs eventArgs)
		{
			int KeyAscii = (int)(Strings.Asc(eventArgs.KeyChar));
			M84_Libra2.NumberWithDot(ref KeyAscii, L_KeyDownText);
			eventArgs.KeyChar = Strings.Chr(KeyAscii);
		}

		private void TextB51_TextChanged(System.Object sender, EventArgs e)
		{
			SetButtons();
		}

		private void TextB51_GotFocus(System.Object sender, System.EventArgs e)
		{
			L_Part = 5;
			SetEnabled(L_Part);
		}

		private void TextB51_KeyDown(System.Object eventSender, KeyEventArgs eventArgs)
		{
			Keys KeyCode = eventArgs.KeyCode;

			L_KeyDownText = TextB51.Text;
			if (TextB51.SelectionStart == 0)
			{
				switch (KeyCode)
				{
					case Keys.Left:
					case Keys.Up:
						{
							Text4[0].Focus();
							break;
						}
				}
			}
			if (TextB51.SelectionStart == Strings.Len(TextB51.Text))
			{
				switch (KeyCode)
				{
					case Keys.Return:
					case Keys.Right:
					case Keys.Down:
						{
							Text6[0].Focus();
							break;
						}
				}
			}
		}

		private void TextB51_KeyPress(System.Object eventSender, KeyPressEventArgs eventArgs)
		{
			int KeyAscii = (int)(Strings.Asc(eventArgs.KeyChar));
			M84_Libra2.NumberWithDot(ref KeyAscii, L_KeyDownText);
			eventArgs.KeyChar = Strings.Chr(KeyAscii);
		}

		private void Text60_TextChanged(System.Object sender, EventArgs e)
		{
			SetButtons();
		}

		private void Text60_GotFocus(System.Object sender, System.EventArgs e)
		{
			L_Part = 6;
			SetEnabled(L_Part);
		}

		private void Text60_KeyDown(System.Object eventSender, KeyEventArgs eventArgs)
		{
			Keys KeyCode = eventArgs.KeyCode;

			L_KeyDownText = Text6[0].Text;
			if (Text6[0].SelectionStart == 0)
			{
				switch (KeyCode)
				{
					case Keys.Left:
					case Keys.Up:
						{
							if (TextB51.Visible && TextB51.Enabled)
							{
								TextB51.Focus();
							}
							else if (TextA51.Visible && TextA51.Enabled)
							{
								TextA51.Focus();
							}
							else
							{
								Text51.Focus();
							}
							break;
						}
				}
			}
			if (Text6[0].SelectionStart == Strings.Len(Text6[0].Text))
			{
				switch (KeyCode)
				{
					case Keys.Return:
					case Keys.Right:
					case Keys.Down:
						{
							Text6[1].Focus();
							break;
						}
				}
			}
		}

		private void Text60_KeyPress(System.Object eventSender, KeyPressEventArgs eventArgs)
		{
			int KeyAscii = (int)(Strings.Asc(eventArgs.KeyChar));
			M84_Libra2.NumberWithDot(ref KeyAscii, L_KeyDownText);
			eventArgs.KeyChar = Strings.Chr(KeyAscii);
		}

		private void Text61_GotFocus(System.Object sender, System.EventArgs e)
		{
			L_Part = 6;
			SetEnabled(L_Part);
		}

		private void Text61_KeyDown(System.Object eventSender, KeyEventArgs eventArgs)
		{
			Keys KeyCode = eventArgs.KeyCode;
			L_KeyDownText = Text6[1].Text;
			if (Text6[1].SelectionStart == 0)
			{
				switch (KeyCode)
				{
					case Keys.Left:
					case Keys.Up:
						{
							Text6[0].Focus();
							break;
						}
				}
			}
			if (Text6[1].SelectionStart == Strings.Len(Text6[1].Text))
			{
				switch (KeyCode)
				{
					case Keys.Return:
					case Keys.Right:
					case Keys.Down:
						{
							Text6[2].Focus();
							break;
						}
				}
			}
		}

		private void Text61_KeyPress(System.Object eventSender, KeyPressEventArgs eventArgs)
		{
			int KeyAscii = (int)(Strings.Asc(eventArgs.KeyChar));
			M84_Libra2.NumberWithDot(ref KeyAscii, L_KeyDownText);
			eventArgs.KeyChar = Strings.Chr(KeyAscii);
		}

		private void Text62_TextChanged(System.Object sender, EventArgs e)
		{
			SetButtons();
		}

		private void Text62_GotFocus(System.Object sender, System.EventArgs e)
		{
			L_Part = 6;
			SetEnabled(L_Part);
		}

		private void Text62_KeyDown(System.Object eventSender, KeyEventArgs eventArgs)
		{
			Keys KeyCode = eventArgs.KeyCode;
			L_KeyDownText = Text6[2].Text;
			if (Text6[2].SelectionStart == 0)
			{
				switch (KeyCode)
				{
					case Keys.Left:
					case Keys.Up:
						{
							Text6[1].Focus();
							break;
						}
				}
			}
			if (Text6[2].SelectionStart == Strings.Len(Text6[2].Text))
			{
				switch (KeyCode)
				{
					case Keys.Return:
					case Keys.Right:
					case Keys.Down:
						{
							Text6[3].Focus();
							break;
						}
				}
			}
		}

		private void Text62_KeyPress(System.Object eventSender, KeyPressEventArgs eventArgs)
		{
			int KeyAscii = (int)(Strings.Asc(eventArgs.KeyChar));
			M84_Libra2.NumberWithDot(ref KeyAscii, L_KeyDownText);
			eventArgs.KeyChar = Strings.Chr(KeyAscii);
		}

		private void Text63_TextChanged(System.Object sender, EventArgs e)
		{
			SetButtons();
		}

		private void Text63_GotFocus(System.Object sender, System.EventArgs e)
		{
			L_Part = 6;
			SetEnabled(L_Part);
		}

		private void Text63_KeyDown(System.Object eventSender, KeyEventArgs eventArgs)
		{
			Keys KeyCode = eventArgs.KeyCode;
			L_KeyDownText = Text6[3].Text;
			if (Text6[3].SelectionStart == 0)
			{
				switch (KeyCode)
				{
					case Keys.Left:
					case Keys.Up:
						{
							Text6[2].Focus();
							break;
						}
				}
			}
			if (Text6[3].SelectionStart == Strings.Len(Text6[3].Text))
			{
				switch (KeyCode)
				{
					case Keys.Return:
					case Keys.Right:
					case Keys.Down:
						{
							Text3[0].Focus();
							break;
						}
				}
			}
		}

		private void Text63_KeyPress(System.Object eventSender, KeyPressEventArgs eventArgs)
		{
			int KeyAscii = (int)(Strings.Asc(eventArgs.KeyChar));
			M84_Libra2.NumberWithDot(ref KeyAscii, L_KeyDownText);
			eventArgs.KeyChar = Strings.Chr(KeyAscii);
		}

		private void VScrollBar1_Scroll(System.Object sender, System.Windows.Forms.ScrollEventArgs e)
		{
			if (M02_Declar.IgnoreClick)
				return;
			if (L_RowIdx == e.NewValue)
				return;
			switch (e.Type)
			{
				case ScrollEventType.EndScroll:
					{
						DataGridView Grid = this.Grid;
						L_RowIdx = e.NewValue;
						if (L_RowIdx > Grid.Rows.Count - 1)
						{
							L_RowIdx = Grid.Rows.Count - 1;
						}
						Grid.Rows[L_RowIdx].Cells[L_ColIdx].Selected = true;
						Grid.Rows[L_RowIdx].Visible = true;
						Grid.CurrentCell = Grid.Rows[L_RowIdx].Cells[L_ColIdx];
						TabControl1.Enabled = false;
						M02_Declar.IgnoreClick = true;
						RefillGrid2();
						M02_Declar.IgnoreClick = false;
						TabControl1.Enabled = true;
						SetEnabled(L_Part);
						break;
					}
			}
		}
	}
}
