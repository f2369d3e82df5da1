using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace SELTANIA.RMaxicode
{
	/// <summary>
	/// A MaxiCode symbol (ISO/IEC 16023): it encodes the values set on it and paints the 33 rows
	/// of hexagons with the central finder. The control that shows it is resized with it.
	/// </summary>
	public class Maxicode
	{
		// Code sets A to E, one character for each value 0 to 63. '\uFFFF' stands for the
		// values that are no character (ECI, pad, numeric shift, shifts and latches).
		private const char X = '\uFFFF';
		private static readonly string[] sets = {
			"\rABCDEFGHIJKLMNOPQRSTUVWXYZ" + X + "\u001C\u001D\u001E" + X + " " + X
				+ "\"#$%&'()*+,-./0123456789:" + X + X + X + X + X,
			"`abcdefghijklmnopqrstuvwxyz" + X + "\u001C\u001D\u001E" + X + "{" + X
				+ "}~\u007F;<=>?[\\]^_ ,./:@!|" + X + X + X + X + X + X + X + X + X,
			"\u00C0\u00C1\u00C2\u00C3\u00C4\u00C5\u00C6\u00C7\u00C8\u00C9\u00CA\u00CB\u00CC\u00CD"
				+ "\u00CE\u00CF\u00D0\u00D1\u00D2\u00D3\u00D4\u00D5\u00D6\u00D7\u00D8\u00D9\u00DA"
				+ X + "\u001C\u001D\u001E" + X
				+ "\u00DB\u00DC\u00DD\u00DE\u00DF\u00AA\u00AC\u00B1\u00B2\u00B3\u00B5\u00B9\u00BA\u00BC\u00BD\u00BE"
				+ "\u0080\u0081\u0082\u0083\u0084\u0085\u0086\u0087\u0088\u0089" + X + " " + X + X + X + X,
			"\u00E0\u00E1\u00E2\u00E3\u00E4\u00E5\u00E6\u00E7\u00E8\u00E9\u00EA\u00EB\u00EC\u00ED"
				+ "\u00EE\u00EF\u00F0\u00F1\u00F2\u00F3\u00F4\u00F5\u00F6\u00F7\u00F8\u00F9\u00FA"
				+ X + "\u001C\u001D\u001E" + X
				+ "\u00FB\u00FC\u00FD\u00FE\u00FF\u00A1\u00A8\u00AB\u00AF\u00B0\u00B4\u00B7\u00B8\u00BB\u00BF"
				+ "\u008A\u008B\u008C\u008D\u008E\u008F\u0090\u0091\u0092\u0093\u0094" + X + " " + X + X + X + X,
			"\u0000\u0001\u0002\u0003\u0004\u0005\u0006\u0007\u0008\u0009\n\u000B\u000C\r"
				+ "\u000E\u000F\u0010\u0011\u0012\u0013\u0014\u0015\u0016\u0017\u0018\u0019\u001A"
				+ X + X + X + "\u001B" + X + "\u001C\u001D\u001E"
				+ "\u001F\u009F\u00A0\u00A2\u00A3\u00A4\u00A5\u00A6\u00A7\u00A9\u00AD\u00AE\u00B6"
				+ "\u0095\u0096\u0097\u0098\u0099\u009A\u009B\u009C\u009D\u009E" + X + " " + X + X + X + X
		};

		// Code set values used by the encoder
		private const int NS = 31;	// numeric shift: the next 5 codewords hold 9 digits
		private const int PAD = 33;
		private const int SHIFT = 59;	// shift to the other of code sets A and B
		private const int LATCH = 63;	// latch to the other of code sets A and B

		// The module map of the standard: the bit each of the 33 x 30 modules carries, numbered
		// from the first codeword's most significant bit. -1 is an orientation module that is
		// always dark, -2 one that is always light, -3 no module (the finder's area and the end
		// of the odd rows).
		private static readonly short[] map = {
			121,120,127,126,133,132,139,138,145,144,151,150,157,156,163,162,169,168,175,174,181,180,187,186,193,192,199,198,-1,-1,
			123,122,129,128,135,134,141,140,147,146,153,152,159,158,165,164,171,170,177,176,183,182,189,188,195,194,201,200,816,-3,
			125,124,131,130,137,136,143,142,149,148,155,154,161,160,167,166,173,172,179,178,185,184,191,190,197,196,203,202,818,817,
			283,282,277,276,271,270,265,264,259,258,253,252,247,246,241,240,235,234,229,228,223,222,217,216,211,210,205,204,819,-3,
			285,284,279,278,273,272,267,266,261,260,255,254,249,248,243,242,237,236,231,230,225,224,219,218,213,212,207,206,821,820,
			287,286,281,280,275,274,269,268,263,262,257,256,251,250,245,244,239,238,233,232,227,226,221,220,215,214,209,208,822,-3,
			289,288,295,294,301,300,307,306,313,312,319,318,325,324,331,330,337,336,343,342,349,348,355,354,361,360,367,366,824,823,
			291,290,297,296,303,302,309,308,315,314,321,320,327,326,333,332,339,338,345,344,351,350,357,356,363,362,369,368,825,-3,
			293,292,299,298,305,304,311,310,317,316,323,322,329,328,335,334,341,340,347,346,353,352,359,358,365,364,371,370,827,826,
			409,408,403,402,397,396,391,390,79,78,-1,-1,13,12,37,36,2,-2,44,43,109,108,385,384,379,378,373,372,828,-3,
			411,410,405,404,399,398,393,392,81,80,40,-1,15,14,39,38,3,-2,-2,45,111,110,387,386,381,380,375,374,830,829,
			413,412,407,406,401,400,395,394,83,82,41,-3,-3,-3,-3,-3,5,4,47,46,113,112,389,388,383,382,377,376,831,-3,
			415,414,421,420,427,426,103,102,55,54,16,-3,-3,-3,-3,-3,-3,-3,20,19,85,84,433,432,439,438,445,444,833,832,
			417,416,423,422,429,428,105,104,57,56,-3,-3,-3,-3,-3,-3,-3,-3,22,21,87,86,435,434,441,440,447,446,834,-3,
			419,418,425,424,431,430,107,106,59,58,-3,-3,-3,-3,-3,-3,-3,-3,-3,23,89,88,437,436,443,442,449,448,836,835,
			481,480,475,474,469,468,48,-1,30,-3,-3,-3,-3,-3,-3,-3,-3,-3,-3,0,53,52,463,462,457,456,451,450,837,-3,
			483,482,477,476,471,470,49,-2,-1,-3,-3,-3,-3,-3,-3,-3,-3,-3,-3,-3,-1,-2,465,464,459,458,453,452,839,838,
			485,484,479,478,473,472,51,50,31,-3,-3,-3,-3,-3,-3,-3,-3,-3,-3,1,-1,42,467,466,461,460,455,454,840,-3,
			487,486,493,492,499,498,97,96,61,60,-3,-3,-3,-3,-3,-3,-3,-3,-3,26,91,90,505,504,511,510,517,516,842,841,
			489,488,495,494,501,500,99,98,63,62,-3,-3,-3,-3,-3,-3,-3,-3,28,27,93,92,507,506,513,512,519,518,843,-3,
			491,490,497,496,503,502,101,100,65,64,17,-3,-3,-3,-3,-3,-3,-3,18,29,95,94,509,508,515,514,521,520,845,844,
			559,558,553,552,547,546,541,540,73,72,32,-3,-3,-3,-3,-3,-3,10,67,66,115,114,535,534,529,528,523,522,846,-3,
			561,560,555,554,549,548,543,542,75,74,-1,-2,7,6,35,34,11,-1,69,68,117,116,537,536,531,530,525,524,848,847,
			563,562,557,556,551,550,545,544,77,76,-1,33,9,8,25,24,-2,-1,71,70,119,118,539,538,533,532,527,526,849,-3,
			565,564,571,570,577,576,583,582,589,588,595,594,601,600,607,606,613,612,619,618,625,624,631,630,637,636,643,642,851,850,
			567,566,573,572,579,578,585,584,591,590,597,596,603,602,609,608,615,614,621,620,627,626,633,632,639,638,645,644,852,-3,
			569,568,575,574,581,580,587,586,593,592,599,598,605,604,611,610,617,616,623,622,629,628,635,634,641,640,647,646,854,853,
			727,726,721,720,715,714,709,708,703,702,697,696,691,690,685,684,679,678,673,672,667,666,661,660,655,654,649,648,855,-3,
			729,728,723,722,717,716,711,710,705,704,699,698,693,692,687,686,681,680,675,674,669,668,663,662,657,656,651,650,857,856,
			731,730,725,724,719,718,713,712,707,706,701,700,695,694,689,688,683,682,677,676,671,670,665,664,659,658,653,652,858,-3,
			733,732,739,738,745,744,751,750,757,756,763,762,769,768,775,774,781,780,787,786,793,792,799,798,805,804,811,810,860,859,
			735,734,741,740,747,746,753,752,759,758,765,764,771,770,777,776,783,782,789,788,795,794,801,800,807,806,813,812,861,-3,
			737,736,743,742,749,748,755,754,761,760,767,766,773,772,779,778,785,784,791,790,797,796,803,802,809,808,815,814,863,862
		};

		private Control owner;
		private int mode = 2;
		private int resolution = 200;
		private string zipCode = "B1050";
		private int country = 56;
		private int serviceClass = 999;
		private string data = "AAA";
		private int numberOfCodes = 1;
		private int positionOfCode = 1;
		private bool redraw = true;
		private bool autoResize = true;
		private Size size;
		private int[] codewords;	// the 144 codewords of the symbol last encoded

		public Maxicode(Control owner)
		{
			this.owner = owner;
			size = getPreferredSize();
		}

		/// <summary>
		/// Mode 2 to 6. Mode 2 takes mode 3 for a postal code that is not all digits.
		/// </summary>
		public void setMode(int m)
		{
			mode = m;
		}

		/// <summary>
		/// The printer resolution in dots per inch; it sets the preferred size. With auto resize
		/// on the symbol takes that size at once, as the program prints before any repaint.
		/// </summary>
		public void setResolution(int dpi)
		{
			resolution = dpi;
			if (autoResize) size = getPreferredSize();
		}

		public int getResolution()
		{
			return resolution;
		}

		public void setZipCode(string s)
		{
			zipCode = s;
		}

		public void setCountry(string s)
		{
			country = int.Parse(s);
		}

		public void setServiceClass(string s)
		{
			serviceClass = int.Parse(s);
		}

		public void setData(string s)
		{
			data = s;
		}

		/// <summary>
		/// The number of symbols of a structured append, 1 to 8.
		/// </summary>
		public void setNumberOfCodes(int n)
		{
			if (n < 1 || n > 8) throw new ArgumentOutOfRangeException("n", "number of symbols must be 1 to 8");
			numberOfCodes = n;
		}

		/// <summary>
		/// The position of this symbol in a structured append, 1 to the number of symbols.
		/// </summary>
		public void setPositionOfCode(int p)
		{
			if (p < 1 || p > numberOfCodes) throw new ArgumentOutOfRangeException("p", "symbol position must be 1 to " + numberOfCodes);
			positionOfCode = p;
		}

		/// <summary>
		/// True makes the next paint encode the current values.
		/// </summary>
		public void setRedraw(bool b)
		{
			redraw = b;
		}

		/// <summary>
		/// True makes a paint give the symbol and its control the preferred size.
		/// </summary>
		public void setAutoResize(bool b)
		{
			autoResize = b;
		}

		/// <summary>
		/// The nominal 28.14 mm x 26.91 mm of the symbol at the resolution, in pixels.
		/// </summary>
		public Size getPreferredSize()
		{
			return new Size((int)Math.Round(28.14 * resolution / 25.4), (int)Math.Round(26.91 * resolution / 25.4));
		}

		/// <summary>
		/// Paints the symbol at the top left of g, at the symbol's size.
		/// </summary>
		public void paint(Graphics g)
		{
			if (autoResize) {
				size = getPreferredSize();
				if (owner.Size != size) {
					owner.Size = size;
					owner.Invalidate();
				}
			}
			if (redraw || codewords == null) {
				codewords = encode();
				redraw = false;
			}
			g.SmoothingMode = SmoothingMode.AntiAlias;
			g.FillRectangle(Brushes.White, 0, 0, size.Width, size.Height);
			// 30 columns of hexagons across; rows overlap by a quarter of a hexagon's height. Each
			// hexagon is drawn a tenth smaller than its place to leave a light gap around it.
			float w = size.Width / 30f;
			float h = w * 2 / (float)Math.Sqrt(3);
			float pitch = (size.Height - h) / 32;
			float hw = w * 0.45f;
			float hh = h * 0.45f;
			for (int row = 0; row < 33; row++) {
				for (int col = 0; col < 30; col++) {
					int bit = map[row * 30 + col];
					if (bit == -1 || (bit >= 0 && (codewords[bit / 6] & (32 >> (bit % 6))) != 0)) {
						float x = (col + 0.5f + (row & 1) * 0.5f) * w;
						float y = h / 2 + row * pitch;
						g.FillPolygon(Brushes.Black, new PointF[] {
							new PointF(x, y - hh), new PointF(x + hw, y - hh / 2), new PointF(x + hw, y + hh / 2),
							new PointF(x, y + hh), new PointF(x - hw, y + hh / 2), new PointF(x - hw, y - hh / 2)
						});
					}
				}
			}
			// The finder: three dark rings around a light centre, on the centre of row 16, column 14.
			// The rings are 0.78 module wide and the light centre has a radius of 0.59 module.
			float cx = 14.5f * w;
			float cy = h / 2 + 16 * pitch;
			for (int i = 6; i > 0; i--) {
				float r = (0.59f + (i - 1) * 0.78f) * w;
				g.FillEllipse(i % 2 == 0 ? Brushes.Black : Brushes.White, cx - r, cy - r, 2 * r, 2 * r);
			}
		}

		/// <summary>
		/// Paints the symbol at its size into a bitmap and writes it as "GIF", "PNG" or "JPEG".
		/// Returns 0, or 1 when it could not be written.
		/// </summary>
		public int saveToFile(string file, string format)
		{
			try {
				using (Bitmap bitmap = new Bitmap(size.Width, size.Height))
				using (Graphics g = Graphics.FromImage(bitmap)) {
					paint(g);
					if (format == "JPEG") bitmap.Save(file, ImageFormat.Jpeg);
					if (format == "GIF") bitmap.Save(file, ImageFormat.Gif);
					if (format == "PNG") bitmap.Save(file, ImageFormat.Png);
				}
				return 0;
			} catch (Exception) {
				return 1;
			}
		}

		/// <summary>
		/// The 144 codewords: the primary message (10 data, 10 check) then the secondary one,
		/// its data and check codewords split into two interleaved blocks.
		/// </summary>
		private int[] encode()
		{
			List<int> message = new List<int>();
			if (numberOfCodes > 1) {
				// structured append: pad, then position and count less one in 3 bits each
				message.Add(PAD);
				message.Add((positionOfCode - 1) << 3 | (numberOfCodes - 1));
			}
			message.AddRange(encodeText(data));

			int[] cw = new int[144];
			int m = mode;
			bool numeric = zipCode.Length <= 9;
			foreach (char c in zipCode) if (c < '0' || c > '9') numeric = false;
			if (m == 2 && !numeric) m = 3;
			int secondaryData = m == 5 ? 68 : 84;
			int start;
			if (m == 2 || m == 3) {
				// the structured carrier message: postal code, country and service class
				long v;
				if (m == 2) {
					v = (long)zipCode.Length << 30 | (zipCode.Length > 0 ? long.Parse(zipCode) : 0);
				} else {
					v = 0;
					string zip = zipCode.ToUpper().PadRight(6).Substring(0, 6);
					foreach (char c in zip) {
						int k = sets[0].IndexOf(c);
						v = v << 6 | (long)(k < 0 ? 32 : k);
					}
				}
				cw[0] = (int)(v & 3) << 4 | m;
				for (int i = 1; i < 6; i++) cw[i] = (int)(v >> (6 * i - 4)) & 63;
				cw[6] = (int)(v >> 32) & 15 | (country & 3) << 4;
				cw[7] = (country >> 2) & 63;
				cw[8] = (country >> 8) & 3 | (serviceClass & 15) << 2;
				cw[9] = (serviceClass >> 4) & 63;
				start = 0;
			} else {
				// the message starts in the primary message, after the mode
				cw[0] = m;
				for (int i = 1; i < 10; i++) cw[i] = i - 1 < message.Count ? message[i - 1] : PAD;
				start = 9;
			}
			for (int i = 0; i < secondaryData; i++) {
				cw[20 + i] = start + i < message.Count ? message[start + i] : PAD;
			}

			int[] check = reedSolomon(cw, 0, 1, 10, 10);
			Array.Copy(check, 0, cw, 10, 10);
			int checkCount = (144 - 20 - secondaryData) / 2;
			for (int block = 0; block < 2; block++) {
				check = reedSolomon(cw, 20 + block, 2, secondaryData / 2, checkCount);
				for (int i = 0; i < checkCount; i++) cw[20 + secondaryData + block + 2 * i] = check[i];
			}
			return cw;
		}

		/// <summary>
		/// The code set values of the text. It starts in code set A, shifts or latches between
		/// A and B, shifts to C, D and E for one character and packs runs of 9 digits.
		/// </summary>
		private static List<int> encodeText(string text)
		{
			List<int> cw = new List<int>();
			int set = 0;
			for (int i = 0; i < text.Length; i++) {
				int digits = 0;
				while (i + digits < text.Length && digits < 9 && text[i + digits] >= '0' && text[i + digits] <= '9') digits++;
				if (digits == 9) {
					int n = int.Parse(text.Substring(i, 9));
					cw.Add(NS);
					for (int k = 24; k >= 0; k -= 6) cw.Add((n >> k) & 63);
					i += 8;
					continue;
				}
				char c = text[i];
				int v = sets[set].IndexOf(c);
				if (v >= 0) {
					cw.Add(v);
					continue;
				}
				int other = 1 - set;
				v = sets[other].IndexOf(c);
				if (v >= 0) {
					// latch when the next character also needs the other set, else shift for this one
					bool latch = i + 1 < text.Length && sets[set].IndexOf(text[i + 1]) < 0 && sets[other].IndexOf(text[i + 1]) >= 0;
					cw.Add(latch ? LATCH : SHIFT);
					if (latch) set = other;
					cw.Add(v);
					continue;
				}
				for (int s = 2; s < 5; s++) {
					v = sets[s].IndexOf(c);
					if (v >= 0) {
						// shift C, D and E are 60, 61 and 62 in both A and B
						cw.Add(58 + s);
						cw.Add(v);
						break;
					}
				}
			}
			return cw;
		}

		/// <summary>
		/// The check codewords over GF(64) (prime polynomial x^6 + x + 1, generator roots
		/// a^1 to a^count) of the n codewords at start, start + step, ...
		/// </summary>
		private static int[] reedSolomon(int[] cw, int start, int step, int n, int count)
		{
			int[] exp = new int[63];
			int[] log = new int[64];
			for (int i = 0, x = 1; i < 63; i++) {
				exp[i] = x;
				log[x] = i;
				x <<= 1;
				if (x >= 64) x ^= 0x43;
			}
			Func<int, int, int> mul = (a, b) => a == 0 || b == 0 ? 0 : exp[(log[a] + log[b]) % 63];
			// the generator polynomial, g[j] the coefficient of x^j
			int[] g = new int[count + 1];
			g[0] = 1;
			for (int i = 1; i <= count; i++) {
				for (int j = i; j > 0; j--) g[j] = g[j - 1] ^ mul(g[j], exp[i]);
				g[0] = mul(g[0], exp[i]);
			}
			int[] r = new int[count];
			for (int k = 0; k < n; k++) {
				int f = cw[start + k * step] ^ r[count - 1];
				for (int j = count - 1; j > 0; j--) r[j] = r[j - 1] ^ mul(f, g[j]);
				r[0] = mul(f, g[0]);
			}
			int[] check = new int[count];
			for (int i = 0; i < count; i++) check[i] = r[count - 1 - i];
			return check;
		}
	}
}
