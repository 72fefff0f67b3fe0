using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace Talvato.GridCtrl
{
	/// <summary>
	/// The grid the dialogs are built on. It keeps rows and columns, gives every cell its place and
	/// width, and paints the cells, which create their own child controls on this control the first
	/// time they are drawn. Rows below the fixed (header) rows scroll; a column is resized by
	/// dragging its right border in a fixed row.
	/// </summary>
	public class CGridControl : UserControl
	{
		public enum GridLineStyle
		{
			Both,
			Horizontal,
			Vertical
		}

		public enum SelectionModeType
		{
			CellSelect
		}

		/// <summary>
		/// Height of a new row, enough for a combo box in the default font.
		/// </summary>
		private const int DEFAULT_ROW_HEIGHT = 24;
		/// <summary>
		/// Width of a virtual column (the search button and unit column): a button of default
		/// width plus the cell margins.
		/// </summary>
		private const int VIRTUAL_COL_WIDTH = 95;
		private const int MIN_COL_WIDTH = 20;
		/// <summary>
		/// Distance in pixels from a column border within which a drag resizes the column.
		/// </summary>
		private const int RESIZE_MARGIN = 3;

		private ArrayList m_aryRows = new ArrayList();
		private ArrayList m_aryCols = new ArrayList();
		private int m_nFixedRows;
		private int m_nTopRow;
		private bool m_bLockUpdates;
		private bool m_bInLayout;
		private bool m_bUserSized;
		private GridLineStyle m_eGridLine = GridLineStyle.Both;
		private Color m_clrGridLine = Color.Black;
		private byte m_nGridOpacity = 100;
		private Color m_clrHeader = SystemColors.Control;
		private Font m_oHeaderFont = new Font(Control.DefaultFont, FontStyle.Bold);
		private SelectionModeType m_eSelectionMode = SelectionModeType.CellSelect;
		private CCell m_oSelCell;
		private VScrollBar m_oVScroll;
		private int m_nResizeCol = -1;
		private Line m_oResizeLine;

		/// <summary>
		/// Tool tip shared by the cells' controls; null while ToolTips is off.
		/// </summary>
		public ToolTip m_objToolTip;

		public CGridControl()
		{
			SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint | ControlStyles.ResizeRedraw, true);
			m_oVScroll = new VScrollBar();
			m_oVScroll.Dock = DockStyle.Right;
			m_oVScroll.Visible = false;
			m_oVScroll.Scroll += new ScrollEventHandler(VScroll_Scroll);
			Controls.Add(m_oVScroll);
		}

		#region properties

		public GridLineStyle GridLine
		{
			get { return m_eGridLine; }
			set { m_eGridLine = value; Invalidate(); }
		}

		public Color GridLineColor
		{
			get { return m_clrGridLine; }
			set { m_clrGridLine = value; Invalidate(); }
		}

		public byte GridOpacity
		{
			get { return m_nGridOpacity; }
			set { m_nGridOpacity = value; }
		}

		public Color HeaderColor
		{
			get { return m_clrHeader; }
			set { m_clrHeader = value; Invalidate(); }
		}

		public Font HeaderFont
		{
			get { return m_oHeaderFont; }
			set { m_oHeaderFont = value; Invalidate(); }
		}

		/// <summary>
		/// While true nothing is painted, so rows and cells can be built without flicker. Setting
		/// it back to false repaints the whole grid.
		/// </summary>
		public bool LockUpdates
		{
			get { return m_bLockUpdates; }
			set
			{
				m_bLockUpdates = value;
				if (!m_bLockUpdates)
					Invalidate();
			}
		}

		public SelectionModeType SelectionMode
		{
			get { return m_eSelectionMode; }
			set { m_eSelectionMode = value; }
		}

		public bool ToolTips
		{
			get { return m_objToolTip != null; }
			set
			{
				if (value && m_objToolTip == null)
					m_objToolTip = new ToolTip();
				else if (!value && m_objToolTip != null)
				{
					m_objToolTip.Dispose();
					m_objToolTip = null;
				}
			}
		}

		#endregion

		#region rows, columns and cells

		/// <summary>
		/// Empties the grid: rows, columns, the cells' controls, fixed rows, merges and scrolling.
		/// </summary>
		public void Initialize()
		{
			for (int i = Controls.Count - 1; i >= 0; i--)
			{
				if (Controls[i] != m_oVScroll)
					Controls[i].Dispose();
			}
			m_aryRows.Clear();
			m_aryCols.Clear();
			m_nFixedRows = 0;
			m_nTopRow = 0;
			m_bUserSized = false;
			m_oSelCell = null;
			m_oVScroll.Visible = false;
			Invalidate();
		}

		/// <summary>
		/// Adds a row at the end with one new cell for every column.
		/// </summary>
		public void AddRow()
		{
			CRow oRow = new CRow(this, DEFAULT_ROW_HEIGHT);
			m_aryRows.Add(oRow);
			foreach (CColumn oCol in m_aryCols)
				oRow.Cells.Add(new CCell(oRow, oCol, this));
			AdjustScrollbars();
		}

		/// <summary>
		/// Adds a column at the right with one new cell in every row. Widths are shared out again
		/// on the next AdjustScrollbars.
		/// </summary>
		public void AddColumn()
		{
			CColumn oCol = new CColumn(this, 0);
			m_aryCols.Add(oCol);
			foreach (CRow oRow in m_aryRows)
				oRow.Cells.Add(new CCell(oRow, oCol, this));
			AdjustScrollbars();
		}

		public CCell GetCell(int nRow, int nCol)
		{
			if (nRow < 0 || nRow >= m_aryRows.Count || nCol < 0 || nCol >= m_aryCols.Count)
				throw new GridException(String.Format("No cell at row {0}, column {1}.", nRow, nCol));
			return ((CRow)m_aryRows[nRow]).Cells[nCol];
		}

		public int GetRowCount()
		{
			return m_aryRows.Count;
		}

		public ArrayList GetRowList()
		{
			return m_aryRows;
		}

		/// <summary>
		/// The first nRows rows become header rows: drawn in the header color and font, and kept
		/// in place while the other rows scroll.
		/// </summary>
		public void SetFixedRow(int nRows)
		{
			if (nRows < 0 || nRows > m_aryRows.Count)
				throw new GridException(String.Format("Cannot fix {0} of {1} rows.", nRows, m_aryRows.Count));
			m_nFixedRows = nRows;
			for (int i = 0; i < m_aryRows.Count; i++)
				((CRow)m_aryRows[i]).Header = i < nRows;
			m_nTopRow = nRows;
			AdjustScrollbars();
		}

		/// <summary>
		/// Joins the columns nFirst to nLast (counted from 1) in the fixed rows into one cell, by
		/// leaving out the grid lines between them.
		/// </summary>
		public void MergeColumns(int nFirst, int nLast)
		{
			if (nFirst < 1 || nLast > m_aryCols.Count || nFirst > nLast)
				throw new GridException(String.Format("Cannot merge columns {0} to {1} of {2}.", nFirst, nLast, m_aryCols.Count));
			for (int r = 0; r < m_nFixedRows; r++)
			{
				for (int c = nFirst - 1; c < nLast; c++)
				{
					int nStyle = (int)CCell.GRIDSTYLE.GRIDLINE_ALL;
					if (c > nFirst - 1)
						nStyle &= ~(int)CCell.GRIDSTYLE.GRIDLINE_LEFT;
					if (c < nLast - 1)
						nStyle &= ~(int)CCell.GRIDSTYLE.GRIDLINE_RIGHT;
					GetCell(r, c).GridLineStyle = nStyle;
				}
			}
		}

		#endregion

		#region layout and scrolling

		/// <summary>
		/// Shows the scrollbar when the scrolling rows don't fit, shares the width out among the
		/// columns and sets the range of the scrollbar.
		/// </summary>
		public void AdjustScrollbars()
		{
			if (m_bInLayout)
				return;
			m_bInLayout = true;
			try
			{
				int nFixedHeight = 0, nScrollHeight = 0;
				for (int i = 0; i < m_aryRows.Count; i++)
				{
					if (i < m_nFixedRows)
						nFixedHeight += ((CRow)m_aryRows[i]).Size;
					else
						nScrollHeight += ((CRow)m_aryRows[i]).Size;
				}
				m_oVScroll.Visible = nScrollHeight > ClientSize.Height - nFixedHeight;

				if (!m_bUserSized)
					LayoutColumns();

				int nScrollRows = m_aryRows.Count - m_nFixedRows;
				int nVisible = VisibleRowCount(m_nTopRow);
				if (m_oVScroll.Visible)
				{
					m_oVScroll.Minimum = 0;
					m_oVScroll.Maximum = Math.Max(nScrollRows - 1, 0);
					m_oVScroll.LargeChange = Math.Max(nVisible, 1);
					m_oVScroll.SmallChange = 1;
				}
				int nMaxTop = m_nFixedRows + Math.Max(nScrollRows - Math.Max(nVisible, 1), 0);
				m_nTopRow = Math.Max(m_nFixedRows, Math.Min(m_nTopRow, m_oVScroll.Visible ? nMaxTop : m_nFixedRows));
				if (m_oVScroll.Visible)
					m_oVScroll.Value = m_nTopRow - m_nFixedRows;
			}
			finally
			{
				m_bInLayout = false;
			}
			Invalidate();
		}

		/// <summary>
		/// Virtual columns get a fixed width, the others share the rest equally. Every cell's
		/// CalcWidth becomes its column's width less its margins.
		/// </summary>
		private void LayoutColumns()
		{
			int nWidth = ClientSize.Width - (m_oVScroll.Visible ? m_oVScroll.Width : 0) - 1;
			int nVirtual = 0, nPlain = 0;
			foreach (CColumn oCol in m_aryCols)
			{
				if (!oCol.Visible)
					continue;
				if (oCol.Virtual)
					nVirtual++;
				else
					nPlain++;
			}
			int nPlainWidth = nPlain > 0 ? Math.Max((nWidth - nVirtual * VIRTUAL_COL_WIDTH) / nPlain, MIN_COL_WIDTH) : 0;
			for (int c = 0; c < m_aryCols.Count; c++)
			{
				CColumn oCol = (CColumn)m_aryCols[c];
				int nSize = !oCol.Visible ? 0 : (oCol.Virtual ? VIRTUAL_COL_WIDTH : nPlainWidth);
				if (oCol.Size != nSize)
					oCol.Size = nSize;
				SetCalcWidth(c);
			}
		}

		private void SetCalcWidth(int nCol)
		{
			int nSize = ((CColumn)m_aryCols[nCol]).Size;
			foreach (CRow oRow in m_aryRows)
			{
				CCell oCell = oRow.Cells[nCol];
				oCell.CalcWidth = nSize - oCell.m_nLeftMargin - oCell.m_nRightMargin;
			}
		}

		/// <summary>
		/// Number of scrolling rows, from nTop on, that fit wholly below the fixed rows.
		/// </summary>
		private int VisibleRowCount(int nTop)
		{
			int y = 0;
			for (int i = 0; i < m_nFixedRows && i < m_aryRows.Count; i++)
				y += ((CRow)m_aryRows[i]).Size;
			int n = 0;
			for (int i = nTop; i < m_aryRows.Count; i++)
			{
				y += ((CRow)m_aryRows[i]).Size;
				if (y > ClientSize.Height)
					break;
				n++;
			}
			return n;
		}

		private void VScroll_Scroll(object sender, ScrollEventArgs e)
		{
			m_nTopRow = m_nFixedRows + e.NewValue;
			Invalidate();
		}

		/// <summary>
		/// Scrolls so that the row is wholly shown below the fixed rows.
		/// </summary>
		public void EnsureVisible(CRow oRow)
		{
			int nRow = m_aryRows.IndexOf(oRow);
			if (nRow < m_nFixedRows)
				return;
			if (nRow < m_nTopRow)
				m_nTopRow = nRow;
			else
			{
				while (m_nTopRow < nRow && nRow >= m_nTopRow + VisibleRowCount(m_nTopRow))
					m_nTopRow++;
			}
			if (m_oVScroll.Visible)
				m_oVScroll.Value = Math.Min(m_nTopRow - m_nFixedRows, m_oVScroll.Maximum);
			Invalidate();
		}

		public void EnsureVisible(CCell oCell)
		{
			EnsureVisible(oCell.m_objRow);
		}

		/// <summary>
		/// The top of a row in client coordinates, or -1 while it is scrolled out of view.
		/// </summary>
		private int RowTop(int nRow)
		{
			int y = 0;
			for (int i = 0; i < m_nFixedRows && i < m_aryRows.Count; i++)
			{
				if (i == nRow)
					return y;
				y += ((CRow)m_aryRows[i]).Size;
			}
			if (nRow < m_nTopRow)
				return -1;
			for (int i = m_nTopRow; i < nRow; i++)
				y += ((CRow)m_aryRows[i]).Size;
			if (y + ((CRow)m_aryRows[nRow]).Size > ClientSize.Height)
				return -1;
			return y;
		}

		private int ColumnLeft(int nCol)
		{
			int x = 0;
			for (int i = 0; i < nCol; i++)
			{
				if (((CColumn)m_aryCols[i]).Visible)
					x += ((CColumn)m_aryCols[i]).Size;
			}
			return x;
		}

		#endregion

		#region drawing

		/// <summary>
		/// Redraws the grid when a row, column or cell changed.
		/// </summary>
		public void Invalidate(CGridBase oPart)
		{
			if (!m_bLockUpdates)
				Invalidate();
		}

		public void InvalidateCell(CCell oCell, bool bForceUpdate)
		{
			if (m_bLockUpdates)
				return;
			int nRow = m_aryRows.IndexOf(oCell.m_objRow);
			int nCol = m_aryCols.IndexOf(oCell.m_objCol);
			if (nRow < 0 || nCol < 0)
				return;
			int y = RowTop(nRow);
			if (y < 0)
				return;
			Invalidate(new Rectangle(ColumnLeft(nCol), y, oCell.m_objCol.Size + 1, oCell.m_objRow.Size + 1));
			if (bForceUpdate)
				Update();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			if (m_bLockUpdates)
				return;
			for (int r = 0; r < m_aryRows.Count; r++)
			{
				CRow oRow = (CRow)m_aryRows[r];
				int y = RowTop(r);
				int x = 0;
				for (int c = 0; c < m_aryCols.Count; c++)
				{
					CColumn oCol = (CColumn)m_aryCols[c];
					CCell oCell = oRow.Cells[c];
					bool bShown = y >= 0 && oRow.Visible && oCol.Visible;
					if (bShown)
					{
						oCell.Draw(x, y, e.Graphics);
						x += oCol.Size;
					}
					Control oCtrl = CellControl(oCell);
					if (oCtrl != null)
						oCtrl.Visible = bShown && oCell.Show;
				}
			}
		}

		/// <summary>
		/// The child control a cell has created, or null.
		/// </summary>
		private static Control CellControl(CCell oCell)
		{
			switch (oCell.CtrlType)
			{
				case CCell.CTRLTYPE.COMBOCTRL:
					return oCell.ComboCtrl;
				case CCell.CTRLTYPE.LISTCTRL:
					return oCell.ListCtrl;
				case CCell.CTRLTYPE.DATETIMECTRL:
					return oCell.DateTimeCtrl;
				case CCell.CTRLTYPE.EDITINTCTRL:
				case CCell.CTRLTYPE.EDITLONGCTRL:
				case CCell.CTRLTYPE.EDITNUMCTRL:
					return oCell.CustTextCtrl;
				case CCell.CTRLTYPE.EDITSTRCTRL:
					return oCell.TextCtrl;
				case CCell.CTRLTYPE.CHECKBOX:
					return oCell.CheckBoxCtrl;
				case CCell.CTRLTYPE.RADIOBUTTON:
					return oCell.RadioButtonCtrl;
				case CCell.CTRLTYPE.LABELCTRL:
					return oCell.LabelCtrl;
				case CCell.CTRLTYPE.BUTTONCTRL:
					return oCell.ButtonCtrl;
				default:
					return null;
			}
		}

		#endregion

		#region mouse

		/// <summary>
		/// The column whose right border lies at x in a fixed row, or -1.
		/// </summary>
		private int BorderAt(int x, int y)
		{
			int nFixedHeight = 0;
			for (int i = 0; i < m_nFixedRows; i++)
				nFixedHeight += ((CRow)m_aryRows[i]).Size;
			if (y >= nFixedHeight)
				return -1;
			for (int c = 0; c < m_aryCols.Count; c++)
			{
				CColumn oCol = (CColumn)m_aryCols[c];
				int nRight = ColumnLeft(c) + oCol.Size;
				if (oCol.Visible && oCol.CanResize && Math.Abs(x - nRight) <= RESIZE_MARGIN)
					return c;
			}
			return -1;
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			m_nResizeCol = BorderAt(e.X, e.Y);
			if (m_nResizeCol >= 0)
			{
				m_oResizeLine = new Line(new Point(e.X, 0), new Point(e.X, ClientSize.Height));
				m_oResizeLine.Draw(this);
				return;
			}
			// A click on a cell outside its control selects the cell and gives its control the
			// focus.
			for (int r = 0; r < m_aryRows.Count; r++)
			{
				int y = RowTop(r);
				CRow oRow = (CRow)m_aryRows[r];
				if (y < 0 || e.Y < y || e.Y >= y + oRow.Size)
					continue;
				for (int c = 0; c < m_aryCols.Count; c++)
				{
					int x = ColumnLeft(c);
					if (e.X >= x && e.X < x + ((CColumn)m_aryCols[c]).Size)
					{
						if (m_eSelectionMode == SelectionModeType.CellSelect)
						{
							if (m_oSelCell != null)
								m_oSelCell.Selected = false;
							m_oSelCell = oRow.Cells[c];
							m_oSelCell.Selected = true;
						}
						oRow.Cells[c].SetFocus();
						return;
					}
				}
			}
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			if (m_nResizeCol >= 0)
			{
				m_oResizeLine.Draw(this);
				m_oResizeLine = new Line(new Point(e.X, 0), new Point(e.X, ClientSize.Height));
				m_oResizeLine.Draw(this);
			}
			else
				Cursor = BorderAt(e.X, e.Y) >= 0 ? Cursors.VSplit : Cursors.Default;
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			if (m_nResizeCol < 0)
				return;
			m_oResizeLine.Draw(this);
			m_oResizeLine = null;
			int nCol = m_nResizeCol;
			m_nResizeCol = -1;
			m_bUserSized = true;
			CColumn oCol = (CColumn)m_aryCols[nCol];
			oCol.Size = Math.Max(e.X - ColumnLeft(nCol), MIN_COL_WIDTH);
			SetCalcWidth(nCol);
			// Cells size their controls only when creating them, so the column's controls are
			// fitted to the new width here.
			foreach (CRow oRow in m_aryRows)
			{
				CCell oCell = oRow.Cells[nCol];
				Control oCtrl = CellControl(oCell);
				if (oCtrl != null && !(oCtrl is CheckBox) && !(oCtrl is RadioButton) && !(oCtrl is Button))
					oCtrl.Width = Math.Max(Math.Min(oCell.CalcWidth, oCol.Size - oCell.m_nRightMargin), 1);
			}
		}

		#endregion

		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			AdjustScrollbars();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && m_objToolTip != null)
			{
				m_objToolTip.Dispose();
				m_objToolTip = null;
			}
			base.Dispose(disposing);
		}
	}
}
