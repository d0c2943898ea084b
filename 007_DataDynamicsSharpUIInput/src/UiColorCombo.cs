/*
 * Implements a color-picking combo box that also works as a grid cell editor. A borderless text
 * box child holds the typed text, and a drop-down of color panels offers ready choices. The
 * current color lives in m_currentColor and is normally changed through Value, whose setter
 * rewrites the editor text via ToRgbString and raises ValueChanged. Key-up, Enter and focus loss
 * send typed text back through the parsing methods. Without focus the editor sits off screen and
 * OnPaint draws the text and swatch itself; SetData, GetData and a nested painter connect the
 * control to a grid host.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing.Design;
using System.Security.Permissions;
using DataDynamics.Shared;
using DataDynamics.Shared.SharpGrid;
using DataDynamics.InternalClasses;
using DataDynamics.SharpUI.Input.Design;

namespace DataDynamics.SharpUI.Input
{
	#region UiColorCombo

	/// <summary>
	/// Displays a custom Color combo box with a modified appearance.
	/// </summary>
	[DefaultProperty("Value")]
	[DefaultEvent("ValueChanged")]
	[ToolboxBitmap(typeof(UiColorCombo),"ToolboxIcons.ColorCombo.ico")]
	[ToolboxItem(true)]
	[LicenseProvider(typeof(DataDynamicsLicenseProvider))]
	public class UiColorCombo : UiComboBase
	{
		#region Constants

		/// <summary>
		/// Joins the red, green and blue parts in the editor text, so a color reads as "10;20;30";
		/// ParseString splits on the same character.
		/// </summary>
		private const string Separator = ";";

		#endregion Constants	

		#region Fields

		/// <summary>
		/// Backing delegate for the ValueChanged event; OnValueChanged invokes it only when it is
		/// not null.
		/// </summary>
		private EventHandler m_onValueChanged=null;
		private ICellEditorHost m_host=null;
		/// <summary>
		/// Set by SetData when the grid supplied an Int16 or Int32 rather than a Color, so GetData
		/// hands back the same kind of value.
		/// </summary>
		private bool m_isArgbValue=false;
		/// <summary>
		/// Area where the color swatch is drawn, computed in OnResize from the editor's original
		/// position with a width of 13.
		/// </summary>
		private Rectangle m_buttonRectangle = Rectangle.Empty;
		private Color m_currentColor=Color.Transparent;
		/// <summary>
		/// Cached drop-down, built lazily in OpenDropDown; it is set to null whenever the panels,
		/// the flat style or the drop-down itself change, so the next open builds a fresh one.
		/// </summary>
		private ColorDropDown m_colorDropDown=null;
		/// <summary>
		/// Child text box that takes the keyboard input; Text, selection and focus all forward to
		/// it.
		/// </summary>
		private UiTextBoxBase m_ctlEditor=null;
		private ColorPanels m_style=ColorPanels.Default;
		private UiColorComboStyles m_styles=null;
		/// <summary>
		/// Cached font the focused editor draws with; OnPaint releases the previous one before
		/// taking another, and Dispose releases the last, so at most one is held at a time.
		/// </summary>
		private FontRef m_fontRef=null;
		/// <summary>
		/// The editor's on-screen spot while focused, and the spot it is moved to when unfocused so
		/// that OnPaint can draw the caption in its place.
		/// </summary>
		private Point m_originalEditorLocation=Point.Empty;
		private Point m_offscreenEditorLocation=Point.Empty;
		/// <summary>
		/// Guards the Font setter and _ColorComboStyleChanged against feeding a font change back
		/// into each other.
		/// </summary>
		private bool m_updatingEditorFont=false;
		/// <summary>
		/// True once the editor text has changed since the last sync with the color;
		/// _AttemptToParseTextAlternative does nothing while it is false.
		/// </summary>
		private bool m_isBeingEdited=false;

		#endregion Fields

		#region Construction & Destruction

		/// <summary>
		/// A color combo showing the custom, web and system panels, set to Transparent.
		/// </summary>
		[Description("Initializes a new instance of the UiColorCombo class.")]
		public UiColorCombo() : base()
		{
			_InitializeComponent();
		}

		/// <summary>
		/// Builds the editor child and hooks its key, mouse and text events. The initial text comes
		/// from ColorText, so the default Transparent shows its known-color name. OnResize runs
		/// before the editor is added so that both editor locations and the swatch rectangle exist
		/// before the first paint or focus change.
		/// </summary>
		private void _InitializeComponent()
		{
			ValidateLicense(typeof(UiColorCombo));
			this.SetStyle(ControlStyles.Selectable,false);
			this.Styles = new UiColorComboStyles();
			
			this.SuspendLayout();
			
			this.SetStyle(ControlStyles.SupportsTransparentBackColor,true);
			this.ResizeRedraw = true;

			try
			{
				m_ctlEditor = new UiTextBoxBase();
				m_ctlEditor.Name = "UiColorCombo";
				m_ctlEditor.TabIndex = 0;
				m_ctlEditor.Text = ColorText;
				m_ctlEditor.Enabled = true;
				m_ctlEditor.AutoSize = false;
				m_ctlEditor.BorderStyle = System.Windows.Forms.BorderStyle.None;
				m_ctlEditor.BackColor = this.BackColor;          
				m_ctlEditor.KeyDown += new KeyEventHandler(this._ctl_KeyDown);
				m_ctlEditor.KeyUp += new KeyEventHandler(this._ctl_KeyUp);
				m_ctlEditor.MouseEnter += new EventHandler(this._mouseEvents_HandleRedraw);
				m_ctlEditor.MouseLeave += new EventHandler(this._mouseEvents_HandleRedraw);
				m_ctlEditor.TextChanged += new EventHandler(this._ChangeColorWhenTextChanged);
				this.OnResize(EventArgs.Empty);
				m_ctlEditor.Visible = true;
				m_ctlEditor.Parent = this;
				m_ctlEditor.ContextMenu = ContextMenu;
				this.Controls.Add(m_ctlEditor);
				this.ResumeLayout(false);
			}
			catch(Exception e){throw e;}
		}


		#endregion Construction & Destruction

		#region Public Properties

		/// <summary>
		/// Gets or sets the current color.
		/// </summary>
		[Description("Gets or sets the current color.")]
		[Category("Appearance")]
		[Browsable(true)]
		[Bindable(true)]
		public Color Value
		{
			// Returns the stored color; SetData can change this field directly without passing
			// through the setter.
			get{return m_currentColor;}
			set
			{
				// Assigning the same color does nothing and raises no ValueChanged.
				if(m_currentColor != value)
				{
					m_currentColor = value;
					// The Text setter passes this through ToRgbString: an unnamed color such as
					// A=255, R=10, G=20, B=30 becomes "10;20;30", while Color.Red's "Color [Red]"
					// becomes "Red".
					Text = m_currentColor.ToString();
					// Setting Text above fires TextChanged, which marks the editor as edited;
					// clearing the flag afterwards keeps focus loss from reparsing text the code
					// wrote itself.
					this.m_isBeingEdited = false;
					
					//color was changed
					this.Invalidate();
					OnValueChanged(new EventArgs());
				}
			}
		}

		[Bindable(true)]
		[Description("Gets or sets the integer value that represents the current color.")]
		[Browsable(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Category("Appearance")]
		public int ArgbValue
		{
			// Packs alpha, red, green and blue into one int; an opaque blue gives 0xFF0000FF,
			// which reads as -16776961.
			get{return m_currentColor.ToArgb();}
			set
			{
				try
				{
					// The int is read as a full ARGB value including alpha, and the change goes
					// through Value, so ValueChanged fires only when the color actually changes.
					this.Value = Color.FromArgb(value);
				}
				catch(Exception e){throw e;}
			}
		}

		[Editor(typeof(UiColorComboStyleDesigner), typeof(UITypeEditor))]
		[Browsable(true)]
		[Description("Determines which color panel will be shown in the drop-down.")]
		[DefaultValue(ColorPanels.Custom|ColorPanels.Web|ColorPanels.System)]
		[Category("Appearance")]
		public ColorPanels ColorPanels
		{
			get{return m_style;}
			set
			{
				// Checks the raw integer: anything below 0 or above 8 is rejected, and 0 is
				// rejected only in design mode. A real change drops the cached drop-down so the
				// next open shows the new panels, and the button is hidden only when the value is
				// 0.
				int panels = (int) value;
				if (panels < 0 || panels > 8 || panels == 0 && DesignMode)
				{
					throw new InvalidEnumArgumentException("ColorPanels",(int) value,typeof(ColorPanels));
				}
				if (m_style != value)
				{
					m_colorDropDown = null;
					ShowButton = (panels == 0) ? ShowButton.None : ShowButton.Default;
					m_style = value;
				}
			}
		}

		[Browsable(false)]
		[Bindable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override string Text
		{
			get
			{
				// Returns an empty string until the constructor has created the editor.
				if (m_ctlEditor==null)
				{
					return string.Empty;
				}
				return m_ctlEditor.Text;
			}
			set
			{
				// Raw color strings are normalized here, so both "Color [...]" forms and plain
				// text end up in the editor.
				m_ctlEditor.Text = ToRgbString(value);
			}
		}

		[Category("Appearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[Description("Gets or sets the style object associated with the color combo box.")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiColorComboStyles Styles
		{
			get{return m_styles;}
			set
			{
				// Ignores null and re-assignment of the same object, so handlers are never
				// attached twice for one styles instance.
				if (value == null || m_styles == value)
				{
					return;
				}
				m_styles = value;
				// Called directly so the current Normal styles get their Changed handlers and the
				// transparency setting now, not only when the styles are created again later.
				this._ColorComboStylesCreated(this, new UiControlStyleEventArgs(null, DrawState.Normal));
				m_styles.StylesCreated += new UiControlStyleEventHandler(this._ColorComboStylesCreated);
				m_styles.StyleChanged += new UiControlStyleEventHandler(this._ColorComboStylesChanged);
				BaseStyles = m_styles.ComboBoxStyles;
				ApplyStyleManager();
				Invalidate();
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Color BackColor
		{
			get{return base.BackColor;}
			set
			{
				try
				{
					if(m_ctlEditor != null)
					{
						// When ButtonPainter.IsTransparentColor reports the color as transparent,
						// the editor gets the window color instead of the requested one.
						m_ctlEditor.BackColor = ButtonPainter.IsTransparentColor(value) ? SystemColors.Window : value;
					}

					base.BackColor = value;
				}
				catch(Exception e){throw e;}
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Color ForeColor
		{
			get{return base.ForeColor;}
			set
			{
				if(m_ctlEditor != null)
				{
					m_ctlEditor.ForeColor = value;
				}
				base.ForeColor = value;
			}
		}

		public override bool Focused
		{
			get
			{
				if (m_ctlEditor == null)
				{
					return base.Focused;
				}
				// Focus is forwarded to the editor in OnGotFocus, so the editor's focus stands for
				// the control's.
				return m_ctlEditor.Focused;
			}
		}

		public override RightToLeft RightToLeft
		{
			get{return base.RightToLeft;}
			set
			{
				if (base.RightToLeft == value)
				{
					return;
				}
				if (m_ctlEditor != null)
				{
					m_ctlEditor.RightToLeft = value;
				}
				base.RightToLeft = value;
			}
		}

		public override Font Font
		{
			get{return base.Font;}
			set
			{
				if (value == null)
				{
					// Null falls back to the default control font by running this setter again
					// with a real font.
					Font = Control.DefaultFont;
					return;
				}
				if (base.Font != value)
				{
					// Skipped while _ColorComboStyleChanged is applying a style font, so that font
					// is not written back into the style data it came from.
					if (!m_updatingEditorFont)
					{
						m_updatingEditorFont = true;
						ButtonPainter.UpdateFontData(BaseStyles.BackgroundStyle.Normal.FontData, value, base.Font);
						m_updatingEditorFont = false;
					}
					base.Font = value;
					Invalidate();
				}
			}
		}

		#endregion Public Properties

		#region Public Methods

		[Description("Indicates whether the Styles property should be persisted.")]
		public bool ShouldSerializeStyles()
		{return m_styles.HasSaveFlags();}

		/// <summary>
		/// The color is persisted unless it is Color.Empty, so the default Transparent is still
		/// written out.
		/// </summary>
		public bool ShouldSerializeValue()
		{return Color.Empty!=Value;}
		

		#endregion Public C# Methods

		#region Public VB.NET Methods

		/// <summary>
		/// Selects all text in the editable portion of the control.
		/// </summary>
		[Description("Selects all text in the editable portion of the control.")]
		public void SelectAll()
		{m_ctlEditor.SelectAll();}

		/// <summary>
		/// Gets or sets the starting point of text selected in the control.
		/// </summary>
		[Description("Gets or sets the starting point of text selected in the control.")]
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int SelectionStart
		{
			get{return m_ctlEditor.SelectionStart;}
			set{m_ctlEditor.SelectionStart = value;}
		}
  
		/// <summary>
		/// Gets or sets the number of characters selected in the editable portion of the control.
		/// </summary>
		[Browsable(false)]
		[Description("Gets or sets the number of characters selected in the editable portion of the control.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int SelectionLength
		{
			get{return m_ctlEditor.SelectionLength;}
			set{m_ctlEditor.SelectionLength = value;}
		}
  
		/// <summary>
		/// Gets or sets a value indicating the currently selected text in the control.
		/// </summary>
		[Browsable(false)]
		[Description("Gets or sets a value indicating the currently selected text in the control.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public string SelectedText
		{
			get{return m_ctlEditor.SelectedText;}
			set
			{
				try
				{
					m_ctlEditor.SelectedText = value;
				}
				catch(Exception e){throw e;}
			}
		}

		#endregion Public VB.NET Methods

		#region Events

		[Category("Behavior")]
		[Description("Occurs when the Value property has changed.")]
		public event EventHandler ValueChanged
		{
			add{m_onValueChanged+=value;}
			remove{m_onValueChanged-=value;}
		}
	
		protected virtual void OnValueChanged(EventArgs e)
		{if (m_onValueChanged != null) m_onValueChanged(this, e);}

		#endregion Events

		#region Overrides

		protected override void OnPaint(PaintEventArgs e)
		{
			if(Initializing)
				return; 
			
			base.OnPaint (e);

			UiStyle drawStyle = ButtonPainter.GetControlStyle(Styles.BackgroundStyle,this.BackgroundDrawState,this,false);
			Rectangle editorRectangle = EditorRectangle;

			// Without focus the editor is off screen, so the caption is drawn at the editor's
			// original location in its size.
			if (!Focused)
			{
				Rectangle textRect = new Rectangle(m_originalEditorLocation,this.m_ctlEditor.Size);
				ButtonPainter.DrawCaptionText(e.Graphics,
					textRect,
					this,
					drawStyle,
					Text);
			}
			else
			{
				// With focus the editor is visible; its background and style are applied, and it
				// gets a font from the GDI cache, falling back to the control's font when none is
				// returned or a null reference is hit.
				ButtonPainter.DrawEditorBackground(e.Graphics,this,base.EditorRectangle,ButtonRectangle,drawStyle);
				ButtonPainter.ApplyTextBoxStyle(m_ctlEditor,drawStyle);

				if(m_fontRef!=null)
				{
					GDICache.ReleaseFont(m_fontRef);
					m_fontRef=null;
				}
				try
				{
					m_fontRef = GDICache.GetFont(drawStyle.FontData);
					if(m_fontRef != null)
						m_ctlEditor.Font = m_fontRef.Font;
					else
						m_ctlEditor.Font = this.Font;
				}
				catch(NullReferenceException){m_ctlEditor.Font = this.Font;}

				SolidBrush editorBackColorBrush = GDICache.GetSolidBrush(m_ctlEditor.BackColor);
				e.Graphics.FillRectangle(editorBackColorBrush, editorRectangle);
				GDICache.ReleaseSolidBrush(editorBackColorBrush);
			}  

			// The swatch is drawn in both branches, after the text or background, so it stays on
			// top.
			this.DrawColorSwatch(e.Graphics,Value,m_buttonRectangle,editorRectangle);

			if (GetEffectiveFlatStyle() != UiFlatStyle.System)
			{
				// Unless the effective flat style is System, the control is clipped to a rounded
				// region built from the current draw style.
				Region = Shared.Drawing.CreateRoundedRegion (ClientRectangle, drawStyle);
			}
			else
			{
				Region = new Region(ClientRectangle);
			}
			// The draw style obtained at the start of the paint is handed back through
			// ButtonPainter.DisposeStyle here.
			ButtonPainter.DisposeStyle(drawStyle); 
		}
		
		protected override void Dispose(bool disposing)
		{
			if(disposing && m_ctlEditor != null) 
			{ 
				m_ctlEditor.Dispose();
				// The cached editor font is released only on explicit disposal, after the editor
				// itself.
				if(m_fontRef!=null)
				{
					GDICache.ReleaseFont(m_fontRef);
					m_fontRef=null;
				}
			}
			base.Dispose(disposing);
		}
         
		protected override bool ProcessDialogKey(Keys keyData)
		{
			Keys key = keyData;
			switch (key)
			{
				// Return commits the typed name or R;G;B text, then reports the key as not
				// processed.
				case Keys.Return:
					this._AttemptToParseText();
					base.ProcessDialogKey (keyData);
					return false;

				// Escape and Tab close any open drop-down and report the key as processed.
				case Keys.Escape:
					this.CloseDropDown();
					base.ProcessDialogKey (keyData);
					return true;

				case Keys.Tab:
					this.CloseDropDown();
					base.ProcessDialogKey (keyData);
					return true;

				default:
					base.ProcessDialogKey (keyData);
					return false;
			}
		}

		/// <summary>
		/// Lays the editor out in the editor area; without the focus it stands off screen and the
		/// combo draws the color's text there.
		/// </summary>
		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			if (m_ctlEditor == null)
			{
				return;
			}
			PlaceEditor(m_ctlEditor, out m_originalEditorLocation, out m_offscreenEditorLocation);
			// The swatch takes the editor's left, 13 px and a 4 px gap, as a cell draws it.
			m_buttonRectangle = new Rectangle(m_originalEditorLocation, new Size(13, m_ctlEditor.Height));
			// Moves the editor right past the swatch and gap. With PlaceEditor returning X=3 and
			// width 100, the swatch covers 3..16, and the editor starts at 20 with width 83.
			m_originalEditorLocation.X += 17;
			m_ctlEditor.Width -= 17;
			// The editor is on screen only while the control has focus; otherwise it waits at the
			// off-screen spot.
			m_ctlEditor.Location = Focused ? m_originalEditorLocation : m_offscreenEditorLocation;
		}

		protected override void OnGotFocus (EventArgs e)
		{
			if (m_ctlEditor==null)
			{
				return;
			}
			// Passes focus to the editor and brings it back on screen before the base raises
			// GotFocus.
			m_ctlEditor.Focus();
			m_ctlEditor.Location = m_originalEditorLocation;
			base.OnGotFocus(e);
		}

		protected override void OnLostFocus(EventArgs e)
		{
			// Commits any pending edit before the editor is hidden; the Invalidate lets OnPaint
			// draw the caption in its place.
			this._AttemptToParseTextAlternative();
			m_ctlEditor.Location = m_offscreenEditorLocation;
			Invalidate();
			base.OnLostFocus(e);
		}

		protected override void OnFlatStyleChanged(EventArgs e)
		{
			// The drop-down is built for one flat style, so it is discarded and rebuilt on the
			// next open.
			m_colorDropDown=null;
			base.OnFlatStyleChanged (e);
		}
		
		protected override UiControlStylesBase ControlUIStyles
		{get{return m_styles;}}

		protected override UiComboBoxStyles BaseStyles
		{
			// Reads the combo box part of the color styles once they are set, and the base styles
			// before that.
			get{return m_styles != null ? m_styles.ComboBoxStyles : base.BaseStyles;}
			set{base.BaseStyles=value;}
		}

		public override void OpenDropDown()
		{
			// No panels means nothing to show, so the call does nothing.
			if (this.ColorPanels == ColorPanels.None)
			{
				return;
			}
			m_ctlEditor.Location = m_originalEditorLocation;
			// A single-panel drop-down whose width no longer matches the combo is rebuilt, but
			// only when the Web or System panel is selected.
			if ( 
				   (m_colorDropDown != null)
				&& (!m_colorDropDown.HasMultiplePanels)
				&& (m_colorDropDown.Width != this.Width)
				)
			{
				if (
					   ((m_style & ColorPanels.Web) != 0)
					|| ((m_style & ColorPanels.System) != 0)
					)
				{
					m_colorDropDown = null;
				}
			}

			if (m_colorDropDown==null)
			{
				this.m_colorDropDown = new ColorDropDown(this,m_style);
				this.DropDownWindow = m_colorDropDown;
                this.m_colorDropDown.Deactivate += new EventHandler(_ShutoffColorDropDown);
				this.m_colorDropDown.ColorChanged +=new ItemEventHandler(_ColorDropDown_ColorChanged);
				this.m_colorDropDown.Disposed += new EventHandler(_ColorDropDown_Disposed);
			}
            // Styles are reassigned on every open, so changes made since the drop-down was built
            // still take effect.
            m_colorDropDown.SystemStyle = m_styles.SystemListBoxStyles;
            m_colorDropDown.WebStyle=m_styles.WebListBoxStyles;
            m_colorDropDown.CustomStyle = m_styles.DropDownStyles;
			m_colorDropDown.Open(m_colorDropDown.PreferredSize);
			IsDropDownOpened = true;
			m_colorDropDown.IsShown = true;
			m_colorDropDown.Focus();
			// Selects the panel that holds the current color once the drop-down has focus.
			m_colorDropDown.SelectPanelForColor(m_currentColor);
			this.OnDropDown(new EventArgs());
		}

		public override void CloseDropDown()
		{
			if (m_colorDropDown == null)
			{
				return;
			}

			try
			{
				// Returns focus to the editor before hiding the drop-down, then raises CloseUp.
				m_ctlEditor.Focus();
				m_colorDropDown.IsShown=false;
			}
			catch(Exception e){throw e;}

			this.OnCloseUp(new EventArgs());
		}
		
		protected override void OnContextMenuChanged(EventArgs e)
		{
			base.OnContextMenuChanged (e);
			if (m_ctlEditor!=null)
			{
				// Keeps the editor's context menu the same as the control's, because the editor
				// covers the control while in use.
				m_ctlEditor.ContextMenu = ContextMenu;
			}
		}
		#endregion Overrides

		#region Private Implementation Methods

		//Can pass in a Color object or an integer value indicating the color
		internal static Color ConvertToColor(object color)
		{
			try
			{
				// Null and DBNull give Color.Empty, and a Color is returned as is. Anything else
				// is converted to an int using the current culture and read as ARGB. Cast and
				// format failures also give Color.Empty.
				if (color == null || color == System.DBNull.Value)
				{
					return Color.Empty;
				}
				else if (color is System.Drawing.Color)
				{
					return (Color) color;
				}
				Int32 argb = System.Convert.ToInt32(color,System.Globalization.CultureInfo.CurrentCulture);
				return Color.FromArgb(argb);
			}
			catch(InvalidCastException){}
			catch(FormatException){}

			return Color.Empty;
		}

		internal static string ToRgbString(string colorName)
		{
			// Null or empty input gives an empty string.
			if (colorName == null || colorName.Length==0)
			{
				return string.Empty;
			}

			//Case where the string   b=Color [R=NaN, G=NaN, B=NaN]
			//If the above, remove the "b=Color [" and remove the trailing "]"
			colorName = colorName.Replace("Color [","");
			colorName = colorName.Replace("]","");

			string[] arrRGB = colorName.Split(new Char[1] {','});
			string[] rgbValues = {"","",""};
			
			// Only text with at least one comma is parsed. Each part must hold exactly one "=", or
			// the stripped text comes back unchanged. "A=255, R=10, G=20, B=30" yields R, G and B
			// as "10", "20" and "30", alpha is dropped, and the result is "10;20;30". Input
			// without a comma, such as "Red", is returned as is.
			if (arrRGB.GetUpperBound(0) > 0)
			{
				//Determine if the string contains the 'R','G','B' and 'A' keywords...
				for(int i=0; i<=arrRGB.GetUpperBound(0); i++)
				{
					string component = (string) arrRGB.GetValue(i);
					string[] sRGB = component.Split(new Char[1] {'=' });

					if (sRGB.GetUpperBound(0) != 1)
					{
						return colorName;
					}

					//Check for R,G,B,A values
					switch(sRGB[0].Trim())
					{
						case "R":
							rgbValues[0] = sRGB[1];
							break;
						case "G":
							rgbValues[1] = sRGB[1];
							break;
						case "B":
							rgbValues[2] = sRGB[1];
							break;
						case "A":
							break;
					}
				}//end for

				//Make sure that all RGB values were found...
				string retVal = "";
				for (int i=0; i<rgbValues.Length; i++)
				{
					// A missing R, G or B part returns the stripped text instead of a partial
					// triple.
					if (rgbValues[i].Length==0)
					{return colorName;}
					retVal+=rgbValues[i]+Separator;
				}
				// Drops the separator left after the last component.
				return retVal.Substring(0,retVal.Length-1);
			}
			return colorName;
		}

		private string ColorText
		{
			get
			{
				// Gives "Empty" for Color.Empty, the known-color name for known colors, and
				// otherwise the "R;G;B" triple in the current culture. Color.FromArgb(10, 20, 30)
				// shows as "10;20;30".
				if(m_currentColor == Color.Empty)
				{
					return "Empty";
				}
				else
				{
					KnownColor knownColor = m_currentColor.ToKnownColor();
					// ToKnownColor returns 0 for any color not created from a known color, even
					// one whose RGB matches a named color.
					if (knownColor==0 && m_currentColor != Color.Empty)
					{
						return m_currentColor.R.ToString(System.Globalization.CultureInfo.CurrentCulture)+Separator+
							m_currentColor.G.ToString(System.Globalization.CultureInfo.CurrentCulture)+Separator+
							m_currentColor.B.ToString(System.Globalization.CultureInfo.CurrentCulture);
					}
					return knownColor.ToString(System.Globalization.CultureInfo.CurrentCulture);
				}
			}
		}

		/// <summary>
		/// Runs on every key-up except Enter and on Return. A known color name becomes the value at
		/// once; any other text goes to ParseString, so the color follows the user's typing.
		/// </summary>
		private void _AttemptToParseText()
		{
			string text = m_ctlEditor.Text;

			if(text.Length == 0) 
				return; 

			try
			{
				// Color.FromName returns a color for any text, and only real names set
				// IsKnownColor.
				Color potentialColor = Color.FromName (text);
				if(potentialColor.IsKnownColor)
				{
					Value = potentialColor;
				}
				else
				{
					this.ParseString(m_ctlEditor.Text);
				}
			}
			catch(Exception e){throw e;}
		}
		/// <summary>
		/// Accepts exactly three non-empty separator-delimited integers from 0 to 255 and sets an
		/// opaque color. "10;20;30" gives RGB 10, 20, 30. "10;20" or "300;0;0" returns false, and
		/// the value is left alone.
		/// </summary>
		private bool ParseString(string text)
		{
			string[] arrRGB = text.Split(Separator.ToCharArray());
			if(arrRGB.Length != 3) 
			{ 
				return false; 
			}

			try
			{
				if(arrRGB[0].Length == 0 || arrRGB[1].Length == 0 || arrRGB[2].Length == 0)
					return false; 

				Int32 R = System.Convert.ToInt32(arrRGB[0],System.Globalization.CultureInfo.CurrentCulture);
				Int32 G = System.Convert.ToInt32(arrRGB[1],System.Globalization.CultureInfo.CurrentCulture);
				Int32 B = System.Convert.ToInt32(arrRGB[2],System.Globalization.CultureInfo.CurrentCulture);

				if(R<0 || R > 255 || G<0 || G>255 || B<0 || B>255)
					return false;

				Color newColor = Color.FromArgb (R, G, B);
				this.Value = newColor;

				Invalidate();

				return true;
			}
			catch(FormatException){return false;}
			catch(OverflowException){return false;}
			catch(Exception e){throw e;}
		}

		/// <summary>
		/// Runs on Enter and focus loss, and only after the text has changed. Empty text clears the
		/// color. Text made of digits and minus signs is read as a signed ARGB int with alpha
		/// dropped, so "-16776961" gives RGB 0, 0, 255. For anything else, including "0", the
		/// editor text is rebuilt from the current color.
		/// </summary>
		private void _AttemptToParseTextAlternative()
		{
			try
			{
				if (!m_isBeingEdited)
				{
					return;
				}

				string text = m_ctlEditor.Text;
				if(text.Length == 0) 
				{
					Value = Color.Empty;
					return; 
				}

				bool isNumeric = true;
				foreach(char c in text)
				{
					// Char.IsNumber also accepts other Unicode numerals; int.Parse then throws a
					// FormatException, which is caught, and the text is restored.
					if(!Char.IsNumber(c) && c != '-')
					{
						isNumeric = false;
						break;
					}
				}

				if (isNumeric)
				{
					Int32 argb = int.Parse(text,System.Globalization.CultureInfo.CurrentCulture);
					if(argb != 0)
					{
						Color argbColor = Color.FromArgb(argb);
						Value = Color.FromArgb(argbColor.R, argbColor.G, argbColor.B);
						return;
					}
				}
			}
			catch(FormatException)
			{}
			catch(OverflowException)
			{}
			catch(Exception e){throw e;}
 
			// Reached whenever no nonzero ARGB number was applied, so leftover text is replaced by
			// the current color's text.
			Text = m_currentColor.ToString();
			m_isBeingEdited = false;
			Invalidate();
		}

		private void _ColorComboStyleChanged(object sender, UiStyleChangedEventArgs e)
		{
			// Without a Normal background style there is nothing to copy, so the control only
			// repaints.
			if (!BaseStyles.BackgroundStyle.HasStyle(DrawState.Normal))
			{
				Invalidate();
				return;
			}

			UiStyle normalStyle = BaseStyles.BackgroundStyle.Normal;
			Color c = normalStyle.BackColor;
			// Copies non-empty style colors into the control; the BackColor and ForeColor setters
			// pass them on to the editor.
			if (c!=Color.Empty && c != this.BackColor)
			{
				this.BackColor = normalStyle.BackColor;
			}
			c = normalStyle.ForeColor;
			if (c!=Color.Empty && c != this.ForeColor)
			{
				this.ForeColor = normalStyle.ForeColor;
			}
			// Transparency is recomputed only when the style's alpha changed: any alpha level
			// other than 255 turns it on.
			if ((e.ChangedProperties & StyleProperties.Alpha) != 0)
			{
				this.UseTransparency = normalStyle.BackOptions.AlphaLevel!=255;
			}
			// Applies a changed style font to the control. The flag keeps the Font setter from
			// writing it back into the style.
			if (
				(!m_updatingEditorFont)
				&&((e.ChangedProperties & (StyleProperties.Font|StyleProperties.FontAngles|StyleProperties.FontScale)) != 0)
				)
			{
				m_updatingEditorFont=true;
				Font f = ButtonPainter.CreateFontFromData(normalStyle.FontData,this.Font);
				if (f!=null)
				{
					this.Font=f;
				}
				m_updatingEditorFont=false;
			}
			if ((e.ChangedProperties | StyleProperties.Space) != 0
				||(e.ChangedProperties | (StyleProperties.Padding|StyleProperties.Margins|StyleProperties.Edges)) != 0)
			{
				this.OnLayout(new LayoutEventArgs(this, "Styles"));
			}
			Invalidate();
		}

		private void _ColorComboStylesCreated(object sender, UiControlStyleEventArgs e)
		{
			// Hooks the Normal background and combo button styles, when present, so later edits to
			// either reach _ColorComboStyleChanged.
			if (BaseStyles.BackgroundStyle.HasStyle(DrawState.Normal))
			{
				BaseStyles.BackgroundStyle.Normal.Changed+=new UiStyleChangedEventHandler(this._ColorComboStyleChanged);
				this.UseTransparency = (BaseStyles.BackgroundStyle.Normal.BackOptions.AlphaLevel!=255);
			}
			if (BaseStyles.ComboButtonStyle.HasStyle(DrawState.Normal))
			{
				BaseStyles.ComboButtonStyle.Normal.Changed+=new UiStyleChangedEventHandler(this._ColorComboStyleChanged);
			}
			this.OnLayout(new LayoutEventArgs(this, "Styles"));
			Invalidate();
		}

		private void _ColorComboStylesChanged(object sender, UiControlStyleEventArgs e)
		{
			Invalidate();
		}

		private void _ShutoffColorDropDown(object sender, EventArgs e)
		{
			this.CloseDropDown();
		}

		private void _ColorDropDown_ColorChanged(object sender, ColorChangedEventArgs e)
		{
			// Only a choice that closes the window is applied; other color changes in the
			// drop-down leave the value alone.
			if (e.CloseWindow)
			{
				this.Value = e.Color;
				// Replaces the text the Value setter wrote with ColorText, so a chosen color shows
				// its known-color name or its R;G;B triple.
				m_ctlEditor.Text = this.ColorText;
				CloseDropDown();
			}	
		}

		private void _ColorDropDown_Disposed(object sender, EventArgs e)
		{
			// Unhooks the drop-down's events and drops the reference so the next OpenDropDown
			// builds a new one.
			if (m_colorDropDown == null)
			{
				return;
			}
			m_colorDropDown.Deactivate -= new EventHandler(this._ShutoffColorDropDown);
			m_colorDropDown.ColorChanged -= new ItemEventHandler(this._ColorDropDown_ColorChanged);
			m_colorDropDown.Disposed -= new EventHandler(this._ColorDropDown_Disposed);
			m_colorDropDown = null;
		}

		#region TextBox Events

		private void _ctl_KeyDown(object sender, KeyEventArgs e)
		{
			// F4 or Alt+Down opens the drop-down from the editor, and the key is marked handled.
			if(e.KeyCode == Keys.F4 || (e.KeyCode == Keys.Down && e.Modifiers == Keys.Alt))
			{
				OpenDropDown();
				e.Handled=true;
			}
		}

		private void _ctl_KeyUp(object sender, KeyEventArgs e)
		{
			// Enter tries the ARGB-number path; every other key tries a name or R;G;B text as the
			// user types.
			if(e.KeyCode == Keys.Enter)
			{
				_AttemptToParseTextAlternative();
			}
			else
			{
				_AttemptToParseText();
			}
		}

		private void _mouseEvents_HandleRedraw(object sender, EventArgs e)
		{
			this.Invalidate();
		}

		private void _ChangeColorWhenTextChanged(object sender, EventArgs e)
		{
			// Any text change marks the text as edited, including changes made by code; the Value
			// setter and SetData clear the mark after their own writes.
			m_isBeingEdited = true;
		}

		#endregion TextBox Events

		#endregion Private Methods

		#region CellEditor Implementation

		#region ColorCellPainter

		/// <summary>
		/// Provides a drawing surface for ColorCombo.
		/// </summary>
		private class ColorCellPainter : ICellEditorPainter
		{
			#region Construction & Destruction

			/// <summary>
			/// Keeps the combo so cells can use its swatch drawing and its flat style when drawing
			/// captions.
			/// </summary>
			public ColorCellPainter(UiColorCombo colorCombo)
			{
				m_colorCombo = colorCombo;
			}

			#endregion Construction & Destruction
			
			#region Public Methods 

			[Description("Draws the color combo on the specified surface, within the specified bounds.")]
			public void Draw(Graphics gr, Value data, object displayValue, UiStyle style, UiFlatStyle flatStyle, Rectangle rc)
			{
				// Lays the cell out as a 13-px swatch, a 4-px gap, then the text. For rc (0, 0,
				// 100, 20) the swatch is (0, 0, 13, 16) and the text rectangle is (17, 0, 83, 20);
				// the text width is clamped at 0 for narrow cells.
				Color color = UiColorCombo.ConvertToColor(data.V);
				Rectangle colorRect = new Rectangle(rc.Left,rc.Top,13,rc.Height - 4);
				int offsetLeft = colorRect.Right + 4;
				Rectangle rect = new Rectangle(offsetLeft,rc.Top,Math.Max(rc.Width-(offsetLeft-rc.Left),0),rc.Height);
				m_colorCombo.DrawColorSwatch(gr,color,colorRect,rect);
				// Cells show the same text the editor shows after a Value change, such as
				// "10;20;30" or "Red".
				string v = UiColorCombo.ToRgbString(color.ToString());
				ButtonPainter.DrawCaptionText(gr,rect,m_colorCombo,style,v);
			}
			public ICellEditorPaintLayout PaintLayout
			{get{return new ColorCellPaintLayout();}}

			#endregion Public Methods

			#region ColorCellPaintLayout

			internal class ColorCellPaintLayout : ICellEditorPaintLayout
			{
				/// <summary>
				/// Added to the measured text width to make room for the swatch drawn to the left
				/// of the text.
				/// </summary>
				private const int MARGIN = 21;
				public Size GetSize(Graphics gr, Value data, object displayValue, UiStyle style, UiFlatStyle flatStyle)
				{
					Color color = UiColorCombo.ConvertToColor(data.V);
					string v = UiColorCombo.ToRgbString(color.ToString());
					// Measures with a font from the shared GDI cache and releases it afterwards.
					// When no font is returned, the size is empty and the width and height are
					// zero.
					FontRef fontRef = ButtonPainter.DefaultGdiCache.GetFont(style.FontData);
					if (fontRef == null)
					{
						return Size.Empty;
					}
					Size size = Size.Ceiling(gr.MeasureString(v,fontRef.Font));
					ButtonPainter.DefaultGdiCache.ReleaseFont(fontRef);
					size.Width+=MARGIN;
					return size;
				}

				public int GetWidth(Graphics gr, Value data, object displayValue, UiStyle style, UiFlatStyle flatStyle,int height)
				{
					Color color = UiColorCombo.ConvertToColor(data.V);
					string v = UiColorCombo.ToRgbString(color.ToString());
					FontRef fontRef = ButtonPainter.DefaultGdiCache.GetFont(style.FontData);
					if (fontRef == null)
					{
						return 0;
					}
					int textWidth=(int)gr.MeasureString(v,fontRef.Font).Width;
					ButtonPainter.DefaultGdiCache.ReleaseFont(fontRef);
					Console.WriteLine(v);
					return textWidth+MARGIN;
				}

				public int GetHeight(Graphics gr, Value data, object displayValue, UiStyle style, UiFlatStyle flatStyle, int width)
				{
					Color color = UiColorCombo.ConvertToColor(data.V);
					string v = UiColorCombo.ToRgbString(color.ToString());
					FontRef fontRef = ButtonPainter.DefaultGdiCache.GetFont(style.FontData);
					if (fontRef == null)
					{
						return 0;
					}
					int textHeight=(int)gr.MeasureString(v,fontRef.Font).Height;
					ButtonPainter.DefaultGdiCache.ReleaseFont(fontRef);
					return textHeight;
				}
			}
			#endregion ColorCellPaintLayout

			#region Fields

			private UiColorCombo m_colorCombo=null;

			#endregion Fields
		}

		#endregion ColorCellPainter

		#region CellEditor Overrides

		protected internal override void  AttachTo(ICellEditorHost host, object initData)
		{
			// Stores the host before the base attach, then resets name, tab index and text for use
			// inside a cell, and tells the host the editor exists.
			m_host = host;
			base.AttachTo(host, initData);
			this.AutoSize = false;
			FlatStyle = GetEffectiveFlatStyle();
			Name = "UiColorComboCellEditor";
			TabIndex = 0;
			Text = "";
			// Registers this control with the editor so its key handling can ask WillProcessKey.
			m_ctlEditor.SetProcessKey(this);
			m_host.CellEditorEventsSink.OnCellEditorCreated();
		}

		protected internal override Value GetData(ValueVersion version)
		{
			Value v = new Value();
			// Gives the grid back the kind of value SetData received: an ARGB int after an
			// integer, otherwise a Color.
			if (m_isArgbValue)
			{
				v.V = (object) this.ArgbValue;
			}
			else
			{
				v.V = (object) this.Value;
			}
			return v;
		}

		protected internal override void SetData(Value data, ValueVersion version)
		{
			// Null data clears the color through Value, which raises ValueChanged when the color
			// changes.
			if (data.IsNull())
			{
				Value = Color.Empty;
				return;
			}
			if (data.V is Color)
			{
				m_isArgbValue=false;
				// A Color is stored directly, so no ValueChanged is raised for it. Integers go
				// through ArgbValue, which does raise ValueChanged. Data of any other type leaves
				// the color and the ARGB flag unchanged.
				this.m_currentColor = (Color) data.V;
			}
			else if (data.V is Int16 || data.V is Int32)
			{
				m_isArgbValue=true;
				ArgbValue = Convert.ToInt32(data.V);
			}
			// Refreshes the editor text and clears the edit flag so focus loss does not reparse
			// text set here.
			Text = this.m_currentColor.ToString();
			m_isBeingEdited = false;
			Invalidate();
		}

		protected override bool WillProcessKey(Keys keyData)
		{
			// Returns true for keys the editor keeps and false for keys left to the host.
			// Vertical, page, browser, Tab and Escape keys are never kept.
			bool retVal = true;
			Keys key = keyData;
			switch (key)
			{
				case Keys.Delete:
				case Keys.Clear:
				case Keys.Home:
				case Keys.End:
					retVal = true; 
					break;
				case Keys.Up:
					retVal = false; 
					break;
				case Keys.Down:
					retVal = false; 
					break;
				case Keys.PageUp:
					retVal = false; 
					break;
				case Keys.PageDown:
					retVal = false; 
					break;
				case Keys.BrowserBack:
					retVal = false; 
					break;
				case Keys.BrowserForward:
					retVal = false; 
					break;
				case Keys.Left:
					// Left is kept only when the whole text is not selected and the caret is not
					// at the start, so pressing it at the left edge leaves the key to the host.
					if (
						   (SelectionLength != Text.Length)
						&& (SelectionStart !=0)
						)
					{
						retVal = true;
					}
					else
					{
						retVal = false;
					}
					break;
				case Keys.Right:
					// Right is handled the same way, but tests against the end of the text.
					if (
						   (SelectionLength != Text.Length)
						&& (SelectionStart != Text.Length)
						)
					{
						retVal = true;
					}
					else
					{
						retVal = false;
					}
					break;
				case Keys.Tab:
					retVal = false; 
					break;
				case Keys.Enter:
					// Enter commits the typed text first, and is kept only while the drop-down is
					// open.
					this._AttemptToParseText();
					retVal = IsDropDownOpened;
					break;
				case Keys.Escape:
					retVal = false; 
					break;
				//Allow F4 to open drop-down...
		        
				case Keys.F4:

				// F4 and Alt+Down fall through together so the editor can open the drop-down.
				case Keys.Down | Keys.Alt:
					retVal = true; 
					break;
				default:

					retVal = base.WillProcessKey (keyData); 
					break;
			}
			return retVal;
		}

		protected internal override ICellEditorPainter CellPainter
		{
			// Every read creates a new painter bound to this combo.
			get{return new ColorCellPainter(this);} 
			set{base.CellPainter = value;}
		}

		#endregion CellEditor Overrides

		internal void DrawColorSwatch(Graphics g, Color color, Rectangle rc, Rectangle editorRectangle)
		{
		    SolidBrush colorBrush = GDICache.GetSolidBrush(color);
		    // Sizes the swatch to the height of one text line in the editor font, minus 1, clipped
		    // to the editor rectangle's bottom. A measured 15 gives 14, but with Top 2 and editor
		    // bottom 12 the height becomes 10.
		    rc.Height = (int) g.MeasureString("WWW",m_ctlEditor.Font).Height - 1;
		    if (rc.Bottom>editorRectangle.Bottom)
		    {
		        rc.Height = editorRectangle.Bottom-rc.Top;
		    }
		    // Fills the swatch and then outlines it in black, so even Transparent or Empty colors
		    // show a box.
		    g.FillRectangle(colorBrush,rc);
		    g.DrawRectangle(Pens.Black,rc);
		    GDICache.ReleaseSolidBrush(colorBrush);
		}
		#endregion CellEditor Implementation

	}
	#endregion UiColorCombo
}
