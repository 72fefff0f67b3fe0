/*
 * Represents one grid cell that paints its background and edge lines onto a Graphics and hosts a
 * WinForms control placed over the cell for every type but IMAGECTRL, which is painted directly.
 * Draw takes the cell's top-left corner. Its first call for a type creates the control, fills it
 * from the stored value and adds it to the grid's Controls, and later calls mostly just move it.
 * The stored value is typed by CtrlType, so CtrlType must be set before Value and DefValue, and
 * all three before the first Draw. Appearance setters ask the owning grid to repaint the cell.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Collections; 
using System.Reflection;

namespace Talvato.GridCtrl {
	/// <summary>
	/// Each cell belongs to one row and one column. Its width comes from the column and its height
	/// from the row, and the row's grid supplies the header colour and font, the grid-line mode and
	/// colour, the tooltip and scrolling.
	/// </summary>
	public class CCell 
	{
        /// <summary>
        /// Selects both the control DrawControl creates and the runtime type the Value setter casts
        /// to. Each of the twelve members has a branch in DrawControl and in the Value setter, so
        /// only an integer cast outside this range reaches their default branches.
        /// </summary>
        public enum CTRLTYPE
        {
            LABELCTRL,
            EDITSTRCTRL,
            EDITINTCTRL,
            EDITLONGCTRL,
            EDITNUMCTRL,
            CHECKBOX,
            RADIOBUTTON,
            COMBOCTRL,
            DATETIMECTRL,
            LISTCTRL,
            IMAGECTRL,
            BUTTONCTRL
        };
   
        /// <summary>
        /// When DrawLabel builds its StringFormat, HorizontalAlignment uses LEFT, RIGHT and CENTER
        /// and VerticalAlignment uses TOP, BOTTOM and CENTER; any other member on either axis falls
        /// back to Near there.
        /// </summary>
        public enum ALIGNMENT
        {
           LEFT,
           RIGHT,
           TOP,
           BOTTOM,
           CENTER
        };

        /// <summary>
        /// Bit flags for the cell edges DrawCell may draw, one bit per hex digit so they combine
        /// with OR; GRIDLINE_ALL is 0x1111. For example TOP|LEFT gives 0x0101, which draws the top
        /// and left edges in the grid's Both mode but only the top edge in Horizontal mode.
        /// </summary>
        public enum GRIDSTYLE
        {
            GRIDLINE_ALL    = 0x0001|0x0010|0x0100|0x1000,
            GRIDLINE_TOP    = 0x0001,
            GRIDLINE_BOTTOM = 0x0010,
            GRIDLINE_LEFT   = 0x0100,
            GRIDLINE_RIGHT  = 0x1000
        };
        
        /// <summary>
        /// The grid control passed to the constructor, held as a UserControl. Every control
        /// DrawControl creates is added to its Controls collection, which is what puts it over the
        /// cell.
        /// </summary>
        private UserControl m_objParent;
        /// <summary>
        /// Cell Column
        /// </summary>
		public CColumn m_objCol;
        /// <summary>
        /// Cell Row
        /// </summary>
        public CRow m_objRow;
        /// <summary>
        /// Cell Horizontal Alignment
        /// </summary>
        private ALIGNMENT m_eHAlign;
        /// <summary>
        /// Cell Vertical Alignment
        /// </summary>
        private ALIGNMENT m_eVAlign = CCell.ALIGNMENT.CENTER;
        /// <summary>
        /// Cell Background Color
        /// </summary>
        private Color m_clrBackGround = SystemColors.Control;
        /// <summary>
        /// Cell Font Style
        /// </summary>
        private FontStyle m_eFontStyle;
        /// <summary>
        /// Cell Font
        /// </summary>
        private Font m_Font = Control.DefaultFont;
        /// <summary>
        /// Cell Height
        /// </summary>
        private float m_fHeight = 16;
        /// <summary>
        /// Cell Active Flag
        /// </summary>
        private bool m_bSelected;
        /// <summary>
        /// Cell Right Margin in the Cell
        /// </summary>
        public int m_nRightMargin = 10;
        /// <summary>
        /// Cell Left Margin in the Cell
        /// </summary>
        public int m_nLeftMargin = 10;
        /// <summary>
        /// Cell Color
        /// </summary>
        private Color m_clrTextColor = SystemColors.WindowText;
        /// <summary>
        /// Cell Controll Type
        /// </summary>
        private CTRLTYPE m_eCellCtrl;
        /// <summary>
        /// Cell Object 
        /// </summary>
        private object m_objValue;
        /// <summary>
        /// Default Cell Value
        /// </summary>
        private object m_objDefValue;
        /// <summary>
        /// Cell Data
        /// </summary>
        private object m_objItemData;
        /// <summary>
        /// Image
        /// </summary>
        private Bitmap m_oImage;
        /// <summary>
        /// Grid Line Width
        /// </summary>
        private int m_nGridWidth = 1;
        /// <summary>
        /// Edit Box
        /// </summary>
        private TextBox m_oText;
        /// <summary>
        /// ComboBox Box
        /// </summary>
        private ComboBox m_oCombo;
        /// <summary>
        /// Date Time Box
        /// </summary>
        private DateTimePicker m_oDateTime;
        /// <summary>
        /// List Box
        /// </summary>
        private ListBox m_oListBox;
        /// <summary>
        /// Custom Edit Box
        /// </summary>
        private CustomTextBox m_oCustText;
        /// <summary>
        /// Label Box
        /// </summary>
        private Label m_oLabel;
        /// <summary>
        /// Check Box
        /// </summary>
        private CheckBox m_oChkBox;
        /// <summary>
        /// Radio Button
        /// </summary>
        private RadioButton m_oRadio;
        /// <summary>
        /// Button
        /// </summary>
        private Button m_oButton;
        /// <summary>
        /// Calc Cell Width
        /// </summary>
        private int m_nCalcWidth;
        /// <summary>
        /// Grid Line Style
        /// </summary>
        private int m_nGridStyle;
        /// <summary>
        /// Tip Text
        /// </summary>
        private string m_strTipText = "";
        /// <summary>
        /// Show
        /// </summary>
        private bool m_bShow = true;
        /// <summary>
        /// Event Handler
        /// </summary>
        public EventHandler m_evtClick;
        /// <summary>
        /// Row And Col
        /// </summary>
        private uint m_rowcol = 0xffffffff;
		
        /// <summary>
        /// Stores row, column and grid, then turns on all four edge bits. The row is assigned
        /// before GridLineStyle because that setter calls Invalidate, which reaches the grid
        /// through the row; a null row turns that call into a no-op.
        /// </summary>
        public CCell(CRow row, CColumn col,CGridControl oCtrl)
		{
            m_objCol = col;
            m_objRow = row;
            m_objParent = oCtrl;
            GridLineStyle = (int)CCell.GRIDSTYLE.GRIDLINE_ALL;
		}

        /// <summary>
        /// Cell size is not stored in the cell: width is the column's Size and height the row's
        /// Size, so resizing a column or row changes every cell in it on the next Draw.
        /// </summary>
        protected Size GetSize()
        {
            
            return new Size(m_objCol.Size,m_objRow.Size);
        }

        /// <summary>
        /// Requested width for combo, list and date controls. DrawControl uses it only when it is
        /// smaller than the cell width; otherwise the control takes the cell width less the right
        /// margin. It is read only when the control is created and has no effect on other types.
        /// </summary>
        public virtual int CalcWidth
        {
            get
            {
                return m_nCalcWidth;
            }
            set
            {
                m_nCalcWidth = value;   
            }
        }

        /// <summary>
        /// Initial selection text for combo and list cells, used only when DrawControl creates the
        /// control. For every other type the getter returns null and the setter does nothing, so
        /// CtrlType must be set to COMBOCTRL or LISTCTRL first or the value is dropped.
        /// </summary>
        public object DefValue
        {
            get
            {
                if (m_eCellCtrl == CCell.CTRLTYPE.COMBOCTRL || m_eCellCtrl == CCell.CTRLTYPE.LISTCTRL)
                    return m_objDefValue;
                else
                    return null;
            }
            set
            {
                if (m_eCellCtrl == CCell.CTRLTYPE.COMBOCTRL || m_eCellCtrl == CCell.CTRLTYPE.LISTCTRL)
                    m_objDefValue = value;
            }
        }

        /// <summary>
        /// Caller-owned data carried with the cell; nothing in this class reads it.
        /// </summary>
        public object ItemData
        {
            get
            {
                return m_objItemData;
            }
            set
            {
                m_objItemData = value;
            }
        }

        /// <summary>
        /// Stores the flag and, when the control for the current type already exists, sets both
        /// Visible and TabStop, so a hidden cell is also skipped by the Tab key. Label and image
        /// cells have no branch, and before the first Draw only the flag changes.
        /// </summary>
        public bool Show
        {
            get
            {
                return m_bShow;
            }
            set
            {
                m_bShow = value;
                switch ( m_eCellCtrl )
                {
                    case CCell.CTRLTYPE.COMBOCTRL:
                        if (m_oCombo != null)
                        {
                            if (m_bShow)
                            {
                                m_oCombo.Visible = true;
                                m_oCombo.TabStop = true;
                            }
                            else
                            {
                                m_oCombo.Visible = false;
                                m_oCombo.TabStop = false;
                            }
                        }
                        break;
                    case CCell.CTRLTYPE.LISTCTRL:
                        if (m_oListBox != null)
                        {
                            if (m_bShow)
                            {
                                m_oListBox.Visible = true;
                                m_oListBox.TabStop = true;
                            }
                            else
                            {
                                m_oListBox.Visible = false;
                                m_oListBox.TabStop = false;
                            }
                        }
                        break;
                    case CCell.CTRLTYPE.DATETIMECTRL:
                        if (m_oDateTime != null)
                        {
                            if (m_bShow)
                            {
                                m_oDateTime.Visible = true;
                                m_oDateTime.TabStop = true;
                            }
                            else
                            {
                                m_oDateTime.Visible = false;
                                m_oDateTime.TabStop = false;
                            }
                        }
                        break;
                    case CCell.CTRLTYPE.EDITINTCTRL:
                    case CCell.CTRLTYPE.EDITLONGCTRL:
                    case CCell.CTRLTYPE.EDITNUMCTRL:
                        if (m_oCustText != null)
                        {
                            if (m_bShow)
                            {
                                m_oCustText.Visible = true;
                                m_oCustText.TabStop = true;
                            }
                            else
                            {
                                m_oCustText.Visible = false;
                                m_oCustText.TabStop = false;
                            }
                        }
                        break;
                    case CCell.CTRLTYPE.EDITSTRCTRL:
                        if (m_oText != null)
                        {
                            if (m_bShow)
                            {
                                m_oText.Visible = true;
                                m_oText.TabStop = true;
                            }
                            else
                            {
                                m_oText.Visible = false;
                                m_oText.TabStop = false;
                            }
                        }
                        break;
                    case CCell.CTRLTYPE.CHECKBOX:
                        if (m_oChkBox != null)
                        {
                            if (m_bShow)
                            {
                                m_oChkBox.Visible = true;
                                m_oChkBox.TabStop = true;
                            }
                            else
                            {
                                m_oChkBox.Visible = false;
                                m_oChkBox.TabStop = false;
                            }
                        }
                        break;
                    case CCell.CTRLTYPE.RADIOBUTTON:
                        if (m_oRadio != null)
                        {
                            if (m_bShow)
                            {
                                m_oRadio.Visible = true;
                                m_oRadio.TabStop = true;
                            }
                            else
                            {
                                m_oRadio.Visible = false;
                                m_oRadio.TabStop = false;
                            }
                        }
                        break;
                    case CCell.CTRLTYPE.BUTTONCTRL:
                        if (m_oButton != null)
                        {
                            if (m_bShow)
                            {
                                m_oButton.Visible = true;
                                m_oButton.TabStop = true;
                            }
                            else
                            {
                                m_oButton.Visible = false;
                                m_oButton.TabStop = false;
                            }
                        }
                        break;
                    default:
                        break;
                }
            }
        }

        /// <summary>
        /// The stored value depends on CtrlType. It is an ArrayList of items for combo and list, a
        /// DateTime, a long, int or double for the numeric edits, and a bool for check and radio.
        /// It is display text for label and string edits, and a manifest resource name for button
        /// and image cells.
        /// </summary>
        public object Value
        {
            get
            {
                // Once the control exists, the getter copies its current state into the stored
                // value before returning it, so reading Value overwrites what was set. For
                // example, a combo filled from an ArrayList returns that ArrayList until an item
                // is picked, then returns the selected item, and the ArrayList is no longer held.
                switch ( m_eCellCtrl )
                {
                    case CCell.CTRLTYPE.COMBOCTRL:
                        // With no selection the stored value is left as it is rather than replaced
                        // by null.
                        if ( m_oCombo != null  && m_oCombo.SelectedIndex != -1 )
                        {
                            m_objValue = m_oCombo.SelectedItem;
                        }
                        break;
                    case CCell.CTRLTYPE.LISTCTRL:
                        if ( m_oListBox != null && m_oListBox.SelectedIndex != -1)
                        {
                            m_objValue = m_oListBox.SelectedItem;
                        }
                        break;
                    case CCell.CTRLTYPE.DATETIMECTRL:
                        if ( m_oDateTime != null )
                        {
                            m_objValue = m_oDateTime.Value;
                        }
                        break;
                    // All three numeric edits return the box's raw Text string, not the int, long
                    // or double the setter accepts; parsing is checked only in ValidateCellValue.
                    case CCell.CTRLTYPE.EDITINTCTRL:
                    case CCell.CTRLTYPE.EDITLONGCTRL:
                    case CCell.CTRLTYPE.EDITNUMCTRL:
                        if ( m_oCustText != null )
                        {
                            m_objValue = m_oCustText.Text;
                        }
                        break;
                    case CCell.CTRLTYPE.EDITSTRCTRL:  
                        if ( m_oText != null )
                        {
                            m_objValue = m_oText.Text;
                        }
                        break;                      
                    case CCell.CTRLTYPE.CHECKBOX:                      
                         if ( m_oChkBox != null )
                         {
                             m_objValue = m_oChkBox.Checked;
                         }
                         break;
                    case CCell.CTRLTYPE.RADIOBUTTON:
                         if ( m_oRadio != null )
                         {
                             m_objValue = m_oRadio.Checked;
                         }
                         break;
                    // Label and button cells return the stored string unchanged; their controls
                    // are never read back.
                    case CCell.CTRLTYPE.LABELCTRL:
                         break;
                    case CCell.CTRLTYPE.BUTTONCTRL:
                        break;
                    // Among the defined members only IMAGECTRL reaches this branch, so reading
                    // Value on an image cell gives null while its resource name stays in the
                    // stored field.
                    default:
                        return null;
                }
                return m_objValue;
            }
            set
            {
                // Each case unboxes or casts to the type named by CtrlType, so a mismatch throws:
                // an int cell given a boxed long raises InvalidCastException, and null for a
                // value-type case raises NullReferenceException. Null passes for the ArrayList and
                // string cases. Only the stored value changes; an existing control keeps showing
                // what it had.
                switch ( m_eCellCtrl )
                {
                    case CCell.CTRLTYPE.COMBOCTRL:
                        // The list must be complete before the first Draw, because its items are
                        // copied into the combo or list box only when that control is created.
                        m_objValue = (ArrayList)value;
                        break;
                    case CCell.CTRLTYPE.LISTCTRL:
                        m_objValue  = (ArrayList)value;
                        break;
                    case CCell.CTRLTYPE.DATETIMECTRL:
                        m_objValue = (DateTime)value;
                        break;
                    case CCell.CTRLTYPE.EDITLONGCTRL:
                        m_objValue = (long)value;
                        break;
                    case CCell.CTRLTYPE.EDITINTCTRL:
                        m_objValue = (int)value;
                        break;
                    case CCell.CTRLTYPE.EDITNUMCTRL:
                        m_objValue = (double)value;                                             
                        break;
                    case CCell.CTRLTYPE.LABELCTRL:
                    case CCell.CTRLTYPE.EDITSTRCTRL:
                    case CCell.CTRLTYPE.BUTTONCTRL:
                        m_objValue = (string)value;
                        break;
                    case CCell.CTRLTYPE.CHECKBOX:
                    case CCell.CTRLTYPE.RADIOBUTTON: 
                         m_objValue = (bool)value;
                        break;
                    // For an image cell the string names a resource embedded in the assembly
                    // holding this class, which is loaded on the first Draw.
                    case CCell.CTRLTYPE.IMAGECTRL:
                        m_objValue = (string)value;
                        break;
                    default:
                        // Reached only by a CTRLTYPE value outside the defined members.
                        throw new System.FormatException();
                }             
            }
        }

        /// <summary>
        /// This accessor and the other control accessors return null until the first Draw for the
        /// matching type creates the control.
        /// </summary>
        public TextBox TextCtrl
        {
            get
            {
                return m_oText;
            }
        }

        public ComboBox ComboCtrl
        {
            get
            {
                return m_oCombo;
            }
        }

        public DateTimePicker DateTimeCtrl
        {
            get
            {
                return m_oDateTime;
            }
        }

        public ListBox ListCtrl
        {
            get
            {
                return m_oListBox;
            }
        }

        public CustomTextBox CustTextCtrl
        {
            get
            {
                return m_oCustText;
            }
        }

        public CheckBox CheckBoxCtrl
        {
            get
            {
                return m_oChkBox;
            }
        }

        public RadioButton RadioButtonCtrl
        {
            get
            {
                return m_oRadio;
            }
        }

        public Label LabelCtrl
        {
            get
            {
                return m_oLabel;
            }
        }

        /// <summary>
        /// For an image cell, a bitmap set here before the first Draw is painted as it is and the
        /// resource named by Value is not loaded. For a button cell, a bitmap found through Value
        /// replaces it; otherwise it only affects the button's height and is not assigned to the
        /// button's Image.
        /// </summary>
        public Bitmap ImageCtrl
        {
            get
            {
                return m_oImage;
            }
            set
            {
                m_oImage = value;
            }
        }

        public Button ButtonCtrl
        {
            get
            {
                return m_oButton;
            }
        }

        /// <summary>
        /// Read each time a hosted control raises MouseHover, so a change takes effect on the next
        /// hover without redrawing.
        /// </summary>
        public string TipText
        {
            get
            {
               return m_strTipText; 
            }
            set
            {
               m_strTipText = value ;
            }
        }

        public float TextHeight
        {
            get
            {
                return m_fHeight;
            }
            set
            {
                m_fHeight =  value;        
            }
        }

        /// <summary>
        /// Unlike the other appearance setters this one passes true to the grid's InvalidateCell;
        /// the drawing code in this class does not read the flag.
        /// </summary>
        public bool Selected
        {
            get
            {
                return m_bSelected;
            }
            set
            {
                m_bSelected = value;
                Invalidate(true);
            }
        }

        /// <summary>
        /// Used for the text brush in DrawLabel; the Label control created by DrawControl is not
        /// given this colour.
        /// </summary>
        public Color TextColor
        {
            get
            {
                return m_clrTextColor;
            }
            set
            {
                m_clrTextColor = value;
                Invalidate(false);
            }
        }

        public FontStyle FontStyle
        {
            get
            {
                return m_eFontStyle;
            }
            set
            {
                m_eFontStyle = value;
                Invalidate(false);
            }
        }

        /// <summary>
        /// Each created control receives a clone of this font when it is created, so a later change
        /// reaches only controls created afterwards and text painted by DrawLabel.
        /// </summary>
        public Font CellFont
        {
            get
            {
                return m_Font;
            }
            set
            {
                m_Font = value;
                Invalidate(false);
            }
        }

        /// <summary>
        /// Applies to text painted by DrawLabel; label controls always use MiddleLeft.
        /// </summary>
        public ALIGNMENT HorizontalAlignment
		{
			get
			{
				return m_eHAlign;
			}
			set
			{
				m_eHAlign = value;
                Invalidate(false);
			}
		}

        public ALIGNMENT VerticalAlignment
        {
            get
            {
                return m_eVAlign;
            }
            set
            {
                m_eVAlign = value;
                Invalidate(false);
            }
        }

        public Color BackColor
        {
            get
            {
                return m_clrBackGround;
            }
            set
            {
                m_clrBackGround = value;
               
                Invalidate(false);
            }
        }

		/// <summary>
		/// Changing the type does not remove a control already created for the old type. Show,
		/// Value and SetFocus move to the new type's control, which the next Draw creates. EDITINT,
		/// EDITLONG and EDITNUM share one CustomTextBox, so switching among them keeps the existing
		/// box with its IntOnly or DecimalOnly setting.
		/// </summary>
		public CTRLTYPE CtrlType
		{
			get
			{
				return m_eCellCtrl;
			}
			set
			{
				m_eCellCtrl = value;
                Invalidate(false);
			}
		}

        /// <summary>
        /// A mask of GRIDSTYLE bits. DrawCell tests each bit on its own, and the grid's GridLine
        /// mode decides which bits can take effect.
        /// </summary>
        public int GridLineStyle
        {
            get
            {
                return m_nGridStyle;
            }
            set
            {
                m_nGridStyle = value;
                Invalidate(false);
            }
        }
        
        /// <summary>
        /// Builds the cell rectangle from the given corner and the column and row sizes, paints
        /// background and lines, then places or paints the content. Header and body cells take the
        /// same path; header colouring is decided inside DrawCell and the label branch of
        /// DrawControl.
        /// </summary>
        public virtual void Draw( int  x , int y , Graphics g  )
		{
			Rectangle rcCellBound = new Rectangle(x,y,GetSize().Width,GetSize().Height);

            if(m_objRow.Header == true || m_objCol.Header == true)
            {
                DrawCell(g,rcCellBound);
                DrawControl(x,y,rcCellBound, g);
            }
            else
            {
                DrawCell(g,rcCellBound);
                DrawControl(x,y,rcCellBound, g);
            }
        }
       
        /// <summary>
        /// control Drow
        /// </summary>
        /// <param name="nX"></param>
        /// <param name="nY"></param>
        /// <param name="rcBound"></param>
        /// <param name="g"></param>

        protected void DrawControl(int nX , int nY, Rectangle rcBound , Graphics g)
        {
            // Content starts after the left margin, so with x = 50 and the default margin of 10 it
            // begins at 60. For label, edit and other full-width controls the right margin is
            // taken off the cell width, so a 120-pixel cell gives a 110-pixel control.
            nX += m_nLeftMargin;
            switch ( m_eCellCtrl )
            {
                case CCell.CTRLTYPE.COMBOCTRL:
                    // The combo is built once. Later Draw calls only recentre it vertically, so
                    // the items, selection, size and font set here are not refreshed from the
                    // cell's fields.
                    if (m_oCombo == null)
                    {
                        m_oCombo = new ComboBox();
                        // DropDownList limits the combo to its items, so no value outside the
                        // stored list can be typed.
                        m_oCombo.DropDownStyle = ComboBoxStyle.DropDownList;
                        // In a column whose Virtual flag is set the combo starts at the x without
                        // the margin; this location is replaced once the control has been added.
                        if (m_objCol.Virtual == true)
                            m_oCombo.Location = new Point(nX-m_nLeftMargin,nY);
                        else
                            m_oCombo.Location = new Point(nX,nY);
                        m_oCombo.Font = (Font)this.CellFont.Clone() ;
                        // With CalcWidth 80 in a 120-pixel cell the width is 80; with CalcWidth
                        // 150 it is 120 - 10 = 110. CalcWidth left at its default of 0 is smaller
                        // than any positive cell width, so 0 is the width requested.
                        if (CalcWidth < rcBound.Width)
                            m_oCombo.Size = new Size(CalcWidth,rcBound.Height);
                        else
                            m_oCombo.Size = new Size(rcBound.Width-m_nRightMargin,rcBound.Height);
                        // The stored value must be an ArrayList here; each element becomes one
                        // item, in order.
                        if (m_objValue != null)
                        {
                            IEnumerator iter = ((ArrayList)(m_objValue)).GetEnumerator();
                            while ( iter.MoveNext() )
                            {
                                m_oCombo.Items.Add(iter.Current);
                            }
                        }
                        // FindStringExact matches whole item text ignoring case, so DefValue "red"
                        // selects an item "Red". The loop body runs once: a match is selected and
                        // the break exits, and no match ends the loop with nothing selected. An
                        // empty DefValue text skips the search.
                        if (this.DefValue != null)
                        {
                            string str = DefValue.ToString() ;
                            if (str.Length > 0)
                            {
                                int nSel = -1;
                                do
                                {
                                    nSel = m_oCombo.FindStringExact(str);
                                    if (nSel != -1)
                                    {
                                        m_oCombo.SelectedIndex = nSel;
                                        m_oCombo.SelectedItem = DefValue;
                                        m_oCombo.SelectedText = str;
                                        break;
                                    }
                                }while (nSel != -1 );
                            }
                        }
                        else
                        {
                            m_oCombo.SelectedItem = "";
                        }
                        // Hover shows the cell's TipText through the grid's tooltip, and entering
                        // the control asks the grid to scroll the row into view. Both handlers are
                        // attached once because this block runs only at creation.
                        m_oCombo.MouseHover += new EventHandler(Mouse_Hover);
                        m_oCombo.Enter += new EventHandler(Ctrl_Enter);
                        m_oCombo.TabStop = true;
                        m_objParent.Controls.Add(m_oCombo);
                        // The final position uses the control's actual height after it has been
                        // added. A 24-pixel cell with a 21-pixel combo gives an offset of (24 -
                        // 21) / 2 = 1, and a control taller than the cell gets a negative offset
                        // and overlaps its neighbours.
                        m_oCombo.Location = new Point(nX,nY+((rcBound.Height-m_oCombo.Size.Height)/2));
                    }
                    else
                    {
                        // Later draws recompute only the location, which keeps the control over
                        // its cell as the grid scrolls or resizes. The width chosen at creation
                        // stays.
                        m_oCombo.Location = new Point(nX,nY+((rcBound.Height-m_oCombo.Size.Height)/2));

                    }
                    break;
                case CCell.CTRLTYPE.LISTCTRL:
                    // List box creation follows the combo branch without the Virtual-column
                    // offset, and its default selection uses prefix matching.
                    if (m_oListBox == null)
                    {
                        m_oListBox = new ListBox();
                        m_oListBox.Location = new Point(nX,nY);
                        m_oListBox.Font = (Font)this.CellFont.Clone();

                        if (CalcWidth < rcBound.Width)
                            m_oListBox.Size = new Size(CalcWidth,rcBound.Height);
                        else
                            m_oListBox.Size = new Size(rcBound.Width-m_nRightMargin,rcBound.Height);
                        if (m_objValue != null)
                        {
                            IEnumerator iter = ((ArrayList)(m_objValue)).GetEnumerator();
                            while ( iter.MoveNext() )
                            {
                                m_oListBox.Items.Add(iter.Current);
                            }
                        }
                        int nSel = -1;
                        int nFirst = -1;
                        // FindString matches by prefix, ignoring case, searching after nSel and
                        // wrapping to the top. The loop ends when the search hits the first
                        // match again, finds nothing, or nSel has reached the last index.
                        if (DefValue != null)
                        {
                            string str = DefValue.ToString();
                            do
                            {
                                // Example with items Apple, apricot, Banana and DefValue "ap": the
                                // first search finds 0, which is selected and kept as nFirst; the
                                // next finds 1 and selects it; the next wraps to 0, equals nFirst,
                                // and ends the loop. In the ListBox's default single-selection
                                // mode each SetSelected replaces the previous selection, so index
                                // 1 stays selected.
                                if (nSel >= (m_oListBox.Items.Count-1))
                                    break;
                                nSel = m_oListBox.FindString(str,nSel);
                                if (nSel != -1 )
                                {
                                    if (m_oListBox.SelectedIndices.Count > 0)
                                    {
                                        if (nSel == nFirst)
                                            break;
                                    }
                                    else
                                        nFirst = nSel;

                                    m_oListBox.SetSelected(nSel,true);

                                }
                            }while (nSel != -1 );
                        }
                        else
                        {
                            m_oListBox.Text = "";
                        }

                        m_oListBox.MouseHover += new EventHandler(Mouse_Hover);
                        m_oListBox.Enter += new EventHandler(Ctrl_Enter);
                        m_oListBox.TabStop = true;
                        m_objParent.Controls.Add(m_oListBox);
                        m_oListBox.Location = new Point(nX,nY+((rcBound.Height-m_oListBox.Size.Height)/2));
                    }
                    else
                    {
                            m_oListBox.Location = new Point(nX,nY+((rcBound.Height-m_oListBox.Size.Height)/2));
                    }
                    break;
                case CCell.CTRLTYPE.DATETIMECTRL:
                    // The stored value must be a boxed DateTime, as the Value setter ensures;
                    // without one the picker keeps its initial date. The Short format shows the
                    // date without the time.
                    if (m_oDateTime == null)
                    {
                        m_oDateTime = new DateTimePicker();
                        m_oDateTime.Location = new Point(nX,nY);
                        m_oDateTime.Font = (Font)this.CellFont.Clone();

                        if ( m_objValue != null )
                        {
                            m_oDateTime.Value = (DateTime)m_objValue;
                        }
                        
                        if (CalcWidth < rcBound.Width)
                            m_oDateTime.Size = new Size(CalcWidth,rcBound.Height);
                        else
                            m_oDateTime.Size = new Size(rcBound.Width-m_nRightMargin,rcBound.Height);

                        m_oDateTime.DropDownAlign = LeftRightAlignment.Left;
                        m_oDateTime.Format =  DateTimePickerFormat.Short;

                        m_oDateTime.MouseHover += new EventHandler(Mouse_Hover);
                        m_oDateTime.Enter += new EventHandler(Ctrl_Enter);
                        m_oDateTime.TabStop = true;
                        m_objParent.Controls.Add(m_oDateTime);
                        m_oDateTime.Location = new Point(nX,nY+((rcBound.Height-m_oDateTime.Size.Height)/2));
                    }
                    else
                    {
                        m_oDateTime.Location = new Point(nX,nY+((rcBound.Height-m_oDateTime.Size.Height)/2));
                    }
                    break;
                case CCell.CTRLTYPE.EDITINTCTRL:
                case CCell.CTRLTYPE.EDITLONGCTRL:
                    // Int and long cells share this branch and the same CustomTextBox field with
                    // IntOnly set, while EDITNUM sets DecimalOnly instead. The stored number is
                    // shown through ToString, so a long 1234567890123 appears as that digit
                    // string.
                    if (m_oCustText == null)
                    {
                        m_oCustText = new CustomTextBox();
                        m_oCustText.Location = new Point(nX,nY);
                        m_oCustText.Size = new Size(rcBound.Width-m_nRightMargin,rcBound.Height);
                        m_oCustText.Font = (Font)this.CellFont.Clone();
                        m_oCustText.BorderStyle = BorderStyle.Fixed3D;
                        if ( m_objValue != null )
                        {
                            m_oCustText.Text = m_objValue.ToString();       
                        }
                        m_oCustText.IntOnly = true;
                        m_oCustText.MouseHover += new EventHandler(Mouse_Hover);
                        m_oCustText.Enter += new EventHandler(Ctrl_Enter);
                        m_oCustText.TabStop = true;
                        m_objParent.Controls.Add(m_oCustText);
                        // Centring uses the box's height after it joins the grid, because a
                        // single-line box sets its own height from its font rather than keeping
                        // the cell height requested above.
                        m_oCustText.Location = new Point(nX,nY+(rcBound.Height-m_oCustText.Size.Height)/2);
                    }
                    else
                    {
                        m_oCustText.Location = new Point(nX,nY+((rcBound.Height-m_oCustText.Size.Height)/2));
                    }
                    break;
                case CCell.CTRLTYPE.EDITNUMCTRL:
                    if (m_oCustText == null)
                    {

                        m_oCustText = new CustomTextBox();
                        m_oCustText.Location = new Point(nX,nY);
                        m_oCustText.Size = new Size(rcBound.Width-m_nRightMargin,rcBound.Height);
                        m_oCustText.Font = (Font)this.CellFont.Clone();
                        m_oCustText.BorderStyle = BorderStyle.Fixed3D;
                        if ( m_objValue != null )
                        {
                            m_oCustText.Text = m_objValue.ToString();       
                        }
                        m_oCustText.DecimalOnly = true;
                        m_oCustText.MouseHover += new EventHandler(Mouse_Hover);
                        m_oCustText.Enter += new EventHandler(Ctrl_Enter);
                        m_oCustText.TabStop = true;
                        // The creating call leaves the decimal box at the cell's top edge. It is
                        // centred from the next Draw onwards.
                        m_objParent.Controls.Add(m_oCustText);
                    }
                    else
                    {
                        m_oCustText.Location = new Point(nX,nY+((rcBound.Height-m_oCustText.Size.Height)/2));
                    }
                    break;
                case CCell.CTRLTYPE.EDITSTRCTRL:
                    // Any text is accepted while typing; ValidateCellValue later rejects empty or
                    // whitespace-only text.
                    if (m_oText == null)
                    {
                        m_oText = new TextBox();
                        m_oText.Location = new Point(nX,nY);
                        m_oText.Font = (Font)this.CellFont.Clone();
                        m_oText.Size = new Size(rcBound.Width-m_nRightMargin,rcBound.Height);
                        m_oText.BorderStyle = BorderStyle.Fixed3D;

                        if ( m_objValue != null )
                        {
                            m_oText.Text = m_objValue.ToString();
                        }
                        
                        m_oText.MouseHover += new EventHandler(Mouse_Hover);
                        m_oText.Enter += new EventHandler(Ctrl_Enter);
                        m_oText.TabStop = true;
                        // As with the decimal box, the string box is centred only from the next
                        // Draw after the one that created it.
                        m_objParent.Controls.Add(m_oText);
                    }
                    else
                    {
                        m_oText.Location = new Point(nX,nY+((rcBound.Height-m_oText.Size.Height)/2));
                    }
                    break;
                    
                case CCell.CTRLTYPE.BUTTONCTRL:
                    // The button keeps the default size of a new Button apart from the height rule
                    // below; neither rcBound nor CalcWidth sizes it.
                    if (m_oButton == null)
                    {
                        m_oButton = new Button();
                        if (m_objCol.Virtual == true)
                            m_oButton.Location = new Point(nX-m_nLeftMargin,nY);
                        else
                            m_oButton.Location = new Point(nX,nY);
                        m_oButton.Font = (Font)this.CellFont.Clone() ;
                        m_oButton.FlatStyle = FlatStyle.Standard;

                        // The cell's RowCol value is copied onto the button's Tag as a boxed uint,
                        // where a Click handler that receives the button as sender can read it. It
                        // is copied once, so RowCol must be set before the first Draw.
                        m_oButton.Tag = m_rowcol;
                        
                        if ( m_objValue != null)
                        {
                            // GetExecutingAssembly returns the assembly containing this class, so
                            // the resource named by the stored string must be embedded there. An
                            // unknown name yields a null stream and the button gets no image.
                            System.IO.Stream myStream = (System.Reflection.Assembly.GetExecutingAssembly()).GetManifestResourceStream((string)m_objValue);
                            if (myStream != null )
                            {
                                m_oImage = new Bitmap(myStream);
                                m_oButton.Image = m_oImage;
                                // MakeTransparent treats the colour of pixel (1,1) as background
                                // and clears every pixel of that colour. The image therefore needs
                                // to be at least 2 by 2, and any pixel matching that colour turns
                                // transparent as well.
                                m_oImage.MakeTransparent(m_oImage.GetPixel(1,1));
                                m_oButton.Image = m_oImage;
                            }
                        }
                        
                        if ( m_oImage != null )
                        {
                            // The button grows to the image height plus one only when the image is
                            // taller than the button and shorter than the cell. With the default
                            // 23-pixel button, a 32-pixel image in a 40-pixel cell gives 33; in a
                            // 30-pixel cell the button stays 23.
                            if ( m_oImage.Size.Height > m_oButton.Size.Height)
                            {
                                if ( m_oImage.Size.Height < rcBound.Height)
                                    m_oButton.Size = new Size(m_oButton.Size.Width,m_oImage.Size.Height+1);
                                else
                                    m_oButton.Size = new Size(m_oButton.Size.Width,m_oButton.Size.Height);
                            }
                        }

                        // The click handler must be in m_evtClick before the first Draw; a handler
                        // assigned later never reaches the button.
                        if ( m_evtClick != null )
                        {
                            m_oButton.Click += m_evtClick;
                        }
                        
                        m_oButton.Enter += new EventHandler(Ctrl_Enter);
                        m_oButton.TabStop = true;
                        m_objParent.Controls.Add(m_oButton);
                    }
                    else
                    {
                        m_oButton.Location = new Point(nX,nY+((rcBound.Height-m_oButton.Size.Height)/2));
                    }
                    break;
                case CCell.CTRLTYPE.LABELCTRL:
                    // Labels sit one pixel below the cell top and are two pixels shorter than the
                    // cell, leaving a pixel of the painted cell above and below. They get no hover
                    // or focus handlers and have no branch in Show or SetFocus.
                    if (m_oLabel == null)
                    {
                        m_oLabel = new Label();
                        m_oLabel.Location = new Point(nX,nY+1);
                        m_oLabel.Font = (Font)this.CellFont.Clone();
                        m_oLabel.Size = new Size(rcBound.Width-m_nRightMargin,rcBound.Height-2);
                        m_oLabel.BorderStyle = BorderStyle.None;
                       
                        if ( m_objValue != null )
                        {
                            m_oLabel.Text = m_objValue.ToString();
                        }
                        // Header cells use the grid's HeaderColor, matching the fill DrawCell
                        // paints behind the label; other cells use BackColor as it is at creation.
                        if (this.m_objRow.Header == true || this.m_objCol.Header == true)
                            m_oLabel.BackColor = m_objRow.m_oGridCtrl.HeaderColor;
                        else
                            m_oLabel.BackColor = m_clrBackGround;
                        // Text is always middle-left, so the cell's alignment properties do not
                        // affect label cells.
                        m_oLabel.TextAlign = ContentAlignment.MiddleLeft;
                        m_objParent.Controls.Add(m_oLabel);
                    }
                    else
                    {
                        m_oLabel.Location = new Point(nX,nY+((rcBound.Height-m_oLabel.Size.Height)/2)+1);
                    }
                    break;

                case CCell.CTRLTYPE.CHECKBOX:
                    // The box is half the cell in each direction and is centred after being added.
                    // A 100 by 24 cell at x = 0 gives a 50 by 12 box at x = 10 + (100 - 50) / 2 =
                    // 35 and y = (24 - 12) / 2 = 6, the left margin pushing it right. The empty
                    // Text leaves only the glyph.
                    if (m_oChkBox == null)
                    {
                        m_oChkBox = new CheckBox();
                        m_oChkBox.Location = new Point(nX+rcBound.Width/2,nY+rcBound.Height/2);
                        m_oChkBox.Size = new Size(rcBound.Width/2,rcBound.Height/2);
                        m_oChkBox.Font = (Font)this.CellFont.Clone();
                        if ( m_objValue != null )
                        {
                            m_oChkBox.Checked = (bool)m_objValue;
                        }
                       
                        m_oChkBox.Text = "";
                        m_oChkBox.Enter += new EventHandler(Ctrl_Enter);
                        m_objParent.Controls.Add(m_oChkBox);
                        m_oChkBox.TabStop = true;
                        m_oChkBox.Location = new Point(nX+(rcBound.Width-m_oChkBox.Size.Width)/2,nY+(rcBound.Height-m_oChkBox.Size.Height)/2);
                    }
                    else
                    {
                        m_oChkBox.Location = new Point(nX+(rcBound.Width-m_oChkBox.Size.Width)/2,nY+(rcBound.Height-m_oChkBox.Size.Height)/2);
                    }
                    break;
                case CCell.CTRLTYPE.RADIOBUTTON:
                    // Every radio button is added directly to the grid, so all radio cells share
                    // one container; with the default AutoCheck, checking one unchecks the others.
                    // Sizing and centring follow the check box branch.
                    if (m_oRadio == null)
                    {
                        m_oRadio = new RadioButton();
                        m_oRadio.Location = new Point(nX,nY+rcBound.Height/2);
                        m_oRadio.Size = new Size(rcBound.Width/2,rcBound.Height/2);
                        m_oRadio.Font = (Font)this.CellFont.Clone();
                        
                        if ( m_objValue != null )
                        {
                            m_oRadio.Checked = (bool)m_objValue;
                        }
                       
                        m_oRadio.Text = "";
                        m_oRadio.Enter += new EventHandler(Ctrl_Enter);
                        m_objParent.Controls.Add(m_oRadio);
                        m_oRadio.TabStop = true;
                        m_oRadio.Location = new Point(nX+(rcBound.Width-m_oRadio.Size.Width)/2,nY+(rcBound.Height-m_oRadio.Size.Height)/2);
                    }
                    else
                    {
                        m_oRadio.Location = new Point(nX+(rcBound.Width-m_oRadio.Size.Width)/2,nY+(rcBound.Height-m_oRadio.Size.Height)/2);
                    }
                    break;
                // Image cells create no control: the bitmap is painted onto the Graphics on every
                // Draw, centred in the cell width less the right margin. With x = 0, a 100-pixel
                // cell and a 16-pixel image it lands at 10 + (100 - 10 - 16) / 2 = 47.
                case CCell.CTRLTYPE.IMAGECTRL:
                    // create new
                    if (m_oImage == null)
                    {
                        try
                        {
                            if ( m_objValue != null)
                            {
                                System.IO.Stream myStream = (System.Reflection.Assembly.GetExecutingAssembly()).GetManifestResourceStream((string)m_objValue);
                                if (myStream != null )
                                {
                                    m_oImage = new Bitmap(myStream);
                                    m_oImage.MakeTransparent(m_oImage.GetPixel(1,1));
                                    g.DrawImage(m_oImage,nX+(rcBound.Width-m_nRightMargin-m_oImage.Size.Width)/2,nY+(rcBound.Height-m_oImage.Size.Height)/2,m_oImage.Size.Width,m_oImage.Size.Height);
                                }
                            }
                            
                        }
                        catch(Exception exp)
                        {
                            // A failure while loading or painting is written to debug output and
                            // the cell is left blank. If it happened before the bitmap was
                            // assigned, the next Draw tries the resource again.
                            System.Diagnostics.Debug.WriteLine( exp.Message + "\n");
                        }
                    }
                    else
                    {
                        if (m_oImage != null)
                            g.DrawImage(m_oImage,nX+(rcBound.Width-m_nRightMargin-m_oImage.Size.Width)/2,nY+(rcBound.Height-m_oImage.Size.Height)/2,m_oImage.Size.Width,m_oImage.Size.Height);
                    }
                    break;
                default:
                    // Only a CTRLTYPE value outside the twelve defined members gets here, and the
                    // exception propagates out of Draw.
                    throw new System.FormatException("not supported");
            }
        }

        /// <summary>
        /// Cell Drow
        /// </summary>
        /// <param name="g"></param>
        /// <param name="rcBoundRect"></param>

        private void DrawCell(Graphics g  , Rectangle rcBoundRect)
        {
            // Fills the whole rectangle first, then draws only the edges that both the grid's mode
            // and this cell's GridLineStyle bits allow. Right and Bottom equal X + Width and Y +
            // Height, so those edges fall on the first pixel of the neighbouring cell, the same
            // line that cell uses for its left or top.
            Color clrBack;
            if (this.m_objRow.Header == true || this.m_objCol.Header == true)
                clrBack = m_objRow.m_oGridCtrl.HeaderColor;
            else
                clrBack = m_clrBackGround;
            using (SolidBrush oBrush = new SolidBrush(clrBack))
                g.FillRectangle(oBrush, rcBoundRect);
            // Both draws every edge whose bit is set, Horizontal only top and bottom, and Vertical
            // only left and right. Any other grid mode draws no lines.
            if (m_objRow.m_oGridCtrl.GridLine == CGridControl.GridLineStyle.Both)
            {
                if ( ((int)GRIDSTYLE.GRIDLINE_TOP & GridLineStyle) == (int)GRIDSTYLE.GRIDLINE_TOP) //Draw Top
                {
                    // The pen has the one-pixel grid width, and the colour is read from the grid
                    // on each paint, so changing the grid's line colour needs only a repaint.
                    g.DrawLine(new Pen(m_objRow.m_oGridCtrl.GridLineColor,m_nGridWidth),rcBoundRect.X,rcBoundRect.Y,rcBoundRect.Right,rcBoundRect.Y);
                }
                
                if ( ((int)GRIDSTYLE.GRIDLINE_BOTTOM & GridLineStyle) == (int)GRIDSTYLE.GRIDLINE_BOTTOM) //Draw Bottom
                {
                    g.DrawLine(new Pen(m_objRow.m_oGridCtrl.GridLineColor,m_nGridWidth),rcBoundRect.X,rcBoundRect.Bottom,rcBoundRect.Right,rcBoundRect.Bottom);
                }
               
                if ( ((int)GRIDSTYLE.GRIDLINE_LEFT & GridLineStyle) == (int)GRIDSTYLE.GRIDLINE_LEFT) //Draw Left
                {
                    g.DrawLine(new Pen(m_objRow.m_oGridCtrl.GridLineColor,m_nGridWidth),rcBoundRect.X,rcBoundRect.Y,rcBoundRect.X,rcBoundRect.Bottom);
                }

                if ( ((int)GRIDSTYLE.GRIDLINE_RIGHT & GridLineStyle) == (int)GRIDSTYLE.GRIDLINE_RIGHT) //Draw Right
                {
                    g.DrawLine(new Pen(m_objRow.m_oGridCtrl.GridLineColor,m_nGridWidth),rcBoundRect.Right,rcBoundRect.Y,rcBoundRect.Right,rcBoundRect.Bottom);
                }
            }

            if (m_objRow.m_oGridCtrl.GridLine == CGridControl.GridLineStyle.Horizontal)
            {
                if ( ((int)GRIDSTYLE.GRIDLINE_TOP & GridLineStyle) == (int)GRIDSTYLE.GRIDLINE_TOP) //Draw Top
                {
                    g.DrawLine(new Pen(m_objRow.m_oGridCtrl.GridLineColor,m_nGridWidth),rcBoundRect.X,rcBoundRect.Y,rcBoundRect.Right,rcBoundRect.Y);
                }
                
                if ( ((int)GRIDSTYLE.GRIDLINE_BOTTOM & GridLineStyle) == (int)GRIDSTYLE.GRIDLINE_BOTTOM) //Draw Bottom
                {
                    g.DrawLine(new Pen(m_objRow.m_oGridCtrl.GridLineColor,m_nGridWidth),rcBoundRect.X,rcBoundRect.Bottom,rcBoundRect.Right,rcBoundRect.Bottom);
                }
            }

            if (m_objRow.m_oGridCtrl.GridLine == CGridControl.GridLineStyle.Vertical)
            {
                if ( ((int)GRIDSTYLE.GRIDLINE_LEFT & GridLineStyle) == (int)GRIDSTYLE.GRIDLINE_LEFT) //Draw Left
                {
                    g.DrawLine(new Pen(m_objRow.m_oGridCtrl.GridLineColor,m_nGridWidth),rcBoundRect.X,rcBoundRect.Y,rcBoundRect.X,rcBoundRect.Bottom);
                }

                if ( ((int)GRIDSTYLE.GRIDLINE_RIGHT & GridLineStyle) == (int)GRIDSTYLE.GRIDLINE_RIGHT) //Draw Right
                {
                    g.DrawLine(new Pen(m_objRow.m_oGridCtrl.GridLineColor,m_nGridWidth),rcBoundRect.Right,rcBoundRect.Y,rcBoundRect.Right,rcBoundRect.Bottom);
                }
            }
        }

        /// <summary>
        /// Label Drow
        /// </summary>
        /// <param name="nX"></param>
        /// <param name="nY"></param>
        /// <param name="rcBound"></param>
        /// <param name="g"></param>

        protected void DrawLabel( int nX , int nY  , Rectangle rcBound , Graphics g)
        {
            
            // Paints the stored value's text inside rcBound, mapping the two alignment properties
            // onto a StringFormat.
            StringFormat format = new StringFormat();
			// LEFT maps to Near, RIGHT to Far and CENTER to Center; TOP or BOTTOM given as
			// horizontal alignment fall to Near.
			switch (this.m_eHAlign)
			{
                case CCell.ALIGNMENT.CENTER :
                    format.Alignment = StringAlignment.Center; 
                    break;
				case CCell.ALIGNMENT.LEFT :
                    format.Alignment = StringAlignment.Near;  
                    break;
				case CCell.ALIGNMENT.RIGHT :
                     format.Alignment = StringAlignment.Far; 
                    break;
                default:
                     format.Alignment = StringAlignment.Near; 
                    break;
			}

            // TOP maps to Near, BOTTOM to Far and CENTER to Center; LEFT or RIGHT given as
            // vertical alignment fall to Near.
            switch (this.m_eVAlign)
            {
                case CCell.ALIGNMENT.CENTER :
                    format.LineAlignment = StringAlignment.Center;
                    break;
                case CCell.ALIGNMENT.TOP :
                    format.LineAlignment = StringAlignment.Near;
                    break;
                case CCell.ALIGNMENT.BOTTOM :
                    format.LineAlignment = StringAlignment.Far;
                    break;
                default:
                    format.LineAlignment = StringAlignment.Near;
                    break;
                        
            }

            // Without trimming, text longer than the rectangle wraps at word breaks and is cut at
            // the rectangle's edge.
            format.Trimming = StringTrimming.None;
            System.Drawing.Font fontText=null;
            // Header cells draw with a clone of the grid's HeaderFont, others with a clone of
            // CellFont.
            if(this.m_objRow.Header == true || this.m_objCol.Header == true)
                fontText = (Font)m_objRow.m_oGridCtrl.HeaderFont.Clone();
            else
                fontText = (Font)this.CellFont.Clone();
			SolidBrush brText;
			brText = new SolidBrush(m_clrTextColor);
            // A null value draws nothing; otherwise its ToString text is drawn, so a bool shows as
            // True or False.
            if (m_objValue != null)
            {
                g.DrawString(m_objValue.ToString(), fontText,brText, rcBound, format);
            }
        }

        private void CellEditor_KeyDown( object sender , KeyEventArgs e)
        {
        }
      

        /// <summary>
        /// Hands the repaint request to the grid that owns the row. A cell with no row ignores it,
        /// so setters can run before Attach.
        /// </summary>
        protected void Invalidate(bool forceUpdate)
        {
            if(m_objRow !=  null)
                m_objRow.m_oGridCtrl.InvalidateCell(this,forceUpdate);
        }

        /// <summary>
        /// Checks the live content of the created control and, on a problem, returns false and
        /// moves focus to that control. A cell whose control has not been drawn yet passes, as do
        /// date, check, radio, button, label and image cells.
        /// </summary>
        public bool ValidateCellValue()
        {
            bool bRet = true;
           
            switch ( m_eCellCtrl )
            {
                case CCell.CTRLTYPE.COMBOCTRL:
                    if (m_oCombo != null)
                    {
                        // A combo fails when nothing is selected or when the selected item's text
                        // is blank after trimming.
                        if ( m_oCombo.SelectedIndex == -1)
                        {
                            bRet = false;
                            m_oCombo.Focus();
                        }
                        else
                        {
                            string str = m_oCombo.SelectedItem.ToString();
                            str = str.Trim();
                            if ( str.Length == 0 )
                            {
                                 bRet = false;
                                 m_oCombo.Focus();
                            }
                        }
                    }
                    break;
                case CCell.CTRLTYPE.LISTCTRL:
                    if (m_oListBox != null)
                    {
                        if (m_oListBox.SelectedIndex == -1)
                        {
                            bRet = false;
                            m_oListBox.Focus();
                       }
                    }
                    break;
                case CTRLTYPE.DATETIMECTRL:
                    break;
                // Empty text fails; otherwise Convert.ToInt64 must accept it under the current
                // culture. Surrounding spaces are allowed, but 12.5 fails, and so does any number
                // beyond the long range.
                case CCell.CTRLTYPE.EDITLONGCTRL:
                    if ( m_oCustText!= null)
                    {
                        if (m_oCustText.Text == null || m_oCustText.Text.Length == 0 )
                        {
                            bRet = false;
                            m_oCustText.Focus();
                        }
                        else
                        {
                            string str = m_oCustText.Text;
                            try
                            {
                                Convert.ToInt64(str);
                            }
                            catch(Exception exp)
                            {
                                str = exp.Message ;
                                bRet = false;
                                m_oCustText.Focus();
                            }
                        }
                    }
                    break;
                // Same as the long case but with the int range, so 3000000000 passes in a long
                // cell and fails here on overflow.
                case CCell.CTRLTYPE.EDITINTCTRL:
                    if ( m_oCustText!= null)
                    {
                        if (m_oCustText.Text == null || m_oCustText.Text.Length == 0)
                        {
                            bRet = false;
                            m_oCustText.Focus();
                        }
                        else
                        {
                            string str = m_oCustText.Text;
                            try
                            {
                                Convert.ToInt32(str);
                            }
                            catch(Exception exp)
                            {
                                str = exp.Message ;
                                bRet = false;
                                m_oCustText.Focus();
                            }
                        }
                    }
                    break;
                case CCell.CTRLTYPE.EDITNUMCTRL:
                    if (m_oCustText!= null )
                    {
                        if (m_oCustText.Text == null )
                        {
                            bRet = false;
                            m_oCustText.Focus();
                        }
                        else
                        {
                            string str = m_oCustText.Text;
                            if (str.Length == 0 )
                            {
                                bRet = false;
                                m_oCustText.Focus();
                            }
                            else
                            {
                                try
                                {
                                    Convert.ToDouble(str);
                                }
                                catch(Exception exp)
                                {
                                    str = exp.Message ;
                                    bRet = false;
                                    m_oCustText.Focus();
                                }
                            }
                        }
                    }
                    break;
                // Text made only of spaces counts as empty and fails.
                case CCell.CTRLTYPE.EDITSTRCTRL:
                    if (m_oText != null )
                    {
                        if (m_oText.Text == null )
                        {
                            bRet = false;
                            m_oText.Focus();
                        }
                        else
                        {
                            if (m_oText.Text.Trim().Length == 0 )
                            {
                                bRet = false;
                                m_oText.Focus();
                            }
                        }
                    }
                    break;
                case CCell.CTRLTYPE.LABELCTRL:
                    break;
                case CCell.CTRLTYPE.IMAGECTRL:
                    break;
                default:
                    break;
            }
            return bRet;
        }

        /// <summary>
        /// Focuses the created control for the current type. Label, image and button cells, and
        /// cells not yet drawn, are left unfocused.
        /// </summary>
        public void SetFocus()
        {
            switch ( m_eCellCtrl )
            {
                case CCell.CTRLTYPE.COMBOCTRL:
                    {
                        if (m_oCombo != null)
                            m_oCombo.Focus();
                    }
                    break;
                case CCell.CTRLTYPE.LISTCTRL:
                    {
                        if (m_oListBox != null)
                            m_oListBox.Focus();
                    }
                    break;
                case CCell.CTRLTYPE.DATETIMECTRL:
                    {
                        if (m_oDateTime != null)
                            m_oDateTime.Focus();
                    }
                    break;
                case CCell.CTRLTYPE.EDITINTCTRL:
                case CCell.CTRLTYPE.EDITLONGCTRL:
                case CCell.CTRLTYPE.EDITNUMCTRL:
                    {
                        if (m_oCustText != null)
                            m_oCustText.Focus();
                    }
                    break;
                case CCell.CTRLTYPE.EDITSTRCTRL:
                    {
                        if (m_oText != null)
                            m_oText.Focus();
                    }
                    break;
                case CCell.CTRLTYPE.CHECKBOX:
                    {
                        if (m_oChkBox != null)
                            m_oChkBox.Focus();
                    }
                    break;
                case CCell.CTRLTYPE.RADIOBUTTON:
                    {
                        if (m_oRadio != null)
                            m_oRadio.Focus();
                    }
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Binds the tip to the hovered control using whatever TipText holds at hover time. Nothing
        /// happens when the grid has no tooltip.
        /// </summary>
        private void Mouse_Hover(object sender ,EventArgs e)
        {
            if (m_objRow.m_oGridCtrl.m_objToolTip != null)
            {
                if (sender != null )
                {
                    m_objRow.m_oGridCtrl.m_objToolTip.SetToolTip((Control)sender , TipText);
                }
            }
        }

        /// <summary>
        /// Whenever a hosted control gains focus, for instance by Tab, the grid is asked to bring
        /// this cell's row into view. Buttons also raise Enter here, but BUTTONCTRL has no branch,
        /// so focusing a button does not scroll.
        /// </summary>
        private void Ctrl_Enter(object sender ,EventArgs e)
        {
            if (m_eCellCtrl == CCell.CTRLTYPE.COMBOCTRL)
            {
                m_objRow.m_oGridCtrl.EnsureVisible(m_objRow);
            }
            else if (m_eCellCtrl == CCell.CTRLTYPE.LISTCTRL)
            {
                m_objRow.m_oGridCtrl.EnsureVisible(m_objRow);
            }
            else if (m_eCellCtrl == CCell.CTRLTYPE.DATETIMECTRL)
            {
                m_objRow.m_oGridCtrl.EnsureVisible(m_objRow);
            }
            else if (m_eCellCtrl == CCell.CTRLTYPE.EDITLONGCTRL)
            {
                m_objRow.m_oGridCtrl.EnsureVisible(m_objRow);
            }
            else if (m_eCellCtrl == CCell.CTRLTYPE.EDITINTCTRL)
            {
                m_objRow.m_oGridCtrl.EnsureVisible(m_objRow);
            }
            else if (m_eCellCtrl == CCell.CTRLTYPE.EDITNUMCTRL)
            {
                m_objRow.m_oGridCtrl.EnsureVisible(m_objRow);
            }
            else if (m_eCellCtrl == CCell.CTRLTYPE.EDITSTRCTRL)
            {
                m_objRow.m_oGridCtrl.EnsureVisible(m_objRow);
            }
            else if (m_eCellCtrl == CCell.CTRLTYPE.CHECKBOX)
            {
                m_objRow.m_oGridCtrl.EnsureVisible(m_objRow);
            }
            else if (m_eCellCtrl == CCell.CTRLTYPE.RADIOBUTTON)
            {
                m_objRow.m_oGridCtrl.EnsureVisible(m_objRow);
            }
        }

        /// <summary>
        /// Starts with every bit set and is read only when a button control is created.
        /// </summary>
        public uint RowCol
        {
            get
            {
                return m_rowcol;
            }
            set
            {
                m_rowcol = value;
            }
        }

        /// <summary>
        /// Rebinds the cell to another row and column without invalidating or moving controls
        /// already created. The next Draw uses the new sizes, and Invalidate then goes to the new
        /// row's grid.
        /// </summary>
        public void Attach(CRow oRow , CColumn oCol)
        {
            m_objRow = oRow;
            m_objCol = oCol;
        }
	}
}
