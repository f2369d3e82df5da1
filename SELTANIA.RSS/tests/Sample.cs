using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using SELTANIA.RSS;
using Xunit;
using ZXing;

// Mono's text drawing (libgdiplus and pango) is not safe across threads: the test classes,
// which all paint text, run one after another.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// Sets up a barcode as the example program does and reads back what it saves.
/// </summary>
internal static class Sample
{
	/// <summary>
	/// The program's margins and control size, and the Code given.
	/// </summary>
	public static BarCode make(BarCode bc, string code)
	{
		bc.Code = code;
		bc.LeftMargin = 20;
		bc.TopMargin = 20;
		bc.Size = new Size(300, 300);
		return bc;
	}

	/// <summary>
	/// The image saveToFile writes (PNG, so no colour is lost).
	/// </summary>
	public static Bitmap saved(BarCode bc)
	{
		string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".png");
		Assert.Equal(0, bc.saveToFile(file, "PNG"));
		Bitmap image = new Bitmap(new MemoryStream(File.ReadAllBytes(file)));
		File.Delete(file);
		return image;
	}

	/// <summary>
	/// Decodes the saved image with ZXing.Net, scaled up three times with a quiet zone around it.
	/// </summary>
	public static Result decode(BarCode bc, BarcodeFormat format)
	{
		using (Bitmap image = saved(bc))
		using (Bitmap large = new Bitmap(image.Width * 3 + 120, image.Height * 3 + 120))
		{
			using (Graphics g = Graphics.FromImage(large))
			{
				g.Clear(Color.White);
				g.InterpolationMode = InterpolationMode.NearestNeighbor;
				g.PixelOffsetMode = PixelOffsetMode.Half;
				g.DrawImage(image, 60, 60, image.Width * 3, image.Height * 3);
			}
			BarcodeReader reader = new BarcodeReader();
			reader.Options.TryHarder = true;
			reader.Options.AssumeGS1 = format == BarcodeFormat.CODE_128;
			reader.Options.PossibleFormats = new[] { format };
			Result result = reader.Decode(large);
			Assert.NotNull(result);
			Assert.Equal(format, result.BarcodeFormat);
			return result;
		}
	}

	/// <summary>
	/// The pixels of row y of an image, '1' dark and '0' light.
	/// </summary>
	public static string row(Bitmap image, int y)
	{
		char[] modules = new char[image.Width];
		for (int x = 0; x < image.Width; x++)
		{
			modules[x] = image.GetPixel(x, y).GetBrightness() < 0.5 ? '1' : '0';
		}
		return new string(modules);
	}
}
