/*
 * Draws a fixed-size color picker: a honeycomb of 127 colored cells above a strip of eight gray
 * cells, all held in one cells array of TickShape. The constructor builds the cells and preselects
 * cells[127]. Painting fills every cell and then outlines the selected one. Mouse clicks, arrow
 * keys and the Value setter all go through the private SelectedCell property, which repaints the
 * old and new cell and raises ValueChanged. Arrow keys find a neighbour by probing just outside
 * one of the selected cell's points with FindCell, so movement follows the drawn geometry rather
 * than array order.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.SharpUI.Input.Design;

namespace DataDynamics.SharpUI.Input
{
	[
	LicenseProvider(typeof(DataDynamicsLicenseProvider)),
	ToolboxItem(true),
	ToolboxBitmap(typeof(UiColorPanel),"ToolboxIcons.ColorPanel.ico"),
	DesignerAttribute(typeof(FixedSizeDesigner)),
	DefaultProperty("Value"),
	DefaultEvent("ValueChanged")
	]
	public partial class UiColorPanel : Control
	{
		/// <summary>
		/// The client area is WIDTH by DROP_HEIGHT + TOOLBAR_HEIGHT, 244 by 256. The honeycomb is
		/// centred in the upper 214 pixels and the gray cells in the lower 42.
		/// </summary>
		private const int WIDTH = 244;
		private const int DROP_HEIGHT = 214;
		private const int TOOLBAR_HEIGHT = 42;
		/// <summary>
		/// The horizontal step between honeycomb cells and the size passed to each of their
		/// TickShapes. The gray strip uses the literals 18 and 32 instead.
		/// </summary>
		private const int CELL_SIZE = 18;
		/// <summary>
		/// Names which point of the selected cell MoveSelection probes from. Up and Down each try
		/// an outer point and then an inner one.
		/// </summary>
		private enum PanelDirection
		{
			None,
			Left,
			Center,
			Right,
			UpOuter,
			UpInner,
			DownInner,
			DownOuter,
		}

		[Description("Initializes a new instance of the UiColorPanel class.")]
		public UiColorPanel()
		{
			//RUNTIME LICENSING
			ValidateLicense();
			
			//x CONTROL STYLES
			Rectangle rc = new Rectangle(0,0,WIDTH,DROP_HEIGHT);

			SetStyle(ControlStyles.DoubleBuffer |
				ControlStyles.AllPaintingInWmPaint |
				ControlStyles.UserPaint,true);

			SetStyle(ControlStyles.ResizeRedraw,true);
			SetStyle(ControlStyles.Selectable,true);
			SetStyle(ControlStyles.StandardClick,true);
			SetStyle(ControlStyles.StandardDoubleClick,true);
			SetStyle(ControlStyles.SupportsTransparentBackColor,true);
			SetStyle(ControlStyles.UserMouse,true);

			this.Size = new Size(WIDTH,DROP_HEIGHT + TOOLBAR_HEIGHT);

			CreateColorCells(rc);
			CreateGrayCells(new Rectangle(0,DROP_HEIGHT,WIDTH,TOOLBAR_HEIGHT));
			// Starts on the large white cell of the gray strip. The field is set directly, so no
			// ValueChanged is raised during construction.
			this.selectedCell = cells[127];

			this.AccessibleDefaultActionDescription = "Use arrows to change the current color.";
		}

		#region Properties
		[Category("Behavior")]
		[Bindable(true), Description("The current value of the UiColorPanel.")]
		public Color Value
		{
			get
			{
				if (SelectedCell != null)
					return SelectedCell.Color;
				else
					return Color.Empty;
			}
			set
			{
				// Rebuilding from R, G and B drops alpha and any known-color name, so Color.White
				// or a translucent white still equals the cells' FromArgb colors under Color ==.
				Color c = Color.FromArgb(value.R,value.G,value.B);
				// The first match wins. White is both webColors[0] and grayColors[0], so setting
				// white selects cell 0, not the preselected cell 127.
				for (int i = 0; i <= cells.GetUpperBound(0); i++)
				{
					if (cells[i].Color == c)
					{
						SelectedCell = cells[i];
						return;
					}
				}
				// When no cell matches, the selection is cleared and Value then reads Color.Empty.
				// Clearing raises no ValueChanged.
				SelectedCell = null;
			}
		}
		#endregion

		#region Methods
		[Description("Retrieves the color at the specified position.")]
		public Color HitTest(Point point)
		{
			// Points in no cell, such as the gaps between cells, give Color.Empty.
			TickShape cell = FindCell(point);
			if (cell == null)
				return Color.Empty;
			else
				return cell.Color;
		}
		#endregion

		#region Overrides
		/// <summary>
		/// ForeColor, Font and Text are hidden from the designer, property grid and code
		/// completion, and are not serialized; drawing uses none of them.
		/// </summary>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Color ForeColor
		{
			get { return base.ForeColor; }
			set { base.ForeColor = value; }
		}

		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Font Font
		{
			get { return base.Font; }
			set { base.Font = value; }
		}

		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Bindable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override string Text
		{
			get { return base.Text; }
			set { base.Text = value; }
		}
        
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint (e);
			// Only the cells are painted; the base call still raises Paint for subscribers.
			DrawCells(e.Graphics);
		}
        
		protected override void OnMouseDown(MouseEventArgs e)
		{
			TickShape cell;

			cell = FindCell(new Point(e.X,e.Y));

			// A click outside every cell leaves the selection unchanged.
			if (cell != null)
			{
				SelectedCell = cell;
			}				
		
			base.OnMouseDown (e);
		}
        
		protected override bool ProcessDialogKey(Keys keyData)
		{
			// Arrow keys are consumed here before focus navigation sees them. The method returns
			// true even when no neighbour exists, so focus stays on the panel.
			switch (keyData)
			{
				case Keys.Down:
					// If the probe below point 3 hits no cell, the probe below point 5 is tried.
					MoveSelection(new PanelDirection[]{PanelDirection.DownOuter,PanelDirection.DownInner});
					return true;
				case Keys.Up:
					MoveSelection(new PanelDirection[]{PanelDirection.UpOuter,PanelDirection.UpInner});
					return true;
				case Keys.Left:
					MoveSelection(new PanelDirection[]{PanelDirection.Left});
					return true;
				case Keys.Right:
					MoveSelection(new PanelDirection[]{PanelDirection.Right});
					return true;
				default:
					return base.ProcessDialogKey (keyData);
			}            
		}
		
		protected override void OnResize(EventArgs e)
		{
			try
			{
				// Any resize snaps back to the fixed 244 by 256 size.
				this.Size = new Size(WIDTH,DROP_HEIGHT + TOOLBAR_HEIGHT);
			} 		
			catch (Exception ex)
			{
				throw (ex);
			}			
			
			base.OnResize (e);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				// Releases the license that ValidateLicense obtained in the constructor.
				if (this.license != null)
					this.license.Dispose();
			}
			base.Dispose (disposing);
		}
		#endregion

		#region Events
		private EventHandler valueChanged;

		public event EventHandler ValueChanged
		{
			add{valueChanged+=value;}
			remove{valueChanged-=value;}
		}

		protected virtual void OnValueChanged(EventArgs e)
		{
			// Raised only from the SelectedCell setter, when the selection moves to a different
			// non-null cell.
			if (valueChanged!=null)
				valueChanged(this,e);
		}
		#endregion

		#region Members
		/// <summary>
		/// 135 cells in total: indices 0 to 126 are the honeycomb and 127 to 134 the gray strip,
		/// filled in that order by CreateColorCells and then CreateGrayCells.
		/// </summary>
		private TickShape[] cells = new TickShape[135];
		private TickShape selectedCell = null;
		private License license;
		/// <summary>
		/// One color per honeycomb cell, in row order from the top. Its 127 entries must match the
		/// cell count that CreateColorCells computes, or indexing runs past the end.
		/// </summary>
		Color[] webColors = new Color[]
			{
				Color.FromArgb(255,255,255),		//White
				Color.FromArgb(255,204,255),
				Color.FromArgb(255,204,204),
				Color.FromArgb(255,255,204),
				Color.FromArgb(204,255,204),
				Color.FromArgb(204,255,255),
				Color.FromArgb(204,204,255),
				Color.FromArgb(255,153,255),
				Color.FromArgb(255,153,204),
				Color.FromArgb(255,153,153),
				Color.FromArgb(255,204,153),
				Color.FromArgb(255,255,153),
				Color.FromArgb(204,255,153),
				Color.FromArgb(153,255,153),
				Color.FromArgb(153,255,204),
				Color.FromArgb(102,255,255),
				Color.FromArgb(102,204,255),
				Color.FromArgb(153,204,255),
				Color.FromArgb(204,153,255),
				Color.FromArgb(255,102,255),
				Color.FromArgb(255,102,204),
				Color.FromArgb(255,102,153),
				Color.FromArgb(255,102,102),
				Color.FromArgb(255,153,102),
				Color.FromArgb(255,204,102),
				Color.FromArgb(255,255,102),
				Color.FromArgb(204,255,102),
				Color.FromArgb(153,255,102),
				Color.FromArgb(102,255,102),
				Color.FromArgb(102,255,153),
				Color.FromArgb(102,255,204),
				Color.FromArgb(0,255,255),
				Color.FromArgb(51,204,255),
				Color.FromArgb(51,153,255),
				Color.FromArgb(102,153,255),
				Color.FromArgb(153,153,255),
				Color.FromArgb(204,102,255),
				Color.FromArgb(255,0,255),
				Color.FromArgb(255,51,204),
				Color.FromArgb(255,51,153),
				Color.FromArgb(255,0,102),
				Color.FromArgb(255,80,80),
				Color.FromArgb(255,102,0),
				Color.FromArgb(255,153,51),
				Color.FromArgb(255,204,0),
				Color.FromArgb(255,255,0),
				Color.FromArgb(204,255,51),
				Color.FromArgb(153,255,51),
				Color.FromArgb(102,255,51),
				Color.FromArgb(51,204,51),
				Color.FromArgb(0,255,0),
				Color.FromArgb(0,255,153),
				Color.FromArgb(0,255,204),
				Color.FromArgb(51,204,204),
				Color.FromArgb(0,204,255),
				Color.FromArgb(0,153,255),
				Color.FromArgb(0,102,255),
				Color.FromArgb(51,102,255),
				Color.FromArgb(102,102,255),
				Color.FromArgb(153,102,255),
				Color.FromArgb(204,51,255),
				Color.FromArgb(204,0,204),
				Color.FromArgb(204,0,153),
				Color.FromArgb(204,51,153),
				Color.FromArgb(204,102,153),
				Color.FromArgb(204,0,102),
				Color.FromArgb(204,0,0),
				Color.FromArgb(255,0,0),
				Color.FromArgb(255,51,0),
				Color.FromArgb(204,102,0),
				Color.FromArgb(255,153,0),
				Color.FromArgb(204,153,0),
				Color.FromArgb(204,204,0),
				Color.FromArgb(153,204,0),
				Color.FromArgb(102,153,0),
				Color.FromArgb(0,153,0),
				Color.FromArgb(0,153,51),
				Color.FromArgb(0,204,0),
				Color.FromArgb(0,204,102),
				Color.FromArgb(0,204,153),
				Color.FromArgb(0,153,153),
				Color.FromArgb(0,102,153),
				Color.FromArgb(0,153,204),
				Color.FromArgb(0,102,204),
				Color.FromArgb(0,51,204),
				Color.FromArgb(0,0,255),
				Color.FromArgb(51,51,255),
				Color.FromArgb(51,51,204),
				Color.FromArgb(102,0,255),
				Color.FromArgb(153,51,255),
				Color.FromArgb(204,0,255),
				Color.FromArgb(102,0,102),
				Color.FromArgb(153,51,153),
				Color.FromArgb(153,0,153),
				Color.FromArgb(153,51,102),
				Color.FromArgb(102,0,51),
				Color.FromArgb(153,0,51),
				Color.FromArgb(153,51,51),
				Color.FromArgb(128,0,0),
				Color.FromArgb(153,0,0),
				Color.FromArgb(153,51,0),
				Color.FromArgb(204,51,0),
				Color.FromArgb(153,102,0),
				Color.FromArgb(102,51,0),
				Color.FromArgb(153,102,51),
				Color.FromArgb(153,153,102),
				Color.FromArgb(102,102,51),
				Color.FromArgb(51,51,0),
				Color.FromArgb(51,102,0),
				Color.FromArgb(0,51,0),
				Color.FromArgb(0,102,0),
				Color.FromArgb(51,153,51),
				Color.FromArgb(51,153,102),
				Color.FromArgb(102,153,153),
				Color.FromArgb(0,102,102),
				Color.FromArgb(0,51,102),
				Color.FromArgb(51,102,153),
				Color.FromArgb(51,102,204),
				Color.FromArgb(0,51,153),
				Color.FromArgb(0,0,153),
				Color.FromArgb(0,0,204),
				Color.FromArgb(0,0,102),
				Color.FromArgb(51,51,153),
				Color.FromArgb(102,102,153),
				Color.FromArgb(102,0,204),
				Color.FromArgb(153,0,255),
				Color.FromArgb(153,0,204),
			};
		/// <summary>
		/// Entries 0 and 7 go to the two large cells at the ends; entries 1 to 3 and 4 to 6 go to
		/// the two rows of three between them.
		/// </summary>
		Color[] grayColors = new Color[]
			{
				Color.FromArgb (255,255,255),
				Color.FromArgb (204,204,204),
				Color.FromArgb (153,153,153),
				Color.FromArgb (102,102,102),
				Color.FromArgb (192,192,192),
				Color.FromArgb (128,128,128),
				Color.FromArgb (51,51,51),
				Color.FromArgb (0,0,0),
			};
		#endregion

		#region Private utility methods
		internal void ValidateLicense()
		{
			// LicenseManager.Validate throws when no license is granted, so the following check
			// only runs with a returned license.
			this.license = LicenseManager.Validate(typeof(UiColorPanel),this);
			System.Diagnostics.Debug.Assert(this.license!=null);
			// A key that fails validation counts as evaluation. The notice is shown at most once
			// through the shared FormHelper.EvaluationShown flag, is skipped in design mode, and
			// appears only when the usage mode is Runtime.
			if (!DataDynamicsLicenseProvider.IsValidLicenseKey(this.license.LicenseKey))
			{
				if (FormHelper.EvaluationShown)
					return;
				if (this.DesignMode)
					return;

				FormHelper.EvaluationShown = true;
				if (LicenseManager.UsageMode == LicenseUsageMode.Runtime)
					FormHelper.ShowEvaluationWhenReady(this);
			}
		}

		private void DrawCells(Graphics g)
		{
			// Every cell is filled before the selection is drawn, so its outline sits on top of
			// the neighbouring cells.
			for (int i = 0; i <= cells.GetUpperBound(0); i++)
			{
				Brush b = new SolidBrush(cells[i].Color);
				g.FillPolygon(b,cells[i].Points);
				b.Dispose();
			}
			DrawSelection(g);
		}
		
		/// <summary>
		/// Lays the 127 web colors out as a honeycomb centred in rc: thirteen rows of 7 to 13 to 7
		/// cells, CELL_SIZE apart across and 15 pixels apart down, each row shifted half a cell
		/// against the next. The colors fill the rows from the top, left to right.
		/// </summary>
		private void CreateColorCells(Rectangle rc)
		{
			// With rc = (0,0,244,214) the centre is (122,107). Row 0 has 13 cells starting at x =
			// 122 - 12*18/2 = 14. Row -6 has 7 cells starting at x = 68, y = 17.
			int centerX = (rc.Left + rc.Right)/2;
			int centerY = (rc.Top + rc.Bottom)/2;
			int a = 0;
			for (int row = -6; row <= 6; row++)
			{
				// Counts of 7, 8, ..., 13, ..., 8, 7 sum to 127, the length of webColors.
				int count = 13 - Math.Abs(row);
				int x = centerX - (count - 1)*CELL_SIZE/2;
				int y = centerY + row*15;
				for (int i = 0; i < count; i++)
				{
					cells[a] = new TickShape(x,y,CELL_SIZE);
					cells[a].Color = webColors[a];
					x += CELL_SIZE;
					a++;
				}
			}
		}

		/// <summary>
		/// Places the eight gray cells around the centre of rc, which is (122,235) for the toolbar
		/// strip. A size-32 cell sits at x = 68 (index 127), then come rows of three size-18 cells
		/// at y = 226 and y = 241, then a size-32 cell at x = 176 (index 134).
		/// </summary>
		private void CreateGrayCells(Rectangle rc)
        {
            int x = (rc.Left + rc.Right)/2-54;
            int y = (rc.Top + rc.Bottom)/2;
			int a = 127;
            cells[a] = new TickShape(x,y,32);
            cells[a].Color = grayColors[0];
            a++;

            x=(rc.Left + rc.Right)/2-24;
            y=(rc.Top + rc.Bottom)/2-9;
            for (int i = 1; i < 4; i++)
            {
                cells[a] = new TickShape(x,y,18);
                cells[a].Color = grayColors[i];
                x += 18;
                a++;
            }
            // After the first row x is 152. Stepping back 36 and then 9 starts the second row at
            // 107, half a cell right of the first row's 98.
            x-=36;
            x+=-9;
            y+=15;
            for (int i = 4; i < 7; i++)
            {
                cells[a] = new TickShape(x,y,18);
                cells[a].Color = grayColors[i];
                x += 18;
                a++;
            }
			x = (rc.Left + rc.Right)/2+54;
            y = (rc.Top + rc.Bottom)/2;
            cells[a] = new TickShape(x,y,32);
            cells[a].Color = grayColors[7];            
        }

		private void InvalidateSelectedCell()
		{
			if (selectedCell != null)
				InvalidateCell(selectedCell.Bounds);			
		}

		private void InvalidateCell(Rectangle rc)
		{
			// Inflating by 10 pixels also repaints the selection outlines drawn outside the cell's
			// own points.
			rc.Inflate(10,10);
            this.Invalidate(rc);
		}

		/// <summary>
		/// Probes 3 pixels beyond one of the selected cell's points in the direction of travel and
		/// selects the cell that contains the probe. Returns false when nothing is selected or the
		/// probe lands in no cell.
		/// </summary>
		private bool MoveSelection(PanelDirection direction)
		{
			Point pt = Point.Empty;
			if (selectedCell == null)
				return false;
			
			switch (direction)
			{
				case PanelDirection.Left:
					pt= selectedCell[0];
					pt.Offset(-3,0);
					break;
				case PanelDirection.UpOuter:
					pt= selectedCell[0];
					pt.Offset(0,-3);
					break;
				case PanelDirection.UpInner:
					pt= selectedCell[2];
					pt.Offset(0,-3);
					break;
				case PanelDirection.Right:
					pt = selectedCell[3];
					pt.Offset (3,0);
					break;
				case PanelDirection.DownOuter:
					pt= selectedCell[3];
					pt.Offset(0,3);
					break;
				case PanelDirection.DownInner:
					pt= selectedCell[5];
					pt.Offset(0,3);
					break;
			}
			
			TickShape rc = FindCell(pt);
			if (rc != null)
			{
				SelectedCell = rc;
				return true;
			}
				
			return false;
		}

		private bool MoveSelection(PanelDirection[] directions)
		{
			// Tries each direction in order and stops at the first one that moves the selection.
			for (int i = 0; i <= directions.GetUpperBound(0); i++)
			{
				if (MoveSelection(directions[i]))
					return true;
			}

			return false;
		}

		private void DrawSelection(Graphics g)
		{
			if (selectedCell == null)
				return;
			
			// Draws a 2-pixel white outline at expansion 1, between the highlight outline on the
			// cell's own points and another at expansion 2.
			Pen pen = new Pen(Color.White,2);
			g.DrawPolygon(pen,selectedCell.GetExpandedPoints(1));	
			g.DrawPolygon(SystemPens.Highlight,selectedCell.Points);
			g.DrawPolygon(SystemPens.Highlight,selectedCell.GetExpandedPoints(2));
			pen.Dispose();
		}
		
		private TickShape FindCell(Point point)
		{
			// A linear scan in index order; the first cell containing the point wins, and null
			// means no cell contains it.
			for (int i = 0; i <= cells.GetUpperBound(0); i++)
			{
				if (cells[i].Contains(point))
					return cells[i];
			}

			return null;
		}

		private TickShape SelectedCell
		{
			get
			{
				return this.selectedCell;
			}
			set
			{
				// Clearing repaints the old cell but raises no ValueChanged. Moving to a different
				// cell repaints both the old and new areas before raising it. Assigning the
				// current cell does nothing.
				if (value == null && selectedCell != null)
				{
					InvalidateCell(selectedCell.Bounds);
					selectedCell = null;
				}
				else
				{
					if ( selectedCell != value )
					{
						this.InvalidateSelectedCell();
						this.selectedCell = value;
						this.InvalidateSelectedCell();
						this.OnValueChanged(new System.EventArgs());
					}
				}
			}
		}
		#endregion		
	}
}
