using System.Windows.Forms;

namespace SELTANIA.RMaxicode
{
	/// <summary>
	/// The control that shows a MaxiCode symbol. The program sets the symbol through
	/// getMaxicode() and repaints the control.
	/// </summary>
	public class RMaxicodeControl: Control
	{
		private Maxicode maxicode;

		public RMaxicodeControl()
		{
			maxicode = new Maxicode(this);
			DoubleBuffered = true;
		}

		public Maxicode getMaxicode()
		{
			return maxicode;
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			maxicode.paint(e.Graphics);
		}
	}
}
