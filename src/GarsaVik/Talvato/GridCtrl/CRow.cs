using System;

namespace Talvato.GridCtrl
{
	/// <summary>
	/// One row of the grid. It holds the row's cells, one per column, in column order.
	/// </summary>
	public class CRow : CGridBase
	{
		private CCellCollection m_oCells = new CCellCollection();

		public CRow ()
		{
		}

		public override CGridBase.ObjectType GetObjectType ()
		{
			return CGridBase.ObjectType.CRow;
		}

		~CRow ()
		{
			Dispose (false);
		}

		protected override void Dispose (bool disposeManagedResources)
		{
			if (!m_bDisposed)
			{
				m_bDisposed = true;
			}
		}

		public CCellCollection Cells
		{
			get
			{
				return m_oCells;
			}
		}

		public CRow (CGridControl grid, uint Height)
		{
			// As for CColumn, the grid comes first because the Size setter redraws through it.
			m_oGridCtrl = grid;
			Size = (int)Height;
		}
	}
}
