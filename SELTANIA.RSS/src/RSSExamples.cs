/*
 * A Windows Forms demo window that shows one sample barcode at a time in a panel and lets the user
 * save it as a GIF or print it. Picking a combo entry calls setBarcodeComponent, which disposes
 * the previous barcode control, builds a new one with fixed sample data for that entry and updates
 * the description label. The field bc holds the single live barcode control. The save, print and
 * page-paint handlers all act on it, so it must exist before they run, which the constructor
 * ensures by building entry 0.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using SELTANIA.RSS;
using System.Drawing.Printing;


public class RSSExamples : System.Windows.Forms.Form
{
	private System.Windows.Forms.Button btnExit;
	private System.Windows.Forms.Button btnSave;
	private System.Windows.Forms.Label label1;
	private System.Windows.Forms.ComboBox comboExample;
	private System.Windows.Forms.Label lblDescription;
	private System.Windows.Forms.Panel panel1;
	private System.Windows.Forms.Button btnPrint;
	private System.Drawing.Printing.PrintDocument printDocument1 = null;
	/// <summary>
	/// The barcode control currently shown in panel1. It is replaced, not reused, on each
	/// selection, and the old instance is disposed.
	/// </summary>
	private BarCode bc = null;

	public RSSExamples()
	{
		InitializeComponent();

		// Builds the first sample, matching the combo's initial text "UPC E", so bc is set before
		// Save or Print can be clicked.
		setBarcodeComponent(0);
	}

	/// <summary>
	/// Required method for Designer support - do not modify
	/// the contents of this method with the code editor.
	/// </summary>
	private void InitializeComponent() {
		this.btnPrint = new System.Windows.Forms.Button();
		this.panel1 = new System.Windows.Forms.Panel();
		this.lblDescription = new System.Windows.Forms.Label();
		this.comboExample = new System.Windows.Forms.ComboBox();
		this.label1 = new System.Windows.Forms.Label();
		this.btnSave = new System.Windows.Forms.Button();
		this.btnExit = new System.Windows.Forms.Button();
		this.SuspendLayout();
		// 
		// btnPrint
		// 
		this.btnPrint.Location = new System.Drawing.Point(112, 360);
		this.btnPrint.Name = "btnPrint";
		this.btnPrint.TabIndex = 6;
		this.btnPrint.Text = "Print";
		this.btnPrint.Click += new System.EventHandler(this.BtnPrintClick);
		// 
		// panel1
		// 
		this.panel1.Location = new System.Drawing.Point(24, 56);
		this.panel1.Name = "panel1";
		this.panel1.Size = new System.Drawing.Size(528, 264);
		this.panel1.TabIndex = 2;
		// 
		// lblDescription
		// 
		this.lblDescription.Location = new System.Drawing.Point(32, 328);
		this.lblDescription.Name = "lblDescription";
		this.lblDescription.Size = new System.Drawing.Size(504, 24);
		this.lblDescription.TabIndex = 5;
		this.lblDescription.Text = "description";
		// 
		// comboExample
		// 
		this.comboExample.Items.AddRange(new object[] {
													   "UPC E",
													   "UPC E with 2D Component",
													   "EAN 8",
													   "EAN 8 with 2D Component",
													   "EAN 13",
													   "EAN 13 with 2D Component",
													   "UPC A",
													   "UPC A with 2D Component",
													   "EAN 128",
													   "EAN 128 with 2D Component",
													   "RSS14",
													   "RSS14 Stacked",
													   "RSS14 Truncated",
													   "RSS14 Stacked Omnnidirectional",
													   "RSS14 Stacked with 2D Component",
													   "RSS Limited",
													   "RSS Limited with 2D Component",
													   "RSS Expanded",
													   "RSS Expanded Stacked",
													   "RSS Expanded with 2D Component",
													   "RSS Expanded Stacked with 2D Component"});
		this.comboExample.Location = new System.Drawing.Point(136, 24);
		this.comboExample.Name = "comboExample";
		this.comboExample.Size = new System.Drawing.Size(408, 21);
		this.comboExample.TabIndex = 1;
		this.comboExample.Text = "UPC E";
		this.comboExample.SelectedIndexChanged += new System.EventHandler(this.ComboExampleSelectedIndexChanged);
		// 
		// label1
		// 
		this.label1.Location = new System.Drawing.Point(24, 24);
		this.label1.Name = "label1";
		this.label1.TabIndex = 0;
		this.label1.Text = "Select example";
		// 
		// btnSave
		// 
		this.btnSave.Location = new System.Drawing.Point(24, 360);
		this.btnSave.Name = "btnSave";
		this.btnSave.TabIndex = 3;
		this.btnSave.Text = "Save GIF";
		this.btnSave.Click += new System.EventHandler(this.BtnSaveClick);
		// 
		// btnExit
		// 
		this.btnExit.Location = new System.Drawing.Point(200, 360);
		this.btnExit.Name = "btnExit";
		this.btnExit.TabIndex = 4;
		this.btnExit.Text = "Exit";
		this.btnExit.Click += new System.EventHandler(this.BtnExitClick);
		// 
		// RSSExamples
		// 
		this.AutoScaleBaseSize = new System.Drawing.Size(5, 14);
		this.ClientSize = new System.Drawing.Size(560, 390);
		this.Controls.Add(this.btnPrint);
		this.Controls.Add(this.btnExit);
		this.Controls.Add(this.btnSave);
		this.Controls.Add(this.panel1);
		this.Controls.Add(this.comboExample);
		this.Controls.Add(this.label1);
		this.Controls.Add(this.lblDescription);
		this.Name = "RSSExamples";
		this.Text = "RSS and EAN-UCC Composite Examples";
		this.ResumeLayout(false);

	}

	private void ComboExampleSelectedIndexChanged(object sender, System.EventArgs e)
	{
		// SelectedIndex maps one-to-one onto the case numbers in setBarcodeComponent, so the order
		// of the combo items and the switch cases must stay in step or labels and barcodes will
		// mismatch.
		setBarcodeComponent(comboExample.SelectedIndex);
	}

	private void BtnSaveClick(object sender, System.EventArgs e)
	{
		// A relative file name, so the GIF is written to the process's current working directory.
		bc.saveToFile("barcode.gif", "GIF");
		System.Windows.Forms.MessageBox.Show("Barcode saved to barcode.gif");
	}

	private void BtnExitClick(object sender, System.EventArgs e)
	{
		Close();
	}


	/// <summary>
	/// Draws the same barcode onto the printer's page graphics. HasMorePages is left false, so one
	/// page is printed.
	/// </summary>
	private void printDocument1_PrintPage(object sender, PrintPageEventArgs e) 
	{
		bc.paint(e.Graphics);
	}

	private void setBarcodeComponent(int index) 
	{
		// Suspending layout lets the remove-and-add below settle in one layout pass when
		// ResumeLayout is called.
		panel1.SuspendLayout();

		if (bc != null) 
		{
			// The old control is detached from the panel before it is disposed, so the panel never
			// holds a disposed child.
			panel1.Controls.Remove(bc);
			bc.Dispose();
		}

		switch(index)
		{
			case 0: // UPC E
				bc = new BarCode();
				bc.Symbology = BarCode.UPCE;
				bc.Code = "012000001239";
				lblDescription.Text = "UPCE barcode encodes 012000001239";
				break;
			case 1: // UPC E with 2D Comp
				bc = new BarCode();
				bc.Symbology = BarCode.UPCE;
				bc.Code = "012000001239";
				// Cases named "with 2D Component" also set SecondaryCode; the plain cases leave it
				// unset on the fresh instance.
				bc.SecondaryCode = "15021231";
				lblDescription.Text = "UPCE barcode encodes 012000001239 and 2D Component encodes 15021231";
				break;
			case 2: // EAN 8
				bc = new BarCode();
				bc.Symbology = BarCode.EAN8;
				bc.Code = "12345670";
				lblDescription.Text = "EAN8 barcode encodes 12345670";
				break;
			case 3: // EAN 8 with 2D Comp
				bc = new BarCode();
				bc.Symbology = BarCode.EAN8;
				bc.Code = "12345670";
				bc.SecondaryCode = "21A12345678";
				lblDescription.Text = "EAN8 barcode encodes 12345670 and 2D Component encodes 21A12345678";
				break;
			case 4: // EAN 13
				bc = new BarCode();
				bc.Symbology = BarCode.EAN13;
				bc.Code = "3312345678903";
				lblDescription.Text = "EAN13 barcode encodes 3312345678903";
				break;
			case 5: // EAN 13 with 2D Comp
				bc = new BarCode();
				bc.Symbology = BarCode.EAN13;
				bc.Code = "3312345678903";
				bc.SecondaryCode = "991234-abcd";
				lblDescription.Text = "EAN13 barcode encodes 3312345678903 and 2D Component encodes 991234-abcd";
				break;
			case 6: // UPC A
				bc = new BarCode();
				bc.Symbology = BarCode.UPCA;
				bc.Code = "31234567890";
				lblDescription.Text = "UPCA barcode encodes 31234567890";
				break;
			case 7: // UPC A with 2D Comp
				bc = new BarCode();
				bc.Symbology = BarCode.UPCA;
				bc.Code = "31234567890";
				bc.SecondaryCode = "991234-abcd";
				lblDescription.Text = "UPCA barcode encodes 31234567890 and 2D Component encodes 991234-abcd";
				break;
			case 8: // EAN 128
				bc = new BarCode();
				bc.Symbology = BarCode.EAN128;
				bc.Code = "0103212345678906";
				// HumanReadableCode gives a separate text form with the leading 01 in parentheses,
				// while Code carries only the plain digits.
				bc.HumanReadableCode = "(01)03212345678906";
				lblDescription.Text = "EAN128 barcode encodes 0103212345678906";
				break;
			case 9: // EAN 128 with 2D Comp
				bc = new BarCode();
				bc.Symbology = BarCode.EAN128;
				bc.Code = "0193812345678901";
				bc.HumanReadableCode = "(01)93812345678901";
				bc.SecondaryCode = "10ABCD123456#4103898765432108";
				lblDescription.Text = "EAN128 barcode encodes 0193812345678901 and 2D Component encodes 10ABCD123456#4103898765432108";
				break;
			case 10: // RSS14 
				// The RSS variants are assigned to bc, which is typed BarCode, so a cast is needed
				// to reach RSSFormat.
				bc = new RSS14();
				((RSS14)bc).RSSFormat = RSS14.FORMAT_REGULAR;
				bc.Code = "0361234567890";
				lblDescription.Text = "RSS14 barcode encodes 0361234567890";
				break;
			case 11: // RSS14 stacked
				bc = new RSS14();
				((RSS14)bc).RSSFormat = RSS14.FORMAT_STACKED;
				bc.Code = "0341234567890";
				lblDescription.Text = "RSS14 stacked barcode encodes 0341234567890";
				break;
			case 12: // RSS14 Truncated
				bc = new RSS14();
				((RSS14)bc).RSSFormat = RSS14.FORMAT_TRUNCATED;
				bc.Code = "0341234567890";
				lblDescription.Text = "RSS14 truncated barcode encodes 0341234567890";
				break;
			case 13: // RSS14 stacked omnidirectional
				bc = new RSS14();
				((RSS14)bc).RSSFormat = RSS14.FORMAT_STACKED_OMNIDIRECTIONAL;
				bc.Code = "2001234567890";
				lblDescription.Text = "RSS14 stacked omnidirectional barcode encodes 2001234567890";
				break;
			case 14: // RSS14 stacked with 2D component
				bc = new RSS14();
				((RSS14)bc).RSSFormat = RSS14.FORMAT_STACKED;
				bc.Code = "0341234567890";
				bc.SecondaryCode = "17010200";
                lblDescription.Text = "RSS14 stacked barcode encodes 0341234567890  and 2D Component encodes 17010200";
				break;
			case 15: // RSS Limited
				// RSSLimited gets no format setting here, only Code.
				bc = new RSSLimited();
				bc.Code = "0031234567890";
				lblDescription.Text = "RSS limited barcode encodes 0031234567890";
				break;
			case 16: // RSS Limited with 2d component
				bc = new RSSLimited();
				bc.Code = "1311234567890";
				bc.SecondaryCode = "1701061510A123456";
				lblDescription.Text = "RSS limited  barcode encodes 1311234567890  and 2D Component encodes 1701061510A123456";
				break;
			case 17: // RSS Expanded
				bc = new RSSExpanded();
				((RSS14)bc).RSSFormat = RSS14.FORMAT_EXPANDED;
				bc.Code = "01937123456789043103001234";
				lblDescription.Text = "RSS14 expanded barcode encodes 01937123456789043103001234";
				break;
			case 18: // RSS Expanded Stacked
				bc = new RSSExpanded();
				((RSS14)bc).RSSFormat = RSS14.FORMAT_EXPANDED_STACKED;
				bc.Code = "010001234567890510ABCDEF";
				lblDescription.Text = "RSS14 expanded stacked barcode encodes 010001234567890510ABCDEF";
				break;
			case 19: // RSS Expanded with 2D Composite
				bc = new RSSExpanded();
				((RSS14)bc).RSSFormat = RSS14.FORMAT_EXPANDED;
				bc.Code = "01937123456789043103001234";
				bc.SecondaryCode = "911A2B3C4D5E";
				lblDescription.Text = "RSS14 expanded barcode encodes 01937123456789043103001234  and 2D Component encodes 911A2B3C4D5E";
				break;
			case 20: // RSS Expanded Stacked with 2D Composite
				bc = new RSSExpanded();
				((RSS14)bc).RSSFormat = RSS14.FORMAT_EXPANDED_STACKED;
				bc.Code = "010001234567890510ABCDEF";
				bc.SecondaryCode = "2112345678";
				lblDescription.Text = "RSS14 expanded stacked barcode encodes 010001234567890510ABCDEF  and 2D Component encodes 2112345678";
				break;
		}

		// Layout shared by every case runs after the switch, on whichever control was just built.
		bc.LeftMargin = 20;
		bc.TopMargin = 20;
		bc.Location = new Point(8, 8);
		bc.Name = "bc";
		bc.Size = new Size(300, 300);
		bc.TabIndex = 0;

		// Adding bc to panel1 is what makes the new barcode visible. ResumeLayout(false)
		// re-enables layout without forcing an immediate pass.
		panel1.Controls.Add(bc);
		panel1.ResumeLayout(false);
	}

	
	public static void Main(string[] args)
	{
		// Runs the message loop until this form is closed, for example by the Exit button.
		Application.Run(new RSSExamples());
	}

	private void BtnPrintClick(object sender, System.EventArgs e)
	{
		// A new PrintDocument is created on each click, targeting the default printer. The
		// PrintPage handler must be attached before Print, which raises that event.
		printDocument1 = new PrintDocument();
		printDocument1.PrintPage += new PrintPageEventHandler(this.printDocument1_PrintPage);
		printDocument1.Print();
	}
}
