/*
 * Abstract base for the grid's parts, holding the state they share: size, header, selected,
 * visible, resizable and virtual flags, plus a link to the owning grid. Subclasses report their
 * kind through GetObjectType and release resources in Dispose(bool). The Selected and Size setters
 * call back into the owning grid, so m_oGridCtrl must be set before either is assigned.
 */
using System;
using System.Drawing;

namespace Talvato.GridCtrl
{
	public abstract class CGridBase
	{
		public enum	ObjectType : int
		{
			CGridControl = 0,
			CColumn      = 1,
			CRow         = 2,
			CCell        = 3
		}

		private int			m_nSize;
		private bool		m_bIsHeader;
		private bool		m_bSelected;
		private bool		m_bVisible=true;
		private bool		m_bCanResize=true;

		/// <summary>
		/// Stays null until a subclass assigns it, as CColumn's two-argument constructor does.
		/// </summary>
		public	CGridControl m_oGridCtrl;

		protected bool		m_bDisposed;
		protected	bool		m_bVirtual;

		public CGridBase ()
		{
		}

		public abstract CGridBase.ObjectType GetObjectType ();

		protected virtual void Dispose (bool disposeManagedResources)
		{
		}

		public void Dispose()
		{
			// don't change this one
			Dispose( true );
			// Skips the finalizer once disposal has run, so Dispose(false) is not called a second
			// time.
			GC.SuppressFinalize( this );
		}

		public bool Selected
		{
			get
			{
				return m_bSelected;
			}
			set
			{
				m_bSelected = value;
				// Repaints only this element, not the whole grid.
				m_oGridCtrl.Invalidate (this);
			}
		}

		public bool CanResize
		{
			get
			{
				return m_bCanResize;
			}
			set
			{
				m_bCanResize = value;
			}
		}

		public bool	Header
		{
			get
			{
				return m_bIsHeader;
			}
			set
			{
				m_bIsHeader = value;
			}
		}

		public virtual int Size
		{
			get
			{
				return m_nSize;
			}
			set
			{
				m_nSize = value;
				// A new size changes the grid's total extent, so the whole grid is repainted and
				// the scrollbars are recalculated.
				m_oGridCtrl.Invalidate ();
				m_oGridCtrl.AdjustScrollbars ();
			}
		}

		public bool	Visible
		{
			get
			{
				return m_bVisible;
			}
			set
			{
				m_bVisible = value;
			}
		}
		public bool Virtual
		{
			get
			{
				return m_bVirtual;
			}
			set
			{
				m_bVirtual = value;
			}
		}
    }
}
