/*
 * Checks the linear symbologies against ZXing.Net, or against the module pattern for the linkage
 * cases. Each symbol comes from barcode(), is saved by Sample and decoded in the one format
 * expected. The Linked subclass skips the image and calls encode directly, so linkage can be set.
 */
using System.Collections.Generic;
using System.Drawing;
using SELTANIA.RSS;
using Xunit;
using ZXing;

public class LinearTests
{
	private static BarCode barcode(int symbology, string code)
	{
		BarCode bc = new BarCode();
		bc.Symbology = symbology;
		return Sample.make(bc, code);
	}

	[Theory]
	[InlineData(BarCode.UPCE, "012000001239", BarcodeFormat.UPC_E, "01212309")]
	[InlineData(BarCode.EAN8, "12345670", BarcodeFormat.EAN_8, "12345670")]
	[InlineData(BarCode.EAN13, "3312345678903", BarcodeFormat.EAN_13, "3312345678903")]
	[InlineData(BarCode.UPCA, "31234567890", BarcodeFormat.UPC_A, "312345678906")]
	[InlineData(BarCode.EAN128, "0103212345678906", BarcodeFormat.CODE_128, "]C10103212345678906")]
	public void SamplesDecode(int symbology, string code, BarcodeFormat format, string expected)
	{
		Assert.Equal(expected, Sample.decode(barcode(symbology, code), format).Text);
	}

	[Theory]
	[InlineData(BarCode.EAN13, "331234567890", BarcodeFormat.EAN_13, "3312345678903")]
	[InlineData(BarCode.EAN8, "1234567", BarcodeFormat.EAN_8, "12345670")]
	[InlineData(BarCode.EAN13, "400638133393", BarcodeFormat.EAN_13, "4006381333931")]
	public void CheckDigitIsAdded(int symbology, string code, BarcodeFormat format, string expected)
	{
		// Worked check digit for 400638133393: weights 1,3 from the left give 89, and (10 - 89 %
		// 10) % 10 = 1.
		Assert.Equal(expected, Sample.decode(barcode(symbology, code), format).Text);
	}

	[Theory]
	[InlineData("01230000045", "01234531")]
	[InlineData("01234000005", "01234543")]
	[InlineData("01234500007", "01234572")]
	public void UpceSuppressesZeros(string upca, string expected)
	{
		// The input is a UPC-A number; the 8-digit UPC-E text that decodes is number system 0, the
		// shortened digits, and the same check digit.
		Assert.Equal(expected, Sample.decode(barcode(BarCode.UPCE, upca), BarcodeFormat.UPC_E).Text);
	}

	[Fact]
	public void UpceDrawsNothingWhenNoRuleApplies()
	{
		using (Bitmap image = Sample.saved(barcode(BarCode.UPCE, "012345678905")))
		{
			// Row 40 is past the 20-pixel top margin that Sample.make sets, so a row with no dark
			// pixel means no bars were drawn.
			Assert.DoesNotContain("1", Sample.row(image, 40));
		}
	}

	[Fact]
	public void HashIsFnc1()
	{
		Result result = Sample.decode(barcode(BarCode.EAN128, "10ABCD123456#4103898765432108"), BarcodeFormat.CODE_128);
		// With AssumeGS1 the decoder reports the leading FNC1 as ]C1 and the one from '#' as the
		// GS character.
		Assert.Equal("]C110ABCD123456\u001d4103898765432108", result.Text);
	}

	/// <summary>
	/// EAN-128 with the linkage a 2D component sets, as paint sets it.
	/// </summary>
	private class Linked : BarCode
	{
		public string row(string code, int link)
		{
			Symbology = EAN128;
			Code = code;
			linkage = link;
			List<string> rows = new List<string>();
			// rows is fresh, so the linear row is rows[0].
			encode(rows, new List<int>());
			return rows[0];
		}
	}

	// The linkage character, check character and stop as zint draws them (code set C or B at the end)
	[Theory]
	[InlineData("0193812345678901", 1, "11101011110111010111101100011101011")]
	[InlineData("0193812345678901", 2, "10111101110111101101101100011101011")]
	[InlineData("10ABC", 1, "10111011110110111010001100011101011")]
	[InlineData("10ABC", 2, "11101011110100101100001100011101011")]
	public void Ean128LinkageCharacter(string code, int linkage, string end)
	{
		// The 35 modules are the linkage character (11), check character (11) and stop (13).
		Assert.EndsWith(end, new Linked().row(code, linkage));
	}
}
