using System;
using System.Drawing;
using System.IO;
using SELTANIA.RMaxicode;
using Xunit;
using ZXing;
using ZXing.Common;

namespace SELTANIA.RMaxicode.Tests
{
	public class MaxicodeTests
	{
		private const string GS = "\u001D";
		// ZXing.Net gives a structured-append indicator as its pad character and the code set A
		// character of the indicator's value: symbol 2 of 3 is value 1 * 8 + 2, "J".
		private const string SecondOfThree = "\uFFFCJ";

		/// <summary>
		/// Sets the control's symbol up as the program's Apply does; returns what Apply logs.
		/// </summary>
		private static string apply(RMaxicodeControl bc, int mode, int dpi, string zip, string data, string symbols, string symbol)
		{
			Maxicode m = bc.getMaxicode();
			m.setAutoResize(true);
			m.setMode(mode);
			m.setResolution(dpi);
			m.setZipCode(zip);
			m.setCountry("056");
			m.setServiceClass("999");
			m.setData(data);
			string log = null;
			try {
				m.setNumberOfCodes(Convert.ToInt16(symbols));
				m.setPositionOfCode(Convert.ToInt16(symbol));
			} catch (Exception ex) {
				log = "Applet data: " + ex.Message;
			}
			m.setRedraw(true);
			return log;
		}

		/// <summary>
		/// Saves the symbol as the program's Save does and loads the file.
		/// </summary>
		private static Bitmap save(RMaxicodeControl bc)
		{
			string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".gif");
			bc.getMaxicode().setAutoResize(false);
			Assert.Equal(0, bc.getMaxicode().saveToFile(file, "GIF"));
			Bitmap b = new Bitmap(new MemoryStream(File.ReadAllBytes(file)));
			File.Delete(file);
			return b;
		}

		private static Result read(Bitmap b)
		{
			BarcodeReader reader = new BarcodeReader();
			reader.Options.PureBarcode = true;
			reader.Options.PossibleFormats = new[] { BarcodeFormat.MAXICODE };
			using (b) {
				return reader.Decode(b);
			}
		}

		[Theory]
		[InlineData(2, "1050", "AAA", "1", "1", "2", "1050" + GS + "056" + GS + "999" + GS + "AAA")]
		// the program's defaults: a postal code with letters takes mode 3, padded to 6 characters
		[InlineData(2, "B1050", "AAA", "1", "1", "3", "B1050 " + GS + "056" + GS + "999" + GS + "AAA")]
		[InlineData(3, "ab12", "Hello World", "3", "2", "3", "AB12  " + GS + "056" + GS + "999" + GS + SecondOfThree + "Hello World")]
		// a message running from the primary into the secondary message, 12 digits packed as 9 and 3
		[InlineData(4, "", "Hello World {x} 123456789012", "1", "1", "4", "Hello World {x} 123456789012")]
		[InlineData(4, "", "AB", "3", "2", "4", SecondOfThree + "AB")]
		[InlineData(5, "", "Mixed, case; text", "1", "1", "5", "Mixed, case; text")]
		public void SavedSymbolReadsAsEntered(int mode, string zip, string data, string symbols, string symbol, string readMode, string text)
		{
			RMaxicodeControl bc = new RMaxicodeControl();
			Assert.Null(apply(bc, mode, 200, zip, data, symbols, symbol));
			Result r = read(save(bc));
			Assert.NotNull(r);
			Assert.Equal(readMode, r.ResultMetadata[ResultMetadataType.ERROR_CORRECTION_LEVEL]);
			Assert.Equal(text, r.Text);
		}

		[Theory]
		[InlineData("9", "1")]
		[InlineData("0", "1")]
		[InlineData("3", "4")]
		[InlineData("x", "1")]
		public void BadSymbolCountIsLoggedAndTheLastOneKept(string symbols, string symbol)
		{
			RMaxicodeControl bc = new RMaxicodeControl();
			apply(bc, 4, 200, "", "AB", "3", "2");
			Assert.StartsWith("Applet data: ", apply(bc, 4, 200, "", "CD", symbols, symbol));
			Assert.Equal(SecondOfThree + "CD", read(save(bc)).Text);
		}

		[Fact]
		public void Mode6ModulesAreTheStandards()
		{
			// ZXing.Net reads no mode 6. The saved symbol is sampled at the module centres as its
			// pure-barcode reader samples and set against the modules of
			// zint -b 57 --mode=6 -d 'READER PROG 123456789' --dump (30 bits a row).
			string[] dump = {
				"062F955C", "E3AE8008", "F3D0AAAC", "55555550", "00000004", "AAAAAAA8",
				"55555554", "00000008", "AAAAAAA0", "55F20150", "00788C00", "AAC046A8",
				"56800D5C", "01000800", "A84012AC", "55000158", "02800804", "A8000EA0",
				"5480095C", "01401C00", "AB600AA8", "55405D50", "006A4804", "AAB046A8",
				"55555DC8", "00000488", "AAAAAEB4", "D22B9140", "0AA2FC58", "BA0C0D88",
				"D114F198", "FC2CBDD8", "CC00A484"
			};
			RMaxicodeControl bc = new RMaxicodeControl();
			apply(bc, 6, 200, "", "READER PROG 123456789", "1", "1");
			BitMatrix bits;
			using (Bitmap b = save(bc)) {
				bits = new HybridBinarizer(new BitmapLuminanceSource(b)).BlackMatrix;
			}
			int[] rect = bits.getEnclosingRectangle();
			int width = rect[2];
			int height = rect[3];
			for (int y = 0; y < 33; y++) {
				uint row = Convert.ToUInt32(dump[y], 16);
				for (int x = 0; x < 30; x++) {
					// the finder, which has no modules, lies within 4.75 modules of the centre
					double dx = x + 0.5 + (y & 1) * 0.5 - 14.5;
					double dy = (y - 16) * 0.866;
					if (dx * dx + dy * dy < 4.75 * 4.75) continue;
					bool dark = bits[rect[0] + Math.Min((x * width + width / 2 + (y & 1) * width / 2) / 30, width - 1),
						rect[1] + Math.Min((y * height + height / 2) / 33, height - 1)];
					Assert.True(((row >> (31 - x)) & 1) == (dark ? 1 : 0), "module " + y + "," + x);
				}
			}
		}

		[Theory]
		[InlineData(200, 222, 212)]
		[InlineData(600, 665, 636)]
		public void PaintSizesTheSymbolToTheResolution(int dpi, int width, int height)
		{
			RMaxicodeControl bc = new RMaxicodeControl();
			apply(bc, 4, dpi, "", "AB", "1", "1");
			using (Bitmap b = new Bitmap(10, 10))
			using (Graphics g = Graphics.FromImage(b)) {
				bc.getMaxicode().paint(g);
			}
			Assert.Equal(new Size(width, height), bc.getMaxicode().getPreferredSize());
			Assert.Equal(new Size(width, height), bc.Size);
			Bitmap saved = save(bc);
			Assert.Equal(new Size(width, height), saved.Size);
			Assert.Equal("AB", read(saved).Text);
		}
	}
}
