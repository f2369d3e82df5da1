using System;
using System.Collections.Generic;
using System.Text;

namespace SELTANIA.RSS
{
	/// <summary>
	/// RSS-14 (GS1 DataBar Omnidirectional, ISO/IEC 24724) in four formats: regular, truncated,
	/// stacked and stacked omnidirectional. Code holds the 13 digits of the GTIN without its check
	/// digit. RSSExpanded derives from it for the two Expanded formats.
	/// </summary>
	public class RSS14 : BarCode
	{
		public const int FORMAT_REGULAR = 0;
		public const int FORMAT_STACKED = 1;
		public const int FORMAT_TRUNCATED = 2;
		public const int FORMAT_STACKED_OMNIDIRECTIONAL = 3;
		public const int FORMAT_EXPANDED = 4;
		public const int FORMAT_EXPANDED_STACKED = 5;

		/// <summary>The format: one of the FORMAT_ constants.</summary>
		public int RSSFormat = FORMAT_REGULAR;

		// The standard's groups of the outside characters (1 and 3), a row each: first value,
		// odd modules, even modules, widest odd element, widest even element, combinations of the
		// even elements
		private static readonly int[,] outside = {
			{ 0, 12, 4, 8, 1, 1 },
			{ 161, 10, 6, 6, 3, 10 },
			{ 961, 8, 8, 4, 5, 34 },
			{ 2015, 6, 10, 3, 6, 70 },
			{ 2715, 4, 12, 1, 8, 126 }
		};

		// The groups of the inside characters (2 and 4), the last column the combinations of the
		// odd elements
		private static readonly int[,] inside = {
			{ 0, 5, 10, 2, 7, 4 },
			{ 336, 7, 8, 4, 5, 20 },
			{ 1036, 9, 6, 6, 3, 48 },
			{ 1516, 11, 4, 8, 1, 81 }
		};

		// The element widths of the nine finder patterns
		private static readonly int[,] finders = {
			{ 3, 8, 2, 1, 1 },
			{ 3, 5, 5, 1, 1 },
			{ 3, 3, 7, 1, 1 },
			{ 3, 1, 9, 1, 1 },
			{ 2, 7, 4, 1, 1 },
			{ 2, 5, 6, 1, 1 },
			{ 2, 3, 8, 1, 1 },
			{ 1, 5, 7, 1, 1 },
			{ 1, 3, 9, 1, 1 }
		};

		/// <summary>
		/// "(01)" and the 14-digit GTIN, unless HumanReadableCode is set.
		/// </summary>
		protected override string text()
		{
			if (HumanReadableCode.Length > 0)
			{
				return HumanReadableCode;
			}
			return "(01)" + withCheck(Code, 14);
		}

		protected override void encode(List<string> rows, List<int> heights)
		{
			// A 2D component adds 10^13 to the value; it splits into a left and a right pair of
			// characters, each pair into an outside and an inside character
			long value = long.Parse(Code) + linkage * 10000000000000L;
			long left = value / 4537077;
			long right = value % 4537077;
			int[][] characters = {
				RSSCharacters.character((int)(left / 1597), outside, 4, true, false),
				RSSCharacters.character((int)(left % 1597), inside, 4, false, true),
				RSSCharacters.character((int)(right / 1597), outside, 4, true, false),
				RSSCharacters.character((int)(right % 1597), inside, 4, false, true)
			};

			// The checksum weighs the 32 element widths by powers of 3 modulo 79; it chooses the
			// left and right finder patterns (values 8 and 72 are not used)
			int check = 0;
			int weight = 1;
			for (int c = 0; c < 4; c++)
			{
				for (int k = 0; k < 8; k++)
				{
					check += characters[c][k] * weight;
					weight = weight * 3 % 79;
				}
			}
			check %= 79;
			if (check >= 8)
			{
				check++;
			}
			if (check >= 72)
			{
				check++;
			}

			// Left half: guard, character 1, left finder, character 2 reversed
			List<int> leftElements = new List<int> { 1, 1 };
			leftElements.AddRange(characters[0]);
			for (int k = 0; k < 5; k++)
			{
				leftElements.Add(finders[check / 9, k]);
			}
			for (int k = 7; k >= 0; k--)
			{
				leftElements.Add(characters[1][k]);
			}
			// Right half: character 4, right finder reversed, character 3 reversed, guard
			List<int> rightElements = new List<int>(characters[3]);
			for (int k = 4; k >= 0; k--)
			{
				rightElements.Add(finders[check % 9, k]);
			}
			for (int k = 7; k >= 0; k--)
			{
				rightElements.Add(characters[2][k]);
			}
			rightElements.Add(1);
			rightElements.Add(1);
			string top = RSSCharacters.modules(leftElements, false);
			string bottom = RSSCharacters.modules(rightElements, true);

			if (RSSFormat == FORMAT_STACKED || RSSFormat == FORMAT_STACKED_OMNIDIRECTIONAL)
			{
				// Each half becomes a row, with a guard at its open end
				top += "10";
				bottom = "10" + bottom;
				rows.Add(top);
				if (RSSFormat == FORMAT_STACKED)
				{
					// One separator row: the opposite of both rows where they agree, else the
					// opposite of the module before; its first and last four modules light
					StringBuilder separator = new StringBuilder(new string('0', top.Length));
					for (int i = 1; i < top.Length - 4; i++)
					{
						if (top[i] == bottom[i])
						{
							separator[i] = top[i] == '1' ? '0' : '1';
						}
						else
						{
							separator[i] = separator[i - 1] == '1' ? '0' : '1';
						}
					}
					rows.Add("0000" + separator.ToString().Substring(4));
					rows.Add(bottom);
					heights.AddRange(new[] { 5, 1, 7 });
					return;
				}
				// Three separator rows: one for each row's finder, an alternating row between
				rows.Add(separator(top, new[] { 18 }, false));
				rows.Add(alternating(top.Length));
				string lower = separator(bottom, new[] { 19 }, false);
				if (check % 9 == 3)
				{
					// Right finder 3: its light module after the wide bar moves one module right,
					// as zint draws it
					lower = lower.Substring(0, 28) + "01" + lower.Substring(30);
				}
				rows.Add(lower);
				rows.Add(bottom);
				heights.AddRange(new[] { 33, 1, 1, 1, 33 });
			}
			else
			{
				rows.Add(top + bottom);
				heights.Add(RSSFormat == FORMAT_TRUNCATED ? 13 : 33);
			}
		}

		/// <summary>
		/// The middle separator row of stacked symbols: dark and light modules alternating, light
		/// for the first five and last four modules.
		/// </summary>
		protected static string alternating(int length)
		{
			StringBuilder row = new StringBuilder(new string('0', length));
			for (int i = 5; i < length - 4; i += 2)
			{
				row[i] = '1';
			}
			return row.ToString();
		}
	}

	/// <summary>
	/// The RSS symbol characters (ISO/IEC 24724): the element widths of a character value, and
	/// the modules of a run of elements.
	/// </summary>
	internal static class RSSCharacters
	{
		/// <summary>
		/// The 2n element widths of a character value, odd and even elements interleaved. Each
		/// row of groups is a group: its first value, odd and even modules, widest odd and even
		/// element, and the number of combinations that divides the value within the group (the
		/// odd value is the quotient when quotient, else the remainder). oddNarrow: the odd
		/// elements must include one of width 1, else the even ones must.
		/// </summary>
		public static int[] character(int value, int[,] groups, int n, bool quotient, bool oddNarrow)
		{
			int group = groups.GetLength(0) - 1;
			while (groups[group, 0] > value)
			{
				group--;
			}
			int rest = value - groups[group, 0];
			int divisor = groups[group, 5];
			int[] odd = widths(quotient ? rest / divisor : rest % divisor, groups[group, 1], n,
				groups[group, 3], oddNarrow);
			int[] even = widths(quotient ? rest % divisor : rest / divisor, groups[group, 2], n,
				groups[group, 4], !oddNarrow);
			int[] elements = new int[2 * n];
			for (int i = 0; i < n; i++)
			{
				elements[2 * i] = odd[i];
				elements[2 * i + 1] = even[i];
			}
			return elements;
		}

		/// <summary>
		/// The widths of elements elements of modules modules in all, none wider than widest, for
		/// value (the standard's getRSSwidths). oneNarrow: at least one element has width 1.
		/// </summary>
		private static int[] widths(int value, int modules, int elements, int widest, bool oneNarrow)
		{
			int[] result = new int[elements];
			bool narrow = false;
			int e;
			for (e = 0; e < elements - 1; e++)
			{
				int after = elements - e - 1;
				int width = 1;
				int count;
				while (true)
				{
					// The patterns whose element e is width wide
					count = combinations(modules - width - 1, after - 1);
					if (oneNarrow && !narrow && width > 1 && modules - width - after >= after)
					{
						count -= combinations(modules - width - after - 1, after - 1);
					}
					if (after > 1)
					{
						int tooWide = 0;
						for (int w = modules - width - (after - 1); w > widest; w--)
						{
							tooWide += combinations(modules - width - w - 1, after - 2);
						}
						count -= tooWide * after;
					}
					else if (modules - width > widest)
					{
						count--;
					}
					value -= count;
					if (value < 0)
					{
						break;
					}
					width++;
				}
				value += count;
				modules -= width;
				result[e] = width;
				if (width == 1)
				{
					narrow = true;
				}
			}
			result[e] = modules;
			return result;
		}

		/// <summary>
		/// n choose r.
		/// </summary>
		private static int combinations(int n, int r)
		{
			int small = Math.Min(r, n - r);
			int large = Math.Max(r, n - r);
			int result = 1;
			int j = 1;
			for (int i = n; i > large; i--)
			{
				result *= i;
				if (j <= small)
				{
					result /= j++;
				}
			}
			for (; j <= small; j++)
			{
				result /= j;
			}
			return result;
		}

		/// <summary>
		/// The modules of elements of the widths given, alternating dark and light.
		/// </summary>
		public static string modules(List<int> elements, bool darkFirst)
		{
			StringBuilder result = new StringBuilder();
			bool dark = darkFirst;
			foreach (int width in elements)
			{
				result.Append(dark ? '1' : '0', width);
				dark = !dark;
			}
			return result.ToString();
		}
	}
}
