/*
 * A Windows Forms label that paints its text, optional image, background and border from a
 * UiSimpleControlStyles object, picking the Normal, Hot or Disabled state from mouse hover and
 * Enabled. The BackColor, ForeColor, Font, TextAlign, WordWrap and BackgroundImage setters write
 * into the Normal state of the background style, and changes to that Normal style flow back into
 * the control's properties through UiStylesControlChanged, with m_propagate breaking the font
 * round-trip. With AutoSize on, AdjustSize sizes the control to the largest of the plain text
 * extent and each state's styled extent. Most members dereference m_UIStyles without a check, so
 * Styles must be set before they run.
 */
using System;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Text;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using DataDynamics.Shared;
using DataDynamics.InternalClasses;
using DataDynamics.SharpUI.Input.Design;

namespace DataDynamics.SharpUI.Input
{
	//---------------------------------------------------------------
	/// <summary>
	/// The label control to display static text.
	/// </summary>
	[DefaultProperty("Text"), 
		DefaultEvent("Click"),
		Description("A label control that supports an icon, background image, gradient background, and separator line."),
		ToolboxBitmap(typeof(UiLabel), "ToolboxIcons.Label.ico"),
		ToolboxItem(true),
		LicenseProvider(typeof(DataDynamicsLicenseProvider))
	]
	public class UiLabel : UiControlBase
    {
        #region Private Fields
        /// <summary>
        /// Bit masks tested against the ChangedProperties of a style change in
        /// UiStylesControlChanged to choose which reactions it needs; a change matching none of
        /// them still repaints.
        /// </summary>
        private const long BackAlphaChanged = 0x80L;
        private const long FontChanged = 0x47E0000L;
        private const long LayoutChanged = 0xF0000FF00L;
        private const long ContentChanged = 0x78L;

        /// <summary>
        /// Backing delegates for the hidden KeyDown, KeyUp and KeyPress events; this class only
        /// adds and removes handlers on these private fields and never invokes them.
        /// </summary>
        private KeyEventHandler keyDownEventHandler;
        private KeyEventHandler keyUpEventHandler;
        private KeyPressEventHandler keyPressEventHandler;

        /// <summary>
        /// Null until the constructor assigns Styles.
        /// </summary>
        private UiSimpleControlStyles m_UIStyles = null;
		private bool m_AutoSize = false;
		private ContentAlignment m_TextAlign = ContentAlignment.TopLeft;
		/// <summary>
		/// Hover state written by OnMouseEnter and OnMouseLeave; OnPaint replaces it with Disabled
		/// while the control is disabled.
		/// </summary>
		private DrawState m_CurrentState = DrawState.Normal;
		/// <summary>
		/// Set while a font change is pushed between the control's Font and the Normal style's
		/// FontData, so the Font setter and UiStylesControlChanged do not feed the same change back
		/// to each other.
		/// </summary>
		private bool m_propagate = false;
        #endregion

        #region Constructors
		/// <summary>
		/// Initializes a new instance of the UiLabel class.
		/// </summary>
		[Description("Initializes a new instance of the UiLabel class.")]
		public UiLabel()
			:base()
		{
			ValidateLicense(typeof(UiLabel));

			// Any layout raised by this resize reaches AdjustSize, which returns at once because
			// AutoSize is still false, so m_UIStyles being null at this point does no harm.
			this.Size = new Size( 100, 23 );
			//next we must disable following control styles because of a bug in .NET framework
			//to make the transparency work properly (when Cliprectangle is painting black 
			//instead of our background when such label overlaps a panel and the panel
			//has a BackgroundImage property set.
			this.SetStyle( ControlStyles.UserPaint, false );
			//move the control to redraw it and reset VS.NET flags
			this.Size = new Size( 100, 23 ); 

            // Assigned through the property rather than the field so the StylesCreated and
            // StyleChanged handlers are attached and the style manager is applied.
            Styles = new UiSimpleControlStyles("UiLabelStyles");
        }
		#endregion

		#region Properties
		/// <summary>
		/// Turning AutoSize on resizes the control at once; turning it off keeps the current size.
		/// </summary>
		[DefaultValue(false), 
		Description("Gets or sets a value indicating whether the width and the height of the control automatically adjusts when the text has changed."),
		Category("Behavior"), Browsable( true ),
		]
		public bool AutoSize
		{
			get
			{
				return m_AutoSize;
			}
			set
			{
				m_AutoSize = value;
				AdjustSize();
			}
		}

		/// <summary>
		/// Returns the size the label needs in one draw state: the text measured with that state's
		/// font, or the passed size when no font resolves, plus the style's content offsets.
		/// Example: text 40×13 with left/right offsets 2+2 and top/bottom 1+1 gives 44×15.
		/// Size.Empty means the state adds nothing, since AdjustSize only keeps larger values.
		/// </summary>
		private Size GetStateExtents(Graphics g, DrawState drawState, Size size)
		{
			// An undefined state is skipped only when no StyleManager is attached, since a manager
			// may still resolve a style for it.
			if ( StyleManager == null && !this.m_UIStyles.BackgroundStyle.IsStateDefined(drawState))
			{
				return Size.Empty;
			}
			UiStyle style = ButtonPainter.GetControlStyle( this.m_UIStyles.BackgroundStyle, drawState, this, false );
			if ( style == null )
			{
				return Size.Empty;
			}
            FontRef fontRef;

            // The font comes from GDICache and is released straight after measuring.
            fontRef = GDICache.GetFont(ButtonPainter.FillFontDataDefaults(style.FontData, this.Font));
            if (fontRef != null)
            {
                SizeF textsize = g.MeasureString(Text, fontRef.Font);

                GDICache.ReleaseFont(fontRef);

                size = Size.Ceiling(textsize);
            }

            UiStyleInfo stlInfo = new UiStyleInfo(style);

            size.Width += stlInfo.ContentOffsetLeft + stlInfo.ContentOffsetRight;
            size.Height += stlInfo.ContentOffsetTop + stlInfo.ContentOffsetBottom;

			// The resolved style is disposed after use, as OnPaint also does.
			ButtonPainter.DisposeStyle(style);
			return size;
		}

		/// <summary>
		/// Adjusts size of label control automatically.
		/// </summary>
		private void AdjustSize()
		{
			if ( !this.AutoSize )
			{
				return;
			}
            using (Graphics g = CreateGraphics())
            {
                SizeF textsize;
                textsize = g.MeasureString(Text, Font);
                Size size = Size.Ceiling(textsize);
                Size measuredSize = size;
                // Width and height are maximised separately over Normal, Hot and Disabled, all
                // measured from the same plain text size, so they can come from different states:
                // text 50×13, Normal 54×17 and Hot 60×15 give 60×17.
                Size stateSize = this.GetStateExtents(g, DrawState.Normal, measuredSize);
                size.Width = size.Width < stateSize.Width ? stateSize.Width : size.Width;
                size.Height = size.Height < stateSize.Height ? stateSize.Height : size.Height;
                stateSize = this.GetStateExtents(g, DrawState.Hot, measuredSize);
                size.Width = size.Width < stateSize.Width ? stateSize.Width : size.Width;
                size.Height = size.Height < stateSize.Height ? stateSize.Height : size.Height;
                stateSize = this.GetStateExtents(g, DrawState.Disabled, measuredSize);
                size.Width = size.Width < stateSize.Width ? stateSize.Width : size.Width;
                size.Height = size.Height < stateSize.Height ? stateSize.Height : size.Height;
                this.Size = size;
            }
		}

        /// <summary>
		/// UIStyles.
		/// </summary>
		[Category("Appearance"),
		Description("Gets or sets the style object associated with the label."),
		TypeConverter(typeof(ExpandableObjectConverter)),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)
		]
		public UiSimpleControlStyles Styles
		{
			get
			{
				return this.m_UIStyles;
			}
			set
			{
				// Null is ignored, so once set Styles cannot be cleared; re-assigning the current
				// instance does nothing.
				if ( value == null || this.m_UIStyles == value )
				{
					return;
				}
				this.m_UIStyles = value;
				// Called directly before subscribing so a Normal style that already exists gets
				// its Changed handler and transparency update now.
				OnStylesCreated(this, new UiControlStyleEventArgs( null, DrawState.Normal ) );
				this.m_UIStyles.StylesCreated += new UiControlStyleEventHandler(OnStylesCreated);
				this.m_UIStyles.StyleChanged += new UiControlStyleEventHandler(OnStyleChanged);

                ApplyStyleManager();
			}
        }

		/// <summary>
		/// Indicates how the text should be aligned.
		/// </summary>
		[Category("Appearance"),
		Description("Indicates how the text should be aligned."),
		DefaultValue(ContentAlignment.TopLeft),
		]
		public ContentAlignment TextAlign
		{
			get
			{
				return this.m_TextAlign;
			}
			set
			{
				// Values that are not defined members, such as cast integers, throw before any
				// state changes.
				if ( !Enum.IsDefined( typeof(ContentAlignment), value ) )
				{
					throw new InvalidEnumArgumentException( "TextAlign", (int)value, typeof(ContentAlignment) );
				}
				if ( this.m_TextAlign != value )
				{
					this.m_TextAlign = value;
					// The alignment is kept on the Normal style, translated by
					// ContentToTextAlignment, which is what the paint code reads.
					this.m_UIStyles.BackgroundStyle.Normal.TextFormat.TextAlignment = ButtonPainter.ContentToTextAlignment(m_TextAlign);
					Invalidate();
				}
			}
		}
		/// <summary>
		/// Indicates if the text is automatically word-wrapped.
		/// </summary>
		/// <remarks>Default value is <see langword='true'/>.</remarks>
		[DefaultValue(true), 
			Category("Behavior"), 
			Description("Indicates if the text is automatically word-wrapped.")
		]
		public bool WordWrap
		{
			get
			{
                // The getter reads ResolvedNormal while the setter compares against and writes
                // Normal, so the two can report different values.
                return m_UIStyles.BackgroundStyle.ResolvedNormal.TextFormat.WordWrap == WordWrapping.Wrap;
			}
			set
			{
                UiStyle normalStyle = this.m_UIStyles.BackgroundStyle.Normal;
				// The XOR is true only when the requested value differs from the Normal style's
				// current wrapping; only then is it written and the control repainted.
				if ( value ^ ( normalStyle.TextFormat.WordWrap == WordWrapping.Wrap ) )
				{
					normalStyle.TextFormat.WordWrap = value ? DataDynamics.Shared.WordWrapping.Wrap : WordWrapping.None;
					this.Invalidate();
				}
			}
		}

        #endregion

        #region UiControlBase Overrides

        /// <summary>
		/// Overrides UiControlBase.BackColor to set the color of the control when the UiStyles are set.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),]
		public override Color BackColor
		{
			get
			{
				// Transparency takes precedence over any style or base colour.
				if(this.UseTransparency)
					return Color.Transparent;

				if(this.m_UIStyles != null && this.m_UIStyles.BackgroundStyle != null)
				{
					UiControlStyle style = this.m_UIStyles.BackgroundStyle;
					if(style.IsStateDefined(DrawState.Normal))
					{
						if(style.Normal.BackColor != Color.Empty)
						{
							return style.Normal.BackColor;
						}
					}
				}
	
				return base.BackColor;
			}
			set
			{
				// Color.Empty is replaced by SystemColors.Control through a second pass of this
				// setter, which then takes the else branch.
				if(value == Color.Empty)
				{
					this.BackColor = SystemColors.Control;
				}
				else
				{
					// base.BackColor is set before the style, so if the style raises Changed,
					// UiStylesControlChanged finds the colours already equal and does not set
					// BackColor again.
					base.BackColor = value;
					UiControlStyle style = this.m_UIStyles.BackgroundStyle;
					if(style.Normal.BackColor != value)
					{
						style.Normal.BackColor = value;
						this.Invalidate();
					}
				}
			}
		}
		/// <summary>
		/// Gets/sets background image.
		/// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Image BackgroundImage
		{
			get
			{
				UiControlStyle style = this.m_UIStyles.BackgroundStyle;
				if(!style.IsStateDefined(DrawState.Normal))
					return base.BackgroundImage;

				return style.Normal.BackOptions.Image;
			}
			set
			{
				UiControlStyle style = this.m_UIStyles.BackgroundStyle;
				style.Normal.BackOptions.Image = value;

				// The Opaque control style is on exactly while a background image is set.
				SetStyle(ControlStyles.Opaque, value != null);

				this.Invalidate();
				this.OnBackgroundImageChanged(EventArgs.Empty);
			}
		}
		/// <summary>
		/// Gets/sets Font.
		/// </summary>
        public override Font Font
		{
			get
			{
				return base.Font;
			}
			set
			{
				// Null is turned into DefaultFont by re-entering this setter.
				if(value==null)
				{
					this.Font = DefaultFont;
					return;
				}
				if(base.Font!=value)
				{
					// When the change comes from the style (m_propagate already set), FontData is
					// not written back into the style.
					if(!this.m_propagate)
					{
						this.m_propagate = true;
						ButtonPainter.UpdateFontData(this.m_UIStyles.BackgroundStyle.Normal.FontData, value, base.Font);
						this.m_propagate = false;
					}
					base.Font = value;
					this.AdjustSize();
					this.Invalidate();
				}
			}
		}
		/// <summary>
		/// Overrides UiControlBase.ForeColor to set the color of the control when the UiStyles are set.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),]
		public override Color ForeColor
		{
			get
			{
				if(this.m_UIStyles != null && this.m_UIStyles.BackgroundStyle != null)
				{
					UiControlStyle style = this.m_UIStyles.BackgroundStyle;
					if(style.IsStateDefined(DrawState.Normal))
					{
						if(style.Normal.ForeColor != Color.Empty)
							return style.Normal.ForeColor;
					}
				}

				return base.ForeColor;
			}
			set
			{
				if(value == Color.Empty)
				{
					// Color.Empty becomes SystemColors.ControlText by re-entering this setter.
					ForeColor = SystemColors.ControlText;
				}
				else
				{
					base.ForeColor = value;
					UiControlStyle style = this.m_UIStyles.BackgroundStyle;
					if(style.Normal.ForeColor != value)
					{
						style.Normal.ForeColor = value;
						this.Invalidate();
					}
				}
			}
		}

		/// <summary>
		/// Gets/sets window text.
		/// </summary>
		public override string Text
		{
			get
			{
				return base.Text;
			}
			set
			{
				base.Text = value;
				// Resized before the repaint so the new text is drawn at its new size when
				// AutoSize is on.
				AdjustSize();
				this.Invalidate();
			}
		}
		#endregion
		#region Serialization related methods
		/// <summary>
		/// Determines whether property should be serialized in designer generated code.
		/// </summary>
		/// <returns>Whether Styles property must be serialized.</returns>
		[Description("Indicates whether the Styles property should be persisted.")]
		public bool ShouldSerializeStyles()
		{
			// Found by the designer through the ShouldSerialize naming pattern; Styles is written
			// to generated code only when HasSaveFlags reports saved settings.
			return this.m_UIStyles.HasSaveFlags();
		}
	
		#endregion

		#region Overrides
		protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
		{
			// A disabled control always paints the Disabled state, whatever the hover state.
			DrawState styleState = this.Enabled ? m_CurrentState : DrawState.Disabled;
			UiStyle stl = ButtonPainter.GetControlStyle(this.m_UIStyles.BackgroundStyle, styleState, this, false );
			if(stl == null)
			{
				// Without a resolved style the client area is only filled with BackColor.
				SolidBrush brush = this.GDICache.GetSolidBrush(this.BackColor);
				e.Graphics.FillRectangle(brush, this.ClientRectangle);
				GDICache.ReleaseSolidBrush(brush);
			}
			else
			{
				UiStyleInfo stlInfo = new UiStyleInfo(stl);
				Rectangle rcWindow = this.ClientRectangle;
				// The background fills the area inside the border offsets, while the borders are
				// drawn over the whole client rectangle.
				Rectangle rcBody = new Rectangle(rcWindow.X + stlInfo.BorderOffsetLeft,
					rcWindow.Y + stlInfo.BorderOffsetTop,
					rcWindow.Width - (stlInfo.BorderOffsetLeft + stlInfo.BorderOffsetRight),
					rcWindow.Height - (stlInfo.BorderOffsetTop + stlInfo.BorderOffsetBottom));

                DataDynamics.Shared.Drawing drawing = new DataDynamics.Shared.Drawing(GDICache);

                drawing.DrawBackground(e.Graphics, stl, rcBody);
				drawing.DrawBorders(e.Graphics, stl, rcWindow);
			}
			// Text is drawn after background and borders; DrawLabel also handles a null style.
			DrawLabel(e.Graphics, this.ClientRectangle, stl);

            // The window region is recomputed from the current style on every paint.
            base.Region = DataDynamics.Shared.Drawing.CreateRoundedRegion(this.ClientRectangle, stl);

			ButtonPainter.DisposeStyle(stl);

			base.OnPaint(e);
		}

		protected override void OnMouseEnter(EventArgs e)
		{
			m_CurrentState = DrawState.Hot;
			this.Invalidate();
			base.OnMouseEnter(e);
		}

		protected override void OnMouseLeave(EventArgs e)
		{
			m_CurrentState = DrawState.Normal;
			this.Invalidate();
			base.OnMouseLeave(e);
		}

		protected override bool ProcessMnemonic(char charCode)
		{
			// A matching access key moves focus on through FormHelper.SelectNextInForm and is
			// reported as handled.
			if ( IsMnemonic(charCode, this.Text) )
			{
                FormHelper.SelectNextInForm(this); 
				return true;
			}
			return base.ProcessMnemonic(charCode);
		}

		protected override void OnLayout(LayoutEventArgs e)
		{
			// Size is adjusted before base layout so children and anchoring see the final size.
			this.AdjustSize();
			base.OnLayout (e);
		}
		#endregion

		protected override UiControlStylesBase ControlUIStyles
		{
			get {return this.m_UIStyles;}
		}

        #region Public Events

        /// <summary>
        /// Hidden from the property grid and editor completion; the Synchronized attribute makes
        /// add and remove lock on the instance while combining delegates.
        /// </summary>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public event System.Windows.Forms.KeyEventHandler KeyDown
        {
            [MethodImplAttribute(MethodImplOptions.Synchronized)]
            add
            {
                this.keyDownEventHandler = (KeyEventHandler)Delegate.Combine(this.keyDownEventHandler, value);
            }
            [MethodImplAttribute(MethodImplOptions.Synchronized)]
            remove
            {
                this.keyDownEventHandler = (KeyEventHandler)Delegate.Remove(this.keyDownEventHandler, value);
            }
        }

        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public event System.Windows.Forms.KeyEventHandler KeyUp
        {
            [MethodImplAttribute(MethodImplOptions.Synchronized)]
            add
            {
                this.keyUpEventHandler = (KeyEventHandler)Delegate.Combine(this.keyUpEventHandler, value);
            }
            [MethodImplAttribute(MethodImplOptions.Synchronized)]
            remove
            {
                this.keyUpEventHandler = (KeyEventHandler)Delegate.Remove(this.keyUpEventHandler, value);
            }
        }

        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public event System.Windows.Forms.KeyPressEventHandler KeyPress
        {
            [MethodImplAttribute(MethodImplOptions.Synchronized)]
            add
            {
                this.keyPressEventHandler = (KeyPressEventHandler)Delegate.Combine(this.keyPressEventHandler, value);
            }
            [MethodImplAttribute(MethodImplOptions.Synchronized)]
            remove
            {
                this.keyPressEventHandler = (KeyPressEventHandler)Delegate.Remove(this.keyPressEventHandler, value);
            }
        }

        #endregion

        #region Private Methods

        /// <summary>
		/// Draws label text.
		/// </summary>
		/// <param name="g">Graphics surface to draw on.</param>
		/// <param name="rc">Text rectangle.</param>
		/// <param name="style">UiStyle object specifying how to draw label text.</param>
		void DrawLabel(Graphics g, Rectangle rc, UiStyle style)
		{
			// With a style, text and image are confined to the content rectangle inside its
			// offsets; without one the whole rectangle is used.
			if(style != null)
			{
				UiStyleInfo stlInfo = new UiStyleInfo(style);

				rc = stlInfo.GetContentRectangle(rc);
			}
            if ( style != null && style.Image != null )
            {
                // The text area gives up the icon's width on the side the image is aligned to,
                // clamped so the width cannot go negative: a 100-wide area with a 16-wide left
                // icon becomes X+16, width 84. A centred image leaves the text area unchanged.
                Rectangle rcIcon = DrawingHelpers.AlignImageRectangle(rc, style.Image.Size, style.ImageAlignment);
                g.DrawImage(style.Image, rcIcon);
                StringAlignment imagePosition = ButtonPainter.ImageAlignToStringAlignment(style.ImageAlignment);
                if (imagePosition == StringAlignment.Near)
                {
                    rc.X += Math.Min(rcIcon.Width,rc.Width);
                    rc.Width -= Math.Min(rcIcon.Width,rc.Width);
                }
                else if (imagePosition == StringAlignment.Far)
                {
                    rc.Width -= Math.Min(rcIcon.Width,rc.Width);
                }
            }
			// Falls back to the control's Font when there is no style or no cached font.
			FontRef fRef = style == null ? null : this.GDICache.GetFont(ButtonPainter.FillFontDataDefaults(style.FontData, this.Font));
			Font fnt = fRef == null ? this.Font : fRef.Font;
			Color clr = style == null || style.ForeColor == Color.Empty ?
				this.ForeColor : style.ForeColor;
		
			SolidBrush brush = this.GDICache.GetSolidBrush(clr);

			StringFormat format = style  == null ?	new StringFormat() : ButtonPainter.CreateStringFormat(style, this );
			// Show renders an ampersand-marked character underlined, matching the mnemonic
			// handling in ProcessMnemonic.
			format.HotkeyPrefix = HotkeyPrefix.Show;

			// Empty or null text shows the style's NullText instead, or nothing when there is no
			// style.
			string text = (this.Text == null || this.Text.Length == 0) ? (style == null ? string.Empty : style.TextFormat.NullText) : this.Text;
			g.DrawString( text, fnt, brush, rc, format );
			
			// Font and brush go back to GDICache after drawing.
			GDICache.ReleaseFont(fRef);
			GDICache.ReleaseSolidBrush(brush);
		}

		/// <summary>
		///  Occurs when any font property is changed.
		/// </summary>
		/// <param name="sender">The object that raised the event</param>
		/// <param name="e">Event information</param>
		private void UiStylesControlChanged(object sender, UiStyleChangedEventArgs e)
		{
			//if the normal styles have changed update it
			if(!this.m_UIStyles.BackgroundStyle.IsStateDefined(DrawState.Normal))
			{
				return;
			}
			// Non-empty Normal colours that differ from the control's are copied into BackColor
			// and ForeColor; an empty colour leaves the control's colour as it is.
			UiStyle normalStyle = Styles.BackgroundStyle.Normal;
			Color color = normalStyle.BackColor;
			if(color != Color.Empty && color != this.BackColor)
			{
				this.BackColor = normalStyle.BackColor;
			}
			color = normalStyle.ForeColor;
			if(color != Color.Empty && color != this.ForeColor)
			{
				this.ForeColor = normalStyle.ForeColor;
			}

			// Any alpha level other than 0xff turns transparency on.
			if( ((long)e.ChangedProperties & BackAlphaChanged ) != 0L )
			{
				this.UseTransparency = normalStyle.BackOptions.AlphaLevel != 0xff;
			}
			// Skipped while the Font setter is pushing into FontData, so a font change is applied
			// only once.
			if(!this.m_propagate)
			{
				if( ((long)e.ChangedProperties & FontChanged ) != 0L )
				{
					m_propagate = true;
					Font font = ButtonPainter.CreateFontFromData(normalStyle.FontData, this.Font);
					if( font != null)
					{
						this.Font = font;
					}
					m_propagate = false;
				}
			}
			if( this.AutoSize)
			{
				// Only layout- or content-related changes resize; all changes repaint below.
				if( ( (long)e.ChangedProperties & LayoutChanged ) != 0L 
					|| ( (long)e.ChangedProperties & ContentChanged ) != 0L )
				{this.AdjustSize();}
			}
			this.Invalidate();
		}

		private void OnStyleChanged(object sender, UiControlStyleEventArgs e )
		{
			this.Invalidate();
		}

		private void OnStylesCreated(object sender, UiControlStyleEventArgs e )
		{
			// The Changed handler can only be attached once a Normal state exists, so this runs on
			// every StylesCreated event and hooks it when it does.
			if( this.m_UIStyles.BackgroundStyle.IsStateDefined(DrawState.Normal) )
			{
				this.m_UIStyles.BackgroundStyle.Normal.Changed += new UiStyleChangedEventHandler(this.UiStylesControlChanged);
                this.UpdateTransparency();
            }
			this.Invalidate();
        }

        #endregion

    }
}
