/*
 * A Windows Forms test program for RMaxicodeControl that copies the form's fields into the
 * control's maxicode object and then repaints, prints or saves the symbol. Apply and Print both
 * run applyData first, so they use the current field values, while Save uses whatever values were
 * last applied. Printing paints the symbol into a bitmap at its preferred pixel size, then scales
 * that bitmap to the printer's DPI on the page.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Printing;
using SELTANIA.RMaxicode;

namespace SELTANIA.RMaxicode
{
	public class RMaxicodeTest: Form
	{
		/// <summary>
		/// Replaced with a new document each time Print is clicked.
		/// </summary>
		private System.Drawing.Printing.PrintDocument printDocument1;
		private System.Windows.Forms.Label label;
		private System.Windows.Forms.Button printButton;
		private System.Windows.Forms.ComboBox modeCombo;
		/// <summary>
		/// The only barcode control on the form; every handler reads and writes its settings
		/// through getMaxicode(), and the form keeps no copy of them.
		/// </summary>
		private RMaxicodeControl bc;

		
		private Button applyButton;
		private TextBox textSymbols;
		private TextBox textSymbol;
		private Button exitButton;
		private TextBox serviceClassText;
		private Button saveButton;
		private ComboBox resCombo;
		private TextBox postalCodeText;
		private Label label3;
		private Label label2;
		private Label label7;
		private Label label6;
		private Label label5;
		private Label label4;
		private TextBox countryText;
		private TextBox dataText;
		private Label label8;
		
		
		public RMaxicodeTest()
		{
			InitializeComponent();
		}
		
		/// <summary>
		/// Application.Run blocks until the form closes, so Exit's Close ends the program.
		/// </summary>
		public static void Main(string[] args)
		{
			System.Windows.Forms.Application.Run(new RMaxicodeTest());
		}
		/// <summary>
		/// Setting SelectedIndex to 0 on both combos replaces their "comboBox" text with the first
		/// item, so an untouched form applies mode 2 at 200 dpi.
		/// </summary>
		private void InitializeComponent()
		{
			this.label8 = new System.Windows.Forms.Label();
			this.dataText = new System.Windows.Forms.TextBox();
			this.countryText = new System.Windows.Forms.TextBox();
			this.label4 = new System.Windows.Forms.Label();
			this.label5 = new System.Windows.Forms.Label();
			this.label6 = new System.Windows.Forms.Label();
			this.label7 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.postalCodeText = new System.Windows.Forms.TextBox();
			this.resCombo = new System.Windows.Forms.ComboBox();
			this.saveButton = new System.Windows.Forms.Button();
			this.serviceClassText = new System.Windows.Forms.TextBox();
			this.exitButton = new System.Windows.Forms.Button();
			this.textSymbol = new System.Windows.Forms.TextBox();
			this.textSymbols = new System.Windows.Forms.TextBox();
			this.applyButton = new System.Windows.Forms.Button();
			this.bc = new SELTANIA.RMaxicode.RMaxicodeControl();
			this.modeCombo = new System.Windows.Forms.ComboBox();
			this.printButton = new System.Windows.Forms.Button();
			this.label = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// label8
			// 
			this.label8.Location = new System.Drawing.Point(176, 224);
			this.label8.Name = "label8";
			this.label8.Size = new System.Drawing.Size(96, 16);
			this.label8.TabIndex = 21;
			this.label8.Text = "Printer Resolution";
			// 
			// dataText
			// 
			this.dataText.Location = new System.Drawing.Point(64, 352);
			this.dataText.Name = "textData";
			this.dataText.Size = new System.Drawing.Size(320, 20);
			this.dataText.TabIndex = 5;
			this.dataText.Text = "AAA";
			// 
			// countryText
			// 
			this.countryText.Location = new System.Drawing.Point(288, 320);
			this.countryText.Name = "textCountry";
			this.countryText.Size = new System.Drawing.Size(96, 20);
			this.countryText.TabIndex = 12;
			this.countryText.Text = "056";
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(192, 288);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(96, 23);
			this.label4.TabIndex = 11;
			this.label4.Text = "Postal Code";
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(192, 320);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(96, 23);
			this.label5.TabIndex = 10;
			this.label5.Text = "Country";
			// 
			// label6
			// 
			this.label6.Location = new System.Drawing.Point(192, 256);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(96, 23);
			this.label6.TabIndex = 15;
			this.label6.Text = "Service Class";
			// 
			// label7
			// 
			this.label7.Location = new System.Drawing.Point(16, 224);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(48, 23);
			this.label7.TabIndex = 20;
			this.label7.Text = "Mode";
			this.label7.Click += new System.EventHandler(this.Label7Click);
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(16, 320);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(96, 23);
			this.label2.TabIndex = 6;
			this.label2.Text = "Num. of Symbols";
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(16, 288);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(96, 23);
			this.label3.TabIndex = 7;
			this.label3.Text = "Symbol";
			// 
			// postalCodeText
			// 
			this.postalCodeText.Location = new System.Drawing.Point(288, 288);
			this.postalCodeText.Name = "textPostalCode";
			this.postalCodeText.Size = new System.Drawing.Size(96, 20);
			this.postalCodeText.TabIndex = 13;
			this.postalCodeText.Text = "B1050";
			// 
			// resCombo
			// 
			this.resCombo.Items.AddRange(new object[] {
			"200",
			"300",
			"400",
			"500",
			"600"});
			this.resCombo.Location = new System.Drawing.Point(288, 224);
			this.resCombo.Name = "comboResolution";
			this.resCombo.Size = new System.Drawing.Size(96, 21);
			this.resCombo.TabIndex = 19;
			this.resCombo.Text = "comboBox";
			this.resCombo.SelectedIndex = 0;
			// 
			// saveButton
			// 
			this.saveButton.Location = new System.Drawing.Point(224, 384);
			this.saveButton.Name = "btnSave";
			this.saveButton.Size = new System.Drawing.Size(64, 32);
			this.saveButton.TabIndex = 2;
			this.saveButton.Text = "Save";
			this.saveButton.Click += new System.EventHandler(this.BtnSaveClick);
			// 
			// serviceClassText
			// 
			this.serviceClassText.Location = new System.Drawing.Point(288, 256);
			this.serviceClassText.Name = "textServiceClass";
			this.serviceClassText.Size = new System.Drawing.Size(96, 20);
			this.serviceClassText.TabIndex = 17;
			this.serviceClassText.Text = "999";
			// 
			// exitButton
			// 
			this.exitButton.Location = new System.Drawing.Point(320, 384);
			this.exitButton.Name = "btnExit";
			this.exitButton.Size = new System.Drawing.Size(64, 32);
			this.exitButton.TabIndex = 1;
			this.exitButton.Text = "Exit";
			this.exitButton.Click += new System.EventHandler(this.BtnExitClick);
			// 
			// textSymbol
			// 
			this.textSymbol.Location = new System.Drawing.Point(128, 288);
			this.textSymbol.Name = "textSymbol";
			this.textSymbol.Size = new System.Drawing.Size(32, 20);
			this.textSymbol.TabIndex = 9;
			this.textSymbol.Text = "1";
			// 
			// textSymbols
			// 
			this.textSymbols.Location = new System.Drawing.Point(128, 320);
			this.textSymbols.Name = "textSymbols";
			this.textSymbols.Size = new System.Drawing.Size(32, 20);
			this.textSymbols.TabIndex = 8;
			this.textSymbols.Text = "1";
			// 
			// applyButton
			// 
			this.applyButton.Location = new System.Drawing.Point(32, 384);
			this.applyButton.Name = "btnApply";
			this.applyButton.Size = new System.Drawing.Size(64, 32);
			this.applyButton.TabIndex = 0;
			this.applyButton.Text = "Apply";
			this.applyButton.Click += new System.EventHandler(this.BtnApplyClick);
			// 
			// bc
			// 
			this.bc.Location = new System.Drawing.Point(16, 16);
			this.bc.Name = "bc";
			this.bc.Size = new System.Drawing.Size(384, 192);
			this.bc.TabIndex = 22;
			// 
			// modeCombo
			// 
			this.modeCombo.Items.AddRange(new object[] {
			"2",
			"3",
			"4",
			"5",
			"6"});
			this.modeCombo.Location = new System.Drawing.Point(80, 224);
			this.modeCombo.Name = "comboMode";
			this.modeCombo.Size = new System.Drawing.Size(80, 21);
			this.modeCombo.TabIndex = 18;
			this.modeCombo.Text = "comboBox";
			this.modeCombo.SelectedIndex = 0;
			// 
			// printButton
			// 
			this.printButton.Location = new System.Drawing.Point(128, 384);
			this.printButton.Name = "btnPrint";
			this.printButton.Size = new System.Drawing.Size(64, 32);
			this.printButton.TabIndex = 3;
			this.printButton.Text = "Print";
			this.printButton.Click += new System.EventHandler(this.BtnPrintClick);
			// 
			// label
			// 
			this.label.Location = new System.Drawing.Point(16, 352);
			this.label.Name = "label";
			this.label.Size = new System.Drawing.Size(32, 16);
			this.label.TabIndex = 4;
			this.label.Text = "Data";
			// 
			// RMaxicodeTest
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(408, 430);
			this.Controls.Add(this.bc);
			this.Controls.Add(this.label8);
			this.Controls.Add(this.label7);
			this.Controls.Add(this.resCombo);
			this.Controls.Add(this.modeCombo);
			this.Controls.Add(this.serviceClassText);
			this.Controls.Add(this.label6);
			this.Controls.Add(this.postalCodeText);
			this.Controls.Add(this.countryText);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.label5);
			this.Controls.Add(this.textSymbol);
			this.Controls.Add(this.textSymbols);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.dataText);
			this.Controls.Add(this.label);
			this.Controls.Add(this.printButton);
			this.Controls.Add(this.saveButton);
			this.Controls.Add(this.exitButton);
			this.Controls.Add(this.applyButton);
			this.Name = "RMaxicodeTest";
			this.Text = "Maxicode Sample Program";
			this.ResumeLayout(false);
		}
		/// <summary>
		/// Wired to label7's Click but does nothing.
		/// </summary>
		void Label7Click(object sender, System.EventArgs e)
		{
		}
		
		void BtnApplyClick(object sender, System.EventArgs e)
		{
			// applyData sets redraw, and Refresh repaints the control with the new values.
			applyData();
	        

	        this.Refresh();
		}
		void BtnPrintClick(object sender, System.EventArgs e)
		{
			
			applyData();
	        // A new PrintDocument is created on each print, so the PrintPage handler is attached
	        // only once per document.
	        printDocument1 = new System.Drawing.Printing.PrintDocument();
	
	        this.printDocument1.PrintPage += new PrintPageEventHandler(printDocument1_PrintPage);
	        // Logged so it can be compared against the resolutions the loop lists below.
	        Console.WriteLine("Trying to set printer resolution "+ bc.getMaxicode().getResolution());
	
	        for (int i = 0; i < printDocument1.PrinterSettings.PrinterResolutions.Count; i++) {
	            PrinterResolution r = printDocument1.PrinterSettings.PrinterResolutions[i];
	            Console.WriteLine("Resolution listed " + printDocument1.PrinterSettings.PrinterResolutions[i].X + " x " + printDocument1.PrinterSettings.PrinterResolutions[i].Y);
	            // Only an exact X and Y match is used; if none is listed, the printer's default
	            // resolution stays in effect.
	            if (r.X == bc.getMaxicode().getResolution() && r.Y == bc.getMaxicode().getResolution()) {
	                Console.WriteLine("Resolution Found");
	                printDocument1.DefaultPageSettings.PrinterResolution = r;
	                break;
	            }
	        }
	        // PrintPage never sets HasMorePages, so exactly one page is printed.
	        this.printDocument1.Print();
		}
		
		
		private void printDocument1_PrintPage(object sender, System.Drawing.Printing.PrintPageEventArgs e)
		{
			Graphics graphics = e.Graphics;
			// The bitmap is sized in device pixels from the preferred size, independent of the
			// printer's DPI.
			Bitmap bitmap = new Bitmap(bc.getMaxicode().getPreferredSize().Width,bc.getMaxicode().getPreferredSize().Height);
			Graphics bmpGraphics = Graphics.FromImage(bitmap); 

            // PrintPage graphics default to GraphicsUnit.Display (hundredths of an inch), so
            // pixels are divided by device DPI and times 100; e.g. 600 px at 600 dpi gives 100
            // units, one inch.
            int destWidth = (int)(bc.getMaxicode().getPreferredSize().Width * 100 / e.Graphics.DpiX);
            int destHeight = (int)(bc.getMaxicode().getPreferredSize().Height * 100 / e.Graphics.DpiY);
			
            Console.WriteLine("Actual printer resolution: " + e.PageSettings.PrinterResolution.X);
            Console.WriteLine("Actual graphics resolution: " + e.Graphics.DpiX);
            Console.WriteLine("Page width is: " + e.PageBounds.Width);
            Console.WriteLine("Page unit: " + graphics.PageUnit);
            Console.WriteLine("Page scale: " + graphics.PageScale);
            Console.WriteLine("Destination: " + destWidth + "," + destHeight);

			// Draw barcode to bitmap (don't change image dimension)
			bc.getMaxicode().setAutoResize(false);
			bc.getMaxicode().paint(bmpGraphics);
			// Restores the same auto-resize state that applyData sets, so the on-screen control
			// keeps resizing after a print.
			bc.getMaxicode().setAutoResize(true);
            // Draw the Bitmap to the printer graphics (in order to scale)
            graphics.DrawImage(bitmap, new Rectangle(0, 0, destWidth, destHeight));
			// Both are disposed only after DrawImage, which still reads the bitmap.
			bmpGraphics.Dispose();
			bitmap.Dispose();
			
		}
		
		void BtnSaveClick(object sender, System.EventArgs e)
		{
			// Save as gif
			bc.getMaxicode().setAutoResize(false);
			// applyData is not called, so edits not yet applied are not saved; auto-resize stays
			// off until the next Apply or Print. The relative path resolves against the current
			// working directory.
			bc.getMaxicode().saveToFile("maxicode.gif","GIF");
			MessageBox.Show("Barcode saved to maxicode.gif");
		}
		
		void BtnExitClick(object sender, System.EventArgs e)
		{
			this.Hide();
			this.Close();
		}
		void applyData()
		{
			// Auto-resize is switched on before the setters run.
			bc.getMaxicode().setAutoResize(true);
	        // Mode items start at "2", so index 0 maps to mode 2 and index 4 to mode 6; keep this
	        // offset in step with the list.
	        bc.getMaxicode().setMode(modeCombo.SelectedIndex + 2);
	        // Resolution items run 200 to 600 in steps of 100, so index 0 gives 200 and index 4
	        // gives 600.
	        bc.getMaxicode().setResolution((resCombo.SelectedIndex + 2) * 100);
	        // The four text fields are passed through exactly as typed, with no checks here.
	        bc.getMaxicode().setZipCode(postalCodeText.Text);
	        bc.getMaxicode().setCountry(countryText.Text);
	        bc.getMaxicode().setServiceClass(serviceClassText.Text);
	        bc.getMaxicode().setData(dataText.Text);
	        // A non-numeric or out-of-range symbol count or position is only logged; the earlier
	        // setters stay applied and the previous count and position are kept.
	        try {
	            // Convert.ToInt16 throws FormatException for empty or non-numeric text and
	            // OverflowException above 32767 or below -32768.
	            bc.getMaxicode().setNumberOfCodes(Convert.ToInt16(textSymbols.Text));
	            bc.getMaxicode().setPositionOfCode(Convert.ToInt16(textSymbol.Text));
	        } catch(Exception ex) {
				Console.WriteLine("Applet data: " + ex.Message);
	        }
	        // Set last, so the redraw request comes only after every value has been set.
	        bc.getMaxicode().setRedraw(true);
		}
	}
}
