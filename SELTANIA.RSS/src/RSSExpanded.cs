using System;
using System.Collections.Generic;
using System.Text;

namespace SELTANIA.RSS
{
	/// <summary>
	/// RSS Expanded (GS1 DataBar Expanded, ISO/IEC 24724) in FORMAT_EXPANDED, one row, and
	/// FORMAT_EXPANDED_STACKED, four segments to a row. Code holds the AI element string without
	/// parentheses, '#' for FNC1.
	/// </summary>
	public class RSSExpanded : RSS14
	{
		// The standard's groups of the characters, a row each: first value, odd modules, even
		// modules, widest odd element, widest even element, combinations of the even elements
		private static readonly int[,] groups = {
			{ 0, 12, 5, 7, 2, 4 },
			{ 348, 10, 7, 5, 4, 20 },
			{ 1388, 8, 9, 4, 5, 52 },
			{ 2948, 6, 11, 3, 6, 104 },
			{ 3988, 4, 13, 1, 8, 204 }
		};

		// The element widths of finder patterns A to F
		private static readonly int[,] finders = {
			{ 1, 8, 4, 1, 1 },
			{ 3, 6, 4, 1, 1 },
			{ 3, 4, 6, 1, 1 },
			{ 3, 2, 8, 1, 1 },
			{ 2, 6, 5, 1, 1 },
			{ 2, 2, 9, 1, 1 }
		};

		// The finder sequences for 4, 6, ... 22 symbol characters (3 to 22 taken two by two)
		private static readonly string[] sequences = { "AA", "ABB", "ACBD", "AEBDC", "AEBDDF", "AEBDEFF",
			"AABBCCDD", "AABBCCDEE", "AABBCCDEFF", "AABBCDDEEFF" };

		// Segments to a row of the stacked format
		private const int SEGMENTS = 4;

		// The encodation modes of the general-purpose field, and the kinds of character
		internal const int NUMERIC = 0;
		internal const int ALPHA = 1;
		private const int ISO646 = 2;

		/// <summary>
		/// The AI element string without its FNC1s, unless HumanReadableCode is set.
		/// </summary>
		protected override string text()
		{
			if (HumanReadableCode.Length > 0)
			{
				return HumanReadableCode;
			}
			return Code.Replace("#", "");
		}

		protected override void encode(List<string> rows, List<int> heights)
		{
			bool stacked = RSSFormat == FORMAT_EXPANDED_STACKED;
			string bits = binary(stacked ? SEGMENTS : 0);

			// The data characters (12 bits each) follow the check character
			int count = bits.Length / 12 + 1;
			string sequence = sequences[(count + 1) / 2 - 2];
			int[][] characters = new int[count][];
			int check = 0;
			for (int i = 1; i < count; i++)
			{
				characters[i] = RSSCharacters.character(Convert.ToInt32(bits.Substring(12 * i - 12, 12), 2), groups, 4, true, true);
				// The checksum weights are powers of 3 modulo 211, set by the character's place
				// next to its finder
				int place = 4 * (sequence[i / 2] - 'A') + 2 * (i / 2 % 2) + i % 2 - 1;
				int weight = 1;
				for (int k = 0; k < 8 * place; k++)
				{
					weight = weight * 3 % 211;
				}
				for (int k = 0; k < 8; k++)
				{
					check += characters[i][k] * weight;
					weight = weight * 3 % 211;
				}
			}
			characters[0] = RSSCharacters.character(211 * (count - 4) + check % 211, groups, 4, true, true);

			// Segment pairs: a character, its finder (reversed in every second pair) and the next
			// character reversed
			List<List<int>> pairs = new List<List<int>>();
			for (int p = 0; 2 * p < count; p++)
			{
				List<int> pair = new List<int>(characters[2 * p]);
				for (int k = 0; k < 5; k++)
				{
					pair.Add(finders[sequence[p] - 'A', p % 2 == 0 ? k : 4 - k]);
				}
				for (int k = 7; k >= 0 && 2 * p + 1 < count; k--)
				{
					pair.Add(characters[2 * p + 1][k]);
				}
				pairs.Add(pair);
			}

			int pairsPerRow = stacked ? SEGMENTS / 2 : pairs.Count;
			int rowCount = (pairs.Count + pairsPerRow - 1) / pairsPerRow;
			string below = null;
			for (int r = 1; r <= rowCount; r++)
			{
				int first = (r - 1) * pairsPerRow;
				int inRow = Math.Min(pairsPerRow, pairs.Count - first);
				// Even rows are read right to left, but for a last even row of an odd number of
				// pairs, which is read left to right and shifted one module right
				bool shifted = r == rowCount && inRow < pairsPerRow && r % 2 == 0 && pairsPerRow % 2 == 0 && inRow % 2 == 1;
				bool leftToRight = pairsPerRow % 2 == 1 || r % 2 == 1 || shifted;

				List<int> elements = new List<int> { shifted ? 2 : 1, 1 };
				for (int p = 0; p < inRow; p++)
				{
					List<int> pair = pairs[leftToRight ? first + p : first + inRow - 1 - p];
					if (leftToRight)
					{
						elements.AddRange(pair);
					}
					else
					{
						for (int k = pair.Count - 1; k >= 0; k--)
						{
							elements.Add(pair[k]);
						}
					}
				}
				elements.Add(1);
				elements.Add(1);
				string row = RSSCharacters.modules(elements, r % 2 == 0 && !shifted);

				if (r > 1)
				{
					// Separator below the row before, alternating row, separator above this one
					rows.Add(below);
					rows.Add(alternating(2 + 49 * pairsPerRow + 2));
					string above = separator(row, windows(inRow, shifted ? 1 : 0, leftToRight, r == rowCount && count % 2 == 1), !leftToRight);
					if (shifted)
					{
						above = "00000" + above.Substring(5);
					}
					rows.Add(above);
					heights.AddRange(new[] { 1, 1, 1 });
				}
				rows.Add(row);
				heights.Add(34);
				below = separator(row, windows(inRow, 0, leftToRight, false), !leftToRight);
			}
		}

		/// <summary>
		/// The columns where the finder patterns of a row's n pairs start, one module in: 49
		/// modules to a pair, every second finder two modules further in. A row read right to left
		/// that ends with a finder (no character after it) has them 17 modules further left.
		/// </summary>
		private static int[] windows(int n, int shift, bool leftToRight, bool endsWithFinder)
		{
			int[] columns = new int[n];
			for (int i = 0; i < n; i++)
			{
				columns[i] = 49 * i + 19 + shift + (i % 2 == 1 ? 2 : 0);
				if (!leftToRight && endsWithFinder)
				{
					columns[i] -= 17;
				}
			}
			return columns;
		}

		/// <summary>
		/// The binary string of the symbol: linkage flag, encodation method, compressed fields
		/// and the general-purpose field, padded to whole 12-bit characters (at least 3, and in
		/// the stacked format never a single character in the last row).
		/// </summary>
		private string binary(int perRow)
		{
			string code = Code;
			StringBuilder bits = new StringBuilder(linkage > 0 ? "1" : "0");

			// Methods: 1 = "1" (01), 2 = "00" (general), 3 = "0100" (01 and 3103),
			// 4 = "0101" (01 and 3202/3203), 5 = "01100" (01 and 392x), 6 = "01101" (01 and 393x),
			// 7 to 14 = "0111000" to "0111111" (01, 310x/320x and 11, 13, 15 or 17, or none)
			int method = code.Length >= 16 && code.StartsWith("01") ? 1 : 2;
			if (method == 1 && code.Length >= 20 && code[2] == '9' && code[16] == '3')
			{
				string ai = code.Substring(16, 3);
				if ((ai == "310" || ai == "320") && code.Length >= 26)
				{
					int weight = int.Parse(code.Substring(20, 6));
					bool kilograms = ai == "310";
					if (weight <= 99999 && code.Length == 26)
					{
						if (kilograms && code[19] == '3' && weight <= 32767)
						{
							method = 3;
						}
						else if (!kilograms && ((code[19] == '2' && weight <= 9999) || (code[19] == '3' && weight <= 22767)))
						{
							method = 4;
						}
						else
						{
							method = kilograms ? 7 : 8;
						}
					}
					else if (weight <= 99999 && code.Length == 34 && code[26] == '1' && "1357".IndexOf(code[27]) >= 0)
					{
						method = (kilograms ? 6 : 7) + code[27] - '0';
					}
				}
				else if (ai == "392" && code[19] <= '3')
				{
					method = 5;
				}
				else if (ai == "393" && code[19] <= '3')
				{
					method = 6;
				}
			}

			// The method's bits (with two placeholder bits for the variable length field where it
			// has one) and where the general-purpose data starts
			int general = code.Length;
			int lengthBits = 0;
			if (method == 1)
			{
				bits.Append("100");
				lengthBits = 2;
				append(bits, code[2] - '0', 4);
				general = 16;
			}
			else if (method == 2)
			{
				bits.Append("0000");
				lengthBits = 3;
				general = 0;
			}
			else if (method <= 4)
			{
				bits.Append(method == 3 ? "0100" : "0101");
				general = 26;
			}
			else if (method <= 6)
			{
				bits.Append(method == 5 ? "0110000" : "0110100");
				lengthBits = 6;
				general = method == 5 ? 20 : 23;
			}
			else
			{
				append(bits, 56 + method - 7, 7);
			}

			// The GTIN's 12 digits after its indicator 9 (or after the indicator in method 1), 3 in 10 bits
			if (method != 2)
			{
				for (int i = 3; i < 15; i += 3)
				{
					append(bits, int.Parse(code.Substring(i, 3)), 10);
				}
			}
			if (method == 3 || method == 4)
			{
				// Weight, plus 10000 for 3203
				append(bits, int.Parse(code.Substring(20, 6)) + (method == 4 && code[19] == '3' ? 10000 : 0), 15);
			}
			if (method == 5 || method == 6)
			{
				// Decimal point digit
				append(bits, code[19] - '0', 2);
			}
			if (method == 6)
			{
				// ISO 4217 currency
				append(bits, int.Parse(code.Substring(20, 3)), 10);
			}
			if (method >= 7)
			{
				// Decimal point digit and weight, then the date (38400 for none)
				append(bits, (code[19] - '0') * 100000 + int.Parse(code.Substring(21, 5)), 20);
				int date = 38400;
				if (code.Length == 34)
				{
					date = int.Parse(code.Substring(28, 2)) * 384 + (int.Parse(code.Substring(30, 2)) - 1) * 32 + int.Parse(code.Substring(32, 2));
				}
				append(bits, date, 16);
			}

			int mode = NUMERIC;
			char lastDigit = generalField(code.Substring(general), bits, ref mode);
			int symbols = symbolCount(bits.Length, perRow);
			if (lastDigit != '\0')
			{
				// A last single digit takes 4 bits (digit + 1) when 4 to 6 bits are left, else
				// 7 bits as a pair with FNC1
				int left = 12 * (symbols - 1) - bits.Length;
				if (left >= 4 && left <= 6)
				{
					append(bits, lastDigit - '0' + 1, 4);
				}
				else
				{
					append(bits, (lastDigit - '0') * 11 + 10 + 8, 7);
				}
				symbols = symbolCount(bits.Length, perRow);
			}
			// Pad with the alphanumeric latch (from numeric mode) and then repeated 00100
			string padding = (mode == NUMERIC ? "0000" : "") + "001000010000100001000010000100001000010000100";
			bits.Append(padding.Substring(0, 12 * (symbols - 1) - bits.Length));
			if (lengthBits > 0)
			{
				// Variable length field: odd number of symbol characters, more than 14
				bits[lengthBits] = symbols % 2 == 1 ? '1' : '0';
				bits[lengthBits + 1] = symbols > 14 ? '1' : '0';
			}
			return bits.ToString();
		}

		/// <summary>
		/// The number of symbol characters (with the check character) for a number of bits.
		/// </summary>
		private static int symbolCount(int bits, int perRow)
		{
			int count = (bits + 11) / 12 + 1;
			if (perRow > 0 && count % perRow == 1)
			{
				count++;
			}
			return Math.Max(count, 4);
		}

		private static void append(StringBuilder bits, int value, int length)
		{
			bits.Append(Convert.ToString(value, 2).PadLeft(length, '0'));
		}

		/// <summary>
		/// NUMERIC for a digit or FNC1, ALPHA for the other characters of the alphanumeric set,
		/// ISO646 for the rest.
		/// </summary>
		private static int kind(string s, int i)
		{
			char c = s[i];
			if (c == '#' || char.IsDigit(c))
			{
				return NUMERIC;
			}
			if ((c >= 'A' && c <= 'Z') || "*,-./".IndexOf(c) >= 0)
			{
				return ALPHA;
			}
			return ISO646;
		}

		/// <summary>
		/// Whether the n characters from i are all of kind k or j.
		/// </summary>
		private static bool next(string s, int i, int n, int k, int j)
		{
			if (i + n > s.Length)
			{
				return false;
			}
			for (int m = i; m < i + n; m++)
			{
				if (kind(s, m) != k && kind(s, m) != j)
				{
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// Appends the general-purpose data field in numeric, alphanumeric and ISO 646 modes,
		/// latching between them by the standard's rules. Returns a last digit left over in
		/// numeric mode (for the caller to encode), else '\0'.
		/// </summary>
		internal static char generalField(string s, StringBuilder bits, ref int mode)
		{
			int i = 0;
			while (i < s.Length)
			{
				char c = s[i];
				if (mode == NUMERIC)
				{
					if (i == s.Length - 1 && kind(s, i) == NUMERIC)
					{
						return c;
					}
					if (next(s, i, 2, NUMERIC, NUMERIC))
					{
						// Two digits (FNC1 = 10) in 7 bits
						int first = c == '#' ? 10 : c - '0';
						int second = s[i + 1] == '#' ? 10 : s[i + 1] - '0';
						append(bits, 11 * first + second + 8, 7);
						i += 2;
					}
					else
					{
						bits.Append("0000");
						mode = ALPHA;
					}
					continue;
				}
				if (c == '#')
				{
					// FNC1 returns to numeric mode
					bits.Append("01111");
					mode = NUMERIC;
					i++;
					continue;
				}
				if (mode == ALPHA)
				{
					int digits = 0;
					while (i + digits < s.Length && kind(s, i + digits) == NUMERIC)
					{
						digits++;
					}
					if (kind(s, i) == ISO646)
					{
						bits.Append("00100");
						mode = ISO646;
						continue;
					}
					if (digits >= 6 || (digits >= 4 && i + digits == s.Length))
					{
						bits.Append("000");
						mode = NUMERIC;
						continue;
					}
					if (char.IsDigit(c))
					{
						append(bits, c - '0' + 5, 5);
					}
					else if (c >= 'A' && c <= 'Z')
					{
						append(bits, c - 'A' + 32, 6);
					}
					else
					{
						append(bits, "*,-./".IndexOf(c) + 58, 6);
					}
					i++;
					continue;
				}

				// ISO 646 mode: leave it when no ISO 646-only character comes in the next 10
				bool noneAhead = true;
				for (int m = i; m < i + 10 && m < s.Length; m++)
				{
					if (kind(s, m) == ISO646)
					{
						noneAhead = false;
					}
				}
				if (noneAhead && next(s, i, 4, NUMERIC, NUMERIC))
				{
					bits.Append("000");
					mode = NUMERIC;
					continue;
				}
				if (noneAhead && next(s, i, 5, ALPHA, NUMERIC))
				{
					bits.Append("00100");
					mode = ALPHA;
					continue;
				}
				if (char.IsDigit(c))
				{
					append(bits, c - '0' + 5, 5);
				}
				else if (c >= 'A' && c <= 'Z')
				{
					append(bits, c - 'A' + 64, 7);
				}
				else if (c >= 'a' && c <= 'z')
				{
					append(bits, c - 'a' + 90, 7);
				}
				else
				{
					append(bits, "!\"%&'()*+,-./:;<=>?_ ".IndexOf(c) + 232, 8);
				}
				i++;
			}
			return '\0';
		}
	}
}
