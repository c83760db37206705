using System;
using System.Drawing;
using System.Windows.Forms;

namespace PocketSudoku
{
	/// <summary>
	/// A label that scrolls a text wider than itself, so all of it can be read.
	/// </summary>
	public class ScrollingLabel : Control
	{
		public bool AlignRight;
		private Timer m_Timer = new Timer();
		private int m_Offset;
		private int m_TextWidth;

		public ScrollingLabel()
		{
			m_Timer.Interval = 100;
			m_Timer.Tick += new EventHandler(m_Timer_Tick);
		}

		protected override void OnTextChanged(EventArgs e)
		{
			m_Offset = 0;
			Invalidate();
			base.OnTextChanged(e);
		}

		private void m_Timer_Tick(object sender, EventArgs e)
		{
			m_Offset += 3;
			// the text runs out on the left and comes in again from the right
			if (m_Offset > m_TextWidth)
			{
				m_Offset = -Width;
			}
			Invalidate();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			m_TextWidth = (int)e.Graphics.MeasureString(Text, Font).Width;
			m_Timer.Enabled = m_TextWidth > Width;
			float x = -m_Offset;
			if (AlignRight && !m_Timer.Enabled)
			{
				x = Width - m_TextWidth;
			}
			e.Graphics.Clear(BackColor);
			using (Brush brush = new SolidBrush(ForeColor))
			{
				e.Graphics.DrawString(Text, Font, brush, x, 0);
			}
			base.OnPaint(e);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				m_Timer.Dispose();
			}
			base.Dispose(disposing);
		}
	}
}
