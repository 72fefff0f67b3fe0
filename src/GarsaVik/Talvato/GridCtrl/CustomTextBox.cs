using System.ComponentModel;
using System.Windows.Forms;

namespace Talvato.GridCtrl
{
	public class CustomTextBox : System.Windows.Forms.TextBox
	{
		private bool m_bDecimalOnly = false;
		private bool m_bIntOnly = false;
		
		private System.ComponentModel.Container components;

		public   bool  DecimalOnly {
			get { return m_bDecimalOnly; }
			set { m_bDecimalOnly = value; }
		}
		public   bool  IntOnly {
			get { return m_bIntOnly; }
			set { m_bIntOnly = value; }
		}

		/// <summary>
		/// This is the only separator MaskDecimal accepts, and it stays '.' regardless of culture.
		/// </summary>
		private char m_chMaskChar = '.';

		public CustomTextBox()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.KeyPress += new KeyPressEventHandler(OnKeyPress);
		}
		#endregion

		/// <summary>
		/// Both flags can be on at once. MaskDecimal runs last and overwrites Handled, so the
		/// decimal rule wins.
		/// </summary>
		private void OnKeyPress(object sender, KeyPressEventArgs e)
		{
			CustomTextBox txtbox = (CustomTextBox) sender;
			if (txtbox.m_bIntOnly)
				txtbox.MaskDigit(e);
			if (txtbox.m_bDecimalOnly)
				txtbox.MaskDecimal(e);
		}

		private void MaskDigit(KeyPressEventArgs e)
		{
			//0-9 and backspace only
			if (char.IsDigit(e.KeyChar) || e.KeyChar == 8) 
				e.Handled = false;
			else
				e.Handled = true;
		}

		private void MaskDecimal(KeyPressEventArgs e)
		{
			//0-9 , decimal and backspace only
			if (char.IsDigit(e.KeyChar) || e.KeyChar == m_chMaskChar || e.KeyChar == 8) 
				e.Handled = false;
			else
				e.Handled = true;
		}
	}
}
