using System;
using System.Drawing;
using System.Windows.Forms;

namespace Talvato.SourceFiles
{
	/// <summary>
	/// The wait bar of the conflict dialogs: a sunken box filled in ProgressBarColor from the left
	/// in proportion to Value between Minimum and Maximum. CWaitThread moves, shows and hides it
	/// from its own thread, so those changes are handed to the dialog's thread.
	/// </summary>
	public class ProgressCtrl : System.Windows.Forms.Control
	{
		private int m_nMinimum = 0;
		private int m_nMaximum = 100;
		private int m_nValue = 0;
		private Color m_clrBar = SystemColors.Highlight;

		public ProgressCtrl()
		{
			SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint | ControlStyles.ResizeRedraw, true);
		}

		public int Minimum
		{
			get { return m_nMinimum; }
			set
			{
				m_nMinimum = value;
				if (m_nMaximum < value)
					m_nMaximum = value;
				Value = m_nValue;
			}
		}

		public int Maximum
		{
			get { return m_nMaximum; }
			set
			{
				m_nMaximum = value;
				if (m_nMinimum > value)
					m_nMinimum = value;
				Value = m_nValue;
			}
		}

		/// <summary>
		/// Kept within Minimum and Maximum.
		/// </summary>
		public int Value
		{
			get { return m_nValue; }
			set
			{
				m_nValue = Math.Max(m_nMinimum, Math.Min(m_nMaximum, value));
				OnDialogThread(Invalidate);
			}
		}

		public Color ProgressBarColor
		{
			get { return m_clrBar; }
			set { m_clrBar = value; Invalidate(); }
		}

		protected override void SetVisibleCore(bool value)
		{
			OnDialogThread(() => base.SetVisibleCore(value));
		}

		/// <summary>
		/// Runs the change on the thread that owns the control; once the dialog has closed there
		/// is nothing left to change.
		/// </summary>
		private void OnDialogThread(MethodInvoker oChange)
		{
			if (!InvokeRequired)
			{
				oChange();
				return;
			}
			try
			{
				BeginInvoke(oChange);
			}
			catch (InvalidOperationException)
			{
			}
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			Rectangle rc = ClientRectangle;
			e.Graphics.FillRectangle(SystemBrushes.Control, rc);
			ControlPaint.DrawBorder3D(e.Graphics, rc, Border3DStyle.SunkenOuter);
			int nRange = m_nMaximum - m_nMinimum;
			if (nRange > 0)
			{
				int nWidth = (int)((long)(rc.Width - 2) * (m_nValue - m_nMinimum) / nRange);
				using (SolidBrush br = new SolidBrush(m_clrBar))
					e.Graphics.FillRectangle(br, rc.X + 1, rc.Y + 1, nWidth, rc.Height - 2);
			}
		}
	}
}
