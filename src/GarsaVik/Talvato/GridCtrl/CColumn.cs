using System;
using System.Drawing;

namespace Talvato.GridCtrl
{
	public class CColumn : CGridBase
	{
		public CColumn ()
		{
		}

		public override CGridBase.ObjectType GetObjectType ()
		{
			return CGridBase.ObjectType.CColumn;
		}

		~CColumn ()
		{
			Dispose (false);
		}

		protected override void Dispose (bool disposeManagedResources)
		{
			// process only if mananged and unmanaged resources have
			// not been disposed of.
			if (!m_bDisposed)
			{
				// clean up managed resources
				m_bDisposed = true;
			}
		}

		public object Value (CRow row)
		{
			// This returns the row's position in the grid's row list, boxed as an object.
			return m_oGridCtrl.GetRowList ().IndexOf (row);
		}

		public CColumn (CGridControl grid, uint Width)
		{
			// The grid must be assigned before Size, because the Size setter redraws through it.
			m_oGridCtrl = grid;
			Size = (int)Width;
		}
	}
}
