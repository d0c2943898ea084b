/*
 * Push button built on UiButtonBase that draws itself through a swappable ITextBackgroundRenderer
 * chosen from the effective flat style. The choice is made at construction and again whenever the
 * flat style changes. It keeps a UiSimpleControlStyles set whose background Normal style is
 * two-way linked to the control: that style's Changed event copies colours, alignment,
 * transparency and font back into control properties, and fontUpdating stops the font copy from
 * echoing back. On click it pushes DialogResult to the parent form before the base click handling
 * runs. The lower region adds designer-facing options: transparency, a tooltip, a hover glow,
 * height that follows the font, and plain BackColor fill.
 */
using System;
using System.ComponentModel;
using System.Drawing;

using System.Windows.Forms;

using DataDynamics.Shared;

using DataDynamics.SharpUI.Input.Design;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// Allows the user to click a button to cause an action to occur.
	/// </summary>
	[Description("The UiButton is standard Windows Button control with UiStyles support. The UiButton control can display both text and images.")]
	[ToolboxBitmap(typeof(UiButton),"ToolboxIcons.Button.ico")]
	[LicenseProvider(typeof(DataDynamicsLicenseProvider))]
	[ToolboxItem(true)]
	[DefaultEvent("Click")]
	public class UiButton : UiButtonBase,IButtonControl
	{
		#region Fields

		/// <summary>
		/// Handlers added through the hidden DoubleClick event are stored here, apart from the base
		/// class's DoubleClick event.
		/// </summary>
		private EventHandler _EvClick;
		private UiSimpleControlStyles _styles;
		private ITextBackgroundRenderer _drawer;
		private DialogResult _dialogResult = DialogResult.None;
		private bool _isDefault = false;

		#endregion

		#region Constructors

		/// <summary>
		/// FlatStyle is set before InitSelf, so the drawer that InitSelf builds matches the
		/// requested style.
		/// </summary>
		internal UiButton(UiFlatStyle flatStyle, bool isSelectable) : base()
		{
			FlatStyle = flatStyle;
			SetStyle(ControlStyles.Selectable, isSelectable);
			InitSelf();
		}

		/// <summary>
		/// Initializes a new instance of the UiButton class.
		/// </summary>
		[Description("Initializes a new instance of the UiButton class.")]
		public UiButton() : base()
		{
			InitSelf();
		}

		/// <summary>
		/// Order matters: TextAlign is set while _styles is still null, so the base setter finds no
		/// background style and only stores the value. Assigning Styles afterwards hooks the style
		/// events.
		/// </summary>
		private void InitSelf()
		{
			ValidateLicense(typeof(UiButton));
			Size = new System.Drawing.Size(75, 23);
			SetStyle(ControlStyles.StandardDoubleClick, false);

			UpdateButtonDrawer();

			TextAlign = ContentAlignment.MiddleCenter;
		
			Styles = new UiSimpleControlStyles("UiButtonStyles");
		}

		#endregion

		#region Properties

		[Category("Behavior")]
		[DefaultValue(DialogResult.None)]
		[Description("Gets or sets a value that is returned to the parent form when the button is clicked.")]
		public virtual DialogResult DialogResult 
		{
			get  
			{
				return _dialogResult;
			}
			set 
			{
				// Only named DialogResult members are accepted; a cast number outside the enum
				// throws.
				if (!System.Enum.IsDefined(typeof(DialogResult), value))
				{
					throw new InvalidEnumArgumentException("value", (int)value, typeof(DialogResult));
				}
				_dialogResult = value;
			}
		}

		/// <summary>
		/// Gets or sets the style object associated with the button.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[Category("Appearance")]
		[Description("Gets or sets the style object associated with the button.")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiSimpleControlStyles Styles
		{
			get
			{
				return _styles;
			}

			// Null and the same instance are ignored. The StylesCreated handler runs once right
			// away so the new set's Normal background style is hooked before later creations are
			// hooked through the event.
			set
			{
				if (value==null)
					return;
				if (_styles==value)
					return;

				_styles = value;

				Styles_StylesCreated(this,new UiControlStyleEventArgs(null,DataDynamics.SharpUI.Input.DrawState.Normal));
				_styles.StylesCreated+=new UiControlStyleEventHandler(Styles_StylesCreated);
				_styles.StyleChanged+=new UiControlStyleEventHandler(Styles_StyleChanged);

				ApplyStyleManager();
			}
		}

		/// <summary>
		/// Indicates whether the Styles property should be persisted.
		/// </summary>
		[Description("Indicates whether the Styles property should be persisted.")]
		public bool ShouldSerializeStyles()
		{
			// Designer serialization writes Styles only when the style set reports save flags.
			return _styles.HasSaveFlags();
		}

		[DefaultValue(false)]
		[Description("Gets or sets a value indicating whether the button control is the default button.")]
		public virtual bool IsDefault 
		{
			get 
			{
				return _isDefault;
			}

			// Invalidate makes the drawers repaint with or without the default-button border.
			set 
			{
				_isDefault = value;
				Invalidate();
			}
		}
		
		/// <summary>
		/// The image that will be displayed on the face of the control.
		/// </summary>
		[Category("Appearance")]
		[Description("The image that will be displayed on the face of the control.")]
		[DefaultValue(null)]
		public Image Image
		{
			get
			{ 
				// Reads from the resolved Normal style, which is disposed once its Image reference
				// has been read.
				UiStyle s = _styles.BackgroundStyle.ResolvedNormal;
				if (s==null)
					return null;
				Image image = s.Image;
				s.Dispose();
				return image;
			}
			set
			{
				// Writes go to the unresolved Normal style, and an unchanged image is skipped.
				UiStyle s = _styles.BackgroundStyle.Normal;
				if (s==null)
					return;
				if (s.Image == value)
					return;
				s.Image = value;
			}
		}

		/// <summary>
		/// The alignment of the image that will be displayed on the face of the control.
		/// </summary>
		[Description("The alignment of the image that will be displayed on the face of the control.")]
		[DefaultValue(ImageAlignment.None)]
		[Category("Appearance")]
		public DataDynamics.Shared.ImageAlignment ImageAlign
		{
			get
			{ 
				UiControlStyle backgroundStyle = this.Styles.BackgroundStyle;
				// With no Normal background style the getter reports None instead of failing.
				if( !backgroundStyle.IsAvailable(DataDynamics.SharpUI.Input.DrawState.Normal) )
				{
					return ImageAlignment.None;
				}
				return backgroundStyle.Normal.ImageAlignment;
			}
			set
			{
                if ( !Enum.IsDefined(typeof(ImageAlignment), value) )
                {
                    throw new InvalidEnumArgumentException("ImageAlignment",(int)value,typeof(ImageAlignment));
                }

                UiStyle s = this.Styles.BackgroundStyle.Normal;
				if (s==null)
					return;

                if (s.ImageAlignment==value)
					return;

                s.ImageAlignment = value;
			}
		}
		#endregion

		#region Protected Properties

		/// <summary>
		/// Base ShouldSerializeTextAlign compares against this, so MiddleCenter is not persisted
		/// for buttons.
		/// </summary>
		protected internal override ContentAlignment DefualtTextAlign
		{
			get
			{
				return ContentAlignment.MiddleCenter;
			}
		}

		protected override UiControlStylesBase ControlUIStyles
		{
			get
			{ 
				return _styles; 
			}
		}
		#endregion

		#region Implement IButtonControl Members

		/// <summary>
		/// Generates a Click event for a button.
		/// </summary>
		[Description("Generates a Click event for a button.")]
		public void PerformClick()
		{
			// Goes through OnClick, so the parent form's DialogResult is set as for a real click.
			OnClick(System.EventArgs.Empty);
		}

		/// <summary>
		/// Notifies a control that it is the default button so that its appearance and behavior is adjusted accordingly.
		/// </summary>
		/// <param name="value">true if the control should behave as a default button; otherwise, false.</param>
		[Description("Notifies a control that it is the default button so that its appearance and behavior is adjusted accordingly.")]
		public void NotifyDefault(bool value)
		{
			IsDefault = value;
		}

		#endregion

		#region Paint Overrides

		/// <summary>
		/// A disabled control always paints in the Disabled state whatever the tracked state is.
		/// The resolved style rs is shared by the drawer and the region code, and it is released at
		/// the end.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{ 
			DrawState drawState = Enabled ? DrawState : DataDynamics.SharpUI.Input.DrawState.Disabled;
			UiStyle rs = ButtonPainter.GetControlStyle(_styles.BackgroundStyle,drawState,this,false);
			if (m_useVisualStyleBackColor)
			{
				_drawer.DrawBackground(e.Graphics,ClientRectangle,Text,rs,drawState);
			}
			else
			{
				using (Brush back = new SolidBrush(BackColor))
				{
					e.Graphics.FillRectangle(back, ClientRectangle);
				}
			}

			base.OnPaint (e);

			// The glow is a white wash at alpha 64 over the whole client area, drawn after base
			// painting and only in the Hot state.
			if (m_glow && drawState == DataDynamics.SharpUI.Input.DrawState.Hot)
			{
				using (Brush glow = new SolidBrush(Color.FromArgb(64, Color.White)))
				{
					e.Graphics.FillRectangle(glow, ClientRectangle);
				}
			}

            UiFlatStyle fs = GetEffectiveFlatStyle();
            if ( fs!=UiFlatStyle.System )
            {
                // The window region is rebuilt on every paint: rounded from the resolved style
                // except for the System flat style, which keeps the full rectangle.
                Region = Drawing.CreateRoundedRegion(ClientRectangle,rs);
            }
            else
            {
                Region = new System.Drawing.Region(ClientRectangle);
            }
            ButtonPainter.DisposeStyle(rs);
		}

		#endregion

		#region Override Event Members

		protected override void OnClick(EventArgs e)
		{
			try
			{
				// The form's DialogResult is set before base.OnClick, so Click handlers already
				// see it.
				Form parentForm = FormHelper.GetParentForm(this);
				if (parentForm!=null)
				{
					parentForm.DialogResult=DialogResult;
				}
			}
			catch(Exception ex)
			{
				throw ex;
			}

			base.OnClick (e);
		}

		protected override void OnFlatStyleChanged(EventArgs e)
		{
			base.OnFlatStyleChanged (e);

			UpdateButtonDrawer();
		}

		protected override void OnGotFocus(EventArgs e)
		{
			base.OnGotFocus (e);
		}

		#region Events

		/// <summary>
		/// Occurs when the button is double-clicked by the mouse.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		new public event EventHandler DoubleClick 
		{
			add 
			{
				_EvClick = (EventHandler)Delegate.Combine(_EvClick, value);
			}
			remove 
			{
				_EvClick = (EventHandler)Delegate.Remove(_EvClick, value);
			}
		}
		#endregion

		#endregion
		#region Helper Members

		/// <summary>
		/// Mapping: System uses ThemedButtonDrawer, Standard uses FlatButtonDrawer, Popup uses
		/// StandardButtonDrawer, and Office2003, Flat and any other value use the painter classes
		/// named in each case.
		/// </summary>
		private void UpdateButtonDrawer()
		{
			switch (GetEffectiveFlatStyle())
			{
				case UiFlatStyle.System:
					_drawer = new ThemedButtonDrawer(this);
					break;
				case UiFlatStyle.Standard:
					_drawer = new FlatButtonDrawer(this);
					break;
				case UiFlatStyle.Popup:
					_drawer = new StandardButtonDrawer(this);
					break;
				case UiFlatStyle.Office2003:
					_drawer = new ThemedButtonPainter(this);
					break;
				case UiFlatStyle.Flat:
					_drawer = new FlatButtonPainter(this);
					break;
				default:
					_drawer = new ButtonBasePainter(this);
					break;
			}
		}

		private void Styles_StylesCreated( object sender, UiControlStyleEventArgs e )
		{
			if (_styles.BackgroundStyle.IsAvailable(DataDynamics.SharpUI.Input.DrawState.Normal))
			{
				// Hooks the Normal style's Changed event so later edits to it reach the control
				// properties through _BackgroundStyle_Changed.
				_styles.BackgroundStyle.Normal.Changed += new UiStyleChangedEventHandler(_BackgroundStyle_Changed);
				UpdateTransparency();
			}
		}

		private void Styles_StyleChanged(object sender, UiControlStyleEventArgs e)
		{
			Invalidate();
		}

		/// <summary>
		/// Each value is copied only when it is set and differs from the control's current value,
		/// which avoids needless property sets and repaints.
		/// </summary>
		private void _BackgroundStyle_Changed(object sender, DataDynamics.Shared.UiStyleChangedEventArgs e)
		{
			if (!_styles.BackgroundStyle.IsAvailable(DataDynamics.SharpUI.Input.DrawState.Normal))
				return;

            UiStyle s = _styles.BackgroundStyle.Normal;

			Color backColor = s.BackColor;
			if (backColor != Color.Empty && backColor !=this.BackColor)
			{
				BackColor=backColor;
			}
			Color foreColor= s.ForeColor;
			if (foreColor != Color.Empty && foreColor !=this.ForeColor)
			{
                ForeColor=foreColor;
			}

			if ((e.ChangedProperties & StyleProperties.BackgroundOptions)!=0)
			{
                // Transparency follows the alpha level only when background options changed: 128
                // turns it on, 255 turns it off.
                UseTransparency = s.BackOptions.AlphaLevel != 255;
			}

			if (s.TextFormat.TextAlignment!=Alignment.Unknown && ButtonPainter.TextAlignToContentAlignment(s.TextFormat.TextAlignment)!=this.TextAlign)
			{
                TextAlign=ButtonPainter.TextAlignToContentAlignment(s.TextFormat.TextAlignment);
			}

            // fontUpdating is raised around the Font set so the base Font setter does not write
            // the font back into the style's FontData and raise this event again.
            if (!fontUpdating &&
                (e.ChangedProperties &(StyleProperties.Font | StyleProperties.FontColor | StyleProperties.FontFamily | StyleProperties.FontHeight |
                                      StyleProperties.FontOptions | StyleProperties.FontSize | StyleProperties.FontStyle)) !=0 )
            {
                fontUpdating=true;
                Font font = ButtonPainter.CreateFontFromData(s.FontData,this.Font);
                if (font!=null)
                {
                    this.Font=font;
                }
                fontUpdating=false;
            }

			Invalidate();
		}

		#endregion

		#region Nested Types

		internal enum ButtonImagePart : int
		{
			Part1 = 1,
			Part2 = 2,
			Part3 = 3,
			Part4 = 4,
			Part5 = 5,
		}

		internal enum ButtonImageMode : int
		{
			Mode1 = 1,
			Mode2 = 2,
			Mode3 = 3,
			Mode4 = 4,
			Mode5 = 5,
		}

		internal enum ButtonStyleFlags : int
		{
			/// <summary>
			/// None and Unspecified share the value 0, so they compare equal.
			/// </summary>
			None = 0,
			Unspecified = 0,
			Flag1 = 1,
			Flag2 = 2,
			Flag4 = 4,
			Flag8 = 8,
			Flag16 = 16,
			Flag32 = 32,
			Flag64 = 64,
			Flag128 = 128,
			Flag256 = 256,
			Flag512 = 512,
			Flag1024 = 1024,
			Flag2048 = 2048,
			Flag8192 = 8192,
			Flag16384 = 16384,
			Flag32768 = 32768,
			Flag65536 = 65536,
			Flag131072 = 131072,
			Flag262144 = 262144,
		}

		#endregion

		#region Look a form's designer sets

		private ToolTip m_toolTip;
		private bool m_glow;
		private bool m_autoHeight;
		/// <summary>
		/// Starts true, so by default the face is painted by the drawer.
		/// </summary>
		private bool m_useVisualStyleBackColor = true;

		/// <summary>
		/// A transparent button shows its parent's background around and behind its face.
		/// </summary>
		[DefaultValue(false)]
		public bool Transparent
		{
			get { return UseTransparency; }
			set
			{
				UseTransparency = value;
				Invalidate();
			}
		}

		/// <summary>
		/// The tip shown while the mouse rests on the button; "" shows none.
		/// </summary>
		[DefaultValue("")]
		public string Tooltip
		{
			// Until the tooltip is first set no ToolTip object exists, and the getter reports an
			// empty string.
			get { return m_toolTip == null ? "" : m_toolTip.GetToolTip(this); }
			set
			{
				if (m_toolTip == null)
				{
					m_toolTip = new ToolTip();
				}
				m_toolTip.SetToolTip(this, value);
			}
		}

		/// <summary>
		/// A glowing button lights up while the mouse is over it.
		/// </summary>
		[DefaultValue(false)]
		public bool Glow
		{
			get { return m_glow; }
			set
			{
				m_glow = value;
				Invalidate();
			}
		}

		/// <summary>
		/// With AutoHeight the button's height follows its font: a line of text and 4 pixels above
		/// and below it.
		/// </summary>
		[DefaultValue(false)]
		public bool AutoHeight
		{
			get { return m_autoHeight; }
			set
			{
				m_autoHeight = value;
				if (value)
				{
					// Height becomes the font's line height plus 8: a 13-pixel font gives 21.
					// Turning the option off leaves the current height as it is.
					Height = Font.Height + 8;
				}
			}
		}

		protected override void OnFontChanged(EventArgs e)
		{
			base.OnFontChanged(e);
			if (m_autoHeight)
			{
				// Keeps the height in step with font changes while AutoHeight is on.
				Height = Font.Height + 8;
			}
		}

		/// <summary>
		/// True paints the face from the button's style; false fills it with BackColor.
		/// </summary>
		[DefaultValue(true)]
		public bool UseVisualStyleBackColor
		{
			get { return m_useVisualStyleBackColor; }
			set
			{
				m_useVisualStyleBackColor = value;
				Invalidate();
			}
		}

		#endregion
	}
}
