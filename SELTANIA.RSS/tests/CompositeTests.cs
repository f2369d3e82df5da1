using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Security.Cryptography;
using System.Text;
using SELTANIA.RSS;
using Xunit;

/// <summary>
/// The 2D component. No decoder here reads a 2D component, so the module rows are compared
/// with the standard's rows for the same data as `zint --dump` prints them, kept as the first 16 hex
/// digits of the MD5 of the rows, each cut at the symbol's left edge and after its last dark module,
/// joined by newlines.
/// </summary>
public class CompositeTests
{
	private static string hash(IList<string> rows)
	{
		int left = rows.Min(r => r.IndexOf('1'));
		string text = string.Join("\n", rows.Select(r => r.Substring(left).TrimEnd('0')));
		using (MD5 md5 = MD5.Create())
		{
			byte[] digest = md5.ComputeHash(Encoding.ASCII.GetBytes(text));
			return BitConverter.ToString(digest).Replace("-", "").ToLower().Substring(0, 16);
		}
	}

	/// <summary>
	/// The first count module rows of the GIF that saveToFile writes: each row of pixels that holds a
	/// dark module and differs from the one above.
	/// </summary>
	private static List<string> saved(BarCode bc, int count)
	{
		string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".gif");
		Assert.Equal(0, bc.saveToFile(file, "GIF"));
		List<string> rows = new List<string>();
		using (Bitmap image = new Bitmap(file))
		{
			for (int y = 0; y < image.Height && rows.Count < count; y++)
			{
				string row = Sample.row(image, y);
				if (row.IndexOf('1') >= 0 && (rows.Count == 0 || rows[rows.Count - 1] != row))
				{
					rows.Add(row);
				}
			}
		}
		File.Delete(file);
		return rows;
	}

	/// <summary>An element string of the given AIs, each followed by count letters 'a', joined by FNC1.</summary>
	private static string data(string ais, int count)
	{
		return string.Join("#", ais.Split(',').Select(ai => ai + new string('a', count)));
	}

	/// <summary>
	/// Each composite sample, set up by the program, holds the whole composite symbol's rows: 2D
	/// component, separator and linear symbol.
	/// </summary>
	[Theory]
	[InlineData(1, 9, "40f127a9e1367108")]   // zint -b 136 --primary=0121230 -d "[15]021231"
	[InlineData(3, 8, "edc382a94ad2fd57")]   // zint -b 130 --primary=1234567 -d "[21]A12345678"
	[InlineData(5, 7, "70d561ae0a9caaf2")]   // zint -b 130 --primary=331234567890 -d "[99]1234-abcd"
	[InlineData(7, 7, "fc9c84e828e94d59")]   // zint -b 135 --primary=31234567890 -d "[99]1234-abcd"
	[InlineData(9, 7, "19303a36d1576f8c")]   // zint -b 131 --primary="[01]93812345678901" -d "[10]ABCD123456[410]3898765432108"
	[InlineData(14, 9, "89f9a5dfd106edab")]  // zint -b 137 --primary=0341234567890 -d "[17]010200"
	[InlineData(16, 6, "8c992f91907f6f04")]  // zint -b 133 --primary=1311234567890 -d "[17]010615[10]A123456"
	[InlineData(19, 5, "2dbe8d0bf6aef828")]  // zint -b 134 --primary="[01]93712345678904[3103]001234" -d "[91]1A2B3C4D5E"
	[InlineData(20, 13, "422139f4df6e5103")] // zint -b 139 --cols=2 --primary="[01]00012345678905[10]ABCDEF" -d "[21]12345678"
	public void SampleHoldsTheStandardsModules(int index, int rows, string expected)
	{
		using (RSSExamples program = new RSSExamples())
		{
			typeof(RSSExamples).GetMethod("setBarcodeComponent", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(program, new object[] { index });
			BarCode bc = (BarCode)typeof(RSSExamples).GetField("bc", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(program);
			Assert.Equal(expected, hash(saved(bc, rows)));
		}
	}

	/// <summary>
	/// A CC-B (MicroPDF417's byte compaction and layout) over EAN-13, and a CC-C (PDF417's) over
	/// EAN-128 with its own width and offset and the CC-C linkage character.
	/// </summary>
	[Theory]
	// zint -b 130 --primary=331234567890 -d "[99]" + 38 * 'a'
	[InlineData(BarCode.EAN13, "3312345678903", "99", 38, 19, "3d79f66146ecbfdd")]
	// zint -b 131 --mode=3 --primary="[01]93812345678901[10]ABCDE" -d "[99]" + 90 * 'a' + "[98]" + 90 * 'a' + "[97]" + 90 * 'a'
	[InlineData(BarCode.EAN128, "019381234567890110ABCDE", "99,98,97", 90, 26, "d7cca4243faca4d4")]
	public void LargerComponentsHoldTheStandardsModules(int symbology, string code, string ais, int count, int rows, string expected)
	{
		BarCode bc = Sample.make(new BarCode(), code);
		bc.Symbology = symbology;
		bc.SecondaryCode = data(ais, count);
		Assert.Equal(expected, hash(saved(bc, rows)));
	}

	/// <summary>
	/// The smallest CC-A that holds the data, else CC-B, else CC-C over EAN-128 only, else none.
	/// </summary>
	[Theory]
	[InlineData("21", 8, 2, false, Composite.CC_A)]
	[InlineData("99", 38, 4, false, Composite.CC_B)]
	[InlineData("99,98,97", 90, 4, true, Composite.CC_C)]
	[InlineData("99,98,97", 90, 4, false, Composite.NONE)]
	public void TakesTheSmallestComponentThatHoldsTheData(string ais, int count, int columns, bool ean128, int type)
	{
		Assert.Equal(type, new Composite(data(ais, count), columns, ean128).type);
	}

	/// <summary>
	/// The bit field's branches: each component's rows equal those zint prints above EAN-13 (4
	/// columns, --primary=331234567890) or UPC-E (2 columns, -b 136 --primary=0121230) for the data.
	/// </summary>
	[Theory]
	[InlineData("90A1B2C3", 4, "620aa865041d91a0")]          // AI 90, its rest alphanumeric
	[InlineData("9012ABCDEFGH", 4, "676a405cf9c5a92d")]      // AI 90, its rest alphabetic
	[InlineData("90123B#2112345", 4, "85d2183cfc4c73af")]    // AI 90, its rest numeric, AI 21 implied
	[InlineData("9099X#8004123456", 4, "956b1490d5c42a9d")]  // AI 90, AI 8004 implied
	[InlineData("9012B34567", 4, "d1c355becd65b0b7")]        // AI 90 with the compact number and letter
	[InlineData("90ab", 4, "15c7765e0104fba7")]              // AI 90 of another form: general-purpose only
	[InlineData("10abcdefgh", 4, "24d6ea12ee06220a")]        // lot without a date, ISO 646 mode
	[InlineData("119912312112345", 4, "a15cfc87f3487837")]   // date followed by an FNC1 and another AI
	[InlineData("99abc!%&*()", 4, "edd27b556d854893")]       // ISO 646 punctuation
	[InlineData("99ab1234567890", 4, "391b7aa560dbd88a")]    // ISO 646 latched back to numeric
	[InlineData("99abABCDEFGHIJ", 4, "0818a63ef31d86d4")]    // ISO 646 latched back to alphanumeric
	[InlineData("21ABC-12345678", 4, "596f86121b4e4fe2")]    // alphanumeric latched to numeric
	[InlineData("211234567", 4, "f36fc563a26e4762")]         // last digit paired with FNC1
	[InlineData("10123456789012345", 2, "0a3f3d7cbdc59ffa")] // last digit alone in 4 bits
	public void EncodesTheStandardsBitField(string data, int columns, string expected)
	{
		Assert.Equal(expected, hash(new Composite(data, columns, false).rows(0)));
	}
}
