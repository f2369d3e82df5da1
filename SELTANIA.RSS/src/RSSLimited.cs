using System.Collections.Generic;

namespace SELTANIA.RSS
{
	/// <summary>
	/// RSS Limited (GS1 DataBar Limited, ISO/IEC 24724): Code holds the 13 digits of the GTIN
	/// without its check digit, the first 0 or 1.
	/// </summary>
	public class RSSLimited : BarCode
	{
		// The standard's groups of the characters, a row each: first value, odd modules, even
		// modules, widest odd element, widest even element, combinations of the even elements
		private static readonly int[,] groups = {
			{ 0, 17, 9, 6, 3, 28 },
			{ 183064, 13, 13, 5, 4, 728 },
			{ 820064, 9, 17, 3, 6, 6454 },
			{ 1000776, 15, 11, 5, 4, 203 },
			{ 1491021, 11, 15, 4, 5, 2408 },
			{ 1979845, 19, 7, 8, 1, 1 },
			{ 1996939, 7, 19, 1, 8, 16632 }
		};

		// The element widths of the 89 check characters
		private static readonly string[] checks = {
			"11111111113311", "11111111123211", "11111111133111", "11111112113211", "11111112123111", "11111113113111",
			"11111211113211", "11111211123111", "11111212113111", "11111311113111", "11121111113211", "11121111123111",
			"11121112113111", "11121211113111", "11131111113111", "12111111113211", "12111111123111", "12111112113111",
			"12111211113111", "12121111113111", "13111111113111", "11111111212311", "11111111222211", "11111111232111",
			"11111112212211", "11111112222111", "11111113212111", "11111211212211", "11111211222111", "11111212212111",
			"11111311212111", "11121111212211", "11121111222111", "11121112212111", "11121211212111", "11131111212111",
			"12111111212211", "12111111222111", "12111112212111", "12111211212111", "12121111212111", "13111111212111",
			"11111111311311", "11111111321211", "11111112311211", "11121111311211", "12111111311211", "11111121112311",
			"11111121122211", "11111121132111", "11111122112211", "11121121112211", "11121121122111", "11121122112111",
			"11121221112111", "11131121112111", "12111121112211", "12111121122111", "12121121112111", "11112111112311",
			"11112111122211", "11112111132111", "11112112112211", "11112112122111", "11112211112211", "12112111112211",
			"12112111122111", "12112112112111", "12112211112111", "12122111112111", "13112111112111", "11211111112311",
			"11211111122211", "11211111132111", "11211112112211", "11211112122111", "11211113112111", "11211211112211",
			"11211211122111", "11221111112211", "21111111122211", "21111111132111", "21111112112211", "21111112122111",
			"21111113112111", "21111211122111", "21111212112111", "21121111122111", "21111111221211"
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
			// A 2D component adds 2015133531096 to the value, which splits into a left and a
			// right character
			long value = long.Parse(Code) + linkage * 2015133531096L;
			int[] left = RSSCharacters.character((int)(value / 2013571), groups, 7, true, false);
			int[] right = RSSCharacters.character((int)(value % 2013571), groups, 7, true, false);

			// The checksum weighs the 28 element widths by powers of 3 modulo 89
			int check = 0;
			int weight = 1;
			for (int k = 0; k < 28; k++)
			{
				check += (k < 14 ? left[k] : right[k - 14]) * weight;
				weight = weight * 3 % 89;
			}

			// Guard, left character, check character, right character, guard
			List<int> elements = new List<int> { 1, 1 };
			elements.AddRange(left);
			foreach (char width in checks[check % 89])
			{
				elements.Add(width - '0');
			}
			elements.AddRange(right);
			elements.Add(1);
			elements.Add(1);
			rows.Add(RSSCharacters.modules(elements, false));
			heights.Add(10);
		}
	}
}
