using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;

[assembly: InternalsVisibleTo("RSS.Tests")]

namespace SELTANIA.RSS
{
	/// <summary>
	/// The 2D component of an EAN.UCC composite symbol (ISO/IEC 24723): CC-A, CC-B or CC-C, built from
	/// a barcode's SecondaryCode and drawn above its linear symbol with the separator pattern between.
	/// </summary>
	internal partial class Composite
	{
		// Values of type.
		internal const int NONE = 0;
		internal const int CC_A = 1;
		internal const int CC_B = 2;
		internal const int CC_C = 3;

		private const char FNC1 = '#';

		// The 16 letters with a 4-bit code in AI 90's compact form (for a leading number under 31).
		private const string AI90_LETTERS = "BDHIJKLNPQRSTVWZ";

		private const string PDF417_START = "11111111010101000";
		private const string PDF417_STOP = "111111101000101001";

		/// <summary>CC_A, CC_B or CC_C, or NONE when the data fits none that the linear symbol allows.</summary>
		internal int type;

		/// <summary>The number of data columns.</summary>
		internal int columns;

		/// <summary>CC-C's error correction level.</summary>
		private int level;

		/// <summary>The linear symbol the component sits on.</summary>
		private BarCode linear;

		/// <summary>The bit field before the pending last digit and the pad.</summary>
		private StringBuilder field = new StringBuilder();

		/// <summary>Whether the general-purpose field starts, and then ends, in numeric mode.</summary>
		private bool numeric = true;

		/// <summary>Whether the pad must start with the FNC1 that ends AI 90's alphabetic data.</summary>
		private bool alphaPad = false;

		/// <summary>A lone last digit in numeric mode, encoded once the free bits are known; -1 for none.</summary>
		private int lastDigit = -1;

		/// <summary>
		/// Encodes data, the AI element string with '#' for FNC1, in the smallest CC-A with columns
		/// columns that holds it, else the smallest such CC-B, else (when ccc) in a CC-C.
		/// </summary>
		internal Composite(string data, int columns, bool ccc)
		{
			this.columns = columns;
			encodeField(data);
			type = CC_A;
			if (finish(0) == null)
			{
				type = CC_B;
				if (finish(0) == null)
				{
					type = ccc ? CC_C : NONE;
				}
			}
		}

		/// <summary>
		/// The component for bc's SecondaryCode, as wide as the standard sets for bc's linear symbol.
		/// Only EAN-128 takes a CC-C.
		/// </summary>
		internal Composite(BarCode bc)
			: this(bc.SecondaryCode, columnsOver(bc), !(bc is RSS14) && !(bc is RSSLimited) && bc.Symbology == BarCode.EAN128)
		{
			linear = bc;
		}

		/// <summary>The linkage the linear symbol carries: 2 for CC-C, 1 for CC-A or CC-B, 0 for none.</summary>
		internal int linkage => type == CC_C ? 2 : (type != NONE ? 1 : 0);

		/// <summary>
		/// The standard's number of CC-A and CC-B columns over each linear symbol: 2 over RSS-14 stacked
		/// and UPC-E, 3 over RSS Limited and EAN-8, 4 over the rest.
		/// </summary>
		private static int columnsOver(BarCode bc)
		{
			if (bc is RSS14)
			{
				int format = ((RSS14)bc).RSSFormat;
				return (format == RSS14.FORMAT_STACKED || format == RSS14.FORMAT_STACKED_OMNIDIRECTIONAL) ? 2 : 4;
			}
			if (bc is RSSLimited || bc.Symbology == BarCode.EAN8)
			{
				return 3;
			}
			return bc.Symbology == BarCode.UPCE ? 2 : 4;
		}

		/// <summary>
		/// Puts the component's rows and the separator pattern above the linear symbol's rows, at the
		/// standard's offset for each linear symbol, and pads the rows on the left with light modules so
		/// that they all start at one left edge.
		/// </summary>
		internal void add(List<string> rows, List<int> heights)
		{
			if (type == NONE || rows.Count == 0)
			{
				return;
			}
			string top = rows[0];
			List<string> component = this.rows(top.Length);

			// Offsets in modules from the linear symbol's left edge; a negative one sticks out to its left.
			int componentOffset;
			int separatorOffset = 0;
			int separatorHeight = 1;
			List<string> separator = new List<string>();
			if (linear is RSSExpanded)
			{
				// The RSS separator of the top row, with a window under each finder pattern.
				componentOffset = 2;
				List<int> finders = new List<int>();
				for (int start = 19; start + 15 < top.Length; start += 49)
				{
					finders.Add(start);
				}
				separator.Add(BarCode.separator(top, finders.ToArray(), false));
			}
			else if (linear is RSS14)
			{
				// The RSS separator of the top row, with a window under each of its finder patterns.
				bool stacked = columns == 2;
				componentOffset = stacked ? 1 : -4;
				separator.Add(BarCode.separator(top, stacked ? new int[] { 18 } : new int[] { 18, 63 }, false));
			}
			else if (linear is RSSLimited)
			{
				// The RSS separator of the row; RSS Limited's has no windows.
				componentOffset = type == CC_A ? 1 : -9;
				separator.Add(BarCode.separator(top, new int[0], false));
			}
			else if (linear.Symbology == BarCode.EAN128)
			{
				// CC-A and CC-B end at the last space of the Code 128 character at position
				// (characters - 9) / 2, counted from the stop character (0) leftwards.
				int characters = (top.Length - 2) / 11;
				int position = (characters - 9) / 2;
				componentOffset = type == CC_C
					? -7
					: top.Length - position * 11 - 1 - component[0].Length - (position != 0 ? 2 : 0);

				// The separator is the linear row reversed.
				StringBuilder reversed = new StringBuilder();
				foreach (char module in top)
				{
					reversed.Append(module == '1' ? '0' : '1');
				}
				separator.Add(reversed.ToString());
			}
			else
			{
				// UPC/EAN: three separator rows, 2 high, dark over the linear symbol's first and last
				// modules, then just outside them, then over them again.
				if (linear.Symbology == BarCode.EAN8)
				{
					componentOffset = type == CC_A ? -4 : -14;
				}
				else
				{
					componentOffset = -3;
				}
				string guards = "01" + new string('0', top.Length - 2) + "1";
				separator.Add(guards);
				separator.Add("1" + new string('0', top.Length) + "1");
				separator.Add(guards);
				separatorOffset = -1;
				separatorHeight = 2;
			}

			int left = Math.Min(Math.Min(componentOffset, 0), separatorOffset);
			for (int i = 0; i < rows.Count; i++)
			{
				rows[i] = new string('0', -left) + rows[i];
			}
			for (int i = separator.Count - 1; i >= 0; i--)
			{
				rows.Insert(0, new string('0', separatorOffset - left) + separator[i]);
				heights.Insert(0, separatorHeight);
			}
			for (int i = component.Count - 1; i >= 0; i--)
			{
				rows.Insert(0, new string('0', componentOffset - left) + component[i]);
				heights.Insert(0, type == CC_C ? 3 : 2);
			}
		}

		/// <summary>
		/// Starts the bit field with the encodation method (ISO/IEC 24723): "10" for a date (AI 11 or
		/// 17) and lot (AI 10), "11" for AI 90 data starting with digits and a letter, "0" for the rest,
		/// then encodes what is left in the general-purpose field.
		/// </summary>
		private void encodeField(string data)
		{
			int start = 0;
			bool fnc1First = false;
			int skipAt = -1;
			int skipLength = 0;
			if (data.Length >= 2 && data[0] == '1' && (data[1] == '0' || data[1] == '1' || data[1] == '7'))
			{
				field.Append("10");
				if (data[1] == '0')
				{
					// No date.
					field.Append("11");
					start = 2;
				}
				else
				{
					// The date YYMMDD in 16 bits, then 0 for a production date (11), 1 for an expiry date (17).
					int date = number(data, 2, 2) * 384 + (number(data, 4, 2) - 1) * 32 + number(data, 6, 2);
					append(date, 16);
					field.Append(data[1] == '1' ? "0" : "1");
					start = 8;
					if (data.Length >= 10 && data[8] == '1' && data[9] == '0')
					{
						// A lot follows: its AI is implied.
						start = 10;
					}
					else if (data.Length > 8)
					{
						// Anything else follows an FNC1.
						fnc1First = true;
					}
					else
					{
						// The FNC1 is due even when nothing follows; numeric mode has no lone FNC1, so
						// latch to alphanumeric ("0000") and encode its FNC1 ("01111").
						field.Append("000001111");
					}
				}
			}
			else if (!data.StartsWith("90") || !ai90(data, ref start, ref skipAt, ref skipLength))
			{
				field.Append("0");
			}

			string rest = skipLength > 0 ? data.Remove(skipAt, skipLength) : data;
			rest = (fnc1First ? FNC1.ToString() : "") + rest.Substring(start);
			if (rest.Length > 0)
			{
				alphaPad = false;
			}
			encodeGeneral(rest);
		}

		/// <summary>
		/// Encodes AI 90 data that starts with up to three digits (no leading zero) and a letter in the
		/// "11" encodation method, flags an AI 21 or 8004 that follows (whose AI is then left out, from
		/// skipAt for skipLength characters), and sets start to the first character left for the
		/// general-purpose field. Returns false, having encoded nothing, for other AI 90 data.
		/// </summary>
		private bool ai90(string data, ref int start, ref int skipAt, ref int skipLength)
		{
			int end = data.IndexOf(FNC1);
			if (end < 0)
			{
				end = data.Length;
			}
			string value = data.Substring(2, end - 2);
			int letters = 0;
			int digits = 0;
			int others = 0;
			foreach (char c in value)
			{
				if (c >= 'A' && c <= 'Z')
				{
					letters++;
				}
				else if (c >= '0' && c <= '9')
				{
					digits++;
				}
				else
				{
					others++;
				}
			}
			int letter = -1;
			for (int i = 0; i < 4 && i < value.Length && letter < 0; i++)
			{
				if (value[i] >= 'A' && value[i] <= 'Z')
				{
					letter = i;
				}
				else if (value[i] < '0' || value[i] > '9')
				{
					return false;
				}
			}
			if (letter < 0 || (letter > 0 && value[0] == '0'))
			{
				return false;
			}
			field.Append("11");

			// How the rest of AI 90's data is encoded: "11" alphabetic when it holds more letters than
			// digits and nothing else, "10" numeric-first when it holds only digits, else "0" alphanumeric.
			digits -= letter;
			letters--;
			bool alphabetic = false;
			if (others == 0 && letters > digits)
			{
				field.Append("11");
				alphabetic = true;
			}
			else if (others == 0 && letters == 0)
			{
				field.Append("10");
			}
			else
			{
				field.Append("0");
				numeric = false;
			}

			// The AI that follows: "10" for AI 21, "11" for AI 8004, "0" for any other or none.
			if (end < data.Length && string.Compare(data, end + 1, "21", 0, 2) == 0)
			{
				field.Append("10");
				skipAt = end + 1;
				skipLength = 2;
			}
			else if (end < data.Length && string.Compare(data, end + 1, "8004", 0, 4) == 0)
			{
				field.Append("11");
				skipAt = end + 1;
				skipLength = 4;
			}
			else
			{
				field.Append("0");
			}

			// The leading number and the letter: compact (5 + 4 bits) for numbers under 31 and the
			// 16 commonest letters, else 31 in 5 bits, the number in 10 and the letter in 5.
			int leading = letter != 0 ? number(data, 2, letter) : 0;
			int compact = leading < 31 ? AI90_LETTERS.IndexOf(value[letter]) : -1;
			if (compact >= 0)
			{
				append(leading, 5);
				append(compact, 4);
			}
			else
			{
				append(31, 5);
				append(leading, 10);
				append(value[letter] - 'A', 5);
			}
			start = letter + 3;

			// The alphabetic form: letters in 5 bits (0-25), digits in 6 (52-61), and FNC1 as 31 in 5
			// bits, up to and with the FNC1 that ends AI 90's data.
			if (alphabetic)
			{
				while (start < data.Length && data[start - 1] != FNC1)
				{
					char c = data[start];
					if (c >= 'A' && c <= 'Z')
					{
						append(c - 'A', 5);
					}
					else if (c >= '0' && c <= '9')
					{
						append(c - '0' + 52, 6);
					}
					else
					{
						append(31, 5);
					}
					start++;
				}
				alphaPad = true;
			}
			return true;
		}

		/// <summary>
		/// The general-purpose field: the same numeric, alphanumeric and ISO 646 modes as RSS
		/// Expanded's, so its encoder serves; a lone last digit waits for the free bits.
		/// </summary>
		private void encodeGeneral(string s)
		{
			int mode = numeric ? RSSExpanded.NUMERIC : RSSExpanded.ALPHA;
			char last = RSSExpanded.generalField(s, field, ref mode);
			if (last != '\0')
			{
				lastDigit = digit(last);
			}
			numeric = mode == RSSExpanded.NUMERIC;
		}

		/// <summary>A digit's value in numeric mode, 10 for FNC1.</summary>
		private static int digit(char c)
		{
			return c == FNC1 ? 10 : c - '0';
		}

		private static int number(string s, int start, int length)
		{
			return int.Parse(s.Substring(start, length));
		}

		private void append(int value, int bits)
		{
			append(field, value, bits);
		}

		/// <summary>Appends value's lowest bits bits, most significant first.</summary>
		private static void append(StringBuilder b, int value, int bits)
		{
			for (int i = bits - 1; i >= 0; i--)
			{
				b.Append(((value >> i) & 1) == 1 ? '1' : '0');
			}
		}

		/// <summary>
		/// The whole bit field for the current type: the field, the pending last digit and the pad, up to
		/// the capacity of the smallest size that holds it; null when none does.
		/// </summary>
		private string finish(int linearWidth)
		{
			StringBuilder bits = new StringBuilder(field.ToString());
			int size = capacity(bits.Length, linearWidth);
			if (size == 0)
			{
				return null;
			}
			if (lastDigit >= 0)
			{
				int free = size - bits.Length;
				if (free >= 4 && free <= 6)
				{
					// With 4 to 6 bits free, the digit alone in 4 bits, the rest 0.
					append(bits, lastDigit + 1, 4);
					append(bits, 0, free - 4);
				}
				else
				{
					// Otherwise the digit paired with FNC1.
					append(bits, 11 * lastDigit + 10 + 8, 7);
				}
				size = capacity(bits.Length, linearWidth);
				if (size == 0)
				{
					return null;
				}
			}
			if (bits.Length < size)
			{
				// The pad: from numeric mode a latch to alphanumeric, then its ISO 646 latch "00100" repeated.
				if (alphaPad)
				{
					bits.Append("11111");
				}
				if (numeric)
				{
					bits.Append("0000");
				}
				while (bits.Length < size)
				{
					bits.Append("00100");
				}
				bits.Length = size;
			}
			return bits.ToString();
		}

		/// <summary>
		/// The data bits of the smallest size of the current type that holds bits, 0 when none does.
		/// For CC-C it also sets the error correction level and the columns, as many as fit over a
		/// linear symbol linearWidth modules wide (at most 30), more when over 30 rows would be needed.
		/// </summary>
		private int capacity(int bits, int linearWidth)
		{
			if (type != CC_C)
			{
				int at = find(bits);
				return at >= 0 ? held(at) : 0;
			}
			int bytes = (bits + 7) / 8;
			int codewords = bytes / 6 * 5 + bytes % 6;

			// The standard's CC-C error correction level for the number of data codewords.
			level = codewords <= 40 ? 2 : (codewords <= 160 ? 3 : (codewords <= 320 ? 4 : 5));
			int ecCount = 2 << level;

			// Data, error correction, the length descriptor and the two latches.
			codewords += ecCount + 3;
			columns = Math.Min((linearWidth - 52) / 17, 30);
			int rowCount = (codewords + columns - 1) / columns;
			while (rowCount > 30 && columns < 30)
			{
				columns++;
				rowCount = (codewords + columns - 1) / columns;
			}
			if (rowCount > 30)
			{
				return 0;
			}
			return byteBits(columns * Math.Max(rowCount, 3) - ecCount - 3);
		}

		/// <summary>CC-A's or CC-B's size table, by type.</summary>
		private int[] sizes => type == CC_A ? sizesA : sizesB;

		/// <summary>Where the smallest size with this many columns that holds bits starts in sizes; -1 for none.</summary>
		private int find(int bits)
		{
			for (int at = 0; at < sizes.Length; at += 8)
			{
				if (sizes[at] == columns && held(at) >= bits)
				{
					return at;
				}
			}
			return -1;
		}

		/// <summary>The data bits the size at at holds: CC-B's less its two latch codewords.</summary>
		private int held(int at)
		{
			return type == CC_A ? sizes[at + 1] : byteBits(sizes[at + 1] - 2);
		}

		/// <summary>The bits codewords hold in byte compaction: 6 bytes in 5 codewords, a byte in one.</summary>
		private static int byteBits(int codewords)
		{
			return 8 * (codewords / 5 * 6 + codewords % 5);
		}

		/// <summary>The component's module rows, top to bottom, over a linear symbol linearWidth modules wide.</summary>
		internal List<string> rows(int linearWidth)
		{
			string bits = finish(linearWidth);
			List<int> codewords = new List<int>();
			if (type == CC_A)
			{
				// CC-A's base 928 compaction: each 69 bits (the last group fewer) as a number in base 928.
				for (int start = 0; start < bits.Length; start += 69)
				{
					int length = Math.Min(69, bits.Length - start);
					int[] group = new int[length / 10 + 1];
					for (int i = start; i < start + length; i++)
					{
						int carry = bits[i] - '0';
						for (int j = group.Length - 1; j >= 0; j--)
						{
							int value = group[j] * 2 + carry;
							group[j] = value % 928;
							carry = value / 928;
						}
					}
					codewords.AddRange(group);
				}
				return micro(find(bits.Length), codewords);
			}

			// CC-B and CC-C: 920 marks the component, then byte compaction, its latch 924 when the bytes
			// come in whole groups of 6, else 901: each 6 bytes in 5 codewords of base 900, the rest one
			// codeword each. CC-C starts with its symbol length descriptor, set below.
			if (type == CC_C)
			{
				codewords.Add(0);
			}
			codewords.Add(920);
			int bytes = bits.Length / 8;
			codewords.Add(bytes % 6 == 0 ? 924 : 901);
			for (int start = 0; start < bytes; start += 6)
			{
				if (bytes - start >= 6)
				{
					long group = Convert.ToInt64(bits.Substring(start * 8, 48), 2);
					int[] base900 = new int[5];
					for (int j = 4; j >= 0; j--)
					{
						base900[j] = (int)(group % 900);
						group /= 900;
					}
					codewords.AddRange(base900);
				}
				else
				{
					for (int b = start; b < bytes; b++)
					{
						codewords.Add(Convert.ToInt32(bits.Substring(b * 8, 8), 2));
					}
				}
			}
			if (type == CC_B)
			{
				int at = find(bits.Length);
				while (codewords.Count < sizes[at + 1])
				{
					codewords.Add(900);
				}
				return micro(at, codewords);
			}

			// CC-C: PDF417 rows, padded with 900 to fill at least 3 rows.
			int ecCount = 2 << level;
			int rowCount = Math.Max((codewords.Count + ecCount + columns - 1) / columns, 3);
			while (codewords.Count < rowCount * columns - ecCount)
			{
				codewords.Add(900);
			}
			codewords[0] = codewords.Count;
			correction(codewords, ecCount);

			// PDF417's row indicators: clusters 0, 3 and 6 carry, on the left, the rows, the level and
			// rows, and the columns, and on the right the columns, the rows, and the level and rows.
			int[] indicators = { (rowCount - 1) / 3, level * 3 + (rowCount - 1) % 3, columns - 1 };
			List<string> lines = new List<string>();
			for (int row = 0; row < rowCount; row++)
			{
				int cluster = row % 3;
				StringBuilder line = new StringBuilder(PDF417_START);
				line.Append(pattern(cluster, row / 3 * 30 + indicators[cluster]));
				for (int column = 0; column < columns; column++)
				{
					line.Append(pattern(cluster, codewords[row * columns + column]));
				}
				line.Append(pattern(cluster, row / 3 * 30 + indicators[(cluster + 2) % 3]));
				line.Append(PDF417_STOP);
				lines.Add(line.ToString());
			}
			return lines;
		}

		/// <summary>
		/// CC-A and CC-B rows in MicroPDF417's layout for the size at at: row address patterns (CC-A with
		/// 3 columns has no left one; 3 and 4 columns have a centre one before their last two columns)
		/// and the codewords with their error correction.
		/// </summary>
		private List<string> micro(int at, List<int> codewords)
		{
			correction(codewords, sizes[at + 3]);
			int left = sizes[at + 4];
			int centre = sizes[at + 5];
			int right = sizes[at + 6];
			int cluster = sizes[at + 7] / 3;
			List<string> lines = new List<string>();
			for (int row = 0; row < sizes[at + 2]; row++)
			{
				StringBuilder line = new StringBuilder();
				if (type == CC_B || columns != 3)
				{
					append(line, sideRAP[left - 1], 10);
				}
				for (int column = 0; column < columns; column++)
				{
					line.Append(pattern(cluster, codewords[row * columns + column]));
					if (column == columns - 3)
					{
						append(line, centreRAP[centre - 1], 10);
					}
				}
				append(line, sideRAP[right - 1], 10);

				// The stop bar.
				line.Append('1');
				lines.Add(line.ToString());

				// Each row takes the next row address patterns (1 to 52) and the next cluster.
				left = left % 52 + 1;
				centre = centre % 52 + 1;
				right = right % 52 + 1;
				cluster = (cluster + 1) % 3;
			}
			return lines;
		}

		/// <summary>The 17 modules of codeword cw in cluster 0, 1 or 2 (PDF417's 0, 3 or 6).</summary>
		private static string pattern(int cluster, int cw)
		{
			int at = (cluster * 929 + cw) * 2;
			StringBuilder modules = new StringBuilder();
			append(modules, (patterns[at] << 8) | patterns[at + 1], 16);
			return modules.Append('0').ToString();
		}

		/// <summary>
		/// Appends k Reed-Solomon error correction codewords over GF(929), PDF417's: the generator
		/// polynomial's roots are 3, 3^2, ... 3^k, the codewords the remainder's complements.
		/// </summary>
		private static void correction(List<int> codewords, int k)
		{
			int[] generator = new int[k + 1];
			generator[0] = 1;
			int root = 1;
			for (int i = 1; i <= k; i++)
			{
				root = root * 3 % 929;
				for (int j = i; j >= 0; j--)
				{
					generator[j] = ((j > 0 ? generator[j - 1] : 0) + 929 - root * generator[j] % 929) % 929;
				}
			}
			int[] remainder = new int[k];
			foreach (int codeword in codewords)
			{
				int factor = (codeword + remainder[k - 1]) % 929;
				for (int j = k - 1; j >= 0; j--)
				{
					remainder[j] = ((j > 0 ? remainder[j - 1] : 0) + 929 - factor * generator[j] % 929) % 929;
				}
			}
			for (int j = k - 1; j >= 0; j--)
			{
				codewords.Add((929 - remainder[j]) % 929);
			}
		}
	}
}
