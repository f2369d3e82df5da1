using System.Drawing;
using SELTANIA.RSS;
using Xunit;
using ZXing;

public class RSSTests
{
	private static BarCode rss(RSS14 bc, int format, string code)
	{
		bc.RSSFormat = format;
		return Sample.make(bc, code);
	}

	// Samples 11, 12 and 13, and two regular symbols; the check digit is added
	[Theory]
	[InlineData(RSS14.FORMAT_STACKED, "0341234567890", "03412345678900")]
	[InlineData(RSS14.FORMAT_TRUNCATED, "0341234567890", "03412345678900")]
	[InlineData(RSS14.FORMAT_STACKED_OMNIDIRECTIONAL, "2001234567890", "20012345678909")]
	[InlineData(RSS14.FORMAT_REGULAR, "8308397299875", "83083972998752")]
	[InlineData(RSS14.FORMAT_REGULAR, "8581747781260", "85817477812606")]
	public void Rss14Decodes(int format, string code, string expected)
	{
		Assert.Equal(expected, Sample.decode(rss(new RSS14(), format, code), BarcodeFormat.RSS_14).Text);
	}

	[Theory]
	[InlineData(RSS14.FORMAT_EXPANDED, "01937123456789043103001234", "(01)93712345678904(3103)001234")]
	[InlineData(RSS14.FORMAT_EXPANDED_STACKED, "010001234567890510ABCDEF", "(01)00012345678905(10)ABCDEF")]
	public void ExpandedSamplesDecode(int format, string code, string expected)
	{
		Assert.Equal(expected, Sample.decode(rss(new RSSExpanded(), format, code), BarcodeFormat.RSS_EXPANDED).Text);
	}

	// Encodation methods 0101, 01100, 01101, 0111000 to 0111111 and 00; the general-purpose
	// field's numeric, alphanumeric and ISO 646 modes with their latches, FNC1 and a last odd digit
	[Theory]
	[InlineData("01937123456789043202001234", "(01)93712345678904(3202)001234")]
	[InlineData("01937123456789043203021234", "(01)93712345678904(3203)021234")]
	[InlineData("0193712345678904392210123", "(01)93712345678904(3922)10123")]
	[InlineData("019371234567890439330781234", "(01)93712345678904(3933)0781234")]
	[InlineData("0193712345678904310200123411100101", "(01)93712345678904(3102)001234(11)100101")]
	[InlineData("0193712345678904320200123417991231", "(01)93712345678904(3202)001234(17)991231")]
	[InlineData("01937123456789043105001234", "(01)93712345678904(3105)001234")]
	[InlineData("010001234567890521abc-DEF.12345678", "(01)00012345678905(21)abc-DEF.12345678")]
	[InlineData("10123#2145", "(10)123(21)45")]
	[InlineData("99ab1234DEFGHIJK/x%", "(99)ab1234DEFGHIJK/x%")]
	public void ExpandedMethodsDecode(string code, string expected)
	{
		Assert.Equal(expected, Sample.decode(rss(new RSSExpanded(), RSS14.FORMAT_EXPANDED_STACKED, code), BarcodeFormat.RSS_EXPANDED).Text);
	}

	// Stacked rows of one to four segments, with the rules for reversed and shifted rows
	[Fact]
	public void ExpandedStackedRowsOfManyLengthsDecode()
	{
		for (int n = 1; n <= 24; n += 3)
		{
			string code = "99" + "ABCDEFGHIJKLMNOPQRSTUVWXYZ".Substring(0, n);
			BarCode bc = rss(new RSSExpanded(), RSS14.FORMAT_EXPANDED_STACKED, code);
			Assert.Equal("(99)" + code.Substring(2), Sample.decode(bc, BarcodeFormat.RSS_EXPANDED).Text);
		}
	}

	// Samples 15 (RSS Limited, which ZXing.Net does not read) and 10: the modules zint draws
	[Theory]
	[InlineData(false, "0031234567890", "01010100000100100010000101110010101101101001010110000010100100101100000101")]
	[InlineData(true, "0361234567890", "010010100000000101000100000000010110101000011000111001001011110101111111110001011110011000100101")]
	public void SampleModules(bool rss14, string code, string expected)
	{
		BarCode bc = rss14 ? rss(new RSS14(), RSS14.FORMAT_REGULAR, code) : Sample.make(new RSSLimited(), code);
		using (Bitmap image = Sample.saved(bc))
		{
			Assert.Equal(expected, Sample.row(image, 25).Substring(20, expected.Length));
		}
	}

	// Samples 14 and 16: the 2D component's linkage changes the value of the linear symbol;
	// its bottom row (the last row of bars above the text) as zint draws it
	[Theory]
	[InlineData(true, "0341234567890", "17010200", "10101100111000010101111111110111000110110011100101")]
	[InlineData(false, "1311234567890", "1701061510A123456", "1011100111110101011001100010101001010110011010100001110100110010110000101")]
	public void LinkageInLinearSymbol(bool rss14, string code, string secondary, string expected)
	{
		BarCode bc = rss14 ? rss(new RSS14(), RSS14.FORMAT_STACKED, code) : Sample.make(new RSSLimited(), code);
		bc.SecondaryCode = secondary;
		using (Bitmap image = Sample.saved(bc))
		{
			int y = 0;
			while (!Sample.row(image, y).Contains("1"))
			{
				y++;
			}
			while (Sample.row(image, y + 1).Contains("1"))
			{
				y++;
			}
			Assert.Equal(expected, Sample.row(image, y).Trim('0'));
		}
	}
}
