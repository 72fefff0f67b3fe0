using System.Drawing;
using System.Windows.Forms;

namespace Talvato.GridCtrl
{
    /// <summary>
    /// Drawing line between two points
    /// </summary>
    public class Line
    {
        /// <summary>
        /// start point
        /// </summary>
        protected Point m_ptStart;

        /// <summary>
        /// end point
        /// </summary>
        protected Point m_ptEnd;

        /// <summary>
        /// constructor.
        /// </summary>
        /// <param name="ptStart">line start point</param>
        /// <param name="ptEnd">line end point</param>
        public Line(Point ptStart, Point ptEnd)
        {
            m_ptStart = ptStart;
            m_ptEnd = ptEnd;
        }

        /// <summary>
        /// draw a line on the grid.
        /// </summary>
        /// <param name="grid">grid to draw on</param>
        public void Draw(CGridControl grid)
        {
            // DrawReversibleLine works in screen coordinates and inverts the pixels it crosses, so
            // the grid's client points are converted first and drawing the same line again erases
            // it.
            ControlPaint.DrawReversibleLine(grid.PointToScreen(this.m_ptStart), grid.PointToScreen(this.m_ptEnd), SystemColors.Window);
        }
    }
}
