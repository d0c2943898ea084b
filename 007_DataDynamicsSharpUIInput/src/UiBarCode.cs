using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using DataDynamics.SharpUI;
using DataDynamics.SharpUI.Input.Design;
using DataDynamics.Shared;
using DataDynamics.Shared.Native;
using DataDynamics.InternalClasses;
using DataDynamics.Shared.SharpGrid;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// UiBarCode is a control that allows you to display bar code.
	/// </summary>
	[ToolboxItem(true)]
	[Description("The UiBarCode control displays bar-code. It can display both bar-code and caption. Supports UiFlatStyle and UiStyles.")]
	[DefaultProperty("Text")]
	[DefaultEvent("Error")]
	[ToolboxBitmap(typeof(UiBarCode), "ToolboxIcons.BarCode.ico")]
	[LicenseProvider(typeof(DataDynamicsLicenseProvider))]
	public class UiBarCode : UiControlBase
	{
		#region Private members

		/// <summary>
		/// Handlers for the hidden key events are kept in these fields, separate from the base
		/// Control events.
		/// </summary>
		private KeyEventHandler m_keyDown;
		private KeyEventHandler m_keyUp;
		private KeyPressEventHandler m_keyPress;
		private UiSimpleControlStyles m_styles;
		private BarCodeEngine _barEngine = new BarCodeEngine();
		private BarCodeType m_barCodeType = BarCodeType.Ansi39;
		private bool m_displayText = false;
		private ContentAlignment m_textAlign = ContentAlignment.BottomCenter;
		private bool m_changeFont = false;
		private ICellEditorHost m_host = null;
		private UiTextBox myedit = null;

		#endregion

		#region Public operations

		/// <summary>
		/// Initializes a new instance of the UiBarCode class.
		/// </summary>
		[Description("Initializes a new instance of the UiBarCode class.")]
		public UiBarCode()
		{
			this.InitializeComponentEx();
		}

		#endregion

		#region Private initialization methods

		private void InitializeComponentEx()
		{
			this.ValidateLicense(typeof(UiBarCode));

			SetStyle(ControlStyles.ResizeRedraw, true);	

			this.Size = new System.Drawing.Size(100, 40);

			// The engine's code set is set to Ansi39 here so that it agrees with the default of
			// m_barCodeType.
			this._barEngine.Codeset = BarCodeEngine.BarCodeKind.Ansi39;
			this._barEngine.NormalBarWidth = 1;
			// Errors reported by the engine are raised as this control's Error event.
			this._barEngine.Error += new EventHandler(this.OnErrorHandler);

			this.Styles = new UiSimpleControlStyles("UiBarCodeStyles");
		}

		#endregion

		#region Public properties

		/// <summary>
		/// Gets or sets a value indicating the direction of the barcode.
		/// </summary>
		/// <value>
		/// one of the <see cref="BarCodeDirection"/>  values.
		/// </value>
		[Category("BarCode")]
		[Description("Specifies the direction/orientation of the barcode.")]
		[DefaultValue(BarCodeDirection.LeftToRight)]
		public BarCodeDirection Direction
		{
			get
			{
                return (BarCodeDirection)this._barEngine.Direction;
			}
			set
			{
				// The value is checked before the cast below. The cast maps BarCodeDirection onto
				// the engine's orientation by numeric value, so the two enums must keep matching
				// values.
				if (!Enum.IsDefined(typeof(BarCodeDirection), value))
				{
					throw new System.ComponentModel.InvalidEnumArgumentException("BarCodeDirection", (int)value, typeof(BarCodeDirection));
				}

				if (this._barEngine.Direction == (BarCodeEngine.BarCodeOrientation)value)
				{
					return;
				}

				this._barEngine.Direction = (BarCodeEngine.BarCodeOrientation)value;

				this.Invalidate();
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether a text is displayed in the UiBarCode.
		/// </summary>
		[Category("BarCode")]
		[Description("A value indicating whether a text is displayed in the UiBarCode.")]
		[DefaultValue(false)]
		public bool DisplayText
		{
			get
			{
				return m_displayText;
			} 
			set
			{
				if(this.m_displayText == value)
				{
					return;
				}
				m_displayText = value;	
				this.Invalidate();
			}
		}
    
		/// <summary>
		/// Gets or sets a value indicating a bar code styles.
		/// </summary>
		[DefaultValue(BarCodeType.Ansi39)]
		[Description("A value indicating a bar code style.")]
		[Category("BarCode")]
		public BarCodeType BarCodeType
		{
			get
			{
                return m_barCodeType;
			}
			set
			{
				if (!Enum.IsDefined(typeof(BarCodeType), value))
				{
					throw new System.ComponentModel.InvalidEnumArgumentException("BarCodeType", (int)value, typeof(BarCodeType));
				}

                if (this.m_barCodeType == value)
				{
					return;
				}
                m_barCodeType = value;
                // This cast also relies on BarCodeType and the engine's BarCodeKind sharing
                // numeric values.
                this._barEngine.Codeset = (BarCodeEngine.BarCodeKind)this.m_barCodeType;
				this.Invalidate();
			}
		}



		/// <summary>
		/// Gets or sets the style object associated with the UiBarCode.
		/// </summary>
		[TypeConverter(typeof(ExpandableObjectConverter))]
		[Category("Appearance")]
		[Description("Gets or sets the style object associated with the UiBarCode.")]
		[
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)
		]
		public UiSimpleControlStyles Styles
		{
			get
			{
				return this.m_styles;
			}
			set
			{
				if (value == null || m_styles == value)
				{
					return;
				}

                this.m_styles = value;
				this.OnStylesCreated(this, new UiControlStyleEventArgs(null, DrawState.Normal));

				// OnStylesCreated is called directly first, because the new styles may already
				// contain a Normal state that needs its Changed handler.
				this.m_styles.StylesCreated+=new UiControlStyleEventHandler(OnStylesCreated);
				this.m_styles.StyleChanged +=new UiControlStyleEventHandler(OnStyleChanged);

				ApplyStyleManager();
			}
		}

		/// <summary>
		/// Gets or sets a value indicating the width of the narrow bars in pixels.
		/// </summary>
		[DefaultValue(1)]
		[Category("BarCode")]
		[Description("The width of the narrow bars in pixels.")]
		public int BarWidth
		{
			get
			{
				return this._barEngine.NormalBarWidth;
			}
			set
			{
				if (this._barEngine.NormalBarWidth == value)
				{
					return;
				}
				else if (value < 0 || value > 256)
				{
					throw new RankException("The BarWidth should be greater or equal than 0 and less then 256.");
				}
				
				this._barEngine.NormalBarWidth = value;
				this.Invalidate();
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether to add checksum if applicable.
		/// </summary>
		[Category("BarCode")]
		[Description("A value indicating whether to add checksum if applicable.")]
		[DefaultValue(true)]
		public bool CheckSum
		{
			get { return this._barEngine.Checksum; }
			set
			{
				// Unlike the other setters, there is no equality check here, so every assignment
				// repaints.
				this._barEngine.Checksum = value;
				this.Invalidate();
			}
		}

		/// <summary>
		/// Gets or sets text alignment.
		/// </summary>
		[Category("Appearance")]
		[DefaultValue(ContentAlignment.BottomCenter)]
		[Description("Indicates how the text should be aligned.")]
		public ContentAlignment TextAlign
		{
			get { return this.m_textAlign; }
			set
			{
				if (!Enum.IsDefined(typeof(ContentAlignment), value))
				{
					throw new System.ComponentModel.InvalidEnumArgumentException("TextAlign", (int)value, typeof(ContentAlignment));
				}

				if (this.m_textAlign != value)
				{
					this.m_textAlign = value;
					// The alignment is mirrored into the background style's TextFormat, because
					// OnPaint positions the caption from the style rather than from m_textAlign.
					this.m_styles.BackgroundStyle.Normal.TextFormat.TextAlignment = 
						ButtonPainter.ContentToTextAlignment(this.m_textAlign);
					this.Invalidate();
				}
			}
		}

		#endregion

		#region Registering handlers for the Input events

		/// <summary>
		/// Gets or sets the background color of the control.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Color BackColor
		{
			get
			{
				// While UseTransparency is on, Transparent is reported whatever color the style
				// holds.
				if (UseTransparency)
				{
					return Color.Transparent;
				}

				UiControlStyle backStyle = this.m_styles.BackgroundStyle;
				if (!backStyle.IsPropertySet(DrawState.Normal) ||
					backStyle.Normal.BackColor == Color.Empty)
				{
					return base.BackColor;
				}

				return backStyle.Normal.BackColor;
			}
			set
			{
				if (value == Color.Empty)
				{
					// An empty color is replaced by SystemColors.Window through a recursive set.
					// This means the background style never stores Color.Empty from this setter.
					this.BackColor = System.Drawing.SystemColors.Window;
					return;
				}

				base.BackColor = value;
				UiControlStyle backStyle = this.m_styles.BackgroundStyle;
				if (backStyle.Normal.BackColor != value)
				{
					backStyle.Normal.BackColor = value;

					this.Invalidate();
				}
			}
		}



		/// <summary>
		/// Gets or sets the background image of the control.
		/// </summary>
		public override Image BackgroundImage
		{
			get
			{
				UiControlStyle backStyle = this.m_styles.BackgroundStyle;
				if (!backStyle.IsPropertySet(DrawState.Normal))
				{
					return base.BackgroundImage;
				}
				return backStyle.Normal.BackOptions.Image;
			}
			set
			{
				UiControlStyle backStyle = this.m_styles.BackgroundStyle;
				backStyle.Normal.BackOptions.Image = value;

				// With an image set, the control is painted as opaque, so the background erase
				// step is skipped.
				this.SetStyle(ControlStyles.Opaque, value != null);
				this.Invalidate();
				this.OnBackgroundImageChanged(EventArgs.Empty);
			}
		}

		
		/// <summary>
		/// Gets or sets the font of the control.
		/// </summary>
		public override Font Font
		{
			get
			{
				return base.Font;
			}
			set
			{
				if (value == null)
				{
					// A null value falls back to Control.DefaultFont through a recursive set.
					this.Font = System.Windows.Forms.Control.DefaultFont;
					return;
				}

				if ((object)base.Font != (object)value)
				{
					if (m_changeFont == false)
					{
						// m_changeFont guards against recursion. Copying the new font into the
						// style's FontData raises the style's Changed event, and OnStyleChanged
						// would otherwise call this setter again. The flag is cleared once the
						// copy is done.
						m_changeFont = true;
						ButtonPainter.UpdateFontData(
							this.m_styles.BackgroundStyle.Normal.FontData, value, base.Font);
						m_changeFont = false;
					}

					base.Font = value;
					base.Invalidate();
				}
			}
		}


		/// <summary>
		/// Gets or sets the foreground color of the control.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Color ForeColor
		{
			get
			{
				UiControlStyle backStyle = this.m_styles.BackgroundStyle;
				if (!backStyle.IsPropertySet(DrawState.Normal) ||
					backStyle.Normal.ForeColor == Color.Empty)
				{
					return base.ForeColor;
				}
				return backStyle.Normal.ForeColor;
			}
			set
			{
				if (value == Color.Empty)
				{
					// An empty color becomes SystemColors.WindowText through a recursive set, in
					// the same way as BackColor.
					this.ForeColor = System.Drawing.SystemColors.WindowText;
					return;
				}

				base.ForeColor = value;
				UiControlStyle backStyle = this.m_styles.BackgroundStyle;
				if (backStyle.Normal.ForeColor != value)
				{
					backStyle.Normal.ForeColor = value;
					this.Invalidate();
				}
			}
		}

		/// <summary>
		/// Gets or sets the text.
		/// </summary>
		public override string Text
		{ 
			get { return base.Text; }
			set
			{
				base.Text = value;
				base.Invalidate();
			}
		}

		/// <summary>
		/// Indicates whether Styles should be persisted.
		/// </summary>
		[Description("Indicates whether the Styles property should be persisted.")]
		public bool ShouldSerializeStyles()
		{ 
			// Styles are persisted only when the style object reports save flags.
			return m_styles.HasSaveFlags();
		}
		#endregion
		
		#region Occurs when user enter an invalid bar code.

		/// <summary>
		/// Occurs when user enter an invalid bar code.
		/// </summary>
		[Description("Occurs when the user enter an invalid bar code.")]
		[Category("Behavior")]
		public event EventHandler Error;

		/// <summary>
		/// Handles the Error event.
		/// </summary>
		/// <param name="e">A <see cref="EventArgs"/> 
		/// that contains the event data.</param> 
		protected virtual void OnError(EventArgs e)
		{
			if (this.Error != null)
			{
				this.Error(this, e);
			}
		}

		/// <summary>
		/// On error handlr.
		/// </summary>
		private void OnErrorHandler(object sender, EventArgs e)
		{
			this.OnError(e);
		}


		#endregion

		/// <summary>
		/// Handles changing the value of the flat style.
		/// </summary>
		/// <remarks>
		/// Handled, when applied to the <see cref=" UiBarCode"/>
		/// </remarks>
		protected override void OnFlatStyleChanged(EventArgs e)
		{
			base.OnFlatStyleChanged (e);

			this.Invalidate();
		}

		/// <summary>
		/// Gets the styles of the control.
		/// </summary>
		protected override UiControlStylesBase ControlUIStyles
		{
			get{ return this.m_styles; }
		}

		#region Implementations of the KeyDown, KeyUp, KeyPress
		/// <summary>
		/// Executes when key is pressed down.
		/// </summary>
		[Browsable(false), 
		EditorBrowsable(EditorBrowsableState.Never)] 
		public new event KeyEventHandler KeyDown
		{
			// Synchronized accessors lock on this instance while the delegate is combined or
			// removed.
			[MethodImpl(MethodImplOptions.Synchronized)] 
			add { m_keyDown += value; }
			[MethodImpl(MethodImplOptions.Synchronized)] 
			remove { m_keyDown -= value; }
		}

		/// <summary>
		/// Executes when key is released.
		/// </summary>
		[Browsable(false), 
		EditorBrowsable(EditorBrowsableState.Never)] 
		public new event KeyEventHandler KeyUp
		{
			[MethodImpl(MethodImplOptions.Synchronized)] 
			add { m_keyUp += value; }
			[MethodImpl(MethodImplOptions.Synchronized)] 
			remove { m_keyUp -= value; }
		}

		/// <summary>
		/// Executes when key is pressed.
		/// </summary>
		[Browsable(false), 
		EditorBrowsable(EditorBrowsableState.Never)] 
		public new event KeyPressEventHandler KeyPress
		{
			[MethodImpl(MethodImplOptions.Synchronized)] 
			add { m_keyPress += value; }
			[MethodImpl(MethodImplOptions.Synchronized)] 
			remove { m_keyPress -= value; }
		}
		#endregion

		#region Implementation of the visual appearance
		/// <summary>
		/// Paints the background, the bar code and the optional text of the control.
		/// </summary>
		/// <param name="e">A <see cref="System.Windows.Forms.PaintEventArgs"/> 
		/// that contains the event data.</param> 
		protected override void OnPaint(PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			Rectangle rect = base.ClientRectangle;

			DrawState Style = (base.Enabled ? DrawState.Normal : DrawState.Disabled);
			UiStyle style = ButtonPainter.GetControlStyle(this.m_styles.BackgroundStyle,
				Style, this, true);

			Color foreColor = (style == null || style.ForeColor == Color.Empty) ? 
				this.ForeColor : style.ForeColor;

            this._barEngine.ForeColor = foreColor;

			switch (this.GetEffectiveFlatStyle())
			{
				case UiFlatStyle.Default:
				{
					XPThemes xpPainter = new XPThemes();
					xpPainter.DrawProgressBar(this.Handle, g, rect,
						Orientation.Horizontal,
						true, 0);
					// This 2-pixel inset matches the ClientRectangle override, so the bars and the
					// themed frame agree on the drawing area.
					rect.Inflate(-2, -2);
					break;
				}
				case UiFlatStyle.Flat:
					{
						rect = ButtonPainter.DrawSunkenBorder(g, rect, 
							style, GDICache, SystemColors.Control);
						break;
					}
				case UiFlatStyle.Office2003:
					{
						rect = ButtonPainter.DrawFocusedBorder(g,rect,style, GDICache, SystemColors.Control);
						break;
					}
				case UiFlatStyle.Standard:
				case UiFlatStyle.Popup:
					{
						rect = ButtonPainter.DrawBorderWithDefaultColor(g, rect, style, GDICache);

						// The border is drawn first, then the rectangle is shrunk by each side's
						// border width. For example, with left 1, right 2, top 1, bottom 1 on a
						// 100x40 rect, the result is 97x38 at (1,1).
						rect.Width -= style.BorderRight.Width + style.BorderLeft.Width;
						rect.Height -= style.BorderBottom.Width + style.BorderTop.Width;
						rect.X += style.BorderLeft.Width;
						rect.Y += style.BorderTop.Width;

						break;
					}
				case UiFlatStyle.System:
					{
						rect = ButtonPainter.DrawFrameWithDefaultCache(g, rect, style);
						break;
					}
			}
			// The window region is reset on every paint. It follows the rounded shape of the
			// current style unless the visual-style background is in use.
			if (this.GetEffectiveFlatStyle() != UiFlatStyle.Default)
			{
				this.Region = DataDynamics.Shared.Drawing.CreateRoundedRegion(base.ClientRectangle, style);
			}
			else
			{
				this.Region = new System.Drawing.Region(base.ClientRectangle);
			}

			if (m_displayText)
			{
				// Only a disabled control takes its caption font from the style's FontData. An
				// enabled control uses this.Font.
				FontRef fontRef = Enabled ? null : (style == null ? null : GDICache.GetFont(style.FontData));
				Font font = fontRef == null ? this.Font : fontRef.Font;

				// The measured text size is rounded up to whole pixels, then placed within rect
				// according to the style's text alignment.
				SizeF size = g.MeasureString(this.Text, font);

				Rectangle s = new Rectangle(new Point(0, 0), Size.Ceiling(size));

				Rectangle er = ButtonPainter.AlignRectangleToText(rect, s, style.TextFormat.TextAlignment);

				StringFormat fm = ButtonPainter.CreateStringFormat(style, this);

				Region prevRegion = g.Clip;
				Region region;
				if (this.GetEffectiveFlatStyle() != UiFlatStyle.Default)
				{
					region = DataDynamics.Shared.Drawing.CreateRoundedRegion(rect, style);
				}
				else
				{
					region = new System.Drawing.Region(rect);
				}
				
				// The caption rectangle is cut out of the clip, so bars are never drawn underneath
				// the text.
				region.Exclude(er);

				g.Clip = region;

                this._barEngine.ForeColor = foreColor;
				// The bars are laid out over the whole ClientRectangle, not the border-reduced
				// rect. Only the clip confines them to the area inside the border.
				this._barEngine.DrawBar(g, ClientRectangle, this.Text);

				SolidBrush brush = GDICache.GetSolidBrush(foreColor);

				// The original clip is restored before the caption is drawn. Otherwise the text
				// would fall inside the excluded rectangle and be clipped away entirely.
				g.Clip = prevRegion;
				g.DrawString(this.Text, font, brush, er, fm);
				GDICache.ReleaseSolidBrush(brush);

				GDICache.ReleaseFont(fontRef);
			}
			else
			{
				Region prev = g.Clip;
				Region region;
				if (this.GetEffectiveFlatStyle() != UiFlatStyle.Default)
				{
					region = DataDynamics.Shared.Drawing.CreateRoundedRegion(rect, style);
				}
				else
				{
					region = new System.Drawing.Region(rect);
				}
				g.Clip = region;

				this._barEngine.DrawBar(g, ClientRectangle, this.Text);
				g.Clip = prev;
			}


			// The style obtained from GetControlStyle is released only after both the bars and the
			// caption have used it.
			ButtonPainter.DisposeStyle(style);
			base.OnPaint(e);
		}

		/// <summary>
		/// Renders a bar code image.
		/// </summary>
		/// <param name="g">The <see cref="System.Drawing.Graphics"/>  object 
		/// on which drawing is performed.</param>
		/// <param name="bounds">The <see cref="System.Drawing.Rectangle"/> 
		/// representing area for drawing.</param>
		[Description("Paints a rectangular area with the current bar code.")]
		public void Render(Graphics g, Rectangle bounds)
		{
			this._barEngine.DrawBar(g, bounds, this.Text);
		}

        [Description("Paints a rectangular area with the current bar code.")]
        public void Render(Graphics g, RectangleF bounds)
        {
            // The (int) casts truncate toward zero. For example, a RectangleF of (10.7, 5.2, 80.9,
            // 30.5) draws into (10, 5, 80, 30).
            this._barEngine.DrawBar(g, new Rectangle((int)bounds.X, (int)bounds.Y, (int)bounds.Width, (int)bounds.Height), this.Text);
        }

		/// <summary>
		/// Gets the drawing rectangle.
		/// </summary>
		public Rectangle ClientRectangle
		{
			get
			{
				// Themed painting keeps 2 pixels for the frame on every side. A 100x40 control
				// yields 96x36 at (2,2). This member hides Control.ClientRectangle, so callers
				// typed as Control still get the base value.
				if (this.GetEffectiveFlatStyle() == UiFlatStyle.Default)
				{
					return Rectangle.Inflate(base.ClientRectangle, -2, -2);
				}

				return base.ContentRectangle;
			}
		}

		#endregion

		#region Style change handlers

		/// <summary>
		/// Applies style changes.
		/// </summary>
		private void OnStyleChanged(object sender, DataDynamics.Shared.UiStyleChangedEventArgs e)
		{
			UiControlStyle backStyle = this.m_styles.BackgroundStyle;
			// Nothing is copied back until the Normal state exists, so the control's own values
			// stay in effect.
			if (!backStyle.IsPropertySet(DrawState.Normal))
			{
				return;
			}

			// refresh following properties: backcolor, forecolor, font, alpha. 
			UiStyle style = backStyle.Normal;

			Color c = style.BackColor;
			if (c != Color.Empty && c != this.BackColor)
			{
				this.BackColor = c;
			}

			c = style.ForeColor;
			if (c != Color.Empty && c != this.ForeColor)
			{
				this.ForeColor = c;
			}

			if ((e.ChangedProperties & StyleProperties.BackOptions) != 0)
			{
				// Any alpha level other than 255 switches the control to transparent painting.
				this.UseTransparency = style.BackOptions.AlphaLevel != 255;
			}

			// The same flag also covers the reverse direction. While this handler sets Font, the
			// Font setter skips writing back into FontData, so one change never bounces between
			// the style and the control.
			if (!m_changeFont && (e.ChangedProperties & StyleProperties.FontData) != 0)
			{
				this.m_changeFont = true;
				Font font = ButtonPainter.CreateFontFromData(style.FontData, this.Font);
				if (font != null)
				{
					this.Font = font;
				}
				this.m_changeFont = false;
			}

			this.Invalidate();
		}

		/// <summary>
		/// Attaches a style handler, when a new style is created.
		/// </summary>
		private void OnStylesCreated(object sender, UiControlStyleEventArgs e)
		{
			// The per-state Changed handler can only be attached once the Normal state exists.
			// This handler runs again whenever styles are created later.
			if (this.m_styles.BackgroundStyle.IsPropertySet(DrawState.Normal))
			{
				this.m_styles.BackgroundStyle.Normal.Changed += new DataDynamics.Shared.UiStyleChangedEventHandler(this.OnStyleChanged);
				this.UpdateTransparency();
			}
		}

		/// <summary>
		/// Repaints the control when a style changes.
		/// </summary>
		private void OnStyleChanged(object sender, UiControlStyleEventArgs e)
		{
			this.Invalidate();
		}
		#endregion

		/// <summary>
		/// When used as a grid cell editor, the control that takes input is a UiTextBox attached to
		/// the same host. The Control property returns it, and this control only holds the text.
		/// </summary>
		internal protected override void AttachTo(ICellEditorHost host, object initData)
		{
			m_host = host;
			myedit = new UiTextBox();
			myedit.AttachTo(host, initData);
			this.Name = "UiBarCodeCellEditor";
			this.TabIndex = 0;
			this.Text = "";
			m_host.CellEditorEventsSink.OnCellEditorCreated();
		}


		/// <summary>
		/// Accepts the data of the cell editor.
		/// </summary>
		/// <param name="version">Version of the data.</param>
		/// <returns>The value retrieved from the cell editor.</returns>
		internal protected override Value GetData(ValueVersion version)
		{
			Value rv=new Value();
		
			// The textbox text is copied into Text first, so the barcode shows exactly what is
			// returned to the grid.
			this.Text = myedit.Text;
			rv.V = this.Text;

			return rv;
		}


		/// <summary>
		/// Posts the data to the cell editor.
		/// </summary>
		/// <param name="data">Value to post to the cell editor.</param>
		/// <param name="version">Version of the data.</param>
		internal protected override void SetData(Value data, ValueVersion version)
		{
			// A null cell value becomes an empty string, and the textbox is kept in step with
			// Text.
			if (data.IsNull())
				this.Text = string.Empty;
			else this.Text = data.ToString();
			myedit.Text = this.Text;
		}

		internal protected override Control Control
		{
			get
			{
				return myedit;
			}

		}

		protected override bool WillProcessKey(Keys keyData)
		{
			bool need_process = true;
			// Navigation, Tab, Return, Escape and browser keys report false, so the grid handles
			// them even while the editor has focus. Clear and Delete report true without
			// consulting the base class. All other keys defer to the base.
			switch (keyData)
			{
				case Keys.Left:
				case Keys.Up:
				case Keys.Right:
				case Keys.Down:
				case Keys.PageUp:
				case Keys.PageDown:
				case Keys.Home:
				case Keys.End:
				case Keys.Tab:
				case Keys.Return:
				case Keys.Escape:
				case Keys.BrowserBack:
				case Keys.BrowserForward:
					// while the cell editor is focused, it steals keyboard events, so we need
					// to manually report that they will be processed.
					need_process = false;
					break;
				case Keys.Clear:
				case Keys.Delete:
					break;

				default:
					need_process = base.WillProcessKey(keyData);
					break;
			}
			return need_process;
		}

		internal protected override ICellEditorPainter CellPainter
		{
			get
			{
				// A new painter is created on every read. Each one works on this control's engine
				// instance.
				return new BarCodePainter(this, this._barEngine);
			}
			set
			{
				// A value written here goes to the base property. The getter never reads it back.
				base.CellPainter = value;
			}
		}


		#region private nested class CellPainter

		private class BarCodePainter : DataDynamics.Shared.SharpGrid.ICellEditorPainter
		{
			private BarCodeEngine m_engine;
			private UiBarCode m_barCode = null;
			public BarCodePainter(UiBarCode barCode, BarCodeEngine barEngine)
			{
				m_barCode = barCode;
				m_engine = barEngine;
			}

			#region ICellEditorPainter Members

			/// <summary>
			/// Draws the bar code of the cell's data within the specified bounds, in given surface.
			/// </summary>
			/// <param name="gr">A <see cref="Graphics"/> object upon which drawing is performed.</param>
			/// <param name="data">A <see cref="Value"/> object, representing cell's data.</param>
			/// <param name="displayValue">The display value of the cell.</param>
			/// <param name="style">Describes the cell's UI style.</param>
			/// <param name="rc">A <see cref="Rectangle"/> defining cell bounds.</param>
			/// <param name="flatStyle">Describes the cell's flat style.</param>
			[Description("Draws the bar code on the specified surface, within the specified bounds.")]
			void DataDynamics.Shared.SharpGrid.ICellEditorPainter.Draw(Graphics gr, Value data, object displayValue, UiStyle style, DataDynamics.Shared.UiFlatStyle flatStyle, Rectangle rc)
			{
				// A null cell draws as an empty string.
				string barText = data.IsNull() ? string.Empty : data.V.ToString();

				// Bar width 0 is passed to the engine for cell painting, and the colors come from
				// the cell style rather than the control.
				this.m_engine.NormalBarWidth = 0;

				// Set colors.
				this.m_engine.BackColor = style.BackColor;
				this.m_engine.ForeColor = style.ForeColor;
				this.m_engine.DrawBar(gr, rc, barText);
			}

			DataDynamics.Shared.SharpGrid.ICellEditorPaintLayout DataDynamics.Shared.SharpGrid.ICellEditorPainter.PaintLayout
			{
				get	{ return new BarCodePaintLayout(); }
			}

			#endregion

			#region CellPaintLayout implementation
			/// <summary>
			/// The layout ignores the data and style and always reports a fixed 64x16 content size.
			/// </summary>
			internal class BarCodePaintLayout : DataDynamics.Shared.SharpGrid.ICellEditorPaintLayout
			{
				private const int DefaultEditorWidth = 64;
				private const int DefaultEditorHeight = 16;

				#region ICellEditorPaintLayout Members

				/// <summary>
				/// Returns an size the content of the cell has.
				/// </summary>
				/// <param name="gr">A <see cref="Graphics"/> object upon which drawing is performed.</param>
				/// <param name="data">Cell value.</param>
				/// <param name="displayValue">Display value.</param>
				/// <param name="style">Cell's UI style.</param>
				/// <param name="flatStyle">Cell's flat style.</param>
				/// <returns></returns>
				public Size GetSize(Graphics gr, Value data, object displayValue, UiStyle style, DataDynamics.Shared.UiFlatStyle flatStyle)
				{
					return new Size(DefaultEditorWidth, DefaultEditorHeight);
				}

				/// <summary>
				/// Returns an width the content of the cell has.
				/// </summary>
				/// <param name="gr">A <see cref="Graphics"/> object upon which drawing is performed.</param>
				/// <param name="data">Cell value.</param>
				/// <param name="displayValue">Display value.</param>
				/// <param name="style">Cell's UI style.</param>
				/// <param name="height">Height of the row.</param>
				/// <param name="flatStyle">Cell's flat style.</param>
				/// <returns></returns>
				public int GetWidth(Graphics gr, Value data, object displayValue, UiStyle style, DataDynamics.Shared.UiFlatStyle flatStyle, int height)
				{
					return DefaultEditorWidth;
				}

				/// <summary>
				/// Returns an height the content of the cell has.
				/// </summary>
				/// <param name="gr">A <see cref="Graphics"/> object upon which drawing is performed.</param>
				/// <param name="data">Cell value.</param>
				/// <param name="displayValue">Display value.</param>
				/// <param name="style">Cell's UI style.</param>
				/// <param name="width">Width of the column.</param>
				/// <param name="flatStyle">Cell's flat style.</param>
				/// <returns></returns>
				public int GetHeight(Graphics gr, Value data, object displayValue, UiStyle style, DataDynamics.Shared.UiFlatStyle flatStyle, int width)
				{
					return DefaultEditorHeight;
				}

				#endregion
			}
			#endregion
		}

		#endregion

		/// <summary>
		/// Overridden. Returns a new accessible object for the control.
		/// </summary>
		/// <returns></returns>
		protected override AccessibleObject CreateAccessibilityInstance()
		{
			// Accessibility clients receive a BlankAccessibleObject for this control.
			return new BlankAccessibleObject();
		}
	}
}
