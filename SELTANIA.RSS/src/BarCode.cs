using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Text;
using System.Windows.Forms;

namespace SELTANIA.RSS
{
	/// <summary>
	/// A control that draws a UPC-A, UPC-E, EAN-8, EAN-13 or EAN-128 (GS1-128) symbol at
	/// (LeftMargin, TopMargin), one pixel to a module, with the human-readable text under it and,
	/// when SecondaryCode is set, a 2D component above it. The RSS symbols derive from it.
	/// </summary>
	public class BarCode : Control
	{
		public const int UPCE = 0;
		public const int EAN8 = 1;
		public const int EAN13 = 2;
		public const int UPCA = 3;
		public const int EAN128 = 4;

		/// <summary>The symbol to draw: one of the constants above.</summary>
		public int Symbology = EAN13;
		/// <summary>The data of the linear symbol; for EAN-128 the AI element string, '#' for FNC1.</summary>
		public string Code = "";
		/// <summary>The data of the 2D component; empty for none.</summary>
		public string SecondaryCode = "";
		/// <summary>The text under the symbol; when empty, the digits the symbol encodes.</summary>
		public string HumanReadableCode = "";
		public int LeftMargin = 0;
		public int TopMargin = 0;

		/// <summary>
		/// Set by paint before encoding: 0 for no 2D component, 1 for CC-A or CC-B, 2 for CC-C.
		/// </summary>
		protected int linkage;

		// UPC/EAN digit patterns of set A (odd parity); sets B and C are derived from them
		private static readonly string[] setA = { "0001101", "0011001", "0010011", "0111101", "0100011",
			"0110001", "0101111", "0111011", "0110111", "0001011" };

		// The sets of the left-hand digits of EAN-13, chosen by the first digit
		private static readonly string[] ean13Parity = { "AAAAAA", "AABABB", "AABBAB", "AABBBA", "ABAABB",
			"ABBAAB", "ABBBAB", "ABABAB", "ABABBA", "ABBABA" };

		// The sets of the six UPC-E digits for number system 0, chosen by the check digit
		private static readonly string[] upceParity = { "BBBAAA", "BBABAA", "BBAABA", "BBAAAB", "BABBAA",
			"BAABBA", "BAAABB", "BABABA", "BABAAB", "BAABAB" };

		// Code 128: the bar and space widths of values 0 to 105, six each, then the stop character's seven
		private const string code128 = "2122222221222222211212231213221312221222131223121322122212132213122312121122321221321222311132221231221232212232112211322212312132122231123121313112223211223212213122123221123222112121232123212321211113231311231313211123131321131323112113132311132313111121331123311321311131231133211331213131212113312311312131132133112131313111233113213311213121133123113321113141112214114311111112241114221211241214211411221412211122141124121221141224111421121422112412112211144131112411121341111112421211421212411142121241121242114112124211124212112121412141214121211111431113411311411141131143114111134113111131411141313111414111312114122112142112322331112";

		// Code 128 values used by the EAN-128 encoder
		private const int CODE_C = 99;
		private const int CODE_B = 100;
		private const int CODE_A = 101;
		private const int FNC1 = 102;
		private const int START_B = 104;
		private const int START_C = 105;
		private const int STOP = 106;

		public BarCode()
		{
			SetStyle(ControlStyles.ResizeRedraw, true);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			paint(e.Graphics);
		}

		/// <summary>
		/// Draws the symbol on a white ground: its rows top to bottom from the left margin, one pixel
		/// to a module, and the human-readable text under them.
		/// </summary>
		public void paint(Graphics g)
		{
			g.FillRectangle(Brushes.White, 0, 0, Width, Height);

			// 2D component: its linkage is set before the linear symbol is encoded; it then puts its
			// rows and the separator above the linear rows
			Composite composite = SecondaryCode.Length > 0 ? new Composite(this) : null;
			linkage = composite?.linkage ?? 0;
			List<string> rows = new List<string>();
			List<int> heights = new List<int>();
			encode(rows, heights);
			composite?.add(rows, heights);

			int y = TopMargin;
			int width = 0;
			for (int r = 0; r < rows.Count; r++)
			{
				string row = rows[r];
				// Each run of dark modules is one rectangle
				for (int start = 0; start < row.Length; start++)
				{
					if (row[start] == '1')
					{
						int end = start;
						while (end < row.Length && row[end] == '1')
						{
							end++;
						}
						g.FillRectangle(Brushes.Black, LeftMargin + start, y, end - start, heights[r]);
						start = end;
					}
				}
				y += heights[r];
				width = Math.Max(width, row.Length);
			}

			// The text is centred under the symbol, or starts at the left margin when it is wider
			string caption = text();
			if (caption.Length > 0)
			{
				SizeF size = g.MeasureString(caption, Font);
				g.DrawString(caption, Font, Brushes.Black, LeftMargin + Math.Max(0f, (width - size.Width) / 2), y + 2);
			}
		}

		/// <summary>
		/// Writes an image of the control's size in the format named ("GIF", "PNG" or "JPEG").
		/// Returns 0 when the file was written, 1 when it could not be.
		/// </summary>
		public int saveToFile(string file, string format)
		{
			try
			{
				using (Bitmap image = new Bitmap(Width, Height))
				{
					using (Graphics g = Graphics.FromImage(image))
					{
						paint(g);
					}
					if (format == "GIF")
					{
						image.Save(file, ImageFormat.Gif);
					}
					if (format == "PNG")
					{
						image.Save(file, ImageFormat.Png);
					}
					if (format == "JPEG")
					{
						image.Save(file, ImageFormat.Jpeg);
					}
				}
				return 0;
			}
			catch (Exception)
			{
				return 1;
			}
		}

		/// <summary>
		/// The human-readable text: HumanReadableCode when set, else the digits the symbol encodes.
		/// </summary>
		protected virtual string text()
		{
			if (HumanReadableCode.Length > 0)
			{
				return HumanReadableCode;
			}
			if (Symbology == EAN128)
			{
				return Code.Replace("#", "");
			}
			if (Symbology == UPCE)
			{
				// Number system, the six UPC-E digits and the check digit of the UPC-A
				string upca = withCheck(Code, 12);
				return upca.Substring(0, 1) + upce(upca) + upca.Substring(11);
			}
			return withCheck(Code, Symbology == EAN8 ? 8 : Symbology == UPCA ? 12 : 13);
		}

		/// <summary>
		/// Appends the rows of the linear symbol, top to bottom, as strings of '1' (dark) and '0'
		/// (light) modules, with the height of each in modules.
		/// </summary>
		protected virtual void encode(List<string> rows, List<int> heights)
		{
			string modules;
			switch (Symbology)
			{
				case EAN128:
					modules = ean128();
					break;
				case EAN8:
					modules = ean8(withCheck(Code, 8));
					break;
				case UPCE:
					modules = upceModules(withCheck(Code, 12));
					break;
				case UPCA:
					// UPC-A is EAN-13 with a leading 0
					modules = ean13("0" + withCheck(Code, 12));
					break;
				default:
					modules = ean13(withCheck(Code, 13));
					break;
			}
			if (modules != null)
			{
				rows.Add(modules);
				heights.Add(Symbology == EAN128 ? 50 : 60);
			}
		}

		/// <summary>
		/// Adds the GS1 modulo 10 check digit (weights 3 and 1 from the right) when code is one
		/// digit short of length; otherwise returns code as it is.
		/// </summary>
		protected static string withCheck(string code, int length)
		{
			if (code.Length != length - 1)
			{
				return code;
			}
			int sum = 0;
			for (int i = 0; i < code.Length; i++)
			{
				sum += (code[code.Length - 1 - i] - '0') * (i % 2 == 0 ? 3 : 1);
			}
			return code + (char)('0' + (10 - sum % 10) % 10);
		}

		/// <summary>
		/// The seven modules of a digit in set A, B (A reversed and inverted) or C (A inverted).
		/// </summary>
		private static string digit(char c, char set)
		{
			string modules = setA[c - '0'];
			if (set == 'A')
			{
				return modules;
			}
			StringBuilder inverted = new StringBuilder();
			for (int i = 0; i < 7; i++)
			{
				inverted.Append(modules[set == 'C' ? i : 6 - i] == '1' ? '0' : '1');
			}
			return inverted.ToString();
		}

		/// <summary>
		/// EAN-13 from 13 digits: the first digit chooses the sets of the next six.
		/// </summary>
		private static string ean13(string code)
		{
			StringBuilder modules = new StringBuilder("101");
			string parity = ean13Parity[code[0] - '0'];
			for (int i = 1; i < 7; i++)
			{
				modules.Append(digit(code[i], parity[i - 1]));
			}
			modules.Append("01010");
			for (int i = 7; i < 13; i++)
			{
				modules.Append(digit(code[i], 'C'));
			}
			return modules.Append("101").ToString();
		}

		/// <summary>
		/// EAN-8 from 8 digits: four in set A, four in set C.
		/// </summary>
		private static string ean8(string code)
		{
			StringBuilder modules = new StringBuilder("101");
			for (int i = 0; i < 4; i++)
			{
				modules.Append(digit(code[i], 'A'));
			}
			modules.Append("01010");
			for (int i = 4; i < 8; i++)
			{
				modules.Append(digit(code[i], 'C'));
			}
			return modules.Append("101").ToString();
		}

		/// <summary>
		/// The six UPC-E digits of a 12-digit UPC-A by the zero-suppression rules, or null when
		/// none applies.
		/// </summary>
		protected static string upce(string upca)
		{
			string manufacturer = upca.Substring(1, 5);
			string product = upca.Substring(6, 5);
			// Manufacturer X1X2000, X1X2100 or X1X2200, product 00X3X4X5: X1X2X3X4X5 and the third digit
			if (manufacturer.EndsWith("00") && manufacturer[2] <= '2' && product.StartsWith("00"))
			{
				return manufacturer.Substring(0, 2) + product.Substring(2) + manufacturer[2];
			}
			// Manufacturer X1X2X300, product 000X4X5: X1X2X3X4X5 and 3
			if (manufacturer.EndsWith("00") && product.StartsWith("000"))
			{
				return manufacturer.Substring(0, 3) + product.Substring(3) + "3";
			}
			// Manufacturer X1X2X3X40, product 0000X5: X1X2X3X4X5 and 4
			if (manufacturer.EndsWith("0") && product.StartsWith("0000"))
			{
				return manufacturer.Substring(0, 4) + product[4] + "4";
			}
			// Product 0000X6 with X6 from 5 to 9: the manufacturer and X6
			if (product.StartsWith("0000") && product[4] >= '5')
			{
				return manufacturer + product[4];
			}
			return null;
		}

		/// <summary>
		/// UPC-E from a 12-digit UPC-A: the check digit chooses the sets of the six digits (swapped
		/// for number system 1). Null when the UPC-A cannot be zero-suppressed.
		/// </summary>
		private static string upceModules(string upca)
		{
			string six = upce(upca);
			if (six == null)
			{
				return null;
			}
			string parity = upceParity[upca[11] - '0'];
			StringBuilder modules = new StringBuilder("101");
			for (int i = 0; i < 6; i++)
			{
				char set = parity[i];
				if (upca[0] == '1')
				{
					set = set == 'A' ? 'B' : 'A';
				}
				modules.Append(digit(six[i], set));
			}
			return modules.Append("010101").ToString();
		}

		/// <summary>
		/// EAN-128: start, FNC1, the data in code sets C (digit pairs) and B, the linkage character
		/// (ISO/IEC 24723 7.4), the modulo 103 check character and stop.
		/// </summary>
		private string ean128()
		{
			List<int> values = new List<int>();
			string code = Code;
			// Start in code set C when the data opens with four digits or is two digits
			bool setC = digits(code, 0) >= 4 || (code.Length == 2 && digits(code, 0) == 2);
			values.Add(setC ? START_C : START_B);
			values.Add(FNC1);
			int i = 0;
			while (i < code.Length)
			{
				if (code[i] == '#')
				{
					values.Add(FNC1);
					i++;
					continue;
				}
				// Leave set C before a lone digit or a letter; enter it for an even run of four or more digits
				int run = digits(code, i);
				if (setC && run < 2)
				{
					values.Add(CODE_B);
					setC = false;
				}
				else if (!setC && run >= 4 && run % 2 == 0)
				{
					values.Add(CODE_C);
					setC = true;
				}
				if (setC)
				{
					values.Add((code[i] - '0') * 10 + code[i + 1] - '0');
					i += 2;
				}
				else
				{
					values.Add(code[i] - ' ');
					i++;
				}
			}
			// The linkage character: code set A (from C) or C (from B) for CC-A/B, B (from C) or A (from B) for CC-C
			if (linkage == 1)
			{
				values.Add(setC ? CODE_A : CODE_C);
			}
			if (linkage == 2)
			{
				values.Add(setC ? CODE_B : CODE_A);
			}
			int sum = values[0];
			for (int k = 1; k < values.Count; k++)
			{
				sum += k * values[k];
			}
			values.Add(sum % 103);
			values.Add(STOP);

			StringBuilder modules = new StringBuilder();
			foreach (int value in values)
			{
				string widths = code128.Substring(value * 6, value == STOP ? 7 : 6);
				for (int k = 0; k < widths.Length; k++)
				{
					modules.Append(k % 2 == 0 ? '1' : '0', widths[k] - '0');
				}
			}
			return modules.ToString();
		}

		/// <summary>
		/// A separator row for an RSS row (ISO/IEC 24724): the row inverted, light for its first
		/// and last four modules, and in the 13-module window of each finder pattern starting at
		/// windows[i] light opposite dark modules and alternating dark and light opposite light
		/// ones, starting dark at each dark module, counted from the right when fromRight.
		/// Also used for the separator between an RSS symbol and its 2D component.
		/// </summary>
		protected internal static string separator(string row, int[] windows, bool fromRight)
		{
			StringBuilder modules = new StringBuilder(new string('0', row.Length));
			for (int i = 4; i < row.Length - 4; i++)
			{
				modules[i] = row[i] == '1' ? '0' : '1';
			}
			bool dark = false;
			foreach (int window in windows)
			{
				for (int k = 0; k < 13; k++)
				{
					int i = fromRight ? window + 12 - k : window + k;
					dark = row[i] == '0' && !dark;
					modules[i] = dark ? '1' : '0';
				}
			}
			return modules.ToString();
		}

		/// <summary>
		/// How many digits follow one another in s from index i.
		/// </summary>
		private static int digits(string s, int i)
		{
			int count = 0;
			while (i + count < s.Length && char.IsDigit(s[i + count]))
			{
				count++;
			}
			return count;
		}
	}
}
