/*
 * Supplies two drop-down colour choosers that a host drives through IColorDropDown: a hand-drawn
 * 8×8 swatch grid on a PictureBox, and a thin wrapper around a UiColorPanel. For both, the host
 * calls Load to add a hidden child control, positions it through Bounds, and toggles it with Show
 * and Hide. A chosen colour goes back through the host's OnColorChanged, and the host's OnClose
 * ends the drop-down. The grid keeps its selection as a one-based cell index shared by its
 * painting, mouse and key code, with 0 meaning no cell.
 */
namespace DataDynamics.SharpUI.Input
{
	using System;
	using System.Windows.Forms;
	using System.Drawing;

	using DataDynamics.Shared;

	/// <summary>
	/// Cells 1–48 hold fixed colours and cells 49–64 hold custom colours. The selected cell
	/// (_index) and the hovered cell (_hoverIndex) decide how each of the four renderers draws the
	/// grid.
	/// </summary>
	internal class ColorSwatchGrid : IColorDropDown
	{
		/// <summary>
		/// The one-based index of the first custom cell, used when no custom cell is empty.
		/// </summary>
		private const int _count = 48+1;

		/// <summary>
		/// One-based selected cell, from row*8+column+1; 0 means nothing is selected.
		/// </summary>
		private int _index;
		/// <summary>
		/// One-based cell under the mouse; 0 when the pointer is off the grid or the style is
		/// Office2007.
		/// </summary>
		private int _hoverIndex;
		private PictureBox _parent;
		/// <summary>
		/// Pixel frame of the selected cell; Width 0 until a selection has been placed, and the
		/// renderers skip the selection frame while it is 0.
		/// </summary>
		private Rectangle _rect;
		private IColorPickerHost _container;
		private Color[] _colors;
		private UiFlatStyle _style;
		private UiControlStyle _uiStyle;
		/// <summary>
		/// Picture-box background, set by Style; the Office renderer clears with it.
		/// </summary>
		private Color _colorFormControl;
		/// <summary>
		/// Background taken from the focused UiControlStyle; the Flat and Standard renderers clear
		/// with it.
		/// </summary>
		private Color _color;
		private string _customColorsXml;

		/// <summary>
		/// The grid holds the 48 basic colors in six rows of eight, then two rows of custom
		/// slots, empty until a color not in the grid is set.
		/// </summary>
		public ColorSwatchGrid()
		{
			// Row-major, eight per row; a value's position in this table plus one is its cell
			// index.
			int[] basic = new int[]
			{
				0xFF8080, 0xFFFF80, 0x80FF80, 0x00FF80, 0x80FFFF, 0x0080FF, 0xFF80C0, 0xFF80FF,
				0xFF0000, 0xFFFF00, 0x80FF00, 0x00FF40, 0x00FFFF, 0x0080C0, 0x8080C0, 0xFF00FF,
				0x804040, 0xFF8040, 0x00FF00, 0x008080, 0x004080, 0x8080FF, 0x800040, 0xFF0080,
				0x800000, 0xFF8000, 0x008000, 0x008040, 0x0000FF, 0x0000A0, 0x800080, 0x8000FF,
				0x400000, 0x804000, 0x004000, 0x004040, 0x000080, 0x000040, 0x400040, 0x400080,
				0x000000, 0x808000, 0x808040, 0x808080, 0x408080, 0xC0C0C0, 0x400040, 0xFFFFFF
			};
			// Entries 48–63 stay Color.Empty and act as free custom cells.
			_colors = new Color[64];
			for (int i = 0; i < basic.Length; i++)
			{
				// Color.FromArgb(int) takes alpha from the top byte, which is zero in these
				// values, so the colour is rebuilt with alpha 255 to make it opaque.
				_colors[i] = Color.FromArgb(255, Color.FromArgb(basic[i]));
			}
			_colorFormControl = SystemColors.Control;
		}

		private Rectangle GetColorRect(int x, int y)
		{
			// The grid pitch is 20 px, with a 16×16 swatch offset by (3,2); column 2, row 1 gives
			// (43,22,16,16).
			return new Rectangle(x*20 + 3, y*20+2, 16, 16);
		}

		/// <summary>
		/// The points run along the bottom and right edges only, so DrawLines gives the lit
		/// lower-right side of a sunken frame.
		/// </summary>
		private Point[] Get3DRegion(Rectangle rc)
		{
			Point[] region = new Point[3] {
											  new Point(rc.Left, rc.Bottom),
											  new Point(rc.Right, rc.Bottom),
											  new Point(rc.Right, rc.Top)
										  };
			return region;
		}

		private Rectangle GetColorRect(int index)
		{
			// Converts a one-based index back to row and column: index 10 becomes 9, so column 1
			// and row 1, giving (23,22,16,16), which the Inflate widens to (22,21,18,18).
			index--;
			int x = index%8;
			int y = index/8;

			Rectangle r = GetColorRect(x, y);
			r.Inflate(1, 1);

			return r;
		}

		private int GetNextCustomColorIndex()
		{
			// Returns the one-based index of the first empty custom cell; with entries 48 and 49
			// filled it returns 51.
			for (int i=48;i<=_colors.GetUpperBound(0);i++)
			{
				if (_colors[i] == Color.Empty)
					return i + 1;
			}
			// All 16 custom cells are in use, so the first custom cell is reused.
			return _count;
		}

		private void _parent_Paint(object sender, PaintEventArgs e)
		{
			// Popup and any other unlisted style are drawn flat.
			switch (_style)
			{
				case UiFlatStyle.System:
					DrawIn3DStyle(e.Graphics);
					break;
				case UiFlatStyle.Office2007:
					DrawInOfficeStyle(e.Graphics);
					break;
				case UiFlatStyle.Flat:
					OnRenderFlat(e.Graphics);
					break;
				case UiFlatStyle.Standard:
					OnRenderStandard(e.Graphics);
					break;
				default:
					OnRenderFlat(e.Graphics);
					break;
			}
		}

		private void _parent_KeyDown(object sender, KeyEventArgs e)
		{
			// On the picture box itself only Down is handled, and only while the target stays
			// within 64; ProcessKey covers all four arrows.
			if ( e.KeyCode == Keys.Down && _index+8< 65)
			{
				_index += 8;
				OnMoveSizeColor(this);
			}
		}

		private void _parent_MouseUp(object sender, MouseEventArgs e)
		{
			if (_container == null) return;

			// Any mouse release ends the drop-down. MouseDown has already selected the cell and
			// reported its colour by then.
			_container.OnClose();
		}

		private void _parent_MouseDown(object sender, MouseEventArgs e)
		{
			for (int j=0;j<8;j++)
			{
				for (int i=0;i<8;i++)
				{
					Rectangle r = GetColorRect(i, j);
					// Growing the 16 px swatch by 2 on each side gives a 20 px hit area, so the 4
					// px gaps between swatches count as part of a cell.
					r.Inflate(2, 2);

					if (r.Contains(e.X, e.Y))
					{
						_index = j*8+i+1;

						// A right click on a custom cell opens the colour dialog with that cell's
						// colour, and the selection is cleared instead of being reported.
						if (_index > 48 && e.Button == MouseButtons.Right)
						{
							// ask the editcontrol/editor to open the colordialog
							_container.OnOpenColorDialog(_colors[_index - 1]);
							_index = 0;
						}
						else
						{
							OnMoveSizeColor(this);
						}
						return;
					}
				}
			}
		}

		private void _parent_MouseMove(object sender, MouseEventArgs e)
		{
			// The Office renderer draws no hover state, so hover is not tracked there.
			if (_style == UiFlatStyle.Office2007) return;

			for (int j=0;j<8;j++)
			{
				for (int i=0;i<8;i++)
				{
					Rectangle r = GetColorRect(i,j);
					r.Inflate(2, 2);

					if (r.Contains(e.X, e.Y))
					{
						int nIndex = j*8+i+1;

						if (nIndex != _hoverIndex)
						{
							// InvalidateIndex takes its rectangle from _hoverIndex, so the old
							// cell is repainted before the field changes and the new cell after.
							if (_hoverIndex != 0)
								InvalidateIndex(_hoverIndex);
							_hoverIndex = nIndex;
							InvalidateIndex(_hoverIndex);
						}
						return;
					}
				}
			}
			if (_hoverIndex != 0)
				InvalidateIndex(_hoverIndex);
			_hoverIndex = 0;
		}

		private void InvalidateIndex(int index)
		{
			// The margin of 5 covers the hover frames, which the Standard renderer draws 3 px
			// outside the cell.
			Rectangle r = GetColorRect(_hoverIndex);
			r.Inflate(5, 5);

			_parent.Invalidate(r);
		}

		private void DrawInOfficeStyle(Graphics g)
		{
			using (Pen dotPen = new Pen(Color.Black, 1))
			{
				Color color = this._colorFormControl;
				using (Pen borderPen = new Pen(ColorHelper.GetBorderColor(color)))
				using (Pen darkPen = new Pen(System.Windows.Forms.ControlPaint.DarkDark(color)))
				using (Pen lightPen = new Pen(System.Windows.Forms.ControlPaint.LightLight(color)))
				{
					int currentIndex = 0;
					g.Clear(color);
					for (int j = 0; j < 8; j++)
					{
						for (int i = 0; i < 8; i++)
						{
							Rectangle cellRect = this.GetColorRect(i, j);
							// Free custom cells show as white.
							Color baseColor = (_colors[currentIndex] == Color.Empty) ? Color.White : _colors[currentIndex];
							using (Brush brush = new SolidBrush(baseColor))
							{
								++currentIndex;
								g.FillRectangle(brush, cellRect);
								g.DrawRectangle(darkPen, cellRect);
								// The light polyline goes over the dark frame's lower-right edges,
								// and again on the inner frame, to give a raised look.
								g.DrawLines(lightPen, Get3DRegion(cellRect));
								cellRect.Inflate(-1, -1);
								g.DrawRectangle(borderPen, cellRect);
								g.DrawLines(lightPen, Get3DRegion(cellRect));
							}
						}
					}
					// The selection is a dotted outline round the selected cell's frame.
					if (_rect.Width > 0)
					{
						dotPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot;
						g.DrawRectangle(dotPen, _rect);
					}
				}
			}
		}

		private void DrawIn3DStyle(Graphics g)
		{
			// The selection is drawn first and hatched, so the cells painted afterwards sit on top
			// of it.
			if (_rect.Width > 0)
			{
				g.DrawRectangle(SystemPens.Highlight, _rect);
				this.DrawDiagonalLineRegion(g, _rect, System.Windows.Forms.ControlPaint.LightLight(SystemColors.Highlight));
			}

			int currentIndex = 0;

			for (int j = 0; j < 8; j++)
			{
				for (int i = 0; i < 8; i++)
				{
					Rectangle cellRect = this.GetColorRect(i, j);
					cellRect.Inflate(-1, -1);

					// Free custom cells keep Color.Empty, whose alpha is zero, so the fill leaves
					// the picture-box background showing.
					var brush = new SolidBrush(_colors[currentIndex]);
					++currentIndex;

					if (currentIndex == _hoverIndex && currentIndex != _index)
					{
						var brushHighlight = new SolidBrush(System.Windows.Forms.ControlPaint.LightLight(SystemColors.Highlight));
						var penHighlight = new Pen(System.Windows.Forms.ControlPaint.LightLight(SystemColors.Highlight));

						g.DrawRectangle(penHighlight, cellRect);

						penHighlight.Dispose();
						brushHighlight.Dispose();

						// The hovered swatch moves up and left by one pixel inside its highlight
						// outline, so it looks lifted.
						cellRect.Offset(-1, -1);
						g.FillRectangle(brush, cellRect);
						g.DrawRectangle(SystemPens.Highlight, cellRect);
					}
					else
					{
						g.FillRectangle(brush, cellRect);
						g.DrawRectangle(SystemPens.Highlight, cellRect);
					}

					brush.Dispose();
				}
			}
		}

		private void OnRenderFlat(Graphics g)
		{
			// Clearing first is needed because this renderer fills every pixel it draws over.
			g.Clear(_color);
			int currentIndex = 0;
			for (int j=0;j<8;j++)
			{
				for (int i=0;i<8;i++)
				{
					Rectangle r = GetColorRect(i, j);
					Color baseColor = _colors[currentIndex] == Color.Empty ? Color.White : _colors[currentIndex];
					var brush = new SolidBrush(baseColor);
					++currentIndex;
					g.FillRectangle(brush, r);
					if (currentIndex == _hoverIndex)
					{
						g.DrawRectangle(SystemPens.Highlight, r);
						r.Inflate(1, 1);
						g.DrawRectangle(SystemPens.Highlight, r);
					}
					else
					{
						g.DrawRectangle(SystemPens.ControlText, r);
					}
					brush.Dispose();
				}
			}

			// The selection gets a three-line frame: two black lines and a grey one, each 1 px
			// further in.
			if (_rect.Width > 0)
			{
				Rectangle rectBorder = _rect;
				g.DrawRectangle(Pens.Black, rectBorder);
				rectBorder.Inflate(-1, -1);
				g.DrawRectangle(Pens.Black, rectBorder);
				rectBorder.Inflate(-1, -1);
				g.DrawRectangle(Pens.Gray, rectBorder);
			}
		}

		private void OnRenderStandard(Graphics g)
		{
			var darkPen = new Pen(ColorHelper.GetBorderColor(_color));
			var lightPen = new Pen(System.Windows.Forms.ControlPaint.LightLight(_color));
			int currentIndex = 0;

			g.Clear(_color);

			// The selection is a sunken frame one pixel outside the cell frame, with diagonal
			// hatching inside.
			if (_rect.Width > 0)
			{
				Rectangle rect = _rect;
				rect.Inflate(1, 1);
				g.DrawRectangle(darkPen, rect);
				g.DrawLines(lightPen, new Point[3] {
                                                     new Point(rect.Left, rect.Bottom),
                                                     new Point(rect.Right, rect.Bottom),
                                                     new Point(rect.Right, rect.Top)
                                                 });

				this.DrawDiagonalLineRegion(g, rect, System.Windows.Forms.ControlPaint.LightLight(_color));
			}

			for (int j = 0; j < 8; j++)
			{
				for (int i = 0; i < 8; i++)
				{
					Rectangle cellRect = this.GetColorRect(i, j);
					cellRect.Inflate(-1, -1);

					Color baseColor = _colors[currentIndex] == Color.Empty ? Color.White : _colors[currentIndex];
					var brush = new SolidBrush(baseColor);
					++currentIndex;

					g.FillRectangle(brush, cellRect);
					g.DrawRectangle(darkPen, cellRect);

					if (currentIndex == _hoverIndex && currentIndex != _index)
					{
						// The hover frame stands 3 px out from the cell and has a light outline
						// with a dark lower-right edge, so it looks raised; the selected cell gets
						// none.
						cellRect.Inflate(3, 3);
						g.DrawRectangle(lightPen, cellRect);
						g.DrawLines(darkPen, 
							new Point[3]
							{
								new Point(cellRect.Left, cellRect.Bottom), 
								new Point(cellRect.Right, cellRect.Bottom), 
								new Point(cellRect.Right, cellRect.Top)
                            });
					}
					brush.Dispose();
				}
			}

			darkPen.Dispose();
			lightPen.Dispose();
		}

		private void OnMoveSizeColor(Object sender)
		{
			Rectangle r = _rect;
			int currentIndex = _index - 1;

			// _index 0 gives -1 here, so with no selection nothing is repainted and no colour is
			// reported.
			if (currentIndex < _colors.GetLowerBound(0) || currentIndex > _colors.GetUpperBound(0)) return;

			r.Inflate(5, 5);
			// The old selection area is repainted only once a selection has been drawn.
			if (_rect.Width != 0)
				_parent.Invalidate(r);
			_rect = GetColorRect(_index);
			r = _rect;
			r.Inflate(5, 5);
			_parent.Invalidate(r);

			if (_container != null)
				_container.OnColorChanged(_colors[currentIndex]);
		}

		private void DrawDiagonalLineRegion(Graphics g, Rectangle rect, Color color)
		{
			// Hatches the rectangle with parallel diagonals 2 px apart. One end walks down the
			// left edge and then along the bottom; the other walks along the top and then down the
			// right edge. For a rectangle at (0,0) the first line runs from (1,2) to (2,1), the
			// next from (1,4) to (4,1).
			int topRightX = rect.Left + 2;
			int bottomLeftY = rect.Top + 2;
			int bottomLeftX = rect.Left + 1;
			int topRightY = rect.Top + 1;
			bool bottom = false;
			bool right = false;

			var pen = new Pen(color, 1);

			for (int i = 0; i<Math.Max(rect.Width, rect.Height)-2; i++)
			{
				Point bottomLeft = new Point(bottomLeftX, bottomLeftY);
				Point topRight = new Point(topRightX, topRightY);

				// Stops at the first line with an end outside the rectangle; the loop count also
				// caps the lines at the larger side less 2.
				if (!rect.Contains(bottomLeft) ||!rect.Contains(topRight)) break;
				g.DrawLine(pen, bottomLeft, topRight);

				if (bottom)
					bottomLeftX +=2;
				else
					bottomLeftY +=2;
				if (right)
					topRightY +=2;
				else
					topRightX +=2;

				// When an end passes the bottom (or, below, the right edge), it turns the corner
				// onto the next side, with a one-pixel shift so the spacing stays even.
				if (bottomLeftY > rect.Bottom-1 && !bottom)
				{
					bottom = true;
					bottomLeftX++;
					bottomLeftY = rect.Bottom-1;
				}
				if (topRightX > rect.Right-1 && !right)
				{
					right = true;
					topRightY++;
					topRightX = rect.Right-1;
				}
			}
			pen.Dispose();
		}


		#region IColorDropDown Members

		public void Load(Control parent)
		{
			try
			{
				// The grid lives on its own PictureBox, which stays hidden until Show.
				_parent = new PictureBox();
				_parent.BackColor = _colorFormControl;
				parent.Controls.Add(_parent);

			   _parent.Paint += _parent_Paint;
				_parent.MouseDown += _parent_MouseDown;
				_parent.MouseUp += _parent_MouseUp;
				_parent.MouseMove += _parent_MouseMove;
				_parent.KeyDown += _parent_KeyDown;

				_parent.Visible = false;
			}
			catch(Exception exc)
			{
				throw exc;
			}
		}

		public void Show()
		{
			_parent.Visible = true;
			// Show moves the selection frame to _index and reports its colour to the host. Focus
			// is then needed so the picture box gets KeyDown.
			OnMoveSizeColor(this);
			_parent.Focus();
		}

		public void Hide()
		{
			_parent.Visible = false;
		}
		public bool SetCurrentColor(Color color)
		{
			this.CurrentColor = color;
			return true;
		}

		/// <summary>
		/// Stored and returned unchanged; nothing else in this class reads it.
		/// </summary>
		public string Label
		{
			get
			{
				return _customColorsXml;
			}
			set
			{
				_customColorsXml = value;
			}
		}

		public Color CurrentColor 
		{
			get
			{
				// A free custom cell reads as white, the same colour the renderers show for it.
				Color c = _colors[_index - 1];
				return c == Color.Empty ? Color.White : c;
			}
			set
			{
				var color = value;
				for (int i = 0; i <= _colors.GetUpperBound(0); i++)
				{
					// Only R, G and B are compared, so alpha is ignored. The first match wins: a
					// colour found in the grid only moves _index, and the frame moves on the next
					// OnMoveSizeColor.
					if (_colors[i].R == color.R && _colors[i].G == color.G && _colors[i].B == color.B)
					{
						_index = i + 1;
						return;
					}
				}
				// A colour not in the grid goes into the next free custom cell when the selection
				// is a fixed cell; when a custom cell is selected, that cell is overwritten.
				if (_index < 49)
				{
					_index = this.GetNextCustomColorIndex();
				}
				_colors[_index - 1] = color;
				this.OnMoveSizeColor(this);
			}
		}

		public UiFlatStyle Style
		{
			get
			{
				return _style;
			}
			set
			{
				_style = value;
				// System style draws on white; every other style draws on the system Control
				// colour.
				_colorFormControl = (_style == UiFlatStyle.System) ? Color.White : Color.FromKnownColor(KnownColor.Control);
				if (_parent != null)
				{
					_parent.BackColor = _colorFormControl;
				}
			}
		}

		public object ControlStyle
		{
			get
			{
				return _uiStyle;
			}
			set
			{
				// Null is ignored and any type other than UiControlStyle throws. The resolved
				// focused style is used only for its BackColor and is disposed once that is read.
				if (value == null) return;

				if (value is UiControlStyle)
				{
					_uiStyle = (UiControlStyle)value;
                    if (_uiStyle == null)
                    {
                        this._color = SystemColors.ControlDark;
                        return;
                    }
                    UiStyle style = _uiStyle.ResolvedFocused;
                    this._color = style.BackColor;
                    ButtonPainter.DisposeStyle(style);
				}
				else
				{
					throw new Exception("Wrong style type!");
				}
			}
		}

		public Rectangle Bounds
		{
			get
			{
				return _parent.Bounds;
			}
			set
			{
				Rectangle r = value;
				try
				{
					_parent.Location = r.Location;
					_parent.Size = r.Size;

				}
				catch(Exception exc)
				{
					throw exc;
				}
			}
		}

		public bool ProcessKey(Keys keyData)
		{
			// Arrow keys return true even when the move is blocked at an edge, so the key counts
			// as handled; every other key returns false.
			switch (keyData)
			{
				case Keys.Down:
					if (_index + 8 < 65)
					{
						_index += 8;
						OnMoveSizeColor(this);
					}
					return true;
					
				case Keys.Up:
					if (_index - 8 > 0)
					{
						_index -= 8;
						OnMoveSizeColor(this);
					}
					return true;

				case Keys.Left:
					// Left and Right run through the cells in index order, so Right from the end
					// of a row (say index 8) goes to the start of the next row (9).
					if (_index != 1)
					{
						_index--;
						OnMoveSizeColor(this);
					}

					return true;
				case Keys.Right:
					if (_index != 64)
					{
						_index++;
						OnMoveSizeColor(this);
					}
					return true;
			}
			return false;
		}

		public IColorPickerHost Host
		{
			set
			{
				_container = value;
			}
		}

		/// <summary>
		/// The explicit interface members forward to the public ones, so both ways of access share
		/// one state.
		/// </summary>
		Color IColorDropDown.PanelColor
		{
			get { return this.CurrentColor; }
			set { this.CurrentColor = value; }
		}

		string IColorDropDown.PanelTitle
		{
			get { return this.Label; }
			set { this.Label = value; }
		}

		Rectangle IColorDropDown.PanelBounds
		{
			get { return this.Bounds; }
			set { this.Bounds = value; }
		}

		UiFlatStyle IColorDropDown.FlatStyle
		{
			get { return this.Style; }
			set { this.Style = value; }
		}

		object IColorDropDown.Tag
		{
			get { return this.ControlStyle; }
			set { this.ControlStyle = value; }
		}

		IColorPickerHost IColorDropDown.Host
		{
			set { this.Host = value; }
		}
		#endregion
	}

	internal class ColorPanelEditor :  IColorDropDown
	{
		/// <summary>
		/// The drop-down is this panel itself; Load adds it to the host control, and Bounds and
		/// visibility act on it directly.
		/// </summary>
		UiColorPanel _pnlColors = new UiColorPanel();

		IColorPickerHost _container;
		Color  _color = Color.White;
		UiFlatStyle  _style = UiFlatStyle.System;
		UiControlStyle  _uiStyle;
		string _customColorsXml = "";
		/// <summary>
		/// True only while CurrentColor is being set in code. It keeps the panel's ValueChanged
		/// from reporting a colour and closing the drop-down.
		/// </summary>
		bool _initialized;

        public ColorPanelEditor()
        {
        }

		private void _onChangeColor(object Sender, EventArgs e)
		{
			// A colour chosen by the user is reported and then closes the drop-down, in that
			// order, so the host has the value before it closes.
			if (_container != null && _initialized == false)
			{
				_container.OnColorChanged(_pnlColors.Value );
				_container.OnClose();
			}
		}

		public void Load(Control parent)
		{
			try
			{
				parent.Controls.Add(_pnlColors);

				_pnlColors.ValueChanged +=new EventHandler(_onChangeColor);

				_pnlColors.Visible = false;
			}
			catch(Exception exc)
			{
				throw exc;
			}
		}
		public void Show()
		{
			_pnlColors.Visible = true;
			_pnlColors.Focus();
		}
		public void Hide()
		{
			_pnlColors.Visible = false;
		}
		public bool SetCurrentColor(Color color)
		{
            this.CurrentColor = color;
			return true;
		}

		public string Label
		{
			get
			{
				return _customColorsXml;
			}
			set
			{
				_customColorsXml = value;
			}
		}

		public Color CurrentColor 
		{
			get
			{
				return _pnlColors.Value;

			}
			set
			{
				_initialized = true;
				_pnlColors.Value = value;
				_initialized = false;

			}
		}
		public UiFlatStyle Style
		{
			get
			{
				return _style;
			}
			set
			{
				_style = value;
			}
		}
		public object ControlStyle
		{
			get
			{
				return _uiStyle;
			}
			set
			{
				if (value == null) return;

				if (value is UiControlStyle)
				{
					_uiStyle = (UiControlStyle)value;
				}
				else
				{
					throw new Exception("Wrong style type!");
				}
			}
		}
		public Rectangle Bounds
		{
			get
			{
				return _pnlColors.Bounds;
			}
			set
			{
				Rectangle r = value;
				try
				{
					_pnlColors.Location = r.Location;
					_pnlColors.Size = r.Size;
				}
				catch(Exception exc)
				{
					throw exc;
				}
			}
		}

		public bool ProcessKey(Keys keyData)
		{
			// No keys are handled here, so each is left to the host.
			return false;
		}

		public IColorPickerHost Host
		{
			set
			{
				_container = value;
			}
		}

		Color IColorDropDown.PanelColor
		{
			get { return this.CurrentColor; }
			set { this.CurrentColor = value; }
		}

		string IColorDropDown.PanelTitle
		{
			get { return this.Label; }
			set { this.Label = value; }
		}

		Rectangle IColorDropDown.PanelBounds
		{
			get { return this.Bounds; }
			set { this.Bounds = value; }
		}

		UiFlatStyle IColorDropDown.FlatStyle
		{
			get { return this.Style; }
			set { this.Style = value; }
		}

		object IColorDropDown.Tag
		{
			get { return this.ControlStyle; }
			set { this.ControlStyle = value; }
		}

		IColorPickerHost IColorDropDown.Host
		{
			set { this.Host = value; }
		}
	}
}
